' Drives the order management page: it lists orders in the UC_Flexi grid, loads the selected order
' into the detail fields, and saves, deletes or copies orders through stored procedures.
' Page_Initialized first fills lstStatus, then builds the DDB status menu and the colour cache
' DicAuftragsstatus, and only then builds the chart and the handed-on and handed-back lists, which
' read that cache. A grid selection sets the active ID in MainPagePropertys and starts
' TimerSetData. GoSetData then queues the media, status colour and field-lock work on the
' dispatcher. Saving reads the shared flags boolNew, boolSaveAndNext and lstCheckChanges and
' leaves its validation outcome in strCheckBeforeSave.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Geometry
Imports cyneren
Imports cyneren.base
Imports MahApps.Metro
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.IconPacks
Imports Syncfusion.UI.Xaml.Grid
Imports System.Drawing
Imports System.Windows.Markup
Imports System.Windows.Threading.DispatcherOperation
Imports System.Dynamic
Imports System.Windows.Interop
Imports MahApps.Metro.ValidationRules
Imports System.Windows.Media
Imports System.Windows
Imports cyneren.base.Zuschlagsobjekte
Imports System.Windows.Themes
Imports Newtonsoft.Json
Imports cyneren.base.Functions
Imports System.Net.Http
Imports cyneren.base.Stammdaten
Imports cyneren.base.CheckForNecessaryFields
Imports cyneren.base.Auftraege

''' <summary>
''' Code-behind of the order page. Most state that other code reaches goes through MainPagePropertys
''' and the public accessors further down. Fields declared with Dim are private to this page and are
''' rebuilt by RefreshPage.
''' </summary>
Public Class MainPage_Auftragsmanager

    ''' <summary>
    ''' Page descriptor shared with the base helpers. strTableIDField names the grid column that the
    ''' selection handler and the multi-row save loop read to get each order's ID. lngAreaID is
    ''' passed to the media search in GoSetData. The constructor argument is passed through
    ''' unchanged.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(67) With {
        .lngSourceID = 2,
        .lngAreaID = 3,
        .strTableIDField = "AuftragsErinnID",
        .ObjPage = Me
    }
    ''' <summary>
    ''' Holds the selected value of the customer combo. btnKundenVersandMails_Click sets it just
    ''' before it switches in the mail-recipient subpage, so it holds the last customer chosen
    ''' there, not necessarily the one now shown.
    ''' </summary>
    Public lngActKundennummer As Long
    ' The discounts' category of the order page: Page_Rabatte reads it from the active page, SetRabatte lists 'Auftrag'.
    Public strRabRessourceArt As String = "Auftrag"
    ''' <summary>
    ''' Delay timer for loading the detail data. SetPagePrecedureTimer arms it on each selection
    ''' change, and GoSetData stops it before doing the work, so a run of quick selections ends in
    ''' one load.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Outcome of the last save attempt. It is empty when validation passed, holds the validation
    ''' message when it failed, and holds "save_abort" when the user declined the mass change.
    ''' btnSaveAndNext_Click reads it after awaiting the save.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""
    ''' <summary>
    ''' Maps a status name to its brush. FillDDBStatus fills it, RefreshPage clears it, and
    ''' RefreshAuftragsStatus and the two handed-on lists read it. Only the first occurrence of a
    ''' name is stored.
    ''' </summary>
    Dim DicAuftragsstatus As New Dictionary(Of String, SolidColorBrush)
    ''' <summary>
    ''' Status entries as pipe-separated strings. Only the text before the first pipe is used as the
    ''' status name; the whole entry is kept in each menu item's Tag.
    ''' </summary>
    Dim lstStatus As New List(Of String)

    '################################################################################################################################################################################
    '########################################### Allgemeine Funktionen Start ########################################################################################################
    '################################################################################################################################################################################
#Region "Allgemeine Funktionen"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Must come first: it fills lstStatus, which FillDDBStatus below turns into menu items. An
        ' empty list would leave the DDB menu with at most the admin entry.
        ExecStartUpProcedures()

        ' ID to jump to after loading. Only a positive value leads to a focus call at the end of
        ' this handler, once all lists are built.
        Dim lngDBID As Long = GetJumpToID()

        ' The base loader receives the timer and the jump ID as well as the controls, so grid
        ' building and the timer's tick handling are set up here rather than in this page.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More,
                               btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, lngDBID, DDB_Help, True)

        ' In single mode, outside the "cyneren" domain, the edit areas and most side tabs are
        ' locked.
        If boolSingleMode And Environment.UserDomainName.ToLower <> "cyneren" Then
            LockObjects(New List(Of Object) From {WP_Auftrag, GrDetails, btnNew, DDB, UC_Search, mti_Media, mti_Statistik, mti_Rabatte, mti_Historie}, Me)
        End If
        ' One connection is shared by both GPS updates and the status menu build; the statistics
        ' and the two handed-on lists open their own.
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            base.clsGEO.SetGPSFromSKAuftraege(SQLConn)
            base.clsGEO.SetGPSFromMKAuftraege(SQLConn)

            ' Must run after FillLstStatus and before SetWeitergereicht and SetZurückgereicht.
            ' Those two look up each order's status in DicAuftragsstatus; a missing key leaves
            ' the element without a colour.
            FillDDBStatus(SQLConn)

            ' These three run after FillDDBStatus so that the list elements can take their colours
            ' from DicAuftragsstatus.
            SetStatistik()
            SetWeitergereicht()
            SetZurückgereicht()
        End Using

        If lngDBID > 0 Then
            UC_Flexi.SetFocusonID(lngDBID)
        End If

        ' Clears the main window's loading overlay only once every step above has finished,
        ' including the database work.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30)
    End Sub

    Private Sub ExecStartUpProcedures()
        ' Reorients the geography column of the order table before the page reads any geometry,
        ' then loads the status list on the same short-lived connection.
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            'Reorientierung der Geotypen
            base.clsGEO.CheckAndReorientGeotypes("tblAuftragsErinnerung", "Geography", SQLConn)
            'Liste der Status füllen
            FillLstStatus(SQLConn)
        End Using
    End Sub

    Private Sub FillLstStatus(SQLConn As SqlClient.SqlConnection)
        ' Replaces the whole list rather than appending, so repeated calls (as in RefreshPage) do
        ' not duplicate entries.
        lstStatus = base.Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)
    End Sub

    Public Sub SetPageSettings()
        '########################################################################
        'Per Prozedur Seitenvorgaben aus dem Dbo laden 
        '########################################################################
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
        '########################################################################
        ' Alle Comboboxen, welche auf einer Page zur Verfügung gestellt werden
        '                    können/müssen
        '########################################################################
        base.SetValues.SetComboSource_Auftragsstatus(UC_Auftragsstatus.Content.children(0), "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, SQLConn) 'Status
        base.SetValues.SetComboSource_Personaldaten(UC_Name.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn) 'Name
        base.SetValues.SetComboSource_Leistungsbereiche(UC_ProbNr.Content.children(0), "Leistungsbereich|Text", "Leistungsbereich", "ProbNr", lngActClientID, lngActYear, SQLConn)  'Probnr
        base.SetValues.SetComboSource_Kunden(UC_Kundennummer.Content.children(0), "Name|Text", "Name", "Kundennummer", lngActClientID, SQLConn)
        base.SetValues.SetComboSource_Kostentraeger(UC_VerwHauhsID.Content.children(0), "KostentrCode|Text", "KostentrCode", "VerwHauhsID", SQLConn, lngActClientID, lngActYear)
        base.SetValues.SetComboSource_Kostenstellen2(UC_VerwKostenstID.Content.children(0), "VerwBeschr|Text", "VerwBeschr", "VerwKostenstID", lngActClientID, lngActYear, SQLConn)
        base.SetValues.SetComboSource_Sachkonto(UC_SachkontoID.Content.children(0), "VerwBeschr|Text", "VerwBeschr", "VerwKostenstID", SQLConn, lngActClientID, lngActYear)
        base.SetValues.SetComboSource_Prioritäten(UC_Priorität.Content.children(0), "Priorität|Text", "Priorität", "ZustandsID", lngActClientID, SQLConn)
        base.SetValues.SetComboSource_Auftragsart(UC_AuftragsUnterscheid.Content.children(0), "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, SQLConn)
        base.SetValues.SetComboSource_Personaldaten(UC_AusfuehrDurch.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn) 'AuftragAusfuhrDurch

        ' Builds the clerk label: the salutation is put in front with one space only when it is
        ' neither NULL nor empty. For example, salutation "Dr." and name "X" give "Dr. X", while
        ' an empty salutation gives just "X". Rows are limited to the active client and sorted by
        ' name.
        strSQL = "SELECT BearbeiterID, 
        CASE
        WHEN [Anrede] IS NOT NULL AND [Anrede] <> ''
        THEN [Anrede] + ' ' + [Name] 
        ELSE [Name]
        END AS Sachbearbeiter
        FROM tblSachbearbeiter
        WHERE ClientID=" & lngActClientID & "
        ORDER BY [Name]"
        base.SetValues.SetComboSource(UC_BearbeiterID.Content.children(0), strSQL, "Sachbearbeiter|Text", "Sachbearbeiter", "BearbeiterID", SQLConn)

        ' Categories are limited to the client and exclude the one named 'Prüftermine', in line
        ' with the page's views that leave out test dates.
        strSQL = "SELECT tblAuftragserinnerungKategorien.KatKontrID, tblAuftragserinnerungKategorien.Bauwerk
        FROM tblAuftragserinnerungKategorien
        WHERE tblAuftragserinnerungKategorien.Bauwerk<>'Prüftermine' and ClientID=" & lngActClientID & "
        ORDER BY tblAuftragserinnerungKategorien.Bauwerk"
        base.SetValues.SetComboSource(UC_Kategorie.Content.children(0), strSQL, "Bauwerk|Text", "Bauwerk", "KatKontrID", SQLConn)

        ' This source is neither filtered by client nor sorted, so every row of the table is
        ' offered in stored order.
        strSQL = "SELECT tblAuftragFür.AuftrFuerID, tblAuftragFür.AuftragFuer
        FROM tblAuftragFür"
        base.SetValues.SetComboSource(UC_AuftragFür.Content.children(0), strSQL, "AuftragFuer|Text", "AuftragFuer", "AuftrFuerID", SQLConn)
    End Sub

    Private Sub SetStatistik()
        ' Counts orders per status for the active client. The condition Auftragsstatus > '' drops
        ' empty strings and also NULLs, because a comparison with NULL is not true. The largest
        ' group comes first, and the pie chart receives status as both label and key and the count
        ' as value.
        Dim strSQL As String = "SELECT vw_Aufträge_ohne_Prüftermine.Auftragsstatus, Count(vw_Aufträge_ohne_Prüftermine.Auftragsstatus) AS AnzahlvonAuftragsstatus
        FROM vw_Aufträge_ohne_Prüftermine
        GROUP BY vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.ClientID
        HAVING (((vw_Aufträge_ohne_Prüftermine.Auftragsstatus)>'') AND ((vw_Aufträge_ohne_Prüftermine.ClientID)=" & lngActClientID & "))
        ORDER BY Count(vw_Aufträge_ohne_Prüftermine.Auftragsstatus) DESC"
        UCChart_Kuchen.SetStatistik(strSQL, "Auftragsstatus", "Auftragsstatus", "AnzahlvonAuftragsstatus", 3, "", 2, True)
    End Sub

    Private Sub FillDDBStatus(SQLConn As SqlClient.SqlConnection)
        ' Clearing first makes the method safe to call again. The old items go away together with
        ' their Click handlers, because each item is created anew below.
        DDB.Items.Clear()
        For i = 0 To lstStatus.Count - 1
            Dim StatusBez As String = Split(lstStatus(i), "|")(0)
            ' Guards against Add throwing on a duplicate status name. Two entries with the same
            ' name give two menu items but only one colour fetch.
            If DicAuftragsstatus.ContainsKey(StatusBez) = False Then
                DicAuftragsstatus.Add(StatusBez, base.Colors.GetAuftragsColors(StatusBez, lngActClientID, SQLConn))
            End If

            ' The full entry goes into Tag; DDB_Click splits it again to find the matching combo
            ' row. FindResource throws if the template is missing from the resources.
            Dim MI As New MenuItem With {.Tag = lstStatus(i),
                                         .Template = Me.FindResource("Template_DDBMenuItem")}
            Dim MI_SP As New StackPanel With {.Orientation = Orientation.Horizontal}
            ' A 15 by 15 border with corner radius 15 is drawn as a filled circle in the status
            ' colour.
            Dim MI_Border As New Border With {.Background = DicAuftragsstatus.Item(StatusBez),
                                              .BorderThickness = New Thickness(1),
                                              .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                              .Height = 15,
                                              .Width = 15,
                                              .CornerRadius = New CornerRadius(15)}
            ' Hit testing is off so that clicks on the label reach the menu item and raise its
            ' Click.
            Dim MI_TXT As New TextBlock With {.Text = StatusBez,
                                              .IsHitTestVisible = False,
                                              .Margin = New Thickness(15, 0, 0, 0),
                                              .FontWeight = FontWeights.SemiBold,
                                              .FontSize = 13,
                                              .TextAlignment = TextAlignment.Center,
                                              .Foreground = clsThememanager.Default_SlateGray}

            MI_SP.Children.Add(MI_Border)
            MI_SP.Children.Add(MI_TXT)

            MI.Header = MI_SP

            AddHandler MI.Click, AddressOf DDB_Click

            DDB.Items.Add(MI)
        Next

        ' In admin mode only, a trailing "Verwalten" entry is added; it opens the status editor
        ' subpage instead of setting a status.
        If boolAdminMode Then
            Dim MI As New MenuItem With {.Template = Me.FindResource("Template_DDBMenuItem_Edit")}
            Dim MI_TXT As New TextBlock With {.Text = "Verwalten",
                                              .IsHitTestVisible = False,
                                              .Margin = New Thickness(10, 0, 0, 0),
                                              .FontWeight = FontWeights.SemiBold,
                                              .FontSize = 13,
                                              .TextAlignment = TextAlignment.Center,
                                              .Foreground = clsThememanager.Default_Red}
            MI.Header = MI_TXT

            AddHandler MI.Click, AddressOf DDBEditStatus_Click

            DDB.Items.Add(MI)
        End If
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue arrives boxed as Object and is converted to Boolean; the hiding branch does
        ' nothing.
        If CBool(e.NewValue) Then
            '########################################################################################
            '#  Festlegen was alles passieren soll, wenn man wieder zur Seite zurückkehrt           #
            '########################################################################################

            PageVisibleChange_ToVisible(MainPagePropertys)
        Else
            '########################################################################### 
            '# Bestimmungen festlegen was passieren soll, wenn man die Seite verlässt ( nur bei Bedarf )
            '############################################################################  
        End If
    End Sub

#End Region
    '################################################################################################################################################################################
    '########################################### Allgemeine Funktionen Ende #########################################################################################################
    '################################################################################################################################################################################
#Region "Menüleiste"

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        '#####################################################################################
        '# Startet den Vorgang um einen neuen Datensatz anzulegen einzutragen
        '#####################################################################################  
        If btnNew.Visibility <> Visibility.Collapsed Then
            ' boolNew sends the next save down the insert path and turns off the mass-change
            ' prompt and the dependency check.
            MainPagePropertys.boolNew = True   'zur Steuerung ob wir einen Neuanlegen oder speichern

            ' The status menu and its colour border stay disabled while a new order is entered;
            ' BtnAbort_Click turns them back on.
            DDB.IsEnabled = False
            brdAuftragsstatus.IsEnabled = False

            ' Level 0 enables every tracked field except UC_ErledigtAm before the fields are reset
            ' for a new record.
            LockFields(0)
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)
        End If
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Runs the save without awaiting it; the click handler returns while dialogs or database
        ' work may still be pending.
        SaveWithoutLockScreen()
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Set before the save so that, on success, SaveWithoutLockScreen keeps the locked fields
        ' in lstCheckChanges for the next record instead of clearing the list.
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()

        ' Empty means validation passed and no mass change was declined. boolSaveAndNext is reset
        ' only after a save with a nonzero result. Only when both hold is the form cleared for the
        ' next order.
        If Len(strCheckBeforeSave) = 0 AndAlso Not MainPagePropertys.boolSaveAndNext Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' The page has no settings; the dialog only informs the user.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Public Async Sub DeleteFlexiRow()
        '##########################################################################################
        '# Liest die Prozedur zum Löschen von Datensätzen in Flexi aus und lässt die user den Löschvorgang bestätigen
        '#####################################################################################
        If Await ShowMessageBox(CurrentWindow, "Löschen", "Soll der Auftrag wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
            UC_Flexi.GetDGMain()
            Dim lngResult As Long = Await SQL_Delete(MainPagePropertys.lngActID)
            If lngResult > 0 Then
                ' lngOldID is set to the deleted ID, and the grid rebuild is given that ID as its
                ' focus argument.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.lngOldID, -1, 0, False)
                ShowStatusInfo("Auftrag gelöscht", "Green", 1, False)
            End If
        End If
    End Sub

    Public Async Sub CopyFlexiRow()
        '#####################################################################################
        '# kopiert einen datensatz - jedoch rekursiv 
        '#    - Es wird lediglich der Haupt-datensatz kopiert, weitere Kindrecords werden nicht angelegt  
        '#####################################################################################
        Dim lngNewID As Long

        ' The confirmation dialog appears first; with unsaved changes in lstCheckChanges a "Ja"
        ' answer leads to nothing.
        If Await ShowMessageBox(CurrentWindow, "Duplizieren", "Soll der ausgewählte Datensatz wirklich dupliziert werden?", "Ja", "Nein", "", "", 0) AndAlso MainPagePropertys.lstCheckChanges.Count = 0 Then
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Dim lstParameter As New List(Of String)
                ' Parameters are kept as "name=value" strings and joined into one EXECUTE
                ' statement below.
                lstParameter.Add("@tintUpdDel=4")
                lstParameter.Add("@intAuftragsErinnID=" & MainPagePropertys.lngActID)

                Dim strSQL As String = "EXECUTE [dbo].[Auftrag_Buchung]"
                ' Each parameter is followed by ", " and the last two characters are cut off. For
                ' ID 17 this gives "EXECUTE [dbo].[Auftrag_Buchung] @tintUpdDel=4,
                ' @intAuftragsErinnID=17".
                For i = 0 To lstParameter.Count - 1
                    strSQL = strSQL & " " & lstParameter(i) & ", "
                Next
                strSQL = Left(strSQL, Len(strSQL) - 2)

                Dim dt As New DataTable
                dt = base.SQL.GetValuesFromSQLDT(strSQL, SQLConn, 0)
                If Not IsNothing(dt) Then
                    If dt.Rows.Count > 0 Then
                        ' Reads the first result row: when column 2 is "error", column 1 is shown
                        ' in red. Otherwise, with more than one column, column 0 is taken as the
                        ' new record's ID and column 1 as the success message.
                        If dt.Rows(0).ItemArray(2) = "error" Then
                            ShowStatusInfo(dt.Rows(0).ItemArray(1), "Red", 2, False)
                        ElseIf dt.Rows(0).ItemArray.Length > 1 Then
                            lngNewID = dt.Rows(0).ItemArray(0)
                            ShowStatusInfo(dt.Rows(0).ItemArray(1), "Green", 2.5, False)
                        Else
                            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
                        End If
                    End If
                Else
                    MsgBox("Fehler")
                End If

                ' The grid is rebuilt without a focus ID and the focus is then moved to the copy.
                ' After an error lngNewID is still 0, and that 0 is what the focus call receives.
                SetStatistik()
                Dim lngFocusID As Long = lngNewID
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, -1, -1, 0, False)
                UC_Flexi.SetFocusonID(lngFocusID)
            End Using
        End If
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        ' Asks for confirmation only when there are pending changes; with none, the abort goes
        ' through at once.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then  'soll abfragen ob der user wirklich abbrechen möchte eine eingabe tätigte
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        ' Leaves edit mode and refocuses lngOldID, the last selected order, then re-enables the
        ' status controls that btnNew_Click disabled.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        DDB.IsEnabled = True
        brdAuftragsstatus.IsEnabled = True
    End Sub

    Private Async Function SaveWithoutLockScreen() As Task
        ' Saving runs only in admin mode or when the user's domain is "cyneren", compared in
        ' lower case. Otherwise nothing happens and strCheckBeforeSave keeps its previous value.
        If boolAdminMode OrElse Environment.UserDomainName.ToLower = "cyneren" Then
            ' The result is stored in the field rather than a local, because btnSaveAndNext_Click
            ' inspects it after awaiting this function.
            strCheckBeforeSave = Mod_PageSettings.CheckBeforeSave(Me, False, True)

            If Len(strCheckBeforeSave) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Else
                ' For existing orders the mass-change check may ask the user. A decline is
                ' recorded as "save_abort" so that save-and-next does not clear the form.
                If Not MainPagePropertys.boolNew AndAlso Not CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) Then
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                End If

                ' The small overlay is shown only once validation passed; every later exit path
                ' hides it again.
                SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)

                Dim lngNewID As Long
                If MainPagePropertys.boolNew Then
                    ' The status is set to "angefragt" before the values are collected, so a new
                    ' order is stored with that status if the combo offers it.
                    SetAngefragt()
                    lngNewID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), lngActYear)
                Else
                    ' Each selected row is checked for dependencies and then updated on its own.
                    ' lngNewID ends up holding the result of the last row that passed. For
                    ' example, with rows 10, 11 and 12 selected and 12 failing the check, it holds
                    ' the result of updating 11.
                    For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                        Dim lngID As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)
                        If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew, 0, lngID), lngActYear) Then
                            lngNewID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, lngID), lngActYear)
                        End If
                    Next
                End If

                ' A result of 0 means nothing was saved. Edit mode, boolNew and boolSaveAndNext
                ' stay as they are, so the user can correct the input and try again.
                If lngNewID = 0 Then
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                Else
                    If MainPagePropertys.boolSaveAndNext Then
                        ' For save-and-next the change list is seeded with the fields returned by
                        ' SetFields_NoticeLockFields instead of being emptied.
                        Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                        MainPagePropertys.lstCheckChanges.Clear()
                        For i = 0 To lstLockFields.Count - 1
                            MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                        Next
                    Else
                        MainPagePropertys.lstCheckChanges.Clear()
                    End If

                    MainPagePropertys.boolNew = False
                    SetFields_LockVisibility(Visibility.Collapsed, Me)
                    ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

                    ' A positive ID is focused after the rebuild. The else branch can only be
                    ' reached with a negative result, because 0 was handled above.
                    If lngNewID > 0 Then
                        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngNewID, -1, 0, False)
                        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
                    Else
                        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
                        ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
                    End If

                    ' Reset only after a nonzero result; btnSaveAndNext_Click reads this flag to
                    ' decide whether to clear the form.
                    MainPagePropertys.boolSaveAndNext = False
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True for a new record (ID 0) without asking the database. Otherwise it sends the
    ''' changed values to the dependency procedure and returns False as soon as a row of the first
    ''' result set has msgType "error".
    ''' </summary>
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        Dim boolResult As Boolean = True
        If lngID = 0 Then
            Return boolResult
        End If

        Dim lstValues As List(Of String)
        If lngID = 0 Then
            lstValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
        Else
            lstValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Date.MinValue, True)
        End If

        Try
            Dim clsProc As New clsSQL_Proc
            clsProc.ProcName = "dbo.Auftrag_checkForDependencies"
            clsProc.TableTypeName = "dbo.tblt_Auftrag_Values"
            clsProc.ProcParameterName = "@auftValuesToCheckForDepend"
            clsProc.DT.Columns.Add(clsProc.CreateColumn("AuftragsErinnID", GetType(Integer)))
            clsProc.DT.Columns.Add(clsProc.CreateColumn("auftragColumnName", GetType(String)))
            clsProc.DT.Columns.Add(clsProc.CreateColumn("auftragValue", GetType(String)))

            ' Each value string is split on "|" into ID, column and value. Only part 2 is taken as
            ' the value, so "17|Auftrag|A|B" sends "A".
            For i = 0 To lstValues.Count - 1
                clsProc.CreateRow()
                clsProc.SetRowValue("AuftragsErinnID", Split(lstValues(i), "|")(0))
                clsProc.SetRowValue("auftragColumnName", Split(lstValues(i), "|")(1))
                clsProc.SetRowValue("auftragValue", Split(lstValues(i), "|")(2))
                clsProc.AddRow(clsProc.DataRow)
            Next

            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Using SQLCMD As New SqlClient.SqlCommand(clsProc.ProcName, SQLConn)
                    SQLCMD.CommandType = CommandType.StoredProcedure
                    ' The DataTable is sent as a table-valued parameter; the type name must match
                    ' the server table type, and the columns must be in the order added above.
                    Dim SQLParam As SqlClient.SqlParameter = SQLCMD.Parameters.AddWithValue(clsProc.ProcParameterName, clsProc.DT)
                    SQLParam.SqlDbType = SqlDbType.Structured
                    SQLParam.TypeName = clsProc.TableTypeName

                    ' Walks every result set but inspects only the first (index 0). The Do…Loop
                    ' While form reads that first set before NextResult is ever called.
                    Using SQLReader As SqlClient.SqlDataReader = SQLCMD.ExecuteReader
                        Dim lngResultSet As Long = 0
                        Do
                            Select Case lngResultSet
                                Case 0
                                    If SQLReader.HasRows Then
                                        While SQLReader.Read
                                            If CStr(SQLReader("msgType")).ToLower = "error" Then
                                                ' Returning inside the nested Using blocks still
                                                ' disposes the reader, command and connection.
                                                Return False
                                            End If
                                        End While
                                    End If
                            End Select
                            lngResultSet += 1
                        Loop While SQLReader.NextResult
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' An exception is only shown in a message box; execution then reaches the final
            ' Return, so the function returns True.
            MsgBox(ex.Message)
        End Try

        Return boolResult
    End Function

    ''' <summary>
    ''' Deletes one order inside a ReadCommitted transaction and returns the numeric msgText of an
    ''' "ok" row, or 0 when the user cancels, an error row comes last, or an exception occurs.
    ''' </summary>
    Private Async Function SQL_Delete(ID As Long) As Task(Of Long)
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim strSQL As String = ""
        Dim lngResult As Long

        ' The batch declares a table variable of the ID table type, inserts the single ID into it
        ' and passes it to the delete procedure together with the current user ID.
        strSQL = "DECLARE @valToInsert dbo.tblt_Auftrag_AuftragsErinnID
        INSERT INTO  @valToInsert(AuftragsErinnID)
        VALUES (" & ID & ")
	    EXEC dbo.Auftrag_Delete
		@auftIdsToDelete  = @valToInsert, @userID  = " & lngActUserID

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim SQLTrans As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCMD As New SqlClient.SqlCommand(strSQL, SQLConn, SQLTrans)
                Try
                    Using SQLReader As SqlClient.SqlDataReader = SQLCMD.ExecuteReader
                        While SQLReader.Read
                            Dim strMsgNumber As String = SQLReader("msgNumber")
                            strMsgType = SQLReader("msgType")
                            ' strMsgType is overwritten by every row, so the type of the last row
                            ' read decides the return value below. For example, an "ok" row with 5
                            ' followed by an "error" row returns 0 and shows the error.
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    If IsNumeric(SQLReader("msgText")) Then
                                        lngResult = SQLReader("msgText")
                                    End If
                                Case "warning"
                                    strMsgText = SQLReader("msgText")
                                    ' The user is asked while the reader and transaction are still
                                    ' open. "Nein" rolls back and returns 0 right away, skipping
                                    ' the commit.
                                    If Not Await ShowMessageBox(CurrentWindow, "Frage", strMsgText, "Ja", "Nein", "", "", 0) Then
                                        SQLTrans.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    ' Error texts are collected and joined with line breaks so
                                    ' that all of them appear in one dialog.
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = SQLReader("msgText")
                                    Else
                                        strMsgText = strMsgText & vbCrLf & SQLReader("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    ' Commit runs whenever reading finishes without an exception; error rows only
                    ' affect the message and the return value, not whether the commit happens.
                    SQLTrans.Commit()
                Catch ex As Exception
                    ' Any exception during execution or reading is turned into an error outcome
                    ' and the transaction is rolled back.
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using

        Select Case strMsgType.ToLower
            Case "ok"
                ' An "ok" row whose msgText is not numeric leaves lngResult at 0, so the caller
                ' treats it as nothing deleted.
                Return lngResult
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "", 0)
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Inserts a new order (ID 0) or updates an existing one from lstCheckChanges. It returns the
    ''' numeric msgText of the final "ok" row, or 0 after an error row or an exception.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim lngResult As Long
        Dim lstValues As List(Of String)

        ' A new record gets the client ID, user name and current time from GetSaveValues; an
        ' update passes 0, an empty name and Date.MinValue instead.
        If lngID = 0 Then
            lstValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
        Else
            lstValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Date.MinValue, True)
        End If

        Dim clsProc As New clsSQL_Proc
        ' The insert table type has no ID column, while the update type starts with
        ' AuftragsErinnID. That is why the ID column is added only for updates.
        If lngID = 0 Then
            clsProc.ProcName = "dbo.Auftrag_INSERT"
            clsProc.TableTypeName = "dbo.tblt_Auftrag_ValuesToInsert"
            clsProc.ProcParameterName = "@auftValuesToInsert"
        Else
            clsProc.ProcName = "dbo.Auftrag_Update"
            clsProc.TableTypeName = "dbo.tblt_Auftrag_Values"
            clsProc.ProcParameterName = "@auftValuesToUpdate"
            clsProc.DT.Columns.Add(clsProc.CreateColumn("AuftragsErinnID", GetType(Integer)))
        End If
        clsProc.DT.Columns.Add(clsProc.CreateColumn("auftragColumnName", GetType(String)))
        clsProc.DT.Columns.Add(clsProc.CreateColumn("auftragValue", GetType(String)))

        For i = 0 To lstValues.Count - 1
            clsProc.CreateRow()
            ' The ID cell is filled only for updates, matching the column added above; for inserts
            ' the first part of each value string is ignored.
            If lngID <> 0 Then
                clsProc.SetRowValue("AuftragsErinnID", Split(lstValues(i), "|")(0))
            End If
            clsProc.SetRowValue("auftragColumnName", Split(lstValues(i), "|")(1))
            clsProc.SetRowValue("auftragValue", Split(lstValues(i), "|")(2))
            clsProc.AddRow(clsProc.DataRow)
        Next

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim SQLTrans As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCMD As New SqlClient.SqlCommand(clsProc.ProcName, SQLConn, SQLTrans)
                SQLCMD.CommandType = CommandType.StoredProcedure
                Dim SQLParam As SqlClient.SqlParameter = SQLCMD.Parameters.AddWithValue(clsProc.ProcParameterName, clsProc.DT)
                SQLParam.SqlDbType = SqlDbType.Structured
                SQLParam.TypeName = clsProc.TableTypeName
                ' Both procedures also receive the acting user's ID as a plain parameter next to
                ' the table-valued one.
                SQLCMD.Parameters.AddWithValue("@userID", lngActUserID)
                Try
                    Using SQLReader As SqlClient.SqlDataReader = SQLCMD.ExecuteReader
                        While SQLReader.Read
                            Dim strMsgNumber As String = SQLReader("msgNumber")
                            strMsgType = SQLReader("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    If IsNumeric(SQLReader("msgText")) Then
                                        lngResult = SQLReader("msgText")
                                    End If
                                ' Unlike SQL_Delete, warnings are not shown here; a warning row
                                ' still becomes the current msgType and, if it comes last, makes
                                ' the result 0.
                                Case "warning"
                                Case "error"
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = SQLReader("msgText")
                                    Else
                                        strMsgText = strMsgText & vbCrLf & SQLReader("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    ' Commit happens after all rows are read without an exception, whatever
                    ' msgType they carried.
                    SQLTrans.Commit()
                Catch ex As Exception
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using

        Select Case strMsgType.ToLower
            Case "ok"
                ' The ID from the "ok" row is what the caller focuses in the grid after rebuilding
                ' it.
                Return lngResult
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "", 0)
                Return 0
            Case Else
                Return 0
        End Select
    End Function

#End Region
    '################################################################################################################################################################################
    '########################################### Menüleiste Ende   ## ###############################################################################################################
    '################################################################################################################################################################################
#Region "Flexi"

    ''' <summary>
    ''' Accessors that hand the page's grid control, map control and data grid to callers outside
    ''' this class.
    ''' </summary>
    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        'bei jedem DGreftechten der Datenmenge wird diese prozedur durchgelaufen und
        'als erstes das lngActID gesetzt und die anderen daten im Details geladen
        MainPagePropertys.boolAllowChanges = True

        ' When selection changes are suppressed, neither the fields, the map nor the timer are
        ' touched.
        If Not MainPagePropertys.boolDontAllowSelectionChange Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' The ID is read from the row's strTableIDField column; lngOldID copies it so that
                ' abort and delete can refocus the same order.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                SetFields(MainPagePropertys.strTableIDField, Me)

                ' The map follows the grid unless the map control has switched this off.
                If UC_Map.boolDontMakeView = False Then
                    'Kartendaten zum Auftrag setzen
                    UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
                End If
            End If

            ' The timer is restarted even when no row is selected, so GoSetData still runs with
            ' the previous lngActID.
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

#End Region
    '################################################################################################################################################################################
    '########################################### Flexi # ############################################################################################################################
    '################################################################################################################################################################################
#Region "Sonstiges"
    Public Sub RefreshPage()
        'Per Prozedur wie bei Seite laden sollen alle notwendigen Parameter geladen werden für die Übersicht
        DicAuftragsstatus.Clear()
        lstStatus.Clear()
        base.Colors.ResetDicAuftragsColors()

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            FillLstStatus(SQLConn)
            FillDDBStatus(SQLConn)
        End Using

        ' Reapplies the colour of the status currently shown in the DDB, using the freshly loaded
        ' brushes.
        RefreshAuftragsStatus(DDB.Content)
    End Sub

    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stopping the timer makes each scheduled load run once, however many ticks would follow.
        If TimerSetData.IsEnabled Then
            TimerSetData.Stop()
        End If

        ' Each step is queued on the dispatcher; operations queued at the same priority run in the
        ' order they were queued, so LockPage runs after the status colour is refreshed. Each
        ' lambda reads the page state at the moment it runs.
        Me.Dispatcher.InvokeAsync(Sub()
                                      UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True)
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      ' The DDB caption and border colour follow the text of the
                                      ' status combo, which SetFields filled for the selected
                                      ' order.
                                      RefreshAuftragsStatus(UC_Auftragsstatus.Content.children(0).text)
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetBuchungen()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetZusatz()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      LockPage()
                                  End Sub)
    End Sub

    Private Async Sub SetBuchungen()
    End Sub

    Private Async Sub SetZusatz()
    End Sub

    ''' <summary>
    ''' Lists the discounts and surcharges of the active order in the Auftrag category as elements
    ''' in SP_Rabatte, and writes their count into the tab header.
    ''' </summary>
    Private Async Sub SetRabatte()
        SP_Rabatte.Children.Clear()

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim strSQL As String = "SELECT tblRabattRessourcen.RabRessource, tblRabattZuschlag.RabZuschlProz, tblRabattZuschlag.VisibleInRechnung
            FROM tblRabattRessourcen INNER JOIN tblRabattZuschlag ON tblRabattRessourcen.RabResID = tblRabattZuschlag.RabResID
            WHERE (((tblRabattZuschlag.RabKategoriePK)=" & MainPagePropertys.lngActID & ") AND ((tblRabattRessourcen.RabRessourceArt)='Auftrag'))"

            ' The reader is obtained on a worker thread; after the await, the loop that adds
            ' controls continues on the UI thread.
            Dim SQLReader As SqlClient.SqlDataReader = Await Task.Run(Function() base.SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            If Not IsNothing(SQLReader) Then
                If SQLReader.HasRows Then
                    UC_NoData.Visibility = Visibility.Collapsed
                    While SQLReader.Read
                        Dim ObjColor As Object = Nothing
                        Dim ObjColorRight As Object
                        Dim strSubTitle As String

                        ' The background colour depends on the resource type; any type not listed
                        ' gets the Rosa resource.
                        Select Case SQLReader("RabRessource")
                            Case "Personal"
                                ObjColor = clsThememanager.Default_Yellow_Dark
                            Case "Fahrzeuge"
                                ObjColor = Me.FindResource("Default_Blue_Light")
                            Case "Material"
                                ObjColor = Me.FindResource("Default_Brown")
                            Case "Fremdkosten"
                                ObjColor = Me.FindResource("Default_Orange")
                            Case "Sonstiges"
                                ObjColor = Me.FindResource("Default_Lila")
                            Case "FreiLager"
                                ObjColor = clsThememanager.Default_Green
                            Case Else
                                ObjColor = Me.FindResource("Default_Rosa")
                        End Select

                        strSubTitle = ""
                        ' Positive percentages are surcharges shown in green; zero and negative
                        ' ones are labelled as discounts in red. For example, 10 on Material gives
                        ' "Zuschlag auf Material" and "10 %", while -5 gives "Rabatt auf Material"
                        ' and "-5 %".
                        If SQLReader("RabZuschlProz") > 0 Then
                            ObjColorRight = clsThememanager.Default_Green
                            strSubTitle = "Zuschlag auf " & SQLReader("RabRessource")
                        Else
                            ObjColorRight = clsThememanager.Default_Red
                            strSubTitle = "Rabatt auf " & SQLReader("RabRessource")
                        End If

                        Dim UC_Rabatt As New UC_ElementAssigned With {
                            .UC_Title = SQLReader("RabRessource"),
                            .UC_ElementBackground = ObjColor,
                            .UC_SubTitleRightForeground = ObjColorRight,
                            .UC_SubTitle = strSubTitle,
                            .UC_SubTitleRight = SQLReader("RabZuschlProz") & " %",
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_ShowMouseOverEffect = True
                        }
                        AddHandler UC_Rabatt.MouseDoubleClick, AddressOf MI_EditRabatte_Click
                        SP_Rabatte.Children.Add(UC_Rabatt)
                    End While
                Else
                    UC_NoData.Visibility = Visibility.Visible
                End If
            Else
                UC_NoData.Visibility = Visibility.Visible
            End If

            ' The reader is not in a Using block, so it is closed here before the connection is
            ' disposed.
            If Not IsNothing(SQLReader) Then
                SQLReader.Close()
            End If
        End Using

        ' The header shows the number of elements added; with no rows it reads "Rabatte (0)".
        CType(mti_Rabatte.Header, UC_TabItemHaeder).UC_Title = "Rabatte (" & SP_Rabatte.Children.Count & ")"
    End Sub

    ''' <summary>
    ''' Lists open orders with Status 1 that the user's department handed to a department with a
    ''' higher ID, newest first. Each element has one menu entry, "Zurückreichen".
    ''' </summary>
    Private Sub SetWeitergereicht()
        SP_Weitergereicht.Children.Clear()

        ' GetActAbteilID returns 0 for a user without a department, so both lists then search for
        ' VonAbteilID 0.
        Dim lngAbteilID As Long = GetActAbteilID()

        Dim strSQL As String = "SELECT vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftrag, tblAuftrGenehmAbteil.AbteilName, vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.GenehmBemerk, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftragsstatus 
        FROM vw_Aufträge_ohne_Prüftermine_Berechtigt LEFT JOIN tblAuftrGenehmAbteil ON vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID = tblAuftrGenehmAbteil.AbteilID
        WHERE (((vw_Aufträge_ohne_Prüftermine_Berechtigt.Erledigt)=0) AND ((vw_Aufträge_ohne_Prüftermine_Berechtigt.Status)=1)) 
        GROUP BY vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftrag, tblAuftrGenehmAbteil.AbteilName, vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.GenehmBemerk, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftragsstatus
        HAVING vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID=@VonAbteilID AND vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID > @ZuAbteilID 
        ORDER BY vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID DESC"
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCMD = New SqlClient.SqlCommand(strSQL, SQLConn)
                ' Both parameters get the same department ID. With ID 3, rows must have
                ' VonAbteilID 3 and ZuAbteilID 4 or higher.
                SQLCMD.Parameters.AddWithValue("@VonAbteilID", lngAbteilID)
                SQLCMD.Parameters.AddWithValue("@ZuAbteilID", lngAbteilID)
                Using SQLReader = SQLCMD.ExecuteReader
                    While SQLReader.Read
                        Dim lngAuftragID As Long = SQLReader("AuftragsErinnID")
                        Dim strAuftrag As String = SQLReader("Auftrag")
                        Dim strAuftragsstatus As String = If(IsDBNull(SQLReader("Auftragsstatus")), "", CStr(SQLReader("Auftragsstatus")))
                        ' The status lookup needs FillDDBStatus to have run. A status missing
                        ' from the dictionary leaves the element without a colour.
                        Dim UC_Auftrag As New UC_ElementAssigned With {
                            .UC_Title = "Auftrag " & lngAuftragID,
                            .UC_SubTitle = strAuftrag,
                            .UC_ElementBackground = If(DicAuftragsstatus.ContainsKey(strAuftragsstatus), DicAuftragsstatus(strAuftragsstatus), Nothing),
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_SubTitleWrap = TextWrapping.NoWrap,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0)
                                }
                        ' The element's own drop-down is emptied and given exactly one entry, so
                        ' no default items remain.
                        Dim ObjDDBAuftrag As ItemsControl = UC_Auftrag.ObjDDB
                        ObjDDBAuftrag.Items.Clear()
                        Dim MI_AuftragSchnellansicht As New MenuItem With {
                                .Header = "Zurückreichen",
                                .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        ObjDDBAuftrag.Items.Add(MI_AuftragSchnellansicht)
                        AddHandler MI_AuftragSchnellansicht.Click, AddressOf MI_Zurückreichen_Click
                        SP_Weitergereicht.Children.Add(UC_Auftrag)
                    End While
                End Using
            End Using
        End Using
        ' The section title shows the number of listed orders.
        TeBlo_Weitergereicht.Text = "Weitergereicht (" & SP_Weitergereicht.Children.Count & ")"
    End Sub
    ''' <summary>
    ''' Mirror of SetWeitergereicht for orders with Status 1 replaced by 2: it lists rows sent from
    ''' the user's department to a department with a lower ID, each offering "Weiterreichen".
    ''' </summary>
    Private Sub SetZurückgereicht()
        SP_Zurückgereicht.Children.Clear()

        Dim lngAbteilID As Long = GetActAbteilID()

        Dim strSQL As String = "SELECT vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftrag, tblAuftrGenehmAbteil.AbteilName, vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.GenehmBemerk, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftragsstatus 
        FROM vw_Aufträge_ohne_Prüftermine_Berechtigt LEFT JOIN tblAuftrGenehmAbteil ON vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID = tblAuftrGenehmAbteil.AbteilID 
        WHERE (((vw_Aufträge_ohne_Prüftermine_Berechtigt.Erledigt)=0) AND ((vw_Aufträge_ohne_Prüftermine_Berechtigt.Status)=2)) 
        GROUP BY vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftrag, tblAuftrGenehmAbteil.AbteilName, vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID, vw_Aufträge_ohne_Prüftermine_Berechtigt.GenehmBemerk, vw_Aufträge_ohne_Prüftermine_Berechtigt.Auftragsstatus 
        HAVING vw_Aufträge_ohne_Prüftermine_Berechtigt.ZuAbteilID < @ZuAbteilID AND  vw_Aufträge_ohne_Prüftermine_Berechtigt.VonAbteilID = @VonAbteilID
        ORDER BY vw_Aufträge_ohne_Prüftermine_Berechtigt.AuftragsErinnID DESC"
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCMD = New SqlClient.SqlCommand(strSQL, SQLConn)
                ' With department ID 3, rows need VonAbteilID 3 and ZuAbteilID 2 or lower.
                SQLCMD.Parameters.AddWithValue("@VonAbteilID", lngAbteilID)
                SQLCMD.Parameters.AddWithValue("@ZuAbteilID", lngAbteilID)
                Using SQLReader = SQLCMD.ExecuteReader
                    While SQLReader.Read
                        Dim lngAuftragID As Long = SQLReader("AuftragsErinnID")
                        Dim strAuftrag As String = SQLReader("Auftrag")
                        Dim strAuftragsstatus As String = If(IsDBNull(SQLReader("Auftragsstatus")), "", CStr(SQLReader("Auftragsstatus")))
                        Dim UC_Auftrag As New UC_ElementAssigned With {
                            .UC_Title = "Auftrag " & lngAuftragID,
                            .UC_SubTitle = strAuftrag,
                            .UC_ElementBackground = If(DicAuftragsstatus.ContainsKey(strAuftragsstatus), DicAuftragsstatus(strAuftragsstatus), Nothing),
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_SubTitleWrap = TextWrapping.NoWrap,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0)
                                }
                        Dim ObjDDBAuftrag As ItemsControl = UC_Auftrag.ObjDDB
                        ObjDDBAuftrag.Items.Clear()
                        Dim MI_AuftragSchnellansicht As New MenuItem With {
                                .Header = "Weiterreichen",
                                .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        ObjDDBAuftrag.Items.Add(MI_AuftragSchnellansicht)
                        AddHandler MI_AuftragSchnellansicht.Click, AddressOf MI_Weiterreichen_Click
                        SP_Zurückgereicht.Children.Add(UC_Auftrag)
                    End While
                End Using
            End Using
        End Using
        ' The section title shows how many orders were handed back.
        TeBlo_Zurückgereicht.Text = "Zurückgereicht (" & SP_Zurückgereicht.Children.Count & ")"
    End Sub
    ''' <summary>
    ''' Looks up the department of the current login name and takes only the first row. With no row,
    ''' the function returns the default 0.
    ''' </summary>
    Private Function GetActAbteilID() As Long
        Dim AbteilID As Long
        Dim strSQL As String = "SELECT AbteilID FROM vw_AuftragsGenehmigungPersonal WHERE NTUser=@NTUser"
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCMD = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCMD.Parameters.AddWithValue("@NTUser", strActUsername)
                Using SQLReader = SQLCMD.ExecuteReader
                    If SQLReader.Read Then
                        AbteilID = SQLReader("AbteilID")
                    End If
                End Using
            End Using
        End Using
        Return AbteilID
    End Function

    Private Async Sub MI_Zurückreichen_Click(sender As Object, e As RoutedEventArgs)
        ' This entry, Weiterreichen and btnShowBemerkung1 all open the same approval-remark
        ' subpage.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_Genehmigungsbemerkung.xaml")
    End Sub

    Private Async Sub MI_Weiterreichen_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_Genehmigungsbemerkung.xaml")
    End Sub

    ''' <summary>
    ''' For an existing order, asks the master-data check procedure whether the order is already
    ''' booked. A returned row shows its column 1 as the info banner and picks the lock level from
    ''' column 0: "1" gives level 2 and "2" gives level 3.
    ''' </summary>
    Private Sub CheckBebucht()
        'prüfen ob Auftrag bebuchtist
        If Not MainPagePropertys.boolNew Then
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Dim strSQL As String = "EXECUTE [dbo].[Check_Auftrag_Stammdaten] @AuftragsID = " & MainPagePropertys.lngActID
                Dim dt As New DataTable
                dt = base.SQL.GetValuesFromSQLDT(strSQL, SQLConn)
                If Not IsNothing(dt) Then
                    If dt.Rows.Count > 0 Then
                        'Locken aller Felder und einblenden der Bemerkung
                        TeBloInfo_Neu.UC_Title = CStr(dt.Rows(0).ItemArray(1))
                        TeBloInfo_Neu.Visibility = Visibility.Visible
                        ' Any other code only shows the banner and leaves the field locks
                        ' unchanged; an empty result leaves both the banner and the locks as they
                        ' were.
                        Select Case dt.Rows(0).ItemArray(0)
                            Case Is = "1"
                                LockFields(2)
                            Case Is = "2"
                                LockFields(3)
                        End Select
                    End If
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Sets the enabled state of every UserControl on the page whose type name is in lstUC;
    ''' controls of other types are not touched. Levels 2 and 3 enable everything they do not
    ''' disable.
    ''' </summary>
    Private Sub LockFields(LockState As Integer)
        Select Case LockState
            ' Level 0 leaves UC_ErledigtAm in whatever state it had rather than disabling it, and
            ' hides the info banner.
            Case Is = 0 'entsperren aller Felder bis auf das Abrechnungsdatum
                For Each obj As Object In FindLogicalChildren(Of UserControl)(Me)
                    If lstUC.Contains(obj.GetType().Name) Then
                        If obj.Name <> "UC_ErledigtAm" Then
                            obj.isenabled = True
                        End If
                    End If
                Next
                TeBloInfo_Neu.Visibility = Visibility.Collapsed
            ' Level 1 disables every tracked control; the DDB status menu is not a tracked
            ' control, so status can still be set through it.
            Case Is = 1 'sperren der Felder bis auf Auftragsstatus
                For Each obj As Object In FindLogicalChildren(Of UserControl)(Me)
                    If lstUC.Contains(obj.GetType().Name) Then
                        obj.isenabled = False
                    End If
                Next
            Case Is = 2 'entsperren aller Felder bis auf Beschreibung und Erledigtdatum
                For Each obj As Object In FindLogicalChildren(Of UserControl)(Me)
                    If lstUC.Contains(obj.GetType().Name) Then
                        If obj.Name = "UC_Auftragsbeschreibung" Or obj.Name = "UC_ErledigtAm" Then
                            obj.isenabled = False
                        Else
                            obj.isenabled = True
                        End If
                    End If
                Next
            ' The listed controls are matched by reference with Contains, and UC_ErledigtAm by
            ' name; all are disabled, the rest enabled.
            Case Is = 3 'Entsperren aller Felder bis auf Erledigtdatum, MWst, Vorkosten, Auftrag für, Verw_HaushID, Sachkonto, Verw_Kostenstellenid, Kundennummer
                Dim lstControls As New List(Of UserControl)
                lstControls.Add(UC_MWSt)
                lstControls.Add(UC_Vorkkosten)
                lstControls.Add(UC_AuftragFür)
                lstControls.Add(UC_VerwHauhsID)
                lstControls.Add(UC_SachkontoID)
                lstControls.Add(UC_VerwKostenstID)
                lstControls.Add(UC_Kundennummer)

                For Each obj As Object In FindLogicalChildren(Of UserControl)(Me)
                    If lstUC.Contains(obj.GetType().Name) Then
                        If lstControls.Contains(obj) Or
                            obj.Name = "UC_ErledigtAm" Then

                            obj.isenabled = False
                        Else
                            obj.isenabled = True
                        End If
                    End If
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Shows a status in the DDB and colours the border from DicAuftragsstatus. Concatenating
    ''' Nothing turns missing content into "", so empty content clears the background.
    ''' </summary>
    Private Sub RefreshAuftragsStatus(ByVal Content As String)
        Try
            DDB.Content = Content
            If Len(DDB.Content & Nothing) > 0 Then
                ' Item throws for a status that is not in the dictionary; the exception is
                ' swallowed, so the border keeps its previous colour.
                brdAuftragsstatus.Background = DicAuftragsstatus.Item(CStr(DDB.Content))
            Else
                brdAuftragsstatus.Background = Nothing
            End If
        Catch ex As Exception
            'If setfields geht so wird ein overflow angezeigt Property-Set-Methode von Auftragsstatus nicht gefunden
        End Try

    End Sub

    Private Sub DDBEditStatus_Click(sender As Object, e As RoutedEventArgs)
        ' Reachable only from the admin "Verwalten" entry that FillDDBStatus adds.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_EditStatus.xaml")
    End Sub

    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        ' Only menu items are handled; the status name is the part of the item's Tag before the
        ' first pipe.
        If sender.GetType.Name = "MenuItem" Then
            Dim cboStatus As ComboBox = UC_Auftragsstatus.Content.children(0)
            For i = 0 To cboStatus.Items.Count - 1
                ' Compares the name with column 1 of each combo row. When the row is already
                ' selected, the index is first set to -1, because assigning the same index raises
                ' no selection change. If no row matches, the combo stays as it is.
                If cboStatus.Items(i).row.itemarray(1) = Split(sender.tag, "|")(0) Then
                    If cboStatus.SelectedIndex = i Then
                        cboStatus.SelectedIndex = -1
                    End If
                    cboStatus.SelectedIndex = i
                    Exit For
                End If
            Next
            ' Syncs the DDB caption and colour with the combo text after the selection.
            RefreshAuftragsStatus(UC_Auftragsstatus.Content.children(0).text)
        End If
    End Sub
    ''' <summary>
    ''' Selects the combo row whose column 1 equals "angefragt", ignoring case, with the same
    ''' deselect-then-select step as DDB_Click. Without such a row the selection is unchanged.
    ''' </summary>
    Private Sub SetAngefragt()
        Dim cboStatus As ComboBox = UC_Auftragsstatus.Content.children(0)
        For i = 0 To cboStatus.Items.Count - 1
            If cboStatus.Items(i).row.itemarray(1).tolower = "angefragt" Then
                If cboStatus.SelectedIndex = i Then
                    cboStatus.SelectedIndex = -1
                End If

                cboStatus.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Public Sub SaveStatusMassenaenderung(ByVal StatusID As Integer)
        Dim lstIDs As New List(Of Long)
        For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            lstIDs.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row.itemarray(0))
        Next
    End Sub
    Private Sub LockPage()
        ' With several rows selected all tracked fields are locked and the banner explains that
        ' only status can be changed for all of them at once.
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            LockFields(1)
            TeBloInfo_Neu.Visibility = Visibility.Visible
            TeBloInfo_Neu.UC_Title = "Es kann nur der Status als Massenänderung verändert werden"
        Else
            ' For a single selection, the lock from an earlier multi-selection is lifted first, so
            ' CheckBebucht applies its own level to unlocked fields.
            If TeBloInfo_Neu.Visibility = Visibility.Visible Then
                LockFields(0)
                TeBloInfo_Neu.Visibility = Visibility.Collapsed
            End If
            CheckBebucht()
        End If
    End Sub

    Private Sub btnShowBemerkung1_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_Genehmigungsbemerkung.xaml")
    End Sub

    Private Sub MI_EditRabatte_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the shared discount page, which is separate from the order subpages.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Rabatte.xaml")
    End Sub
    Private Sub btnAddAnsprechpartner_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub btnKundenVersandMails_Click(sender As Object, e As RoutedEventArgs)
        ' Only when the customer combo shows text is its selected value stored and the
        ' mail-recipient subpage opened.
        If Len(UC_Kundennummer.Content.children(0).text) > 0 Then
            lngActKundennummer = UC_Kundennummer.Content.children(0).selectedValue
            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_MailEmpfaenger.xaml")
        End If
    End Sub
    Private Sub MI_Auftragsberechtigung_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the order permission subpage for the current module.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Auftragsmanagement/Auftraege/SubPage_Auftragsmanager_Berechtigung.xaml")
    End Sub

    Private Async Sub btnRefreshWhat3Words_Click(sender As Object, e As RoutedEventArgs)
        Dim strApiKey As String = ""

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            ' Reads the client's stored values for the what3words key. An empty list shows the
            ' error and leaves through Exit Sub, which still disposes the connection.
            Dim lstKeys As List(Of String) = base.Functions.GetFieldValue("", "", lngActClientID, "", "", "what3words", "", "", SQLConn)
            If lstKeys.Count = 0 Then
                Await ShowMessageBox(CurrentWindow, "Fehler", "Es wurde kein API-Key von What3Words in Ihrer Datenbank gefunden", "Ok", "", "", "", 0)
                Exit Sub
            End If
            ' Nz turns a null first entry into "", which the length check below reports the same
            ' way as a missing key.
            strApiKey = base.Functions.Nz(lstKeys(0), "")
        End Using

        If Len(strApiKey) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Es wurde kein API-Key von What3Words in Ihrer Datenbank gefunden", "Ok", "", "", "", 0)
        End If
    End Sub


    '######################################################################################################
    '#   Public clsModel und Objekte, in die dann die Standartinfos geladen werden 
    '#   aus dem loadprocess heraus!
    '######################################################################################################
#Region " Public Object laden für Sub Pages bei laden "

    '############################################################################################
    '#   Setzt die Property für clsPOIInformations aus dem Basic heraus!
    '#     In dieser Methode können alle Variablen 
    '############################################################################################

    Function Set_clsPOIInformations(clsInfos)
        'Tabelle der Haupt-Objekt Infos vergeben
        clsInfos.HasXY = True
        ' Fills the geo descriptor for the map and GPS helpers: the order table stores X/Y columns
        ' that need conversion and a Geography column, and has no geo string. The untyped
        ' parameter means every property is resolved late, at run time.
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = True
        clsInfos.strMainTable = "tblAuftragserinnerung"
        clsInfos.strMainIDField = "AuftragsErinnID"
        clsInfos.strTableField_Y = "Y"
        clsInfos.strTableField_X = "X"
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = "Geography"
        Return clsInfos
    End Function

#End Region

#End Region
End Class
