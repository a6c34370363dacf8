Imports System.Data.SqlClient
Imports cyneren.base

' 003's geography jobs on the SQL Server stand-in: Telematik.UpdateGeography builds a POI's geography from its
' geomString and the buffer area of its road, clsGEO.IsPointInArea asks whether a point lies in it, fillGeography
' makes the GPS points' geography from X/Y; and LoadSensorik_NEW hands a table variable of a table type to
' tele_getSensorDataByGpsId.
Public Class GeographyTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Server As String

    Public Sub New(fixture As SqlServerFixture)
        Server = fixture.Server
    End Sub

    Private Function Conn() As SqlConnection
        Return MakeNewSQLConnection(Server, SqlServerFixture.Database, "Dinob", "x", 5, True, False, Nothing, 0)
    End Function

    Private Shared Function Wert(c As SqlConnection, strSQL As String, ParamArray werte() As Object) As Object
        Using cmd As New SqlCommand(strSQL, c)
            For i = 0 To werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, werte(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub Strasse_mit_Pufferflaeche_und_Punkt_darin()
        Using c = Conn()
            ' A road of 0.01 degrees of longitude at 48.1 N (about 743 m), its geomString "3..." as lon|lat pairs.
            Wert(c, "INSERT INTO tblTelePOI (TelePOIID, POIName, POITypID, geomString, MaxKM) VALUES (@p0, N'K 12', 1, @p1, 100)", 7101, "3000" & "11.50|48.10|11.51|48.10|")

            Telematik.UpdateGeography(c, True, 10, 7101)

            Assert.Equal("LINESTRING (11.5 48.1, 11.51 48.1)", Wert(c, "SELECT POIGeography.STAsText() FROM tblTelePOI WHERE TelePOIID = @p0", 7101))
            Assert.Equal(10.0, Wert(c, "SELECT PufferMeter FROM tblTelePOI WHERE TelePOIID = @p0", 7101))
            ' 10 m either side of the line and round its ends
            Dim dblLaenge = CDbl(Wert(c, "SELECT POIGeography.STLength() FROM tblTelePOI WHERE TelePOIID = @p0", 7101))
            Assert.InRange(dblLaenge, 740, 746)
            Dim dblFlaeche = CDbl(Wert(c, "SELECT POIGeographyArea.STArea() FROM tblTelePOI WHERE TelePOIID = @p0", 7101))
            Assert.InRange(dblFlaeche, 0.98 * (20 * dblLaenge + Math.PI * 100), 1.01 * (20 * dblLaenge + Math.PI * 100))

            ' 0.00005 degrees of latitude are about 5.6 m, 0.0005 about 56 m
            Assert.True(clsGEO.IsPointInArea(48.10005, 11.505, "tblTelePOI", "POIGeographyArea", c))
            Assert.False(clsGEO.IsPointInArea(48.1005, 11.505, "tblTelePOI", "POIGeographyArea", c))
        End Using
    End Sub

    <Fact>
    Public Sub Puffer_mit_Nachkommastelle_unter_deutschem_Zahlenformat()
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using c = Conn()
                Wert(c, "INSERT INTO tblTelePOI (TelePOIID, POIName, POITypID, geomString, MaxKM) VALUES (@p0, N'K 13', 1, @p1, 50)", 7102, "3000" & "11.50|48.20|11.51|48.20|")
                Telematik.UpdateGeography(c, True, 2.2, 7102)
                Assert.Equal(2.2, Wert(c, "SELECT PufferMeter FROM tblTelePOI WHERE TelePOIID = @p0", 7102))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Sub

    <Fact>
    Public Sub Nur_verkehrt_umlaufende_Polygone_werden_gewendet()
        Using c = Conn()
            ' counter-clockwise round a small square, as SQL Server wants it; clockwise it encloses the rest of the earth
            Dim strRichtig = "POLYGON ((11.5 48.1, 11.51 48.1, 11.51 48.11, 11.5 48.11, 11.5 48.1))"
            Dim strSQL = "INSERT INTO [tbl NK Abschnitte] (ClientID, NKGeography) OUTPUT Inserted.NKAbschnittID VALUES (73, geography::STPolyFromText(@p0, 4326))"
            Dim lngRichtig = CInt(Wert(c, strSQL, strRichtig))
            Dim lngVerkehrt = CInt(Wert(c, strSQL, "POLYGON ((11.5 48.1, 11.5 48.11, 11.51 48.11, 11.51 48.1, 11.5 48.1))"))

            clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeography", c)

            Assert.Equal(strRichtig, Wert(c, "SELECT NKGeography.STAsText() FROM [tbl NK Abschnitte] WHERE NKAbschnittID = @p0", lngRichtig))
            Assert.InRange(CDbl(Wert(c, "SELECT NKGeography.STArea() FROM [tbl NK Abschnitte] WHERE NKAbschnittID = @p0", lngVerkehrt)), 800000, 900000)
        End Using
    End Sub

    <Fact>
    Public Sub GPS_Punkte_aus_X_Y()
        Using c = Conn()
            Dim lngEinsatz = CInt(Wert(c, "INSERT INTO tblTeleEinsatz (ClientID, [Year]) OUTPUT Inserted.TeleEinsatzID VALUES (71, 2026)"))
            Dim lngGPS = CInt(Wert(c, "INSERT INTO tblTeleGPS (TeleEinsatzID, X, Y) OUTPUT Inserted.TeleGPSID VALUES (@p0, 288600000, 69000000)", lngEinsatz))

            clsGEO.FillGeography(c)

            ' X is the latitude: 288600000 / 6000000 = 48.1
            Assert.Equal("POINT (11.5 48.1)", Wert(c, "SELECT GeographyPoint.STAsText() FROM tblTeleGPS WHERE TeleGPSID = @p0", lngGPS))
        End Using
    End Sub

    <Fact>
    Public Sub Sensorik_der_gefilterten_Einsaetze()
        Using c = Conn()
            Dim lngEinsatz = CInt(Wert(c, "INSERT INTO tblTeleEinsatz (ClientID, [Year]) OUTPUT Inserted.TeleEinsatzID VALUES (72, 2026)"))
            Dim lngGruppe = CInt(Wert(c, "INSERT INTO tblGerätegruppe (ClientID, Gerätegruppe, TeleEinsatzTypID) OUTPUT Inserted.GeräteGrID VALUES (72, N'Streuer', 1)"))
            Dim lngFahrzeug = CInt(Wert(c, "INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen, GeräteGrID) OUTPUT Inserted.FuGID VALUES (72, 2026, N'M-X 1', @p0)", lngGruppe))
            Dim lngGPS = CInt(Wert(c, "INSERT INTO tblTeleGPS (TeleEinsatzID, TeleEinsatzTypID, X, Y) OUTPUT Inserted.TeleGPSID VALUES (@p0, 1, 288600000, 69000000)", lngEinsatz))
            Dim lngGeraet = CInt(Wert(c, "INSERT INTO tblTeleGPSGeraet (TeleGPSID, FuGID) OUTPUT Inserted.TeleGPSGeraetID VALUES (@p0, @p1)", lngGPS, lngFahrzeug))
            Wert(c, "IF NOT EXISTS (SELECT 1 FROM tblTeleSensorStatic WHERE TeleSensorID = 10) INSERT INTO tblTeleSensorStatic (TeleSensorID, Beschreibung, Einheit) VALUES (10, N'Streustoff', N'')")
            Wert(c, "IF NOT EXISTS (SELECT 1 FROM tblTeleSensorStatic WHERE TeleSensorID = 20) INSERT INTO tblTeleSensorStatic (TeleSensorID, Beschreibung, Einheit) VALUES (20, N'Streubreite', N'm')")
            Wert(c, "IF NOT EXISTS (SELECT 1 FROM tblTeleStreustoffe WHERE TeleStreustoffFlagNr = 2) INSERT INTO tblTeleStreustoffe VALUES (2, N'Salz')")
            Wert(c, "INSERT INTO tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert) VALUES (@p0, 10, 2), (@p0, 20, 6)", lngGeraet)
            Wert(c, "INSERT INTO tmptblFlexiFilterIDUser (UserID, FlexiFilterPK) VALUES (7201, @p0)", lngEinsatz)

            Dim dt = Telematik.LoadSensorik_NEW("DT_Fehler", 7201, c)

            Assert.Equal("DT_EinsatzSensorik", dt.TableName)
            Assert.Equal(2, dt.Rows.Count)
            Dim strText = Telematik.GetSensorik_NEW(dt, lngGPS)
            Assert.StartsWith("▪ STREUER ▪", strText)
            Assert.Contains("Streustoff: Salz", strText)
            Assert.Contains("Streubreite: 6 m", strText)
        End Using
    End Sub

    ' GetTeleGPSIDForSensorik: per device group of the point, the nearest point at or before it with a device of that
    ' group; a group no earlier point has is left out, the other groups' IDs are kept.
    <Fact>
    Public Sub Sensorik_Punkte_je_Geraetegruppe()
        Dim dt As New DataTable
        dt.Columns.Add("TeleGPSID", GetType(Integer))
        dt.Columns.Add("GeräteGrID", GetType(Integer))
        dt.Columns.Add("TeleRefGeräteGruppen", GetType(String))
        dt.Rows.Add(11, 3, "3|7")
        dt.Rows.Add(12, 0, "3|7")
        dt.Rows.Add(13, 7, "3|7")
        Assert.Equal("11", Telematik.GetTeleGPSIDForSensorik(12, dt))
        Assert.Equal("11,13", Telematik.GetTeleGPSIDForSensorik(13, dt))
        ' one group: the point's first row has no device of it up to there, its next row has
        dt.Rows.Add(21, 0, "5")
        dt.Rows.Add(21, 5, "5")
        Assert.Equal("21", Telematik.GetTeleGPSIDForSensorik(21, dt))
    End Sub
End Class
