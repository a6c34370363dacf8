' Aufmaßübersicht (185) through the page's own export (MainPage_Aufma__bersicht.xaml.vb compiled here, Excel
' through the stubs/Excel stand-in): one order's day report with a device, a person and a material gives the
' grid's lines (vw_LVKosten_Wasser_Brandenburg, grid 47) and fills the shipped WW_Brandenb_Abrechnung.xltx.
Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' Runs in the "Betrieb" collection, so it shares the one SQL Server fixture and the page globals
''' that BetriebTest sets in its constructor.
''' </summary>
<Collection("Betrieb")>
Public Class AufmassTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>An order with a day report on 2 March: the flushing vehicle 4 h, a person of "Fachbereich 1"
    ''' 8 h (rate 48.50), 10 m of pipe at 12.50; the vehicle's price 95 is not yet its group's rate.</summary>
    Private Function Tagesbericht(c As Long) As Long
        ' The cost centre code "KS-" plus the client number comes back in column B of the
        ' "Rechnungen" sheet.
        Dim ks = Zeile("dbo.tblVerwKostenstelle", "ClientID", c, "Year", lngActYear, "VerwKostenstCode", "KS-" & c)
        Dim a = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Year", lngActYear, "FreiAuftNr", "LV-01", "Ortsbeschr", "Am Graben", "VerwKostenstID", ks)
        ' The group rate starts at 0, so a 95 found there after the export was written by the
        ' export itself.
        Dim gg = Zeile("dbo.tblGerätegruppe", "ClientID", c, "GerätegruppeEinsatzart", "Spülfahrzeug", "GeraeteGruppenEuro", 0D)
        Zeile("dbo.tblFahrzeugeundGeräte", "ClientID", c, "Year", lngActYear, "Kennzeichen", "BRB-" & c, "GeräteGrID", gg, "Preis", 95D)
        Dim fb = Zeile("dbo.tblVerwFachbereiche", "ClientID", c, "VerwFachberCode", "Fachbereich 1")
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "A" & c, "ClientID", c, "Year", lngActYear, "VerwFachberID", fb, "Euro", 48.5D)
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Rohr DN150", "Einheit", "m")
        Dim blatt = Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear, "AuftrErinnID", a, "Datum", #3/2/2026#, "Bemerkung", "Spülung")
        ' The totals on the day report are the rates times the hours or quantity: vehicle 4 × 95 =
        ' 380, person 8 × 48.50 = 388, pipe 10 × 12.50 = 125.
        Zeile("dbo.[tbl Nachk Geräte]", "Blatt Nr", blatt, "Kennzeichen", "BRB-" & c, "Stunden", 4.0, "Gesamt", 380D)
        Zeile("dbo.[tbl Nachk Personal]", "Blatt Nr", blatt, "Name", "A" & c, "Std", 8.0, "GesamtPersonal", 388D)
        Zeile("dbo.[tbl Nachk Material]", "Blatt Nr", blatt, "Material", "Rohr DN150", "Menge", 10.0, "Euro", 12.5D, "GesamtMaterial", 125D)
        Return a
    End Function

    <Fact>
    Public Sub Grid_zeigt_Geraet_Personal_und_Material_des_Tagesberichts()
        ' NeuerMandant also makes the new number lngActClientID, so the page and the grid
        ' statement work on this client's rows.
        Dim a = Tagesbericht(NeuerMandant())
        Dim dt = Abfrage(GridSource(47, 185))
        ' The three lines must come back in this order, so Rows(1) is the material line.
        Assert.Equal({"Fachbereich 1", "Rohr DN150", "Spülfahrzeug"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("LVPosition_B"))).ToArray)
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(a, CLng(r("AuftragserinnID"))))
        Assert.Equal("Sonst. Kosten", CStr(dt.Rows(1)("Abrechnungsgrundlage")))
        Assert.Equal("m", CStr(dt.Rows(1)("Einheit")))
    End Sub

    <Fact>
    Public Sub Abrechnung_fuellt_die_Vorlage()
        Dim c = NeuerMandant()
        Dim a = Tagesbericht(c)
        ' The page joins the template name straight onto this path, so it must end with a
        ' separator.
        strActTemplatepath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Vorlagen") & Path.DirectorySeparatorChar
        ' The client number in the folder name keeps each run's output apart.
        Dim ordner = Path.Combine(Path.GetTempPath(), "aufmass" & c)
        Directory.CreateDirectory(ordner)
        Dim ziel = Path.Combine(ordner, "WW_Brandenburg_Abrechnung.xlsx")

        Dim p As New MainPage_Aufmassübersicht
        p.XlsWW_Brandenburg_LVAuswertung(strActTemplatepath & "WW_Brandenb_Abrechnung.xltx", #3/2/2026#, #3/2/2026#, ziel, ordner)

        Assert.Empty(lstMessages)
        ' The export has copied the vehicle's price 95 into its device group's rate.
        Assert.Equal(95D, CDec(Wert("SELECT GeraeteGruppenEuro FROM dbo.tblGerätegruppe WHERE ClientID = @c", "@c", c)))
        Using wb As New XLWorkbook(ziel)
            Dim v = wb.Worksheet("Verrechnungssätze")
            Assert.Equal(95.0, v.Cell("F3").GetDouble())
            Assert.Equal(0.0, v.Cell("F4").GetDouble())
            ' Rows 3 to 7 of column C are searched, with empty cells read as 0, because the
            ' person's rate may land in any of them.
            Assert.Contains(48.5, Enumerable.Range(3, 5).Select(Function(z) If(v.Cell(z, 3).IsEmpty, 0.0, v.Cell(z, 3).GetDouble())))
            Dim r = wb.Worksheet("Rechnungen")
            Assert.Equal({"Fachbereich 1", "Rohr DN150", "Spülfahrzeug"}, {r.Cell("D3").GetText(), r.Cell("D4").GetText(), r.Cell("D5").GetText()})
            Assert.Equal(CDbl(a), r.Cell("A3").GetDouble())
            Assert.Equal("KS-" & c, r.Cell("B3").GetText())
            ' Only three lines are written, so row 6 stays empty.
            Assert.True(r.Cell("A6").IsEmpty)
            ' The month is written as a German abbreviation, since the constructor sets the
            ' culture to de-DE.
            Assert.Equal("Mär", r.Cell("P3").GetText())
            Assert.Equal("IFERROR(VLOOKUP(J5,'Nicht Löschen'!$I:$J,2,FALSE),""-"")", r.Cell("M5").FormulaA1)
            ' O4 multiplies the quantity by M4 when the lookup finds a rate, and otherwise by N4:
            ' 10 × 12.50 = 125.
            Assert.Equal("ROUND(IF(M4=""-"",L4*N4,L4*M4),2)", r.Cell("O4").FormulaA1)
            ' worked out by ClosedXML from the template's lookup sheet and the rates written
            Assert.Equal({388.0, 125.0, 380.0}, {r.Cell("O3").Value.GetNumber(), r.Cell("O4").Value.GetNumber(), r.Cell("O5").Value.GetNumber()})
        End Using
        ' Deletes the folder and the written workbook.
        Directory.Delete(ordner, True)
    End Sub
End Class
