' Lets the user change the settings of the current main page's UC_Map and applies them when they
' are saved. When the page loads or becomes visible, it copies the map's basemap name, toggle
' flags and checked WMS entries into radio buttons, toggle controls and checkboxes, which it
' builds from database rows and offline map files. A radio click only records the chosen tag in
' strActMap. BtnSave_Click then writes changed flags through SavePageSettings, rebuilds the map if
' the basemap changed, re-adds WMS layers through CBChecked, restores the viewpoint and closes the
' page. Each WMS row travels as one pipe-joined Tag string that the checkboxes, the edit buttons
' and CBChecked all share.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Ogc
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.UI.Controls
Imports cyneren.base

Public Class Page_MapSettings
    ''' <summary>
    ''' The map whose settings are edited, taken from DicMainPages(lngActDBObjectID) on load and
    ''' when the page becomes visible; CBChecked and the offline list read it, so both need it set.
    ''' </summary>
    Dim UC As UC_Map
    ''' <summary>
    ''' The basemap key chosen on this page: a built-in name such as "hybrid" or "topographic_3D",
    ''' or a full offline file path; Nothing means no choice has been recorded.
    ''' </summary>
    Dim strActMap As String
    Private Sub BaseMapChange(sender As Object, e As RoutedEventArgs)
        ' The Tag of the clicked radio becomes the pending basemap; nothing changes on the map
        ' until BtnSave_Click compares it with UC.strBaseMap.
        strActMap = sender.tag
        ResetAllRadioButtons(strActMap)
    End Sub
    Private Sub ResetAllRadioButtons(ActChecked As String)
        ' Walks every logical RadioButton on the page, across all groups, so built-in, 3D and
        ' offline choices act as one exclusive set; if no Tag matches, all end up unchecked.
        For Each RB As Object In FindLogicalChildren(Of RadioButton)(Me)
            If RB.tag = ActChecked Then
                RB.ischecked = True
            Else
                RB.ischecked = False
            End If
        Next
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Leaves without saving: toggles and radio choices are left in the controls only and never
        ' reach UC or the database.
        SwitchLockScreen("MapSettings", NavigationService.Source.ToString, False)
    End Sub
    Private Sub Load_RBBaseMap()
        ' Only the ten 2D built-in names are matched; a 3D key or an offline file path matches no
        ' case and leaves the radios as they are, and no radio is unchecked here.
        Select Case UC.strBaseMap
            Case "openstreetmap"
                RB_OSM.IsChecked = True
            Case "hybrid"
                RB_Hybrid.IsChecked = True
            Case "darkgray"
                RB_DarkGray.IsChecked = True
            Case "geographic"
                RB_Geographic.IsChecked = True
            Case "topographic"
                RB_Topographic.IsChecked = True
            Case "terrain"
                RB_Terrain.IsChecked = True
            Case "navigation"
                RB_Navigation.IsChecked = True
            Case "streetsday"
                RB_StreetsDay.IsChecked = True
            Case "streetsdark"
                RB_StreetsDark.IsChecked = True
            Case "lightgray"
                RB_LightGray.IsChecked = True
        End Select

    End Sub
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Reads the map afresh from DicMainPages instead of using the UC field, so the save always
        ' targets the current page's map.
        Dim UC As UC_Map = DicMainPages(lngActDBObjectID).getUC_Map
        Dim myMap, myMapView As Object

        ' myMap and myMapView are late-bound so the same code serves a scene (3D) and a map (2D);
        ' they are captured before any basemap rebuild below.
        If UC.bool3D Then
            myMapView = UC.GetSceneView
            myMap = myMapView.scene
        Else
            myMapView = UC.GetMapView
            myMap = myMapView.map
        End If
        'SaveSettings:
        If UC.boolLoadDynamic <> TSB_LoadDynamic.Content.child.children(2).IsOn Then
            UC.boolLoadDynamic = TSB_LoadDynamic.Content.child.children(2).IsOn
            SavePageSettings(lngActDBObjectID, strActModul, "boolLoadDynamic", UC.boolLoadDynamic)
        End If
        If UC.boolShowLabels <> TSB_ShowLabels.Content.child.children(2).IsOn Then
            UC.boolShowLabels = TSB_ShowLabels.Content.child.children(2).IsOn
            SavePageSettings(lngActDBObjectID, strActModul, "boolShowLabels", UC.boolShowLabels)
        End If
        If UC.boolShowLabelsByOwnPoi <> TSB_ShowLabelsByOwnPoi.Content.child.children(2).IsOn Then
            UC.boolShowLabelsByOwnPoi = TSB_ShowLabelsByOwnPoi.Content.child.children(2).IsOn
            SavePageSettings(lngActDBObjectID, strActModul, "boolShowLabelsByOwnPoi", UC.boolShowLabelsByOwnPoi)
        End If
        ' TSB_AutoDeleteSelection feeds boolShowAllObjects, both on load and on save.
        If UC.boolShowAllObjects <> TSB_AutoDeleteSelection.Content.child.children(2).IsOn Then
            UC.boolShowAllObjects = TSB_AutoDeleteSelection.Content.child.children(2).IsOn
            SavePageSettings(lngActDBObjectID, strActModul, "boolShowAllObjects", UC.boolShowAllObjects)
        End If

        Try
            Dim UCGrid As DataGrid = DicMainPages(lngActDBObjectID).getUC_Flexi.GetDGMain
            ' With more than one grid row selected, existing graphics overlays are cleared before
            ' the selection is replayed below.
            If UCGrid.SelectedItems.Count > 1 Then myMapView.GraphicsOverlays.Clear()
            'Update EinsatzInMap Objekt
            Dim OldValEinsatz As Boolean = False
            ' boolLoadEinsatzDirect is forced True while the selection is replayed and then set
            ' back to its old value; the check via FindPageMethod keeps pages without that member
            ' from being touched.
            If FindPageMethod(DicMainPages(lngActDBObjectID), "boolLoadEinsatzDirect") Then
                OldValEinsatz = DicMainPages(lngActDBObjectID).boolLoadEinsatzDirect
                DicMainPages(lngActDBObjectID).boolLoadEinsatzDirect = True
            End If
            Dim actUCGridSelectedIndex As Long = UCGrid.SelectedIndex
            ' Setting the index to -1 and then back (for example 3, then -1, then 3) raises
            ' selection changes even though the final row is the same, so grid handlers redraw the
            ' map objects; any failure in this block is swallowed.
            UCGrid.SelectedIndex = -1
            UCGrid.SelectedIndex = actUCGridSelectedIndex
            If FindPageMethod(DicMainPages(lngActDBObjectID), "boolLoadEinsatzDirect") Then DicMainPages(lngActDBObjectID).boolLoadEinsatzDirect = OldValEinsatz
        Catch ex As Exception
        End Try
        Dim actviewpoint As Viewpoint
        Try

            If UC.bool3D Then
                ' The view is captured before a possible basemap rebuild so it can be reapplied
                ' afterwards; if reading it throws, actviewpoint stays Nothing and no restore
                ' happens.
                actviewpoint = UC.MySceneView.GetCurrentViewpoint(ViewpointType.CenterAndScale)
            Else
                actviewpoint = UC.myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale)
            End If
        Catch ex As Exception
        End Try

        Dim neueZoomfixierung As Boolean = False
        ' With strActMap Nothing or equal to the current basemap the map is not rebuilt; only a
        ' new key sets neueZoomfixierung and recreates the map.
        If Not IsNothing(strActMap) Then
            If strActMap <> UC.strBaseMap Then
                UC.strBaseMap = strActMap
                neueZoomfixierung = True
                ' Built-in 2D keys map to a BasemapStyle for Create2DMap, keys ending in "_3D" to
                ' Create3DMap, and anything else, such as an offline file path from the Maps
                ' folder, goes to CreateOfflineMap.
                Select Case UC.strBaseMap
                    Case "openstreetmap"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.OsmStandard), False)
                    Case "hybrid"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISImagery), False)
                    Case "darkgray"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISDarkGray), False)
                    Case "geographic"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISChartedTerritoryBase), False)
                    Case "topographic"

                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISTopographic), False)
                    Case "terrain"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISTerrain), False)
                    Case "navigation"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISNavigation), False)
                    Case "streetsday"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISStreets), False)
                    Case "streetsdark"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISStreetsNight), False)
                    Case "lightgray"
                        UC.Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISLightGray), False)
                    Case "openstreetmap_3D"
                        UC.Create3DMap(BasemapStyle.OsmStandard, False)
                    Case "hybrid_3D"
                        UC.Create3DMap(BasemapStyle.ArcGISImagery, False)
                    Case "geographic_3D"
                        UC.Create3DMap(BasemapStyle.ArcGISChartedTerritoryBase, False)
                    Case "topographic_3D"
                        UC.Create3DMap(BasemapStyle.ArcGISTopographic, False)
                    Case "streetsday_3D"
                        UC.Create3DMap(BasemapStyle.ArcGISStreets, False)
                    Case Else
                        UC.CreateOfflineMap(UC.strBaseMap, False)
                End Select

            End If
        End If
        ' The basemap is persisted even when unchanged, both as a page setting and as the per-user
        ' last-map field value.
        SavePageSettings(lngActDBObjectID, strActModul, "BaseMap", UC.strBaseMap)
        SaveLastMap_FieldValues()
        'WMS Setting

        UC.lstCheckedOwnWMS.Clear()

        ' All operational layers of the captured map object are removed before the checked WMS
        ' services are added again.
        ResetWMSLayers(myMap, UC.bool3D)
        ' Each child of SP_WMS is a Border wrapping a CheckBox, as LoadWMS builds it.
        For Each subitem In SP_WMS.Children
            Dim CB As CheckBox = subitem.child
            If CB.IsChecked Then
                UC.lstCheckedOwnWMS.Add(CB)
                ' CBChecked is called directly to add the service's layers; being an Async Sub it
                ' is not awaited, so layers appear as each service finishes loading.
                CBChecked(CB, Nothing)
            End If
        Next

        If neueZoomfixierung Then
            ' ZoomIntoView runs first and the captured viewpoint is applied after it, so when a
            ' viewpoint was captured the previous view wins over the new map's zoom.
            UC.ZoomIntoView()
        End If

        If Not IsNothing(actviewpoint) Then

            If UC.bool3D Then
                UC.MySceneView.SetViewpointAsync(actviewpoint)
            Else
                UC.myMapView.SetViewpointAsync(actviewpoint)

            End If

        End If

        ' Closes the settings page only while it is hosted in a navigation service.
        If Not IsNothing(NavigationService) Then
            SwitchLockScreen("MapSettings", NavigationService.Source.ToString, False)

        End If

    End Sub

    ''' <summary>
    ''' Updates the ValtaRel_LastMap row for this client and user if one exists, otherwise inserts
    ''' it. Errors are ignored so that saving continues.
    ''' </summary>
    Private Sub SaveLastMap_FieldValues()
        Try

            Using SQL_Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                If GetFieldValue(lngActDBObjectID, "", lngActClientID, lngActUserID, "", "ValtaRel_LastMap", "", "", SQL_Con).Count > 0 Then
                    UpdateFieldValue(0, lngActDBObjectID, "", lngActClientID, lngActUserID, "", "ValtaRel_LastMap", "", "", "FieldValue", UC.strBaseMap, False, SQL_Con)
                Else
                    SetFieldValue(lngActDBObjectID, UC.strBaseMap, lngActClientID, lngActUserID, "", "ValtaRel_LastMap", "", "", SQL_Con)
                End If
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the WMS checkbox list from tblFieldValue rows in the 'WMS-Server' group for the
    ''' current client, sorted by secondFieldValue.
    ''' </summary>
    Private Sub LoadWMS()
        SP_WMS.Children.Clear()
        Dim lstWMSAlreadyInAprx As New List(Of String)

        ' Tags of the currently checked WMS entries, used to pre-check matching rows below.
        For i = 0 To UC.lstCheckedOwnWMS.Count - 1
            lstWMSAlreadyInAprx.Add(UC.lstCheckedOwnWMS(i).Tag)
        Next
        ' The connection, command and reader are all in Using blocks, so they are closed even if
        ' row building throws; unlike the save path, errors here are not caught.
        Using SQL_Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "SELECT secondFieldValue, FieldValue, thirdFieldValue, fourthFieldValue, FieldIdentity
            FROM tblFieldValue
            WHERE (ClientID = @ClientID) AND ([Group] = N'WMS-Server')
            ORDER BY secondFieldValue"
            Using SQL_Comm As New SqlCommand(strSQL, SQL_Con)
                SQL_Comm.Parameters.AddWithValue("@ClientID", lngActClientID)
                Using SQL_Read As SqlDataReader = SQL_Comm.ExecuteReader

                    Do While SQL_Read.Read
                        Dim border As New Border With {.CornerRadius = New CornerRadius(2.5), .Background = clsThememanager.Default_SlateGray_Light, .Margin = New Thickness(5), .BorderThickness = New Thickness(1), .BorderBrush = FindResource("Default_Gray_Light1")}
                        ' Joins the five columns with "|": part 0 is the display text, part 1 the
                        ' service URI, parts 2 and 3 the credential pair used by CBChecked, and
                        ' part 4 the row identity.
                        Dim tagValue As String = SQL_Read.GetValue(0) & "|" & SQL_Read.GetValue(1) & "|" & SQL_Read.GetValue(2) & "|" & SQL_Read.GetValue(3) & "|" & SQL_Read.GetValue(4)

                        Dim stackPanel As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Left}

                        Dim textblock As New TextBlock With {.Text = SQL_Read.GetValue(0), .ToolTip = SQL_Read.GetValue(0), .VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis, .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .Margin = New Thickness(0, -2.5, 0, 0)}
                        Dim StyleButton As Style = Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header")

                        Dim btnEdit As New Button With {.Tag = tagValue, .FontSize = 10, .ToolTip = "Bearbeiten", .Style = StyleButton, .Margin = New Thickness(2.5, -1.5, 0, -2.5), .FontFamily = New FontFamily("Wingdings 2"), .VerticalAlignment = VerticalAlignment.Center, .FontWeight = FontWeights.Thin, .Foreground = clsThememanager.Default_SlateGray}
                        Dim imgEdit As New Image With {.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/edit_16px.png")), .Height = 13, .Width = 13, .Margin = New Thickness(5, 0, 0, 0)}
                        btnEdit.Content = imgEdit

                        ' The edit button carries the same Tag as its checkbox, so
                        ' btnEditWMS_Click can hand the whole row on through WMSSender.
                        AddHandler btnEdit.Click, AddressOf btnEditWMS_Click

                        stackPanel.Children.Add(textblock)
                        stackPanel.Children.Add(btnEdit)
                        Dim checkbox = New CheckBox() With {.Content = stackPanel, .Tag = tagValue, .VerticalAlignment = VerticalAlignment.Center, .Background = Nothing, .Margin = New Thickness(5)}
                        ' Pre-checking compares the whole joined string, so a row whose column
                        ' values no longer match a stored tag exactly appears unchecked.
                        If lstWMSAlreadyInAprx.Contains(tagValue) Then
                            checkbox.IsChecked = True
                        Else
                            checkbox.IsChecked = False
                        End If

                        border.Child = checkbox
                        SP_WMS.Children.Add(border)
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Clears OperationalLayers on whatever object is passed, scene or map; both branches make the
    ''' same call.
    ''' </summary>
    Private Sub ResetWMSLayers(ObjViewMap As Object, bool3D As Boolean)
        If bool3D Then
            ObjViewMap.OperationalLayers.clear()
        Else
            ObjViewMap.OperationalLayers.clear()
        End If
    End Sub
    Private Async Sub btnEditWMS_Click(sender As Object, e As RoutedEventArgs)
        ' WMSSender holds the clicked edit button, whose Tag has the row values, before the WMS
        ' page is opened; AddWMS_Click sets it to Nothing instead.
        WMSSender = sender

        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_MapWMS.xaml", True)
    End Sub

    Private Sub Grid_Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Runs only when the page becomes visible; a missing or failing UC lookup skips the
        ' strActMap reset but the radio and WMS lists are still reloaded.
        If e.NewValue Then
            Try
                UC = DicMainPages(lngActDBObjectID).getUC_Map
                If IsNothing(UC) Then Exit Sub
                strActMap = UC.strBaseMap
            Catch ex As Exception
            End Try
            Load_RBBaseMap()
            LoadWMS()
            ' A saved tab index is applied once and then reset to -1, so later visibility changes
            ' keep the user's current tab.
            If intMTILastSelectedIndex > -1 Then
                MTC.SelectedIndex = intMTILastSelectedIndex
                intMTILastSelectedIndex = -1

            End If
        End If
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
    End Sub
    ''' <summary>
    ''' Adds every top-level layer of the WMS service named in the checkbox Tag to the current map
    ''' or scene; BtnSave_Click also calls it with Nothing as event args.
    ''' </summary>
    Private Async Sub CBChecked(sender As Object, e As RoutedEventArgs)
        Dim CB As CheckBox = sender
        Dim myMap As Object
        If UC.bool3D Then
            myMap = UC.MySceneView.Scene
        Else
            myMap = UC.myMapView.Map
        End If
        Dim serviceUri As Uri
        Try
            ' A malformed URI in part 1 shows the error text and adds nothing.
            serviceUri = New Uri(Strings.Split(sender.tag, "|")(1))
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        ' Credentials are registered only when both parts 2 and 3 are non-empty; appending ""
        ' turns a DBNull-derived value into an empty string before the length check.
        If Len(Strings.Split(sender.tag, "|")(2) & "") > 0 And Len(Strings.Split(sender.tag, "|")(3) & "") > 0 Then
            Esri.ArcGISRuntime.Security.AuthenticationManager.Current.AddCredential(New ArcGISNetworkCredential(New Uri(serviceUri.ToString), New NetworkCredential(Strings.Split(sender.Tag, "|")(2), Strings.Split(sender.Tag, "|")(3))))
        End If

        Dim myService As New WmsService(serviceUri)

        Try
            ' A failed service load reports the entry's display name (part 0) and adds no layers.
            Await myService.LoadAsync()
        Catch ex As Exception
            MsgBox("Fehler bei WMS (" & Strings.Split(sender.tag, "|")(0) & "):" & vbCrLf & ex.Message)
            Exit Sub
        End Try

        Dim serviceInfo As WmsServiceInfo = myService.ServiceInfo

        ' Each top-level WmsLayerInfo becomes one WmsLayer built from its sublayer infos.
        For Each info As WmsLayerInfo In serviceInfo.LayerInfos

            Dim wmsLayer As New WmsLayer(info.LayerInfos)

            myMap.OperationalLayers.Add(wmsLayer)
        Next
    End Sub

    Private Async Sub AddWMS_Click(sender As Object, e As RoutedEventArgs)
        ' The add-WMS page opens only when CheckGIS passes for level 3.
        If Await CheckGIS(lngActGISVersion, 3) Then
            WMSSender = Nothing
            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_MapWMS.xaml", True)
        End If

    End Sub

    ''' <summary>
    ''' Fills the page from the map: radios, toggles, edition-dependent enabling and the offline map
    ''' list; without a map it shows a message and stops.
    ''' </summary>
    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        UC = DicMainPages(lngActDBObjectID).getUC_Map
        If IsNothing(UC) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Keine Kartenfunktion gefunden", "Ok", "", "", "", 0) : Exit Sub
        Else
            ' Clearing strActMap means a save without a radio click rebuilds nothing until a click
            ' or the visibility handler sets a key.
            strActMap = Nothing
            ResetAllRadioButtons(UC.strBaseMap)

            TSB_ShowLabels.Content.child.children(2).IsOn = UC.boolShowLabels
            TSB_ShowLabelsByOwnPoi.Content.child.children(2).IsOn = UC.boolShowLabelsByOwnPoi
            TSB_LoadDynamic.Content.child.children(2).IsOn = UC.boolLoadDynamic
            TSB_AutoDeleteSelection.Content.child.children(2).IsOn = UC.boolShowAllObjects

            ' The default-region button sits in the third child of the content's child panel, like
            ' the toggle values.
            AddHandler DirectCast(btn_DefaultRegion.Content.child.children(2), Button).Click, AddressOf SetDefaultRegion_Click

            'Controls Disablen
            If strActGISVersion = "GalriTix|Lite" Then
                RB_OSM.IsEnabled = True
                RB_Hybrid.IsEnabled = False : RB_Hybrid.Opacity = 0.5
                RB_DarkGray.IsEnabled = False : RB_DarkGray.Opacity = 0.5
                RB_Geographic.IsEnabled = False : RB_Geographic.Opacity = 0.5
                RB_Topographic.IsEnabled = False : RB_Topographic.Opacity = 0.5
                RB_Terrain.IsEnabled = False : RB_Terrain.Opacity = 0.5
                RB_Navigation.IsEnabled = False : RB_Navigation.Opacity = 0.5
                RB_StreetsDay.IsEnabled = False : RB_StreetsDay.Opacity = 0.5
                RB_StreetsDark.IsEnabled = False : RB_StreetsDark.Opacity = 0.5
                RB_LightGray.IsEnabled = False : RB_LightGray.Opacity = 0.5

            End If
            ' 3D basemaps are disabled for the Lite and Basic values; adding WMS is allowed only
            ' for the Pro value.
            If strActGISVersion = "GalriTix|Lite" Or strActGISVersion = "GalriTix|Basic" Then
                RB_OSM_3D.IsEnabled = False : RB_OSM_3D.Opacity = 0.5
                RB_Hybrid_3D.IsEnabled = False : RB_Hybrid_3D.Opacity = 0.5
                RB_Geographic_3D.IsEnabled = False : RB_Geographic_3D.Opacity = 0.5
                RB_Topographic_3D.IsEnabled = False : RB_Topographic_3D.Opacity = 0.5
                RB_StreetsDay_3D.IsEnabled = False : RB_StreetsDay_3D.Opacity = 0.5

            End If

            If strActGISVersion <> "GalriTix|Pro" Then
                btnAddWMS.IsEnabled = False
            End If


            SP_Offline.Children.Clear()
            ' Each file in the application's Maps folder with extension .tpk, .tpkx or .vtpk
            ' becomes an offline radio; other files are skipped by Continue For.
            If Directory.Exists(strActApplicationPath & "Maps") Then
                For Each datei As String In My.Computer.FileSystem.GetFiles(strActApplicationPath & "Maps")
                    Dim objFile As New FileInfo(datei)

                    Dim DropEffect As New Effects.DropShadowEffect With {.BlurRadius = 5, .Color = clsThememanager.Color_Default_SlateGray, .RenderingBias = Effects.RenderingBias.Performance, .ShadowDepth = 0}
                    Dim border As New Border With {.Effect = DropEffect}
                    Dim Img As New Image With {.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/map_openstreetmap.jpeg")), .Height = 100, .Width = 100}

                    Select Case objFile.Extension
                        Case ".tpk", ".tpkx"
                            Img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/map_offlinehybrid.jpeg"))
                        Case ".vtpk"
                            Img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/map_offlinestreets.jpeg"))
                        Case Else
                            Continue For
                    End Select

                    ' The label is the file name with the extension text removed, for example
                    ' "city.tpk" gives "city".
                    Dim Label As New TextBlock With {.Text = Replace(objFile.Name, objFile.Extension, ""), .FontSize = 11, .TextAlignment = TextAlignment.Center, .Margin = New Thickness(0, -10, 0, 0)}
                    Dim RB As New RadioButton With {.IsChecked = False, .FontSize = 13, .Margin = New Thickness(0, 2.5, 10, 2.5), .Background = Nothing, .Foreground = clsThememanager.Default_SlateGray}
                    'Controls Disablen
                    If strActGISVersion = "GalriTix|Lite" Then
                        ' For the Lite value offline radios are shown but disabled, keeping full
                        ' opacity.
                        RB.IsEnabled = False
                        RB.Opacity = 1

                    End If
                    AddHandler RB.Click, AddressOf BaseMapChange
                    Dim StackPanel As New StackPanel
                    border.Child = Img
                    StackPanel.Children.Add(border)
                    StackPanel.Children.Add(Label)
                    RB.Content = StackPanel
                    ' The Tag is the full file path, which BaseMapChange stores and BtnSave_Click
                    ' passes to CreateOfflineMap; the radio starts checked when it equals the
                    ' current basemap.
                    RB.Tag = datei
                    If UC.strBaseMap = RB.Tag Then RB.IsChecked = True
                    SP_Offline.Children.Add(RB)
                Next
            End If


            ' The hint border is shown only when no usable offline map file was found.
            If SP_Offline.Children.Count = 0 Then
                brdHinweis_Offline.Visibility = Visibility.Visible
            Else
                brdHinweis_Offline.Visibility = Visibility.Collapsed
            End If
            Try
                ' Shows the part after "|", for example "GalriTix|Pro" gives "Pro". Without a
                ' "|", the exception is ignored and the text stays unchanged.
                UC_GISVersion.UC_SubBorderRightText = Strings.Split(strActGISVersion, "|")(1)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Async Sub SetDefaultRegion_Click(sender As Object, e As RoutedEventArgs)
        ' After confirmation, replaces the client's default region with the current view's scale
        ' and center.
        If Await ShowMessageBox(CurrentWindow, "Standardregion festlegen", "Möchten Sie die Standardregion nun auf die aktuell eingestellte Region festlegen?" & vbCrLf & "Eine vorhandene Standardregion wird dadurch überschrieben.", "Ja", "Nein", "", "", 0) Then
            Using SQL_Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Try
                    Dim UC As UC_Map = DicMainPages(lngActDBObjectID).getUC_Map
                    Dim strScale As String
                    Dim actViewpoint As Object
                    If UC.bool3D Then
                        actViewpoint = UC.MySceneView.GetCurrentViewpoint(ViewpointType.CenterAndScale)
                        ' The 3D scale comes from the viewpoint's TargetScale and the 2D scale
                        ' from MapView.MapScale; either is converted to a string for storage.
                        strScale = CType(actViewpoint, Viewpoint).TargetScale
                    Else
                        actViewpoint = UC.myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale)
                        strScale = UC.myMapView.MapScale
                    End If
                    ' The center is stored as "X|Y" from the viewpoint's MapPoint, for example X
                    ' 8.5 and Y 47.3 give "8.5|47.3" under an invariant-style number format.
                    Dim strCenter As String = CType(actViewpoint.TargetGeometry, Esri.ArcGISRuntime.Geometry.MapPoint).X & "|" & CType(actViewpoint.TargetGeometry, Esri.ArcGISRuntime.Geometry.MapPoint).Y
                    ' Existing UCMap_DefaultRegion rows for the client are deleted before the
                    ' insert, so the client keeps one default region; the new row also records the
                    ' user and whether it is 3D.
                    DeleteFieldValue(0, "", "", lngActClientID, "", "", "UCMap_DefaultRegion", "", "", SQL_Con)
                    SetFieldValue(strScale, "", lngActClientID, lngActUserID, "", "UCMap_DefaultRegion", strCenter, UC.bool3D, SQL_Con)
                    ShowStatusInfo("Standardregion gespeichert", "Green", 1, False)
                Catch ex As Exception
                    ShowStatusInfo(ex.Message, "Green", 1, False)
                End Try
            End Using
        End If
    End Sub

End Class
