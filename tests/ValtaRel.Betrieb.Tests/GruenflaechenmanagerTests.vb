' Grünflächenmanager (82), with the statements its page sends (read from the page's file): the objects kept on a road
' section, their care passes (the "Pflegegänge verwalten" dialog of Mod_PageSettings), and per object and pass the
' planned against the done quantity with the section's geography.
Imports System.IO
Imports System.Text.RegularExpressions

<Collection("Betrieb")>
Public Class GruenflaechenmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    Private Const Seite As String = "MainPage_Gr_nfl_chenmanager.xaml.vb"

    ''' <summary>A lawn of 400 m² on the client's section "Park" (a polygon), kept by the performance area 310.</summary>
    Private Function Bestand(c As Long) As (Abschnitt As Long, Bestand As Long)
        Dim nk = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "Park")
        Wert("UPDATE dbo.[tbl NK Abschnitte] SET NKGeography = geography::STGeomFromText('POLYGON((13.40 52.50, 13.41 52.50, 13.41 52.51, 13.40 52.50))', 4326) WHERE NKAbschnittID = @p", "@p", nk)
        Zeile("dbo.tblBauwerke", "ClientID", c, "Bauwerk", "Rasen", "Einheit", "m²")
        Return (nk, Zeile("dbo.tblBestand", "ClientID", c, "Abschnitt", "Park", "Bauwerk", "Rasen", "Größe/Menge", 400))
    End Function

    <Fact>
    Public Sub Gruenflaechen_Soll_Ist_Bestaende_Pflegegaenge()
        Dim c = NeuerMandant()
        Dim b = Bestand(c)
        Zeile("dbo.[tbl Leistungsbereiche]", "ProbNr", 310, "ClientID", c, "Year", lngActYear, "Leistungsbereich", "Rasenpflege", "Tätigkeit", "Mähen")
        Dim Pflegegang = Zeile("dbo.tblLeistungPflegegang", "ClientID", c, "Year", lngActYear, "ProbNr", 310, "Sorting", 1, "Description", "Frühjahr")
        ' the dialog's new row (its DicTableFields) and its grid: the columns it lists are the table's
        Using conn = Verbindung()
            SQL.InsertInto("tblBestandsPflege", New Dictionary(Of String, String) From {{"LeistungPflegegangID", Pflegegang}, {"BestPflMenge", "400"},
                           {"AnzDurchgang", "2"}, {"BestandsNr", b.Bestand}, {"Year", lngActYear}}, conn)
        End Using
        Dim Dialog = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mod_PageSettings.vb"))
        Dialog = Dialog.Substring(Dialog.IndexOf("Case ""dynamic_pflegegänge"""))
        Dim Pflege = Abfrage(Anweisung("Mod_PageSettings.vb", "FROM tblBestandsPflege", b.Bestand))
        For Each m As Match In Regex.Matches(Dialog.Substring(0, Dialog.IndexOf("DicTableFields")), """[^""|]+\|(\w+)\|\d+\|")
            Assert.Contains(m.Groups(1).Value, Pflege.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName))
        Next
        Assert.Equal(800.0, CDbl(Pflege.Rows(0)("GesamtMenge")))
        ' one day report of area 310 on the section: one pass of the two done
        Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "ProbNr", 310, "NKAbschnittID", b.Abschnitt, "Datum", #5/4/2026#)

        ' the page's map list (LoadIDs), its geography read as text (this project has no SqlGeography)
        Dim Ids = Abfrage(Anweisung(Seite, "NKGeography.MakeValid() AS NKGeography").Replace("NKGeography.MakeValid() AS NKGeography", "NKGeography.MakeValid().STAsText() AS NKGeography"), "@ClientID", c)
        Assert.StartsWith("POLYGON", CStr(Ids.Rows.Cast(Of DataRow).Single()("NKGeography")))
        Dim RNr = Ids.Rows(0)("RNr")
        Dim Info = Abfrage(Anweisung(Seite, "SELECT Abschnitt,SollMenge,Menge"), "@ID", RNr).Rows(0)
        Assert.Equal({"Park", "800", "400", "Rasen", "m²", "Mähen", "310"}, {"Abschnitt", "SollMenge", "Menge", "Bauwerk", "Einheit", "Tätigkeit", "ProbNr"}.Select(Function(n) CStr(Info(n))))
        Assert.Equal("2", Left(Info("Sort"), 1))
        ' the tab Bestände: the section of the row, its objects with their passes
        Assert.Equal(b.Abschnitt, CLng(Wert(Anweisung(Seite, "SELECT NKAbschnittID FROM vw_GruenflaechenManagement_Soll_Ist"), "@ClientID", c, "@RNr", RNr)))
        Dim Best = Abfrage(Anweisung(Seite, "SELECT tblBestand.Bauwerk"), "@ClientID", c, "@NKAbschnittID", b.Abschnitt).Rows(0)
        Assert.Equal({"Rasen", "400", "m²", CStr(b.Bestand)}, Enumerable.Range(0, 4).Select(Function(k) CStr(Best(k))))
        Assert.Equal("310 Rasenpflege", Wert(Anweisung(Seite, "SELECT vw_Leistungsbereiche.Kombo, tblBestandsPflege"), "@BestandsNr", b.Bestand))
    End Sub
End Class
