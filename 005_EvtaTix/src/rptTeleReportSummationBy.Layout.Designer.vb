' Layout of rptTeleReportSummationBy: header from sqlHeader, the
' catalogue/unit header rebuilt by ReportHelpers.BuildHeader from sqlColumns, the grouped rows
' (sqlResults) and the "Gesamt" rows (sqlSummary), both numbered by BuildNumberedSelect (keyMode 1).
Partial Class rptTeleReportSummationBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer
    Friend WithEvents XrTableResults As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowResults As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableSummary As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowSummary As DevExpress.XtraReports.UI.XRTableRow

    ' Anzahl der Kennzahl-Spalten (Einheiten-Zeile, Ergebnis- und Summenzeile)
    Private Const intSpalten As Integer = 9

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery2 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery3 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery4 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine3 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblUnterschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblDatumFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.txtFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSeiteFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.DetailReportColumns = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail2 = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableGroups = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTable4 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow4 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableResults = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowResults = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableSummary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowSummary = New DevExpress.XtraReports.UI.XRTableRow()
        '
        'SqlDataSource1: die Abfragen werden in DataSourceDemanded auf die Tabellen des Benutzers gesetzt
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "sqlHeader"
        CustomSqlQuery1.Sql = "SELECT * FROM " & strTableName1 & ";"
        CustomSqlQuery2.Name = "sqlColumns"
        CustomSqlQuery2.Sql = "SELECT * FROM " & strTableName2 & ";"
        CustomSqlQuery3.Name = "sqlResults"
        CustomSqlQuery3.Sql = "SELECT * FROM " & strTableName3 & ";"
        CustomSqlQuery4.Name = "sqlSummary"
        CustomSqlQuery4.Sql = "SELECT * FROM " & strTableName3 & ";"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1, CustomSqlQuery2, CustomSqlQuery3, CustomSqlQuery4})
        '
        'TopMargin / BottomMargin
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 8.2!
        NeuerSeitenfuss(Me.BottomMargin, Me.lblDatumFußzeile, Me.txtFußzeile, Me.lblSeiteFußzeile)
        '
        'Detail: Kopf aus sqlHeader
        '
        NeuesLabel(Me.lblÜberschrift, "lblÜberschrift", "Summenauswertung", 0.0!, 0.0!, LayoutBreite, 8.0!, 14.0!, True)
        NeueTabelle(Me.XrTable1, "XrTable1", Me.XrTableRow1, "XrTableRow1", New DevExpress.XtraReports.UI.XRTableCell() {
            NeueZelle(Me.XrTableCell1, "XrTableCell1", "Datum:"),
            NeueZelle(Me.XrTableCell2, "XrTableCell2", "", "startDatum"),
            NeueZelle(Me.XrTableCell3, "XrTableCell3", "")}, 0.0!, 10.0!)
        NeueTabelle(Me.XrTable2, "XrTable2", Me.XrTableRow2, "XrTableRow2", New DevExpress.XtraReports.UI.XRTableCell() {
            NeueZelle(Me.XrTableCell5, "XrTableCell5", "Stelle:"),
            NeueZelle(Me.XrTableCell6, "XrTableCell6", "", "Stelle"),
            NeueZelle(Me.XrTableCell7, "XrTableCell7", "Produkte:"),
            NeueZelle(Me.XrTableCell4, "XrTableCell4", "", "Produkte"),
            NeueZelle(Me.XrTableCell8, "XrTableCell8", "")}, 0.0!, 15.0!)
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 22.0!
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblÜberschrift, Me.XrTable1, Me.XrTable2})
        '
        'DetailReportColumns: Kopf (Kataloge/Einheiten) und gruppierte Zeilen aus sqlResults
        '
        NeuesLabel(Me.XrLabel3, "XrLabel3", "Gruppierung", 0.0!, 0.0!, LayoutBreite, 6.0!, 9.0!, True)
        NeueTabelle(Me.XrTableGroups, "XrTableGroups", Me.XrTableRow3, "XrTableRow3", New DevExpress.XtraReports.UI.XRTableCell() {
            NeueZelle(Me.XrTableCell9, "XrTableCell9")}, 0.0!, 7.5!)
        Dim zellenEinheiten As New List(Of DevExpress.XtraReports.UI.XRTableCell) From {
            NeueZelle(Me.XrTableCell34, "XrTableCell34"), NeueZelle(Me.XrTableCell35, "XrTableCell35"),
            NeueZelle(Me.XrTableCell36, "XrTableCell36"), NeueZelle(Me.XrTableCell37, "XrTableCell37"),
            NeueZelle(Me.XrTableCell104, "XrTableCell104"), NeueZelle(Me.XrTableCell105, "XrTableCell105"),
            NeueZelle(Me.XrTableCell106, "XrTableCell106"), NeueZelle(Me.XrTableCell107, "XrTableCell107"),
            NeueZelle(Me.XrTableCell108, "XrTableCell108")}
        NeueTabelle(Me.XrTable4, "XrTable4", Me.XrTableRow4, "XrTableRow4", zellenEinheiten.ToArray, 0.0!, 12.5!)
        Me.XrTable4.BackColor = HeaderFarbe
        Me.XrTable4.ForeColor = Color.White
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.Dpi = LayoutDpi
        Me.GroupHeaderBand1.HeightF = 17.5!
        Me.GroupHeaderBand1.RepeatEveryPage = True
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3, Me.XrTableGroups, Me.XrTable4})
        NeueTabelle(Me.XrTableResults, "XrTableResults", Me.XrTableRowResults, "XrTableRowResults", NummerierteZellen("XrTableCellResult", 1, intSpalten), 0.0!, 0.0!)
        Me.Detail2.Name = "Detail2"
        Me.Detail2.Dpi = LayoutDpi
        Me.Detail2.HeightF = 5.0!
        Me.Detail2.Controls.Add(Me.XrTableResults)
        Me.DetailReportColumns.Name = "DetailReportColumns"
        Me.DetailReportColumns.Dpi = LayoutDpi
        Me.DetailReportColumns.DataSource = Me.SqlDataSource1
        Me.DetailReportColumns.DataMember = "sqlResults"
        Me.DetailReportColumns.Level = 0
        Me.DetailReportColumns.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderBand1, Me.Detail2})
        '
        'DetailReport: Summenzeilen ("Gesamt …") aus sqlSummary
        '
        NeueTabelle(Me.XrTableSummary, "XrTableSummary", Me.XrTableRowSummary, "XrTableRowSummary", NummerierteZellen("XrTableCellSummary", 1, intSpalten), 0.0!, 0.0!)
        Me.XrTableSummary.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Detail1.Name = "Detail1"
        Me.Detail1.Dpi = LayoutDpi
        Me.Detail1.HeightF = 5.0!
        Me.Detail1.Controls.Add(Me.XrTableSummary)
        Me.DetailReport.Name = "DetailReport"
        Me.DetailReport.Dpi = LayoutDpi
        Me.DetailReport.DataSource = Me.SqlDataSource1
        Me.DetailReport.DataMember = "sqlSummary"
        Me.DetailReport.Level = 1
        Me.DetailReport.Bands.Add(Me.Detail1)
        '
        'ReportFooter: Unterschriften
        '
        NeuesLabel(Me.XrLabel1, "XrLabel1", "Ort, Datum", 0.0!, 21.0!, 80.0!, 5.0!, 8.0!)
        NeuesLabel(Me.XrLabel2, "XrLabel2", "Unterschrift Fahrer", 100.0!, 21.0!, 80.0!, 5.0!, 8.0!)
        NeuesLabel(Me.lblUnterschrift, "lblUnterschrift", "Unterschrift Auftraggeber", 200.0!, 21.0!, 80.0!, 5.0!, 8.0!)
        For Each linie In {(Me.XrLine1, "XrLine1", 0.0!), (Me.XrLine2, "XrLine2", 100.0!), (Me.XrLine3, "XrLine3", 200.0!)}
            linie.Item1.Name = linie.Item2
            linie.Item1.Dpi = LayoutDpi
            linie.Item1.LocationFloat = New DevExpress.Utils.PointFloat(linie.Item3, 18.0!)
            linie.Item1.SizeF = New SizeF(80.0!, 2.0!)
        Next
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.Dpi = LayoutDpi
        Me.ReportFooter.HeightF = 28.0!
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.XrLine2, Me.XrLine3, Me.XrLabel1, Me.XrLabel2, Me.lblUnterschrift})
        '
        'rptTeleReportSummationBy
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.DetailReportColumns, Me.DetailReport, Me.ReportFooter})
        SeiteEinrichten(Me, Me.SqlDataSource1, "sqlHeader")
    End Sub

End Class
