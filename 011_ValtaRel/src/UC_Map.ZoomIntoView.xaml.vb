' Moves the view to the first graphics overlay whose Id starts with "Karteninfo_", and also
' declares a settings class for a POI search. bool3D chooses between the scene view and the 2D map
' view, and each branch first makes sure the scene or map is loaded. In 3D a straight-down camera
' is placed over the overlay's center, at a height worked out from the extent size and the active
' module. In 2D the extent is fitted with padding, or, if it has no area, the view centers on one
' point at a fixed scale. Any exception ends the method without reaching the caller.
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Tasks

Imports System

Imports MahApps.Metro.Controls.Dialogs

Imports System.Threading.Tasks


Imports Newtonsoft.Json
Imports System.Windows.Interop
Imports System.ComponentModel
Imports cyneren.base

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged


    ''' <summary>
    ''' The flags default to coordinates, geostring and geotype all being present, with
    ''' MustXYUmrechnen off. The string fields hold table and field names and start as Nothing.
    ''' </summary>
    Public Class SearchPOIInformations
        Public HasXY As Boolean = True
        Public HasGeostring As Boolean = True
        Public HasGeotype As Boolean = True
        Public MustXYUmrechnen As Boolean = False


        Public strTableField_X As String
        Public strTableField_Y As String
        Public strTableField_Geostring As String
        Public strTableField_GeoType As String

        Public strMainTable As String
        Public strMainIDField As String
        Public strMainIDFieldSpecial As String

    End Class

    ''' <summary>
    ''' Because of the Return inside each loop, only the first matching overlay in collection order
    ''' is used.
    ''' </summary>
    Public Async Function ZoomIntoView() As Task
        Try
            If bool3D Then
                If MySceneView Is Nothing OrElse MySceneView.GraphicsOverlays Is Nothing Then
                    Return
                End If

                Dim scene As Scene = MySceneView.Scene
                If scene IsNot Nothing AndAlso scene.LoadStatus <> LoadStatus.Loaded Then
                    Await scene.LoadAsync()
                End If

                For Each overlay As GraphicsOverlay In MySceneView.GraphicsOverlays.OfType(Of GraphicsOverlay)()
                    ' Skips overlays that are not tagged with the prefix, have no extent, or have
                    ' an empty extent, which shows up as a NaN XMax.
                    If overlay Is Nothing OrElse String.IsNullOrEmpty(overlay.Id) OrElse Not overlay.Id.StartsWith("Karteninfo_", StringComparison.Ordinal) OrElse overlay.Extent Is Nothing OrElse Double.IsNaN(overlay.Extent.XMax) Then
                        Continue For
                    End If

                    Dim extent As Envelope = overlay.Extent
                    Dim center As MapPoint = extent.GetCenter()
                    ' The Camera constructor takes latitude and longitude, so a projected center
                    ' is converted to WGS84. A center with no spatial reference is used as it is.
                    If center.SpatialReference IsNot Nothing AndAlso Not center.SpatialReference.IsGeographic Then
                        center = CType(GeometryEngine.Project(center, SpatialReferences.Wgs84), MapPoint)
                    End If
                    Dim projectedExtent As Envelope = extent
                    ' Width and height in degrees would be far too small for the distance rules
                    ' below. Projecting to Web Mercator gives them in metres-scale units. Only the
                    ' size uses the projected extent; the camera uses the center in latitude and longitude.
                    If extent.SpatialReference IsNot Nothing AndAlso extent.SpatialReference.IsGeographic Then
                        projectedExtent = CType(GeometryEngine.Project(extent, SpatialReferences.WebMercator), Envelope)
                    End If

                    Dim size As Double = Math.Max(projectedExtent.Width, projectedExtent.Height)
                    ' A single point gives zero width and height, so 50 units stands in for the
                    ' size. With factor 4 that gives 200, which is raised to 2000 and ends as
                    ' 3200.
                    If size <= 0 Then
                        size = 50
                    End If

                    Dim factor As Double = If(String.Equals(Mod_Funktionen.strActModul, "Telematik", StringComparison.OrdinalIgnoreCase), 10.0, 4.0)
                    Dim minDistance As Double = If(String.Equals(Mod_Funktionen.strActModul, "Telematik", StringComparison.OrdinalIgnoreCase), 6000.0, 2000.0)
                    Dim maxDistance As Double = 5000.0
                    Dim zoomFactor As Double = 1.6
                    ' Example: a 300-unit extent outside Telematik gives 1200, raised to 2000,
                    ' then 3200 after zooming. In Telematik the minimum of 6000 is above the 5000
                    ' maximum, so the clamp always gives 5000 and the result is 8000.
                    Dim distance As Double = Math.Min(Math.Max(size * factor, minDistance), maxDistance)
                    distance *= zoomFactor

                    Dim heading As Double = 0
                    Dim pitch As Double = 0
                    Dim roll As Double = 0
                    ' Y is latitude and X is longitude. A pitch of 0 looks straight down, and a
                    ' heading of 0 keeps north up.
                    Dim camera As New Esri.ArcGISRuntime.Mapping.Camera(center.Y, center.X, distance, heading, pitch, roll)
                    Dim duration As TimeSpan = TimeSpan.FromMilliseconds(500)
                    Await MySceneView.SetViewpointCameraAsync(camera, duration)
                    Return
                Next
            Else
                If myMapView Is Nothing OrElse myMapView.GraphicsOverlays Is Nothing Then
                    Return
                End If

                If myMapView.Map IsNot Nothing AndAlso myMapView.Map.LoadStatus <> LoadStatus.Loaded Then
                    Await myMapView.Map.LoadAsync()
                End If

                For Each overlay As GraphicsOverlay In myMapView.GraphicsOverlays.OfType(Of GraphicsOverlay)()
                    If overlay Is Nothing OrElse String.IsNullOrEmpty(overlay.Id) OrElse Not overlay.Id.StartsWith("Karteninfo_", StringComparison.Ordinal) OrElse overlay.Extent Is Nothing OrElse Double.IsNaN(overlay.Extent.XMax) Then
                        Continue For
                    End If

                    Dim extent As Envelope = overlay.Extent
                    ' An extent with no area cannot be fitted to the view, for example one point
                    ' or points lying on one horizontal or vertical line.
                    If extent.Width <= 0 OrElse extent.Height <= 0 Then
                        Dim point As MapPoint = Nothing
                        Dim firstGraphic As Graphic = overlay.Graphics?.FirstOrDefault()
                        ' The first graphic's own point is preferred. The extent center is used
                        ' when there is no graphic or its geometry is not a point.
                        If firstGraphic IsNot Nothing AndAlso TypeOf firstGraphic.Geometry Is MapPoint Then
                            point = CType(firstGraphic.Geometry, MapPoint)
                        Else
                            point = extent.GetCenter()
                        End If
                        ' The second argument is the map scale, here 1:5000.
                        Await myMapView.SetViewpointCenterAsync(point, 5000)
                    Else
                        ' The 25 is padding in device-independent pixels around the extent.
                        Await myMapView.SetViewpointGeometryAsync(extent, 25)
                    End If
                    Return
                Next
            End If
        Catch ex As Exception
        End Try
    End Function

End Class
