' Auftragsmanager (67): the grid of Base.db's source 2 and the page's own save, copy, delete and lock checks
' (MainPage_Auftragsmanager.xaml.vb compiled here) against the stand-in: Auftrag_INSERT/Update with their value
' tables, Auftrag_checkForDependencies, Auftrag_Delete, Auftrag_Buchung (copy) and Check_Auftrag_Stammdaten.
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class AuftragsmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>A field as the page holds it: title (with its tblSQLBuColumn ID) and input control in a StackPanel.</summary>
    Private Shared Function Feld(ColumnID As Long, Spalte As String, Text As String) As Object
        DicClsMainBUColumnDetails(ColumnID) = New BUColumnDetails With {.ColumnName = Spalte, .ColumnType = 8}
        Dim sp As New StackPanel
        sp.Children.Add(New UC_TextblockTitle With {.UC_ColumnID = ColumnID})
        Dim uc As New UC_TextboxText
        Dim g As New Grid
        Dim tb As New TextBox With {.Text = Text}
        g.Children.Add(tb)
        uc.Content = g
        sp.Children.Add(uc)
        Return tb
    End Function

    Private Function Seite(ParamArray Felder() As Object) As MainPage_Auftragsmanager
        Dim p As New MainPage_Auftragsmanager
        p.MainPagePropertys.lstCheckChanges.AddRange(Felder)
        p.UC_Flexi = New UC_Flexi
        p.MainPagePropertys.DGFlexi = p.UC_Flexi.GetDGMain
        p.UCChart_Kuchen = New UC_Statistik
        Return p
    End Function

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
    Public Sub Neuer_Auftrag_und_Aenderung_ueber_die_Wertetabellen()
        Dim c = NeuerMandant()
        Dim p = Seite(Feld(101, "Auftrag", "Schacht heben"), Feld(102, "MWSt", "19"))
        Dim id = CLng(Rufe(p, "SQL_SaveOrUpdate", 0L, lngActYear))
        Assert.True(id > 0)
        Dim r = Abfrage("SELECT Auftrag, MWSt, ClientID, [User] FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id).Rows(0)
        Assert.Equal({"Schacht heben", "19", CStr(c), "mmuster"}, {CStr(r(0)), CStr(CInt(r(1))), CStr(r(2)), CStr(r(3))})

        p = Seite(Feld(101, "Auftrag", "Schacht neu setzen"))
        Assert.Equal(id, CLng(Rufe(p, "SQL_SaveOrUpdate", id, lngActYear)))
        Assert.Equal("Schacht neu setzen", Wert("SELECT Auftrag FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", id))
    End Sub

    <Fact>
    Public Sub Bebuchter_Auftrag_behaelt_Abrechnungsdaten()
        NeuerMandant()
        Dim id = Auftrag(lngActClientID, "Kehren")
        Assert.True(CBool(Rufe(Seite(Feld(103, "Kundennummer", "4711")), "SQL_CheckAbhaengigkeiten", id, lngActYear)))
        Bebuchen(id)
        Assert.False(CBool(Rufe(Seite(Feld(103, "Kundennummer", "4711")), "SQL_CheckAbhaengigkeiten", id, lngActYear)))
        Assert.True(CBool(Rufe(Seite(Feld(101, "Auftrag", "Kehren Nord")), "SQL_CheckAbhaengigkeiten", id, lngActYear)))
    End Sub

    <Fact>
    Public Sub Loeschen_nur_ohne_Buchungen()
        NeuerMandant()
        Dim frei = Auftrag(lngActClientID, "frei")
        Dim gebucht = Auftrag(lngActClientID, "gebucht")
        Bebuchen(gebucht)
        Dim p = Seite()
        Assert.Equal(1L, CLng(Rufe(p, "SQL_Delete", frei)))
        Assert.Equal(0L, CLng(Rufe(p, "SQL_Delete", gebucht)))
        Assert.Contains(lstMessages, Function(m) m.Contains("Tagesberichten"))
        Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID IN (@a, @b)", "@a", frei, "@b", gebucht)))
    End Sub

    <Fact>
    Public Sub Kopieren_legt_neuen_Auftrag_an()
        NeuerMandant()
        Dim id = Auftrag(lngActClientID, "Original")
        Dim p = Seite()
        p.MainPagePropertys.lngActID = id
        p.CopyFlexiRow()
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM dbo.tblAuftragserinnerung WHERE ClientID = @c AND Auftrag = 'Original'", "@c", lngActClientID)))
        Assert.Contains(lstStatusInfos, Function(m) m.EndsWith("angelegt"))
    End Sub

    <Fact>
    Public Sub Stammdatensperre_nach_Herkunft_und_Buchung()
        NeuerMandant()
        Dim aus = Zeile("dbo.tblAuftragserinnerung", "ClientID", lngActClientID, "Auftrag", "aus Kataster", "KatObjGen", "Baum 12")
        Dim gebucht = Auftrag(lngActClientID, "gebucht")
        Bebuchen(gebucht)
        Dim frei = Auftrag(lngActClientID, "frei")
        For Each fall In {(aus, "1"), (gebucht, "2"), (frei, "")}
            Dim info As New UC_ElementAssigned With {.Visibility = System.Windows.Visibility.Collapsed}
            Dim p = Seite()
            p.TeBloInfo_Neu = info
            p.MainPagePropertys.lngActID = fall.Item1
            Rufe(p, "CheckBebucht")
            Assert.Equal(fall.Item2 <> "", info.Visibility = System.Windows.Visibility.Visible)
        Next
    End Sub
End Class
