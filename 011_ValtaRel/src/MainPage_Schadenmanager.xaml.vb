' Drives a WPF page that shows telematics damage points (Schäden) from a shared grid, with a pie
' chart of the most frequent damage groups and a detail card for the selected point.
' Page_Initialized first caches all damage rows since the previous year in DicSchadenInfos and the
' order-status colours in DicAuftraegeStatus, then builds the shared grid through
' PageLoadStartParameter. A grid selection stores the point and mission IDs in lngActTeleGPSID and
' MainPagePropertys.lngActID and re-arms TimerSetData; GoSetData stops that timer and queues the
' card, media and statistic updates. The card's menu creates an order or changes its status, and
' both paths write to the database, then reload the cache and the grid. A debounced search box
' hides cards whose stored search text does not contain the typed text.
Imports System.Security.AccessControl
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base
Imports cyneren.base.SQL
Imports cyneren.base.Functions

Public Class MainPage_Schadenmanager

    ''' <summary>
    ''' Shared page state handed to the common page helpers; strTableIDField names the grid column
    ''' that the map uses to find points, and ObjPage links the state back to this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(169) With {.lngSourceID = 46, .lngAreaID = 11, .strTableIDField = "TeleGPSID", .ObjPage = Me}

    ''' <summary>
    ''' Keyed by TeleGPSID; GetSensorik reads positions 6, 8, 9, 11 and 13 of the string list and
    ''' overwrites 6, 8 and 9, so an entry for the point must exist before it runs, or Item throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public DicTeleInfo_Neu As New Dictionary(Of Long, List(Of String))

    ''' <summary>
    ''' Currently selected damage point, set by grid selection and by SetPOISelection, and read by
    ''' SetSchaeden, the media search and RefreshFlexi.
    ''' </summary>
    Public lngActTeleGPSID As Long
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    Private ActGeometry As Esri.ArcGISRuntime.Geometry.Geometry
    ''' <summary>
    ''' The first child of UC_Search's content, assigned in SetHandler; Search and the
    ''' multi-selection logic both rely on it.
    ''' </summary>
    Private TxtSearch As TextBox

    Private strActSelectedTime As String
    ''' <summary>
    ''' Read once during initialisation from the client's field values, after a default has been
    ''' written if none existed.
    ''' </summary>
    Private Stationierungsbezeichnung As String
    Private MarkedAuftrag As UC_ElementAufträge

    ''' <summary>
    ''' Debounce timer for the search box; TxtSearch_TextChanged replaces it with a new instance on
    ''' every keystroke.
    ''' </summary>
    Private TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Fixed two-second delay before a numeric open argument is focused in the grid.
    ''' </summary>
    Private TimerLoadSchadenAfterStart As New Windows.Threading.DispatcherTimer With {.Interval = New TimeSpan(0, 0, 2)}

    ''' <summary>
    ''' Order status text to brush, filled once by FillAuftragsstatus in FieldValue order;
    ''' SetAuftragsstatus pairs Keys(i) with Values(i) by index to build the status submenu.
    ''' </summary>
    Private DicAuftraegeStatus As New Dictionary(Of String, SolidColorBrush)
    ''' <summary>
    ''' TeleGPSID to cached damage row; FillSchadenInfo rebuilds it and keeps only the first row per
    ''' TeleGPSID, and SetSchaeden builds its card only from this cache.
    ''' </summary>
    Private DicSchadenInfos As New Dictionary(Of Long, SchadenInfo)

#Region "Sub Main"

    ''' <summary>
    ''' Order matters: both caches are filled before the grid exists, because the card and the
    ''' status submenus read them rather than the database.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim strOpenArgs As String = ""
        ' The global open arguments are copied on entry, and the numeric-ID decision further down
        ' uses this copy.
        If Len(strActOpenArgs) > 0 Then strOpenArgs = strActOpenArgs

        FillSchadenInfo()
        FillAuftragsstatus()

        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), Nothing, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, False)

        ' The count is taken right after PageLoadStartParameter has built the grid, so an empty
        ' result produces this message once at start.
        If MainPagePropertys.DGFlexi.Items.Count = 0 Then
            Await ShowMessageBox(CurrentWindow, "Keine Daten gefunden", "Es konnten keine Einsatzdaten gefunden werden.", "Ok", "", "", "", 0)
        End If

        ' GetFieldValue returns a list; when the client has no station designation yet, "Station"
        ' is written as a default so that the (0) index read below has an element.
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", SQLConn).Count = 0 Then
                SetFieldValue("", "Station", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", SQLConn)
            End If
            Stationierungsbezeichnung = GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", SQLConn)(0)
        End Using

        ' Passing True makes the pie chart load its data now, not just its query and title.
        SetStatistik(True)
        SetHandler()

        ' Watches the grid's ItemsSource property, so every time the grid gets a new data source,
        ' such as after RefreshFlexi, the statistic is redrawn while the grid-based radio button
        ' is checked.
        System.ComponentModel.DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, GetType(DataGrid)).AddValueChanged(MainPagePropertys.DGFlexi, AddressOf ItemsSourceChangedHandler)

        ' For a current year Y this reads "TOP 10 (Y-1/Y)", matching the default "Flexi" query in
        ' SetStatistik.
        UCChart_Kuchen.UC_Statistik_Title = "TOP 10 (" & lngActYear - 1 & "/" & lngActYear & ")"

        If Len(strOpenArgs) > 0 Then
            Try
                ' Only a numeric argument is handled; this path exits the sub early, so the menu
                ' handlers and the no-data panel below are not set here, and the tick handler
                ' hides the loading overlay instead.
                If IsNumeric(strOpenArgs) Then
                    AddHandler TimerLoadSchadenAfterStart.Tick, AddressOf LoadSchadenAfterStart_Tick
                    TimerLoadSchadenAfterStart.Start()
                    Exit Sub
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

        ' Each entry of the grid's data-source dropdown gets DDB_Click, so switching the grid
        ' content redraws the statistic.
        For Each MenuItem As MenuItem In UC_Flexi.DDB_Flexi.Items
            AddHandler MenuItem.Click, AddressOf DDB_Click
        Next

        If MainPagePropertys.DGFlexi.Items.Count > 0 Then
            UC_NoData.Visibility = Visibility.Collapsed
        Else
            UC_NoData.Visibility = Visibility.Visible
        End If

        ' False hides the main window's loading overlay once the page has been set up.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub LoadSchadenAfterStart_Tick(sender As Object, e As EventArgs)
        ' Stopped first so the delayed focus runs only once.
        TimerLoadSchadenAfterStart.Stop()
        ' Focuses the row whose ID is held in MainPagePropertys.strOpenArgs and selects it in the
        ' grid.
        UC_Flexi.SetFocusonID(MainPagePropertys.strOpenArgs, 0, "", True)

        'Datagrid nach unten scrollen, das die markierte Zeile angezeigt wird 
        Dim MyDatagrid As DataGrid = UC_Flexi.GetDGMain()
        ' Scrolls to the selected row using the first column, so a row far down in the list
        ' becomes visible.
        MyDatagrid.ScrollIntoView(MyDatagrid.SelectedItem, MyDatagrid.Columns(0))

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

#Region "Sub ItemsSourceChangedHandler"

    ''' <summary>
    ''' The card currently drawn with the blue border; grid selection clears it, SearchUCSchaden
    ''' sets it, and SetSchaeden compares Tags against it to keep the highlight after a rebuild.
    ''' </summary>
    Dim ActSelectedSchadenBorder As UC_ElementAssigned

    ''' <summary>
    ''' Only the grid-based statistic depends on the grid rows, so the "all data" mode is not
    ''' redrawn here.
    ''' </summary>
    Private Sub ItemsSourceChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        If RB_Data_Flexi.IsChecked = True Then
            SetStatistik(True)
        End If
    End Sub

    Private Sub SetHandler()
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub

#End Region

    ''' <summary>
    ''' Redraws with data, then removes and re-adds the handler on each item, which leaves every
    ''' item with the same number of subscriptions as before the click.
    ''' </summary>
    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        SetStatistik(True)
        For Each MenuItem As MenuItem In UC_Flexi.DDB_Flexi.Items
            RemoveHandler MenuItem.Click, AddressOf DDB_Click
            AddHandler MenuItem.Click, AddressOf DDB_Click
        Next
    End Sub
    ''' <summary>
    ''' The group list gets an extra "Schadort" entry with ID -1; SetStatistik maps -1 to the
    ''' Ortsbezeichnung column and any other ID n to the column Gruppe n.
    ''' </summary>
    Public Sub SetComboboxen(ByVal SQLConn As SqlClient.SqlConnection)
        Dim StrSQL = "SELECT TeleKatalogGruppe, TeleKatalogGruppeID FROM tblTeleKatalogGruppe 
        UNION ALL 
        SELECT 'Schadort' AS TeleKatalogGruppe, -1 AS TeleKatalogGruppeID"
        Dim MyCbo As ComboBox = UC_Kontrollart.Content.children(0)
        SetValues.SetComboSource(MyCbo, StrSQL, "TeleKatalogGruppe|Text", "TeleKatalogGruppe", "TeleKatalogGruppeID", SQLConn)

        AddHandler MyCbo.SelectionChanged, AddressOf Cbo_SelectionChanged
    End Sub

    Public Sub Cbo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetStatistik(True)
    End Sub

    Public Function GetActTeleGPSID() As Long
        Return lngActTeleGPSID
    End Function

    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs; boolDontAllowSelectionChange is set
    ''' by SetPOISelection so that programmatic row focusing skips the body.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        MainPagePropertys.boolAllowChanges = True
        If MainPagePropertys.boolDontAllowSelectionChange = False Then

            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' The old highlight is dropped so that the next card rebuild does not draw a blue
                ' border for a point no longer selected.
                ActSelectedSchadenBorder = Nothing

                ' The selected row supplies both IDs: TeleGPSID for the point and TeleEinsatzID
                ' for the mission.
                lngActTeleGPSID = MainPagePropertys.DGFlexi.SelectedItem("TeleGPSID")
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem("TeleEinsatzID") 'EinsatzID

                If UC_Map.boolDontMakeView = False Then UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")

                ' With more than one selected row the multi-selection panel replaces the single
                ' card, and route control, search and media are disabled, because those act on one
                ' point only.
                UC_Multi_Schaeden.Visibility = If(MainPagePropertys.DGFlexi.SelectedItems.Count > 1, Visibility.Visible, Visibility.Collapsed)
                If UC_Multi_Schaeden.Visibility = Visibility.Visible Then
                    SP_Schaeden.Visibility = Visibility.Collapsed
                    btnStreckenkontrolle.IsEnabled = False
                    TxtSearch.IsEnabled = False
                Else
                    SP_Schaeden.Visibility = Visibility.Visible
                    btnStreckenkontrolle.IsEnabled = True
                    TxtSearch.IsEnabled = True
                End If
                UC_Media.IsEnabled = If(MainPagePropertys.DGFlexi.SelectedItems.Count > 1, False, True)
            End If
            ' The detail reload is not done per selection event; TimerSetData is re-armed through
            ' SetPagePrecedureTimer, and GoSetData stops that same timer before reloading.
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Stopping the timer makes one arming lead to one reload; the three updates are queued on the
    ''' dispatcher in order: card, media for this area and point, then statistic.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled = True Then TimerSetData.Stop()

        Dispatcher.InvokeAsync(Sub() SetSchaeden())
        Dispatcher.InvokeAsync(Sub() UC_Media.SearchMedia(MainPagePropertys.lngAreaID, lngActTeleGPSID, "", TabControl_More, False, True, True))
        ' Called without True, so only the query and title are recomputed and the chart keeps its
        ' data.
        Dispatcher.InvokeAsync(Sub() SetStatistik())

    End Sub

    ''' <summary>
    ''' Builds at most one card, for lngActTeleGPSID, from the DicSchadenInfos cache; a point not in
    ''' the cache leaves the panel empty and shows the no-data panel. One connection serves the
    ''' colour lookup and the media count.
    ''' </summary>
    Public Sub SetSchaeden()
        SP_Schaeden.Children.Clear()

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lngSelectedTeleGPSID As Long = lngActTeleGPSID

            If DicSchadenInfos.ContainsKey(lngSelectedTeleGPSID) Then
                Dim Schaden = DicSchadenInfos(lngSelectedTeleGPSID)
                Dim strTitle = "Schaden"
                ' All six group texts are joined, empty ones included, e.g. {"A","B","","","",""}
                ' gives "A | B |  |  |  | ", and a non-empty remark is appended after another " |
                ' ".
                Dim strSubTitle = String.Join(" | ", Schaden.Gruppen)
                Dim strTooltip = Schaden.TeleBemerkung
                If Len(strTooltip) > 0 Then strSubTitle &= " | " & strTooltip
                ' This local hides the page field of the same name and always equals the cache key
                ' of the row being drawn.
                Dim lngActTeleGPSID = Schaden.TeleGPSID
                Dim lngSchadenBisTeleGPSID = Schaden.BisTeleGPSID
                Dim lngAuftragsID = Schaden.AuftragsErinnID
                ' Mission ID and damage time, e.g. "4711 | " followed by the VonSchadenZeit text.
                Dim strTimeInfos = MainPagePropertys.lngActID & " | " & Schaden.VonSchadenZeit
                ' Text that Search matches against; the order part reads "Auftrag 0" when the
                ' point has no order.
                Dim strSearchText = strTitle & " " & strSubTitle & " " & strTooltip & " Auftrag " & lngAuftragsID & " " & strTimeInfos

                ' The card's Tag holds the TeleGPSID, which Schaeden_MouseUp and SearchUCSchaden
                ' read back.
                Dim UC_AllSchaeden As New UC_ElementAssigned With {.UC_Title = strTitle, .Tag = lngActTeleGPSID, .UC_SubTitle = strSubTitle, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_ElementBackground = clsThememanager.Default_Red, .UC_ShowMouseOverEffect = True, .UC_IsEditDDBVisibility = Visibility.Visible}

                'Border makieren
                If IsNothing(ActSelectedSchadenBorder) = False Then
                    ' Tags are compared as objects, so a card rebuilt for the highlighted point
                    ' keeps its blue border.
                    If UC_AllSchaeden.Tag = ActSelectedSchadenBorder.Tag Then UC_AllSchaeden.UC_BorderBrush = clsThememanager.Default_Blue

                End If

                'DDB
                Dim MI_AddInfo As New MenuItem With {.Header = "Ergänzungen hinzufügen", .Tag = lngActTeleGPSID & "|" & lngSchadenBisTeleGPSID, .Icon = "Medien\Icons\add_16px.png", .Template = FindResource("Template_DDBMenuItem")}
                UC_AllSchaeden.DDB.Items.Add(MI_AddInfo)
                AddHandler MI_AddInfo.Click, AddressOf MIChangeErgaenzungen_Click

                'Gruppierungen eintragen
                Dim SPMain As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(0, 2.5, 0, 5)}
                Dim TBTime As New TextBlock With {.Text = strTimeInfos, .Margin = New Thickness(5, 0, 0, 0), .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = Windows.FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray_Subtitle}
                SPMain.Children.Add(TBTime)

                'Auftrag/Medien
                Dim SP_Infos As New StackPanel With {.Orientation = Orientation.Horizontal, .VerticalAlignment = VerticalAlignment.Center}
                ' AuftragsErinnID is 0 when the view had no order (FillSchadenInfo maps null to
                ' 0), so an existing order gets a status submenu and a missing one gets "Auftrag
                ' erstellen".
                If lngAuftragsID > 0 Then
                    Dim strStatus = Schaden.AuftrStatus
                    Dim UC_InfoBorder As New UC_InfoBorder With {.UC_Title = "Auftrag " & lngAuftragsID, .ToolTip = strStatus, .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left, .UC_ColorShema = cyneren.base.Colors.GetAuftragsColors(strStatus, lngActClientID, SQLConn)}
                    SP_Infos.Children.Add(UC_InfoBorder)

                    'DDB
                    Dim MI_ChangeAuftragsstatus As New MenuItem With {.Header = "Auftragsstatus ändern", .Tag = lngAuftragsID, .Template = FindResource("Template_DDBMenuItem")}
                    ' Adds one submenu entry per cached status, each tagged with this order ID.
                    SetAuftragsstatus(MI_ChangeAuftragsstatus)
                    UC_AllSchaeden.DDB.Items.Add(MI_ChangeAuftragsstatus)

                Else
                    'DDB
                    Dim MI_AddAuftrag As New MenuItem With {.Header = "Auftrag erstellen", .Tag = lngActTeleGPSID, .Icon = "Medien\Icons\add_16px.png", .Template = FindResource("Template_DDBMenuItem")}
                    UC_AllSchaeden.DDB.Items.Add(MI_AddAuftrag)
                    AddHandler MI_AddAuftrag.Click, AddressOf MIAddAuftrag_Click

                End If

                ' Counted per point against tblDragAndDrop, so the card shows current media even
                ' when the cache is older.
                Dim lngMedienAnz As Long = GetMedienAnz(lngActTeleGPSID, SQLConn)
                If lngMedienAnz > 0 Then
                    Dim UC_InfoBorder_MediaCount As New UC_InfoBorder With {.UC_Title = "Medien (" & lngMedienAnz & ")", .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left}
                    UC_InfoBorder_MediaCount.UC_ColorShema = clsThememanager.Default_SlateGray
                    SP_Infos.Children.Add(UC_InfoBorder_MediaCount)

                    ' Appended without a separator, e.g. "...Medien 3"; Search matches substrings,
                    ' so this text is still found.
                    strSearchText &= "Medien " & lngMedienAnz
                End If

                ' Faulty damage points are flagged only in admin mode.
                If boolAdminMode Then
                    If Schaden.Fehlerhaft = True Then
                        Dim UC_InfoBorder_Fehlerhaft As New UC_InfoBorder With {.UC_Title = "Fehlerhafter Schadpunkt", .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left, .UC_ColorShema = clsThememanager.Default_Yellow_Dark2}
                        SP_Infos.Children.Add(UC_InfoBorder_Fehlerhaft)

                    End If

                End If

                SPMain.Children.Add(SP_Infos)

                UC_AllSchaeden.GrObjects.Children.Add(SPMain)

                ' Search casts the card's Content to Border and reads this Tag, so Content must
                ' stay a Border.
                UC_AllSchaeden.Content.Tag = strSearchText

                AddHandler UC_AllSchaeden.MouseUp, AddressOf Schaeden_MouseUp
                SP_Schaeden.Children.Add(UC_AllSchaeden)
            End If
        End Using
        ' Collapsing the loading border afterwards ends the card's loading state whether or not a
        ' card was built.
        If SP_Schaeden.Children.Count = 0 Then
            UC_NoData_Schaeden.Visibility = Visibility.Visible
        Else
            UC_NoData_Schaeden.Visibility = Visibility.Collapsed
        End If

        brdLoadData_Schaeden.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Returns at once on an empty grid, leaving the chart as it was; otherwise builds a TOP 10
    ''' count query over the chosen group column and reloads the chart only when LoadData is True.
    ''' </summary>
    Public Sub SetStatistik(Optional LoadData As Boolean = False)

        If MainPagePropertys.DGFlexi.Items.Count = 0 Then Exit Sub
        Dim strSQL As String = ""
        Dim MyCbo As ComboBox = UC_Kontrollart.Content.children(0)
        ' With nothing selected the first combo entry is used, so intGruppe always comes from a
        ' selected item.
        If IsNothing(MyCbo.SelectedValue) Then MyCbo.SelectedIndex = 0
        Dim intGruppe As Integer = MyCbo.SelectedValue

        Dim strActGruppe As String
        If intGruppe >= 0 Then
            strActGruppe = "Gruppe" & intGruppe
        Else
            strActGruppe = "Ortsbezeichnung"
        End If
        ' In grid mode the statistic covers only the points now listed, e.g. rows 12, 15, 18 give
        ' the list "12,15,18" after the trailing comma is cut.
        If RB_Data_Flexi.IsChecked = True Then

            Dim TeleGPSIDs As String = ""
            For i = 0 To MainPagePropertys.DGFlexi.Items.Count - 1
                TeleGPSIDs &= MainPagePropertys.DGFlexi.Items(i)("TeleGPSID") & ","
            Next
            If Len(TeleGPSIDs) > 0 Then
                TeleGPSIDs = Left(TeleGPSIDs, Len(TeleGPSIDs) - 1)
            Else
                TeleGPSIDs = "0"
            End If

            strSQL = "SELECT TOP 10
            vw_TeleSchaeden." & strActGruppe & ",
            Count(vw_TeleSchaeden." & strActGruppe & ") AS Anzahl
            FROM vw_TeleSchaeden 
            WHERE (((vw_TeleSchaeden.TeleGPSID) IN (" & TeleGPSIDs & "))) AND ClientID = " & lngActClientID & "
            GROUP BY vw_TeleSchaeden." & strActGruppe & "
            ORDER BY Anzahl DESC"
            UCChart_Kuchen.UC_Statistik_Title = "TOP 10"
        Else
            ' In "all data" mode the grid's data-source choice picks the range: "Flexi" covers the
            ' previous and current year, "Alle Jahre" has no year filter, and any other value
            ' leaves strSQL empty.
            Select Case UC_Flexi.strActDDBContent
                Case "Flexi"
                    strSQL = "SELECT TOP 10
                    vw_TeleSchaeden." & strActGruppe & ",
                    Count(vw_TeleSchaeden." & strActGruppe & ") AS Anzahl
                    FROM vw_TeleSchaeden 
                    WHERE Year>=" & lngActYear - 1 & " AND ClientID = " & lngActClientID & "
                    GROUP BY vw_TeleSchaeden." & strActGruppe & "
                    ORDER BY Anzahl DESC"
                    UCChart_Kuchen.UC_Statistik_Title = "TOP 10 (" & lngActYear - 1 & "/" & lngActYear & ")"
                Case "Alle Jahre"
                    strSQL = "SELECT TOP 10
                    vw_TeleSchaeden." & strActGruppe & ",
                    Count(vw_TeleSchaeden." & strActGruppe & ") AS Anzahl
                    FROM vw_TeleSchaeden 
                    WHERE ClientID = " & lngActClientID & "
                    GROUP BY vw_TeleSchaeden." & strActGruppe & "
                    ORDER BY Anzahl DESC"
                    UCChart_Kuchen.UC_Statistik_Title = "TOP 10 (Alle Jahre)"

                    ' The "Alle Jahre" case also re-enables the content of every MetroTabItem
                    ' found among the page's logical children.
                    For Each MetroTabitem In FindLogicalChildren(Of MahApps.Metro.Controls.MetroTabItem)(Me)
                        MetroTabitem.Content.IsEnabled = True
                    Next

            End Select
        End If
        If LoadData Then UCChart_Kuchen.SetStatistik(strSQL, strActGruppe, strActGruppe, "Anzahl", 3, "", 2, True)
    End Sub

    ''' <summary>
    ''' Counts media rows for this area, client and point; the count stays 0 when the reader returns
    ''' no row.
    ''' </summary>
    Private Function GetMedienAnz(TeleGPSID As Long, SQLConn As SqlClient.SqlConnection)
        Dim lngAnz As Long
        Dim StrSQL = "SELECT Count(tblDragAndDrop.PrimaryKey) AS Anz
        FROM tblDragAndDrop
        WHERE (((tblDragAndDrop.AreaID) = @AreaID) AND ((tblDragAndDrop.ClientID) = @ClientID) AND ((tblDragAndDrop.ID) = @TeleGPSID))"

        Using SQLCommand As New SqlClient.SqlCommand(StrSQL, SQLConn)
            SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCommand.Parameters.AddWithValue("@AreaID", MainPagePropertys.lngAreaID)
            SQLCommand.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)

            Using rdr = SQLCommand.ExecuteReader
                If rdr.Read = True Then
                    lngAnz = rdr("Anz")
                End If
                Return lngAnz
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Each submenu entry shows a colour dot and the status text, and its Tag is "&lt;order
    ''' ID&gt;|&lt;status text&gt;", which MIEditStatus_Click splits apart again.
    ''' </summary>
    Private Sub SetAuftragsstatus(MI_Main As MenuItem)
        For i = 0 To DicAuftraegeStatus.Count - 1
            Dim SPDatenherkunft As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim BoFarbe_Statuswert As New Border With {.Height = 12, .Width = 12, .Margin = New Thickness(0, 0, 10, 0), .CornerRadius = New CornerRadius(10), .Background = DicAuftraegeStatus.Values(i)}
            SPDatenherkunft.Children.Add(BoFarbe_Statuswert)

            Dim TBDatenherkunft As New TextBlock With {.Text = DicAuftraegeStatus.Keys(i), .FontSize = 13, .VerticalAlignment = VerticalAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = Windows.FontWeights.SemiBold}
            SPDatenherkunft.Children.Add(TBDatenherkunft)
            Dim MI_DS As New MenuItem With {.Header = SPDatenherkunft, .Tag = MI_Main.Tag & "|" & DicAuftraegeStatus.Keys(i), .FontWeight = FontWeights.Normal, .Foreground = clsThememanager.Default_SlateGray}
            MI_Main.Items.Add(MI_DS)

            AddHandler MI_DS.Click, AddressOf MIEditStatus_Click
        Next
    End Sub

    ''' <summary>
    ''' Loads the client's distinct order-status texts in FieldValue order; a status text that is
    ''' already present is skipped, so duplicates in the table add no second entry.
    ''' </summary>
    Private Sub FillAuftragsstatus()
        strSQL = "select FieldValue as Auftragsstatus from tblFieldValue where [Group]=@Group and ClientID=@ClientID order by FieldValue"

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@Group", "Auftragsstatus")
                Using SQLDataReader = SQLCommand.ExecuteReader
                    While SQLDataReader.Read
                        If DicAuftraegeStatus.ContainsKey(SQLDataReader.Item("Auftragsstatus")) = False Then
                            DicAuftraegeStatus.Add(SQLDataReader.Item("Auftragsstatus"), cyneren.base.Colors.GetAuftragsColors(SQLDataReader.Item("Auftragsstatus"), 1001001, Nothing))
                        End If

                    End While
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' The "from|to" Tag reaches the sub-page through the global strActOpenArgs, which must be set
    ''' before SwitchLockScreen opens it.
    ''' </summary>
    Private Sub MIChangeErgaenzungen_Click(sender As Object, e As RoutedEventArgs)
        strActOpenArgs = sender.tag
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/Einsatzmanager/SubPage_Einsatzmanager_ChangeErgaenzungen.xaml", True)
    End Sub

    Private Async Sub MIAddAuftrag_Click(sender As Object, e As RoutedEventArgs)
        CreateAuftragFromSchaden(sender.tag)
    End Sub

    ''' <summary>
    ''' After confirmation the Tag is split into order ID and status text; the status ID is looked
    ''' up in a list of "text|id" strings, e.g. Tag "88|X" with entry "X|3" yields 3.
    ''' </summary>
    Private Async Sub MIEditStatus_Click(sender As Object, e As RoutedEventArgs)
        Dim lngAuftragsstatusID As Long

        If Await ShowMessageBox(CurrentWindow, "Auftragsstatus ändern", "Soll der Auftragsstatus wirklich geändert werden?", "Ja", "Nein", "", "", 0) Then
            Dim lngAuftragsID As Long = Split(sender.tag, "|")(0)
            Dim listAuftragsstatus As New List(Of String)

            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                listAuftragsstatus = Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)
            End Using

            For i = 0 To listAuftragsstatus.Count - 1
                If Split(listAuftragsstatus(i), "|")(0) = Split(sender.tag, "|")(1) Then
                    lngAuftragsstatusID = Split(listAuftragsstatus(i), "|")(1)
                    Exit For
                End If
            Next

            ' With no matching status text the ID stays 0 and only the error message is shown; a
            ' success reloads the cache and the grid so that the card shows the new status.
            If lngAuftragsstatusID > 0 Then
                UpdateAuftragsstatus(lngAuftragsID, lngAuftragsstatusID)
                FillSchadenInfo()
                RefreshFlexi()
                ShowStatusInfo("Auftragsstatus aktualisiert", "Green", 1, False)
            Else
                ShowStatusInfo("Auftragsstatus konnte nicht aktualisiert werden!", "Red", 2, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gathers the data an order needs: the driver's personnel number for the current mission, an
    ''' order category with Bauwerk "SK", a description, coordinates and media, then creates the
    ''' order and reloads.
    ''' </summary>
    Private Async Sub CreateAuftragFromSchaden(TeleGPSID As Long)
        Dim lngKategorieID As Long
        Dim datSchadenZeit As Date
        Dim lngX As Long
        Dim lngY As Long
        Dim strOrtsbezeichnung As String

        If Await ShowMessageBox(CurrentWindow, "Auftrag erstellen", "Möchten Sie zu dem markierten Schadpunkt wirklich einen Auftrag erstellen?", "Ja", "Nein", "", "", 0) Then
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Dim strSQL As String = ""
                Dim strPersNr As String = ""

                'Personalnummer des Fahrers
                strSQL = "SELECT vw_Personaldaten.PersNr
            FROM vw_TeleEinsatzPersonal INNER JOIN vw_Personaldaten ON vw_TeleEinsatzPersonal.FahrerName = vw_Personaldaten.NameVorname
            WHERE (((vw_TeleEinsatzPersonal.TeleEinsatzID)=@TeleEinsatzID))
            GROUP BY vw_Personaldaten.PersNr"

                Dim strBeschreibung As String
                Dim listMedien As List(Of String)

                Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                    ' The driver comes from MainPagePropertys.lngActID, the mission of the grid
                    ' selection, not from the TeleGPSID passed in.
                    SQLCommand.Parameters.AddWithValue("@TeleEinsatzID", MainPagePropertys.lngActID)
                    Using rdr = SQLCommand.ExecuteReader
                        If rdr.Read Then
                            ' Only the first personnel number is used; with no match strPersNr
                            ' stays empty.
                            strPersNr = rdr("PersNr")
                        End If
                    End Using
                End Using

                'Kategorie
                strSQL = "SELECT KatKontrID FROM tblAuftragserinnerungKategorien WHERE ClientID=@ClientID AND Bauwerk=@Bauwerk"
                Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand.Parameters.AddWithValue("@Bauwerk", "SK")
                    Using rdr = SQLCommand.ExecuteReader
                        ' When the client has no "SK" category, one is inserted and lngKategorieID
                        ' stays 0, which triggers the second query below to read the new ID.
                        If rdr.HasRows = False Then
                            Dim DicValues As New Dictionary(Of String, String) From {{"Bauwerk", "'SK'"}, {"ClientID", lngActClientID}}
                            InsertInto("tblAuftragserinnerungKategorien", DicValues, SQLConn)
                        ElseIf rdr.Read Then
                            lngKategorieID = rdr("KatKontrID")
                        End If
                    End Using
                End Using

                If lngKategorieID = 0 Then
                    strSQL = "SELECT KatKontrID FROM tblAuftragserinnerungKategorien WHERE ClientID=@ClientID AND Bauwerk=@Bauwerk"
                    Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                        SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        SQLCommand.Parameters.AddWithValue("@Bauwerk", "SK")
                        Using rdr = SQLCommand.ExecuteReader
                            If rdr.Read Then
                                lngKategorieID = rdr("KatKontrID")
                            End If
                        End Using
                    End Using
                End If

                'Schadensbeschreibung
                strBeschreibung = ""
                Using SQLCommand As New SqlClient.SqlCommand("SELECT * FROM vw_TeleSchaeden Where TeleGPSID=@TeleGPSID", SQLConn)
                    SQLCommand.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                    Using rdr = SQLCommand.ExecuteReader
                        If rdr.Read Then
                            datSchadenZeit = rdr("VonSchadenZeit")
                            strOrtsbezeichnung = Nz(rdr("Ortsbezeichnung"), Nothing)
                            ' The description joins the six group columns, e.g. "A | B | C | D | E
                            ' | F", plus " | remark" when a remark exists.
                            strBeschreibung = rdr("Gruppe0") & " | " & rdr("Gruppe1") & " | " & rdr("Gruppe2") & " | " & rdr("Gruppe3") & " | " & rdr("Gruppe4") & " | " & rdr("Gruppe5")
                            Dim strBemerkung As String = Nz(rdr("TeleBemerkung"), "")
                            If Len(strBemerkung) > 0 Then strBeschreibung &= " | " & strBemerkung
                        End If
                    End Using
                End Using

                'Koordinaten
                Try
                    Using SQLCommand As New SqlClient.SqlCommand("SELECT X, Y FROM tblTeleGPS WHERE TeleGPSID=@TeleGPSID", SQLConn)
                        SQLCommand.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                        Using rdr = SQLCommand.ExecuteReader
                            If rdr.Read Then
                                lngX = If(rdr("X"), 0)
                                lngY = If(rdr("Y"), 0)
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                End Try

                'Medien
                listMedien = New List(Of String)
                ' Keeps the part before the first "|" of each entry in the media panel's current
                ' list, i.e. the media loaded for the point last shown there.
                For i = 0 To UC_Media.lstMedia.Count - 1
                    listMedien.Add(Split(UC_Media.lstMedia(i), "|")(0))
                Next

                ' CreateAuftrag returning a value above 0 counts as success; the cache and the
                ' grid are then reloaded so that the card switches to the status menu.
                If CreateAuftrag(strPersNr, datSchadenZeit, datSchadenZeit, strBeschreibung, lngActClientID, 6, lngKategorieID, 0, lngX, lngY, TeleGPSID, strOrtsbezeichnung, listMedien, "") > 0 Then
                    FillSchadenInfo()
                    RefreshFlexi()
                    ShowStatusInfo("Auftrag erfolgreich erstellt", "Green", 1, False)
                Else
                    ShowStatusInfo("Auftrag konnte nicht erstellt werden!", "Red", 2, False)
                End If
            End Using
        End If
    End Sub


    Public Sub RefreshFlexi()
        ' Rebuilds the shared grid and passes the current point ID along with the page's source
        ' and object IDs.
        UC_Flexi.BuildGrid(strActModul, MainPagePropertys.lngSourceID, lngActDBObjectID, True, lngActTeleGPSID, -1, 0, False)
    End Sub

#End Region

#Region "Map"

    Private Sub Schaeden_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The card Tag holds the TeleGPSID, so clicking a card selects the same point in the grid
        ' and on the map.
        Dim MarkedTeleGPSID As Long = CType(sender, UC_ElementAssigned).Tag
        SetPOISelection(MarkedTeleGPSID, False)
    End Sub

    Public Sub SetPunktInfos(TeleGPSID As Long)

    End Sub

    ''' <summary>
    ''' Reads the first sensor record after the given point in the point's own mission, together with a
    ''' remark from the same mission. Values are filled only for entries whose item 11 is "Stramot".
    ''' </summary>
    Private Sub GetSensorik(ByVal strEinsatztyp As String, ByVal TeleGPSID As Long, ByVal SP As StackPanel, ByVal UC_Sensorik As UC_TeleSensordaten, ByVal UC_Beschreibung As UC_TeleSensordaten)
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim StrSQL As String
            ' The point's own mission bounds the search: only sensor records whose TeleGPSID is
            ' above the given one and that belong to this mission are considered.
            Dim lngPunktEinsatzID As Long = Telematik.GetTeleEinsatzIDFromTeleGPSID(TeleGPSID, SQLConn)
            'Grundsätzlich immer prüfen, ob Fehler existieren
            StrSQL =
            "Select TOP 1 tblTeleGPSGeraet.TeleGPSID, tblTeleKatalog.Kurzname, Bemerk.TeleBemerkung
            FROM ((tblTeleGPSGeraet LEFT JOIN (SELECT tblTeleGPSGeraet.TeleGPSID, tblTeleBemerkungen.TeleBemerkung 
            FROM ((tblTeleGPSGeraet INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleGPS ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID) INNER JOIN tblTeleBemerkungen ON tblTeleSensorWert.SensorWert = tblTeleBemerkungen.TeleBemerkID 
            WHERE (((tblTeleSensorWert.TeleSensorID)=159) AND ((tblTeleGPS.TeleEinsatzID)= @TeleEinsatzID)))  AS Bemerk ON tblTeleGPSGeraet.TeleGPSID = Bemerk.TeleGPSID) INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleKatalog ON tblTeleSensorWert.SensorWert = tblTeleKatalog.TeleKatalogID
            WHERE (((tblTeleGPSGeraet.TeleGPSID)>@TeleGPSID) AND ((tblTeleSensorWert.TeleSensorID)=158) AND ((tblTeleKatalog.TeleKatalogGruppeID)=5) AND ((tblTeleGPSGeraet.TeleGPSID) IN (SELECT tblTeleGPS.TeleGPSID FROM tblTeleGPS WHERE tblTeleGPS.TeleEinsatzID=@TeleEinsatzID)))
            ORDER BY tblTeleGPSGeraet.TeleGPSID"

            Using SQLCommand As New SqlClient.SqlCommand(StrSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@TeleEinsatzID", lngPunktEinsatzID)
                SQLCommand.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                Using SQLDataReader = SQLCommand.ExecuteReader

                    ' With TOP 1 the loop reads at most one row; without any row the sensor
                    ' display shows "-".
                    If SQLDataReader.HasRows Then
                        While SQLDataReader.Read
                            ' The entry must already exist in DicTeleInfo_Neu for this TeleGPSID.
                            Dim ItemList = DicTeleInfo_Neu.Item(TeleGPSID)
                            If ItemList(11) = "Stramot" Then
                                ' For "Stramot" entries positions 8, 9 and 6 are overwritten from
                                ' parts 2 and 3 of the first record returned, and position 9 is
                                ' cleared.
                                Dim listStramotSchaeden = Telematik.GetStramotSchaden(lngPunktEinsatzID, TeleGPSID, SQLConn)
                                If Not IsNothing(listStramotSchaeden) Then
                                    If listStramotSchaeden.Count > 0 Then
                                        ItemList(8) = Split(listStramotSchaeden(0), "|")(2)
                                        ItemList(9) = ""
                                        ItemList(6) = Split(listStramotSchaeden(0), "|")(3)
                                    End If
                                End If
                                ' Position 13 must hold at least five "|"-separated parts; each
                                ' becomes one line, followed by the catalog short name from column
                                ' 1, e.g. "a|b|c|d|e" gives six lines.
                                UC_Sensorik.UC_Values = Split(ItemList(13), "|")(0) & vbNewLine &
                            Split(ItemList(13), "|")(1) & vbNewLine &
                            Split(ItemList(13), "|")(2) & vbNewLine &
                            Split(ItemList(13), "|")(3) & vbNewLine &
                            Split(ItemList(13), "|")(4) & vbNewLine &
                            SQLDataReader.GetValue(1)

                                ' A null remark is shown as "-".
                                UC_Beschreibung.UC_Values = Nz(SQLDataReader.GetValue(2), "-")
                            End If

                        End While

                    Else
                        UC_Sensorik.UC_Values = "-"
                    End If
                End Using
            End Using
            brdLoadDataSensorik.Visibility = Visibility.Collapsed
        End Using
    End Sub

    ''' <summary>
    ''' True calls DoEvents four times with 10 ms pauses (about 40 ms) so pending messages are
    ''' processed; False hides the map loading border.
    ''' </summary>
    Private Sub ShowMapLoading(Show As Boolean)
        If Show = True Then
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)

            Next
        Else
            brdLoadData.Visibility = Visibility.Collapsed
        End If
    End Sub


#End Region



    Public Sub SetPageSettings()

    End Sub

#Region "Page Actions"

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible triggers the shared handler.
        If e.NewValue Then PageVisibleChange_ToVisible(MainPagePropertys)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
    End Sub

    Public Sub RefreshPage()

        ' A new connection rebinds the group combo box from the database.
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)

        End Using

    End Sub

    Private Sub btnNotch_Click(sender As Object, e As RoutedEventArgs)
        ' The button's Name selects the action; notching back in uses the button's Tag.
        Select Case sender.name
            Case "btnNotchOut"
                NotchPageOut(MainWindow_Global.TabControl_Main.SelectedItem, Nothing)
            Case "btnNotchIn"
                NotchPageIn(sender.tag, Nothing)

        End Select


    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
#End Region

#Region "Funktionen"

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi

    End Function

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function

    ''' <summary>
    ''' The suppression flag stops DGrid_Flexi_SelectionChanged from running while the row is
    ''' focused, so IDs are read here directly and the timer is re-armed once instead of once per
    ''' selection event.
    ''' </summary>
    Public Sub SetPOISelection(TeleGPS As Long, Optional boolEventFromSlider As Boolean = False)
        MainPagePropertys.boolDontAllowSelectionChange = True
        UC_Flexi.SetFocusonID(TeleGPS, 0, "", True)
        UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
        MainPagePropertys.boolDontAllowSelectionChange = False
        If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
            lngActTeleGPSID = MainPagePropertys.DGFlexi.SelectedItem("TeleGPSID")
            MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem("TeleEinsatzID")
        End If
        SetPagePrecedureTimer(TimerSetData)
    End Sub

    ''' <summary>
    ''' Draws the matching card blue and remembers it, and draws all other cards with the light grey
    ''' border.
    ''' </summary>
    Private Sub SearchUCSchaden(MarkedTeleGPSID As Long)
        For Each MyUC As UC_ElementAssigned In SP_Schaeden.Children
            If MyUC.Tag = MarkedTeleGPSID Then
                MyUC.UC_BorderBrush = clsThememanager.Default_Blue
                ActSelectedSchadenBorder = MyUC
            Else
                MyUC.UC_BorderBrush = clsThememanager.BorderLine_GrayLight

            End If
        Next
    End Sub

    Private Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
        ' Tab 0 shows the damage card, so selecting it rebuilds the card for the current point.
        If TabControl_More.SelectedIndex = 0 Then SetSchaeden()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, lngActDBObjectID)
    End Sub

    ''' <summary>
    ''' Finds the point belonging to an order within the current mission; a result of 0 leaves the
    ''' selection unchanged.
    ''' </summary>
    Public Sub JumpToTeleGPSID(AuftragsErinnID)
        Dim lngTeleGPSID As Long

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            lngTeleGPSID = Telematik.GetTeleGPSIDFromAuftrag(MainPagePropertys.lngActID, AuftragsErinnID, SQLConn)
        End Using

        If lngTeleGPSID > 0 Then SetPOISelection(lngTeleGPSID, False)
    End Sub

#End Region

#Region "Suche"

    ''' <summary>
    ''' Each keystroke stops the pending timer and starts a new one: one second when text is
    ''' present, zero when the box was emptied, so clearing the box shows all cards again at once.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If IsNothing(TimerSearchFlexiFields) = False Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' Attaching after Start still comes in time, because the tick is raised later through the
        ' dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub


    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each debounce lead to exactly one search.
        If IsNothing(TimerSearchFlexiFields) = False Then TimerSearchFlexiFields.Stop()
        Search()

    End Sub


    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each Eachuc As UC_ElementAssigned In SP_Schaeden.Children
                ' Case-insensitive substring test on the card's stored search text; VB's InStr
                ' returns 1 for an empty search string, so an empty box keeps every card visible.
                If InStr(CType(Eachuc.Content, Border).Tag.ToString.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Eachuc.Visibility = Visibility.Visible
                Else
                    Eachuc.Visibility = Visibility.Collapsed
                End If
            Next
        End If

    End Sub


#End Region

#Region "Telekatalog"

    ''' <summary>
    ''' One cached row of vw_TeleSchaeden; Gruppen holds the six texts Gruppe0 to Gruppe5, each null
    ''' turned into "".
    ''' </summary>
    Private Class SchadenInfo

        Property TeleEinsatzID As Long
        Property TeleGPSID As Long
        Property BisTeleGPSID As Long
        Property AuftragsErinnID As Long
        Property AuftrStatus As String
        Property TeleBemerkung As String
        Property VonSchadenZeit As Date
        Property Gruppen As String()
        Property MedienAnzahl As Integer
        Property Fehlerhaft As Boolean

    End Class

    ''' <summary>
    ''' Clears and reloads the whole cache ordered by TeleGPSID, so after an order is created or
    ''' changed the card shows the new state.
    ''' </summary>
    Public Sub FillSchadenInfo()
        DicSchadenInfos.Clear()
        Dim strSQL = "select TeleEinsatzID, TeleGPSID, BisTeleGPSID, AuftragsErinnID, AuftrStatus,TeleBemerkung, VonSchadenZeit, SchadpunktFehlerhaft, Gruppe0, Gruppe1, Gruppe2, Gruppe3, Gruppe4, Gruppe5 
        FROM vw_TeleSchaeden
        WHERE [year]>=@Year
        ORDER BY TeleGPSID"
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                ' Rows from the previous year onward, e.g. for current year Y all rows with year
                ' >= Y-1.
                SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = CInt(lngActYear - 1)
                Using SQLDataReader = SQLCommand.ExecuteReader
                    While SQLDataReader.Read
                        Dim lngTeleGPSID As Long = SQLDataReader.Item("TeleGPSID")
                        Dim NewSchadenInfo = New SchadenInfo With {.TeleEinsatzID = SQLDataReader.Item("TeleEinsatzID"), .TeleGPSID = lngTeleGPSID, .BisTeleGPSID = SQLDataReader.Item("BisTeleGPSID"), .AuftragsErinnID = If(IsDBNull(SQLDataReader.Item("AuftragsErinnID")), 0, SQLDataReader.Item("AuftragsErinnID")), .AuftrStatus = If(IsDBNull(SQLDataReader.Item("AuftrStatus")), "", SQLDataReader.Item("AuftrStatus").ToString), .TeleBemerkung = If(IsDBNull(SQLDataReader.Item("TeleBemerkung")), "", SQLDataReader.Item("TeleBemerkung").ToString), .VonSchadenZeit = SQLDataReader.Item("VonSchadenZeit"), .Fehlerhaft = SQLDataReader.Item("SchadpunktFehlerhaft"), .Gruppen = {If(IsDBNull(SQLDataReader.Item("Gruppe0")), "", SQLDataReader.Item("Gruppe0").ToString), If(IsDBNull(SQLDataReader.Item("Gruppe1")), "", SQLDataReader.Item("Gruppe1").ToString), If(IsDBNull(SQLDataReader.Item("Gruppe2")), "", SQLDataReader.Item("Gruppe2").ToString), If(IsDBNull(SQLDataReader.Item("Gruppe3")), "", SQLDataReader.Item("Gruppe3").ToString), If(IsDBNull(SQLDataReader.Item("Gruppe4")), "", SQLDataReader.Item("Gruppe4").ToString), If(IsDBNull(SQLDataReader.Item("Gruppe5")), "", SQLDataReader.Item("Gruppe5").ToString)}}
                        If DicSchadenInfos.ContainsKey(lngTeleGPSID) = False Then DicSchadenInfos.Add(lngTeleGPSID, NewSchadenInfo)
                    End While
                End Using
            End Using
        End Using
    End Sub


#End Region

    ''' <summary>
    ''' Joins the six group columns with " - " in SQL, with ISNULL turning nulls into "", e.g. "A -
    ''' B -  -  -  - "; returns "" when no row is found or after an error message.
    ''' </summary>
    Public Function GetSchadensbeschreibung(TeleGPSID As Long) As String
        Dim strBez = ""
        Try
            Dim strSQL_Schadensbeschreibung = "SELECT ISNULL(Gruppe0, '') + ' - ' + ISNULL(Gruppe1, '') + ' - ' + ISNULL(Gruppe2, '') + ' - ' + ISNULL(Gruppe3, '') + ' - ' + ISNULL(Gruppe4, '') + ' - ' + ISNULL(Gruppe5, '') AS Schaden 
            FROM vw_TeleSchaeden
            WHERE TeleGPSID=@TeleGPSID"
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCommand As New SqlClient.SqlCommand(strSQL_Schadensbeschreibung, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                    Using reader = SQLCommand.ExecuteReader
                        If reader.Read = True Then
                            strBez = reader("Schaden")
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return strBez

    End Function

#Region "Radiobuttons"

    ''' <summary>
    ''' Both radio buttons recompute and reload the chart, since SetStatistik reads RB_Data_Flexi
    ''' itself.
    ''' </summary>
    Private Sub RB_Data_All_Click(sender As Object, e As RoutedEventArgs)
        SetStatistik(True)
    End Sub

    Private Sub RB_Data_Flexi_Click(sender As Object, e As RoutedEventArgs)
        SetStatistik(True)
    End Sub


#End Region

#Region "Schadenkontrolle"

    ''' <summary>
    ''' Closes any open page of function 73, then opens it again for the current mission.
    ''' </summary>
    Private Sub btnStreckenkontrolle_Click(sender As Object, e As RoutedEventArgs)
        Dim ClsDyn As New ClsDynamicFunctions
        ClsDyn.ClosePage("", 73)

        MakeFunction(73, MainPagePropertys.lngActID)

    End Sub

#End Region

    ''' <summary>
    ''' Describes where the map finds the points: the X and Y columns of tblTeleGPS keyed by
    ''' TeleGPSID, with no geostring or geotype, and coordinates flagged for conversion; the same
    ''' object passed in is returned.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos)

        clsInfos.HasXY = True
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = False
        clsInfos.MustXYUmrechnen = True

        clsInfos.strMainTable = "tblTeleGPS"
        clsInfos.strMainIDField = "TeleGPSID"
        clsInfos.strTableField_Y = "Y"
        clsInfos.strTableField_X = "X"
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = ""

        Return clsInfos
    End Function
End Class
