' Ressourcenmanager (1) and Ressourcen buchen (106), through the pages' own code: the type choice reloads the
' resource list (RB_M/RB_F/RB_A with their XAML tags), the page's temp table and grid 1 with the billed issues
' locked and the cost unit and centre as "code | name", grid 35, the material price (MaterialAbgang), a vehicle's price by its order (intern/extern) and the delete with its recalculation (MaterialRecalc).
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
        Dim c = NeuerMandant()
        Dim offen = Ausgabe("Sand", #3/2/2026#, 2)
        Dim abgerechnet = Ausgabe("Kies", #3/1/2026#, 5)
        Zeile("dbo.tblAbrechnBerichte", "FreieLagerID", abgerechnet, "ClientID", lngActClientID)
        ' the open issue's cost unit and cost centre, as the page's lists offer them
        Wert("UPDATE dbo.tblfreieLagerausgabe SET VerwHausID = @kt, VerwKostenstID = @ks WHERE FreieLagerID = @id", "@id", offen,
             "@kt", Zeile("dbo.tblVerwKategorie", "ClientID", c, "Year", lngActYear, "VerwCode", "5100", "VerwBeschreib", "Winterdienst", "VerwEbene", 4),
             "@ks", Zeile("dbo.tblVerwKostenstelle", "ClientID", c, "Year", lngActYear, "VerwKostenstCode", "KS-1", "VerwKostenstBeschreib", "Bauhof"))
        Dim p As New MainPage_Ressourcenmanager
        p.FillTempTable()

        Dim dt = Abfrage(GridSource(1, 1))
        Assert.Equal({offen, abgerechnet}, dt.AsEnumerable.Select(Function(r) CLng(r("FreieLagerID"))))
        Assert.Equal({"frei", "gebl"}, dt.AsEnumerable.Select(Function(r) CStr(r("blockedFlag"))))
        Assert.Equal({"Sand", "02.03.2026"}, {CStr(dt.Rows(0)("Ressource")), CStr(dt.Rows(0)("DatDate"))})

        ' the page's grid as its start lays it out (SetDGMainIndividualLayout): "code | name", blank for none, ✔ for the billed
        p.UC_Flexi.BuildGrid(strActModul, p.MainPagePropertys.lngSourceID, p.MainPagePropertys.lngDBObjectID)
        SetDGMainIndividualLayout(p.UC_Flexi.GetDT, p.UC_Flexi.GetDGMain)
        Assert.Equal({"5100 | Winterdienst", "KS-1 | Bauhof", "", ""}, p.UC_Flexi.GetDT.AsEnumerable.SelectMany(Function(r) {CStr(r("Kostenträger")), CStr(r("Kostenstelle"))}).ToArray())
        Assert.Equal({"", "✔"}, p.UC_Flexi.GetDT.AsEnumerable.Select(Function(r) CStr(r("blockedFlag"))))
    End Sub

    <Fact>
    Public Sub Materialpreis_gilt_ab_seinem_Datum()
        Dim c = NeuerMandant()
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Splitt", "Euro", 10D)
        Zeile("dbo.tblEPreisHistorie", "ClientID", c, "Material", "Splitt", "InternEPreis", 12.5D, "GueltigVon", #2/1/2026#)
        Dim p As New MainPage_Ressourcenmanager2
        Assert.Equal(10.0, CDbl(Rufe(p, "GetMatEPreis", "Splitt", #1/15/2026#, 3.0)))
        Assert.Equal(12.5, CDbl(Rufe(p, "GetMatEPreis", "Splitt", #2/15/2026#, 3.0)))
        ' a fractional quantity, as typed under the German culture
        Assert.Equal(12.5, CDbl(Rufe(p, "GetMatEPreis", "Splitt", #2/15/2026#, 2.5)))
    End Sub

    ''' <summary>A material on a store place of the client for the year (what the page's material list shows).</summary>
    Private Function Lagermaterial(Material As String, Euro As Decimal) As Long
        Zeile("dbo.tblMaterial", "ClientID", lngActClientID, "Material", Material, "Einheit", "t", "Euro", Euro)
        Dim lager = 1 ' the client's first store ("Lager verwalten" numbers them)
        Zeile("dbo.tblLagerart", "LagerArtID", lager, "ClientID", lngActClientID, "Lagerart", "Hof")
        Zeile("dbo.tblLagerMaterial", "ClientID", lngActClientID, "LagerID", lager, "Material", Material)
        Wert("IF NOT EXISTS (SELECT 1 FROM dbo.tblYear WHERE [Year] = @y) INSERT INTO dbo.tblYear ([Year]) VALUES (@y)", "@y", lngActYear)
        Return lager
    End Function

    <Fact>
    Public Sub Ausgabe_aendern_und_neue_Materialausgabe()
        NeuerMandant()
        Dim lager = Lagermaterial("Splitt", 10D)
        Dim alt = Ausgabe("Splitt", #2/10/2026#, 1)
        ' the page opens on the issue: the material's fields shown and filled from grid 35
        Dim p As New MainPage_Ressourcenmanager2
        Assert.Equal(System.Windows.Visibility.Visible, p.SP_Material.Visibility)
        Assert.Equal({"Splitt (Hof)", "10.02.2026", "1"}, {Innen(p.UC_Material).Text, Innen(p.UC_Datum).Text, Innen(p.UC_Menge).Text})

        Innen(p.UC_geplRückgabeTermin).Text = "Montag"
        Innen(p.UC_Rückgabe).SelectedDate = #2/20/2026#
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT geplRückgabeTermin, Rückgabe, Menge FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", alt).Rows(0)
        Assert.Equal({"Montag", "20.02.2026", "1"}, {CStr(r(0)), CDate(r(1)).ToShortDateString, CStr(r(2))})

        ' a new issue: type Material, the material chosen, its quantity priced by MaterialAbgang, the store place found
        Rufe(p, "btnNew_Click", Nothing, Nothing)
        Rufe(p, "DDB_Material_Click", Nothing, Nothing)
        Innen(p.UC_Material).SelectedValue = "Splitt"
        Innen(p.UC_Menge).Text = "3"
        Assert.Equal({"t", "10", "30"}, {Innen(p.UC_Einheit).Text, Innen(p.UC_EPreis).Text, Innen(p.UC_Gesamt).Text})
        Rufe(p, "SaveWithoutLockScreen")
        Dim neu = Abfrage("SELECT Menge, EPreis, LagerArtID, Datum FROM dbo.tblfreieLagerausgabe WHERE ClientID = @c AND FreieLagerID <> @id", "@c", lngActClientID, "@id", alt).Rows(0)
        Assert.Equal({3.0, 10.0, CDbl(lager)}, {CDbl(neu(0)), CDbl(neu(1)), CDbl(neu(2))})
        Assert.Equal(Today, CDate(neu(3)))
        Assert.Empty(lstMessages)
    End Sub

    ''' <summary>"Speichern" of an issue whose unit price was emptied: the save's price check throws on the empty text, and
    ''' the page reports the record as not saved.</summary>
    <Fact>
    Public Sub Speichern_ohne_Einzelpreis_meldet_nicht_gespeichert()
        NeuerMandant()
        Lagermaterial("Splitt", 10D)
        Ausgabe("Splitt", #2/10/2026#, 1)
        Dim p As New MainPage_Ressourcenmanager2
        Innen(p.UC_EPreis).Text = ""
        Rufe(p, "BtnSave_Click", Nothing, Nothing)
        Assert.Equal("Datensatz nicht gespeichert!", lstStatusInfos.LastOrDefault())
    End Sub

    <Fact>
    Public Sub Fahrzeug_fuer_externen_Auftrag_mit_Externpreis()
        Dim c = NeuerMandant()
        Mod_Ressourcenmanager_Funktionen.intYear = CInt(lngActYear)
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", lngActYear, "Kennzeichen", "B-RM 2", "Preis", 40D, "Extern", 55D)
        Dim extern = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Fremdfirma", "AuftrUnterscheid", 1000, "AuftragFür", 1)
        Mod_Ressourcenmanager_Funktionen.strIntExt = "intern" ' as a new internal order on SubPage_Ressourcenmanager_Neu leaves it
        Dim p As New MainPage_Ressourcenmanager2
        Rufe(p, "btnNew_Click", Nothing, Nothing)
        Rufe(p, "DDB_Fahrzeuge_Click", Nothing, Nothing)
        Innen(p.UC_AuftragserinnID).SelectedValue = extern
        Innen(p.UC_Kennzeichen).SelectedValue = "B-RM 2"
        Assert.Equal(55D, CDec(Innen(p.UC_EPreis).Text))
    End Sub

    <Fact>
    Public Sub Loeschen_rechnet_die_spaeteren_Ausgaben_neu()
        Dim c = NeuerMandant()
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Splitt", "Euro", 10D)
        Dim weg = Ausgabe("Splitt", #2/10/2026#, 1)
        Dim spaeter = Ausgabe("Splitt", #2/20/2026#, 1)
        Dim dt = Abfrage(GridSource(35, 106))
        Assert.Equal({"Material", "Nein"}, {CStr(dt.Rows(0)("ResKat")), CStr(dt.Rows(0)("Abgerechnet"))})

        Dim p As New MainPage_Ressourcenmanager2
        p.UC_Flexi.SetFocusonID(weg)
        p.DeleteFlexiRow()

        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", weg)))
        Assert.Equal(10D, CDec(Wert("SELECT EPreis FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", spaeter)))
        Assert.Contains("Datensatz gelöscht", lstStatusInfos)
    End Sub

    ''' <summary>An open issue shown and a settled one selected with it: neither is deleted.</summary>
    <Fact>
    Public Sub Loeschen_mit_abgerechneter_Ausgabe_in_der_Auswahl_loescht_nichts()
        NeuerMandant()
        Dim offen = Ausgabe(Nothing, #2/10/2026#, 1, "B-RM 9")
        Dim abgerechnet = Ausgabe(Nothing, #2/11/2026#, 1, "B-RM 9")
        Zeile("dbo.tblAbrechnBerichte", "FreieLagerID", abgerechnet, "ClientID", lngActClientID)
        Dim p As New MainPage_Ressourcenmanager2
        p.UC_Flexi.SetFocusonID(abgerechnet)
        Dim Zeile2 = p.UC_Flexi.GetDGMain.SelectedItem
        p.UC_Flexi.SetFocusonID(offen)
        p.UC_Flexi.GetDGMain.SelectedItems.Add(Zeile2)
        p.DeleteFlexiRow()

        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID IN (@a, @b)", "@a", offen, "@b", abgerechnet)))
    End Sub
End Class
