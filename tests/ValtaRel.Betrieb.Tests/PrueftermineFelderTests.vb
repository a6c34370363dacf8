' Prüftermine (132): the page laid out from its own MainPage_Prueftermine.xaml with its own code (.xaml.vb start,
' SaveWithoutLockScreen) and the field framework: the grid of source 40 fills the titled fields (the date by the grid's
' AktPrüfDatum), a change and a new date are booked through Prueftermine_Buchung.
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class PrueftermineFelderTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    Private Shared Function Innen(Feld As UserControl) As Object
        Return CType(Feld.Content, Panel).Children(0)
    End Function

    <Fact>
    Public Sub Felder_aus_dem_Termin_Aenderung_und_neuer_Termin()
        Dim c = NeuerMandant()
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", lngActYear, "Kennzeichen", "B-PT 9")
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", lngActYear, "Kennzeichen", "B-PT 10")
        Dim hu = Zeile("dbo.[tblPrüfarten]", "ClientID", c, "Prüfart", "HU", "alle", 2)
        Dim sp = Zeile("dbo.[tblPrüfarten]", "ClientID", c, "Prüfart", "SP", "alle", 1)
        Dim id = Zeile("dbo.[tblFahrzeugPrüfTermine]", "ClientID", c, "Kennzeichen", "B-PT 9", "PrüfID", hu, "PrüfTermin", #6/1/2026#, "KM", 1000,
                       "Notiz", "Bremsen", "AuftragsErinnID", 77)

        Dim p As New MainPage_Prueftermine
        Assert.Equal({CStr(id), "77", "B-PT 9", "HU (2 Jahre)", "offen", "1000", "Bremsen"}, {Innen(p.UC_PrüfterminID).Text, Innen(p.UC_AuftragsErinnID).Text,
                     Innen(p.UC_Kennzeichen).Text, Innen(p.UC_Prüfart).Text, Innen(p.UC_Auftragsstatus).Text, Innen(p.UC_NextKM).Text, Innen(p.UC_Kurznotiz).Text})
        Assert.Equal(#6/1/2026#, Innen(p.UC_NextDate).SelectedDate)
        Assert.Equal(77L, p.lngActAuftragsErinnID)

        Innen(p.UC_NextKM).Text = "1500"
        Innen(p.UC_Kurznotiz).Text = "Bremsen und Licht"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT KM, Notiz, PrüfID, PrüfTermin FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", id).Rows(0)
        Assert.Equal({"1500", "Bremsen und Licht", CStr(hu)}, {CStr(r(0)), CStr(r(1)), CStr(r(2))})
        Assert.Equal(#6/1/2026#, CDate(r(3)))

        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Kennzeichen).SelectedValue = "B-PT 10"
        Innen(p.UC_Prüfart).SelectedValue = sp
        Innen(p.UC_NextDate).SelectedDate = #9/1/2026#
        Rufe(p, "SaveWithoutLockScreen")
        Dim neu = Abfrage("SELECT PrüfID, PrüfTermin, PrüfStatusID FROM dbo.[tblFahrzeugPrüfTermine] WHERE ClientID = @c AND Kennzeichen = 'B-PT 10'", "@c", c)
        Assert.Equal(1, neu.Rows.Count)
        Assert.Equal({CStr(sp), "1"}, {CStr(neu.Rows(0)(0)), CStr(neu.Rows(0)(2))})
        Assert.Equal(#9/1/2026#, CDate(neu.Rows(0)(1)))
        Assert.Empty(lstMessages)
    End Sub
End Class
