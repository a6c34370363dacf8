' Tourenzuweisung (98): the page laid out from its own MainPage_Tourenzuweisung.xaml with its own code and the field
' framework against the stand-in: the grid of source 29 fills the titled fields (the tour's colour on its title), typed
' changes and a new stretch (its order number the next of its tour) are saved into tblWDTourenStrecken by SaveData;
' a section twice on one tour is refused.
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class TourenzuweisungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Felder_aus_der_Strecke_Aenderung_und_neue_Strecke()
        Dim c = NeuerMandant()
        Dim nord = Zeile("dbo.tblWDTouren", "ClientID", c, "TourNr", 1, "TourName", "Nord", "Farbe", "#FF00FF00")
        Dim sued = Zeile("dbo.tblWDTouren", "ClientID", c, "TourNr", 2, "TourName", "Süd")
        Dim k12 = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "K12")
        Dim k13 = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "K13")
        Dim h = Zeile("dbo.tblNK_Haltung", "NKAbschnittID", k12, "Durchm", 300, "HoeheG1", 1.5, "LHZO10", 2)
        Dim id = Zeile("dbo.tblWDTourenStrecken", "ClientID", c, "TourID", nord, "Abschnitt", "K12", "Menge", 3.5, "Einheit", "km", "Sorting", 1, "Bemerkungen", "räumen", "AuftragserinnID", 7,
                       "HaltungsID", h, "Beginn", "S1", "Ende", "S2")
        ' the tour's stretches as its sort subpage lists them (SubPage_Tourenzuweisung_Sort.2's LoadTour), with their order
        Dim t = Abfrage(Anweisung("SubPage_Tourenzuweisung_Sort.2.xaml.vb", "SELECT tblWDTouren.TourName"), "@TourID", nord).Rows(0)
        Assert.Equal({"Nord", "K12", "7"}, {CStr(t("TourName")), CStr(t("Abschnitt")), CStr(t("AuftragserinnID"))})
        ' and with their sewer sections in the section chosen (the sort subpage's ShowNoticeFlexi)
        Dim l = Abfrage(Anweisung("SubPage_Tourenzuweisung_Sort.xaml.vb", "SELECT tblWDTourenStrecken_View.Abschnitt", nord, k12)).Rows(0)
        Assert.Equal({"K12", "S1", "S2", "300", "1,5", "2", CStr(id), CStr(k12)}, {CStr(l("Leitung")), CStr(l("Beginn")), CStr(l("Ende")), CStr(l("Durchm")),
                     CStr(l("HoeheG1")), CStr(l("LHZO10")), CStr(l("TStreckID")), CStr(l("RechNKAbschnittID"))})

        Dim p As New MainPage_Tourenzuweisung
        Assert.Equal({"Nord", "K12", "3,5", "km", "1", "räumen"}, {Innen(p.UC_TourID).Text, Innen(p.UC_Abschnitt).Text, Innen(p.UC_Menge).Text,
                     Innen(p.UC_Einheit).Text, Innen(p.UC_Sorting).Text, Innen(p.UC_Bemerkungen).Text})
        Assert.Equal("#FF00FF00", p.UC_TourIDTitle.UC_EditColorBackground.ToString())

        Innen(p.UC_Einheit).Text = "m"
        Innen(p.UC_Bemerkungen).Text = "streuen"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Einheit, Bemerkungen, Menge, Abschnitt FROM dbo.tblWDTourenStrecken WHERE TStreckID = @id", "@id", id).Rows(0)
        Assert.Equal({"m", "streuen", "3,5", "K12"}, {CStr(r(0)), CStr(r(1)), CStr(r(2)), CStr(r(3))})

        ' only its order changed: the stretch is no duplicate of itself; a new one of the same section on the tour is
        Innen(p.UC_Sorting).Text = "2"
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal(2, CInt(Wert("SELECT Sorting FROM dbo.tblWDTourenStrecken WHERE TStreckID = @id", "@id", id)))
        Assert.Empty(lstMessages)
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_TourID).SelectedValue = nord
        Innen(p.UC_Abschnitt).SelectedValue = k12
        ' (by "Speichern und Neu", the tour locked; the plain save below is then no save-and-next)
        p.UC_TourIDTitle.boolLockActivated = True
        Rufe(p, "btnSaveAndNext_Click", Nothing, Nothing)
        Assert.Equal({"Plausibilitätskonflikt: Doppelter Wert entdeckt!"}, lstMessages)
        lstMessages.Clear()
        Innen(p.UC_TourID).SelectedValue = sued
        Innen(p.UC_Abschnitt).SelectedValue = k13
        Innen(p.UC_Menge).Text = "2"
        Innen(p.UC_Einheit).Text = "km"
        Rufe(p, "SaveWithoutLockScreen")
        Dim neu = Abfrage("SELECT Abschnitt, Menge, Sorting, ClientID FROM dbo.tblWDTourenStrecken WHERE TourID = @t", "@t", sued)
        Assert.Equal(1, neu.Rows.Count)
        Assert.Equal({"K13", "2", "1", CStr(c)}, neu.Rows(0).ItemArray.Select(Function(v) CStr(v)))
        Assert.Empty(lstMessages)
        Assert.Empty(p.MainPagePropertys.lstCheckChanges)
        Assert.Equal(3, lstStatusInfos.Where(Function(m) m = "Datensatz gespeichert").Count)
    End Sub
End Class
