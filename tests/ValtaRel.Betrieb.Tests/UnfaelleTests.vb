' Unfälle (94): the page laid out from its own MainPage_Unfaelle.xaml with its own code (MainPage_Unfaelle.xaml.vb)
' against the stand-in: the grid of Base.db's source 26 fills the titled fields, typed changes and a new accident are
' saved by Mod_Save.SaveData into the page's table (tblAuftragserinnerung); the new-record dialog SubPage_Unfaelle_Neu
' asks for its mandatory fields (tblSQLBuColumn.Pflichtfeld) before it saves.
<Collection("Betrieb")>
Public Class UnfaelleTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Unfall_aus_dem_Grid_aendern_und_neu_anlegen()
        Dim c = NeuerMandant()
        Zeile("dbo.tblFieldValue", "Group", "Auftragsstatus", "ClientID", c, "FieldIdentity", 3, "FieldValue", "gemeldet")
        Dim id = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Auffahrunfall", "AuftrUnterscheid", 1, "Status", 3,
                       "StraßenID", "B 96", "AusfuehrDurch", "P7", "Kennzeichen", "BRB-1")
        Dim p As New MainPage_Unfaelle
        ' the grid's AuftragsstatusID, Abschnitt and Ausführer fill the fields of Status, StraßenID and AusfuehrDurch
        Assert.Equal({"Auffahrunfall", "gemeldet"}, {Innen(p.UC_Auftragsbeschreibung).Text, Innen(p.UC_Auftragsstatus).Text})
        Assert.Equal({"B 96", "P7", "BRB-1"}, {Innen(p.UC_Ort).SelectedValue, Innen(p.UC_Ausführer).SelectedValue, Innen(p.UC_Fahrzeug).SelectedValue})

        Innen(p.UC_Auftragsbeschreibung).Text = "Auffahrunfall, Stoßstange"
        Innen(p.UC_Terminwunsch).Text = "nächste Woche"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Auftrag, Terminwunsch, StraßenID FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id).Rows(0)
        Assert.Equal({"Auffahrunfall, Stoßstange", "nächste Woche", "B 96"}, r.ItemArray.Select(Function(v) CStr(v)).ToArray)

        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Auftragsbeschreibung).Text = "Wildunfall"
        Innen(p.UC_Datum).SelectedDate = #3/4/2026#
        Rufe(p, "SaveWithoutLockScreen")
        Dim neu = Abfrage("SELECT MerkDatum, [User] FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Auftrag = 'Wildunfall'", "@c", c)
        Assert.Equal(#3/4/2026#, CDate(neu.Rows(0)(0)))
        Assert.Equal("mmuster", neu.Rows(0)(1))
        Assert.Empty(lstMessages)
    End Sub

    <Fact>
    Public Sub Neuer_Unfall_nur_mit_allen_Pflichtangaben()
        Dim c = NeuerMandant()
        Dim p As New MainPage_Unfaelle
        Dim d As New SubPage_Unfaelle_Neu
        ' "Weiter" opens once every mandatory field is filled
        Using conn = Verbindung()
            cyneren.base.SetValues.SetComboSource(Innen(d.UC_Pflichtangaben_Name), "SELECT 'P1' AS PersNr, 'Muster, Max' AS NameVorname", "", "NameVorname", "PersNr", conn)
        End Using
        Innen(d.UC_Pflichtangaben_Name).SelectedIndex = 0
        Innen(d.UC_Pflichtangaben_Datum).SelectedDate = #3/5/2026#
        Innen(d.UC_Pflichtangaben_Auftrag).Text = "Glätteunfall"
        Assert.False(d.btnAddObject.IsEnabled)
        Innen(d.UC_Pflichtangaben_Auftragsdatum).SelectedDate = #3/5/2026#
        Assert.True(d.btnAddObject.IsEnabled)

        Rufe(d, "btnAddObject_Click", Nothing, Nothing)
        Assert.Equal(4, p.MainPagePropertys.lstCheckChanges.Count)
        Rufe(d, "btnSave_Click", Nothing, Nothing)
        Dim neu = Abfrage("SELECT Name, MerkDatum FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Auftrag = N'Glätteunfall'", "@c", c)
        Assert.Equal({"P1", "05.03.2026"}, {CStr(neu.Rows(0)(0)), CDate(neu.Rows(0)(1)).ToString("dd.MM.yyyy")})
        Assert.Contains("Datensatz gespeichert", lstStatusInfos)
    End Sub

    ''' <summary>A save that stores nothing (the date cleared: SaveData reads no date and gives no ID) keeps the accident in
    ''' editing, its change pending.</summary>
    <Fact>
    Public Sub Nicht_gespeicherter_Unfall_bleibt_in_Bearbeitung()
        Dim c = NeuerMandant()
        Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Auffahrunfall", "AuftrUnterscheid", 1, "MerkDatum", #3/2/2026#)
        Dim p As New MainPage_Unfaelle
        Innen(p.UC_Datum).SelectedDate = Nothing
        Rufe(p, "BtnSave_Click", Nothing, Nothing)
        Assert.Equal({"Datensatz nicht gespeichert!", "1", "Visible"}, {lstStatusInfos.Last(), CStr(p.MainPagePropertys.lstCheckChanges.Count), p.btnSave.Visibility.ToString})
    End Sub
End Class
