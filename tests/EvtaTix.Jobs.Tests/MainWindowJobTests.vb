Imports System.IO

' 005's window jobs through its own LoadReport: a report registered for direct PDF goes to the Desktop as PDF, and the
' e-invoice call (999) exports each open job of the user as PDF beside its XML.
Public Class MainWindowJobTests
    Inherits Berichtstest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ' 126: the order sheet of the order in the open arguments, written to the Desktop, opened, and the program ends.
    <Fact>
    Public Sub Auftrag_126_geht_direkt_als_PDF_auf_den_Desktop()
        Auftrag(4711, 0, "Schlagloch Hauptstraße", "A-17")
        Functions.lngDBObjectID = 126
        Functions.strOpenArgs = "4711"
        Functions.strPARReport = "Auftrag"
        Dim fenster As New MainWindow

        fenster.LoadReport()

        Dim strPdf = Path.Combine(Ordner, "Auftrag_Auftrag_4711_" & Date.Now.ToString("yyyy-MM-dd") & ".pdf")
        Assert.Empty(Meldungen.Texte)
        Assert.Equal({strPdf}, Process.Geoeffnet)
        Assert.Equal(0, Environment.Beendet)
        Assert.True(fenster.Versteckt)
        Assert.Null(fenster.documentPreview1.DocumentSource)
        Dim strText = PdfText(strPdf)
        Assert.Contains("Schlagloch Hauptstraße", strText)
        Assert.Contains("A-17", strText)
        Assert.Contains("119", strText)            ' 100 net + 19 % VAT
        Assert.Contains("Schlagloch Hauptstraße", strText.Split(vbFormFeed).First(Function(s) s.Contains("Auftrag Nr. 4711")))   ' the heading on its order's page
    End Sub

    ' 999 with open jobs in OutputMode 2: each job's invoice as PDF in Desktop\E-Rechnungen_<time>, its XML beside it,
    ' OutputPath and JobStatus 1 written back; the folder is opened and the program ends.
    <Fact>
    Public Sub Rechnung_999_E_Rechnungen_als_PDF_mit_XML()
        Auftrag(4731, 0, "Gehweg reinigen", "A-31")
        Dim strXml = Path.Combine(Ordner, "re.xml")
        File.WriteAllText(strXml, "<Invoice><ID>RE-2026-001</ID></Invoice>")
        Dim lngJob = CLng(Sql("INSERT INTO dbo.Reporting_InvoiceReportJob (CreatedByUserId, ClientID, OutputMode, InvoiceNumber, OrderNumber, KundeKomplettName, CustomerNameSnapshot, OrderListSnapshot, BillingMode, TableSubreportMode, InvoiceReportProfileId, EInvoiceXmlPath, PeriodFrom, PeriodTo) VALUES (7, 5, 2, 'RE-2026-001', 'A-31', 'Stadtwerke Muster', 'Stadtwerke Muster', '4731', 0, 0, 1, @p0, @p1, @p2); SELECT SCOPE_IDENTITY()",
            strXml, New Date(2026, 3, 1), New Date(2026, 3, 31)))
        Sql("INSERT INTO dbo.Reporting_InvoiceReportFieldCaption (ReportProfileId, FieldType, Caption) VALUES (1, 1, 'Rechnungsnummer')")
        Functions.lngDBObjectID = 999

        Call New MainWindow().LoadReport()

        Dim strPdf = CStr(Sql("SELECT OutputPath FROM dbo.Reporting_InvoiceReportJob WHERE Id = @p0 AND JobStatus = 1 AND ErrorMessage IS NULL", lngJob))
        Assert.Empty(Meldungen.Texte)
        Assert.Equal("RE-2026-001_Stadtwerke_Muster.pdf", Path.GetFileName(strPdf))
        Assert.Equal({Path.GetDirectoryName(strPdf)}, Process.Geoeffnet)
        Assert.StartsWith(Path.Combine(Ordner, "E-Rechnungen_"), strPdf)
        Assert.Equal(File.ReadAllText(strXml), File.ReadAllText(Path.ChangeExtension(strPdf, ".xml")))
        Assert.Equal(0, Environment.Beendet)
        Dim strText = PdfText(strPdf)
        Assert.Contains("Stadtwerke Muster", strText)
        Assert.Contains("Rechnung Nr. RE-2026-001", strText)
        Assert.Contains("01.03.2026 - 31.03.2026", strText)      ' the job's period
        Assert.Contains("4 Std", strText)           ' the order's booked hours in the table subreport
    End Sub

End Class
