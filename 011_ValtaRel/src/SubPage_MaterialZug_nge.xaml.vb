' Edit page for Material records stored in tblMaterial and keyed by TBID. On initialization it
' applies the field settings, which also fill lstPflichtfelder, and then calls SetComboboxen over
' one connection. On save it passes the active main page's properties to SaveData. A positive
' returned ID clears the change list, resets the new flag and hides the save button. A status
' message follows, and then the lock screen is released.
Imports System.Data.SqlClient
Imports System.Windows
Imports cyneren.base

Public Class SubPage_MaterialZugänge
    Private lstPflichtfelder As New List(Of Object)


    Dim strModulname As String = "Material"
    Dim strTablename As String = "tblMaterial"
    Dim strTableIDField As String = "TBID"


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection serves only initialization and is disposed when the Using block ends.
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
            SetComboboxen(SQLConn)
        End Using
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)


        Dim SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)


        ShowLoading_Page(True, brdLoading)

        ' The record ID, the new and copy flags, the area and the change list all come from the
        ' main page registered under lngActDBObjectID. The returned value is treated as the saved
        ' record's ID, and 0 or less means the save did not happen.
        Dim lngTB_ID = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges,
                                strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

        SQLConn.Close()
        SQLConn.Dispose()

        ' The change list and the new flag are reset only when the save succeeded.
        If lngTB_ID > 0 Then
            DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
            ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        End If



        ' On success a green message shows with 1, on failure a red one with 2.
        If lngTB_ID > 0 Then

            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If

        ' The lock screen is released whether or not the save succeeded, before the loading
        ' overlay is hidden.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)


        ShowLoading_Page(False, brdLoading)
    End Sub


    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub


    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

End Class
