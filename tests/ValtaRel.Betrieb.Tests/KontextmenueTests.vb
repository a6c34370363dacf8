' The grids' context menus as UC_Flexi builds them from the shipped Base.db (tblFlexiContextMenu, CreateContextMenu)
' for the open page, and an entry of each clicked (CtmMain_OpenContext calling ClsDynamicContextMenu): Tourenzuweisung
' copies its selected stretch, the Aufmaßübersicht writes its workbook, Prüftermine marks a date done and writes the next;
' "Datensatz löschen" deletes the selected record of Leistungserfassung, Bestandszuweisung and Tourenzuweisung.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class KontextmenueTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>The headers of the menu's entries, a submenu's after its parent's with a leading ">".</summary>
    Private Shared Function Eintraege(m As ItemsControl, Optional Ebene As String = "") As IEnumerable(Of String)
        Return m.Items.OfType(Of MenuItem).SelectMany(Function(i) {Ebene & CStr(i.Header)}.Concat(Eintraege(i, Ebene & ">")))
    End Function

    ''' <summary>Builds the grid's menu and clicks the entry at the end of the headers' path.</summary>
    Private Shared Function Menue(Grid As UC_Flexi, ParamArray Klick() As String) As IEnumerable(Of String)
        Rufe(Grid, "CreateContextMenu")
        Dim m As ItemsControl = Grid.DGMain.ContextMenu
        Dim Liste = Eintraege(m).ToList
        For Each h In Klick
            m = m.Items.OfType(Of MenuItem).First(Function(i) CStr(i.Header) = h)
        Next
        If Klick.Length > 0 Then Rufe(Grid, "CtmMain_OpenContext", m, New RoutedEventArgs)
        Return Liste
    End Function

    Private Shared ReadOnly Allgemein As String() = {"Alle Datensätze markieren", "Zur Merkliste hinzufügen", "Nach Excel exportieren", "Spalteneinstellungen"}

    <Fact>
    Public Sub Tourenzuweisung_kopiert_die_Strecke()
        Dim c = NeuerMandant()
        Dim t = Zeile("dbo.tblWDTouren", "ClientID", c, "TourNr", 1, "TourName", "Nord")
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "K12")
        Zeile("dbo.tblWDTourenStrecken", "ClientID", c, "TourID", t, "Abschnitt", "K12", "Menge", 3.5, "Einheit", "km", "Sorting", 1)
        Dim p As New MainPage_Tourenzuweisung

        Assert.Equal({"Datensatz kopieren", "Datensatz löschen", "Tourreihenfolge"}.Concat(Allgemein), Menue(p.UC_Flexi, "Datensatz kopieren"))
        Assert.True(p.MainPagePropertys.boolNew AndAlso p.MainPagePropertys.boolCopy)
        Assert.Equal({"Nord", "K12", "3,5", "km"}, {Innen(p.UC_TourID).Text, Innen(p.UC_Abschnitt).Text, Innen(p.UC_Menge).Text, Innen(p.UC_Einheit).Text})
    End Sub

    ''' <summary>
    ''' "Datensatz löschen" (DeleteDGRow, the page's DeleteFlexiRow) removes the record selected in the grid (not its
    ''' first) from the page's own table and leaves the other record and the note of the same number; Unfalldokumentation's
    ''' orders have no such entry.
    ''' </summary>
    <Fact>
    Public Sub Datensatz_loeschen_loescht_den_Datensatz_nicht_die_Notiz()
        Dim c = NeuerMandant()
        Dim Anzahl = Function(Tabelle As String, IDFeld As String, ID As Long) CInt(Wert("SELECT COUNT(*) FROM " & Tabelle & " WHERE " & IDFeld & " = @id", "@id", ID))
        Dim Loeschen = Sub(Grid As UC_Flexi, Tabelle As String, IDFeld As String, IDs As Long())
                           Dim weg = IDs.First(Function(id) CStr(Grid.DGMain.Items(0)(0)) <> CStr(id))
                           Grid.SetFocusonID(weg)
                           Assert.Contains("Datensatz löschen", Menue(Grid, "Datensatz löschen"))
                           Assert.Equal(IDs.Select(Function(id) If(id = weg, 0, 1)), IDs.Select(Function(id) Anzahl(Tabelle, IDFeld, id)))
                           Assert.Equal(1, Anzahl("dbo.tblObjectNotes", "ObjectNotesID", weg))
                       End Sub
        Dim Blatt = Function() Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "Datum", #3/2/2026#)
        Dim Bestand = Function() Zeile("dbo.tblBestand", "ClientID", c, "Abschnitt", "Park", "Bauwerk", "Rasen")
        Dim t = Zeile("dbo.tblWDTouren", "ClientID", c, "TourNr", 1, "TourName", "Nord")
        Dim Strecke = Function() Zeile("dbo.tblWDTourenStrecken", "ClientID", c, "TourID", t, "Abschnitt", "K12")
        Dim blaetter = {Blatt(), Blatt()}, b = {Bestand(), Bestand()}, s = {Strecke(), Strecke()}
        ' a note of each record's number
        For Each id In blaetter.Concat(b).Concat(s).Distinct
            Wert("SET IDENTITY_INSERT dbo.tblObjectNotes ON; INSERT INTO dbo.tblObjectNotes (ObjectNotesID, ClientID) VALUES (@id, @c); SET IDENTITY_INSERT dbo.tblObjectNotes OFF", "@id", id, "@c", c)
        Next
        Loeschen(Seite(Of MainPage_Leistungserfassung)().UC_Flexi, "dbo.[tbl Nachkalkulation]", "[Blatt Nr]", blaetter)
        Loeschen(New MainPage_Bestandszuweisung().UC_Flexi, "dbo.tblBestand", "Bestandsnr", b)
        Loeschen(New MainPage_Tourenzuweisung().UC_Flexi, "dbo.tblWDTourenStrecken", "TStreckID", s)

        Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Auffahrunfall")
        Assert.DoesNotContain("Datensatz löschen", Menue(New MainPage_Unfalldokumentation().UC_Flexi))
    End Sub

    <Fact>
    Public Sub Aufmass_schreibt_die_Arbeitsmappe()
        Dim c = NeuerMandant()
        Dim a = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Year", lngActYear, "FreiAuftNr", "LV-02")
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Kies", "Einheit", "t")
        Dim blatt = Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "AuftrErinnID", a, "Datum", #3/4/2026#)
        Zeile("dbo.[tbl Nachk Material]", "Blatt Nr", blatt, "Material", "Kies", "Menge", 2.0, "Euro", 20D, "GesamtMaterial", 40D)
        strActTemplatepath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Vorlagen") & Path.DirectorySeparatorChar
        System.Windows.Forms.OpenFileDialog.Ordner = Path.Combine(Path.GetTempPath(), "aufmass-menue" & c)
        Directory.CreateDirectory(System.Windows.Forms.OpenFileDialog.Ordner)
        Dim p As New MainPage_Aufmassübersicht
        XamlStandIn.Load(p, "MainPage_Aufma__bersicht.xaml")

        Assert.Equal({"Datensatz kopieren", "Datensatz löschen", "Aufmaß als Excel-Arbeitsmappe"}.Concat(Allgemein), Menue(p.UC_Flexi, "Aufmaß als Excel-Arbeitsmappe"))
        Dim Mappe = Directory.GetFiles(System.Windows.Forms.OpenFileDialog.Ordner, "WW_Brandenburg_Abrechnung_*.xlsx").Single()
        Using wb As New ClosedXML.Excel.XLWorkbook(Mappe)
            Assert.Equal(CDbl(a), wb.Worksheet("Rechnungen").Cell("A3").GetDouble())
            Assert.Equal("Kies", wb.Worksheet("Rechnungen").Cell("D3").GetText())
        End Using
        Directory.Delete(System.Windows.Forms.OpenFileDialog.Ordner, True)
        System.Windows.Forms.OpenFileDialog.Ordner = Nothing
    End Sub

    <Fact>
    Public Sub Prueftermin_wird_erledigt()
        Dim c = NeuerMandant()
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", lngActYear, "Kennzeichen", "B-PT 11")
        Dim hu = Zeile("dbo.[tblPrüfarten]", "ClientID", c, "Prüfart", "HU", "alle", 2)
        Dim id = Zeile("dbo.[tblFahrzeugPrüfTermine]", "ClientID", c, "Kennzeichen", "B-PT 11", "PrüfID", hu, "PrüfTermin", #3/1/2026#)
        lstInputWindow = New List(Of String) From {"4711", "2026-03-15", "", ""}
        Dim p As New MainPage_Prueftermine

        Assert.Equal({"Datensatz kopieren", "Datensatz löschen", "Prüfstatus ändern", ">Offen", ">Erledigt"}.Concat(Allgemein), Menue(p.UC_Flexi, "Prüfstatus ändern", "Erledigt"))
        Dim r = Abfrage("SELECT PrüfStatusID, ErledigtVon FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", id).Rows(0)
        Assert.Equal({"2", "4711"}, {CStr(r(0)), CStr(r(1))})
        Assert.Equal(#3/15/2028#, CDate(Wert("SELECT PrüfTermin FROM dbo.[tblFahrzeugPrüfTermine] WHERE ClientID = @c AND PrüfStatusID = 1", "@c", c)))
        lstInputWindow = Nothing
    End Sub

    ''' <summary>"In GalriTix anzeigen" (fctShowInGalriTix) for a Kataster shown in the Flexi view: the object's marker
    ''' is written under its object kind of that Kataster, the viewer (a shell script here) is started, and the Flexi
    ''' view keeps its module.</summary>
    <Fact>
    Public Sub GalriTix_aus_der_Flexi_Ansicht_eines_Katasters()
        Dim c = NeuerMandant()
        Zeile("dbo.tblFieldValue", "Group", "Baum|ObjectArt", "ClientID", c, "FieldIdentity", 3, "FieldValue", "Linde")
        Dim o = Zeile("dbo.tblObject", "ObjectKatasterID", Zeile("dbo.tblObjectKataster", "ObjectKatasterStandardID", 700, "ClientID", c), "ObjectArtID", 3)
        strActFrontendPath = Path.Combine(Path.GetTempPath(), "galritix-" & c) & Path.DirectorySeparatorChar
        Dim strExe = Path.Combine(strActFrontendPath, "Module", "GalriTix", "GalriTix.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(strExe))
        File.WriteAllText(strExe, "#!/bin/sh" & vbLf)
        Process.Start("chmod", "+x """ & strExe & """").WaitForExit()
        Dim p As New MainPage_Tourenzuweisung ' the open page, whose grid the call reads
        Dim strModul = strActModul
        strActModul = "Flexi" : strActFlexiModul = "Kataster-Baum"

        Call New ClsDynamicContextMenu().fctShowInGalriTix("Kataster-Baum," & o)
        strActModul = strModul
        Directory.Delete(strActFrontendPath, True)
        Assert.Equal("Kataster-Baum", strActFlexiModul)
        Assert.Equal("Linde", Wert("SELECT Title FROM dbo.tblGISKartenInfos WHERE ForeignKey = @o AND ClientID = @c", "@o", o, "@c", c))
    End Sub
End Class
