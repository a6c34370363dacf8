' A WPF page that manages rows of tblFahrzeugeErsatzteile whose detail group has the resource
' 'Personal', and shows upcoming dates from vw_Personal_Spezialitäten grouped by month for a
' chosen year. On initialization it fills null Langtext and Datum values, hands its controls to
' the shared page-load routine, fills the year dropdown and builds the date list. Selecting a grid
' row loads the record into the fields and restarts TimerSetData; GoSetData stops that timer and
' queues a media search for the shown ID. Saving validates the fields, checks for duplicates,
' inserts or updates, then rebuilds the grid and the date list. MainPagePropertys carries the
' current ID, the new, copy and save-and-next flags, and the change list between these handlers
' and the library routines.
Imports cyneren.base
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading

Public Class MainPage_Spezialitäten

#Region "Declarations"

    ''' <summary>
    ''' Shared page state handed to the library routines: source 32, area 15 and FzErsatzDetID as
    ''' the key column; ObjPage lets those routines reach back to this page, and lngAreaID is reused
    ''' by GoSetData for the media search.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(102) With {.lngSourceID = 32,
                                                           .lngAreaID = 15,
                                                           .strTableIDField = "FzErsatzDetID",
                                                           .ObjPage = Me}


    ''' <summary>
    ''' Passed to PageLoadStartParameter and restarted on each grid selection through
    ''' SetPagePrecedureTimer; GoSetData stops it before searching.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Result of the last save attempt; any non-empty value (validation text or "save_abort") stops
    ''' btnSaveAndNext_Click from resetting the fields.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""

    ''' <summary>
    ''' Year filter for LoadTermine; it starts at the current year and changes only through
    ''' DDB_Jahre_Click.
    ''' </summary>
    Dim lngActTerminJahr As Long = lngActYear

#End Region

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Runs before anything is loaded, so the grid, combos and date list already see the
        ' filled-in Langtext and Datum values.
        ExecStartUpProcedures()

#Region "Pageload Settings"

        ' ID the page should jump to after loading; passed on to PageLoadStartParameter with the
        ' page's controls.
        Dim lngJumpToID As Long = GetJumpToID(False)

        PageLoadStartParameter(MainPagePropertys,
                               txtStartmenuUser,
                               Grid_Page,
                               UC_Flexi,
                               UC_Search.Content.children(0),
                               MTC,
                               TabControl_More,
                               btnClosePage,
                               btnRefresh,
                               btnNotchIn,
                               btnNotchOut,
                               btnFavorite,
                               False,
                               True,
                               TimerSetData,
                               lngJumpToID,
                               DDB_Help,
                               True)

#End Region

        ' SetDDB_Year is an Async Sub and is not awaited, so LoadTermine below can start before
        ' the year menu is complete.
        SetDDB_Year()

        LoadTermine()

        SetLoadingMainWindow(False, "Daten werden geladen...")

    End Sub

    Public Sub SetPageSettings()

        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

        ' The combobox is the first child of the user control's content; the other field controls
        ' are reached the same way throughout the page.
        Dim cmb As ComboBox = UC_Ersatzteil.Content.children(0)

        ' Lists detail rows of 'Personal' groups as group name, Langtext and ArtNr joined by
        ' spaces; COALESCE keeps a null ArtNr from turning the whole text null, and GROUP BY
        ' collapses repeated combinations to one entry.
        Dim strSQL As String = "SELECT tblErsatzteilDetails.ErsatzDetID, tblErsatzteilGruppe.Ersatzteilgruppe + N' ' + tblErsatzteilDetails.Langtext + N' ' + COALESCE(tblErsatzteilDetails.ArtNr, N'') AS Ersatzteil
        FROM tblErsatzteilGruppe INNER JOIN tblErsatzteilDetails ON tblErsatzteilGruppe.ErsatzGrID = tblErsatzteilDetails.ErsatzGrID
        WHERE tblErsatzteilGruppe.Ressource = 'Personal'
        GROUP BY tblErsatzteilDetails.ErsatzDetID, tblErsatzteilGruppe.Ersatzteilgruppe, tblErsatzteilDetails.Langtext, COALESCE(tblErsatzteilDetails.ArtNr, N'')
        ORDER BY tblErsatzteilGruppe.Ersatzteilgruppe + N' ' + tblErsatzteilDetails.Langtext + N' ' + COALESCE(tblErsatzteilDetails.ArtNr, N'')"

        SetValues.SetComboSource(cmb, strSQL, "Ersatzteil|Text", "Ersatzteil", "ErsatzDetID", SQLConn)

        ' The person combo's value is PersNr; SaveWithoutLockScreen stores it in the Kennzeichen
        ' column and CheckDopplung filters on it.
        SetValues.SetComboSource_Personaldaten(UC_Pers.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn)

    End Sub

    Private Sub ExecStartUpProcedures()

        ' The two updates sit in separate Try blocks, so a failing first update is shown in a
        ' message box and the second still runs.
        Try

            ' Replaces a null Langtext with "?" for this client's 'Personal' groups; SetComboboxen
            ' joins Langtext into its display text, where a null would make the whole entry null.
            Dim strSQL As String = "UPDATE d
            SET d.Langtext = @UpdateText
            FROM tblErsatzteilDetails d
            INNER JOIN tblErsatzteilGruppe g ON d.ErsatzGrID = g.ErsatzGrID
            WHERE d.Langtext IS NULL
            AND g.Ressource = @Ressource
            AND g.ClientID = @ClientID;"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                Using SQLCmd As New SqlCommand(strSQL, SQLConn)

                    SQLCmd.Parameters.AddWithValue("@Ressource", "Personal")
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCmd.Parameters.AddWithValue("@UpdateText", "?")

                    SQLCmd.ExecuteNonQuery()

                End Using

            End Using

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try

            ' Gives every null Datum of this client's 'Personal' rows a fixed text value; the
            ' parameter is sent as a string, so SQL Server converts it to the column's type.
            strSQL = "UPDATE f
            SET f.Datum = @UpdateText
            FROM tblFahrzeugeErsatzteile f
            INNER JOIN tblErsatzteilDetails d ON f.FzErsatzDetail = d.ErsatzDetID
            INNER JOIN tblErsatzteilGruppe g ON d.ErsatzGrID = g.ErsatzGrID
            WHERE f.Datum IS NULL
            AND g.Ressource = @Ressource
            AND g.ClientID = @ClientID;"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                Using SQLCmd As New SqlCommand(strSQL, SQLConn)

                    SQLCmd.Parameters.AddWithValue("@Ressource", "Personal")
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCmd.Parameters.AddWithValue("@UpdateText", "01.01.2000")

                    SQLCmd.ExecuteNonQuery()

                End Using

            End Using

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the year dropdown with each distinct non-null PrüfJahr of this client's non-deleted
    ''' rows in vw_Prüftermine, ascending; each menu item carries the year in Tag for
    ''' DDB_Jahre_Click.
    ''' </summary>
    Private Async Sub SetDDB_Year()

        DDB_Jahre.Items.Clear()

        strSQL = "SELECT PrüfJahr
        FROM vw_Prüftermine
        WHERE ClientID=@ClientID AND FZGelöscht=@IsDeleted
        GROUP BY PrüfJahr
        HAVING (NOT (PrüfJahr IS NULL))
        ORDER BY PrüfJahr"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using SQLCmd As New SqlCommand(strSQL, SQLConn)

                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@IsDeleted", 0)

                Using SQLRe As SqlDataReader = Await SQLCmd.ExecuteReaderAsync()

                    While Await SQLRe.ReadAsync()

                        Dim mniYear As New MenuItem With {
                        .Header = SQLRe("PrüfJahr"),
                        .Tag = SQLRe("PrüfJahr"),
                        .Foreground = clsThememanager.Default_SlateGray,
                        .FontSize = 13,
                        .FontWeight = FontWeights.SemiBold,
                        .IsChecked = False}

                        ' Only the item for the current year is pre-checked and written into the
                        ' button text; if no row has that year, the button text is left unchanged.
                        If Nz(SQLRe("PrüfJahr"), Nothing) = lngActYear Then

                            DDB_Jahre.Content = "Jahr: " & lngActYear

                            mniYear.IsChecked = True

                        End If

                        AddHandler mniYear.Click, AddressOf DDB_Jahre_Click

                        DDB_Jahre.Items.Add(mniYear)

                    End While

                End Using


            End Using

        End Using

    End Sub
    ''' <summary>
    ''' Unchecks every year item, checks the clicked one, stores its year in lngActTerminJahr and
    ''' rebuilds the date list for it.
    ''' </summary>
    Private Sub DDB_Jahre_Click(sender As Object, e As RoutedEventArgs)

        For i As Integer = 0 To DDB_Jahre.Items.Count - 1

            DDB_Jahre.Items(i).ischecked = False

        Next

        ' Split on "|" keeps the text before the first pipe; a year tag has none, so the whole
        ' year is shown.
        DDB_Jahre.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "

        sender.ischecked = True

        ' Tag is read late-bound and converted to Long; LoadTermine compares it with each date's
        ' Year.
        lngActTerminJahr = sender.tag

        LoadTermine()

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' Only the change to visible is handled; hiding the page does nothing here.
        If e.NewValue Then

            PageVisibleChange_ToVisible(MainPagePropertys)

        End If

    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ' Returns early when the New button is hidden; CopyFlexiRow calls this method too, so
        ' copying also depends on that button being visible.
        If btnNew.Visibility = Windows.Visibility.Collapsed Then Exit Sub

        ' boolNew makes the next save an insert and narrows CheckDopplung to person and detail
        ' only.
        MainPagePropertys.boolNew = True

        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

        ' Prefills the date field with today's short date text in the current culture.
        UC_Datum.Content.children(0).text = Now.ToShortDateString

    End Sub

    ''' <summary>
    ''' Clears the list and the search box, reads this client's rows ordered by NächstTermin, and
    ''' keeps only those dated in lngActTerminJahr. Because rows arrive by date, month expanders are
    ''' created in ascending month order and each gets its entries in date order.
    ''' </summary>
    Private Sub LoadTermine()

        SP_Termine.Children.Clear()

        UC_Search.Content.children(0).text = ""

        Dim Expander As Expander
        Dim SP As StackPanel
        Dim Termin As String

        Dim Zähler As Integer
        Dim strTermin As String = ""

        Dim strSQL As String = "SELECT * FROM vw_Personal_Spezialitäten 
        WHERE ClientID=@ClientID order by NächstTermin"

        ' Maps a month name to its panel and expander so later rows of the same month go into the
        ' same group.
        Dim dctExpanders As New Dictionary(Of String, Tuple(Of StackPanel, Expander))

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using SQLCmd As New SqlCommand(strSQL, SQLConn)

                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                Using SQLRe As SqlDataReader = SQLCmd.ExecuteReader

                    While SQLRe.Read

                        Termin = Nz(SQLRe("NächstTermin"), "")

                        ' Nz turns a null date into "", so rows without NächstTermin are skipped
                        ' and not counted.
                        If Len(Termin) <> 0 Then

                            Dim objTermin = CDate(SQLRe("NächstTermin"))

                            If objTermin.Year = lngActTerminJahr Then

                                ' The month name from the current culture is the key; since only
                                ' one year is kept, each month name is unique.
                                Dim monthKey As String = objTermin.ToString("MMMM")

                                If Not dctExpanders.ContainsKey(monthKey) Then

                                    ' The header starts with a count of 0 and is rewritten after
                                    ' each entry added below.
                                    Expander = New Expander() With {
                                    .Header = String.Format("{0} (0)", MonthName(objTermin.Month)),
                                    .Background = clsThememanager.White,
                                    .Padding = New Thickness(5, 2.5, 5, 5),
                                    .BorderThickness = New Thickness(1),
                                    .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                    .IsExpanded = True,
                                    .Margin = New Thickness(0, 0, 0, 10),
                                    .Style = FindResource("StatusGroupExpander")
                                }

                                    SP = New StackPanel With {.Orientation = Orientation.Vertical}

                                    Expander.Content = SP

                                    dctExpanders.Add(monthKey, New Tuple(Of StackPanel, Expander)(SP, Expander))

                                    SP_Termine.Children.Add(Expander)

                                Else

                                    SP = dctExpanders(monthKey).Item1
                                    Expander = dctExpanders(monthKey).Item2

                                End If

                                ' strTermin holds the previous row's date text, so a date heading
                                ' is added only when the date changes; three rows on one date
                                ' followed by one row on the next give two headings and four
                                ' entries.
                                If strTermin <> Termin Then

                                    SP.Children.Add(New TextBlock With {.Text = Termin,
                                                                        .FontSize = 13,
                                                                        .FontWeight = FontWeights.SemiBold,
                                                                        .Foreground = clsThememanager.Default_Black,
                                                                        .Margin = New Thickness(12.5, 0, 0, 0)})

                                End If

                                ' A null Thema is shown as "?"; Themenart and Name are used as
                                ' read.
                                Dim strTitle As String = SQLRe("Themenart") & " " & Nz(SQLRe("Thema"), "?")

                                Dim strSubTitle As String = SQLRe("Name")

                                Dim ucTask As New UC_ElementAssigned With {.UC_Title = strTitle,
                                     .UC_SubTitle = strSubTitle,
                                     .Margin = New Thickness(10, 0, 0, 0),
                                     .UC_IsBorderVisibility = Windows.Visibility.Collapsed,
                                     .UC_ShowMouseOverEffect = False,
                                     .UC_BorderThickness = New Thickness(0)}

                                SP.Children.Add(ucTask)

                                ' Running total over all months, used for the tab title after the
                                ' loop.
                                Zähler += 1

                                ' SP holds date headings and entries together, so only the
                                ' entries are counted.
                                Dim termineInMonth = SP.Children.OfType(Of UC_ElementAssigned)().Count()

                                ' For example, one date heading with two entries gives the panel
                                ' three children but the header "(2)".
                                Expander.Header = String.Format("{0} ({1})", MonthName(objTermin.Month), termineInMonth)

                                strTermin = Termin

                            End If

                        End If

                    End While


                End Using


            End Using

        End Using

        ' No expander means no row fell in the chosen year, so the no-data notice is shown.
        If SP_Termine.Children.Count = 0 Then

            UC_NoData.Visibility = Windows.Visibility.Visible

        Else

            UC_NoData.Visibility = Windows.Visibility.Collapsed

        End If

        ' The tab title shows the total across all months, e.g. two entries in one month and three
        ' in another give "Termine (5)".
        CType(mti_Termine.Header, UC_TabItemHaeder).UC_Title = "Termine (" & Zähler & ")"

    End Sub

    ''' <summary>
    ''' Copies only when there are no pending changes: btnNew_Click first clears the fields into new
    ''' mode, then SetFields refills them from the current record, so the copy is saved as an insert
    ''' because boolNew stays True.
    ''' </summary>
    Public Sub CopyFlexiRow()

        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            btnNew_Click(Nothing, Nothing)

            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID)

            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green")

        End If

    End Sub

    ''' <summary>
    ''' Deletes only a single selected row after confirmation, then refreshes the grid, selects its
    ''' first row and drops the ID from the Merkliste.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()

        Dim dg As DataGrid = UC_Flexi.GetDGMain

        If dg.SelectedItems.Count > 1 Then

            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok")

        Else

            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein") Then

                ' The ID is kept locally so the Merkliste check below uses the deleted record even
                ' if the refresh or reselection changes MainPagePropertys.lngActID.
                Dim lngActID As Long = MainPagePropertys.lngActID

                strSQL = "DELETE FROM tblFahrzeugeErsatzteile WHERE FzErsatzDetID=" & MainPagePropertys.lngActID & ""

                SQL.ExecuteSQLString(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))

                RefreshUCFlexi(Nothing, Nothing)

                ' Selecting row 0 only when rows remain avoids setting an index on an empty grid.
                If dg.Items.Count > 0 Then dg.SelectedIndex = 0

                If MainPagePropertys.lstMerkliste.Contains(lngActID) Then

                    MainPagePropertys.lstMerkliste.Remove(lngActID)

                    UC_Flexi.ReloadMerkliste()

                End If

                ShowStatusInfo("Datensatz gelöscht")

            End If

        End If

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        ' Confirmation is asked only when lstCheckChanges holds pending edits; with none the page
        ' leaves edit mode at once.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then

            If Not Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein") Then

                Exit Sub

            End If

        End If
        ' lngOldID is passed so the grid can return to the record selected before editing started.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)

        SetFields_LockVisibility(Visibility.Collapsed, Me)

    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok")

    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        ' The save is started without being awaited, so this handler returns before the save
        ' finishes.
        MainPagePropertys.boolSaveAndNext = False

        SaveWithoutLockScreen()

    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        MainPagePropertys.boolSaveAndNext = True

        ' Awaited so strCheckBeforeSave holds this attempt's result before deciding whether to
        ' prepare the next new record.
        Await SaveWithoutLockScreen()

        If Len(strCheckBeforeSave) > 0 Then Exit Sub

        SetFields_ToNew(Me, True, Nothing, MTC, MainPagePropertys.DGFlexi)

        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

    End Sub

    ''' <summary>
    ''' Validates the fields, rejects duplicates, then inserts or updates and refreshes the page;
    ''' any early exit leaves a non-empty strCheckBeforeSave for the caller.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task 'Funktion wird für saveandnew benötigt

        strCheckBeforeSave = CheckBeforeSave(Me)

        If Len(strCheckBeforeSave) > 0 Then

            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok")

        Else

            ' CheckDopplung returns False when a matching row already exists, which cancels the
            ' save.
            If Not CheckDopplung(UC_Ersatzteil.Content.children(0).selectedvalue) Then

                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Doppelter Datensatz erkannt!", "Ok")

                strCheckBeforeSave = "save_abort"

                Exit Function

            End If

            Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                Dim strSQLResult As String

                Dim lngErsatzID As Long = UC_Ersatzteil.Content.children(0).selectedvalue

                Dim strBesch As String = Nz(UC_Besonderheit.Content.children(0).text, Nothing)

                Dim strKennz As String = UC_Pers.Content.children(0).selectedValue

                Dim strDate As String = Nz(UC_Datum.Content.children(0).text, Nothing)

                Dim lngResult As Long

                ' In edit mode an empty grid means there is no record to update, so the save is
                ' cancelled.
                If Not MainPagePropertys.boolNew AndAlso UC_Flexi.GetDGMain.Items.Count = 0 Then

                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fehler", "Ok")

                    strCheckBeforeSave = "save_abort"

                    Exit Function

                End If

                If MainPagePropertys.boolNew Then

                    ' Values are passed as ready SQL literals: text is wrapped in single quotes
                    ' with inner quotes doubled, so ab'c becomes 'ab''c'; the numeric detail ID is
                    ' left unquoted.
                    Dim dctFelder As New Dictionary(Of String, String) From {
                                    {"Kennzeichen", "'" & Replace(strKennz, "'", "''") & "'"},
                                    {"FzErsatzDetail", lngErsatzID},
                                    {"Besonderheiten", "'" & Replace(strBesch, "'", "''") & "'"},
                                    {"Datum", "'" & Replace(strDate, "'", "''") & "'"}
                                }

                    InsertInto("tblFahrzeugeErsatzteile", dctFelder, cn)

                    ' The new record's ID is taken as the highest FzErsatzDetID in the table right
                    ' after the insert.
                    strSQLResult = "SELECT Max(FzErsatzDetID) AS Max FROM tblFahrzeugeErsatzteile"

                    Dim SQLCmd As New SqlCommand(strSQLResult, cn)

                    Using SQLCmd

                        lngResult = SQLCmd.ExecuteScalar

                    End Using

                Else

                    Dim lngID As Long = MainPagePropertys.lngActID

                    Dim dctFelder As New Dictionary(Of String, String) From {
                                {"Kennzeichen", "'" & Replace(strKennz, "'", "''") & "'"},
                                {"FzErsatzDetail", lngErsatzID},
                                {"Besonderheiten", "'" & Replace(strBesch, "'", "''") & "'"},
                                {"Datum", "'" & Replace(strDate, "'", "''") & "'"}
                            }

                    ' Updates the row whose FzErsatzDetID equals the currently selected ID, with
                    ' the same field set as the insert.
                    UpdateTable("tblFahrzeugeErsatzteile", "FzErsatzDetID", lngID, "", dctFelder, cn)

                    lngResult = MainPagePropertys.lngActID

                End If

                ' For save-and-next, the change list is refilled from SetFields_NoticeLockFields;
                ' otherwise it is simply emptied.
                If MainPagePropertys.boolSaveAndNext Then

                    Dim lstOld As List(Of Object) = SetFields_NoticeLockFields(Me)

                    MainPagePropertys.lstCheckChanges.Clear()

                    For i As Integer = 0 To lstOld.Count - 1

                        MainPagePropertys.lstCheckChanges.Add(lstOld(i))

                    Next

                Else

                    MainPagePropertys.lstCheckChanges.Clear()

                End If

                MainPagePropertys.boolNew = False

                SetFields_LockVisibility(Visibility.Collapsed, Me)

                ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

                ' A result of 0 means no ID came back; otherwise the grid is rebuilt, focused on
                ' the saved ID, and the date list is reloaded so a new or moved date appears.
                If lngResult > 0 Then

                    Dim lngActID As Long = lngResult

                    UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID,,,,,)

                    UC_Flexi.SetFocusonID(lngActID)

                    LoadTermine()

                    ShowStatusInfo("Datensatz gespeichert")

                Else

                    ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2)

                End If

            End Using

            ' Resets the flag after a completed save; early exits above leave it as the caller set
            ' it.
            MainPagePropertys.boolSaveAndNext = False

        End If

    End Function

    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' boolAllowChanges is True only while this handler runs and is set False again at its end.
        MainPagePropertys.boolAllowChanges = True

        If Not MainPagePropertys.boolDontAllowSelectionChange Then

            ' With no selected item the fields are left unchanged, but the timer is still
            ' restarted.
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)

                ' lngOldID remembers the selection so BtnAbort_Click can return to it.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID)

            End If

            SetPagePrecedureTimer(TimerSetData)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub

    Public Sub GoSetData(sender As Object, e As EventArgs)

        ' Stops the timer so one selection leads to one media search.
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        ' The search is queued on the dispatcher, using the ID currently shown in UC_ID and the
        ' page's area ID.
        Dispatcher.InvokeAsync(Sub()

                                   UC_Media.SearchMedia(MainPagePropertys.lngAreaID,
                                                        0,
                                                        UC_ID.Content.children(0).text,
                                                        TabControl_More)

                               End Sub)

    End Sub

    Public Function GetUC_Flexi() As UC_Flexi

        Return UC_Flexi

    End Function

    Public Function GetUC_Map() As UC_Map

        ' The page has no map, so callers get Nothing.
        Return Nothing

    End Function

    Public Function GetDGFlexi() As DataGrid

        Return MainPagePropertys.DGFlexi

    End Function

    Public Sub RefreshPage()

        LoadTermine()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)

        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)

    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)

        SetDDB_OwnNotes(sender)

    End Sub

    ''' <summary>
    ''' Returns True when no matching row exists. In new mode any existing row with the same person
    ''' and detail counts as a duplicate; otherwise Besonderheiten and Datum must also match, so
    ''' editing only the Besonderheiten text finds no row and returns True.
    ''' </summary>
    Private Function CheckDopplung(ByVal FzErsatzDetID As Long) As Boolean

        Dim strSQL As String = "SELECT * FROM tblFahrzeugeErsatzteile where Kennzeichen=@Kennzeichen and FzErsatzDetail=@ID"

        If MainPagePropertys.boolNew = False Then

            strSQL &= " AND Besonderheiten = @Besonderheit"

            strSQL &= " AND Datum = @Date"

        End If

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using SQLCmd As New SqlCommand(strSQL, SQLConn)

                If MainPagePropertys.boolNew = False Then

                    SQLCmd.Parameters.AddWithValue("@Besonderheit", Nz(UC_Besonderheit.Content.children(0).text, ""))

                    SQLCmd.Parameters.AddWithValue("@Date", Nz(UC_Datum.Content.children(0).text, ""))

                End If

                SQLCmd.Parameters.AddWithValue("@Kennzeichen", UC_Pers.Content.children(0).selectedvalue)

                SQLCmd.Parameters.AddWithValue("@ID", FzErsatzDetID)

                Using SQLRe As SqlDataReader = SQLCmd.ExecuteReader

                    ' Only the existence of a row matters; no column is read.
                    If SQLRe.HasRows Then

                        CheckDopplung = False

                    Else

                        CheckDopplung = True

                    End If

                End Using

            End Using

        End Using

    End Function

End Class
