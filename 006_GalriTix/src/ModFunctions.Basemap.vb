' Switches the displayed basemap between a 2D map view and a 3D scene view, and handles clicks in
' the map-info tree. SearchMap reads the mode from a "3d_" prefix on the menu name. When the mode
' changes, it unchecks and then rechecks every checked info checkbox through CheckKarteninfos. It
' then selects a built-in basemap by name, or loads a local tile package, and bolds the matching
' menu entry. Create3DMap builds the scene. CreateContextMenu builds a popup whose entries route
' to ActionContextMenu, and TreeViewDoubleClick checks an entry and zooms to it, repeating the
' zoom once through a zero-interval DispatcherTimer.
Imports System.IO
Imports System.Windows.Controls
Imports System.Xml.Serialization
Imports cyneren.base
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Http
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Navigation
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Geotriggers
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports TextBox = System.Windows.Controls.TextBox
Imports Microsoft.SqlServer.Types
Imports System.Xaml
Imports System.Reflection.Emit
Imports Esri.ArcGISRuntime.Location
Imports LiveCharts.Wpf
Imports System.Windows.Controls.Primitives
Imports LiveCharts
Imports DotSpatial.Data
Imports DotSpatial.Topology

Partial Module ModFunctions

    ''' <summary>
    ''' Names are compared in lower case. A name that matches no case and is not a .tpk or .vtpk
    ''' path leaves the current map as it is, but the MaxScale and menu steps below still run.
    ''' </summary>
    Sub SearchMap(Mapname As String)
        ' Becomes True only when the mode flips. It is passed to Create3DMap as ChangeScene, so a
        ' fresh scene with the start viewpoint is built only when entering 3D; a 3D-to-3D change
        ' keeps the current camera.
        Dim boolEdit As Boolean = False

        Dim lstRecheck As New List(Of CheckBox)
        ' bool3D still holds the previous mode here, so inequality means a switch. For example,
        ' current 2D (False) with "3D_Hybrid (Pro)" gives True and the block runs, while "3D_OSM
        ' (Pro)" after another 3D map gives True = True and it is skipped.
        If bool3D <> (Left(Mapname.ToLower, 3) = "3d_") Then
            RemoveTimeSpanSymbols(True)
            Member_MainWindows.FlyoutDrive.IsOpen = False
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
            CloseFlyouts()
            boolEdit = True
            ' boolRemoveAllPOIs is raised for each iteration and cleared at its end, so it is True
            ' while CheckKarteninfos handles the unchecking.
            For i As Integer = 0 To lstCheckboxes.Count - 1
                boolRemoveAllPOIs = True
                If lstCheckboxes(i).IsChecked = True Then
                    lstRecheck.Add(lstCheckboxes(i))
                    lstCheckboxes(i).IsChecked = False
                    CheckKarteninfos(lstCheckboxes(i), Nothing)
                End If
                boolRemoveAllPOIs = False
            Next
            ' The rechecks start only after every box has been cleared, and they run in the order
            ' the boxes were found. Both passes run before bool3D is updated below.
            For i As Integer = 0 To lstRecheck.Count - 1
                lstRecheck(i).IsChecked = True
                CheckKarteninfos(lstRecheck(i), Nothing)
            Next
        End If

        ' Stores the new mode, which the branches below and later calls read.
        bool3D = Left(Mapname.ToLower, 3) = "3d_"

        ' The flight panel is shown only in 3D mode.
        If bool3D = True Then
            Member_Page_Gmap.brdFlight.Visibility = Visibility.Visible
        Else
            Member_Page_Gmap.brdFlight.Visibility = Visibility.Collapsed
        End If

        ' Strips the prefix so both modes share one set of cases. For example, "3D_Hybrid (Pro)"
        ' becomes "hybrid (pro)" and selects the imagery-with-labels basemap.
        Dim sMapname As String = Replace(Mapname.ToLower, "3d_", "")
        ' Each case either passes the basemap to Create3DMap or assigns a new Map and hides the
        ' scene view. Where a "(basic)" and a "(pro)" variant are both listed, they load the same
        ' basemap.
        Select Case sMapname
            Case "dunkelgrau (basic)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateDarkGrayCanvasVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateDarkGrayCanvasVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "hybrid (basic)", "hybrid (pro)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateImageryWithLabelsVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateImageryWithLabelsVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "hellgrau (basic)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateLightGrayCanvasVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateLightGrayCanvasVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "geografisch (basic)", "geografisch (pro)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateNationalGeographic, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateNationalGeographic)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If


            Case "navigation (basic)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateNavigationVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateNavigationVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "osm (lite)", "osm (pro)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateOpenStreetMap, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateOpenStreetMap)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If


            Case "straßen-tag (basic)", "straßen-tag (pro)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateStreets, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateStreets)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "straßen-nacht (basic)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateStreetsNightVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateStreetsNightVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "gelände (basic)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateTerrainWithLabels, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateTerrainWithLabels)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            Case "topografisch (basic)", "topografisch (pro)"
                If bool3D = True Then
                    Create3DMap(Basemap.CreateTopographicVector, boolEdit)
                Else
                    Member_Page_Gmap.myMapView.Map = New Map(Basemap.CreateTopographicVector)
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                End If

            ' Any other name is treated as a file path. Only .tpk (raster tile cache) and .vtpk
            ' (vector tile cache) are loaded, both into the 2D map view whatever the mode; other
            ' extensions change nothing.
            Case Else
                Dim d As String = Mapname
                Dim FI As New FileInfo(Mapname)

                If FI.Extension.ToLower = ".tpk" Then

                    d = Mapname

                    Dim m_objCachePath As TileCache = New TileCache(d)
                    Dim m_objLayer As ArcGISTiledLayer = New ArcGISTiledLayer(m_objCachePath)
                    Member_Page_Gmap.myMapView.Map = New Map(New Basemap(m_objLayer))
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible

                ElseIf FI.Extension.ToLower = ".vtpk" Then

                    d = Mapname

                    Dim m_objCachePath As VectorTileCache = New VectorTileCache(d)
                    Dim m_objLayer As ArcGISVectorTiledLayer = New ArcGISVectorTiledLayer(m_objCachePath)
                    Member_Page_Gmap.myMapView.Map = New Map(New Basemap(m_objLayer))
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible

                End If
        End Select

        ' Sets a maximum scale of 1:200 on the 2D map for every name except "openstreetmap". This
        ' also runs in 3D mode, where the map view is hidden.
        If Mapname.ToLower <> "openstreetmap" Then
            Member_Page_Gmap.myMapView.Map.MaxScale = 200
        End If
        ' Marks the active basemap in the matching menu by comparing each item's header with the
        ' full name, including any "3d_" prefix. Items are accessed late-bound, so each header
        ' must expose text with ToLower.
        If bool3D Then
            For i As Integer = 0 To Member_MainWindows.MI_3D.Items.Count - 1
                If Member_MainWindows.MI_3D.Items(i).header.tolower = Mapname.ToLower Then
                    Member_MainWindows.MI_3D.Items(i).fontweight = FontWeights.Bold
                    Exit For
                End If
            Next
        Else
            For i As Integer = 0 To Member_MainWindows.MI_2D.Items.Count - 1
                If Member_MainWindows.MI_2D.Items(i).header.tolower = Mapname.ToLower Then
                    Member_MainWindows.MI_2D.Items(i).fontweight = FontWeights.Bold
                    Exit For
                End If
            Next
            ' Unlike the two loops above, this loop does not exit early, so every offline entry
            ' with a matching header is bolded.
            For i As Integer = 0 To Member_MainWindows.MI_Offline.Items.Count - 1
                If Member_MainWindows.MI_Offline.Items(i).header.tolower = Mapname.ToLower Then
                    Member_MainWindows.MI_Offline.Items(i).fontweight = FontWeights.Bold
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' With ChangeScene True, builds a new scene, optionally jumps to the start viewpoint and hides
    ''' the map view. Otherwise it swaps the scene in place while keeping the camera. Both paths
    ''' attach the world elevation surface and show the scene view.
    ''' </summary>
    Private Sub Create3DMap(basemap As Basemap, ChangeScene As Boolean)
        If ChangeScene Then
            Member_Page_Gmap.myMapView.Visibility = Visibility.Collapsed

            Dim mScene As New Scene(basemap)
            Member_Page_Gmap.MySceneView.Scene = Nothing
            Member_Page_Gmap.MySceneView.Scene = mScene
            ' Start point in WGS84 degrees (x longitude 10.15, y latitude 50.58) with z =
            ' 1,800,000 m; the viewpoint is built from this point's extent.
            Dim simpleMapPoint As New MapPoint(10.148692354094, 50.5840955731074, 1800000, SpatialReferences.Wgs84)
            Dim simpleEnvelope As Esri.ArcGISRuntime.Geometry.Geometry = simpleMapPoint.Extent

            Dim mViewpoint As Viewpoint = New Viewpoint(simpleEnvelope.Extent)
            ' A zero duration makes the viewpoint change immediate instead of animated.
            Dim t As New TimeSpan(0, 0, 0, 0, 0)
            ' When boolOpen is False, the scene is shown without moving to the start point.
            If boolOpen Then
                Member_Page_Gmap.MySceneView.SetViewpointAsync(mViewpoint, t)
            End If

            ' The new Scene carries no elevation, so terrain from the public ArcGIS World
            ' Elevation 3D service is attached as its base surface.
            Dim elevationSource As New ArcGISTiledElevationSource(New Uri("http://elevation3d.arcgis.com/arcgis/rest/services/WorldElevation3D/Terrain3D/ImageServer"))
            Dim surface As New Surface()
            surface.ElevationSources.Add(elevationSource)
            Member_Page_Gmap.MySceneView.Scene.BaseSurface = surface
        Else
            ' The camera is read before the scene is replaced and restored afterwards, so the
            ' user's position and angle survive the basemap change.
            Dim camera = Member_Page_Gmap.MySceneView.Camera
            Member_Page_Gmap.MySceneView.Scene = New Scene(basemap)
            Member_Page_Gmap.MySceneView.SetViewpointCamera(camera)
            Dim elevationSource As New ArcGISTiledElevationSource(New Uri("http://elevation3d.arcgis.com/arcgis/rest/services/WorldElevation3D/Terrain3D/ImageServer"))
            Dim surface As New Surface()
            surface.ElevationSources.Add(elevationSource)
            Member_Page_Gmap.MySceneView.Scene.BaseSurface = surface
        End If

        Member_Page_Gmap.MySceneView.Visibility = Visibility.Visible

    End Sub


    ''' <summary>
    ''' Builds the menu from the picprop entries: each key is both the visible label and the action
    ''' name, and each value is an icon pack URI. sender is used late-bound and must expose a
    ''' Children collection.
    ''' </summary>
    Private Sub CreateContextMenu(sender As Object, e As MouseButtonEventArgs)

        Dim myContextMenu As New ContextMenu

        Dim picprop As New Dictionary(Of String, String)

        picprop.Add("alle POI's aktivieren", "pack://application:,,,/GalriTix;component/Images/checked (2).png")
        picprop.Add("alle POI's deaktivieren", "pack://application:,,,/GalriTix;component/Images/checked (1).png")
        picprop.Add("löschen", "pack://application:,,,/GalriTix;component/Images/loeschen_24px.png")

        For i As Integer = 0 To picprop.Count - 1

            ' Menüeinträge hinzufügen:

            Dim spMenuItem As New StackPanel
            Dim border As New Border
            Dim IB_Item_i As New ImageBrush
            Dim lblMenuItem As New TextBlock
            Dim MenuItem_Icon As String = ""


            spMenuItem.Orientation = Orientation.Horizontal

            ' Takes the text of the sender's first TextBlock child. The same text is found again
            ' on each pass of the outer loop.
            For Each item In sender.children
                If item.gettype.Name = "TextBlock" Then
                    MenuItem_Icon = item.text
                    Exit For
                End If
            Next

            ' The tag has the form "action|entry", for example "löschen|" followed by the
            ' TextBlock text, so ActionContextMenu can tell both the chosen action and the target.
            spMenuItem.Tag = (picprop.Keys(i)) & "|" & MenuItem_Icon
            spMenuItem.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
            spMenuItem.Margin = New Thickness(-28, -5, -28, -5)

            ' Bild

            IB_Item_i.ImageSource = New BitmapImage(New Uri(picprop(picprop.Keys(i)) & ""))
            border.Background = IB_Item_i
            border.Height = 15
            border.Width = 15
            border.Margin = New Thickness(8)
            border.Opacity = 1
            spMenuItem.Children.Add(border)

            lblMenuItem.Text = picprop.Keys(i)
            lblMenuItem.FontSize = 14
            lblMenuItem.VerticalAlignment = System.Windows.VerticalAlignment.Center
            lblMenuItem.Foreground = cyneren.base.Colors.Default_Black
            lblMenuItem.Margin = New Thickness(8)


            ' Matches the tree view's background so the entries blend with it.
            spMenuItem.Background = Member_MainWindows.TV_Karteninfos.Background

            ' The handler sits on the panel, not on a MenuItem, so a click anywhere on the panel
            ' triggers the action.
            AddHandler spMenuItem.MouseDown, AddressOf ActionContextMenu
            spMenuItem.Children.Add(lblMenuItem)
            myContextMenu.Items.Add(spMenuItem)
            ' Uid also carries the action key.
            myContextMenu.Items(i).uid = picprop.Keys(i)

        Next

        myContextMenu.Background = cyneren.base.Colors.Default_LightGray1
        ' Opening the menu directly shows it without attaching it to a control's ContextMenu
        ' property.
        myContextMenu.IsOpen = True

    End Sub

    ''' <summary>
    ''' Walks two levels of the info tree. Each second-level item's header is a StackPanel whose
    ''' children are compared by Tag with the sender's Tag; an unchecked match is checked and passed
    ''' to CheckKarteninfos.
    ''' </summary>
    Private Sub TreeViewDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim boolEdit As Boolean = False
        For Each item1 In Member_MainWindows.TV_Karteninfos.Items
            For Each item2 In item1.items
                Dim myStackpanel As StackPanel = DirectCast(item2, HeaderedItemsControl).Header
                For Each item3 In myStackpanel.Children
                    If item3.tag = sender.tag Then
                        If item3.ischecked = False Then
                            item3.ischecked = True
                            CheckKarteninfos(item3, e)
                            boolEdit = True
                        End If
                        ' Exit For leaves only the innermost loop, so the outer loops keep
                        ' scanning, and other entries with the same tag are handled too.
                        Exit For
                    End If
                Next
            Next
        Next

        ' Zooms at once, whether or not anything was newly checked.
        ZoomIntoView(sender.tag)

        ' When an entry was newly checked, a zero-interval DispatcherTimer repeats the zoom on a
        ' later dispatcher pass. The timer's Tag carries the target.
        If boolEdit Then
            Dim myTimer As New DispatcherTimer
            myTimer.Tag = sender.tag
            AddHandler myTimer.Tick, AddressOf Timer_ZoomIntoView_Tick
            myTimer.Interval = New TimeSpan(0, 0, 0, 0)
            myTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Sender is the DispatcherTimer from TreeViewDoubleClick; stopping it first makes the zoom run
    ''' only once.
    ''' </summary>
    Private Sub Timer_ZoomIntoView_Tick(Sender As Object, e As EventArgs)

        Sender.stop()

        ZoomIntoView(Sender.tag)

    End Sub

End Module
