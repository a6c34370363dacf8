' Defines an editing page for one table that loads field settings when it is initialized and saves
' the current record on request. Each handler opens its own SQL connection from the active server,
' database and credentials, and disposes it when the handler ends. Saving reads and updates the
' page's entry in DicMainPages, keyed by lngActDBObjectID. That entry holds the record id, the new
' and copy flags, and the list of tracked changes. Save and Abort both end by calling
' SwitchLockScreen with False.
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Resources
Imports System.Data.SqlClient
Imports System.Windows
Imports cyneren.base

Public Class SubPage_Vorlage
    ''' <summary>
    ''' The same list instance is handed to SetAllFieldSettings_NEW when the page initializes and is
    ''' kept for the page's whole lifetime.
    ''' </summary>
    Dim lstPflichtfelder As List(Of Object) = New List(Of Object)

    Dim strModulname As String = "Material"
    ''' <summary>
    ''' Table and key-field names passed to SaveData in btnSave_Click.
    ''' </summary>
    Dim strTablename As String = "tblMaterial"
    Dim strTableIDField As String = "TBID"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection lives only for initialization, so field settings and combobox filling
        ' must both happen inside this Using block.
        Using mySQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
            SetComboboxen(mySQLConnection)
        End Using
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ShowLoading_Page(True, brdLoading)

        Using mySQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' SaveData takes the id, flags, area and change list from this page's DicMainPages
            ' entry and returns an Int64. Any value above zero is treated as success, while zero
            ' or a negative value counts as failure.
            Dim intReturnValue As Int64 = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, mySQLConnection, True)

            ' Only after a save are the tracked changes cleared and the record counted as not new;
            ' otherwise they stay for another try.
            If intReturnValue > 0 Then
                DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
                DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
                ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
            End If

            ' The status colour and its third argument differ by outcome: Green with 1 on success,
            ' Red with 2 on failure.
            If intReturnValue > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End Using
        ' This runs after the Using block, so the lock is released and the loading overlay hidden
        ' whether or not the save succeeded.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub


    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Abort only releases the lock and leaves the field contents and tracked changes
        ' untouched.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

End Class
