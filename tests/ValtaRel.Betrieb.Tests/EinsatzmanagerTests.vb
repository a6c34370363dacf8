' Einsatzmanager (64/73) with the statements its page sends (read from its files): on the page's start the stretches
' of a deployment give it its duration, distance, standing time and end (RepairTeleEinsatzzeiten); in admin mode a
' deployment whose stretch takes in another one's GPS points is listed as broken (GetAllBrokenEinsatzIDs); a status
' given to a deployment goes to the deployment manager's status table too (fctChangeTeleEinsatzstatus); "Auftrag erstellen"
' finds the driver of Personal "Name, Vorname (nr)", as the Schadenmanager's does (CreateAuftragFromSchaden).
<Collection("Betrieb")>
Public Class EinsatzmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Einsatzzeiten_aus_den_Strecken_und_defekte_Einsaetze()
        Dim c = NeuerMandant()
        Dim e = Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "Von", #2/3/2026 6:00:00 AM#, "Dauer", 0, "Distanz", 0, "Standzeit", 0)
        Dim g = {#2/3/2026 6:00:00 AM#, #2/3/2026 6:30:00 AM#, #2/3/2026 7:15:00 AM#}.Select(Function(z) Zeile("dbo.tblTeleGPS", "TeleEinsatzID", e, "Zeitstempel", z)).ToArray()
        Zeile("dbo.tblTeleEinsatzZeit", "TeleEinsatzID", e, "VonTeleGPSID", g(0), "BisTeleGPSID", g(1), "Distanz", 5.5, "Standzeit", 60)
        Zeile("dbo.tblTeleEinsatzZeit", "TeleEinsatzID", e, "VonTeleGPSID", g(1), "BisTeleGPSID", g(2), "Distanz", 4.5, "Standzeit", 30)
        Abfrage(Anweisung("MainPage_Einsatzmanager.xaml.vb", "DECLARE @transactionName"))
        Dim r = Abfrage("SELECT Bis, Dauer, Distanz, Standzeit FROM dbo.tblTeleEinsatz WHERE TeleEinsatzID = @e", "@e", e).Rows(0)
        Assert.Equal(#2/3/2026 7:15:00 AM#, CDate(r("Bis")))
        Assert.Equal({4500.0, 10.0, 90.0}, {CDbl(r("Dauer")), CDbl(r("Distanz")), CDbl(r("Standzeit"))})

        ' a second deployment whose stretch starts at the first one's point
        Dim e2 = Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "Von", #2/3/2026 8:00:00 AM#)
        Dim p = Zeile("dbo.tblTeleGPS", "TeleEinsatzID", e2, "Zeitstempel", #2/3/2026 8:30:00 AM#)
        Zeile("dbo.tblTeleEinsatzZeit", "TeleEinsatzID", e2, "VonTeleGPSID", g(0), "BisTeleGPSID", p, "Distanz", 1.0, "Standzeit", 0)
        Dim Defekt = Abfrage(Anweisung("MainPage_Einsatzmanager.Telematik.xaml.vb", "SET NOCOUNT ON;", lngActYear))
        Assert.Equal({e2}, Defekt.Rows.Cast(Of DataRow).Select(Function(x) CLng(x("TeleEinsatzID"))).ToArray())
    End Sub

    ''' <summary>A stretch over midnight of New Year's Eve counts like any other (it lies less than a year apart).</summary>
    <Fact>
    Public Sub Strecke_ueber_den_Jahreswechsel()
        Dim e = Zeile("dbo.tblTeleEinsatz", "ClientID", NeuerMandant(), "Year", 2025, "Von", #12/31/2025 11:59:50 PM#, "Dauer", 0, "Distanz", 0, "Standzeit", 0)
        Dim g = {#12/31/2025 11:59:50 PM#, #1/1/2026 12:00:10 AM#}.Select(Function(z) Zeile("dbo.tblTeleGPS", "TeleEinsatzID", e, "Zeitstempel", z)).ToArray()
        Zeile("dbo.tblTeleEinsatzZeit", "TeleEinsatzID", e, "VonTeleGPSID", g(0), "BisTeleGPSID", g(1), "Distanz", 0.5, "Standzeit", 0)
        Abfrage(Anweisung("MainPage_Einsatzmanager.xaml.vb", "DECLARE @transactionName"))
        Dim r = Abfrage("SELECT Bis, Dauer FROM dbo.tblTeleEinsatz WHERE TeleEinsatzID = @e", "@e", e).Rows(0)
        Assert.Equal(#1/1/2026 12:00:10 AM#, CDate(r("Bis")))
        Assert.Equal(20.0, CDbl(r("Dauer")))
    End Sub

    <Fact>
    Public Sub Einsatzstatus_in_die_Statustabelle()
        Dim e = Zeile("dbo.tblTeleEinsatz", "ClientID", NeuerMandant(), "Year", lngActYear)
        Zeile("dbo.tblMedes_CynerenEinsatzmanager", "EinsatzNr", e, "Einsatzstatus", "offen")
        Abfrage(Anweisung("MainPage_Einsatzmanager.Einsatzstatus.xaml.vb", "UPDATE tblMedes_CynerenEinsatzmanager"), "@Einsatzstatus", "geprüft", "@EinsatzNr", e)
        Assert.Equal("geprüft", Wert("SELECT Einsatzstatus FROM dbo.tblMedes_CynerenEinsatzmanager WHERE EinsatzNr = @e", "@e", e))
    End Sub

    <Fact>
    Public Sub Fahrer_fuer_den_Auftrag_aus_dem_Schadpunkt()
        Dim c = NeuerMandant()
        Zeile("dbo.[tbl Personaldaten]", "Pers Nr", "P" & c, "ClientID", c, "Year", lngActYear, "Name", "Fahrer" & c, "Vorname", "Max")
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "P" & c, "ClientID", c, "Year", lngActYear, "RessourceNr", c)
        Dim e = Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "Personal", "Fahrer" & c & ", Max (" & c & ")")
        For Each s In {Anweisung("MainPage_Einsatzmanager.Auftrag.xaml.vb", "SELECT p.PersNr"), Anweisung("MainPage_Schadenmanager.xaml.vb", "SELECT vw_Personaldaten.PersNr")}
            Assert.Equal("P" & c, Wert(s, "@TeleEinsatzID", e))
        Next
    End Sub
End Class
