' Straßenzuweisung (79): the page laid out from its own MainPage_Strassenzuweisung.xaml with its own code
' (MainPage_Strassenzuweisung.xaml.vb): a section of grid 23 fills the titled fields (its road POI's buffer too), the
' save writes each changed field by its title (Ort, Referenzort ...) into [tbl NK Abschnitte], a new place is written
' as a road POI with its section (Telematik.WritePOI).
<Collection("Betrieb")>
Public Class StrassenzuweisungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Abschnitt_aendern_und_neuer_Ort()
        ' c is the client that all section rows of this test are written under.
        Dim c = NeuerMandant()
        ' The next free POI ID is MAX + 1, or 1 on an empty table because ISNULL turns the missing
        ' maximum into 0; a largest ID of 41 gives 42.
        Dim poi = CLng(Wert("SELECT ISNULL(MAX(TelePOIID), 0) + 1 FROM dbo.tblTelePOI"))
        Zeile("dbo.tblTelePOI", "TelePOIID", poi, "POITypID", 1, "StrassenKlasse", "K", "PufferMeter", 20.0)
        ' The section points to its road POI through SchnittID, which holds the POI's ID as text;
        ' the POI's PufferMeter of 20.0 is expected to show as "20".
        Dim nk = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "A12", "Klasse", "K", "Zwischen", "A-Dorf", "SchnittID", CStr(poi))
        ' This second section is the place assigned below, and its ID must end up in
        ' RefNKAbschnID.
        Dim hof = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Hof")
        Dim p As New MainPage_Strassenzuweisung
        ' Building the page alone loads this client's section into the fields: Zwischen and Klasse
        ' from the section, and the buffer from its POI.
        Assert.Equal({"A-Dorf", "20", "K"}, {Innen(p.UC_Zwischen).Text, Innen(p.UC_Puffermeter).Text, Innen(p.UC_Klasse).Text})

        Innen(p.UC_Zwischen).Text = "B-Dorf"
        ' The place is chosen by its section ID as the combo's value.
        Innen(p.UC_ZugewiesenerOrt).SelectedValue = hof
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Zwischen, RefNKAbschnID FROM dbo.[tbl NK Abschnitte] WHERE NKAbschnittID = @nk", "@nk", nk).Rows(0)
        ' Both columns are compared as text, so RefNKAbschnID must equal hof's ID.
        Assert.Equal({"B-Dorf", CStr(hof)}, {CStr(r(0)), CStr(r(1))})

        ' The new-record path writes a road POI and a section from the fields set below.
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Klasse).SelectedValue = "K"
        Innen(p.UC_Zwischen).Text = "C-Dorf"
        Innen(p.UC_NKAbschnitt).Text = "Hauptstraße"
        Innen(p.UC_Puffermeter).Text = "15"
        Rufe(p, "SaveWithoutLockScreen")
        ' The POI is found by its name (the Zwischen text) and its class, and the typed "15" is
        ' expected to be stored as 15.0.
        Assert.Equal(15.0, CDbl(Wert("SELECT PufferMeter FROM dbo.tblTelePOI WHERE POIName = N'C-Dorf' AND StrassenKlasse = 'K'")))
        Assert.Equal("Hauptstraße", Wert("SELECT [NK-Abschnitt] FROM dbo.[tbl NK Abschnitte] WHERE ClientID = @c AND Zwischen = N'C-Dorf'", "@c", c))
        ' Neither save may report a message.
        Assert.Empty(lstMessages)
    End Sub

    ''' <summary>"Speichern und Neu" on a section that already exists: the duplicate is refused and the input stays.</summary>
    <Fact>
    Public Sub Speichern_und_Neu_mit_Dublette_behaelt_die_Eingabe()
        Dim c = NeuerMandant()
        ' This row has the same Klasse, Zwischen and NK-Abschnitt that are typed in below, which
        ' makes the save a duplicate.
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "A12", "Klasse", "K", "Zwischen", "A-Dorf", "NK-Abschnitt", "Hauptstraße")
        Dim p As New MainPage_Strassenzuweisung
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Klasse).SelectedValue = "K"
        Innen(p.UC_Zwischen).Text = "A-Dorf"
        Innen(p.UC_NKAbschnitt).Text = "Hauptstraße"
        Innen(p.UC_Puffermeter).Text = "15"
        Rufe(p, "btnSaveAndNext_Click", Nothing, Nothing)
        ' Exactly one message must name the duplicate record.
        Assert.Single(lstMessages, Function(m) m.Contains("doppelten Datensatz"))
        ' The refused save must leave the typed values in place instead of clearing them for the
        ' next record.
        Assert.Equal({"A-Dorf", "Hauptstraße"}, {Innen(p.UC_Zwischen).Text, Innen(p.UC_NKAbschnitt).Text})
        ' The count stays at the single row inserted above.
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM dbo.[tbl NK Abschnitte] WHERE ClientID = @c AND Zwischen = N'A-Dorf'", "@c", c)))
    End Sub

    <Fact>
    Public Sub Neuer_Strassen_POI_ueber_die_Pflichtangaben()
        NeuerMandant()
        Dim p As New MainPage_Strassenzuweisung
        p.btnNew_Click(Nothing, Nothing)
        Dim d As New SubPage_Strassenzuweisung_Neu
        ' This next free ID is typed into the ObjectID field and is then used to read the saved
        ' POI back.
        Dim poi = CLng(Wert("SELECT ISNULL(MAX(TelePOIID), 0) + 1 FROM dbo.tblTelePOI"))
        Using conn = Verbindung()
            ' Each pair is a combo and a literal one-row query, bound with Art as the shown column
            ' and ID as the value, so index 0 picks ID 1 or 'P1'.
            For Each f In {(d.UC_Kopfdaten_Objectart, "SELECT 1 AS ID, 'Straße' AS Art"), (d.UC_Kopfdaten_Kontrolleur, "SELECT 'P1' AS ID, 'Muster' AS Art")}
                cyneren.base.SetValues.SetComboSource(Innen(f.Item1), f.Item2, "", "Art", "ID", conn)
            Next
            cyneren.base.SetValues.SetComboSource(Innen(d.UC_Kopfdaten_Ortsdetails), "SELECT 'Hauptstraße' AS ID, 'Hauptstraße' AS Art", "", "Art", "ID", conn)
        End Using
        ' "Weiter" follows the mandatory fields (checked as the number is typed)
        Innen(d.UC_Kopfdaten_ObjectID).Text = "0"
        ' With "0" typed and nothing selected, the button stays disabled.
        Assert.False(d.btnAddObject.IsEnabled)
        Innen(d.UC_Kopfdaten_Objectart).SelectedIndex = 0
        Innen(d.UC_Kopfdaten_Kontrolleur).SelectedIndex = 0
        Innen(d.UC_Kopfdaten_Ortsdetails).SelectedIndex = 0
        ' The number is typed after the selections, so the check runs when all mandatory fields
        ' are set.
        Innen(d.UC_Kopfdaten_ObjectID).Text = CStr(poi)
        Assert.True(d.btnAddObject.IsEnabled)

        Rufe(d, "btnAddObject_Click", Nothing, Nothing)
        ' The saved POI must carry the chosen values: type 1, Kontrolleur P1 and the Ortsdetails
        ' text as its Abschnitt.
        Rufe(d, "btnSave_Click", Nothing, Nothing)
        Dim r = Abfrage("SELECT POITypID, Kontrolleur, Abschnitt FROM dbo.tblTelePOI WHERE TelePOIID = @p", "@p", poi).Rows(0)
        ' The values are compared as text, so the numeric POITypID is expected as "1".
        Assert.Equal({"1", "P1", "Hauptstraße"}, r.ItemArray.Select(Function(v) CStr(v)))
    End Sub
End Class
