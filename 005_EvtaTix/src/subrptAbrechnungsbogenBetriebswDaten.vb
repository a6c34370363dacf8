Imports DevExpress.XtraReports.UI

''' <summary>
''' Kosten des Fahrzeugs je Kategorie der Fahrzeugbuchungen.
''' </summary>
Public Class subrptAbrechnungsbogenBetriebswDaten
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents XrTableKopf As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowKopf As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableDaten As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowDaten As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrLabelSummeText As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelSumme As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Hidden and never requested; the FilterString set in InitializeComponent keeps only rows
    ''' whose FUGID equals this value, so callers set it before the report runs.
    ''' </summary>
    Friend WithEvents pFuGID As DevExpress.XtraReports.Parameters.Parameter

    ''' <summary>
    ''' InitializeComponent must run first because it creates SqlDataSource1; only then can the loop
    ''' find it and replace its designer connection name with the shared report connection.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ' ds is typed Object, so these member calls bind at run time; the TypeOf check
                ' above keeps them to SqlDataSource instances. Queries get 600 seconds.
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.XrTableKopf = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowKopf = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableDaten = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowDaten = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLabelSummeText = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelSumme = New DevExpress.XtraReports.UI.XRLabel()
        Me.pFuGID = New DevExpress.XtraReports.Parameters.Parameter()
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = "SELECT FUGID, Kategorie, Einheit, SUM(Menge) AS Menge, SUM(BruttoKosten) AS BruttoKosten" & vbCrLf &
            "FROM dbo.vw_FahrzeugreparaturenDetail" & vbCrLf &
            "GROUP BY FUGID, Kategorie, Einheit" & vbCrLf &
            "ORDER BY Kategorie"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        '
        'pFuGID
        '
        Me.pFuGID.Name = "pFuGID"
        Me.pFuGID.Description = "pFuGID"
        Me.pFuGID.Type = GetType(Integer)
        Me.pFuGID.Visible = False
        '
        'Kopf- und Datenzeile
        '
        Dim zelleKopf1 = NeueZelle(Nothing, "XrTableCellKopf1", "Kategorie")
        zelleKopf1.Weight = 3.0
        Dim zelleDaten1 = NeueZelle(Nothing, "XrTableCellDaten1")
        zelleDaten1.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Kategorie]"))
        zelleDaten1.Weight = 3.0
        Dim zelleKopf2 = NeueZelle(Nothing, "XrTableCellKopf2", "Menge")
        zelleKopf2.Weight = 1.0
        Dim zelleDaten2 = NeueZelle(Nothing, "XrTableCellDaten2")
        zelleDaten2.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "CONCAT([Menge], ' ', [Einheit])"))
        zelleDaten2.Weight = 1.0
        Dim zelleKopf3 = NeueZelle(Nothing, "XrTableCellKopf3", "Kosten")
        zelleKopf3.Weight = 1.0
        Dim zelleDaten3 = NeueZelle(Nothing, "XrTableCellDaten3")
        zelleDaten3.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[BruttoKosten]"))
        zelleDaten3.Weight = 1.0
        zelleDaten3.TextFormatString = "{0:c2}"
        NeueTabelle(Me.XrTableKopf, "XrTableKopf", Me.XrTableRowKopf, "XrTableRowKopf", New XRTableCell() {zelleKopf1, zelleKopf2, zelleKopf3}, 0.0!, 6.0!, 170.0!)
        Me.XrTableKopf.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        NeueTabelle(Me.XrTableDaten, "XrTableDaten", Me.XrTableRowDaten, "XrTableRowDaten", New XRTableCell() {zelleDaten1, zelleDaten2, zelleDaten3}, 0.0!, 0.0!, 170.0!)
        Me.XrTableDaten.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Dim lblTitel As New XRLabel()
        NeuesLabel(lblTitel, "lblTitel", "Betriebswirtschaftliche Daten", 0.0!, 0.0!, 170.0!, 6.0!, 9.0!, True)
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.Dpi = LayoutDpi
        Me.ReportHeader.HeightF = 11.0!
        Me.ReportHeader.Controls.AddRange(New XRControl() {lblTitel, Me.XrTableKopf})
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 5.0!
        Me.Detail.Controls.Add(Me.XrTableDaten)
        NeuesLabel(Me.XrLabelSummeText, "XrLabelSummeText", "Gesamtkosten", 0.0!, 1.0!, 130.0!, 5.0!, 8.0!, True)
        NeuesLabel(Me.XrLabelSumme, "XrLabelSumme", "", 130.0!, 1.0!, 40.0!, 5.0!, 8.0!, True)
        Me.XrLabelSumme.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "sumSum([BruttoKosten])"))
        Me.XrLabelSumme.Summary = New XRSummary() With {.Running = SummaryRunning.Report}
        Me.XrLabelSumme.TextFormatString = "{0:c2}"
        Me.XrLabelSumme.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.Dpi = LayoutDpi
        Me.ReportFooter.HeightF = 7.0!
        Me.ReportFooter.Controls.AddRange(New XRControl() {Me.XrLabelSummeText, Me.XrLabelSumme})
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 0.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Dpi = LayoutDpi
        Me.BottomMargin.HeightF = 0.0!
        '
        'subrptAbrechnungsbogenBetriebswDaten
        '
        Me.Bands.AddRange(New Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.ReportFooter})
        Me.ComponentStorage.Add(Me.SqlDataSource1)
        Me.DataSource = Me.SqlDataSource1
        Me.DataMember = "Query"
        Me.Dpi = LayoutDpi
        Me.FilterString = "[FUGID] = ?pFuGID"
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageWidthF = 170.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.pFuGID})
        Me.RequestParameters = False
        Me.Version = "25.1"
    End Sub

End Class
