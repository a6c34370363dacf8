' 006's sensor load of the Einsätze drawn as points (ModFunctions.Sensorik LoadSensorik, which ModThreads' overlay load runs)
' through 003's Telematik.LoadSensorik_NEW: the user's Einsätze in tmptblFlexiFilterIDUser handed to
' tele_getSensorDataByGpsId as a table of dbo.tblt_teleEinsatzIds, the sensor values of their GPS points by device group.
Public Class SensorikTests
    Implements IClassFixture(Of KartenFixture)

    Private ReadOnly D As KartenDaten

    Public Sub New(Fixture As KartenFixture)
        D = Fixture.D
        D.Aktivieren()
    End Sub

    <Fact>
    Public Sub Sensorik_der_Einsatzpunkte_kommt_aus_003()
        D.Sql("SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser) VALUES (41, @p0); SET IDENTITY_INSERT tblUser OFF", D.Benutzer)
        D.Sql("INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (41, @p0)", D.ClientID)
        Dim Gruppe = D.Sql("INSERT INTO tblGerätegruppe (ClientID, Gerätegruppe, TeleEinsatzTypID) VALUES (@p0, @p1, 1); SELECT SCOPE_IDENTITY()", D.ClientID, "Streuer")
        D.Sql("UPDATE tblFahrzeugeundGeräte SET GeräteGrID = @p0 WHERE FuGID = @p1", Gruppe, D.FuGID)
        D.Sql("INSERT INTO tblTeleStreustoffe (TeleStreustoffFlagNr, TeleStreustoffbezeichnung) VALUES (20, @p0)", "Feuchtsalz")
        D.Sql("INSERT INTO tmptblFlexiFilterIDUser (UserID, FlexiFilterPK) VALUES (41, @p0)", D.Einsatz1)

        LoadSensorik(CStr(D.Einsatz1))

        ' Einsatz 1's two points; the first with its device's sensor (material sensor 10: the material's name).
        Assert.Equal(2, DT_EinsatzSensorik.Rows.Count)
        Dim Wert = DT_EinsatzSensorik.Rows(0)
        Assert.Equal({"Streumenge", "20", "Feuchtsalz", "Streuer", "B-GT 1"},
                     {Wert("Beschreibung"), Wert("SensorWert"), Wert("SensorWertInterpretation"), Wert("Gerätegruppe"), Wert("Kennzeichen")})
        Assert.Equal(CInt(Gruppe), CInt(Wert("GeräteGrID")))
        Assert.Equal(0, CInt(DT_EinsatzSensorik.Rows(1)("GeräteGrID")))
    End Sub
End Class
