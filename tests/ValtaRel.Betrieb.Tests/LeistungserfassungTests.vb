' Leistungserfassung (10) through the page's own loaders (MainPage_Leistungserfassung.xaml.vb compiled here): a
' day report of grid 7 with a person's times, target against booked hours (vw_PersTagSollIst), staff and costs.
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class LeistungserfassungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Tagesbericht_mit_Soll_Ist_Personal_und_Kosten()
        Dim c = NeuerMandant()
        Dim nr = "P" & c
        Zeile("dbo.[tbl Personaldaten]", "Pers Nr", nr, "ClientID", c, "Year", lngActYear, "Name", "Muster", "Vorname", "Erika")
        Zeile("dbo.tblArbeitszeitTypPersNr", "PersNr", nr, "ClientID", c, "Datum", #3/2/2026#, "NettoStd", 8.0)
        Dim blatt = Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "ProbNr", 1200, "Datum", #3/2/2026#, "PersonalEuro", 100D, "MaterialEuro", 20.5D)
        Zeile("dbo.[tbl Nachk Personal]", "Blatt Nr", blatt, "Name", nr, "von", #3/2/2026 7:00:00 AM#, "bis", #3/2/2026 3:30:00 PM#, "Std", 8.5, "GesamtPersonal", 212.5D)
        Assert.Equal(blatt, CLng(Abfrage(GridSource(7, 10)).Rows(0)("Blatt Nr")))

        Dim p As New MainPage_Leistungserfassung With {
            .UC_Datum = Eingabe(Of UC_DatePicker)(New DatePicker With {.Text = "2026-03-02"}),
            .UC_Verantwortlicher = Eingabe(Of UC_Combobox)(New ComboBox With {.SelectedValue = nr}),
            .SP_TÜ_01 = New StackPanel, .SP_TÜ_02 = New StackPanel, .SP_TÜ_03 = New StackPanel, .SP_TÜ_04 = New StackPanel,
            .TebloTÜTitle = New TextBlock, .SP_DetPersonal = New StackPanel, .UC_NoData_Personal = New UC_Media,
            .TeBlo_Personal = New TextBlock, .TeBlo_Personal_Summe = New TextBlock, .TebloGesamtSumme = New TextBlock}
        p.MainPagePropertys.lngActID = blatt

        Rufe(p, "SetTagesGauge")
        Warte(Function() p.TebloTÜTitle.Text = "Tagesübersicht | Muster Erika")
        Rufe(p, "SetTagesübersicht")
        Warte(Function() p.SP_TÜ_04.Children.Count = 1)
        Assert.Equal("1200", p.SP_TÜ_04.Children(0).Text)
        Rufe(p, "SetPersonal")
        Warte(Function() p.TeBlo_Personal.Text = "Personal (1)")
        Rufe(p, "SetGesamtkosten")
        Warte(Function() p.TebloGesamtSumme.Text = (120.5).ToString("F2") & " €")
        Assert.Equal((0.5).ToString, CStr(Wert("SELECT Diff FROM dbo.vw_PersTagSollIst WHERE PersNr = @p AND ClientID = @c", "@p", nr, "@c", c)))
    End Sub
End Class
