' Finds map points for POIs and decides what the map shows. An address can be geocoded to a single
' WGS84 point. After each navigation, point graphics that are off screen or covered by graphics
' from a higher overlay are hidden. A rubber-band rectangle selects the matching rows in the
' active page's data grid, redraws the map from that selection and reports the count. Another menu
' entry arms polygon sketching for a new map.
Imports Microsoft.SqlServer.Types
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Portal
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Syncfusion.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Drawing
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports cyneren.base.Mod_Global
Imports Microsoft.VisualBasic.FileIO
Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Takes only the first geocode candidate. Its output is always WGS84, because MaxResults is 1
    ''' and OutputSpatialReference is set.
    ''' </summary>
    Public Async Function GeocodeAddressAsync(address As String) As Task(Of Esri.ArcGISRuntime.Geometry.MapPoint)
        ' The key is written to the process-wide runtime environment on every call, before the
        ' locator is created.
        Esri.ArcGISRuntime.ArcGISRuntimeEnvironment.ApiKey = "YOUR_ARCGIS_API_KEY"

        Dim locatorTask As New LocatorTask(New Uri("https://geocode-api.arcgis.com/arcgis/rest/services/World/GeocodeServer"))
        Dim geocodeParams As New GeocodeParameters() With {.OutputSpatialReference = SpatialReferences.Wgs84, .MaxResults = 1}

        Dim results = Await locatorTask.GeocodeAsync(address, geocodeParams)

        If results IsNot Nothing AndAlso results.Count > 0 Then
            ' 1. Prüfen, ob eine Straße (RouteLocation) gefunden wurde
            ' 2. Ansonsten die gefundene Adresse (DisplayLocation)
            Dim mapPt = CType(If(results(0).RouteLocation IsNot Nothing, results(0).RouteLocation, results(0).DisplayLocation), MapPoint)
            Return mapPt
        End If

        ' An empty or Nothing result set gives Nothing, so callers must check before using the
        ' point.
        Return Nothing ' Kein Ergebnis gefunden
    End Function

#Region "Subs für Events"
    ''' <summary>
    ''' Thins out overlapping point markers after each pan or zoom, one graphic at a time, awaiting
    ''' an identify at that graphic's own screen position.
    ''' </summary>
    Private Async Sub myMapView_NavigationCompleted(sender As Object, e As EventArgs)

        Dim go As Esri.ArcGISRuntime.UI.GraphicsOverlay = Nothing

        ' Identifiziere Graphics im Overlay
        Dim mapSpatialReference As Esri.ArcGISRuntime.Geometry.SpatialReference = myMapView.SpatialReference

        ' Graphics überprüfen und Sichtbarkeit anpassen
        For intC As Integer = 0 To myMapView.GraphicsOverlays.Count - 1
            go = myMapView.GraphicsOverlays.Item(intC)

            If go Is Nothing OrElse go.Graphics Is Nothing OrElse go.Graphics.Count = 0 Then
                Continue For
            End If

            For Each g As Esri.ArcGISRuntime.UI.Graphic In go.Graphics
                Dim graphicPoint As Esri.ArcGISRuntime.Geometry.MapPoint = TryCast(g.Geometry, Esri.ArcGISRuntime.Geometry.MapPoint)

                If graphicPoint Is Nothing Then Continue For

                ' Graphics stored in another spatial reference are projected first, so
                ' LocationToScreen gets coordinates it can place on this map.
                If graphicPoint.SpatialReference Is Nothing OrElse Not graphicPoint.SpatialReference.Equals(mapSpatialReference) Then
                    graphicPoint = CType(GeometryEngine.Project(graphicPoint, mapSpatialReference), Esri.ArcGISRuntime.Geometry.MapPoint)
                End If

                Dim screenPoint = myMapView.LocationToScreen(graphicPoint)

                ' A point that cannot be placed on screen is left visible instead of hidden.
                If Double.IsNaN(screenPoint.X) OrElse Double.IsNaN(screenPoint.Y) Then
                    g.IsVisible = True

                    Continue For
                End If
                ' Markers outside the current view are hidden without the more costly identify
                ' call.
                If screenPoint.X < 0 OrElse screenPoint.Y < 0 OrElse screenPoint.X > myMapView.ActualWidth OrElse screenPoint.Y > myMapView.ActualHeight Then
                    g.IsVisible = False
                    Continue For
                End If
                Dim tolerance = 100.0
                ' Searches 100 pixels around the point in every overlay, with up to 10 graphics
                ' per overlay. The graphic itself is normally among the hits.
                Dim results = Await myMapView.IdentifyGraphicsOverlaysAsync(screenPoint, tolerance, False, 10)

                Dim totalGraphicCount As Integer = 0
                ' Counts overlays that have at least one hit, not single graphics.
                For Each result As Esri.ArcGISRuntime.Data.IdentifyGraphicsOverlayResult In results
                    If result Is Nothing OrElse result.Graphics Is Nothing Then Continue For
                    If result.Graphics.Count > 0 Then
                        totalGraphicCount += 1
                    End If
                Next
                ' With one or no overlay hit there is no conflict, so the graphic is shown.
                If totalGraphicCount <= 1 Then
                    g.IsVisible = True
                Else
                    Dim maxGraphicCountOverlayIndex = -1
                    ' Walks from the highest overlay index down and keeps the first one with hits.
                    ' For example, if overlays 0 and 2 both hit, index 2 wins, so graphics from
                    ' overlay 2 stay visible and those from overlay 0 are hidden.
                    For result1 As Integer = myMapView.GraphicsOverlays.Count - 1 To 0 Step -1
                        Dim overlayResult = results.FirstOrDefault(Function(r) r IsNot Nothing AndAlso r.GraphicsOverlay Is myMapView.GraphicsOverlays(result1))
                        If overlayResult Is Nothing OrElse overlayResult.Graphics Is Nothing Then Continue For
                        If overlayResult.Graphics.Count > 0 Then
                            maxGraphicCountOverlayIndex = result1
                            Exit For
                        End If
                    Next
                    g.IsVisible = (intC = maxGraphicCountOverlayIndex)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Lets the user drag a rectangle and selects every grid row whose ID falls inside it. The
    ''' Finally block restores the UI on every exit path, including the early Exit Sub calls inside
    ''' the Try.
    ''' </summary>
    Private Async Sub MI_SearchPOIs_Click(sender As Object, e As RoutedEventArgs)
        If boolAllowUC_Map = False Then Exit Sub

        If Await CheckGIS(lngActGISVersion, 3) = False Then Exit Sub

        Cursor = Cursors.SizeNWSE
        Dim IDFields As New List(Of Long)

        Dim selection As Integer = -1

        ' A sketch still in progress is cancelled first, because StartAsync cannot begin a new one
        ' while another is active.
        If myMapView.SketchEditor IsNot Nothing AndAlso myMapView.SketchEditor.IsEnabled Then
            If myMapView.SketchEditor.CancelCommand IsNot Nothing AndAlso myMapView.SketchEditor.CancelCommand.CanExecute(Nothing) Then
                myMapView.SketchEditor.CancelCommand.Execute(Nothing)
            End If
        End If


        Try


            brdMapSettings.Visibility = Visibility.Hidden
            brdMap.BorderThickness = New Thickness(10)
            brd_SketchSave.Visibility = Visibility.Visible
            btnSketchSave_Save.Visibility = Visibility.Hidden
            ' The call waits until the rectangle is finished. Nothing means the user cancelled.
            Dim myGeometry = Await myMapView.SketchEditor.StartAsync(SketchCreationMode.Rectangle, False)

            Dim myPolygon As Esri.ArcGISRuntime.Geometry.Geometry = myGeometry

            If myPolygon Is Nothing Then
                Me.Cursor = Cursors.Arrow
                Exit Sub
            End If
            SetUCMap_Loading(True)

            Dim mapEnv = GetRectEnvelopeWgs84(myPolygon)

            Dim clsResult As New SearchPOIInformations()

            ' The main page fills in which kinds of geodata (XY, geostring, geotype) the active
            ' object has. Each matching FillList_ call then adds IDs found inside the envelope to
            ' IDFields.
            clsResult = DicMainPages(lngActDBObjectID).Set_clsPOIInformations(clsResult)

            If clsResult.HasXY Then FillList_XY(clsResult, IDFields, mapEnv)
            If clsResult.HasGeostring Then FillList_Geostring(clsResult, IDFields, mapEnv)
            If clsResult.HasGeotype Then FillList_GeoType(clsResult, IDFields, mapEnv)

            Dim uc As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi()
            If IsNothing(uc) Then Exit Sub
            Dim dgFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi()

            Dim dv As DataView
            dv = dgFlexi.ItemsSource

            ' Selection is not attempted while the view is filtered. After the message, the
            ' Finally block resets the map UI.
            If Len(dv.RowFilter) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Aktive Filter gefunden", "Es gibt noch aktive Filter, die zuerst entfernt werden müssen.", "Ok", "", "", "", 0)
                Exit Sub
            End If

            Dim CurrentIDFieldColumnRowFilter As String = clsResult.strMainIDField
            ' A non-empty special ID field takes the place of the main ID field as the column that
            ' is matched.
            If Len(clsResult.strMainIDFieldSpecial) <> 0 Then
                CurrentIDFieldColumnRowFilter = clsResult.strMainIDFieldSpecial

            End If
            Dim intCurrentIDFieldColumnRowFilterIndex As Integer = dv.Table.Columns(CurrentIDFieldColumnRowFilter).Ordinal


            dgFlexi.SelectedItems.Clear()

            ' Existing graphics are removed, because ShowGeodatenWithFlexi redraws them from the
            ' new selection.
            myMapView.GraphicsOverlays.Clear()
            ' Both flags suppress selection-change handling and view rebuilding while rows are
            ' added one by one.
            boolDontMakeView = True

            DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = True
            ' A HashSet makes each per-row ID lookup constant time. Duplicate IDs from several
            ' FillList_ calls collapse here.
            Dim idSet As HashSet(Of Long) = IDFields.Select(Function(x) x).ToHashSet()

            For Each rowView As DataRowView In dv

                Dim value As Object = rowView.Row(intCurrentIDFieldColumnRowFilterIndex)
                ' DBNull IDs are skipped, because they cannot be converted to Long.
                If value IsNot DBNull.Value AndAlso idSet.Contains(CType(value, Long)) Then
                    dgFlexi.SelectedItems.Add(rowView)
                End If
            Next
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = False
            ShowGeodatenWithFlexi(CurrentIDFieldColumnRowFilter, dgFlexi, "Karteninfo_")
            boolDontMakeView = False
            selection = dgFlexi.SelectedItems.Count()
            Dim lastid As Long = DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid

            ' A failed scroll, for example with no row selected, is ignored so that it cannot
            ' abort the search.
            Try
                dgFlexi.ScrollIntoView(dgFlexi.SelectedItem)
            Catch

            End Try

        Catch ex As Exception

            ' With -1, the result flyout is not shown.
            selection = -1
        Finally
            ' The flag is still True only if an exception struck between setting and clearing it.
            ' Both flags are reset here so that the grid does not stay locked.
            If boolDontMakeView Then
                DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = False
                boolDontMakeView = False
            End If
            If Not boolUseSketchEditor AndAlso myMapView.SketchEditor.IsEnabled Then
                myMapView.SketchEditor.Stop()
                If myMapView.SketchEditor.CancelCommand IsNot Nothing AndAlso myMapView.SketchEditor.CancelCommand.CanExecute(Nothing) Then
                    myMapView.SketchEditor.CancelCommand.Execute(Nothing)
                End If
            End If

            ' Only a completed search reports its count, for example "5 Objekte gefunden".
            ' Cancelled or failed runs leave selection at -1.
            If selection >= 0 Then
                TeBlo_MapInfo.Text = selection & " Objekte gefunden"
                Flyout_Mapinfo.IsOpen = True
            End If
            brdMap.BorderThickness = New Thickness(0)
            brd_SketchSave.Visibility = Visibility.Hidden
            brdMapSettings.Visibility = Visibility.Visible
            Me.Cursor = Cursors.Arrow
            SetUCMap_Loading(False)
        End Try
    End Sub

    ''' <summary>
    ''' Arms polygon creation for a new map. The actual sketch is driven through ShowBorderSketch
    ''' and the flags set here.
    ''' </summary>
    Private Async Sub MI_SetNewMap_Click(sender As Object, e As RoutedEventArgs)

        boolCreateNewMap = True
        strCreationMode = "Polygon"
        ShowBorderSketch(True)

    End Sub

#End Region


End Class
