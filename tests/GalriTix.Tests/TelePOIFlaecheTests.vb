' A TelePOI's buffer width saved on the map (Page_GMap, WPF: its statements run as it builds them) works out the
' road's buffer area with BufferWithTolerance; after the page reloads its TelePOI table (LoadTelePOI), the admin view
' of the TelePOI layer (ModThreads.Thread_LoadPOIs) draws that area from the SqlGeography values it reads back.
Public Class TelePOIFlaecheTests
    Implements IClassFixture(Of KartenFixture)

    Private ReadOnly D As KartenDaten

    Public Sub New(Fixture As KartenFixture)
        D = Fixture.D
        D.Aktivieren()
    End Sub

    <Fact>
    Public Sub Pufferflaeche_speichern_und_zeichnen()
        ' the road's geography, on a connection as ModThreads opens it for UpdateGeography (German: IsValidDetailed's text)
        Using conn_sql_Map = cyneren.base.SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True)
            conn_sql_Map.Open()
            cyneren.base.Telematik.UpdateGeography(conn_sql_Map, True, 0, CInt(D.TelePOIID))
        End Using
        Dim selectedID = D.TelePOIID, doHeight = "25"
        Dim strSelect = "UPDATE tblTelePOI
                                    SET PufferMeter = " & doHeight & "
                                    WHERE (TelePOIID = " & selectedID & ")"
        Using comNewTelePOI1 As New SqlClient.SqlCommand(strSelect, conn_SQL)
            comNewTelePOI1.ExecuteNonQuery()
        End Using
        strSelect = "UPDATE tblTelePOI"
        strSelect = strSelect & " SET POIGeographyArea = POIGeography.BufferWithTolerance(PufferMeter, 0.5,0)"
        strSelect = strSelect & " FROM tblTelePOI"
        strSelect = strSelect & " WHERE tblTelePOI.TelePOIID = " & selectedID & ""
        Using comNewTelePOI14 As New SqlClient.SqlCommand(strSelect, conn_SQL)
            Assert.Equal(1, comNewTelePOI14.ExecuteNonQuery())
        End Using
        ' 25 m either side of the road and round its ends
        Dim dblLaenge = CDbl(D.Sql("SELECT POIGeography.STLength() FROM tblTelePOI WHERE TelePOIID = @p0", selectedID))
        Assert.InRange(CDbl(D.Sql("SELECT POIGeographyArea.STArea() FROM tblTelePOI WHERE TelePOIID = @p0", selectedID)),
                       0.99 * (50 * dblLaenge + Math.PI * 625), 1.01 * (50 * dblLaenge + Math.PI * 625))

        DataTable_TelePOI.Clear()
        LoadTelePOI()
        lstActOverlay.Clear()
        ' 006 runs in German, as in KarteTests
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        boolAdminMode = True
        Try
            Thread_LoadPOIs("TelePOI")
        Finally
            boolAdminMode = False
            Threading.Thread.CurrentThread.CurrentCulture = Kultur
        End Try
        Dim Flaeche = lstActOverlay.Cast(Of Esri.ArcGISRuntime.UI.GraphicsOverlay).Single(Function(o) o.Id = "TelePOI_Area")
        Dim Punkte = CInt(D.Sql("SELECT POIGeographyArea.STNumPoints() FROM tblTelePOI WHERE TelePOIID = @p0", selectedID))
        Dim Polygon = DirectCast(Flaeche.Graphics.Single().Geometry, Esri.ArcGISRuntime.Geometry.Polygon)
        Assert.Equal(Punkte, Polygon.Parts(0).PointCount)
    End Sub
End Class
