' 006's start against the SQL Server stand-in, as MainWindow.LoadedClosing's FrmMain_Loaded and TimerTick run it after the licence
' check: client name (GetClient's statement; ModFunctions.vb holds WPF controls), Einsatz type colours
' (FillTeleEinsatzTypColors), order colours (RefreshAuftragsfarben's statement and its 003 calls; the brush is WPF),
' the start parameters of every module (Thread_FillStartParameter), and at the end the close (DeleteCynerenParameter).
Public Class StartTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly D As KartenDaten

    Public Sub New(Fixture As SqlServerFixture)
        D = New KartenDaten(Fixture)
    End Sub

    <Fact>
    Public Sub Start_laedt_Mandant_Farben_und_alle_Module()
        D.Anlegen()
        ByteVersion = 2
        DicTeleInfo.Clear() : AryMultiTeleGPSID.Clear() : DicTrackingInfo.Clear() : DicTeleEinsatzTypColors.Clear() : DT_EinsatzSensorik = Nothing

        Assert.Equal("Musterstadt", D.Sql("SELECT tblClient.ClientDescription
        From tblClient
        WHERE (((tblClient.ClientID)=" & lngActClientID & "))"))

        FillTeleEinsatzTypColors()
        Assert.Equal("#FFFF0000", DicTeleEinsatzTypColors("Streuen").ToString)
        Assert.Equal("#FF737373", DicTeleEinsatzTypColors("Räumen").ToString)

        ' RefreshAuftragsfarben: the order rows, each order's status through 003, the colour written back.
        Dim Auftraege = D.Tabelle("SELECT KartInfoID, ForeignKey
        FROM tblGISKartenInfos
	    WHERE ([User] = @p0) AND (Modul = 'Aufträge') OR (Modul = 'Aufträge') AND (State = 'public')", D.Benutzer)
        Assert.Equal(D.AuftragID, CLng(Auftraege.Rows.Cast(Of DataRow).Single()(1)))
        Assert.Equal("offen", cyneren.base.Auftraege.GetAuftragsstatus(D.AuftragID, conn_SQL))
        cyneren.base.SQL.UpdateTable("tblGISKarteninfos", "KartInfoID", CLng(Auftraege.Rows(0)(0)), "", New Dictionary(Of String, String) From {{"MarkerColor", "'#FF00FF00'"}}, conn_SQL)
        Assert.Equal("#FF00FF00", D.Sql("SELECT MarkerColor FROM tblGISKartenInfos WHERE KartInfoID = @p0", Auftraege.Rows(0)(0)))

        Thread_FillStartParameter()
        Assert.Equal(6, DataTable_GISKarteninfos.Rows.Count)
        ' The order query joins map rows by ForeignKey alone; here Einsatz 1 has the order's ID too (without coordinates).
        Dim Auftrag = DataTable_Aufträge.Select("Breitengrad = '52.5'").Single()
        Assert.Equal({"Max Muster", "offen", "Straße"}, {Auftrag("Pers"), Auftrag("Auftragsstatus"), Auftrag("Kategorie")})
        Dim Objekt = DataTable_Kataster.Rows.Cast(Of DataRow).Single()
        Assert.Equal({CStr(D.ObjectID), "Linde", "Max Muster", "Hauptstraße"}, {CStr(Objekt(0)), Objekt(4), Objekt("Pers"), Objekt("Abschnitt")})
        Assert.Equal(1, CInt(D.Sql("SELECT COUNT(*) FROM tblFieldSettings WHERE KatasterName = @p0 AND Type = @p1", "Baum", "Text")))
        ' Einsatz 1 is drawn as points (vw_TeleEinsatzPunktDaten), Einsatz 2 as tracking with its road section; from
        ' then on the tracking view holds, so 003's sensor load is not asked for.
        Assert.Equal(3, DicTeleInfo.Count)
        Assert.StartsWith(Date.Today.AddHours(8).ToString & "|Streuen|", DicTeleInfo.Values(0))
        Assert.EndsWith("|" & D.Einsatz1 & "|False", DicTeleInfo.Values(0))
        Assert.Contains("|K|A|1||", DicTeleInfo.Values(2))
        Assert.Null(DT_EinsatzSensorik)
        Assert.Equal(3, DataTable_Telematik.Rows.Count)
        Assert.Equal("B-GT 1", DataTable_Telematik.Rows(0)("Kennzeichen"))
        Dim Legende = DataTable_Legende.Select("TeleEinsatzID = " & D.Einsatz1).Single()
        Assert.Equal({12.5, 1.0}, {CDbl(Legende("km")), CDbl(Legende("Std"))})
        Dim POI = DataTable_TelePOI.Rows.Cast(Of DataRow).Single()
        Assert.Equal({"900", "K", "A"}, {CStr(POI(0)), POI(3), POI(2)})
        Assert.Equal("Streuer", DataTable_Tracking.Rows.Cast(Of DataRow).Single()("Zusatzinfo"))
        Assert.Single(DicTrackingInfo)

        ' Closing deletes the own private rows and keeps the others.
        DeleteCynerenParameter()
        Assert.Equal(2, CInt(D.Sql("SELECT COUNT(*) FROM tblGISKartenInfos")))
    End Sub

    <Fact>
    Public Sub Start_ohne_Auftragszeilen_des_Mandanten_laedt_weiter()
        ' The own user's order map row lies under another client only: the start loads no orders and goes on.
        Dim Anderer = D.Sql("INSERT INTO tblClient (Client, ClientDescription) VALUES (@p0, @p1); SELECT SCOPE_IDENTITY()", "Nord", "Nordstadt")
        lngActClientID = CLng(D.Sql("INSERT INTO tblClient (Client, ClientDescription) VALUES (@p0, @p1); SELECT SCOPE_IDENTITY()", "Süd", "Südstadt"))
        Dim KartInfoID = D.Sql("INSERT INTO tblGISKartenInfos (ClientID, ForeignKey, [User], [State], Title, Modul) VALUES (@p0, 1, @p1, 'private', @p2, @p2); SELECT SCOPE_IDENTITY()", Anderer, D.Benutzer, "Aufträge")
        Try
            DataTable_Aufträge = Nothing
            Thread_FillStartParameter()
            Assert.Null(DataTable_Aufträge)
        Finally
            D.Sql("DELETE FROM tblGISKartenInfos WHERE KartInfoID = @p0", KartInfoID)
        End Try
    End Sub
End Class
