' A WPF user control that lists orders ("Aufträge") from SQL Server as UC_ElementAufträge entries
' in SP_Auftraege, lets the user filter them by status through the DDB drop-down, and narrows them
' by text through a debounced search box. GrAuftraege_Initialized fills the status menu.
' SearchAuftraege picks a query based on the global strActModul, calls CreateAuftragsBorder for
' each row, and updates the empty-state panels and the tab header. It stores its arguments in the
' Saved_* fields, and MIEditStatus_Click and CheckBox_Click reuse them to re-run the same search.
' Because of this, SearchAuftraege must run once with real arguments before those handlers can
' refresh anything useful.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports MahApps.Metro.Controls
Imports cyneren.base.Functions

Public Class UC_Aufträge
    ''Eigene Variablen
    Dim strActSearchStatus As String
    ''' <summary>
    ''' The Saved_* fields hold the last arguments passed to SearchAuftraege, so that a status
    ''' change or a click on the show-all checkbox can repeat the same search without the caller
    ''' supplying them again.
    ''' </summary>
    Dim Saved_Modul As String
    Dim Saved_lngID As Long
    Dim Saved_dg As DataGrid
    Dim Saved_TabControl As MetroAnimatedTabControl
    ''' <summary>
    ''' Debounce timer for the text filter. Each keystroke replaces it with a new instance, so only
    ''' the timer from the latest keystroke ever ticks.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Taken from the first child of UC_Search's content during initialization. SearchFields checks
    ''' it for Nothing because it is unset until then.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Set to True by the Kataster branch when it has loaded every order with show-all checked. The
    ''' guard at the top of SearchAuftraege uses it to skip reloading that full list.
    ''' </summary>
    Dim HasLoadAll As Boolean = False
    ''' <summary>
    ''' Caches brushes by raw status text for the lifetime of the control, so each distinct status
    ''' is resolved through GetAuftragsColors only once.
    ''' </summary>
    Dim DicAuftragsColors As New Dictionary(Of String, SolidColorBrush)
    ''' <summary>
    ''' Collects the status menu items created from the database; the "Alle" item is not included.
    ''' It is cleared and refilled on every initialization.
    ''' </summary>
    Dim lstSPAuftragsstatus As New List(Of MenuItem)
    ''' <summary>
    ''' Public alias for the DDB drop-down, assigned during initialization so that other code can
    ''' reach the status menu.
    ''' </summary>
    Public DDB_Auftragsstatus As DropDownButton

    Private Sub GrAuftraege_Initialized(sender As Object, e As EventArgs)
        strActSearchStatus = "Alle"
        DDB_Auftragsstatus = DDB
        DDB.Items.Clear()
        lstSPAuftragsstatus.Clear()
        ' "Alle" starts checked and styled as active, matching the initial strActSearchStatus. Its
        ' Tag "Alle" is the value that tells SearchAuftraege to apply no status filter.
        Dim MI_All As New MenuItem With {.Header = "Alle", .Tag = "Alle", .FontWeight = FontWeights.SemiBold, .IsChecked = True, .Foreground = clsThememanager.Default_Blue}
        AddHandler MI_All.Click, AddressOf MIEditStatus_Click
        DDB.Items.Add(MI_All)
        Dim strSQL As String = "SELECT Auftragsstatus
        FROM vw_Aufträge_ohne_Prüftermine
        GROUP BY Auftragsstatus, ClientID
        HAVING (ClientID = @ClientID) AND (NOT (Auftragsstatus IS NULL))"

        ' The statuses come from tblFieldValue rows in group "Auftragsstatus" for the current
        ' client, sorted alphabetically. Each row becomes one menu item.
        strSQL = "select FieldValue as Auftragsstatus from tblFieldValue where [Group]=@Group and ClientID=@ClientID order by FieldValue"

        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlCommand(strSQL, SQLConn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Group", "Auftragsstatus")


                Using reader As SqlDataReader = cmd.ExecuteReader
                    While reader.Read
                        ' Uses the same color lookup as the list entries, so the dot in the menu
                        ' matches the status color on each element.
                        Dim BorderColor As SolidColorBrush = cyneren.base.Colors.GetAuftragsColors(reader("Auftragsstatus"))

                        'Stack für rechte Seite mit schwarzer Schrift
                        Dim SP_Status_auftraege As New StackPanel With {.Orientation = Orientation.Horizontal}

                        'Erstelle Objekte
                        SP_Status_auftraege.Children.Add(New Border With {.Height = 12, .Width = 12, .Margin = New Thickness(0, 0, 10, 0), .CornerRadius = New CornerRadius(10), .Background = BorderColor})
                        SP_Status_auftraege.Children.Add(New TextBlock With {.Text = reader("Auftragsstatus"), .FontSize = 13, .VerticalAlignment = VerticalAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.SemiBold})

                        ' Because the Header is a StackPanel, the raw status text is kept in Tag.
                        ' MIEditStatus_Click copies Tag into strActSearchStatus, which is then
                        ' bound to @Auftragsstatus, so Tag must stay equal to the database value.
                        Dim MI_Status As New MenuItem With {.Header = SP_Status_auftraege, .Tag = reader("Auftragsstatus"), .FontWeight = FontWeights.Normal, .Foreground = clsThememanager.Default_SlateGray}
                        MI_Status.Tag = reader("Auftragsstatus")
                        DDB.Items.Add(MI_Status)
                        AddHandler MI_Status.Click, AddressOf MIEditStatus_Click

                        ' Contains compares MenuItem references. Each item here is newly created,
                        ' so every row is added.
                        If lstSPAuftragsstatus.Contains(MI_Status) = False Then lstSPAuftragsstatus.Add(MI_Status)
                    End While
                End Using
            End Using
        End Using

        ''SearchBox
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ''' <summary>
    ''' Debounces the text filter. The previous timer is stopped and a new one is created: with zero
    ''' delay when the box is empty, so clearing it shows all entries at once, and otherwise one
    ''' second after the last keystroke.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached only to the newly created timer. Timers stopped by earlier
        ' keystrokes never tick.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes it fire only once. The filter is a case-insensitive substring
    ''' match against each element's Tag (ID|text|details|status). For example, typing "ROHR"
    ''' against Tag "42|Rohr prüfen|…" gives InStr 1, so the element stays visible. A search
    ''' containing "|" can match across field boundaries.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If IsNothing(TxtSearch) = False Then
            For i = 0 To SP_Auftraege.Children.Count - 1
                ' Casts every child to UC_ElementAufträge, so SP_Auftraege must contain only these
                ' elements.
                Dim AE As UC_ElementAufträge = SP_Auftraege.Children(i)
                If InStr(AE.Tag.ToLower, TxtSearch.Text.ToLower) > 0 Then AE.Visibility = Visibility.Visible Else AE.Visibility = Visibility.Collapsed
            Next
        End If
    End Sub

    Private Sub GrAuftraege_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) = True Then
            ' "Kataster-" is exactly nine characters. The show-all checkbox appears only for
            ' modules with that prefix, because only the Kataster branch of SearchAuftraege reads
            ' it.
            If Left(strActModul, 9) = "Kataster-" Then
                CB_ShowAllAufträge.Visibility = Visibility.Visible
            Else
                CB_ShowAllAufträge.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exposes the show-all checkbox so that other code can read or change its state.
    ''' </summary>
    Public Function GetCBAufträge() As CheckBox
        Return CB_ShowAllAufträge
    End Function

    ''' <summary>
    ''' Builds one list element from a result row and appends it to SP_Auftraege. Every search
    ''' branch routes its rows through this method, so it defines the element's title, status text,
    ''' color and searchable Tag.
    ''' </summary>
    Private Sub CreateAuftragsBorder(AuftragsErinnID As Long, AuftragsText As String, Status As String, ErledigtAm As String, Details As String, VisibilityChangeStatus As Visibility)
        'Zu Boolean übersetzen
        AuftragsText = Replace(Replace(AuftragsText, "false", "[nein]"), "true", "[ja]")
        AuftragsText = Replace(Replace(AuftragsText, "False", "[nein]"), "True", "[ja]")

        ' The color is looked up with the raw status before it is extended with the completion
        ' date below, so the cache keys stay the plain status values.
        Dim BorderColor As SolidColorBrush
        If DicAuftragsColors.ContainsKey(Status) = True Then
            BorderColor = DicAuftragsColors(Status)
        Else
            BorderColor = cyneren.base.Colors.GetAuftragsColors(Status)
            DicAuftragsColors.Add(Status, BorderColor)
        End If
        ' When a completion date is present, its first ten characters are appended. For example,
        ' "offen" becomes "offen (erledigt am <first 10 chars>)". A status of "erledigt" in any
        ' casing is replaced outright by "erledigt am …" so the word does not appear twice.
        If Len(ErledigtAm & "") > 0 Then
            If Status.ToLower <> "erledigt" Then
                Status = Status & " (erledigt am " & Left(ErledigtAm.ToString, 10) & ")"
            Else
                Status = "erledigt am " & Left(ErledigtAm.ToString, 10)
            End If
        End If

        ' The title is "Auftrag " followed by the ID. The ID is also stored in
        ' lngActAuftragsErinnID on the element.
        Dim AufträgsElement As New UC_ElementAufträge With {.UC_Title = "Auftrag " & AuftragsErinnID, .UC_SubTitle = AuftragsText, .UC_SubTitle2 = Details,
            .UC_Status = Status, .UC_StatusColor = BorderColor,
            .UC_IsEditDDBVisibility = VisibilityChangeStatus, .Margin = New Thickness(0, 5, 0, 5), .lngActAuftragsErinnID = AuftragsErinnID}
        '' Zum Proejktexplorer hinzufügen
        AufträgsElement.Tag = AuftragsErinnID & "|" & AuftragsText & "|" & Details & "|" & Status
        SP_Auftraege.Children.Add(AufträgsElement)
    End Sub

    ''' <summary>
    ''' Re-reads the status and color of every element whose Tag starts with the given ID, using one
    ''' connection for the whole loop. Only UC_Status and UC_StatusColor change; the Tag keeps the
    ''' status from creation, so the text filter still matches the earlier status text.
    ''' </summary>
    Public Sub RefreshAuftragsBorder(AuftragsErinnID As Long)
        'Auftragsdatum updaten
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            For i = 0 To SP_Auftraege.Children.Count - 1
                Dim AE As UC_ElementAufträge = SP_Auftraege.Children(i)
                ' The string from the Tag is compared with a Long, so VB converts the values
                ' before comparing. The segment must therefore be numeric.
                If Split(AE.Tag, "|")(0) = AuftragsErinnID Then
                    ''Status / Status Color updaten
                    Try
                        Dim strSQLStatus As String = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltName, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                            FROM vw_Aufträge_ohne_Prüftermine
                            WHERE AuftragsErinnID=" & AuftragsErinnID & "
                            ORDER BY AuftragsErinnID DESC"
                        'Datareader
                        Using cmd As New SqlCommand(strSQLStatus, SQLConn)
                            Using reader As SqlDataReader = cmd.ExecuteReader
                                While reader.Read
                                    Dim BorderColor As SolidColorBrush = cyneren.base.Colors.GetAuftragsColors(reader("Auftragsstatus"))
                                    AE.UC_StatusColor = BorderColor
                                    ' Unlike CreateAuftragsBorder, any completion date here
                                    ' replaces the status entirely with "erledigt am" plus the
                                    ' first ten characters.
                                    If Len(reader("ErledigtAm") & "") > 0 Then
                                        AE.UC_Status = "erledigt am " & Left(reader("ErledigtAm"), 10)
                                    Else
                                        AE.UC_Status = reader("Auftragsstatus")
                                    End If
                                    ' Only the first returned row is used.
                                    Exit While
                                End While
                            End Using
                        End Using
                    Catch
                        Dim strSQLStatus As String = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltVon, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                            FROM vw_Aufträge_ohne_Prüftermine
                            WHERE AuftragsErinnID=" & AuftragsErinnID & "
                            ORDER BY AuftragsErinnID DESC"
                        'Datareader
                        Using cmd As New SqlCommand(strSQLStatus, SQLConn)
                            Using reader As SqlDataReader = cmd.ExecuteReader
                                While reader.Read
                                    Dim BorderColor As SolidColorBrush = cyneren.base.Colors.GetAuftragsColors(reader("Auftragsstatus"))
                                    AE.UC_StatusColor = BorderColor
                                    If Len(reader("ErledigtAm") & "") > 0 Then
                                        AE.UC_Status = "erledigt am " & Left(reader("ErledigtAm"), 10)
                                    Else
                                        AE.UC_Status = reader("Auftragsstatus")
                                    End If
                                    Exit While
                                End While
                            End Using
                        End Using
                    End Try
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Acts like a radio group: every item is reset, the clicked one is highlighted, and its Tag
    ''' becomes the filter. Clearing HasLoadAll keeps the show-all guard in SearchAuftraege from
    ''' skipping the reload, and the saved arguments from the last search are reused.
    ''' </summary>
    Private Sub MIEditStatus_Click(sender As Object, e As RoutedEventArgs)
        ''Uncheck alle
        For Each MI As MenuItem In DDB.Items
            MI.IsChecked = False
            MI.FontWeight = FontWeights.Normal
            MI.Foreground = clsThememanager.Default_SlateGray
        Next

        ''Aktives Element
        Dim mi_sender As MenuItem = sender
        mi_sender.IsChecked = True
        mi_sender.FontWeight = FontWeights.SemiBold
        mi_sender.Foreground = clsThememanager.Default_Blue
        strActSearchStatus = mi_sender.Tag

        ''Neu Suchen
        DDB.Content = "Status: " & strActSearchStatus & " "

        HasLoadAll = False
        SearchAuftraege(Saved_Modul, Saved_lngID, Saved_dg, Visibility.Visible, Visibility.Collapsed, Saved_TabControl, False)
    End Sub

    Private Sub CheckBox_Click(sender As Object, e As RoutedEventArgs)
        ' When checked, passing RefreshWhenShowAll = True forces a reload past the guard. When
        ' unchecked, the status filter is cleared to an empty string, which SearchAuftraege treats
        ' like "Alle".
        If CB_ShowAllAufträge.IsChecked Then
            SearchAuftraege(Saved_Modul, Saved_lngID, Saved_dg, Visibility.Visible, Visibility.Collapsed, Saved_TabControl, True)
        Else
            strActSearchStatus = ""
            SearchAuftraege(Saved_Modul, Saved_lngID, Saved_dg, Visibility.Visible, Visibility.Collapsed, Saved_TabControl, False)
        End If
    End Sub

    Public Async Sub SearchAuftraege(Modulname As String, lngID As Long, dg As DataGrid, VisibilityChangeStatus As Visibility, VisibilityOpenElement As Visibility, Optional TabControl As MetroAnimatedTabControl = Nothing, Optional RefreshWhenShowAll As Boolean = False, Optional ClearSP As Boolean = True)
        ' When "show all" is checked and everything is already loaded, later calls (such as a new
        ' selection) leave the full list untouched. Callers that need a reload must pass
        ' RefreshWhenShowAll or reset HasLoadAll first.
        If CB_ShowAllAufträge.IsChecked = True And HasLoadAll = True And RefreshWhenShowAll = False Then Exit Sub
        ' The arguments are saved before any branch runs. The Kataster branch later changes its
        ' local lngID to 0, but Saved_lngID keeps the original ID for later reruns.
        Saved_Modul = Modulname
        Saved_lngID = lngID
        Saved_dg = dg
        Saved_TabControl = TabControl
        ''Daten holen
        Dim strSQL As String = ""
        Dim strWhere As String = ""
        Dim strAnd As String = ""
        Dim counter As Integer
        ' With ClearSP False, the rows are appended to the existing elements, and the cap and
        ' count checks below include those earlier children.
        If ClearSP = True Then SP_Auftraege.Children.Clear()

        'Status
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ''Status
            If strActSearchStatus <> "Alle" Then
                If Len(strActSearchStatus) > 0 Then
                    strAnd = " AND Auftragsstatus=@Auftragsstatus"
                End If
            End If

            'Fälle
            Select Case Left(strActModul, 9)
                Case = "Kataster-"
                    ''Kataster
                    If CB_ShowAllAufträge.IsChecked Then
                        lngID = 0
                        HasLoadAll = True
                    Else
                        HasLoadAll = False
                    End If
                    strSQL = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltName, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                FROM vw_Aufträge_ohne_Prüftermine"
                    Try
                        ' For lngID > 0, the pattern becomes "%" & Modulname & "|" & lngID & "|%".
                        ' With Modulname "M" and lngID 17 that is "%M|17|%", so any KatObjGen
                        ' containing "M|17|" matches. Otherwise the query matches on
                        ' AuftrKategorie, with strAnd placed inside the parentheses.
                        If lngID > 0 Then
                            strWhere = "WHERE (KatObjGen LIKE @KatObjGen) " & strAnd & ""
                        Else
                            strWhere = "WHERE (KatObjGen IS NOT NULL) AND (AuftrKategorie = @AuftrKategorie" & strAnd & ")"
                        End If
                    Catch
                        If lngID > 0 Then
                            strWhere = "WHERE (KatObjGen LIKE @KatObjGen) " & strAnd & ""
                        Else
                            strWhere = "WHERE (KatObjGen IS NOT NULL) AND (AuftrKategorie = @AuftrKategorie" & strAnd & ")"
                        End If
                    End Try
                    strSQL = strSQL & " " & strWhere & " ORDER BY AuftragsErinnID DESC"

                    Using cmd1 As New SqlCommand(strSQL, SQLConn)
                        cmd1.Parameters.AddWithValue("@KatObjGen", "%" & Modulname & "|" & lngID & "|%")
                        ' The category is the module name without its prefix plus "schäden". For
                        ' example, "Kataster-Baum" gives "Baumschäden".
                        cmd1.Parameters.AddWithValue("@AuftrKategorie", Replace(strActModul, "Kataster-", "") & "schäden")
                        If Len(strAnd) > 0 Then cmd1.Parameters.AddWithValue("@Auftragsstatus", strActSearchStatus)
                        Using reader1 As SqlDataReader = cmd1.ExecuteReader
                            Dim Title As String
                            While reader1.Read
                                ' Reads by ordinal, so it depends on the SELECT column order: 5 is
                                ' AuftragsDatum, 3 is ErstelltName, and 15 is KatObjGen. The
                                ' generation is the third pipe segment of KatObjGen, for example 3
                                ' from "M|17|3|…", so KatObjGen needs at least three segments.
                                Title = reader1.GetValue(5) & " | " & reader1.GetValue(3) & " | " & "Generation " & Split(reader1.GetValue(15), "|")(2)    '' Datum | Erstelltvon | Generation
                                CreateAuftragsBorder(reader1.GetValue(0), reader1.GetValue(1), Nz(reader1.GetValue(4)), Nz(reader1.GetValue(6)), Title, VisibilityChangeStatus)
                                ' Stops at 100 children. Because this counts everything in
                                ' SP_Auftraege, elements kept with ClearSP False also count toward
                                ' the cap.
                                If SP_Auftraege.Children.Count > 99 Then Exit While
                            End While
                        End Using
                    End Using
                    ' TeBloTop100 signals the cap for this branch only. This branch does not
                    ' increment counter, so its tab header shows the plain count.
                    If SP_Auftraege.Children.Count > 99 Then TeBloTop100.Visibility = Visibility.Visible Else TeBloTop100.Visibility = Visibility.Collapsed

                Case Else '''''''''''''''''''''''''''''' Projektexplorer
                    Select Case strActModul
                        ' The join links order TeleEinsatzID to TeleGPSID, and lngID filters on
                        ' the point data's TeleEinsatzID. One order can match several points, so
                        ' ROW_NUMBER partitioned by AuftragsErinnID with rn = 1 keeps a single row
                        ' per order.
                        Case "Telematik", "Streckenkontrolle"
                            '' ID steht für Einsatznummer im Falle von Streckenkontrolle
                            '' TeleEinsatzID damit es uniquer wird.
                            Try
                                strSQL = "
                            WITH AufträgeMitReihe AS (
                            SELECT vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag, vw_Aufträge_ohne_Prüftermine.AuftrKategorie,
                            vw_Aufträge_ohne_Prüftermine.ErstelltName, vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.AuftragsDatum,
                            vw_Aufträge_ohne_Prüftermine.ErledigtAm, vw_Aufträge_ohne_Prüftermine.Abschnitt, vw_Aufträge_ohne_Prüftermine.Erledigt,
                            vw_Aufträge_ohne_Prüftermine.MerkDatum, vw_Aufträge_ohne_Prüftermine.FreiAuftNr, vw_Aufträge_ohne_Prüftermine.ErledigungsTermin,
                            vw_Aufträge_ohne_Prüftermine.PrioText, vw_Aufträge_ohne_Prüftermine.PrioZahl, vw_Aufträge_ohne_Prüftermine.KatObjGen,
                            vw_Aufträge_ohne_Prüftermine.Y, vw_Aufträge_ohne_Prüftermine.X, ROW_NUMBER() OVER (PARTITION BY vw_Aufträge_ohne_Prüftermine.AuftragsErinnID ORDER BY vw_Aufträge_ohne_Prüftermine.AuftragsErinnID DESC) AS rn
                            FROM vw_Aufträge_ohne_Prüftermine
                            INNER JOIN vw_TeleEinsatzPunktDaten ON vw_Aufträge_ohne_Prüftermine.TeleEinsatzID = vw_TeleEinsatzPunktDaten.TeleGPSID
                            WHERE vw_TeleEinsatzPunktDaten.TeleEinsatzID = " & lngID & " " & strAnd & ")
                            SELECT *
                            FROM AufträgeMitReihe
                            WHERE rn = 1
                            ORDER BY AuftragsErinnID DESC;"

                                Using cmd2 As New SqlCommand(strSQL, SQLConn)
                                    If Len(strAnd) > 0 Then cmd2.Parameters.AddWithValue("@Auftragsstatus", strActSearchStatus)
                                    Using reader2 As SqlDataReader = cmd2.ExecuteReader
                                        While reader2.Read
                                            ' The CTE has no TeleEinsatzID column, so ordinal 9 is
                                            ' MerkDatum and 3 is ErstelltName. The details read
                                            ' lngID | MerkDatum | ErstelltName.
                                            Dim Details As String = lngID & " | " & reader2.GetValue(9) & " | " & reader2.GetValue(3)
                                            CreateAuftragsBorder(reader2.GetValue(0), reader2.GetValue(1), Nz(reader2.GetValue(4)), Nz(reader2.GetValue(6)), Details, VisibilityChangeStatus)
                                        End While
                                    End Using
                                End Using
                            Catch ex As Exception
                                ' An error shows its message and ends this branch. Elements
                                ' already added stay in the list, and the count and header updates
                                ' below still run.
                                MsgBox(ex.Message)
                            End Try
                            Exit Select

                        Case "Leistungserfassung"
                            ''Schnittstelle Ausgaben Tabelle Flexi_TB NUR gültig für Leistungserfassung
                            Try
                                ' The view name is built from the client ID and the year, so
                                ' client 3 and year value Y give vw_Flexi_TB_3_Y. Rows are
                                ' filtered on [Blatt Nr] = lngID, and DISTINCT collapses duplicate
                                ' join rows. Ordinals 9 and 3 are MerkDatum and ErstelltName.
                                strSQL = "SELECT Distinct vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag, vw_Aufträge_ohne_Prüftermine.AuftrKategorie, vw_Aufträge_ohne_Prüftermine.ErstelltName, vw_Aufträge_ohne_Prüftermine.Auftragsstatus, 
                            vw_Aufträge_ohne_Prüftermine.AuftragsDatum, vw_Aufträge_ohne_Prüftermine.ErledigtAm, vw_Aufträge_ohne_Prüftermine.Abschnitt, vw_Aufträge_ohne_Prüftermine.Erledigt, vw_Aufträge_ohne_Prüftermine.MerkDatum, 
                            vw_Aufträge_ohne_Prüftermine.FreiAuftNr, vw_Aufträge_ohne_Prüftermine.ErledigungsTermin, vw_Aufträge_ohne_Prüftermine.PrioText, vw_Aufträge_ohne_Prüftermine.PrioZahl, vw_Aufträge_ohne_Prüftermine.KatObjGen, 
                            vw_Aufträge_ohne_Prüftermine.Y, vw_Aufträge_ohne_Prüftermine.X
                            FROM vw_Flexi_TB_" & lngActClientID & "_" & lngActYear & " INNER JOIN vw_Aufträge_ohne_Prüftermine ON vw_Flexi_TB_" & lngActClientID & "_" & lngActYear & ".AuftragsErinnID = vw_Aufträge_ohne_Prüftermine.AuftragsErinnID
                            WHERE (((vw_Flexi_TB_" & lngActClientID & "_" & lngActYear & ".[Blatt Nr])=" & lngID & " " & strAnd & "))"
                                Using cmd As New SqlCommand(strSQL, SQLConn)
                                    If Len(strAnd) > 0 Then cmd.Parameters.AddWithValue("@Auftragsstatus", strActSearchStatus)
                                    Using reader As SqlDataReader = cmd.ExecuteReader
                                        Dim Title As String
                                        While reader.Read
                                            Title = "" & reader.GetValue(9) & " | " & reader.GetValue(3)
                                            CreateAuftragsBorder(reader.GetValue(0), reader.GetValue(1), Nz(reader.GetValue(4)), Nz(reader.GetValue(6)), Title, VisibilityChangeStatus)
                                        End While
                                    End Using
                                End Using
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                            Exit Select

                        Case "Kunden"

                            Try
                                ' Returns at most the 100 newest orders by MerkDatum for one
                                ' customer number. Unlike the other branches, columns are read by
                                ' name, so their position in the SELECT does not matter.
                                strSQL = "SELECT TOP 100 vw_Aufträge_ohne_Prüftermine.MerkDatum, vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag, vw_Aufträge_ohne_Prüftermine.Auftragsart, vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.Farbe, vw_Aufträge_ohne_Prüftermine.ErledigtAm, vw_Aufträge_ohne_Prüftermine.ErstelltName
                            FROM tblKunden INNER JOIN vw_Aufträge_ohne_Prüftermine ON tblKunden.Kundennummer = vw_Aufträge_ohne_Prüftermine.Kundennummer
                            WHERE (((tblKunden.Kundennummer)=@Kundennummer)) " & strAnd & "
                            ORDER BY MerkDatum DESC"
                                Using cmd As New SqlCommand(strSQL, SQLConn)
                                    cmd.Parameters.AddWithValue("@Kundennummer", lngID)
                                    If Len(strAnd) > 0 Then cmd.Parameters.AddWithValue("@Auftragsstatus", strActSearchStatus)
                                    Using reader As SqlDataReader = cmd.ExecuteReader
                                        Dim Title As String
                                        While reader.Read
                                            Title = "" & reader("MerkDatum") & " | " & Nz(reader("ErstelltName"))
                                            CreateAuftragsBorder(reader("AuftragsErinnID"), reader("Auftrag"), Nz(reader("Auftragsstatus")), Nz(reader("ErledigtAm")), Title, VisibilityChangeStatus)
                                            ' counter is incremented only in this branch, so the
                                            ' "Top" prefix in the tab header can appear only for
                                            ' customer lists.
                                            counter += 1
                                        End While
                                    End Using
                                End Using

                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try

                    End Select

            End Select
        End Using

        ''Element öffnen
        If SP_Auftraege.Children.Count = 0 Then
            SV_Auftraege.Visibility = Visibility.Collapsed
            UC_NoAuftraege.Visibility = Visibility.Visible
        Else
            SV_Auftraege.Visibility = Visibility.Visible
            UC_NoAuftraege.Visibility = Visibility.Collapsed
        End If

        ' For example, when the Kunden branch returns exactly 100 rows, counter is 100 and the
        ' header reads "Top 100". In every other case it shows the plain number of elements.
        If counter >= 100 Then
            UpdateTabItemHeader(TabControl, "Aufträge", "Top " & SP_Auftraege.Children.Count)
        Else
            UpdateTabItemHeader(TabControl, "Aufträge", "" & SP_Auftraege.Children.Count)
        End If
    End Sub

    ''' <summary>
    ''' Builds the same Kataster query as SearchAuftraege: the KatObjGen LIKE for lngID &gt; 0,
    ''' otherwise the category match, with strWHERE appended as the extra condition. It returns the
    ''' open reader, so the caller owns it and must close it when done.
    ''' </summary>
    Private Async Function GetSQLString_Kataster(lngID As Long, Modulname As String, strWHERE As String, SQLConn As SqlConnection) As Task(Of SqlDataReader)
        Dim strSQL As String
        Try
            If lngID > 0 Then
                strSQL = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltName, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                    FROM vw_Aufträge_ohne_Prüftermine
                    WHERE (KatObjGen LIKE @KatObjGen) " & strWHERE & "
                    ORDER BY AuftragsErinnID DESC"
            Else
                strSQL = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltName, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                    FROM vw_Aufträge_ohne_Prüftermine
                    WHERE (KatObjGen IS NOT NULL) AND (AuftrKategorie = @AuftrKategorie" & strWHERE & ")
                    ORDER BY AuftragsErinnID DESC"
            End If
            'Datareader
            Using cmd3 As New SqlCommand(strSQL, SQLConn)
                cmd3.Parameters.AddWithValue("@KatObjGen", "%" & Modulname & "|" & lngID & "|%")
                cmd3.Parameters.AddWithValue("@AuftrKategorie", Replace(strActModul, "Kataster-", "") & "schäden")
                Return cmd3.ExecuteReader
            End Using
        Catch
            If lngID > 0 Then
                strSQL = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltVon, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                    FROM vw_Aufträge_ohne_Prüftermine
                    WHERE (KatObjGen LIKE @KatObjGen) " & strWHERE & "
                    ORDER BY AuftragsErinnID DESC"
            Else
                strSQL = "SELECT AuftragsErinnID, Auftrag, AuftrKategorie, ErstelltVon, Auftragsstatus, AuftragsDatum, ErledigtAm, Abschnitt, Erledigt, MerkDatum, FreiAuftNr, ErledigungsTermin, TeleEinsatzID, PrioText, PrioZahl, KatObjGen, Y, X
                    FROM vw_Aufträge_ohne_Prüftermine
                    WHERE (KatObjGen IS NOT NULL) AND (AuftrKategorie = @AuftrKategorie" & strWHERE & ")
                    ORDER BY AuftragsErinnID DESC"
            End If
            'Datareader
            Using cmd3 As New SqlCommand(strSQL, SQLConn)
                cmd3.Parameters.AddWithValue("@KatObjGen", "%" & Modulname & "|" & lngID & "|%")
                cmd3.Parameters.AddWithValue("@AuftrKategorie", Replace(strActModul, "Kataster-", "") & "schäden")
                Return cmd3.ExecuteReader
            End Using
        End Try
    End Function
End Class
