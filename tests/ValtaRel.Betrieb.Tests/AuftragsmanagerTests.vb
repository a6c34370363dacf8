' Auftragsmanager (67): the page laid out from its own MainPage_Auftragsmanager.xaml (XamlStandIn) with its own code
' (MainPage_Auftragsmanager.xaml.vb, the field framework Mod_Fields/Mod_Save) against the stand-in: the grid of Base.db's
' source 2 fills the titled fields (tblSQLBuColumn), typed changes and a new order go through Auftrag_Update/INSERT;
' the dependency check, delete, copy and lock checks of Auftrag_checkForDependencies, _Delete, _Buchung and
' Check_Auftrag_Stammdaten.
<Collection("Betrieb")>
Public Class AuftragsmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    Private Function Auftrag(Client As Long, Text As String, Optional Kategorie As Long = 0) As Long
        Return Zeile("dbo.tblAuftragserinnerung", "ClientID", Client, "Auftrag", Text, "Status", 1, "Kategorie", If(Kategorie = 0, CObj(DBNull.Value), CStr(Kategorie)))
    End Function

    Private Sub Bebuchen(AuftragsErinnID As Long)
        Zeile("dbo.[tbl Nachkalkulation]", "ClientID", lngActClientID, "Year", lngActYear, "AuftrErinnID", AuftragsErinnID)
    End Sub

    <Fact>
    Public Sub Grid_zeigt_Auftraege_des_Mandanten_ohne_Prueftermine()
        Dim c = NeuerMandant()
        Zeile("dbo.tblFieldValue", "Group", "Auftragsstatus", "ClientID", c, "FieldIdentity", 1, "FieldValue", "angefragt")
        Dim kPruef = Zeile("dbo.tblAuftragserinnerungKategorien", "Bauwerk", "Prüftermine", "ClientID", c)
        Dim a = Auftrag(c, "Rohrbruch")
        Auftrag(c, "TÜV", kPruef)
        Auftrag(c + 100, "anderer Mandant")

        Dim dt = Abfrage(GridSource(2, 67))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(a, CLng(dt.Rows(0)("AuftragsErinnID")))
        Assert.Equal("angefragt", dt.Rows(0)("Auftragsstatus"))
    End Sub

    <Fact>
    Public Sub Felder_aus_dem_Auftrag_Aenderung_und_neuer_Auftrag()
        Dim c = NeuerMandant()
        Zeile("dbo.tblFieldValue", "Group", "Auftragsstatus", "ClientID", c, "FieldIdentity", 1, "FieldValue", "angefragt")
        Zeile("dbo.tblFieldValue", "Group", "Auftragsstatus", "ClientID", c, "FieldIdentity", 2, "FieldValue", "in Arbeit")
        Dim id = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Rohrbruch", "Status", 2, "MWSt", 19D, "Ortsbeschr", "Am Markt",
                       "MerkDatum", #3/2/2026#, "User", "avogel")
        Zeile("dbo.tblPrioritäten", "ClientID", c, "Priorität", "hoch", "Zustand", "dringend")
        Dim k = Zeile("dbo.tblVerwKategorie", "ClientID", c, "Year", lngActYear, "VerwCode", "1")
        For Each Code In {"12", "123", "1234"}
            k = Zeile("dbo.tblVerwKategorie", "ClientID", c, "Year", lngActYear, "VerwCode", Code, "VerwBeschreib", "Kehren", "VerwParentID", k)
        Next
        ' the page opens with the client's order selected: its fields filled by their columns (User by the grid's ErstelltVon)
        Dim p As New MainPage_Auftragsmanager
        Assert.Equal({"Rohrbruch", "in Arbeit", "Am Markt", "avogel"}, {Innen(p.UC_Auftragsbeschreibung).Text, Innen(p.UC_Auftragsstatus).Text, Innen(p.UC_Ortsbeschr).Text, Innen(p.UC_User).Text})
        Assert.Equal(#3/2/2026#, Innen(p.UC_Datum).SelectedDate)
        ' its lists: the client's priorities (with their state), the cost units three levels below the top
        Assert.Equal("hoch dringend", String.Join(" ", CType(Innen(p.UC_Priorität).Items(0), DataRowView).Row.ItemArray.Skip(1)))
        Assert.Equal({"1234 Kehren"}, CType(Innen(p.UC_VerwHauhsID).Items, IEnumerable).Cast(Of DataRowView).Select(Function(x) CStr(x("KostentrCode"))))

        ' fields typed in and saved by the page's save: only they change; the status (the grid's AuftragsstatusID) is the
        ' order's Status, the booked staff (only the grid's view has it) is not written
        Innen(p.UC_Auftragsbeschreibung).Text = "Rohrbruch Hauptstraße"
        Innen(p.UC_MWSt).Text = "7"
        Innen(p.UC_Auftragsstatus).SelectedValue = 1
        Innen(p.UC_BuchPers).Text = "Meier"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Auftrag, MWSt, Ortsbeschr, Status FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id).Rows(0)
        Assert.Equal({"Rohrbruch Hauptstraße", "7", "Am Markt", "1"}, {CStr(r(0)), CStr(CInt(r(1))), CStr(r(2)), CStr(r(3))})

        ' a new order: its typed text and the status "angefragt" reach Auftrag_INSERT with the client and the user
        p.btnNew_Click(Nothing, Nothing)
        Assert.Equal("", Innen(p.UC_Auftragsbeschreibung).Text)
        Innen(p.UC_Auftragsbeschreibung).Text = "Schacht heben"
        Rufe(p, "SaveWithoutLockScreen")
        Dim neu = Abfrage("SELECT Status, [User] FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Auftrag = 'Schacht heben'", "@c", c)
        Assert.Equal(1, neu.Rows.Count)
        Assert.Equal({"1", "mmuster"}, {CStr(neu.Rows(0)(0)), CStr(neu.Rows(0)(1))})
        Assert.Empty(lstMessages)
        Assert.Contains("Datensatz gespeichert", lstStatusInfos)
    End Sub

    ''' <summary>An order passed on to a higher department without a status is listed; the page still opens.</summary>
    <Fact>
    Public Sub Weitergereichter_Auftrag_ohne_Status()
        Dim c = NeuerMandant()
        Dim von = Zeile("dbo.tblAuftrGenehmAbteil", "AbteilName", "Bauhof", "ClientID", c)
        Dim zu = Zeile("dbo.tblAuftrGenehmAbteil", "AbteilName", "Amt", "ClientID", c)
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "G" & c, "ClientID", c, "Year", lngActYear, "NTUser", strActUsername)
        Zeile("dbo.tblAuftrBerechtigung", "PersNr", "G" & c, "AbteilID", von, "ClientID", c)
        Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Rohrbruch", "Erledigt", False, "GenehmStatus", 1, "VonAbteilID", von, "ZuAbteilID", zu)
        Dim p As New MainPage_Auftragsmanager
        Assert.Equal(1, p.SP_Weitergereicht.Children.Count)
    End Sub

    ''' <summary>"Speichern und Neu" that saves nothing (no save rights) keeps what was typed.</summary>
    <Fact>
    Public Sub Speichern_und_Neu_ohne_Speichern_behaelt_die_Eingabe()
        NeuerMandant()
        Auftrag(lngActClientID, "Rohrbruch")
        Dim p As New MainPage_Auftragsmanager
        Innen(p.UC_Auftragsbeschreibung).Text = "Rohrbruch Hauptstraße"
        boolAdminMode = False
        Try
            Rufe(p, "btnSaveAndNext_Click", Nothing, New System.Windows.RoutedEventArgs)
        Finally
            boolAdminMode = True
        End Try
        Assert.Equal("Rohrbruch Hauptstraße", Innen(p.UC_Auftragsbeschreibung).Text)
    End Sub

    <Fact>
    Public Sub Bebuchter_Auftrag_behaelt_Abrechnungsdaten()
        NeuerMandant()
        Dim id = Auftrag(lngActClientID, "Kehren")
        Dim p As New MainPage_Auftragsmanager
        Innen(p.UC_MWSt).Text = "7"
        Assert.True(CBool(Rufe(p, "SQL_CheckAbhaengigkeiten", id, lngActYear)))
        Bebuchen(id)
        Assert.False(CBool(Rufe(p, "SQL_CheckAbhaengigkeiten", id, lngActYear)))
        p.MainPagePropertys.lstCheckChanges.Clear()
        Innen(p.UC_Auftragsbeschreibung).Text = "Kehren Nord"
        Assert.True(CBool(Rufe(p, "SQL_CheckAbhaengigkeiten", id, lngActYear)))
    End Sub

    <Fact>
    Public Sub Loeschen_nur_ohne_Buchungen()
        NeuerMandant()
        Dim frei = Auftrag(lngActClientID, "frei")
        Dim gebucht = Auftrag(lngActClientID, "gebucht")
        Bebuchen(gebucht)
        Dim p As New MainPage_Auftragsmanager
        Assert.Equal(1L, CLng(Rufe(p, "SQL_Delete", frei)))
        Assert.Equal(0L, CLng(Rufe(p, "SQL_Delete", gebucht)))
        Assert.Contains(lstMessages, Function(m) m.Contains("Tagesberichten"))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID IN (@a, @b)", "@a", frei, "@b", gebucht)))
    End Sub

    ''' <summary>The category page's delete (SubPage_Auftragsmanager_Kategorien) refuses a category only while an order has it.</summary>
    <Fact>
    Public Sub Kategorie_loeschen_nur_ohne_Auftraege()
        NeuerMandant()
        Dim frei = Zeile("dbo.tblAuftragserinnerungKategorien", "Bauwerk", "Kanal", "ClientID", lngActClientID)
        Dim gebucht = Zeile("dbo.tblAuftragserinnerungKategorien", "Bauwerk", "Straße", "ClientID", lngActClientID)
        Auftrag(lngActClientID, "Rohrbruch", gebucht)
        Dim Verwendet = Function(k As Long) Abfrage(Anweisung("SubPage_Auftragsmanager_Kategorien.xaml.vb", "=@KatKontrID"), "@KatKontrID", CStr(k)).Rows.Count > 0
        Assert.False(Verwendet(frei))
        Assert.True(Verwendet(gebucht))
    End Sub

    <Fact>
    Public Sub Kopieren_legt_neuen_Auftrag_an()
        NeuerMandant()
        Dim id = Auftrag(lngActClientID, "Original")
        Dim p As New MainPage_Auftragsmanager
        p.CopyFlexiRow()
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Auftrag = 'Original'", "@c", lngActClientID)))
        Assert.Contains(lstStatusInfos, Function(m) m.EndsWith("angelegt"))
        Assert.NotEqual(id, p.MainPagePropertys.lngActID)
    End Sub

    <Fact>
    Public Sub Stammdatensperre_nach_Herkunft_und_Buchung()
        NeuerMandant()
        Dim aus = Zeile("dbo.tblAuftragserinnerung", "ClientID", lngActClientID, "Auftrag", "aus Kataster", "KatObjGen", "Baum 12")
        Dim gebucht = Auftrag(lngActClientID, "gebucht")
        Bebuchen(gebucht)
        Dim frei = Auftrag(lngActClientID, "frei")
        ' 1: the description stays, 2: the accounting data stay (their fields disabled), free: nothing locked
        For Each fall In {(aus, "1"), (gebucht, "2"), (frei, "")}
            Dim p As New MainPage_Auftragsmanager
            p.MainPagePropertys.lngActID = fall.Item1
            Rufe(p, "CheckBebucht")
            Assert.Equal(fall.Item2 <> "", p.TeBloInfo_Neu.Visibility = System.Windows.Visibility.Visible)
            Assert.Equal(fall.Item2 <> "1", CBool(p.UC_Auftragsbeschreibung.IsEnabled))
            Assert.Equal(fall.Item2 <> "2", CBool(p.UC_MWSt.IsEnabled))
        Next
    End Sub
End Class
