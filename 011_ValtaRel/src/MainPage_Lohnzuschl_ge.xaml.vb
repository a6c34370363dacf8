' Code-behind for a WPF page that edits the records of one database table, with a details area, a
' bookings tab and media search. Page setup, combo-box filling, new, copy, delete, abort and save
' all go through shared helpers, and every handler shares one state object, MainPagePropertys.
' That object holds the current ID, the previous ID, the new, copy and save-and-next flags, and
' the list of changed controls. Selecting a grid row loads its fields and restarts the page timer.
' GoSetData, which stops that timer, queues the bookings list, the euro-field check and the media
' search on the dispatcher. Saving validates first, and save-and-next reads the stored validation
' result afterwards to decide whether to reset the form.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports dinob
Imports cyneren.base

Public Class MainPage_Lohnzuschläge
    ''' <summary>
    ''' Shared page state: strTableIDField names the key column used to read the selected grid row,
    ''' to delete and to save, and lngAreaID is passed to both the media search and SaveData.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(23) With {.lngSourceID = 11, .lngAreaID = 34, .strTableIDField = "LohnzuschlagID", .ObjPage = Me}
    ''' <summary>
    ''' Target table for both SQL.Delete and SaveData.
    ''' </summary>
    Dim strSaveTablename As String = "tblLohnzuschläge"
    ''' <summary>
    ''' Handed to the shared setup helper and restarted on every selection change; GoSetData stops
    ''' it whenever it runs.
    ''' </summary>
    Dim TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Kept as a field so btnSaveAndNext_Click can tell, after awaiting the save, whether
    ''' validation failed; an empty string means it passed.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""

#Region "Page Loaded"
    ''' <summary>
    ''' Passes the page's controls and its timer to the shared setup helper, then loads the
    ''' dependent data once and sets the bookings label to the current year.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        ' Direct call, so bookings, the euro-field state and media are loaded for whatever
        ' lngActID holds at start, without waiting for the timer.
        GoSetData(Nothing, Nothing)

        TeBloGK.Text = "Buchungen " & lngActYear & ":"

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' Each combo box is the first child of its user control's content; the Lohnbesonderheiten
    ''' source is also restricted to the current client ID.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)
        SetComboSource_Zuschlagsarten(UC_ZuschlagsArtID.Content.children(0), "Zuschlagsart|Text", "Zuschlagsart", "ZuschlagsArtID", SQLConn, 0, 0)
        SetComboSource_Personengruppe(UC_Personengruppe.Content.children(0), "Personengruppe|Text", "Personengruppe", "Personengruppe", SQLConn)
        SetComboSource_Lohnbesonderheiten(UC_LohnBesonderheiten.Content.children(0), "BesonderBeschreibung|Text", "BesonderBeschreibung", "BesonderZuschl", SQLConn, lngActClientID, 0)
        SetComboSource_Lohnverarbeitung(UC_Verarbeitung.Content.children(0), "VerarbeitBeschreibung|Text", "VerarbeitBeschreibung", "VerarbeitID", SQLConn)
    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is a boxed Boolean, so only the change to visible is handled; hiding the page
        ' does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub
#End Region

#Region "Buttons"
#Region "New"
    ''' <summary>
    ''' Does nothing while btnNew is collapsed, and this also applies when it is called from
    ''' CopyFlexiRow. It clears the fields, then presets two defaults: the group "Personal" and the
    ''' kind whose value is the string "1".
    ''' </summary>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True

            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            CType(UC_Personengruppe.Content.children(0), ComboBox).SelectedValue = "Personal"
            CType(UC_ZuschlagsArtID.Content.children(0), ComboBox).SelectedValue = "1"

            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    ''' <summary>
    ''' Only runs when no edits are pending. It starts a new record, refills the fields from the
    ''' record still held in lngActID, and sets boolCopy, which SaveData receives together with
    ''' boolNew.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' The save task is not awaited here, so the click handler returns while validation or its
    ''' message box is still open.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveWithoutLockScreen()
    End Sub

    ''' <summary>
    ''' Deletes exactly one record after confirmation; selecting two or more rows only shows a
    ''' message.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim DGFlexi = UC_Flexi.GetDGMain
        If DGFlexi.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) = True Then
                ' The ID is kept in lngback because the grid is rebuilt and reselected below, and
                ' that may go through DGrid_Flexi_SelectionChanged, which overwrites lngActID
                ' before the Merkliste check.
                Dim lngback As Long = MainPagePropertys.lngActID
                Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    SQL.Delete(strSaveTablename, MainPagePropertys.strTableIDField, lngback, SQLConn)
                End Using
                ' Rebuilding the grid drops any filter, so the DBObjectID filter from the page's
                ' open arguments is applied again.
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)

                If Len(MainPagePropertys.strOpenArgs) > 0 Then
                    UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
                End If

                ' An empty grid is left without a selection.
                If DGFlexi.Items.Count > 0 Then
                    DGFlexi.SelectedIndex = 0
                End If

                ' Removes the deleted ID from the Merkliste and reloads that list, so it no longer
                ' shows the deleted record.
                If MainPagePropertys.lstMerkliste.Contains(lngback) Then
                    MainPagePropertys.lstMerkliste.Remove(lngback)
                    UC_Flexi.ReloadMerkliste()
                End If
            End If
        End If
    End Sub

#Region "Abort"
    ''' <summary>
    ''' Asks for confirmation only when changes are pending; answering "Nein" keeps the edit open.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        ' Passes lngOldID, the last ID taken from a grid selection, while both save paths pass 0.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub
#End Region

    ''' <summary>
    ''' boolAllowChanges is true only while this handler runs. Fields are loaded only if selection
    ''' changes are not blocked and a row is selected, but the timer is restarted even when nothing
    ''' is selected.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True

        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' The selected row is indexed by the key column's name, and the value becomes both
                ' the current ID and the ID that abort returns to.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

                SetBlockMassenaenderung()
            End If
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' The euro panel is enabled only for processing IDs 9, 10, 11 and 12; any other value,
    ''' including no selection, disables it.
    ''' </summary>
    Private Sub CheckEuroFeld()
        Dim VerarbeitID = CType(UC_Verarbeitung.Content.children(0), ComboBox).SelectedValue
        If VerarbeitID = 9 OrElse VerarbeitID = 10 OrElse VerarbeitID = 11 OrElse VerarbeitID = 12 Then
            SP_Euro.IsEnabled = True
        Else
            SP_Euro.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' The overlay appears as soon as more than one row is selected, which is the same condition
    ''' DeleteFlexiRow refuses.
    ''' </summary>
    Private Sub SetBlockMassenaenderung()
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            brd_Blocked.Visibility = Visibility.Visible
        Else
            brd_Blocked.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer so each restart leads to one run. The three jobs then run on the UI thread
    ''' in the queued order, but SetBuchungen is Async Sub, so the later jobs can run while its
    ''' queries are still awaited.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled = True Then
            TimerSetData.Stop()
        End If

        Dispatcher.InvokeAsync(Sub()
                                   SetBuchungen()
                               End Sub)

        Dispatcher.InvokeAsync(Sub()
                                   CheckEuroFeld()
                               End Sub)

        Dispatcher.InvokeAsync(Sub()
                                   UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, "", TabControl_More, False, True, True)
                               End Sub)
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map

    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        Dim DDB = sender

        SetDDB_OwnNotes(DDB)
    End Sub

    ''' <summary>
    ''' Opens the sub-page for raising the selected records through the lock-screen switcher of the
    ''' current module.
    ''' </summary>
    Private Sub MI_RaiseZuschlag_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Lohnzuschläge/SubPage_LohnzuschlägeErhöhen.xaml", True)
    End Sub

#Region "Buchungen"
    ''' <summary>
    ''' Rebuilds the bookings tab for the current record, client and year, then shows the year total
    ''' and its change against the previous year.
    ''' </summary>
    Private Async Sub SetBuchungen()
        Dim dblGesamtstunden_vorher As Double = 0
        SP_Buchungen.Children.Clear()
        ' One list entry per date, kind and unit, newest first; hours are summed within each
        ' group.
        Dim strSQL As String = "SELECT vw_Lohnzuschlagsbuchungen.Datum, vw_Lohnzuschlagsbuchungen.Zuschlagsart, vw_Lohnzuschlagsbuchungen.Einheit, Sum(vw_Lohnzuschlagsbuchungen.Stunden) AS SummevonStunden
        FROM vw_Lohnzuschlagsbuchungen
        WHERE (((vw_Lohnzuschlagsbuchungen.LohnzuschlagID)=@ID) AND ((vw_Lohnzuschlagsbuchungen.ClientID)=@ClientID) AND ((vw_Lohnzuschlagsbuchungen.Year)=@Year))
        GROUP BY vw_Lohnzuschlagsbuchungen.Datum, vw_Lohnzuschlagsbuchungen.Zuschlagsart, vw_Lohnzuschlagsbuchungen.Einheit
        ORDER BY vw_Lohnzuschlagsbuchungen.Datum DESC"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Command = New SqlCommand(strSQL, SQLConn)
                Command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Command.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Command.Parameters.AddWithValue("@ID", MainPagePropertys.lngActID)

                Using Reader As SqlDataReader = Await Command.ExecuteReaderAsync
                    While Reader.Read
                        Dim Stunden As Double = Nz(Reader("SummevonStunden"), 0)
                        Dim Datum As String = Nz(Reader("Datum"), Nothing)
                        ' The subtitle joins hours and unit, for example 7.5 hours in "Std" gives
                        ' "7.5 Std".
                        Dim Einheit As String = Stunden & " " & Nz(Reader("Einheit"), Nothing)

                        dblGesamtstunden_vorher += Stunden
                        Dim ele As New UC_ElementAssigned With {.UC_Title = Datum, .UC_SubTitle = Einheit,
                                                                .Margin = New Thickness(0, 2.5, 0, 2.5),
                                                                .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                                                .UC_ShowMouseOverEffect = False,
                                                                .UC_IsBorderVisibility = Visibility.Collapsed}

                        SP_Buchungen.Children.Add(ele)
                    End While
                End Using
            End Using

            ' The tab header shows the number of groups listed, not the number of hours.
            CType(mti_Buchungen.Header, UC_TabItemHaeder).UC_Title = "Buchungen (" & SP_Buchungen.Children.Count & ")"
            If SP_Buchungen.Children.Count = 0 Then
                UC_NoData_Buchungen.Visibility = Visibility.Visible
            Else
                UC_NoData_Buchungen.Visibility = Visibility.Collapsed
            End If

            Dim dblGesamtstunden As Double = 0
            Dim dblGesamtstunden_Jahrvorher As Double = 0
            Dim strEinheit As String
            ' With no bookings this year the database totals are skipped. Both totals stay 0,
            ' which takes the unchanged branch, and the previous year is not queried.
            If SP_Buchungen.Children.Count = 0 Then
                Gesamtkosten.Text = "0,00 Std"
                GoTo SetProzentChange
            Else
                Dim lstGesamtstd As New Dictionary(Of Double, String)
                ' Both totals reuse the open connection one after the other; each result is a
                ' one-entry dictionary mapping the total to its unit.
                lstGesamtstd = Await Task.Run(Function() GetGesamtstunden(lngActYear, SQLConn))
                ' On a failed query the method stops here, leaving the percentage and tooltip as
                ' they were from the previous record.
                If IsNothing(lstGesamtstd) Then
                    ShowStatusInfo("Gesamtstunden konnten nicht geladen werden!", "Red", 2, False)
                    Exit Sub
                End If
                dblGesamtstunden = lstGesamtstd.Keys(0)
                strEinheit = lstGesamtstd.Values(0)

                Dim lstGesamtstd_Vorjahr As New Dictionary(Of Double, String)
                lstGesamtstd_Vorjahr = Await Task.Run(Function() GetGesamtstunden(lngActYear - 1, SQLConn))
                If IsNothing(lstGesamtstd_Vorjahr) Then
                    ShowStatusInfo("Gesamtstunden konnten nicht geladen werden!", "Red", 2, False)
                    Exit Sub
                End If
                dblGesamtstunden_Jahrvorher = lstGesamtstd_Vorjahr.Keys(0)

                ' The "N" format gives two decimals with group separators, for example 1234.5
                ' becomes "1,234.50" or "1.234,50" depending on culture.
                Gesamtkosten.Text = dblGesamtstunden.ToString("N") & " " & strEinheit
            End If

SetProzentChange:
            Try
                ' A drop is shown in green with a down arrow. Previous 200 and current 150 give
                ' (150 - 200) / 200 * 100 = -25, shown as "-25% zum Vorjahr". Since the current
                ' total is at least 0 here, the previous one is above 0.
                If dblGesamtstunden_Jahrvorher > dblGesamtstunden Then
                    TeBloChaningPercent.Text = CLng((dblGesamtstunden - dblGesamtstunden_Jahrvorher) / Math.Abs(dblGesamtstunden_Jahrvorher) * 100) & "% zum Vorjahr"
                    TeBloChaningPercent.Foreground = Default_Green
                    ImgChangingArrow.Source = New Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_down_green_24px.png"))
                ElseIf dblGesamtstunden_Jahrvorher < dblGesamtstunden Then
                    ' Increase, taken relative to the previous year: previous 100, current 150
                    ' gives (150 - 100) / 100 * 100 = 50, shown as
                    ' "+50%". A previous total of 0 always shows "+100%".
                    TeBloChaningPercent.Text = "+" & CLng((dblGesamtstunden - dblGesamtstunden_Jahrvorher) / Math.Abs(If(dblGesamtstunden_Jahrvorher = 0, dblGesamtstunden, dblGesamtstunden_Jahrvorher)) * 100) & "% zum Vorjahr"
                    TeBloChaningPercent.Foreground = Default_Red
                    ImgChangingArrow.Source = New Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_up_red_24px.png"))
                Else
                    TeBloChaningPercent.Text = "keine Veränderung zum Vorjahr"
                    TeBloChaningPercent.Foreground = Default_SlateGray_Subtitle
                    ImgChangingArrow.Source = New Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/minus_gray_24px.png"))
                    SP_Changing.ToolTip = ""
                End If
            Catch ex As Exception

            End Try

            ' This runs after all three branches and shows the previous year's total with the
            ' current year's unit.
            SP_Changing.ToolTip = "Buchungen " & lngActYear - 1 & ": " & dblGesamtstunden_Jahrvorher.ToString("N") & " " & strEinheit
            SP_Changing.Visibility = Visibility.Visible
        End Using
    End Sub

    ''' <summary>
    ''' Sums hours for the current record and client in the given year, grouped by unit. The loop
    ''' keeps only the last group read, so with several units only one of them is returned. With no
    ''' rows the result maps 0 to an empty unit; a null unit becomes "?". Any exception returns
    ''' Nothing.
    ''' </summary>
    Private Async Function GetGesamtstunden(Year As Long, SQLConn As SqlConnection) As Task(Of Dictionary(Of Double, String))
        Dim intGesamtstunden As Double = 0
        Dim strEinheit As String = ""
        Dim lstGesamtstunden_Einheit As New Dictionary(Of Double, String)

        Try
            strSQL = "SELECT vw_Lohnzuschlagsbuchungen.Einheit, Sum(vw_Lohnzuschlagsbuchungen.Stunden) AS SummevonStunden
            FROM vw_Lohnzuschlagsbuchungen
            WHERE (((vw_Lohnzuschlagsbuchungen.LohnzuschlagID)=@ID) AND ((vw_Lohnzuschlagsbuchungen.ClientID)=@ClientID) AND ((vw_Lohnzuschlagsbuchungen.Year)=@Year))
            GROUP BY vw_Lohnzuschlagsbuchungen.Einheit"

            Using Command = New SqlCommand(strSQL, SQLConn)

                Command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Command.Parameters.AddWithValue("@Year", Year)
                Command.Parameters.AddWithValue("@ID", MainPagePropertys.lngActID)

                Using Reader = Await Command.ExecuteReaderAsync
                    Do While Reader.Read
                        intGesamtstunden = Nz(Reader("SummevonStunden"), 0)
                        strEinheit = Nz(Reader("Einheit"), "?")
                    Loop
                End Using
            End Using

            ' The dictionary always gets exactly one entry, the total as key and the unit as
            ' value.
            lstGesamtstunden_Einheit.Add(intGesamtstunden, strEinheit)

            Return lstGesamtstunden_Einheit
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Only shows a message saying the page has no settings.
    ''' </summary>
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

#Region "Abort, Save and new, Save"
    ''' <summary>
    ''' Sets the flag before saving so the save keeps the values that SetFields_NoticeLockFields
    ''' returns. If validation passed, the form is cleared again for the next record and the save
    ''' buttons stay shown.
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
    ''' Validates through CheckBeforeSave first; any non-empty result is shown as a message and
    ''' nothing is written.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        Dim SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        If MainPagePropertys.boolNew = False Then
            For i = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                Dim ID As Long = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                If ID = 1574312433 OrElse ID = 810759559 OrElse ID = 1064809148 Then
                    Exit For
                End If
            Next
        End If

        ' SaveData returns the record ID, and a value above 0 is treated as success below.
        Dim lngID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
        SQLConn.Close()
        SQLConn.Dispose()

        ' After save-and-next, the change list is refilled with the values from
        ' SetFields_NoticeLockFields, so those entries stay in the list for the next record.
        ' Otherwise the list is emptied.
        If MainPagePropertys.boolSaveAndNext Then
            Dim lstNewValues As List(Of Object) = SetFields_NoticeLockFields(Me)

            MainPagePropertys.lstCheckChanges.Clear()

            For i = 0 To lstNewValues.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstNewValues(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If


        ' Every save leaves the page in edit mode for an existing record, with locked fields
        ' hidden and the save buttons replaced by the normal buttons.
        MainPagePropertys.boolNew = False

        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        If lngID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If
        ' btnSaveAndNext sets this flag before saving, so it must be cleared on the success path.
        ' The early exit on a validation error clears it as well.
        MainPagePropertys.boolSaveAndNext = False
    End Function
#End Region
#End Region

End Class
