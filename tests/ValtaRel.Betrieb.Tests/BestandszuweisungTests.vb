' Bestandszuweisung (97): the page laid out from its own MainPage_Bestandszuweisung.xaml with its own code
' (MainPage_Bestandszuweisung.xaml.vb): a stock row of grid 28 fills the titled fields (the unit from its Bauwerk), typed
' changes and new stock are saved into tblBestand, the same Bauwerk on a section twice stops the save.
<Collection("Betrieb")>
Public Class BestandszuweisungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Bestand_aendern_neu_und_doppelt()
        Dim c = NeuerMandant()
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Park")
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Wiese")
        Zeile("dbo.tblBauwerke", "ClientID", c, "Bauwerk", "Rasen", "Einheit", "m²")
        Zeile("dbo.tblBauwerke", "ClientID", c, "Bauwerk", "Hecke", "Einheit", "m")
        Dim b = Zeile("dbo.tblBestand", "ClientID", c, "Abschnitt", "Park", "Bauwerk", "Rasen", "Größe/Menge", 400)
        Dim p As New MainPage_Bestandszuweisung
        Assert.Equal({"Rasen", "400", "m²", "Park"}, {Innen(p.UC_Bauwerk).Text, Innen(p.UC_Größe).Text, Innen(p.UC_Einheit).Text, Innen(p.UC_Abschnitt).Text})

        Innen(p.UC_Größe).Text = "450"
        Innen(p.UC_Abschnitt).SelectedValue = "Wiese"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT [Größe/Menge], Abschnitt FROM dbo.tblBestand WHERE Bestandsnr = @b", "@b", b).Rows(0)
        Assert.Equal({"450", "Wiese"}, {CStr(r(0)), CStr(r(1))})

        ' new stock: Rasen on Wiese again is refused, Hecke is saved
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Bauwerk).SelectedValue = "Rasen"
        Innen(p.UC_Abschnitt).SelectedValue = "Wiese"
        Innen(p.UC_Größe).Text = "10"
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal({"Plausibilitätskonflikt: Doppelter Wert entdeckt!"}, lstMessages)
        Innen(p.UC_Bauwerk).SelectedValue = "Hecke"
        Assert.Equal("m", Innen(p.UC_Einheit).Text)
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal({"Hecke", "10"}, Abfrage("SELECT Bauwerk, [Größe/Menge] FROM dbo.tblBestand WHERE ClientID = @c AND Bestandsnr <> @b", "@c", c, "@b", b).Rows(0).ItemArray.Select(Function(v) CStr(v)))
    End Sub

    <Fact>
    Public Sub Bestand_aendern_prueft_nur_andere_Zeilen_des_Mandanten()
        ' another client's Rasen on its own Wiese does not stop this client's
        Dim a = NeuerMandant()
        Zeile("dbo.tblBestand", "ClientID", a, "Abschnitt", "Wiese", "Bauwerk", "Rasen", "Größe/Menge", 5)
        Dim c = NeuerMandant()
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Park")
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Wiese")
        Zeile("dbo.tblBauwerke", "ClientID", c, "Bauwerk", "Rasen", "Einheit", "m²")
        Dim b = Zeile("dbo.tblBestand", "ClientID", c, "Abschnitt", "Park", "Bauwerk", "Rasen", "Größe/Menge", 400)
        Dim p As New MainPage_Bestandszuweisung
        Innen(p.UC_Abschnitt).SelectedValue = "Wiese"
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Empty(lstMessages)
        Assert.Equal("Wiese", CStr(Wert("SELECT Abschnitt FROM dbo.tblBestand WHERE Bestandsnr = @b", "@b", b)))

        ' the section chosen again with a new size: the record does not stop itself
        Innen(p.UC_Abschnitt).SelectedValue = "Park"
        Innen(p.UC_Abschnitt).SelectedValue = "Wiese"
        Innen(p.UC_Größe).Text = "450"
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Empty(lstMessages)
        Assert.Equal(450.0, CDbl(Wert("SELECT [Größe/Menge] FROM dbo.tblBestand WHERE Bestandsnr = @b", "@b", b)))
    End Sub
End Class
