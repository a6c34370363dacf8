' Ressourcenmanager (1) laid out from its own MainPage_Ressourcenmanager.xaml, its buttons and search box run by the
' handlers that XAML names: Neu opens the new-booking page, whose last step (Weiter on its Ressource tab) hands the
' booking to the page, and Speichern puts it into tblfreieLagerausgabe, so that the grid (source 1) shows it (with its order's cost unit and centre); a booking
' selected in the grid fills the page, a billed one locked; an article picked from the list is booked at its listed price; a booking deleted meanwhile leaves the fields empty.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq

<Collection("Betrieb")>
Public Class RessourcenmanagerNeuTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>Runs the handler that the page's own XAML names for the event of the element (as WPF hooks it, by
    ''' Visual Basic's name, whatever its case).</summary>
    Private Shared Sub Ausloesen(Seite As Object, Datei As String, Element As String, Ereignis As String)
        Dim x As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Dim Name = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Datei)).Descendants().
            First(Function(e) CStr(e.Attribute(x + "Name")) = Element).Attribute(Ereignis).Value
        Dim m = Seite.GetType().GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.IgnoreCase)
        m.Invoke(Seite, If(m.GetParameters().Length = 0, {}, {Nothing, New RoutedEventArgs}))
    End Sub

    <Fact>
    Public Sub Neu_oeffnet_die_Buchung_und_die_gespeicherte_Buchung_steht_im_Grid()
        Dim c = NeuerMandant()
        Mod_Ressourcenmanager_Funktionen.intYear = CInt(lngActYear)
        strActModul = "Ressourcenmanager"
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Streusalz", "Einheit", "t")
        ' the order with its Kostenträger and Kostenstelle
        Dim a = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Streuen", "AuftrUnterscheid", 1000,
                      "VerwHauhsID", Zeile("dbo.tblVerwKategorie", "ClientID", c, "Year", lngActYear, "VerwCode", "5100", "VerwBeschreib", "Winterdienst", "VerwEbene", 4),
                      "VerwKostenstID", Zeile("dbo.tblVerwKostenstelle", "ClientID", c, "Year", lngActYear, "VerwKostenstCode", "KS-1", "VerwKostenstBeschreib", "Bauhof"))
        Dim abgerechnet = Zeile("dbo.tblfreieLagerausgabe", "ClientID", c, "Year", lngActYear, "Datum", #3/1/2026#, "Material", "Streusalz", "Menge", 1.0, "Herausgeber", "0815")
        Zeile("dbo.tblAbrechnBerichte", "FreieLagerID", abgerechnet, "ClientID", c)
        Dim p As New MainPage_Ressourcenmanager
        XamlStandIn.Load(p, "MainPage_Ressourcenmanager.xaml")
        Rufe(p, "Grid_Page_Initialized", p, EventArgs.Empty)
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "UC_Search", "Loaded")

        lstLockScreens.Clear()
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnNew", "Click")
        Assert.Equal({"/ValtaRel;component/Module/Ressourcenmanager/SubPage_Ressourcenmanager_Neu.xaml"}, lstLockScreens)

        ' the choices of the new-booking page's steps, handed over by its last one
        datNEWDate = #3/5/2026# : strNEWHerausgeberID = "0815" : strNEWEmpfängerID = "12" : strNEWMode = "VK" : strNEWType = "M" : strNEWAuftrID = CStr(a)
        Ausloesen(New SubPage_Ressourcenmanager_Neu, "SubPage_Ressourcenmanager_Neu.xaml", "btnWeiter_Ressource", "Click")
        Assert.True(CBool(p.RB_M.IsChecked))
        Innen(p.cb_Ressource).SelectedValue = "Streusalz"
        ' typed in the program's German number format
        Innen(p.tb_Menge).Text = "3,5"
        Innen(p.tb_EPreis).Text = "42,50"
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnSave", "Click")

        Dim r = Abfrage(GridSource(1, 1)).Select("FreieLagerID <> " & abgerechnet).Single
        Assert.Equal({"Streusalz", "0815", "05.03.2026"}, {CStr(r("Ressource")), CStr(r("Herausgeber")), CStr(r("DatDate"))})
        ' stored as numbers: read without the German format (a stored text "3,5" would read 35)
        Assert.Equal({3.5, 42.5, 12.0, CDbl(a)}, {r("Menge"), r("EPreis"), r("Empfänger"), r("AuftragsNR")}.Select(Function(v) Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)))
        Assert.Contains("Datensatz gespeichert", lstStatusInfos)
        ' with its order's Kostenträger and Kostenstelle
        Assert.Equal({"5100 | Winterdienst", "KS-1 | Bauhof"}, {CStr(r("Kostenträger")), CStr(r("Kostenstelle"))})

        ' selected in the grid (after Aktualisieren), the booking fills the page, open; the billed one is locked
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnRefresh", "Click")
        p.UC_Flexi.SetFocusonID(CLng(r("FreieLagerID")))
        Assert.Equal({"Streusalz", "3,5", "42,5000", "05.03.2026"}, {CStr(Innen(p.cb_Ressource).SelectedValue), Innen(p.tb_Menge).Text, Innen(p.tb_EPreis).Text, CDate(Innen(p.UC_Date).SelectedDate).ToShortDateString})
        Assert.True(p.cb_Herausgeber.IsEnabled)
        p.UC_Flexi.SetFocusonID(abgerechnet)
        Assert.Equal({"1", "01.03.2026"}, {Innen(p.tb_Menge).Text, CDate(Innen(p.UC_Date).SelectedDate).ToShortDateString})
        Assert.False(p.cb_Herausgeber.IsEnabled)

        ' an article picked from the page's list ("Arbeitshandschuhe (Paar | 3.45 €)", the price as CONCAT writes it)
        Dim artikel = Zeile("dbo.tblfreieLagerausgabe", "ClientID", c, "Year", lngActYear, "Artikel", "Arbeitshandschuhe", "Einheit", "Paar", "EPreis", 3.45D)
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnNew", "Click")
        strNEWType = "A"
        Ausloesen(New SubPage_Ressourcenmanager_Neu, "SubPage_Ressourcenmanager_Neu.xaml", "btnWeiter_Ressource", "Click")
        Dim liste As ComboBox = Innen(p.cb_Ressource)
        liste.Items.AddRange(CType(liste.ItemsSource, DataView).Cast(Of Object)) ' the list the page bound, as WPF shows it
        liste.SelectedIndex = 0
        Innen(p.tb_Menge).Text = "2"
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnSave", "Click")
        Assert.Equal(3.45D, CDec(Wert("SELECT EPreis FROM dbo.tblfreieLagerausgabe WHERE ClientID = @c AND Artikel = N'Arbeitshandschuhe' AND FreieLagerID <> @id", "@c", c, "@id", artikel)))
    End Sub

    <Fact>
    Public Sub Neuer_Auftrag_Weiter_fuehrt_auf_den_Auftrag_Reiter()
        ' opened for a new order (MainPage_Ressourcenmanager.Seite): Weiter on Grunddaten skips Vergabe and opens Auftrag (2)
        Dim s As New SubPage_Ressourcenmanager_Neu
        Innen(s.UC_Date).SelectedDate = #3/5/2026#
        Innen(s.cb_Empfänger).Items.Add("12") : Innen(s.cb_Empfänger).SelectedIndex = 0
        Innen(s.cb_Herausgeber).Items.Add("0815") : Innen(s.cb_Herausgeber).SelectedIndex = 0
        boolSpecialNewAuftrag = True
        Try
            Ausloesen(s, "SubPage_Ressourcenmanager_Neu.xaml", "btnWeiter", "Click")
        Finally
            boolSpecialNewAuftrag = False
        End Try
        Assert.Equal(2, CInt(s.MTC.SelectedIndex))
    End Sub

    <Fact>
    Public Sub Geloeschte_Buchung_laesst_die_Felder_leer()
        Dim c = NeuerMandant()
        Mod_Ressourcenmanager_Funktionen.intYear = CInt(lngActYear)
        Dim p As New MainPage_Ressourcenmanager
        XamlStandIn.Load(p, "MainPage_Ressourcenmanager.xaml")
        Rufe(p, "Grid_Page_Initialized", p, EventArgs.Empty)
        ' the booking to be shown was deleted meanwhile, so its ID matches no row
        Dim weg = Zeile("dbo.tblfreieLagerausgabe", "ClientID", c, "Year", lngActYear, "Datum", #3/1/2026#, "Material", "Sand", "Menge", 1.0, "Herausgeber", "0815")
        Wert("DELETE FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @id", "@id", weg)
        strFreieLagerID = CStr(weg)
        Rufe(p, "FillFields")
        Assert.Equal("", Innen(p.tb_Menge).Text)
    End Sub
End Class
