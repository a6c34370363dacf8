' Ressourcenmanager (1) laid out from its own MainPage_Ressourcenmanager.xaml, its buttons and search box run by the
' handlers that XAML names: Neu opens the new-booking page, whose last step (Weiter on its Ressource tab) hands the
' booking to the page, and Speichern puts it into tblfreieLagerausgabe, so that the grid (source 1) shows it.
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

    Private Shared Function Innen(Feld As UserControl) As Object
        Return CType(Feld.Content, Panel).Children(0)
    End Function

    ''' <summary>Runs the handler that the page's own XAML names for the event of the element (as WPF hooks it).</summary>
    Private Shared Sub Ausloesen(Seite As Object, Datei As String, Element As String, Ereignis As String)
        Dim x As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Dim Name = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Datei)).Descendants().
            First(Function(e) CStr(e.Attribute(x + "Name")) = Element).Attribute(Ereignis).Value
        Dim m = Seite.GetType().GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        m.Invoke(Seite, If(m.GetParameters().Length = 0, {}, {Nothing, New RoutedEventArgs}))
    End Sub

    <Fact>
    Public Sub Neu_oeffnet_die_Buchung_und_die_gespeicherte_Buchung_steht_im_Grid()
        Dim c = NeuerMandant()
        Mod_Ressourcenmanager_Funktionen.intYear = CInt(lngActYear)
        strActModul = "Ressourcenmanager"
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Streusalz", "Einheit", "t")
        Dim a = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Streuen", "AuftrUnterscheid", 1000)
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
        Innen(p.tb_Menge).Text = "2"
        Innen(p.tb_EPreis).Text = "3.5"
        Ausloesen(p, "MainPage_Ressourcenmanager.xaml", "btnSave", "Click")

        Dim dt = Abfrage(GridSource(1, 1))
        Assert.Equal(1, dt.Rows.Count)
        Dim r = dt.Rows(0)
        Assert.Equal({"Streusalz", "0815", "05.03.2026"}, {CStr(r("Ressource")), CStr(r("Herausgeber")), CStr(r("DatDate"))})
        Assert.Equal({2.0, 3.5, 12.0, CDbl(a)}, {CDbl(r("Menge")), CDbl(r("EPreis")), CDbl(r("Empfänger")), CDbl(r("AuftragsNR"))})
        Assert.Contains("Datensatz gespeichert", lstStatusInfos)
    End Sub
End Class
