' Mod_GIS (011): an own POI drawn on the map is stored as a line (Markerart 2) or, when its GPS string
' closes on its first point, as a polygon (3). The module is Friend, so it is reached by reflection.
Imports System.Reflection

Public Class ModGISTests

    Private Shared Function GeometryType(coords As String) As String
        Dim modGIS As Type = GetType(ValtaRel.FlexiColumnDetails).Assembly.GetType("ValtaRel.Mod_GIS", True)
        Return CStr(modGIS.GetMethod("GetGeometryType", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {coords}))
    End Function

    <Fact>
    Public Sub GPSString_ClosedRingIsPolygon_OpenIsLine()
        Assert.Equal("3", GeometryType("13.4,52.5 13.5,52.5 13.5,52.6 13.4,52.5"))
        Assert.Equal("2", GeometryType("13.4,52.5 13.5,52.5 13.5,52.6"))
        Assert.Equal("Unbekannt", GeometryType("13.4,52.5"))
    End Sub
End Class
