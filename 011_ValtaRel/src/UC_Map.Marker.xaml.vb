' Draws the graphics for one map record onto a given graphics overlay. CreateMarker picks the kind
' of shape from MarkerArt, from whether a geometry string or X/Y text is present, or from a
' GeoType object. It then builds points, lines or polygons in WGS84, with colours from
' GetDrawingColor and images from CreateImageSymbol. Colours are parsed once per distinct text and
' kept in the shared _colorCache. In the Telematik and Streckenkontrolle modules, successive
' points also collect in FirstAndSecondPoint so that direction arrows can be drawn between earlier
' points, and CalcArea turns a drawn line or polygon into a length or area text.
Imports System.Drawing
Imports System.Globalization
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Microsoft.SqlServer.Types

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Adds the graphics for one record to GOL, each keyed in Attributes by ID with strAttribute as
    ''' value. Nothing happens unless boolAllowUC_Map is True. Every exception inside is swallowed,
    ''' so a bad coordinate text simply leaves that record out, while graphics added before the
    ''' failure stay in GOL.
    ''' </summary>
    Public Sub CreateMarker(ID As String, X As String, Y As String, Geostring As String, GeoType As Object, MarkerArt As Byte, MarkerColor As String, MarkerSize As Byte, MarkerOutline As Boolean, GOL As GraphicsOverlay, SelectMarker As Boolean, ShowLabels As Boolean, Optional strAttribute As String = "", Optional AnzeigeID As Long = 0, Optional strAnzeigeText As String = "", Optional Opacity As Double = 1)
        If boolAllowUC_Map = True Then
            Try
                Dim myListOfGraphics As New List(Of Graphic)

                ' An empty ID is replaced by the text "0", so the attribute key added below is
                ' never empty.
                If Len(ID) = 0 Then
                    ID = 0
                End If

                ' Len of Nothing is 0 in VB, so a missing colour and one shorter than three
                ' characters both fall back to the Default_Orange application resource, whose text
                ' is later parsed by GetDrawingColor.
                If IsNothing(MarkerColor) = True Or Len(MarkerColor) < 3 Then
                    MarkerColor = System.Windows.Application.Current.FindResource("Default_Orange").ToString
                End If

                ' With no explicit kind, a geometry string wins over coordinates: a non-empty
                ' Geostring gives 2 (polyline) even when X and Y are also set, X and Y alone give
                ' 1 (circle marker), and neither leaves 0, which matches no case below, so nothing
                ' is drawn.
                If MarkerArt = 0 Then
                    If Len(Geostring) > 0 Then
                        MarkerArt = 2
                    ElseIf Len(X) > 0 And Len(Y) > 0 Then
                        MarkerArt = 1
                    End If
                End If

                ' A GeoType object overrides kind, coordinates and geometry string with what
                ' ReadGeoType extracts; its marker size is used only when positive, otherwise the
                ' caller's MarkerSize stays. If ReadGeoType gives Nothing, the record is skipped
                ' entirely.
                If IsNothing(GeoType) = False Then
                    Dim myGeo As clsGeoType = ReadGeoType(GeoType)

                    If IsNothing(myGeo) = True Then
                        Exit Sub
                    Else
                        MarkerArt = myGeo.Markerart
                        X = myGeo.X
                        Y = myGeo.Y
                        Geostring = myGeo.Geostring
                        If myGeo.MarkerSize > 0 Then
                            MarkerSize = myGeo.MarkerSize
                        End If
                    End If
                End If

                Select Case MarkerArt
                    ' Kind 11 draws a solid filled polygon from GeoType itself, which must
                    ' therefore be a SqlGeography. The geometry string only acts as a gate: the
                    ' first bracketed part with more than two space-separated tokens triggers
                    ' drawing, and Exit Sub then ends the method, so at most one polygon is added.
                    Case 11

                        MarkerSize = 2

                        ' Turning both brackets into | and splitting yields the text between
                        ' brackets as parts, plus empty parts for adjacent brackets, which the
                        ' next check skips; "((1 2, 3 4))" gives "", "", "1 2, 3 4", "", "", and
                        ' only the middle part has more than two tokens.
                        Dim ListOfPoints() As String = Split(Replace(Replace(Geostring, "(", "|"), ")", "|"), "|")

                        For iTeile As Integer = 0 To ListOfPoints.Count - 1
                            If Len(Trim(ListOfPoints(iTeile))) = 0 Then Continue For
                            If Split(Replace(Replace(ListOfPoints(iTeile), "(", ""), ")", ""), " ").Length <= 2 Then Continue For

                            Dim sqlPol As SqlGeography = GeoType
                            Dim pb As New PolygonBuilder(SpatialReferences.Wgs84)

                            ' A null geography draws nothing and lets the loop go on to the next
                            ' part.
                            If sqlPol.IsNull = False Then
                                ' STPointN counts from 1, hence iPunkt + 1; Long becomes X and Lat
                                ' becomes Y, the axis order WGS84 map points expect.
                                For iPunkt = 0 To sqlPol.STNumPoints().Value - 1
                                    Dim Punkt As SqlGeography = sqlPol.STPointN(iPunkt + 1)
                                    Dim myPoint As New MapPoint(Punkt.Long, Punkt.Lat)
                                    pb.AddPoint(New MapPoint(myPoint.X, myPoint.Y))
                                Next

                                Dim myPoly As Polygon = pb.ToGeometry

                                Dim polygonSymbol As New SimpleFillSymbol(SimpleFillSymbolStyle.Solid, GetDrawingColor(MarkerColor), Nothing)
                                Dim polygonGraphic As New Graphic(myPoly, polygonSymbol)
                                polygonGraphic.Attributes.Add(ID, strAttribute)
                                ' Opacity and MinScale are set on the whole overlay, so they also
                                ' apply to every other graphic already in GOL; with MinScale 20000
                                ' the overlay is hidden when zoomed out beyond 1:20000.
                                GOL.Opacity = Opacity
                                GOL.MinScale = 20000

                                GOL.Graphics.Add(polygonGraphic)
                                myListOfGraphics.Add(polygonGraphic)
                                Exit Sub

                            End If

                        Next

                    Case "10"
                        ' The strings are read with a dot as decimal separator, whatever the current
                        ' culture; a comma is read as a dot, so "7.5" and "7,5" both give 7.5.
                        Dim myPoint As New MapPoint(Double.Parse(Replace(X, ",", "."), CultureInfo.InvariantCulture), Double.Parse(Replace(Y, ",", "."), CultureInfo.InvariantCulture), SpatialReferences.Wgs84)
                        ' A coordinate of exactly 0 on either axis is treated as missing and ends
                        ' the method without drawing.
                        If myPoint.X = 0 Or myPoint.Y = 0 Then Exit Sub

                        Dim myGraphic As New Graphic(myPoint)

                        ' The crosshair is a 26-unit image; this kind carries no attribute,
                        ' selection or label, and leaves the overlay opacity unchanged.
                        myGraphic.Symbol = CreateImageSymbol("pack://application:,,,/SK2;component/crosshair-(3).png", myPoint, 26)

                        GOL.Graphics.Add(myGraphic)
                        myListOfGraphics.Add(myGraphic)

                    ' Kind 1 draws a circle of diameter MarkerSize, parsed and zero-checked like
                    ' kind 10, optionally outlined with Default_Outline at width 0.5.
                    Case "1"
                        Dim myPoint As New MapPoint(Double.Parse(Replace(X, ",", "."), CultureInfo.InvariantCulture), Double.Parse(Replace(Y, ",", "."), CultureInfo.InvariantCulture), SpatialReferences.Wgs84)
                        If myPoint.X = 0 Or myPoint.Y = 0 Then Exit Sub

                        Dim mySymbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, GetDrawingColor(MarkerColor), MarkerSize)
                        If MarkerOutline = True Then mySymbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, Default_Outline, 0.5)

                        Dim myGraphic As New Graphic(myPoint, mySymbol)

                        myGraphic.Attributes.Add(ID, strAttribute)
                        GOL.Graphics.Add(myGraphic)
                        myListOfGraphics.Add(myGraphic)

                        If SelectMarker = True Then myGraphic.IsSelected = True

                        ' Labels are separate text graphics at the same point. A positive
                        ' AnzeigeID takes precedence over strAnzeigeText, and with neither no
                        ' label is added. The text is lifted by half the marker plus one, so
                        ' MarkerSize 10 gives OffsetY 6 and the text clears the circle.
                        If ShowLabels = True Then
                            Dim Symbol As TextSymbol = Nothing

                            If AnzeigeID > 0 Then
                                Symbol = New TextSymbol(AnzeigeID, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                Symbol.BackgroundColor = System.Drawing.Color.White
                                Symbol.OffsetY = (MarkerSize / 2) + 1
                            ElseIf Len(strAnzeigeText) > 0 Then
                                Symbol = New TextSymbol(strAnzeigeText, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                Symbol.BackgroundColor = System.Drawing.Color.White
                                Symbol.OffsetY = (MarkerSize / 2) + 1
                            End If

                            If IsNothing(Symbol) = False Then
                                Dim myGraphicLabel As New Graphic(myPoint, Symbol)

                                GOL.Graphics.Add(myGraphicLabel)
                                myListOfGraphics.Add(myGraphicLabel)

                            End If
                        End If

                        ' In these two modules each point is also added to the active page's drive
                        ' list. The arrow is built from the two points stored before this one, and
                        ' the current point is appended afterwards: with points A, B, C added in
                        ' order, the call for C draws the arrow between A and B.
                        If strActModul = "Telematik" Or strActModul = "Streckenkontrolle" Then
                            DicMainPages(lngActDBObjectID).lstMappoints_Drive.add(myGraphic)

                            If FirstAndSecondPoint.Count >= 2 Then
                                Dim Arrow As Graphic = PaintDreieck(FirstAndSecondPoint.Item(FirstAndSecondPoint.Count - 2), FirstAndSecondPoint.Item(FirstAndSecondPoint.Count - 1), 18, myMapView)
                                If IsNothing(Arrow) = False Then

                                    Dim Target

                                    ' Arrows go to the scene view when bool3D is set, else to the
                                    ' map view; the Richtungspfeile overlay is created on first
                                    ' use with MinScale 15000 and reused on later calls.
                                    If bool3D = True Then
                                        Target = MySceneView
                                    Else
                                        Target = myMapView
                                    End If

                                    If IsNothing(Target.GraphicsOverlays("Richtungspfeile")) = True Then
                                        Dim myGOL As New GraphicsOverlay With {.MinScale = 15000, .Id = "Richtungspfeile"}
                                        Target.GraphicsOverlays.Add(myGOL)
                                        myGOL.Graphics.Add(Arrow)
                                    Else
                                        CType(Target.GraphicsOverlays("Richtungspfeile"), GraphicsOverlay).Graphics.Add(Arrow)
                                    End If


                                End If
                                ' The point is appended in both branches, so the list grows by one
                                ' on every call in these modules.
                                FirstAndSecondPoint.Add(myPoint)
                            Else
                                FirstAndSecondPoint.Add(myPoint)
                            End If

                        End If
                        GOL.Opacity = Opacity
                    ' Kind 2 draws one polyline per bracketed part of Geostring. Within a part,
                    ' vertices are separated by spaces and each vertex is "first,second" with dot
                    ' decimals, so "(8.5,47.3 8.6,47.4)" gives a line from (8.5, 47.3) to (8.6,
                    ' 47.4).
                    Case "2"
                        Dim ListOfPoints() As String = Geostring.Replace("(", "|").Replace(")", "|").Split("|")

                        For iTeile As Integer = 0 To ListOfPoints.Count - 1
                            If Len(Trim(ListOfPoints(iTeile))) = 0 Then Continue For
                            Dim PunkteListe() As String = ListOfPoints(iTeile).Replace("(", "").Replace(")", "").Split(" ")

                            ' A part with fewer than two space-separated tokens cannot form a line
                            ' and is skipped.
                            If PunkteListe.Length < 2 Then
                                Continue For
                            Else

                                Dim pb As New PolylineBuilder(SpatialReferences.Wgs84)

                                For iPunkt As Integer = 0 To PunkteListe.Count - 1
                                    Dim myPunkte = Split(PunkteListe(iPunkt), ",")

                                    ' Tokens without exactly one comma, or with an empty half such
                                    ' as "8.5,", are skipped, so the rest of the part is still
                                    ' drawn.
                                    If myPunkte.Count <> 2 Then
                                        Continue For
                                    Else
                                        If Len(myPunkte(1)) = 0 Or Len(myPunkte(0)) = 0 Then
                                            Continue For
                                        End If
                                    End If

                                    ' The arguments are swapped here and swapped back in AddPoint,
                                    ' so the net result is X from the first value and Y from the
                                    ' second.
                                    Dim myPoint As New MapPoint(Double.Parse(myPunkte(1), CultureInfo.InvariantCulture), Double.Parse(myPunkte(0), CultureInfo.InvariantCulture))

                                    pb.AddPoint(New MapPoint(myPoint.Y, myPoint.X))

                                Next

                                Dim myPoly As Polyline = pb.ToGeometry
                                ' The line width is MarkerSize.
                                Dim symPol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, GetDrawingColor(MarkerColor), MarkerSize)

                                Dim Graph As New Graphic(myPoly, symPol)

                                Graph.Attributes.Add(ID, strAttribute)
                                GOL.Graphics.Add(Graph)
                                myListOfGraphics.Add(Graph)

                                If SelectMarker = True Then Graph.IsSelected = True
                                If ShowLabels = True Then
                                    Dim Symbol As TextSymbol = Nothing

                                    If AnzeigeID > 0 Then
                                        Symbol = New TextSymbol(AnzeigeID, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                        Symbol.BackgroundColor = System.Drawing.Color.White
                                        Symbol.OffsetY = (MarkerSize / 2) + 1
                                    ElseIf Len(strAnzeigeText) > 0 Then
                                        Symbol = New TextSymbol(strAnzeigeText, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                        Symbol.BackgroundColor = System.Drawing.Color.White
                                        Symbol.OffsetY = (MarkerSize / 2) + 1
                                    End If

                                    If IsNothing(Symbol) = False Then
                                        ' The label graphic takes the builder's extent, the
                                        ' bounding envelope of the part's vertices, as its
                                        ' geometry.
                                        Dim myGraphicLabel As New Graphic(pb.Extent, Symbol)

                                        GOL.Graphics.Add(myGraphicLabel)
                                        myListOfGraphics.Add(myGraphicLabel)

                                    End If
                                End If
                                GOL.Opacity = Opacity
                            End If
                        Next
                    ' Kind 3 draws one cross-hatched polygon per part, outlined in the same
                    ' colour. MarkerSize is forced to 2, which fixes the outline width at 2 and
                    ' the label offset at 2 / 2 + 1 = 2 whatever size the caller passed.
                    Case 3
                        MarkerSize = 2
                        Dim ListOfPoints As String() = Geostring.Replace("(", "|").Replace(")", "|").Split("|")

                        For iTeile As Integer = 0 To ListOfPoints.Length - 1
                            If Len(Trim(ListOfPoints(iTeile))) = 0 Then
                                Continue For
                            End If

                            Dim PunkteListe As String() = ListOfPoints(iTeile).Replace("(", "").Replace(")", "").Split(" ")

                            ' More than two vertex tokens are needed to enclose an area; vertex
                            ' format and axis order are the same as for kind 2.
                            If PunkteListe.Length > 2 Then
                                Dim pb As New PolygonBuilder(SpatialReferences.Wgs84)

                                For iPunkt As Integer = 0 To PunkteListe.Count - 1
                                    Dim myPunkte = Split(PunkteListe(iPunkt), ",")

                                    If myPunkte.Count <> 2 Then
                                        Continue For
                                    Else
                                        If Len(myPunkte(1)) = 0 Or Len(myPunkte(0)) = 0 Then
                                            Continue For
                                        End If
                                    End If

                                    ' The coordinates have dot decimals, so they are read with the
                                    ' invariant culture, whatever the current one.
                                    Dim myPoint As New MapPoint(Double.Parse(myPunkte(1), CultureInfo.InvariantCulture), Double.Parse(myPunkte(0), CultureInfo.InvariantCulture))

                                    pb.AddPoint(New MapPoint(myPoint.Y, myPoint.X))

                                Next

                                Dim myPoly As Polygon = pb.ToGeometry
                                Dim SymLine As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, GetDrawingColor(MarkerColor), MarkerSize)
                                Dim SymPol As New SimpleFillSymbol(SimpleFillSymbolStyle.DiagonalCross, GetDrawingColor(MarkerColor), SymLine)
                                Dim Graph As New Graphic(myPoly, SymPol)

                                Graph.Attributes.Add(ID, strAttribute)
                                GOL.Graphics.Add(Graph)
                                myListOfGraphics.Add(Graph)

                                If SelectMarker = True Then Graph.IsSelected = True

                                If ShowLabels = True Then
                                    Dim Symbol As TextSymbol = Nothing
                                    If AnzeigeID > 0 Then
                                        Symbol = New TextSymbol(AnzeigeID, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                        Symbol.BackgroundColor = System.Drawing.Color.White
                                        Symbol.OffsetY = (MarkerSize / 2) + 1
                                    ElseIf Len(strAnzeigeText) > 0 Then
                                        Symbol = New TextSymbol(strAnzeigeText, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Left, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)
                                        Symbol.BackgroundColor = System.Drawing.Color.White
                                        Symbol.OffsetY = (MarkerSize / 2) + 1
                                    End If

                                    If IsNothing(Symbol) = False Then
                                        Dim myGraphicLabel As New Graphic(pb.Extent, Symbol)

                                        GOL.Graphics.Add(myGraphicLabel)
                                        myListOfGraphics.Add(myGraphicLabel)

                                    End If
                                End If
                            End If
                        Next
                        ' Opacity is applied after the loop, even when no part produced a polygon.
                        GOL.Opacity = Opacity
                End Select
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts colour text in HTML notation, such as "#336699" or a colour name, to a
    ''' System.Drawing.Color. Each distinct text is parsed once and kept in _colorCache. Invalid
    ''' text makes FromHtml throw before anything is cached, and inside CreateMarker that silently
    ''' ends the record.
    ''' </summary>
    Private Function GetDrawingColor(colorText As String) As System.Drawing.Color
        Dim c As System.Drawing.Color

        If Not _colorCache.TryGetValue(colorText, c) Then
            c = ColorTranslator.FromHtml(colorText)
            _colorCache(colorText) = c
        End If

        Return c
    End Function

    ''' <summary>
    ''' Returns a square picture marker, Size units wide and high, loaded from the given URI, such
    ''' as the pack URI into application resources used for the kind 10 crosshair. An ill-formed URI
    ''' makes the System.Uri constructor throw.
    ''' </summary>
    Public Function CreateImageSymbol(Uri As String, Point As MapPoint, Optional Size As Double = 20) As Esri.ArcGISRuntime.Symbology.Symbol
        Dim uriMarkerImage As New System.Uri(Uri)
        Dim symMark As New PictureMarkerSymbol(uriMarkerImage) With {
            .Width = Size,
            .Height = Size
        }
        Return symMark
    End Function

    ''' <summary>
    ''' Builds a display text for a line's geodetic length or a polygon's geodetic area, chosen by
    ''' the runtime type name of the geometry; any other geometry gives an empty string. Graphic is
    ''' untyped, so its Geometry is resolved at run time.
    ''' </summary>
    Private Function CalcArea(Graphic) As String
        Dim Result As String = ""

        Select Case Graphic.Geometry.GetType.Name
            Case "Polyline"
                ' Rounding to two decimals is followed by N0 formatting, which shows whole numbers
                ' with the current culture's group separator: 1234.567 becomes 1234.57 and
                ' displays as "1,235" under an English culture or "1.235" under a German one.
                Result = "Länge: " & Math.Round(GeometryEngine.LengthGeodetic(Graphic.Geometry), 2, MidpointRounding.AwayFromZero).ToString("N0") & " m"
            Case "Polygon"
                Result = "Fläche: " & Math.Round(GeometryEngine.AreaGeodetic(Graphic.Geometry), 2, MidpointRounding.AwayFromZero).ToString("N0") & " m²"
        End Select

        Return Result

    End Function


End Class
