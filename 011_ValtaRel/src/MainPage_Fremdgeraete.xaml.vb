' Loads, edits, deactivates and restores third-party device records held in a data grid, with a
' detail form bound to the selected row. Page_Initialized first runs ExecStartUpProcedures, which
' backfills the unit table and warns about incomplete records, and then passes its controls to the
' shared page-loading helpers. Selecting a row loads the form and starts TimerSetData; GoSetData
' then stops the timer and queues loading of media and the favourite image. Every save goes
' through SaveWithoutLockScreen, which runs the plausibility check, then either SQL_SaveOrUpdate
' for a new record or SQL_CheckAbhaengigkeiten followed by SQL_SaveOrUpdate for each selected row,
' and finally rebuilds the grid. The flags and the pending-change list in MainPagePropertys
' (boolNew, boolSaveAndNext, boolDelete, lstCheckChanges, lngActID) are the state these handlers
' share.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports cyneren.base

Public Class MainPage_Fremdgeraete
    ''' <summary>
    ''' Per-page state object that all handlers read and write. strTableIDField names the grid
    ''' column that row IDs are read from, and the same name is used as the ID column of the
    ''' table-valued parameters sent on save.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(71) With {.lngSourceID = 16, .lngAreaID = 30, .strTableIDField = "IDFremd", .ObjPage = Me}

    ''' <summary>
    ''' Handed to PageLoadStartParameter and SetPagePrecedureTimer. GoSetData stops it when it is
    ''' enabled, so one start leads to one media and favourite-image load.
    ''' </summary>
    Private TimerSetData As New Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Holds the message from the most recent CheckBeforeSave. btnSaveAndNext_Click reads it so it
    ''' does not add a "not saved" status when a plausibility dialog has already been shown.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' ExecStartUpProcedures is an Async Sub, so its database work runs synchronously up to its
        ' only Await, the closing message box. The loading parameters below are therefore applied
        ' before that dialog is dismissed.
        ExecStartUpProcedures()

        'Die MainPage_PropertySetzen
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, CType(UC_Search.Content.children(0), TextBox), MTC, TabControl_More,
        btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        SetLoadingMainWindow(False)

    End Sub
    Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub
    ''' <summary>
    ''' Fills the unit combobox (inside UC_JAP) from tblEinheiten for the current client, using the
    ''' connection passed in.
    ''' </summary>
    Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)

        Dim strSQL = "SELECT tblEinheiten.EinhID, tblEinheiten.Einheit
        FROM tblEinheiten
        WHERE (((tblEinheiten.ClientID)=" & lngActClientID & "))"

        SetValues.SetComboSource(CType(UC_JAP.Content.children(0), ComboBox), strSQL, "Einheit|Text", "Einheit", "Einheit", SQLConn)

        ' The grid may not exist yet. When it does, setting the index to -1 and then back raises
        ' SelectionChanged again, so the form reloads the same row against the new combobox
        ' source. If nothing was selected (index -1), nothing changes.
        If IsNothing(MainPagePropertys.DGFlexi) = False Then
            Dim currentSelectionIndex As Long = MainPagePropertys.DGFlexi.SelectedIndex
            MainPagePropertys.DGFlexi.SelectedIndex = -1
            MainPagePropertys.DGFlexi.SelectedIndex = currentSelectionIndex
        End If

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' Only the transition to visible is handled; hiding the page triggers nothing.
        If CBool(e.NewValue) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub

    Private Sub CheckFavImage()
        UC_FavPic.SetImage(MainPagePropertys.lngActID, MainPagePropertys.lngAreaID)
    End Sub
    ''' <summary>
    ''' Copies only when there are no pending changes. It opens a blank new record and then fills it
    ''' from the current lngActID, so the user gets the current row's values as an unsaved new
    ''' record flagged with boolCopy.
    ''' </summary>
    Sub CopyFlexiRow()

        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            btnNew_Click(Nothing, Nothing)
            ' Passes the current lngActID, where the selection handler passes 0, so the values
            ' come from the record that was selected before the form was cleared.
            SetFields(MainPagePropertys.strTableIDField, Me, , MainPagePropertys.lngActID, , True)
            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert")

        End If

    End Sub
    ''' <summary>
    ''' Public and tolerant of Nothing arguments, because CopyFlexiRow calls it directly. The
    ''' visibility check means a collapsed New button also blocks programmatic calls.
    ''' </summary>
    Public Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, UC_Kennzeichen.Content.children(0), MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)
        End If

    End Sub
    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs, which brackets the field loading.
    ''' boolDontAllowSelectionChange suppresses loading entirely, but the flag is still reset at the
    ''' end.
    ''' </summary>
    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        MainPagePropertys.boolAllowChanges = True

        If MainPagePropertys.boolDontAllowSelectionChange = False Then

            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                ' lngOldID remembers the row loaded before any edit. BtnAbort_Click passes it back
                ' to ShowPageSaveButton.
                Me.MainPagePropertys.lngOldID = Me.MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me,, 0, , True)
                ' Read after SetFields has filled the Kennzeichen textbox. SetStatistik uses this
                ' value as its @Kennzeichen parameter.
                MainPagePropertys.strActID = UC_Kennzeichen.Content.children(0).text
            End If
            ' Restarted even when no row is selected, so GoSetData still runs with the previous
            ' lngActID.
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub
    Sub GoSetData(sender As Object, e As EventArgs)

        If TimerSetData.IsEnabled = True Then
            TimerSetData.Stop()
        End If

        ' Both loads are queued on the dispatcher instead of run inline, so this handler returns
        ' first. Each reads lngActID at the moment it executes.
        Dispatcher.InvokeAsync(Sub()
                                   UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, , TabControl_More, , , True)
                               End Sub)

        Dispatcher.InvokeAsync(Sub()
                                   CheckFavImage()
                               End Sub)

    End Sub
    Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Function GetUC_Map() As UC_Map

    End Function
    Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Fills two yearly charts, hours and euro amounts, for the device in strActID. Each query runs
    ''' in its own Try, so an exception in one is caught and discarded and the other chart still
    ''' loads.
    ''' </summary>
    Private Sub SetStatistik()

        'STD
        Try
            ' The Kennzeichen and client filters sit in the ON clause, not in WHERE, so every year
            ' from tblYear stays in the result. COALESCE turns a year with no matching sheets into
            ' (year, 0) and does not drop it.
            Dim strSQL = "SELECT tblKalenderdetails.KWYear, COALESCE(Sum(tblNachkFremdgeräte.[FremdGeräte Std]), 0) AS SummevonStd
            FROM tblYear LEFT JOIN tblKalenderdetails ON tblYear.Year = tblKalenderdetails.KWYear LEFT JOIN (tblNachkFremdgeräte INNER JOIN [tbl Nachkalkulation] ON tblNachkFremdgeräte.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]) 
            ON tblKalenderdetails.Date = [tbl Nachkalkulation].Datum 
            AND tblNachkFremdgeräte.Kennzeichen = @Kennzeichen and ClientID=@ClientID
            GROUP BY tblKalenderdetails.KWYear
            ORDER BY KWYear"

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLcmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLcmd.Parameters.AddWithValue("@Kennzeichen", MainPagePropertys.strActID)

                    Chart_Analyse_Stunden.SetStatistik(SQLcmd, "KWYear", "SummevonStd")
                End Using
            End Using
        Catch ex As Exception
        End Try

        'KOSTEN
        Try
            Dim strSQL = "SELECT tblKalenderdetails.KWYear, COALESCE(Sum(tblNachkFremdgeräte.Euro), 0) AS SummevonEuro
            FROM tblYear LEFT JOIN tblKalenderdetails ON tblYear.Year = tblKalenderdetails.KWYear LEFT JOIN (tblNachkFremdgeräte INNER JOIN [tbl Nachkalkulation] ON tblNachkFremdgeräte.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]) 
            ON tblKalenderdetails.Date = [tbl Nachkalkulation].Datum 
            AND tblNachkFremdgeräte.Kennzeichen = @Kennzeichen and ClientID=@ClientID
            GROUP BY tblKalenderdetails.KWYear
            ORDER BY KWYear"

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLcmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLcmd.Parameters.AddWithValue("@Kennzeichen", MainPagePropertys.strActID)

                    Chart_Analyse_Euro.SetStatistik(SQLcmd, "KWYear", "SummevonEuro")
                End Using
            End Using
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Deactivates the selected rows by writing "1" into the isdeleted field and saving.
    ''' SaveWithoutLockScreen applies the pending change to every selected row.
    ''' </summary>
    Async Sub DeleteFlexiRow()

        If Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein") = True Then

            ' IDs are collected before saving because the save rebuilds the grid, and after that
            ' the selection no longer matches these rows.
            Dim lstIDs As New List(Of Long)

            For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lstIDs.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField))
            Next

            '1 = delete / isdeleted
            UC_isdeleted.Content.children(0).text = "1"

            ' lngRes is the result for the last processed row only.
            Dim lngRes = Await SaveWithoutLockScreen()

            If lngRes > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden deaktiviert")
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red")
            End If

            ' Entries are removed from the Merkliste only when the save succeeded. The list
            ' is reloaded once per removed ID.
            If lngRes <= 0 Then Exit Sub
            For i = 0 To lstIDs.Count - 1
                If MainPagePropertys.lstMerkliste.Contains(lstIDs(i)) = True Then
                    MainPagePropertys.lstMerkliste.Remove(lstIDs(i))
                    UC_Flexi.ReloadMerkliste()
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Restores the selected rows by writing "0" into isdeleted and the current client ID into the
    ''' ClientID field, so both are saved as pending changes on each selected row.
    ''' </summary>
    Async Sub Restore()

        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub

        If Await ShowMessageBox(CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein") = True Then

            '0 = restore / isdeleted
            UC_isdeleted.Content.children(0).text = "0"
            UC_ClientID.Content.children(0).text = lngActClientID

            Dim lngRes = Await SaveWithoutLockScreen()

            If lngRes > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden aktiviert")
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red")
            End If

            ' The save rebuilt the grid. Selecting the first row, when there is one, reloads the
            ' form through the selection handler.
            Dim locDGFlexi = UC_Flexi.GetDGMain

            If locDGFlexi.Items.Count > 0 Then
                locDGFlexi.SelectedIndex = 0
            End If

        End If

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        ' The confirmation is asked only when there are pending changes. Answering "Nein" falls
        ' into the empty Then branch and leaves editing untouched; no changes or "Ja" ends
        ' editing.
        If MainPagePropertys.lstCheckChanges.Count > 0 AndAlso
            Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein") = False Then

        Else

            ' Passes lngOldID so the buttons and grid go back to the row that was selected before
            ' editing began.
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
            SetFields_LockVisibility(Visibility.Collapsed, Me)

        End If

    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        ' SaveWithoutLockScreen returns 0 for a failed plausibility check, a declined dependency
        ' prompt or a failed save, and a positive value from the stored procedure on success.
        Dim lngRes = Await SaveWithoutLockScreen()

        If lngRes > 0 Then
            ShowStatusInfo("Datensatz gespeichert")
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2)
        End If

    End Sub
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok")
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        ' Must be set before saving: SaveWithoutLockScreen reads it to keep the locked-field
        ' values as pending changes.
        MainPagePropertys.boolSaveAndNext = True

        Dim lngRes = Await SaveWithoutLockScreen()

        If lngRes <= 0 Then
            MainPagePropertys.boolSaveAndNext = False
            ' A non-empty plausibility message means a dialog was already shown, so the red status
            ' is skipped.
            If Len(strCheckBeforeSave) = 0 Then ShowStatusInfo("Datensatz nicht gespeichert", "Red")
        Else

            ShowStatusInfo("Datensatz gespeichert")
            ' Nothing is passed where btnNew_Click passes the Kennzeichen textbox, and the form is
            ' reset for the next new record.
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

        End If

    End Sub
    ''' <summary>
    ''' Central save path. Its order is: plausibility check, loading indicator, insert or per-row
    ''' update, pending-change handling, button and lock reset, grid rebuild, flag reset. The result
    ''' is the value from the last SQL_SaveOrUpdate call, or 0.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of Long)


        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then

            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok")

            ' Exit Function returns the Long default of 0, and no loading indicator has been shown
            ' yet at this point.
            Exit Function

        End If


        ' From here on every exit path must turn the mini loading indicator off again, as the
        ' early exit below and the normal end both do.
        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)

        Dim lngRes_SaveOrUpdate As Long

        'Bei Neu muss der Datensatz jedesmal gespeichert werden
        If MainPagePropertys.boolNew = True Then
            ' boolNew is True in this branch, so the If yields 0 and SQL_SaveOrUpdate takes its
            ' insert branch.
            lngRes_SaveOrUpdate = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngActYear)
        Else

            ' Existing records: the same lstCheckChanges is applied to each selected row in turn,
            ' which is how deactivate, restore and multi-row edits work. A row whose dependency
            ' check returns False is skipped. Example: with three rows selected and the second
            ' declined, the result comes from the third.
            Dim intCount = MainPagePropertys.DGFlexi.SelectedItems.Count

            Dim lngActID As Long

            For i = 0 To intCount - 1

                lngActID = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)

                'Prüfen ob irgendein Datensatz eine Abhängigkeit hat. Wenn ja, fragen ob gespeichert werden soll.
                If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew = True, 0, lngActID), lngActYear) = True Then
                    lngRes_SaveOrUpdate = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, lngActID), lngActYear)
                End If

            Next

        End If

        ' Nothing was saved. Unless CheckIsDeleted reports the isdeleted entry, the editing state
        ' is kept so the user can correct the input, and 0 is returned.
        If lngRes_SaveOrUpdate = 0 AndAlso CheckIsDeleted(MainPagePropertys, "isdeleted|") = False Then
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            Exit Function
        End If


        If MainPagePropertys.boolSaveAndNext = True Then

            ' Save-and-next keeps the entries returned by SetFields_NoticeLockFields as pending
            ' changes, so locked field values carry over into the next new record. Otherwise every
            ' pending change is discarded.
            Dim lstSaveAndNext = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()

            For i = 0 To lstSaveAndNext.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstSaveAndNext(i))
            Next

        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        MainPagePropertys.boolNew = False

        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ' A positive result is passed to BuildGrid; otherwise the current SelectedIndex is passed.
        ' The rebuild is skipped when boolDelete was set by a declined warning in
        ' SQL_CheckAbhaengigkeiten.
        If lngRes_SaveOrUpdate > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngRes_SaveOrUpdate)
        Else
            If MainPagePropertys.boolDelete = False Then
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex)
            End If
        End If

        ' Reset here so the next save starts with clean flags whichever path ran.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        Return lngRes_SaveOrUpdate

    End Function
    ''' <summary>
    ''' Returns True when the update of record lngID may proceed. With lngID 0 nothing is checked
    ''' and True is returned. Otherwise the pending values go to a validation procedure, whose first
    ''' result set holds messages and whose later result sets list dependent data that the user can
    ''' choose to update.
    ''' </summary>
    Private Async Function SQL_CheckAbhaengigkeiten(ByVal lngID As Long, ByVal Year As Long) As Task(Of Boolean)

        Dim lngABCount As Long

        Dim strSQL As String = Nothing

        Dim boolNoError As Boolean = True

        Dim lstAbhaengigkeiten As List(Of String) = Nothing
        Dim dtAbhaengigkeiten As clsSQL_Proc = Nothing

        If lngID <> 0 Then
            Dim strMsgNumber As String = ""
            Dim strMsgType As String = ""

            If lngID = 0 Then
                lstAbhaengigkeiten = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, strActUsername, Now, True)
            Else
                lstAbhaengigkeiten = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, , , True)
            End If

            Try

                dtAbhaengigkeiten = New clsSQL_Proc
                dtAbhaengigkeiten.ProcName = "dbo.Fremdgeraete_checkForDependenciesWithValidation"
                dtAbhaengigkeiten.TableTypeName = "dbo.tblt_Fremdgeraete_Values"
                dtAbhaengigkeiten.ProcParameterName = "@fremdgeraeteValuesToValidateAndCheckForDepend"

                dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("IDFremd", GetType(Integer)))
                dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("fremdgeraeteColumnName", GetType(String)))
                dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("fremdgeraeteValue", GetType(String)))

                For i = 0 To lstAbhaengigkeiten.Count - 1
                    dtAbhaengigkeiten.CreateRow()
                    ' Each entry has the form "ID|column|value". The value is split with a limit
                    ' of 3 so pipes inside it survive: "42|Preis|a|b" gives ID "42", column
                    ' "Preis" and value "a|b".
                    dtAbhaengigkeiten.SetRowValue("IDFremd", Split(lstAbhaengigkeiten.Item(i), "|")(0))
                    dtAbhaengigkeiten.SetRowValue("fremdgeraeteColumnName", Split(lstAbhaengigkeiten.Item(i), "|")(1))
                    dtAbhaengigkeiten.SetRowValue("fremdgeraeteValue", Split(lstAbhaengigkeiten.Item(i), "|", 3)(2))
                    dtAbhaengigkeiten.AddRow(dtAbhaengigkeiten.DataRow)
                Next

                Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                    Using SQLcmd As New SqlCommand(dtAbhaengigkeiten.ProcName, SQLConn)

                        SQLcmd.CommandType = CommandType.StoredProcedure

                        With SQLcmd.Parameters
                            ' The DataTable is sent as a structured, table-valued parameter whose
                            ' type name has to match the server-side table type.
                            Dim tvp As SqlParameter = .AddWithValue(dtAbhaengigkeiten.ProcParameterName, dtAbhaengigkeiten.DT)
                            tvp.SqlDbType = SqlDbType.Structured
                            tvp.TypeName = dtAbhaengigkeiten.TableTypeName
                        End With

                        Using SQLreader As SqlDataReader = SQLcmd.ExecuteReader

                            Do

                                ' lngABCount counts result sets. Set 0 carries error and warning
                                ' rows. An error shows the text and returns False. A declined
                                ' warning returns False and also sets boolDelete, which stops
                                ' SaveWithoutLockScreen from rebuilding the grid.
                                If lngABCount = 0 Then

                                    If SQLreader.HasRows = True Then

                                        While SQLreader.Read = True

                                            strMsgType = SQLreader("msgType")

                                            Select Case strMsgType.ToLower

                                                Case "error"

                                                    Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", SQLreader("msgText"), "Ok")

                                                    Return False

                                                Case "warning"

                                                    If Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", SQLreader("msgText"), "Ja", "Nein") = False Then

                                                        'Wenn die Meldung nicht bestätigt wird, soll der Datensatz zur Sicherheit gelöscht werden
                                                        If CheckIsDeleted(MainPagePropertys, "isdeleted|") = False Then MainPagePropertys.boolDelete = True

                                                        Return False

                                                    End If

                                            End Select

                                        End While

                                    End If

                                ElseIf lngABCount > 0 AndAlso SQLreader.HasRows = True Then

                                    If Await ShowMessageBox(CurrentWindow, "Fremdgerät ändern", "Soll das Fremdgerät wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein") = False Then
                                        Return False
                                    End If

                                    dtAbhaengigkeiten = New clsSQL_Proc
                                    dtAbhaengigkeiten.ProcName = "dbo.Fremdgeraete_updateDependencies"
                                    dtAbhaengigkeiten.TableTypeName = "dbo.tblt_Fremdgeraete_checkForDependenciesResult"
                                    dtAbhaengigkeiten.ProcParameterName = "@dependenciesToUpdate"

                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("IDFremd", GetType(Integer)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("tableName", GetType(String)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("ColumnName", GetType(String)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("dependentTableName", GetType(String)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("dependentColumnName", GetType(String)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("currentValue", GetType(String)))
                                    dtAbhaengigkeiten.DT.Columns.Add(dtAbhaengigkeiten.CreateColumn("newValue", GetType(String)))

                                    While SQLreader.Read

                                        dtAbhaengigkeiten.CreateRow()
                                        dtAbhaengigkeiten.SetRowValue("IDFremd", SQLreader("IDFremd"))
                                        dtAbhaengigkeiten.SetRowValue("tableName", SQLreader("tableName"))
                                        dtAbhaengigkeiten.SetRowValue("ColumnName", SQLreader("ColumnName"))
                                        dtAbhaengigkeiten.SetRowValue("dependentTableName", SQLreader("dependentTableName"))
                                        dtAbhaengigkeiten.SetRowValue("dependentColumnName", SQLreader("dependentColumnName"))
                                        dtAbhaengigkeiten.SetRowValue("currentValue", SQLreader("currentValue"))
                                        dtAbhaengigkeiten.SetRowValue("newValue", SQLreader("newValue"))
                                        dtAbhaengigkeiten.AddRow(dtAbhaengigkeiten.DataRow)

                                    End While
                                    Using updateCmd As New SqlClient.SqlCommand(dtAbhaengigkeiten.ProcName, SQLConn)

                                        updateCmd.CommandType = CommandType.StoredProcedure

                                        Dim tvp As SqlParameter = updateCmd.Parameters.AddWithValue(dtAbhaengigkeiten.ProcParameterName, dtAbhaengigkeiten.DT)
                                        tvp.SqlDbType = SqlDbType.Structured
                                        tvp.TypeName = dtAbhaengigkeiten.TableTypeName

                                        updateCmd.ExecuteNonQuery()
                                    End Using

                                End If

                                lngABCount += 1

                            Loop While SQLreader.NextResult

                        End Using

                    End Using

                End Using

            Catch ex As Exception
                ' Any exception is shown in a message box and turns the result into False, so the
                ' row is not saved.
                MsgBox(ex.Message)
                boolNoError = False
            End Try

        End If

        Return boolNoError

    End Function
    ''' <summary>
    ''' Saves one record through a stored procedure and returns the numeric ID reported in an "ok"
    ''' row, or 0. With lngID 0 the insert procedure is used, otherwise the update procedure, and
    ''' both run inside a transaction.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(ByVal lngID As Long, Year As Long) As Task(Of Long)

        Dim strSQL As String

        Dim lngRes As Long = 0

        Dim strMsgNumber As String = ""
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""

        Dim strCommand As String = ""

        Dim strHeader As String = ""
        Dim strValues As String = ""
        Dim strFinal As String = ""

        Dim lstColumn As List(Of String)
        Dim i As Integer

        ' New records also pass client, year, user name and the current time to GetSaveValues;
        ' updates pass only the ID.
        If lngID = 0 Then
            lstColumn = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, strActUsername, Now, True)
        Else
            lstColumn = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, , , , , True)
        End If

        Dim dtValues As New clsSQL_Proc
        dtValues.TableTypeName = "dbo.tblt_Fremdgeraete_Values"
        dtValues.ProcParameterName = "@values"

        dtValues.DT.Columns.Add(dtValues.CreateColumn("IDFremd", GetType(Integer)))
        dtValues.DT.Columns.Add(dtValues.CreateColumn("fremdgeraeteColumnName", GetType(String)))
        dtValues.DT.Columns.Add(dtValues.CreateColumn("fremdgeraeteValue", GetType(String)))

        For i = 0 To lstColumn.Count - 1
            dtValues.CreateRow()
            dtValues.SetRowValue("IDFremd", Split(lstColumn.Item(i), "|")(0))
            dtValues.SetRowValue("fremdgeraeteColumnName", Split(lstColumn.Item(i), "|")(1))
            dtValues.SetRowValue("fremdgeraeteValue", Split(lstColumn.Item(i), "|", 3)(2))
            dtValues.AddRow(dtValues.DataRow)
        Next

        If lngID = 0 Then
            ' The insert table type has no IDFremd column, so only column name and value are
            ' copied from @values. The user ID is concatenated into the batch and is not a
            ' parameter.
            strCommand = "DECLARE @valToInsert dbo.tblt_Fremdgeraete_ValuesToInsert
            INSERT INTO  @valToInsert(fremdgeraeteColumnName, fremdgeraeteValue)
            SELECT fremdgeraeteColumnName, fremdgeraeteValue FROM @values
	        EXEC dbo.Fremdgeraete_Insert
		    @fremdgeraeteValuesToInsert  = @valToInsert, @userID  = " & lngActUserID & ""

        Else
            strCommand = "DECLARE @valToUpdate dbo.tblt_Fremdgeraete_Values
            INSERT INTO  @valToUpdate(IDFremd, fremdgeraeteColumnName, fremdgeraeteValue)
            SELECT IDFremd, fremdgeraeteColumnName, fremdgeraeteValue FROM @values
            EXEC dbo.Fremdgeraete_Update
	        @fremdgeraeteValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID & ""
        End If

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Execute the SQL command within a transaction
            Dim transaction As SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)

            Using SQLcmd As New SqlCommand(strCommand, SQLConn, transaction)
                Dim tvpValues As SqlParameter = SQLcmd.Parameters.AddWithValue(dtValues.ProcParameterName, dtValues.DT)
                tvpValues.SqlDbType = SqlDbType.Structured
                tvpValues.TypeName = dtValues.TableTypeName

                Try
                    Using SQLreader = SQLcmd.ExecuteReader
                        'Read the result
                        While (SQLreader.Read())
                            strMsgNumber = SQLreader("msgNumber")

                            strMsgType = SQLreader("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    If IsNumeric(SQLreader("msgText")) = True Then
                                        lngRes = SQLreader("msgText")
                                    End If
                                Case "warning"
                                Case "error"
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = SQLreader("msgText")
                                    Else
                                        strMsgText = strMsgText & vbNewLine & SQLreader("msgText")
                                    End If
                            End Select

                        End While
                    End Using

                    'Es kann nur ein Commit/rollback probiert werden, wenn der datareader geschlossen wurde
                    transaction.Commit()
                Catch ex As Exception

                    ' the data has just been rolled back so you can notify the user here
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    ' The exception message becomes the error text, so the user sees it in the
                    ' "Plausibilitätskonflikt" dialog and 0 is returned.
                    transaction.Rollback()

                End Try

            End Using
        End Using

        ' Anything other than "ok" or "error" (for example a warning as the last row, or no rows
        ' at all) returns 0 without a message.
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngRes
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok")
                Return 0
            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Runs two start-up checks: a one-time, per-client fill of tblEinheiten from the JAP values of
    ''' existing devices, and a warning that lists the current year's active devices missing Preis
    ''' or JAP.
    ''' </summary>
    Private Async Sub ExecStartUpProcedures()
        Dim ActKennzeichen As String

        'Einheiten anlegen
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' A marker keyed by the client ID records that the fill has run. An empty result means
            ' no marker exists, so the insert runs and the marker is then set to Now.
            If GetFieldValue("", "executed", CStr(lngActClientID),,,
                             "ValtaRel_Einheiten",,, SQLConn).Count = 0 Then
                ' The anti-join selects JAP values that have no unit row for the same client, and
                ' DISTINCT collapses repeats. Example: three devices with JAP "h" and no unit "h"
                ' insert one row.
                Dim command = "INSERT INTO dbo.tblEinheiten (Einheit,ClientID)
                SELECT DISTINCT frmdg.JAP AS Einheit,frmdg.ClientID
                FROM [dbo].[tblFremdgeräte] frmdg LEFT JOIN dbo.tblEinheiten units ON frmdg.JAP = units.Einheit AND units.ClientID = frmdg.ClientID
                WHERE units.EinhID IS NULL AND frmdg.JAP IS NOT NULL"

                Using cmd As New SqlCommand(command, SQLConn)
                    cmd.ExecuteNonQuery()
                    SetFieldValue(Now, "executed", CStr(lngActClientID),,,
                                  "ValtaRel_Einheiten",,, SQLConn)
                End Using
            End If
        End Using

        'Fremdgeräte ermitteln, bei denen Preis oder JAP fehlen
        Dim strSQL = "SELECT Kennzeichen, Preis, JAP
        FROM tblFremdgeräte WHERE ClientID = @ClientID AND isdeleted = 0 AND Year = @Year AND (Preis IS NULL OR JAP IS NULL);"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLcmd As New SqlCommand(strSQL, SQLConn)

                SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLcmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using SQLreader = SQLcmd.ExecuteReader

                    While SQLreader.Read

                        Try
                            ' The first Kennzeichen also gets a leading line break, so each one
                            ' appears on its own line under the dialog text. Rows that throw while
                            ' being appended are skipped.
                            If Len(ActKennzeichen) = 0 Then
                                ActKennzeichen = vbNewLine & SQLreader("Kennzeichen")
                            Else
                                ActKennzeichen = ActKennzeichen & vbNewLine & SQLreader("Kennzeichen")
                            End If
                        Catch ex As Exception

                        End Try

                    End While

                End Using

            End Using
        End Using

        ' A single dialog lists all affected devices; it is shown only when at least one was
        ' found.
        If Len(ActKennzeichen) > 0 Then

            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es wurden Fremdgeräte ohne gefüllte Pflichtfelder gefunden." & vbNewLine &
                                "Bitte prüfen Sie die Pflichtfelder bei nachfolgenden Fremdgeräten:" & vbNewLine & ActKennzeichen, "Ok")

        End If
    End Sub
End Class
