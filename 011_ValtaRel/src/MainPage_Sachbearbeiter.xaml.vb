' Code-behind for a WPF page that lists Sachbearbeiter records in a grid and edits one or more of
' them through form fields. All handlers share state in MainPagePropertys: the current and
' previous record ID, the new/copy/delete flags, and the pending field changes in lstCheckChanges.
' Selecting a grid row fills the fields and restarts TimerSetData, and GoSetData then loads media
' and the favourite image. Save, save-and-next, deactivate and restore all go through
' SaveWithoutLockScreen. It runs the client check and the mass-change confirmation, then either an
' insert procedure or, for each selected row, a dependency-check procedure followed by an update
' procedure, and finally rebuilds the grid.
Imports cyneren.base
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Sachbearbeiter
    ''' <summary>
    ''' Shared page state passed to nearly every helper. strTableIDField names the grid column that
    ''' holds a record's ID; selection, deactivation and the per-row save loop all read row IDs
    ''' through it. ObjPage links the state back to this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(72) With {.lngSourceID = 17, .lngAreaID = 31, .strTableIDField = "BearbeiterID", .ObjPage = Me}
    ''' <summary>
    ''' Handed to PageLoadStartParameter and SetPagePrecedureTimer on each selection change.
    ''' GoSetData stops it, so its work runs once per selection rather than repeatedly.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Result of the last CheckBeforeSave; an empty string means the check passed.
    ''' SaveWithoutLockScreen sets it to "save_abort" when a mass change is declined.
    ''' btnSaveAndNext_Click reads it so it doesn't show a red status after a dialog has already
    ''' explained the failure.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""

    ''' <summary>
    ''' Event when the page is initialized
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Me.ExecStartUpProcedures()
        ' Passes this page's controls, buttons and timer to the shared page-load routine, which
        ' must run before the loading indicator is cleared on the next line.
        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        ' Turns the main-window loading indicator off (first argument False) once page setup has
        ' returned.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        ' Loads the stored settings for the currently active module, strActModul.
        Call LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
        ' Fills the user combobox with the users of the active client lngActClientID over the
        ' connection the caller supplies. The caller owns and disposes the connection, as
        ' RefreshPage does with its Using block.
        Call SetComboSource_Users(UC_UserID.Content.children(0), "NTUser|Text", "NTUser", "UserID", lngActClientID, SQLConn)
    End Sub

    ''' <summary>
    ''' Event that starts When page Is visible. For example switched from another tab.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is an Object converted implicitly to Boolean, so the page refresh runs only
        ' when the page becomes visible, not when it is hidden.
        If e.NewValue Then Call PageVisibleChange_ToVisible(Me.MainPagePropertys)
    End Sub

    ''' <summary>
    ''' Event that sets the Page ready for adding Data (Create new Record)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Guard so that direct calls, such as CopyFlexiRow passing Nothing, have no effect while
        ' the New button is collapsed.
        If Not btnNew.Visibility = Visibility.Collapsed Then
            ' Must be set before saving: SaveWithoutLockScreen chooses between insert and per-row
            ' update from boolNew.
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ' Shows the save and abort buttons in edit mode; the 0 means no existing record is
            ' tied to the new entry.
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Sub CheckFavImage()
        ' Refreshes the favourite marker for the current record ID within this page's area ID.
        UC_FavPic.SetImage(MainPagePropertys.lngActID, MainPagePropertys.lngAreaID, "", Nothing)
    End Sub

    Public Sub CopyFlexiRow()
        ' Copying only starts when nothing is pending, so unsaved edits are never overwritten by
        ' the copied values.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            ' After the fields are cleared into new mode, they are refilled from the currently
            ' selected record lngActID. The result is a new record preloaded with the old values.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Event when selection in Flexigrid is changed
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges stays True while the handler refills the fields and is reset to False
        ' at the end on every path.
        MainPagePropertys.boolAllowChanges = True
        ' boolDontAllowSelectionChange lets other code block this handler from reloading fields
        ' while it is set.
        If Not MainPagePropertys.boolDontAllowSelectionChange Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' Reads the ID column of the selected row. lngOldID keeps the same value so
                ' BtnAbort_Click can return to this record after an aborted edit.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If
            ' The timer restarts even when no row is selected, so the deferred media and favourite
            ' loading still runs.
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Event that starts after selection change in FlexiGrid timer interval is hit
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stopping first makes the timer behave as a one-shot delay after the latest selection
        ' change.
        If TimerSetData.IsEnabled Then TimerSetData.Stop()
        ' Both calls are queued on the dispatcher and not awaited. They run after the current
        ' handler finishes, using the lngActID in place at that moment.
        Me.Dispatcher.InvokeAsync(Sub() Call Me.UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True))
        Me.Dispatcher.InvokeAsync(Sub() Call CheckFavImage())
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map

    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    ''' <summary>
    ''' Procedure for reload the whole Page
    ''' </summary>
    Public Sub RefreshPage()
        MainPagePropertys.boolAllowChanges = True
        ' The connection exists only for this Using block and is disposed once the comboboxes have
        ' been filled.
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)
        End Using
        MainPagePropertys.boolAllowChanges = False
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's database object ID.
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        ' Hands the clicked dropdown button to the shared routine that fills it with the user's
        ' notes.
        Call SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Deactivates the selected Flexi records
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        ' Asks for confirmation first; nothing is changed unless the user picks the first button.
        Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0)
        If boolResult = True Then
            Dim lstCheckID As New List(Of Long)
            ' Zuerst die id der selektierten Reihen einlesen/in listbox einfuegen
            For intactrow As Integer = 0 To Me.MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lstCheckID.Add(Me.MainPagePropertys.DGFlexi.SelectedItems(intactrow).row(MainPagePropertys.strTableIDField))
            Next
            ' Writing "1" into the isdeleted field and then saving turns deactivation into an
            ' ordinary update of every selected row, with no separate delete call.
            Me.UC_isdeleted.Content.children(0).text = "1"
            Dim lngID As Long = Await Me.SaveWithoutLockScreen
            If lngID > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
            End If
            ' Selektierte Datensätze aus Flexi Merkliste entfernen
            If lngID <= 0 Then Exit Sub
            For intListboxrow As Integer = 0 To lstCheckID.Count - 1
                If Me.MainPagePropertys.lstMerkliste.Contains(lstCheckID(intListboxrow)) Then
                    Me.MainPagePropertys.lstMerkliste.Remove(lstCheckID(intListboxrow))
                    Me.UC_Flexi.ReloadMerkliste()
                End If
            Next
        End If
    End Sub

    Public Async Sub Restore()
        ' Restoring needs a selected row in the main grid; with SelectedIndex -1 the method does
        ' nothing.
        If Not UC_Flexi.GetDGMain().SelectedIndex = -1 Then
            Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein", "", "", 0)
            If boolResult = True Then
                ' Restore mirrors DeleteFlexiRow: isdeleted goes back to "0" and the client field
                ' is set to the active client before the same update path runs.
                Me.UC_isdeleted.Content.children(0).text = "0"
                Me.UC_ClientID.Content.children(0).text = lngActClientID
                Dim lngID As Long = Await Me.SaveWithoutLockScreen
                If lngID > 0 Then
                    ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
                Else
                    ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red", 1, False)
                End If

                Dim dg As DataGrid
                dg = Me.UC_Flexi.GetDGMain
                ' After the save rebuilds the grid, the first row is selected if the grid has any
                ' rows.
                If dg.Items.Count > 0 Then dg.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Confirmation is only requested when there are pending changes to lose.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)
            If Not boolResult Then Exit Sub
        End If
        ' Leaves edit mode and passes lngOldID so the page returns to the record that was selected
        ' before editing.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' SaveWithoutLockScreen returns 0 on every failure or cancellation, so only a positive ID
        ' counts as saved.
        Dim lngID As Long = Await Me.SaveWithoutLockScreen
        If lngID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2, False)
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Purely informational; this page has no settings dialog.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Set before saving because SaveWithoutLockScreen keeps the lock-field entries in
        ' lstCheckChanges when this flag is on.
        MainPagePropertys.boolSaveAndNext = True
        Dim lngID As Long = Await Me.SaveWithoutLockScreen
        If lngID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            ' After a successful save the page goes straight back into new-record mode for the
            ' next entry.
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        Else
            ' Reset here because SaveWithoutLockScreen can return early without clearing the flag.
            MainPagePropertys.boolSaveAndNext = False
            ' A non-empty strCheckBeforeSave means a check dialog already ran or the mass change
            ' was declined ("save_abort"), so no extra red status is shown.
            If Len(strCheckBeforeSave) = 0 Then
                ShowStatusInfo("Datensatz nicht gespeichert", "Red", 1, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the saved record's ID. Any early Exit Function returns the default 0, which callers
    ''' treat as failure, and in that case edit mode and the pending changes stay as they were.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of Long)
        ' A non-empty message from the client-side check stops the save after it is shown to the
        ' user.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Exit Function
        End If

        ' For edits, CheckAndShowMassenänderung can decline the change across the selected grid
        ' rows. This is recorded as "save_abort" so callers skip their own error status.
        If Not MainPagePropertys.boolNew AndAlso Not CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) Then
            strCheckBeforeSave = "save_abort"
            Exit Function
        End If

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)
        Dim lngID As Long = 0
        If MainPagePropertys.boolNew Then
            ' For a new record a single insert runs with ID 0; the If here always yields 0 because
            ' boolNew is True in this branch.
            lngID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), lngActYear)
        Else
            Dim lngcurID As Long
            ' Each selected row gets its own dependency check and, if that passes, its own update.
            ' lngID keeps the last successful update's result. For example, with three rows where
            ' the second fails its check, lngID comes from the third row's update.
            For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lngcurID = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)
                If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew, 0, lngcurID), lngActYear) = True Then
                    lngID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, lngcurID), lngActYear)
                End If
            Next
        End If

        ' With no ID returned, the method stops unless CheckIsDeleted reports True for the
        ' isdeleted field. The overlay is closed on this path as well.
        If lngID = 0 AndAlso Not CheckIsDeleted(MainPagePropertys, "isdeleted|") Then
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            Exit Function
        End If
        If MainPagePropertys.boolSaveAndNext Then
            ' For save-and-next, only the lock-field entries returned by
            ' SetFields_NoticeLockFields remain pending, so their values carry into the next new
            ' record. Otherwise all pending changes are dropped.
            Dim lstNotCheck As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For intActrow As Integer = 0 To lstNotCheck.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstNotCheck(intActrow))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        ' A positive ID rebuilds the grid positioned on that record. Without an ID, the grid is
        ' rebuilt at the current SelectedIndex unless boolDelete was set by a declined warning.
        If lngID > 0 Then
            Call UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngID, -1, 0, False)
        ElseIf Not MainPagePropertys.boolDelete Then
            Call UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
        End If

        ' Both flags are reset on every run that reaches this point, so they only affect a single
        ' save.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        Return lngID
    End Function

    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        ' A new record has nothing in the database to depend on, so it passes without a query.
        If lngID = 0 Then Return True
        Dim msgType As String = "", msgText As String, rowindex As Long, lstSaveValues As List(Of String)
        If lngID = 0 Then
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
        Else
            ' GetSaveValues yields strings of the form "id|column|value". The value is split with
            ' a limit of 3, so a value containing "|" stays whole: "5|Name|A|B" gives id 5, column
            ' Name, value "A|B".
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Nothing, True)
        End If

        Try
            Dim myProc = New clsSQL_Proc()
            myProc.ProcName = "dbo.Sachbearbeiter_checkForDependenciesWithValidation"
            myProc.TableTypeName = "dbo.tblt_Sachbearbeiter_Values"
            myProc.ProcParameterName = "@sachBearbValuesToValidateAndCheckForDepend"
            ' The column order and types here make up the DataTable sent as the table-valued
            ' parameter, so they have to fit dbo.tblt_Sachbearbeiter_Values.
            myProc.DT.Columns.Add(myProc.CreateColumn("bearbeiterid", GetType(Integer)))
            myProc.DT.Columns.Add(myProc.CreateColumn("sachBearbColumnName", GetType(String)))
            myProc.DT.Columns.Add(myProc.CreateColumn("sachBearbValue", GetType(String)))
            For i = 0 To lstSaveValues.Count - 1
                myProc.CreateRow()
                myProc.SetRowValue("bearbeiterid", Split(lstSaveValues(i), "|")(0))
                myProc.SetRowValue("sachBearbColumnName", Split(lstSaveValues(i), "|")(1))
                myProc.SetRowValue("sachBearbValue", Split(lstSaveValues(i), "|", 3)(2))
                myProc.AddRow(myProc.DataRow)
            Next

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCmd = New SqlClient.SqlCommand(myProc.ProcName, SQLConn)
                    SQLCmd.CommandType = CommandType.StoredProcedure
                    ' A DataTable parameter has to be marked Structured and carry the table type
                    ' name, or SQL Server cannot bind it.
                    Dim paramSDT As SqlParameter = SQLCmd.Parameters.AddWithValue(myProc.ProcParameterName, myProc.DT)
                    paramSDT.SqlDbType = SqlDbType.Structured
                    paramSDT.TypeName = myProc.TableTypeName
                    Using SQLDataReader = SQLCmd.ExecuteReader
                        ' The loop moves through all result sets, but messages are only read from
                        ' the first one (rowindex 0).
                        Do
                            If rowindex = 0 Then
                                If SQLDataReader.HasRows Then
                                    While SQLDataReader.Read()
                                        msgType = SQLDataReader.Item("msgType")
                                        Select Case msgType.ToLower
                                            ' An error row stops the check at once with a dialog;
                                            ' the row is not saved.
                                            Case "error"
                                                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", CStr(SQLDataReader.Item("msgText")), "Ok", "", "", "", 0)
                                                Return False
                                            ' A warning asks the user. Answering no fails the
                                            ' check and, when CheckIsDeleted is False, sets
                                            ' boolDelete so SaveWithoutLockScreen skips its
                                            ' fallback grid rebuild. Answering yes moves on to the
                                            ' next message row.
                                            Case "warning"
                                                Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", CStr(SQLDataReader.Item("msgText")), "Ja", "Nein", "", "", 0)
                                                If Not boolResult Then
                                                    If Not CheckIsDeleted(MainPagePropertys, "isdeleted|") Then MainPagePropertys.boolDelete = True
                                                    Return False
                                                End If
                                        End Select
                                    End While
                                End If
                            End If
                            rowindex += 1
                        Loop While SQLDataReader.NextResult
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any exception is shown as a plain message box and counts as a failed check, so that
            ' row is not updated.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim msgType = "", msgText As String = "", lngNewId As Long = 0, strSqlCmd As String = ""
        Dim rowindex As Long, msgNumber As String

        Dim lstSaveValues As List(Of String)
        ' New records carry the active client, the user name and the current time. Updates pass 0
        ' and empty values for these.
        If lngID = 0 Then
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
        Else
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Nothing, True)
        End If

        'Dann new ansonsten update aufruf
        Dim myProc = New clsSQL_Proc()
        ' The insert table type has no ID column. Updates add bearbeiterId as the first column so
        ' each value row names its target record.
        If lngID = 0 Then
            myProc.ProcName = "dbo.Sachbearbeiter_INSERT"
            myProc.TableTypeName = "dbo.tblt_Sachbearbeiter_ValuesToInsert"
            myProc.ProcParameterName = "@sachBearbValuesToInsert"
        Else
            myProc.ProcName = "dbo.Sachbearbeiter_Update"
            myProc.TableTypeName = "dbo.tblt_Sachbearbeiter_Values"
            myProc.ProcParameterName = "@sachBearbValuesToUpdate"
            myProc.DT.Columns.Add(myProc.CreateColumn("bearbeiterId", GetType(Integer)))
        End If
        myProc.DT.Columns.Add(myProc.CreateColumn("sachBearbColumnName", GetType(String)))
        myProc.DT.Columns.Add(myProc.CreateColumn("sachBearbValue", GetType(String)))
        For i = 0 To lstSaveValues.Count - 1
            Dim strColumnName As String = Split(lstSaveValues(i), "|")(1)
            ' The grid column "User" is sent under the name "Username"; every other column name
            ' passes through unchanged.
            If strColumnName = "User" Then strColumnName = "Username"
            myProc.CreateRow()
            If lngID <> 0 Then myProc.SetRowValue("bearbeiterId", Split(lstSaveValues(i), "|")(0))
            myProc.SetRowValue("sachBearbColumnName", strColumnName)
            myProc.SetRowValue("sachBearbValue", Split(lstSaveValues(i), "|", 3)(2))
            myProc.AddRow(myProc.DataRow)
        Next
        strSqlCmd = myProc.ProcName

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The procedure runs inside a ReadCommitted transaction. It commits after all result
            ' rows are read and rolls back on any exception.
            Dim SQLTrans As SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCmd As New SqlClient.SqlCommand(strSqlCmd, SQLConn, SQLTrans)
                SQLCmd.CommandType = CommandType.StoredProcedure
                Dim paramSDT As SqlParameter = SQLCmd.Parameters.AddWithValue(myProc.ProcParameterName, myProc.DT)
                paramSDT.SqlDbType = SqlDbType.Structured
                paramSDT.TypeName = myProc.TableTypeName
                ' The acting user's ID goes to the procedure as a separate scalar parameter
                ' alongside the table parameter.
                SQLCmd.Parameters.AddWithValue("@userID", lngActUserID)
                Try
                    Using SQLDataReader = SQLCmd.ExecuteReader
                        ' An "ok" row with numeric msgText supplies the new or updated ID. Error
                        ' texts are joined with line breaks, and warnings are ignored.
                        While SQLDataReader.Read()
                            msgNumber = SQLDataReader.Item("msgNumber")
                            msgType = SQLDataReader.Item("msgType")
                            Select Case msgType.ToLower
                                Case "ok"
                                    If IsNumeric(SQLDataReader.Item("msgText")) Then
                                        lngNewId = SQLDataReader.Item("msgText")
                                    End If
                                Case "warning"
                                Case "error"
                                    If Len(msgText) = 0 Then
                                        msgText = SQLDataReader.Item("msgText")
                                    Else
                                        msgText = msgText & vbNewLine & SQLDataReader.Item("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    SQLTrans.Commit()
                Catch ex As Exception
                    msgType = "Error"
                    msgText = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using


        'Jetzt das Ergebnis in Variable schaufeln...
        Select Case msgType.ToLower
            Case "ok"
                Return lngNewId
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", msgText, "Ok", "", "", "", 0)
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    Private Async Function SQL_Delete(ID As Long) As Task(Of Long)
        Dim strSqlCmd As String = ""
        Dim msgNumber As String = "", msgType As String = "", msgText As String = ""
        Dim lngResult As Long
        Dim SQLConn As SqlConnection, transaction As SqlClient.SqlTransaction

        ' Builds one batch that fills a table variable with the single ID and runs the delete
        ' procedure with it and the acting user's ID.
        strSqlCmd = "DECLARE @valToInsert dbo.tblt_Sachbearbeiter_bearbeiterIds
        INSERT INTO  @valToInsert(bearbeiterId)
        VALUES (" & ID & ")
	    EXEC dbo.Sachbearbeiter_Delete
		@BearbeiterIdsToDelete = @valToInsert, @userID  = " & lngActUserID & ""
        SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        Using (SQLConn)
            transaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCmd As New SqlClient.SqlCommand(strSqlCmd, SQLConn, transaction)
                Try
                    Using SQLDataReader = SQLCmd.ExecuteReader
                        While SQLDataReader.Read()
                            msgNumber = SQLDataReader.Item("msgNumber")
                            msgType = SQLDataReader.Item("msgType")
                            Select Case msgType.ToLower
                                Case "ok"
                                    If IsNumeric(SQLDataReader.Item("msgText")) Then
                                        lngResult = SQLDataReader.Item("msgText")
                                    End If
                                Case "warning"
                                    msgText = SQLDataReader.Item("msgText")
                                    ' A warning asks the user while the reader is still open.
                                    ' Answering no closes the reader, rolls back the transaction
                                    ' and returns 0.
                                    Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Frage", msgText, "Ja", "Nein", "", "", 0)
                                    If Not boolResult Then
                                        SQLDataReader.Close()
                                        transaction.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    If Len(msgText) = 0 Then
                                        msgText = SQLDataReader.Item("msgText")
                                    Else
                                        msgText = msgText & vbNewLine & SQLDataReader.Item("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    ' Commit happens only after every message row has been read without a declined
                    ' warning or an exception.
                    transaction.Commit()
                Catch ex As Exception
                    msgType = "Error"
                    msgText = ex.Message
                    transaction.Rollback()
                End Try
            End Using
        End Using

        'Jetzt das Ergebnis in Variable schaufeln...
        Select Case msgType.ToLower
            Case "ok"
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", msgText, "Ok", "", "", "", 0)
                Return 0
            Case Else
                lngResult = 0
        End Select
        Return lngResult
    End Function

    Private Async Sub ExecStartUpProcedures()
    End Sub

End Class
