' Ressourcenmanager (1) and Ressourcen buchen (106), through the pages' own code: the type choice reloads the
' resource list (RB_M/RB_F/RB_A with their XAML tags), the page's temp table and grid 1 with the billed issues
' locked, grid 35, the material price (MaterialAbgang) and the delete with its recalculation (MaterialRecalc).
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class RessourcenmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    Private Shared Function Auswahl() As UC_Combobox
        Dim uc As New UC_Combobox
        Dim g As New Grid
        g.Children.Add(New ComboBox)
        uc.Content = g
        Return uc
    End Function

    Private Function Ausgabe(Material As String, Datum As Date, Menge As Double, Optional Kennzeichen As String = Nothing) As Long
        Return Zeile("dbo.tblfreieLagerausgabe", "ClientID", lngActClientID, "Year", lngActYear, "Datum", Datum, "Material", If(Material, CObj(DBNull.Value)),
                     "Kennzeichen", If(Kennzeichen, CObj(DBNull.Value)), "Menge", Menge, "EPreis", 1D, "Herausgeber", "0815")
    End Function

    <Fact>
    Public Sub Typwahl_laedt_die_Ressourcen_des_Typs()
        Dim c = NeuerMandant()
        Mod_Ressourcenmanager_Funktionen.intYear = CInt(lngActYear)
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Streusalz", "Einheit", "t")
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", lngActYear, "Kennzeichen", "B-RM 1")
        Dim p As New MainPage_Ressourcenmanager With {.cb_Ressource = Auswahl()}
        Dim cbo As ComboBox = p.cb_Ressource.Content.Children(0)

        p.RB_F.IsChecked = True
        Assert.Equal({"B-RM 1"}, CType(cbo.ItemsSource, DataView).ToTable.AsEnumerable.Select(Function(r) CStr(r("Bezeichnung"))))
        p.RB_M.IsChecked = True
        Assert.Equal({"Streusalz"}, CType(cbo.ItemsSource, DataView).ToTable.AsEnumerable.Select(Function(r) CStr(r("Bezeichnung"))))
    End Sub

    <Fact>
    Public Sub Tabelle_und_Grid_mit_abgerechneten_Ausgaben()
        NeuerMandant()
        Dim offen = Ausgabe("Sand", #3/2/2026#, 2)
        Dim abgerechnet = Ausgabe("Kies", #3/1/2026#, 5)
        Zeile("dbo.tblAbrechnBerichte", "FreieLagerID", abgerechnet, "ClientID", lngActClientID)
        Dim p As New MainPage_Ressourcenmanager
        p.FillTempTable()

        Dim dt = Abfrage(GridSource(1, 1))
        Assert.Equal({offen, abgerechnet}, dt.AsEnumerable.Select(Function(r) CLng(r("FreieLagerID"))))
        Assert.Equal({"", "gebl"}, dt.AsEnumerable.Select(Function(r) If(IsDBNull(r("blockedFlag")), "", CStr(r("blockedFlag")))))
        Assert.Equal({"Sand", "02.03.2026"}, {CStr(dt.Rows(0)("Ressource")), CStr(dt.Rows(0)("DatDate"))})
    End Sub

    <Fact>
    Public Sub Materialpreis_gilt_ab_seinem_Datum()
        Dim c = NeuerMandant()
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Splitt", "Euro", 10D)
        Zeile("dbo.tblEPreisHistorie", "ClientID", c, "Material", "Splitt", "InternEPreis", 12.5D, "GueltigVon", #2/1/2026#)
        Dim p As New MainPage_Ressourcenmanager2
        Assert.Equal(10.0, CDbl(Rufe(p, "GetMatEPreis", "Splitt", #1/15/2026#, 3.0)))
        Assert.Equal(12.5, CDbl(Rufe(p, "GetMatEPreis", "Splitt", #2/15/2026#, 3.0)))
    End Sub

    <Fact>
    Public Sub Loeschen_rechnet_die_spaeteren_Ausgaben_neu()
        Dim c = NeuerMandant()
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Splitt", "Euro", 10D)
        Dim weg = Ausgabe("Splitt", #2/10/2026#, 1)
        Dim spaeter = Ausgabe("Splitt", #2/20/2026#, 1)
        Dim dt = Abfrage(GridSource(35, 106))
        Assert.Equal({"Material", "Nein"}, {CStr(dt.Rows(0)("ResKat")), CStr(dt.Rows(0)("Abgerechnet"))})

        Dim p As New MainPage_Ressourcenmanager2 With {.UC_Flexi = New UC_Flexi, .UCChart = New UC_Statistik}
        p.MainPagePropertys.DGFlexi = p.UC_Flexi.GetDGMain
        lngActSourceID = p.MainPagePropertys.lngSourceID
        p.MainPagePropertys.DGFlexi.SelectedItems.Add(dt.DefaultView.Cast(Of DataRowView).First(Function(r) CLng(r("FreieLagerID")) = weg))
        p.DeleteFlexiRow()

        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", weg)))
        Assert.Equal(10D, CDec(Wert("SELECT EPreis FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", spaeter)))
        Assert.Contains("Datensatz gelöscht", lstStatusInfos)
    End Sub
End Class
