' Shows and hides "Karteninfo" layers on the 2D map and the 3D scene, zooms to one layer's
' graphics, and rebuilds the tracking legend. CheckKarteninfos handles a toggle control. Checking
' it records the control's tag and hands loading to LoadPOIs. Unchecking it removes every overlay
' whose Id is "Karteninfo_" plus that tag from both views. ZoomIntoView finds overlays by the same
' Id pattern and uses bool3D to choose which view it acts on. Every method dereferences
' Member_Page_Gmap or Member_MainWindows, so those must be assigned before any of them is called.
Imports DotSpatial.Topology
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Mapping.Popups
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base

Module ModFunctions

    ''' <summary>
    ''' True makes ZoomIntoView work on the scene view's overlays and camera; False makes it use the
    ''' 2D map view.
    ''' </summary>
    Public bool3D As Boolean
    ''' <summary>
    ''' When True, CheckKarteninfos skips UpdateLegende after removing an unchecked layer's
    ''' overlays.
    ''' </summary>
    Public boolRemoveAllPOIs As Boolean
    Public Member_MainWindows As MainWindow
    Public Member_Page_Gmap As Page_GMap


    ''' <summary>
    ''' Only overlays whose Id matches the tag keep a selection; every other overlay in the chosen
    ''' view has its selection cleared in the same pass.
    ''' </summary>
    Private Sub ZoomIntoView(ByVal POITag As String)

        If bool3D = True Then
            For Each PoiSearchOverlay As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                If PoiSearchOverlay.Id = "Karteninfo_" + POITag Then
                    ' A NaN XMax means the overlay has no usable extent, so it is neither zoomed
                    ' to nor selected.
                    If PoiSearchOverlay.Extent.XMax.ToString = "NaN" Then
                    Else

                        Dim TimeSpan As New TimeSpan(0, 0, 0, 0, 400)
                        Dim viewCamera As Camera

                        ' Camera takes latitude, longitude, altitude, heading, pitch and roll, and
                        ' is centered on the extent at 5000 altitude with pitch 0. For example, X
                        ' 8 to 10 and Y 47 to 49 give latitude 48 and longitude 9.
                        viewCamera = New Camera((PoiSearchOverlay.Extent.YMax + PoiSearchOverlay.Extent.YMin) / 2, (PoiSearchOverlay.Extent.XMax + PoiSearchOverlay.Extent.XMin) / 2, 5000, 0, 0, 0)
                        Member_Page_Gmap.MySceneView.SetViewpointCameraAsync(viewCamera, TimeSpan)

                        ' The color resource is turned into its string form so ColorTranslator can
                        ' parse it as an HTML color.
                        PoiSearchOverlay.SelectionColor = System.Drawing.ColorTranslator.FromHtml(Member_MainWindows.FindResource("Color_Map_SelectedPOI").ToString)
                        ' Graphics are not selected while boolAutoGenerateScreenshot is True.
                        If boolAutoGenerateScreenshot = False Then PoiSearchOverlay.SelectGraphics(PoiSearchOverlay.Graphics)
                    End If
                Else
                    PoiSearchOverlay.ClearSelection()
                End If
            Next
        Else
            For Each PoiSearchOverlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If PoiSearchOverlay.Id = "Karteninfo_" + POITag Then
                    If PoiSearchOverlay.Extent.XMax.ToString = "NaN" Then
                    Else
                        ' Pumps the message loop until the map leaves the Loading state, so the
                        ' viewpoint is set only after loading has ended.
                        Do Until Member_Page_Gmap.myMapView.Map.LoadStatus <> LoadStatus.Loading
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                        ' Zero height means all graphics share one Y, such as a single point, so the
                        ' view is centered on it at a fixed 1:500 scale instead of the geometry zoom.
                        If PoiSearchOverlay.Extent.Height = 0 Then
                            Member_Page_Gmap.myMapView.SetViewpointAsync(New Viewpoint(PoiSearchOverlay.Extent.GetCenter(), 500))
                        Else
                            ' Zooms to the whole extent with 15 pixels of padding.
                            Member_Page_Gmap.myMapView.SetViewpointGeometryAsync(PoiSearchOverlay.Extent, 15)
                        End If
                        PoiSearchOverlay.SelectionColor = System.Drawing.ColorTranslator.FromHtml(Member_MainWindows.FindResource("Color_Map_SelectedPOI").ToString)
                        If boolAutoGenerateScreenshot = False Then PoiSearchOverlay.SelectGraphics(PoiSearchOverlay.Graphics)
                    End If
                Else
                    PoiSearchOverlay.ClearSelection()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Works on sender through late binding (ischecked, tag, content, IsEnabled), so sender must
    ''' expose those members. Before branching, it removes time-span symbols, clears selection in
    ''' both views and closes both flyouts.
    ''' </summary>
    Public Sub CheckKarteninfos(sender As Object, e As RoutedEventArgs)
        Call RemoveTimeSpanSymbols(True)

        For Each Overlay As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
            Overlay.ClearSelection()
        Next
        For Each Overlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
            Overlay.ClearSelection()
        Next

        If Member_MainWindows.FlyoutPoiInfo.IsOpen = True Then Member_MainWindows.FlyoutPoiInfo.IsOpen = False
        If Member_MainWindows.FlyoutDrive.IsOpen = True Then Member_MainWindows.FlyoutDrive.IsOpen = False

        If sender.ischecked Then

            lstCheckedKarteninfos.Add(sender.tag)
            lstCboPois.Add(sender)

            ' The control is disabled and relabelled here, and this method does not re-enable it.
            sender.IsEnabled = False
            sender.content = "lädt..."

            ' Gives the UI message loop four passes of about 5 ms each before LoadPOIs runs.
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(5)
            Next

            Call LoadPOIs(sender.tag)
            Exit Sub
        Else

            lstCheckedKarteninfos.Remove(sender.tag)
            ' Matching overlays are collected first and removed afterwards, because removing from
            ' the collection inside its own For Each would break the enumeration.
            Dim lstOverlays As New List(Of GraphicsOverlay)
            For Each PoiSearchOverlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If PoiSearchOverlay.Id = "Karteninfo_" & sender.tag Then
                    lstOverlays.Add(PoiSearchOverlay)
                    PoiSearchOverlay.ClearSelection()
                End If
                ' The TelePOI_Area overlay is removed from the 2D map whenever any layer is
                ' unchecked, whatever the tag.
                If PoiSearchOverlay.Id = "TelePOI_Area" Then
                    lstOverlays.Add(PoiSearchOverlay)
                    PoiSearchOverlay.ClearSelection()
                End If
            Next

            For i = 0 To lstOverlays.Count - 1
                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(lstOverlays(i))
            Next
            lstOverlays.Clear()
            ' The scene view is searched only for the tag's Id, with no TelePOI_Area check.
            For Each PoiSearchOverlay As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                If PoiSearchOverlay.Id = "Karteninfo_" & sender.tag Then
                    lstOverlays.Add(PoiSearchOverlay)
                    PoiSearchOverlay.ClearSelection()
                End If
            Next


            For i = 0 To lstOverlays.Count - 1
                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(lstOverlays(i))
            Next
            lstOverlays.Clear()

            If boolRemoveAllPOIs = False Then Call UpdateLegende()
        End If
    End Sub


    Public Sub UpdateTrackingLegende(lstEinsatzArten As List(Of String))
        ' Clearing first makes each call replace the legend instead of appending to it.
        Member_MainWindows.SP_TrackingLegende.Children.Clear()
        Dim myColor As New SolidColorBrush
        Dim lstProductKeys As New List(Of Long)

        For i = 0 To lstEinsatzArten.Count - 1

            Dim mySP As New StackPanel
            mySP.Orientation = Orientation.Horizontal
            mySP.Margin = New Thickness(0, 5, 0, 0)

            'Legende

            Dim CircleCheckDevice As New Border
            CircleCheckDevice.Height = 12
            CircleCheckDevice.Width = CircleCheckDevice.Height
            ' On a 12 by 12 border, a corner radius of 12 rounds it into a full circle.
            CircleCheckDevice.CornerRadius = New CornerRadius((CircleCheckDevice.Height))
            CircleCheckDevice.BorderThickness = New Thickness(1)
            CircleCheckDevice.BorderBrush = cyneren.base.Colors.Default_Black
            CircleCheckDevice.VerticalAlignment = System.Windows.VerticalAlignment.Center
            CircleCheckDevice.Margin = New Thickness(0, 0, 5, 0)
            CircleCheckDevice.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            ' The circle's fill is looked up in DicTeleEinsatzTypColors using the entry's name.
            CircleCheckDevice.Background = DicTeleEinsatzTypColors(lstEinsatzArten(i))
            mySP.Children.Add(CircleCheckDevice)

            Dim myTextblock As New TextBlock
            myTextblock.Text = lstEinsatzArten(i)
            myTextblock.FontSize = 12
            myTextblock.Width = 120
            myTextblock.Foreground = cyneren.base.Colors.Default_Black
            mySP.Children.Add(myTextblock)


            Member_MainWindows.SP_TrackingLegende.Children.Add(mySP)
        Next

        ' An empty list leaves the panel cleared and closes the flyout.
        If lstEinsatzArten.Count >= 1 Then
            Member_MainWindows.FlyoutTrackingLegende.IsOpen = True
        Else
            Member_MainWindows.FlyoutTrackingLegende.IsOpen = False
        End If
    End Sub

End Module
