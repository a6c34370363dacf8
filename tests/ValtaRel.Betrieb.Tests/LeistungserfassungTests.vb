' Leistungserfassung (10): the page laid out from its own MainPage_Leistungserfassung.xaml with its own code
' (MainPage_Leistungserfassung.xaml.vb): a day report of grid 7 fills the titled fields, its person's times give the
' day overview (target against booked hours, vw_PersTagSollIst), staff and costs; typed changes and a new day report
' are saved into [tbl Nachkalkulation].
<Collection("Betrieb")>
Public Class LeistungserfassungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Tagesbericht_mit_Soll_Ist_Personal_und_Kosten_aendern_und_neu()
        Dim c = NeuerMandant()
        Dim nr = "P" & c
        Zeile("dbo.[tbl Personaldaten]", "Pers Nr", nr, "ClientID", c, "Year", lngActYear, "Name", "Muster", "Vorname", "Erika")
        Zeile("dbo.tblArbeitszeitTypPersNr", "PersNr", nr, "ClientID", c, "Datum", #3/2/2026#, "NettoStd", 8.0)
        Zeile("dbo.tblFieldValue", "Group", "Wetter", "ClientID", c, "FieldIdentity", 1, "FieldValue", "Regen")
        Dim blatt = Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "ProbNr", 1200, "Datum", #3/2/2026#, "PersonalEuro", 100D,
                          "MaterialEuro", 20.5D, "erstellt von", nr, "Wetter", "sonnig")
        Zeile("dbo.[tbl Nachk Personal]", "Blatt Nr", blatt, "Name", nr, "von", #3/2/2026 7:00:00 AM#, "bis", #3/2/2026 3:30:00 PM#, "Std", 8.5, "GesamtPersonal", 212.5D)

        ' the page opens on the day report: its date and responsible person drive the overview, staff and costs (GoSetData)
        Dim p = Seite(Of MainPage_Leistungserfassung)()
        Assert.Equal({"02.03.2026", nr, "sonnig"}, {Innen(p.UC_Datum).Text, Innen(p.UC_Verantwortlicher).SelectedValue, Innen(p.UC_Wetter).Text})
        Assert.Equal(1, p.SP_TÜ_04.Children.Count)
        Assert.Equal("1200", p.SP_TÜ_04.Children(0).Text)
        Assert.Equal("Personal (1)", p.TeBlo_Personal.Text)
        Assert.Equal((120.5).ToString("F2") & " €", p.TebloGesamtSumme.Text)
        Rufe(p, "SetTagesGauge")
        Assert.Equal("Tagesübersicht | Muster Erika", p.TebloTÜTitle.Text)
        Assert.Equal((0.5).ToString, CStr(Wert("SELECT Diff FROM dbo.vw_PersTagSollIst WHERE PersNr = @p AND ClientID = @c", "@p", nr, "@c", c)))

        ' two fields changed and saved by the page
        Innen(p.UC_Datum).SelectedDate = #3/3/2026#
        Innen(p.UC_Wetter).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Datum, Wetter, ProbNr FROM dbo.[tbl Nachkalkulation] WHERE [Blatt Nr] = @b", "@b", blatt).Rows(0)
        Assert.Equal({"03.03.2026", "Regen", "1200"}, {CDate(r(0)).ToShortDateString, CStr(r(1)), CStr(r(2))})

        ' a new day report
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Datum).SelectedDate = #3/4/2026#
        Innen(p.UC_Wetter).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal("Regen", Wert("SELECT Wetter FROM dbo.[tbl Nachkalkulation] WHERE ClientID = @c AND Datum = @d", "@c", c, "@d", #3/4/2026#))
        Assert.Empty(lstMessages)
    End Sub
End Class
