' Unfalldokumentation (125): the page laid out from its own MainPage_Unfalldokumentation.xaml with its own code
' (MainPage_Unfalldokumentation.xaml.vb): an accident's order of grid 37 fills the titled documentation fields, typed
' changes and a new documentation are saved by Mod_Save.SaveData on the order (tblAuftragserinnerung); the grid's Delete key deletes nothing.
<Collection("Betrieb")>
Public Class UnfalldokumentationTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Unfall_dokumentieren_aendern_und_neu()
        Dim c = NeuerMandant()
        Dim id = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Auffahrunfall", "Datum", #3/2/2026#, "UnfallschadenNr", 17.0,
                       "Temperatur", "3 °C", "Pers1", "Muster")
        Dim p As New MainPage_Unfalldokumentation
        Assert.Equal({"02.03.2026", "17", "3 °C", "Muster"}, {Innen(p.UC_Datum).Text, Innen(p.UC_UnfallschadenNr).Text, Innen(p.UC_Temperatur).Text, Innen(p.UC_Pers1).Text})

        Innen(p.UC_Unfallhergang).Text = "Auffahrt bei Nebel"
        Innen(p.UC_Betriebskilometer).Text = "12,5"
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Unfallhergang, Betriebskilometer, Temperatur FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id).Rows(0)
        Assert.Equal({"Auffahrt bei Nebel", "12.5", "3 °C"}, {CStr(r(0)), CDbl(r(1)).ToString(Globalization.CultureInfo.InvariantCulture), CStr(r(2))})

        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Schäden).Text = "Leitplanke"
        Innen(p.UC_KFZ1).Text = "BRB-2"
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal("BRB-2", Wert("SELECT KFZ1 FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Schäden = N'Leitplanke'", "@c", c))
        Assert.Empty(lstMessages)
    End Sub

    ''' <summary>The Delete key on the grid (UC_Flexi.Zugriffe's DGMain_PreviewKeyDown calls the open page's DeleteFlexiRow, as
    ''' here) deletes nothing: the order and the note of its number stay; the order leaves the watch list.</summary>
    <Fact>
    Public Sub Entf_laesst_Auftrag_und_Notiz()
        Dim c = NeuerMandant()
        Dim id = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Auffahrunfall")
        Wert("SET IDENTITY_INSERT dbo.tblObjectNotes ON; INSERT INTO dbo.tblObjectNotes (ObjectNotesID, ClientID) VALUES (@id, @c); SET IDENTITY_INSERT dbo.tblObjectNotes OFF", "@id", id, "@c", c)
        Dim p As New MainPage_Unfalldokumentation
        p.MainPagePropertys.lstMerkliste.Add(id)
        DicMainPages(lngActDBObjectID).DeleteFlexiRow()
        Assert.Equal({1, 1}, {CInt(Wert("SELECT COUNT(*) FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id)), CInt(Wert("SELECT COUNT(*) FROM dbo.tblObjectNotes WHERE ObjectNotesID = @id", "@id", id))})
        Assert.Empty(p.MainPagePropertys.lstMerkliste)
    End Sub
End Class
