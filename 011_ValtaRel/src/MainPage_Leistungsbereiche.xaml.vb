Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ValtaRel.clsSQL_Proc
Imports MahApps.Metro.Controls
Imports cyneren.base

''' <summary>
''' Code-behind for the page whose records are keyed by the LBID column. Grid selection loads a
''' record into the form fields. New, copy, save, save-and-next, deactivate and restore all run
''' through SaveWithoutLockScreen. A year dropdown drives two charts. MainPagePropertys carries the
''' flags and IDs that these handlers hand to one another.
''' </summary>
Public Class MainPage_Leistungsbereiche
    ''' <summary>
    ''' Shared page state. strTableIDField names the column that IDs are read from in grid rows.
    ''' lngAreaID is handed to the media search. The flags boolNew, boolCopy, boolSaveAndNext and
    ''' boolDelete, plus lstCheckChanges, steer SaveWithoutLockScreen.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(20) With {
            .lngSourceID = 8,
            .lngAreaID = 35,
            .strTableIDField = "LBID",
            .ObjPage = Me
        }

    ''' <summary>
    ''' Handed to PageLoadStartParameter and SetPagePrecedureTimer. GoSetData stops it when it is
    ''' enabled.
    ''' </summary>
    Private TimerSetData As New DispatcherTimer() With {.Tag = "Start"}

    ''' <summary>
    ''' Outcome of the last save attempt. It is empty when the save went through, holds the
    ''' validation text when CheckBeforeSave failed, and holds "save_abort" when the save stopped
    ''' later. btnSaveAndNext_Click reads it after awaiting the save.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

    ''' <summary>
    ''' ExecStartUpProcedures is an Async Sub, so it is not awaited. If it shows the
    ''' standard-location message box, its remaining work (colour fix-up, year dropdown, top-10
    ''' chart) runs after the box is closed, which can be after the page setup below has finished.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        Dim lngJumpToID As Long = GetJumpToID(False)


        '--Pagesettings
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, lngJumpToID, Nothing, True)

        ' Direct first call that queues the media search and the monthly statistics for the record
        ' that is active after page setup.
        GoSetData(Nothing, Nothing)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' Fills every lookup combobox through the connection passed in. Each combobox is the first
    ''' child of its user control's Content. The arguments name the display column ("column|Text"),
    ''' the text column and the value column. Most lists are filtered by lngActClientID and
    ''' lngActYear. The Grobeinteilung list is the exception and is requested with Now.Year.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)

        cyneren.base.SetValues.SetComboSource_Grobeinteilung(UC_GrobNr.Content.children(0), "Grobeinteilung|Text", "Grobeinteilung", "GrobNr", lngActClientID, SQLConn, Now.Year)

        ' Product groups of the active client and year. ProdID is stored and Produkt is shown.
        strSQL = "SELECT [tbl Leistungsgruppen].ProdID,[tbl Leistungsgruppen].Produkt
        FROM dbo.[tbl Leistungsgruppen]
        WHERE [tbl Leistungsgruppen].ClientID = " & lngActClientID & "
	    AND [tbl Leistungsgruppen].Year = " & lngActYear & ""
        cyneren.base.SetValues.SetComboSource(UC_ProdID.Content.children(0), strSQL, "Produkt|Text", "Produkt", "ProdID", SQLConn)

        ' The type list comes from a static table with no client filter. Only types with
        ' TeleEinsatzTyp greater than 0 are offered.
        strSQL = "SELECT tblTeleEinsatzTypStatic.TeleEinsatzTyp,tblTeleEinsatzTypStatic.EinsatzTyp
        FROM dbo.tblTeleEinsatzTypStatic
        WHERE tblTeleEinsatzTypStatic.TeleEinsatzTyp>0"
        cyneren.base.SetValues.SetComboSource(UC_RaeumStreu.Content.children(0), strSQL, "EinsatzTyp|Text", "EinsatzTyp", "TeleEinsatzTyp", SQLConn)

        ' Only Abschnitte without a SchnittID that are not deleted are offered. The Abschnitt text
        ' is both shown and stored, so the record holds the name itself. CheckStandardort joins on
        ' that same text.
        strSQL = "SELECT [tbl NK Abschnitte].Abschnitt
        FROM dbo.[tbl NK Abschnitte]
        WHERE [tbl NK Abschnitte].ClientID = " & lngActClientID & " AND [tbl NK Abschnitte].SchnittID IS NULL AND [tbl NK Abschnitte].IsDeleted = 0
        ORDER BY [tbl NK Abschnitte].Abschnitt"
        cyneren.base.SetValues.SetComboSource(UC_Abschnitt.Content.children(0), strSQL, "Abschnitt|Text", "Abschnitt", "Abschnitt", SQLConn)

        ' Only level-4 entries that have a description are offered. They are shown as code plus
        ' description in brackets, for example VerwCode "100" and VerwBeschreib "Bau" give "100
        ' (Bau)". VerwHauhsID is stored.
        strSQL = "SELECT tblVerwKategorie.VerwHauhsID,tblVerwKategorie.VerwCode + ' (' + tblVerwKategorie.VerwBeschreib + ')' as Ktr
        FROM dbo.tblVerwKategorie
        WHERE tblVerwKategorie.ClientID = " & lngActClientID & " AND tblVerwKategorie.Year = " & lngActYear & " AND tblVerwKategorie.VerwEbene = 4 AND tblVerwKategorie.VerwBeschreib IS NOT null AND isDeleted=0 
        ORDER BY tblVerwKategorie.VerwCode"
        cyneren.base.SetValues.SetComboSource(UC_VerwHauhsID.Content.children(0), strSQL, "Ktr|Text", "Ktr", "VerwHauhsID", SQLConn)

        strSQL = "SELECT tblBesonderheiten.BesonderheitenID,tblBesonderheiten.Besonderheiten,tblBesonderheiten.Typ
        FROM dbo.tblBesonderheiten
        WHERE tblBesonderheiten.ClientID = " & lngActClientID & ""
        cyneren.base.SetValues.SetComboSource(UC_Besonderheiten.Content.children(0), strSQL, "Besonderheiten|Text", "Besonderheiten", "BesonderheitenID", SQLConn)

        ' Entries with ÜStdAbfeiern set are excluded. A NULL Verarbeitung counts as 0, and only
        ' the listed Verarbeitung values pass.
        strSQL = "SELECT tblLohnzuschläge.LohnzuschlagID,tblLohnzuschläge.Lohnzuschlag
        FROM dbo.tblLohnzuschläge
        WHERE tblLohnzuschläge.Year = " & lngActYear & " AND tblLohnzuschläge.ClientID= " & lngActClientID & " AND tblLohnzuschläge.ÜStdAbfeiern IS NULL	AND ISNULL(tblLohnzuschläge.Verarbeitung,0)  IN (0,1,3,9,10,11,12)"
        cyneren.base.SetValues.SetComboSource(UC_LohnzuschlID.Content.children(0), strSQL, "Lohnzuschlag|Text", "Lohnzuschlag", "LohnzuschlagID", SQLConn)
    End Sub

    ''' <summary>
    ''' Rebuilds the year dropdown with one checkable menu item per tblYear row. Header and Tag both
    ''' hold the year. The row equal to lngActYear is checked and its value is written into
    ''' DDB_Jahre.Tag, which both chart queries read as their year. If no row matches, Tag keeps
    ''' whatever it held before, while Content still shows lngActYear.
    ''' </summary>
    Private Sub FillDDB_Jahre()
        DDB_Jahre.Items.Clear()
        DDB_Jahre.Content = "Jahr: " & lngActYear
        strSQL = "SELECT * FROM tblYear"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                    While SQLReader.Read
                        Dim AddMenuItem As New MenuItem With {
                            .Header = SQLReader.Item("Year"),
                            .Tag = SQLReader.Item("Year"),
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = False
                        }

                        'zum heute Jahr den Project -Content für die Anzeige setzen und die Tag-Eigenschaft für den Start
                        If Nz(SQLReader.Item("Year"), Nothing) = lngActYear Then
                            DDB_Jahre.Content = "Jahr: " & lngActYear
                            DDB_Jahre.Tag = lngActYear
                            AddMenuItem.IsChecked = True
                        End If

                        ' Handlers are attached to the new items only. Items.Clear above drops the
                        ' old items together with their handlers, so each refill leaves one
                        ' handler per item.
                        AddHandler AddMenuItem.Click, AddressOf DDB_Years_Click
                        DDB_Jahre.Items.Add(AddMenuItem)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Switches the chart year only. lngActYear is not changed, so the grid, the comboboxes and
    ''' saving keep using the active year.
    ''' </summary>
    Private Sub DDB_Years_Click(sender As Object, e As RoutedEventArgs)

        'Erst alle Ischecked = false setzen aller Jahre --> ansonsten wird an die Jahre immer ein Haken angehängt!
        For i As Integer = 0 To DDB_Jahre.Items.Count - 1
            ' Clears every check mark first. Without this step each click would add one more
            ' checked year.
            DDB_Jahre.Items.Item(i).ischecked = False
        Next

        'Jahr als Content abgreifen und im Contextmenu das Haken-Symbol setzen
        DDB_Jahre.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "
        ' Only the part before the first "|" is used. The year tags set in FillDDB_Jahre contain
        ' no "|", so Split returns the whole value as element 0. Tag becomes a String here,
        ' whereas FillDDB_Jahre stores a Long.
        DDB_Jahre.Tag = Split(sender.tag, "|")(0)

        sender.ischecked = True

        ' Both chart refreshes are queued on the dispatcher, so the click handler returns before
        ' the queries run.
        Me.Dispatcher.InvokeAsync(Sub() SetStatistik())
        Me.Dispatcher.InvokeAsync(Sub() SetStatistik_Summe())

    End Sub


    '-- Page berarbeiten --

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Runs only on the transition to visible. Hiding the page does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub


    '   Allgemeine Funktionen vom Flexigrid   '

    Public Sub CopyFlexiRow()
        'Kopiervorgang des selektierten Datensatzes
        If MainPagePropertys.lstCheckChanges.Count <> 0 Then Exit Sub
        btnNew_Click(Nothing, Nothing)
        SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
        MainPagePropertys.boolCopy = True
        ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Guards calls from code such as CopyFlexiRow, so a new record is only started while the
        ' New button is shown.
        If btnNew.Visibility = Visibility.Collapsed Then Exit Sub
        ' With boolNew set, SaveWithoutLockScreen takes the insert path with ID 0 instead of
        ' updating the selected rows.
        MainPagePropertys.boolNew = True
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        'Textblock von der Einheit zurücksetzen
        UC_LE.Content.children(0).text = "Std."

        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The returned Task is not awaited. DeleteFlexiRow and Restore therefore carry on with
        ' their next steps while the save may still be waiting on a message box or the database.
        SaveWithoutLockScreen()
    End Sub

    ''' <summary>
    ''' Loads the newly selected row into the fields unless boolDontAllowSelectionChange blocks it.
    ''' boolAllowChanges is true only while the fields are being filled and is false again on
    ''' return.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True
        If Not MainPagePropertys.boolDontAllowSelectionChange Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                ' lngOldID is the ID that BtnAbort_Click returns to when an edit is abandoned.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
                ' Read only after SetFields has filled UC_ProbNr. strActID is the ProbNr that the
                ' media search and the monthly chart filter on.
                MainPagePropertys.strActID = UC_ProbNr.Content.children(0).text
                MainPagePropertys.strOldID = MainPagePropertys.strActID
            End If
            ' Runs even when the selection became empty, so the deferred refresh timer is handed
            ' over in both cases.
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Deactivation is a normal save of IsDeleted set to "1". The update path applies it to every
    ''' selected row.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim result = Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0)
        If Not result Then Exit Sub

        'Persönliche Merkliste löschen
        Dim lstValues As New List(Of Long)
        ' The IDs are captured before saving, because the save path ends by rebuilding the grid.
        For Item As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            lstValues.Add(MainPagePropertys.DGFlexi.SelectedItems.Item(Item).row(MainPagePropertys.strTableIDField))
        Next

        'Deaktivieren und Speichern
        UC_IsDeleted.Content.children(0).text = "1"
        BtnSave_Click(Nothing, Nothing)

        For Item As Integer = 0 To lstValues.Count - 1
            ' The personal list is reloaded after each removed ID. IDs that are not on the list
            ' are skipped.
            If MainPagePropertys.lstMerkliste.Contains(lstValues(Item)) = True Then MainPagePropertys.lstMerkliste.Remove(lstValues(Item)) : UC_Flexi.ReloadMerkliste()
        Next
    End Sub

    ''' <summary>
    ''' Reactivation mirrors DeleteFlexiRow. It writes "False" into the IsDeleted field and saves
    ''' all selected rows.
    ''' </summary>
    Public Async Sub Restore()
        'Alle selektierten Datensätze wieder reaktivieren!
        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub
        Dim result = Await ShowMessageBox(CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein", "", "", 0)
        If Not result Then Exit Sub

        '--Statement über UC_User übergehen und Datensatz aktivieren und Speichern
        UC_IsDeleted.Content.children(0).text = "False"
        BtnSave_Click(Nothing, Nothing)

        ' Shown right after the non-awaited save has started, so this message appears whatever the
        ' save's outcome.
        ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
    End Sub

    ''' <summary>
    ''' The signature fits an EventHandler, so the same routine can serve as a tick handler. Both
    ''' refreshes use MainPagePropertys.strActID as it is when they run.
    ''' </summary>
    Public Sub GoSetData(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        Me.Dispatcher.InvokeAsync(Sub() UC_Media.SearchMedia(MainPagePropertys.lngAreaID, 0, MainPagePropertys.strActID, TabControl_More, False, True, True))
        Me.Dispatcher.InvokeAsync(Sub() SetStatistik())
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        ' This page has no map, so the function always returns Nothing.
        GetUC_Map = Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    ''' <summary>
    ''' Returns True when at least one Leistungsbereiche row of the active client and year names an
    ''' Abschnitt that is either deleted or absent from [tbl NK Abschnitte]. In the LEFT JOIN, a
    ''' missing match yields a NULL Abschnitt. For example, a row with Abschnitt "Nord" and no
    ''' matching entry is returned. Only HasRows is checked, not the row count.
    ''' </summary>
    Private Function CheckStandardort() As Boolean
        Dim boolReturn As Boolean = False

        Dim strSQL = "SELECT [tbl Leistungsbereiche].Abschnitt
        FROM dbo.[tbl Leistungsbereiche] LEFT JOIN dbo.[tbl NK Abschnitte] ON [tbl NK Abschnitte].Abschnitt = [tbl Leistungsbereiche].Abschnitt AND [tbl NK Abschnitte].ClientID = [tbl Leistungsbereiche].ClientID
        WHERE [tbl Leistungsbereiche].Year = @Year AND [tbl Leistungsbereiche].ClientID = @ClientID AND [tbl Leistungsbereiche].Abschnitt IS NOT NULL AND ([tbl NK Abschnitte].IsDeleted = 1 OR [tbl NK Abschnitte].Abschnitt IS NULL)"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                    If SQLReader.HasRows Then boolReturn = True
                End Using
            End Using
        End Using

        Return boolReturn
    End Function

    ''' <summary>
    ''' Monthly totals of GesamtPersonal for the active ProbNr in the year held by DDB_Jahre.Tag.
    ''' The ProbNr and client filters sit in the join condition, so every calendar month still
    ''' appears, and COALESCE turns empty months into 0. Any exception is caught and discarded, so a
    ''' failure never reaches the caller.
    ''' </summary>
    Private Sub SetStatistik()
        Try
            Dim strSQL = "SELECT k.MonthName, 
            COALESCE(SUM(n.GesamtPersonal), 0) AS SummevonGesamtPersonal
            FROM tblKalenderdetails AS k
            LEFT JOIN [tbl Nachkalkulation] AS nk ON k.Date = nk.Datum AND nk.ProbNr = @ProbNr AND nk.ClientID=@ClientID LEFT JOIN [tbl Nachk Personal] AS n ON nk.[Blatt Nr] = n.[Blatt Nr]
            WHERE k.KWYear = @Year
            GROUP BY k.KWYear, k.MonthName, k.Month
            ORDER BY k.Month;"

            Using NewQuery As New SqlCommand(strSQL, Nothing)
                ' AddWithValue takes its type from Tag. That is a Long after FillDDB_Jahre and a
                ' String after a dropdown click.
                NewQuery.Parameters.AddWithValue("@Year", DDB_Jahre.Tag)
                NewQuery.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                NewQuery.Parameters.AddWithValue("@ProbNr", MainPagePropertys.strActID)
                Chart_Analyse.SetStatistik(NewQuery, "MonthName", "SummevonGesamtPersonal")
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Top 10 Tätigkeit values by count of Nachkalkulation rows matched on year, client and ProbNr.
    ''' The client and year filters act in HAVING on the grouped columns, and their values are
    ''' inserted into the text. Exceptions are discarded, as in SetStatistik.
    ''' </summary>
    Private Sub SetStatistik_Summe()

        Try
            Dim strSQL As String = "SELECT TOP 10 Count([tbl Nachkalkulation].ProbNr) AS AnzahlvonProbNr, [tbl Leistungsbereiche].Tätigkeit
            FROM [tbl Nachkalkulation] INNER JOIN [tbl Leistungsbereiche] ON ([tbl Nachkalkulation].Year = [tbl Leistungsbereiche].Year) AND ([tbl Nachkalkulation].ClientID = [tbl Leistungsbereiche].ClientID) AND ([tbl Nachkalkulation].ProbNr = [tbl Leistungsbereiche].ProbNr)
            GROUP BY [tbl Nachkalkulation].ClientID, [tbl Nachkalkulation].Year, [tbl Leistungsbereiche].Tätigkeit
            HAVING ((([tbl Nachkalkulation].ClientID)=" & lngActClientID & ") AND (([tbl Nachkalkulation].Year)=" & DDB_Jahre.Tag & "))
            ORDER BY Count([tbl Nachkalkulation].ProbNr) DESC"

            UCChart_Line.SetStatistik(strSQL, "Tätigkeit", "Tätigkeit", "AnzahlvonProbNr", 1, "", 2, True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' The confirmation is asked only when edits are pending. AndAlso skips the Await entirely
        ' when lstCheckChanges is empty, and OrElse lets the abort go through without a prompt.
        If (MainPagePropertys.lstCheckChanges.Count > 0 AndAlso Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)) OrElse MainPagePropertys.lstCheckChanges.Count = 0 Then
            ' Passing lngOldID returns the page to the record that was selected before the edit
            ' began.
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
            SetFields_LockVisibility(Visibility.Collapsed, Me)
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    ''' <summary>
    ''' The flag has to be set before the save, because the save path reads it to decide how to
    ''' refill lstCheckChanges. The form is reset for the next entry only when strCheckBeforeSave
    ''' came back empty.
    ''' </summary>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        If Len(strCheckBeforeSave) <= 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    ''' <summary>
    ''' Runs in this order: field validation, mass-change confirmation for existing records, insert
    ''' or per-row dependency check plus update, grid rebuild with a status message, and finally
    ''' flag reset. The early exits leave strCheckBeforeSave non-empty, so save-and-next knows to
    ''' keep the input.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        ' An empty result means the fields passed validation. The same string is later read as the
        ' success marker.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        ' Only edits of existing rows are checked here. A False answer from the mass-change dialog
        ' ends the save with the abort marker and no database call.
        If MainPagePropertys.boolNew = False AndAlso CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) = False Then
            strCheckBeforeSave = "save_abort"
            Exit Function
        End If

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)

        Dim lngSaveID As Long = 0
        If MainPagePropertys.boolNew = True Then
            ' Inside this branch the If expression always yields 0, so a single insert runs with
            ' the active year.
            lngSaveID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngActYear)
        Else
            ' Each selected row is checked and updated separately. lngSaveID keeps the ID of the
            ' last row that saved, and a row whose check fails is skipped. For example, with three
            ' rows selected and the second failing, rows 1 and 3 are updated and lngSaveID comes
            ' from row 3. If instead row 3 fails, it comes from row 1.
            Dim lngLBID As Long
            For iCounter As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lngLBID = MainPagePropertys.DGFlexi.SelectedItems(iCounter).row(MainPagePropertys.strTableIDField)
                If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew = True, 0, lngLBID), lngActYear) = True Then lngSaveID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, lngLBID), lngActYear)
            Next
        End If

        ' boolDelete bypasses this exit. When a warning during deactivation was declined, the path
        ' goes on to clear the change list and reset the buttons, but shows no grid rebuild or
        ' status.
        If lngSaveID = 0 AndAlso Not MainPagePropertys.boolDelete Then
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            ' Nothing saved: save-and-next keeps the input.
            strCheckBeforeSave = "save_abort"
            Exit Function
        End If

        If MainPagePropertys.boolSaveAndNext Then
            ' Instead of emptying lstCheckChanges, the list is refilled from
            ' SetFields_NoticeLockFields, so the next new record starts with those entries already
            ' counted as changes.
            Dim NewSelectList = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For k As Integer = 0 To NewSelectList.Count - 1
                MainPagePropertys.lstCheckChanges.Add(NewSelectList(k))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)

        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        ' A positive ID reselects the saved row in the rebuilt grid. The Else branch keeps the
        ' current index and reports that nothing was saved, unless a delete was in progress.
        If lngSaveID > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngSaveID, -1, 0, False)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            If Not MainPagePropertys.boolDelete Then
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End If
        ' Reset on every path that reaches the end, so the next save starts from a plain single
        ' save.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Function

    ''' <summary>
    ''' Returns True when the row may be saved. New rows (ID 0) and rows without changes pass at
    ''' once. Otherwise a stored procedure validates the changes and reports dependent data, which
    ''' the user can confirm and have updated.
    ''' </summary>
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        Dim boolReturn As Boolean = True

        If lngID = 0 Then Return boolReturn

        Dim lstSaveValues As List(Of String) = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Date.MinValue, True)

        If lstSaveValues.Count = 0 Then Return True

        Try
            Dim procToExecute As New clsSQL_Proc
            procToExecute.ProcName = "dbo.Leistungsbereiche_checkForDependenciesWithValidation"

            procToExecute.TableTypeName = "dbo.tblt_Leistungsbereiche_Values"
            procToExecute.ProcParameterName = "@leistBeValuesToValidateAndCheckForDepend"
            procToExecute.DT.Columns.Add(procToExecute.CreateColumn("LBID", GetType(Integer)))
            procToExecute.DT.Columns.Add(procToExecute.CreateColumn("leistungsbereicheColumnName", GetType(String)))
            procToExecute.DT.Columns.Add(procToExecute.CreateColumn("leistungsbereicheValue", GetType(String)))

            For i As Integer = 0 To lstSaveValues.Count - 1
                procToExecute.CreateRow()
                ' Entries have the form "ID|column|value". The limit of 3 on the last Split keeps
                ' any "|" inside the value. For example, "12|Abschnitt|A|B" gives LBID "12",
                ' column "Abschnitt" and value "A|B".
                procToExecute.SetRowValue("LBID", Split(lstSaveValues.Item(i), "|")(0))
                procToExecute.SetRowValue("leistungsbereicheColumnName", Split(lstSaveValues.Item(i), "|")(1))
                procToExecute.SetRowValue("leistungsbereicheValue", Split(lstSaveValues.Item(i), "|", 3)(2))
                procToExecute.AddRow(procToExecute.DataRow)
            Next

            Dim SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLConn
                Using cmd As New SqlCommand(procToExecute.ProcName, SQLConn)
                    With cmd
                        .CommandType = CommandType.StoredProcedure
                        Dim p As SqlParameter = .Parameters.AddWithValue(procToExecute.ProcParameterName, procToExecute.DT)
                        p.SqlDbType = SqlDbType.Structured
                        p.TypeName = procToExecute.TableTypeName
                    End With

                    Using reader As SqlDataReader = cmd.ExecuteReader()

                        ' Despite the name, this counts result sets, not rows. Set 0 holds the
                        ' messages, and every later set holds dependencies.
                        Dim rowscounter As Long = 0

                        Do
                            ' Set 0 is processed only if it has rows. Later sets are always
                            ' entered, but only the dependency block below acts on them.
                            If rowscounter <> 0 OrElse reader.HasRows Then

                                ' Message rows are read only in set 0. Types other than error and
                                ' warning are passed over.
                                Do While rowscounter = 0 AndAlso reader.Read
                                    Dim msgType As String = ""
                                    msgType = reader.Item("msgType")

                                    Select Case msgType.ToLower
                                        Case "error"
                                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", reader.Item("msgText"), "Ok", "", "", "", 0)
                                            Return False
                                        Case "warning"
                                            Dim boolMsgBoxResult As Boolean = Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", reader.Item("msgText"), "Ja", "Nein", "", "", 0)

                                            If boolMsgBoxResult = False Then
                                                ' Declining a warning on a change that includes
                                                ' IsDeleted sets boolDelete. This lets
                                                ' SaveWithoutLockScreen finish its cleanup even
                                                ' though nothing was saved.
                                                Dim Result = lstSaveValues.Any(Function(x) x.ToLower.Contains("|isdeleted|"))
                                                If Result = True Then MainPagePropertys.boolDelete = True
                                                Return False
                                            End If
                                    End Select
                                Loop

                                ' Each later result set with rows asks its own confirmation and
                                ' triggers its own update call. With two such sets the user is
                                ' asked twice.
                                If rowscounter > 0 AndAlso reader.HasRows Then
                                    Dim boolMsgBoxResult As Boolean = Await ShowMessageBox(CurrentWindow, "Arbeitsnummer ändern", "Soll die Arbeitsnummer wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein", "", "", 0)

                                    If boolMsgBoxResult = False Then Return False

                                    'Tabellen anpassen, da ein ändernder Indikator vorhanden ist!!!
                                    procToExecute = New clsSQL_Proc
                                    procToExecute.ProcName = "dbo.Leistungsbereiche_updateDependencies"

                                    procToExecute.TableTypeName = "dbo.tblt_Leistungsbereiche_checkForDependenciesResult"
                                    procToExecute.ProcParameterName = "@dependenciesToUpdate"
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("LBID", GetType(Integer)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("tableName", GetType(String)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("ColumnName", GetType(String)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("dependentTableName", GetType(String)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("dependentColumnName", GetType(String)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("currentValue", GetType(String)))
                                    procToExecute.DT.Columns.Add(procToExecute.CreateColumn("newValue", GetType(String)))

                                    ' Copies every remaining row of this set into the table-valued
                                    ' parameter, column by column, using the names the procedure
                                    ' returned.
                                    While reader.Read

                                        procToExecute.CreateRow()
                                        procToExecute.SetRowValue("LBID", reader.Item("LBID"))
                                        procToExecute.SetRowValue("tableName", reader.Item("tableName"))
                                        procToExecute.SetRowValue("ColumnName", reader.Item("ColumnName"))
                                        procToExecute.SetRowValue("dependentTableName", reader.Item("dependentTableName"))
                                        procToExecute.SetRowValue("dependentColumnName", reader.Item("dependentColumnName"))
                                        procToExecute.SetRowValue("currentValue", reader.Item("currentValue"))
                                        procToExecute.SetRowValue("newValue", reader.Item("newValue"))
                                        procToExecute.AddRow(procToExecute.DataRow)

                                    End While
                                    ' The update runs on the same connection as the check, before
                                    ' the next result set is read.
                                    Using cmdUpdate As New SqlCommand(procToExecute.ProcName, SQLConn)
                                        With cmdUpdate
                                            .CommandType = CommandType.StoredProcedure
                                            Dim p As SqlParameter = .Parameters.AddWithValue(procToExecute.ProcParameterName, procToExecute.DT)
                                            p.SqlDbType = SqlDbType.Structured
                                            p.TypeName = procToExecute.TableTypeName
                                        End With

                                        cmdUpdate.ExecuteNonQuery()
                                    End Using

                                End If

                            End If
                            rowscounter += 1

                        Loop While reader.NextResult()

                    End Using
                End Using
            End Using
        Catch exp As Exception
            ' On any exception the message is shown and False is returned, so this row is skipped
            ' by the caller.
            MsgBox(exp.Message)
            boolReturn = False

        End Try

        Return boolReturn
    End Function

    ''' <summary>
    ''' Builds one batch that fills a table variable from the concatenated save values and executes
    ''' the insert or update procedure with lngActUserID. It returns the new ID, 0 on error or on an
    ''' unrecognised outcome, or lngID when there is nothing to save.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim lngNewBuchungID As Long = 0
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim strInsUpd As String = ""
        Dim strValues As String = ""

        Dim lstSaveValues As List(Of String)
        If lngID = 0 Then
            ' New rows get the active client, year and current time from GetSaveValues. Updates
            ' pass zeros and Date.MinValue instead.
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, lngActYear, "", Now, False)
        Else
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Date.MinValue, False)
        End If
        For item As Integer = 0 To lstSaveValues.Count - 1
            strValues = strValues & lstSaveValues(item)
        Next
        'Letzes Komma wegmachen:

        If Len(strValues) > 0 Then strValues = Left(strValues, Len(strValues) - 1)
        'Exit Function-Szenarien:
        If Len(strValues) = 0 Then
            ' With nothing to write, the own ID comes back. For an existing row 42 that is 42, so
            ' the caller rebuilds the grid and reports it as saved. For a new row it is 0, which
            ' counts as not saved.
            Return lngID
        Else
            If lngID = 0 Then
                strInsUpd = "DECLARE @valToInsert dbo.tblt_Leistungsbereiche_ValuesToInsert
            INSERT INTO  @valToInsert(leistungsbereicheColumnName, leistungsbereicheValue)
            VALUES " & strValues & "
	        EXEC dbo.Leistungsbereiche_Insert
		    @leistBeValuesToInsert  = @valToInsert, @userID  = " & lngActUserID & ""
            Else
                strInsUpd = "DECLARE @valToUpdate dbo.tblt_Leistungsbereiche_Values
            INSERT INTO  @valToUpdate(LBID, leistungsbereicheColumnName, leistungsbereicheValue)
            VALUES " & strValues & "
            EXEC dbo.Leistungsbereiche_Update
	        @leistBeValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID & ""
            End If

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Each result row carries msgNumber, msgType and msgText. Commit runs whenever
                ' reading ends without an exception, whatever message types came back. An
                ' exception rolls the batch back and is turned into an "Error" message.
                Dim transaction As SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
                Using SQLCmd As New SqlCommand(strInsUpd, SQLConn, transaction)

                    Try
                        Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                            While SQLReader.Read
                                Dim msgNumber As String = SQLReader.Item("msgNumber")
                                strMsgType = SQLReader.Item("msgType")
                                Select Case strMsgType.ToLower
                                    Case "ok"
                                        ' An "ok" row whose msgText is not numeric leaves the ID
                                        ' at 0.
                                        If IsNumeric(SQLReader.Item("msgText")) Then

                                            lngNewBuchungID = SQLReader.Item("msgText")
                                        End If
                                    Case "warning"
                                    Case "error"
                                        ' Error texts from all rows are joined with line breaks
                                        ' into one message.
                                        If Len(strMsgText) = 0 Then
                                            strMsgText = SQLReader.Item("msgText")
                                        Else
                                            strMsgText = strMsgText & vbNewLine & SQLReader.Item("msgText")
                                        End If
                                End Select
                            End While
                        End Using

                        transaction.Commit()
                    Catch ex As Exception
                        strMsgType = "Error"
                        strMsgText = ex.Message
                        transaction.Rollback()
                    End Try

                End Using
            End Using
            ' The type of the last row read decides the outcome. For example, an "ok" row with
            ' "57" followed by an error row ends as an error: the box shows the error text and 0
            ' is returned, since Nothing as Long is 0.
            Select Case strMsgType.ToLower
                Case "ok"
                    Return lngNewBuchungID
                Case "error"
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "", 0)
                    Return Nothing
                Case Else
                    Return 0
            End Select
        End If
    End Function

    ''' <summary>
    ''' Startup data fixes run in this order: warn about inactive standard locations, fill missing
    ''' HexFarbe values of absence types from Farbe, and give Grobeinteilung rows with Sort 0 their
    ''' GrobNr as Sort. The year dropdown is then filled before the top-10 chart, because the chart
    ''' reads DDB_Jahre.Tag.
    ''' </summary>
    Private Async Sub ExecStartUpProcedures()
        If CheckStandardort() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Es sind nicht mehr alle Standard-Orte aktiv." & vbNewLine & "Bitte prüfen Sie das.", "Ok", "", "", "", 0)
        End If

        Dim strSQL = "SELECT * FROM tblFehlzeiten tblFehlzeiten WHERE Hexfarbe IS NULL and ClientID=@ClientID"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                    Dim lngFehlzID As Long
                    Dim strHexFarbe As String
                    Dim AddSqlQuery As Dictionary(Of String, String)
                    While SQLReader.Read
                        lngFehlzID = SQLReader.Item("FehlzeitenID")
                        strHexFarbe = cyneren.base.Colors.GetHexFromAccess(Nz(SQLReader.Item("Farbe"), Nothing))
                        ' The hex value is passed already wrapped in single quotes.
                        AddSqlQuery = New Dictionary(Of String, String) From {{"HexFarbe", "'" & strHexFarbe & "'"}}

                        SQL.UpdateTable("tblFehlzeiten", "FehlzeitenID", lngFehlzID, "", AddSqlQuery, SQLConn)
                    End While
                End Using
            End Using

            ' Reuses the open connection. For example, a row of the active client and year with
            ' GrobNr 7 and Sort 0 gets Sort 7.
            strSQL = "UPDATE tblGrobeinteilung
            SET tblGrobeinteilung.Sort = tblGrobeinteilung.GrobNr
            FROM dbo.tblGrobeinteilung
            WHERE tblGrobeinteilung.Sort = 0 AND ClientID=@ClientID and Year=@Year"
            Using cmdSQL As New SqlCommand(strSQL, SQLConn)
                cmdSQL.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                cmdSQL.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmdSQL.ExecuteNonQuery()
            End Using
        End Using

        ' Must come before SetStatistik_Summe, which takes its year from the Tag set here.
        FillDDB_Jahre()
        SetStatistik_Summe()

    End Sub
End Class
