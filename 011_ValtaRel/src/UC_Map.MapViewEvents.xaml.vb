' Handles two map-view events: one keeps the visible area near a fixed WGS84 rectangle, the other
' turns the sketch editor's geometry into a measurement readout or coordinate text after a mouse
' release. The viewpoint handler moves the map itself, which raises ViewpointChanged again, so it
' shares the SetGrenze flag as a guard against re-entry. The mouse handler branches on
' strCreationMode and on the sketch's creation mode. It writes "lon,lat " pairs into the page
' stored in DicMainPages under lngActDBObjectID, or starts a timer that calls Sketch when no
' geometry exists yet.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI

Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged, IComponentConnector
    ''' <summary>
    ''' Beim bewegen der Karte soll das Extent geprüft werden
    ''' </summary>
    Private Async Sub MapView_ViewpointChanged(sender As Object, e As EventArgs)


        ' SetGrenze is True while this handler is moving the view, so the ViewpointChanged events
        ' raised by its own Set calls end here.
        If Me.SetGrenze = True Then Exit Sub

        ' No viewpoint is available yet, for example before the map has loaded, so there is
        ' nothing to check.
        If IsNothing(Me.myMapView.GetCurrentViewpoint(ViewpointType.BoundingGeometry)) = True Then Exit Sub

        ' Corners of the fixed rectangle: longitude 5.866315 to 15.041931 and latitude 47.270111
        ' to 54.983104, the same bounds as envelope3 below.
        Dim cordinates2 As New List(Of MapPoint)
        cordinates2.Add(New MapPoint(5.866315, 47.270111, SpatialReferences.Wgs84))
        cordinates2.Add(New MapPoint(5.866315, 54.983104, SpatialReferences.Wgs84))
        cordinates2.Add(New MapPoint(15.041931, 54.983104, SpatialReferences.Wgs84))
        cordinates2.Add(New MapPoint(15.041931, 47.270111, SpatialReferences.Wgs84))

        Dim polygon2 As New Polygon(New PointCollection(cordinates2), SpatialReferences.Wgs84)

        ' The visible extent is projected into WGS84 so both geometries share one spatial
        ' reference for Intersects.
        Dim Extent1 As Geometry = GeometryEngine.Project(Me.myMapView.GetCurrentViewpoint(ViewpointType.BoundingGeometry).TargetGeometry.Extent, polygon2.SpatialReference)
        Dim Extent2 As Geometry = GeometryEngine.Project(polygon2, polygon2.SpatialReference)

        Dim result3 As Boolean = GeometryEngine.Intersects(Extent1, Extent2)

        ' Any overlap, even a partial one, counts as in range, so the view is pulled back only
        ' when it lies completely outside the rectangle.
        If result3 Then Exit Sub

        Dim envlope3 As New Envelope(5.866315, 47.270111, 15.041931, 54.983104, SpatialReferences.Wgs84)

        ' Set before the awaits so both viewpoint changes below are ignored by this handler.
        Me.SetGrenze = True

        ' The scale is saved because fitting the rectangle with 25 units of padding changes the
        ' zoom. Restoring it afterwards leaves the view centred on the rectangle at the user's
        ' zoom level.
        Dim Scale As Double = Me.myMapView.MapScale

        Await Me.myMapView.SetViewpointGeometryAsync(envlope3, 25)

        Await Me.myMapView.SetViewpointScaleAsync(Scale)

        ' Cleared only after both awaited viewpoint changes have finished.
        Me.SetGrenze = False

    End Sub

    Private Async Sub MyMapView_MouseUp(sender As Object, e As MouseButtonEventArgs)


        If Me.boolUseSketchEditor = True And Me.boolDrawOwnPois = False Then

            If IsNothing(Me.myMapView.SketchEditor.Geometry) = False Then

                Dim S_String As String = ""

                Me.myMapView.SketchEditor.IsVisible = True

                If Me.strCreationMode = "Measure_Line" Then

                    Me.brd_SketchSave.Visibility = Visibility.Visible
                    Me.btnSketchSave_Save.Visibility = Visibility.Collapsed

                    ' The geodetic length is in metres. Example: 1234.5 becomes 1.2345, which
                    ' rounds to 1.23 and is shown as "1.23 km", with the decimal separator set by
                    ' the current culture.
                    Dim Length As Double = GeometryEngine.LengthGeodetic(Me.myMapView.SketchEditor.Geometry)
                    Dim Teilflaechen As ReadOnlyPartCollection = CType(Me.myMapView.SketchEditor.Geometry, Multipart).Parts

                    ' A readout appears only once the first part has at least two vertices, so a
                    ' single click shows nothing.
                    If Teilflaechen(0).PointCount > 1 Then

                        Me.TeBlo_Measure_UE.Text = "Streckenmessung"

                        If Length >= 1000 Then

                            Length = Math.Round((Length / 1000), 2, MidpointRounding.AwayFromZero)
                            Me.TeBlo_Measure.Text = Length.ToString("N") & " km"
                            Me.TeBlo_Measure.Text = Me.TeBlo_Measure.Text.ToString()

                        Else

                            Me.TeBlo_Measure.Text = (Math.Round(Length, 2, MidpointRounding.AwayFromZero)) & " m"

                        End If

                        Me.brd_Measurement.Visibility = Visibility.Visible

                    End If

                    Exit Sub

                ElseIf Me.strCreationMode = "Measure_Area" Then

                    Me.brd_SketchSave.Visibility = Visibility.Visible
                    Me.btnSketchSave_Save.Visibility = Visibility.Collapsed

                    Dim Teilflaechen As ReadOnlyPartCollection = CType(Me.myMapView.SketchEditor.Geometry, Multipart).Parts

                    If Teilflaechen(0).PointCount > 1 Then

                        ' The geodetic area is shown in m² with the "N" format, which gives two
                        ' decimals. Unlike length, it never switches to a larger unit.
                        Dim Area As Double = GeometryEngine.AreaGeodetic(Me.myMapView.SketchEditor.Geometry)

                        Me.TeBlo_Measure_UE.Text = "Flächenmessung"

                        Me.TeBlo_Measure.Text = Area.ToString("N") & " m²"

                        Me.brd_Measurement.Visibility = Visibility.Visible

                    End If

                    Exit Sub

                End If

                ' Outside the measure modes, S_String collects "lon,lat " pairs in WGS84.
                Select Case Me.myMapView.SketchEditor.CreationMode

                    Case = Esri.ArcGISRuntime.UI.SketchCreationMode.Point

                        If Me.myMapView.SketchEditor.Geometry.GetType.Name = "MapPoint" Then

                            Dim Pko_1 As MapPoint = CType(GeometryEngine.Project(Me.myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84), MapPoint)

                            Select Case strActModul

                                ' The "Orte" module takes no action for a single point.
                                Case Is = "Orte"

                                Case Else

                                    If Left(strActModul, 9) = "Kataster-" Then

                                        ' X is the longitude and Y is the latitude after the
                                        ' projection to WGS84.
                                        DicMainPages(lngActDBObjectID).txtLaengengrad.text = Pko_1.X
                                        DicMainPages(lngActDBObjectID).txtBreitengrad.text = Pko_1.Y

                                    End If

                            End Select

                        Else

                            For i As Integer = 0 To CType(Me.myMapView.SketchEditor.Geometry, Multipoint).Points.Count - 1

                                Dim Pkt_1 = GeometryEngine.Project(CType(GeometryEngine.Project(Me.myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84), Multipoint).Points(i), SpatialReferences.Wgs84)

                                ' Commas are replaced so that culture decimal separators cannot
                                ' clash with the comma between X and Y. Example: 8,5 and 49,25
                                ' give "8.5,49.25 ".
                                S_String &= Replace(CType(Pkt_1, MapPoint).X, ",", ".") & "," & Replace(CType(Pkt_1, MapPoint).Y, ",", ".") & " "

                            Next

                        End If

                    Case = Esri.ArcGISRuntime.UI.SketchCreationMode.Multipoint, Esri.ArcGISRuntime.UI.SketchCreationMode.Polyline

                        ' A Multipoint gives its points directly; any other geometry uses the
                        ' vertices of its first part.
                        Dim SketchPunkte As IReadOnlyList(Of MapPoint) = If(TypeOf Me.myMapView.SketchEditor.Geometry Is Multipoint, CType(Me.myMapView.SketchEditor.Geometry, Multipoint).Points, CType(Me.myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points)
                        ' Cutting allows at most two points, so a third point shows a message and
                        ' clears the sketch, and the user must start again.
                        If Me.strCreationMode = "Cut_Line" AndAlso SketchPunkte.Count > 2 Then

                            Await ShowMessageBox(CurrentWindow, "Hinweis", "Es können während dem Schneiden nur 2 Punkte gewählt werden.", "Ok", "", "", "", 0)

                            Me.myMapView.SketchEditor.ClearGeometry()
                            Exit Sub

                        Else

                            For P As Integer = 0 To SketchPunkte.Count - 1

                                Dim Pkt_1 = GeometryEngine.Project(SketchPunkte(P), SpatialReferences.Wgs84)
                                S_String &= Replace(CType(Pkt_1, MapPoint).X, ",", ".") & "," & Replace(CType(Pkt_1, MapPoint).Y, ",", ".") & " "

                            Next

                        End If


                        ' Only "Kataster-" modules receive the collected coordinates.
                        If Left(strActModul, 9) = "Kataster-" Then
                            DicMainPages(lngActDBObjectID).txtGpsstring.text = S_String

                        End If

                End Select

            Else

                If Left(Me.strCreationMode, 8) <> "Measure_" Then

                    ' TimeSpan(100) is 100 ticks, or 10 microseconds, so Sketch runs almost at
                    ' once. A new timer is created on each mouse release that reaches this branch.
                    TimerSketch = New DispatcherTimer With {.Interval = New TimeSpan(100)}
                    AddHandler Me.TimerSketch.Tick, AddressOf Me.Sketch
                    Me.TimerSketch.Start()

                End If

            End If

        End If

    End Sub

End Class
