' Edits the payroll-related fields of one personnel record and saves them to tblPersonaldetails,
' keyed by PersID. Initialization applies field settings using the required-field list. Saving
' reads the record ID, the new and copy flags, the area and the change list from the DicMainPages
' entry for lngActDBObjectID. A successful save resets that entry's change list and new flag.
' Saving and aborting both release the screen lock through SwitchLockScreen.
Imports System.Data.SqlClient
Imports Syncfusion.Windows.Shared
Imports cyneren.base

Public Class SubPage_Personaldaten_LohnSpecials

    Private lstPflichtfelder As New List(Of Object)
    Private strModulname As String = "Personaldaten"
    Private strTablename As String = "tblPersonaldetails"
    Private strTableIDField As String = "PersID"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' One connection serves both setup steps, and Using disposes it once they finish.
        Using ActConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)

            SetComboboxen(ActConnection)

        End Using
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        ShowLoading_Page(True, brdLoading)

        Using ActConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim BinSuccess = SaveData(strTablename, strTableIDField, DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolnew,
                                      DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lngAreaID,
                                      DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, ActConnection, True)

            ' Only a result above zero counts as success; zero or below keeps the change list and
            ' new flag, so the record can be saved again.
            If BinSuccess > 0 Then
                DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
                DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolnew = False
                ShowPageSaveButton(False, DicMainPages.Item(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End Using

        ' This runs after a failed save as well as a successful one, so the lock is always
        ' released.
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
