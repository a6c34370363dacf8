Imports DevExpress.XtraReports.UI

''' <summary>
''' Rechnungstabelle "Einzelpositionen pro Personal" (je Tätigkeitsgruppe mit Datum).
''' </summary>
Public Class subrptInvoiceDetailsByProbNrWithDate
    Inherits DevExpress.XtraReports.UI.XtraReport
    Implements IInvoiceBruttoProvider

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    ''' <summary>
    ''' Holds one row per activity group, date, name, unit, discounted unit price and VAT rate, with
    ''' Std and RabGesamtPreis summed within that row's group and sorted by group, date and name.
    ''' </summary>
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents XrTableKopf As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowKopf As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableDaten As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowDaten As DevExpress.XtraReports.UI.XRTableRow
    ''' <summary>
    ''' Groups detail rows by ActivityGroupName in ascending order, which agrees with the query's
    ''' ORDER BY on the same column.
    ''' </summary>
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabelGruppe As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents lblNettopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelNetto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblMwSt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelMwSt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBruttopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelBrutto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents InvoiceReportJobId As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents VehicleDisplayMode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PersonnelDisplayMode As DevExpress.XtraReports.Parameters.Parameter

    ''' <summary>
    ''' Carries the report-wide gross total out to a listener; with a footer net of 200.00 and
    ''' AuftrMwSt 19 it carries 238.00.
    ''' </summary>
    Public Event BruttoCalculated(brutto As Decimal) Implements IInvoiceBruttoProvider.BruttoCalculated

    Public Sub New()
        InitializeComponent()

        ' Replaces the designer connection on the SQL source with the shared report connection and
        ' allows commands up to 600 seconds.
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    ''' <summary>
    ''' Brutto = Netto * (1 + AuftrMwSt / 100); ohne Zeilen wird 0 gemeldet.
    ''' </summary>
    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoValue As Decimal = 0
        ' A Nothing or DBNull summary falls back to 0, so the event is raised with a number
        ' whenever the handler runs.
        If e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then bruttoValue = Convert.ToDecimal(e.Value)
        RaiseEvent BruttoCalculated(bruttoValue)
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
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabelGruppe = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.lblNettopreis = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelNetto = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblMwSt = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelMwSt = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBruttopreis = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelBrutto = New DevExpress.XtraReports.UI.XRLabel()
        Me.InvoiceReportJobId = New DevExpress.XtraReports.Parameters.Parameter()
        Me.VehicleDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PersonnelDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        Dim QueryParameter1 As New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter2 As New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter3 As New DevExpress.DataAccess.Sql.QueryParameter()
        QueryParameter1.Name = "InvoiceReportJobId"
        QueryParameter1.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter1.Value = New DevExpress.DataAccess.Expression("?InvoiceReportJobId", GetType(Long))
        QueryParameter2.Name = "VehicleDisplayMode"
        QueryParameter2.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter2.Value = New DevExpress.DataAccess.Expression("?VehicleDisplayMode", GetType(Integer))
        QueryParameter3.Name = "PersonnelDisplayMode"
        QueryParameter3.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter3.Value = New DevExpress.DataAccess.Expression("?PersonnelDisplayMode", GetType(Integer))
        CustomSqlQuery1.Parameters.AddRange(New DevExpress.DataAccess.Sql.QueryParameter() {QueryParameter1, QueryParameter2, QueryParameter3})
        CustomSqlQuery1.Sql = "SELECT j.Id AS InvoiceReportJobId, b.ProbNrBeschreibung AS ActivityGroupName, b.Datum, b.Nam AS DisplayName," & vbCrLf &
            "       b.Einheit, b.RabEPreis, b.AuftrMwSt, SUM(b.Std) AS Sum_Std, SUM(b.RabGesamtPreis) AS Sum_RabGesamtPreis" & vbCrLf &
            "FROM dbo.Reporting_InvoiceReportJob AS j" & vbCrLf &
            "INNER JOIN dbo.vw_AuftragsAbrechnBuchungen AS b" & vbCrLf &
            "  ON CHARINDEX(',' + CAST(b.AuftragsErinnID AS nvarchar(20)) + ',', ',' + REPLACE(ISNULL(j.OrderListSnapshot, ''), ' ', '') + ',') > 0" & vbCrLf &
            "WHERE j.Id = @InvoiceReportJobId" & vbCrLf &
            "GROUP BY j.Id, b.ProbNrBeschreibung, b.Datum, b.Nam, b.Einheit, b.RabEPreis, b.AuftrMwSt" & vbCrLf &
            "ORDER BY b.ProbNrBeschreibung, b.Datum, b.Nam"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        '
        'InvoiceReportJobId
        '
        Me.InvoiceReportJobId.Name = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Description = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Type = GetType(Long)
        Me.InvoiceReportJobId.Visible = False
        '
        'VehicleDisplayMode
        '
        Me.VehicleDisplayMode.Name = "VehicleDisplayMode"
        Me.VehicleDisplayMode.Description = "VehicleDisplayMode"
        Me.VehicleDisplayMode.Type = GetType(Integer)
        Me.VehicleDisplayMode.Visible = False
        '
        'PersonnelDisplayMode
        '
        Me.PersonnelDisplayMode.Name = "PersonnelDisplayMode"
        Me.PersonnelDisplayMode.Description = "PersonnelDisplayMode"
        Me.PersonnelDisplayMode.Type = GetType(Integer)
        Me.PersonnelDisplayMode.Visible = False
        '
        'Kopf- und Datenzeile
        '
        Dim zelleKopf1 = NeueZelle(Nothing, "lblDatum", "Datum")
        zelleKopf1.Weight = 1.0
        Dim zelleDaten1 = NeueZelle(Nothing, "XrTableCellDaten1")
        zelleDaten1.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Datum]"))
        zelleDaten1.Weight = 1.0
        zelleDaten1.TextFormatString = "{0:dd.MM.yyyy}"
        Dim zelleKopf2 = NeueZelle(Nothing, "lblArtikel", "Artikel")
        zelleKopf2.Weight = 3.0
        Dim zelleDaten2 = NeueZelle(Nothing, "XrTableCellDaten2")
        zelleDaten2.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[DisplayName]"))
        zelleDaten2.Weight = 3.0
        Dim zelleKopf3 = NeueZelle(Nothing, "lblMenge", "Menge")
        zelleKopf3.Weight = 1.0
        Dim zelleDaten3 = NeueZelle(Nothing, "XrTableCellDaten3")
        zelleDaten3.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "CONCAT([Sum_Std], ' ', [Einheit])"))
        zelleDaten3.Weight = 1.0
        Dim zelleKopf4 = NeueZelle(Nothing, "lblEinzelpreis", "E-Preis")
        zelleKopf4.Weight = 1.0
        Dim zelleDaten4 = NeueZelle(Nothing, "XrTableCellDaten4")
        zelleDaten4.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[RabEPreis]"))
        zelleDaten4.Weight = 1.0
        zelleDaten4.TextFormatString = "{0:c2}"
        Dim zelleKopf5 = NeueZelle(Nothing, "lblGesamtpreis", "Gesamtpreis")
        zelleKopf5.Weight = 1.0
        Dim zelleDaten5 = NeueZelle(Nothing, "XrTableCellDaten5")
        zelleDaten5.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Sum_RabGesamtPreis]"))
        zelleDaten5.Weight = 1.0
        zelleDaten5.TextFormatString = "{0:c2}"
        NeueTabelle(Me.XrTableKopf, "XrTableKopf", Me.XrTableRowKopf, "XrTableRowKopf", New XRTableCell() {zelleKopf1, zelleKopf2, zelleKopf3, zelleKopf4, zelleKopf5}, 0.0!, 0.0!, 170.0!)
        Me.XrTableKopf.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        NeueTabelle(Me.XrTableDaten, "XrTableDaten", Me.XrTableRowDaten, "XrTableRowDaten", New XRTableCell() {zelleDaten1, zelleDaten2, zelleDaten3, zelleDaten4, zelleDaten5}, 0.0!, 0.0!, 170.0!)
        Me.XrTableDaten.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.Dpi = LayoutDpi
        Me.ReportHeader.HeightF = 5.0!
        Me.ReportHeader.Controls.AddRange(New XRControl() {Me.XrTableKopf})
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 5.0!
        Me.Detail.Controls.Add(Me.XrTableDaten)
        NeuesLabel(Me.XrLabelGruppe, "XrLabelGruppe", "", 0.0!, 0.0!, 170.0!, 5.0!, 8.0!, True)
        Me.XrLabelGruppe.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[ActivityGroupName]"))
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.Dpi = LayoutDpi
        Me.GroupHeaderBand1.HeightF = 5.0!
        Me.GroupHeaderBand1.GroupFields.Add(New GroupField("ActivityGroupName", XRColumnSortOrder.Ascending))
        Me.GroupHeaderBand1.Controls.Add(Me.XrLabelGruppe)
        NeuesLabel(Me.lblNettopreis, "lblNettopreis", "Nettopreis:", 90.0!, 1.0!, 40.0!, 5.0!, 9.0!, False)
        NeuesLabel(Me.XrLabelNetto, "XrLabelNetto", "", 130.0!, 1.0!, 40.0!, 5.0!, 9.0!, False)
        Me.XrLabelNetto.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis])"))
        Me.XrLabelNetto.Summary = New XRSummary() With {.Running = SummaryRunning.Report}
        Me.XrLabelNetto.TextFormatString = "{0:C2}"
        Me.XrLabelNetto.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        NeuesLabel(Me.lblMwSt, "lblMwSt", "MwSt:", 90.0!, 7.0!, 40.0!, 5.0!, 9.0!, False)
        NeuesLabel(Me.XrLabelMwSt, "XrLabelMwSt", "", 130.0!, 7.0!, 40.0!, 5.0!, 9.0!, False)
        Me.XrLabelMwSt.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * ToDecimal(([AuftrMwSt]/ 100))"))
        Me.XrLabelMwSt.Summary = New XRSummary() With {.Running = SummaryRunning.Report}
        Me.XrLabelMwSt.TextFormatString = "{0:C2}"
        Me.XrLabelMwSt.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        NeuesLabel(Me.lblBruttopreis, "lblBruttopreis", "Bruttopreis:", 90.0!, 13.0!, 40.0!, 5.0!, 9.0!, True)
        NeuesLabel(Me.XrLabelBrutto, "XrLabelBrutto", "", 130.0!, 13.0!, 40.0!, 5.0!, 9.0!, True)
        Me.XrLabelBrutto.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * (1 + ToDecimal(([AuftrMwSt]/ 100)))"))
        Me.XrLabelBrutto.Summary = New XRSummary() With {.Running = SummaryRunning.Report}
        Me.XrLabelBrutto.TextFormatString = "{0:C2}"
        Me.XrLabelBrutto.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.Dpi = LayoutDpi
        Me.ReportFooter.HeightF = 19.0!
        Me.ReportFooter.Controls.AddRange(New XRControl() {Me.lblNettopreis, Me.XrLabelNetto, Me.lblMwSt, Me.XrLabelMwSt, Me.lblBruttopreis, Me.XrLabelBrutto})
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 0.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Dpi = LayoutDpi
        Me.BottomMargin.HeightF = 0.0!
        '
        'subrptInvoiceDetailsByProbNrWithDate
        '
        Me.Bands.AddRange(New Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeaderBand1, Me.Detail, Me.ReportFooter})
        Me.ComponentStorage.Add(Me.SqlDataSource1)
        Me.DataSource = Me.SqlDataSource1
        Me.DataMember = "Query"
        Me.Dpi = LayoutDpi
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageWidthF = 170.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.InvoiceReportJobId, Me.VehicleDisplayMode, Me.PersonnelDisplayMode})
        Me.RequestParameters = False
        Me.Version = "25.1"
    End Sub

End Class
