' Measuring on the map (Page_GMap.MyMapView_MouseUp): a sketched line's length and a polygon's area through
' GeometryEngine.LengthGeodetic/AreaGeodetic of the Esri stand-in, in the map's Web Mercator, against the WGS84
' ellipsoid: 1° of the equator (a·π/180) plus 1° of meridian from the equator, and the 1°×1° cell north-east of
' (0°, 0°) (closed form of the ellipsoid's area between two parallels and meridians; the cell's northern edge as a
' geodesic differs from it by about 0.003 %). A sphere gives 0.22 % less length and 0.45 % more area.
Imports Esri.ArcGISRuntime.Geometry

Public Class MessenTests
    Private Shared Function Karte(Geometrie As Geometry) As Geometry
        Return GeometryEngine.Project(Geometrie, SpatialReferences.WebMercator)
    End Function

    <Fact>
    Public Sub Strecke_und_Flaeche_auf_dem_Ellipsoid()
        Dim Ecken = {New MapPoint(1, 0, SpatialReferences.Wgs84), New MapPoint(0, 0, SpatialReferences.Wgs84), New MapPoint(0, 1, SpatialReferences.Wgs84)}
        Dim Laenge = GeometryEngine.LengthGeodetic(Karte(New Polyline(Ecken)))
        Assert.InRange(Laenge / (111319.4908 + 110574.3886), 0.9999, 1.0001)

        Dim Flaeche = GeometryEngine.AreaGeodetic(Karte(New Polygon(Ecken.Concat({New MapPoint(1, 1, SpatialReferences.Wgs84)}).Reverse())))
        Assert.InRange(Flaeche / 12308463894.0, 0.9999, 1.0001)
    End Sub
End Class
