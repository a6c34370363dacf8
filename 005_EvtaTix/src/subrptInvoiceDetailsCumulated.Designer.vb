<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class subrptInvoiceDetailsCumulated
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim QueryParameter1 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter2 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter3 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(subrptInvoiceDetailsCumulated))
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary5 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.lblArtikel = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblMenge = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblEinzelpreis = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblGesamtpreis = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.lblMwSt = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBruttopreis = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelBrutto = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblNettopreis = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.VehicleDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PersonnelDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.InvoiceReportJobId = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 25.4!
        Me.TopMargin.HeightF = 0.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 25.4!
        Me.BottomMargin.HeightF = 25.4!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable2})
        Me.Detail.Dpi = 25.4!
        Me.Detail.HeightF = 5.842!
        Me.Detail.Name = "Detail"
        Me.Detail.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Sort", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrTable2
        '
        Me.XrTable2.Dpi = 25.4!
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(0.00003229777!, 0.0!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(160.0!, 5.842!)
        '
        'XrTableRow2
        '
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell2, Me.XrTableCell3, Me.XrTableCell9, Me.XrTableCell10})
        Me.XrTableRow2.Dpi = 25.4!
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.Weight = 3.9370078688741894R
        '
        'XrTableCell2
        '
        Me.XrTableCell2.Dpi = 25.4!
        Me.XrTableCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DisplayName]")})
        Me.XrTableCell2.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell2.Multiline = True
        Me.XrTableCell2.Name = "XrTableCell2"
        Me.XrTableCell2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrTableCell2.StylePriority.UseFont = False
        Me.XrTableCell2.StylePriority.UseTextAlignment = False
        Me.XrTableCell2.Text = "XrLabel3"
        Me.XrTableCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrTableCell2.Weight = 96.4236644092014R
        '
        'XrTableCell3
        '
        Me.XrTableCell3.Dpi = 25.4!
        Me.XrTableCell3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "CONCAT([Sum_Std], ' ', [Einheit])")})
        Me.XrTableCell3.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell3.Multiline = True
        Me.XrTableCell3.Name = "XrTableCell3"
        Me.XrTableCell3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrTableCell3.StylePriority.UseFont = False
        Me.XrTableCell3.StylePriority.UseTextAlignment = False
        Me.XrTableCell3.Text = "XrTableCell3"
        Me.XrTableCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrTableCell3.Weight = 24.242698882536445R
        '
        'XrTableCell9
        '
        Me.XrTableCell9.Dpi = 25.4!
        Me.XrTableCell9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RabEPreis]")})
        Me.XrTableCell9.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell9.Multiline = True
        Me.XrTableCell9.Name = "XrTableCell9"
        Me.XrTableCell9.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrTableCell9.StylePriority.UseFont = False
        Me.XrTableCell9.StylePriority.UseTextAlignment = False
        Me.XrTableCell9.Text = "XrTableCell9"
        Me.XrTableCell9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrTableCell9.TextFormatString = "{0:C2}"
        Me.XrTableCell9.Weight = 50.27764421096233R
        '
        'XrTableCell10
        '
        Me.XrTableCell10.Dpi = 25.4!
        Me.XrTableCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sum_RabGesamtPreis]")})
        Me.XrTableCell10.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell10.Multiline = True
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrTableCell10.StylePriority.UseFont = False
        Me.XrTableCell10.StylePriority.UseTextAlignment = False
        Me.XrTableCell10.Text = "XrTableCell10"
        Me.XrTableCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrTableCell10.TextFormatString = "{0:C2}"
        Me.XrTableCell10.Weight = 50.27764874060341R
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "vw_AuftragsAbrechnBuchungen"
        QueryParameter1.Name = "VehicleDisplayMode"
        QueryParameter1.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter1.Value = New DevExpress.DataAccess.Expression("?VehicleDisplayMode", GetType(Integer))
        QueryParameter2.Name = "PersonnelDisplayMode"
        QueryParameter2.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter2.Value = New DevExpress.DataAccess.Expression("?PersonnelDisplayMode", GetType(Integer))
        QueryParameter3.Name = "InvoiceReportJobId"
        QueryParameter3.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter3.Value = New DevExpress.DataAccess.Expression("?InvoiceReportJobId", GetType(Integer))
        CustomSqlQuery1.Parameters.AddRange(New DevExpress.DataAccess.Sql.QueryParameter() {QueryParameter1, QueryParameter2, QueryParameter3})
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.GroupHeaderBand1.Dpi = 25.4!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("AuftragsErinnID", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 6.085417!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        '
        'XrTable1
        '
        Me.XrTable1.Dpi = 25.4!
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.00003229777!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(160.0!, 6.0!)
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.lblArtikel, Me.lblMenge, Me.lblEinzelpreis, Me.lblGesamtpreis})
        Me.XrTableRow1.Dpi = 25.4!
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.Weight = 3.8333333333333335R
        '
        'lblArtikel
        '
        Me.lblArtikel.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblArtikel.Dpi = 25.4!
        Me.lblArtikel.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblArtikel.ForeColor = System.Drawing.Color.White
        Me.lblArtikel.Multiline = True
        Me.lblArtikel.Name = "lblArtikel"
        Me.lblArtikel.StylePriority.UseBackColor = False
        Me.lblArtikel.StylePriority.UseFont = False
        Me.lblArtikel.StylePriority.UseForeColor = False
        Me.lblArtikel.StylePriority.UseTextAlignment = False
        Me.lblArtikel.Text = "Artikel"
        Me.lblArtikel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblArtikel.Weight = 0.7163635970686232R
        '
        'lblMenge
        '
        Me.lblMenge.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblMenge.Dpi = 25.4!
        Me.lblMenge.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblMenge.ForeColor = System.Drawing.Color.White
        Me.lblMenge.Multiline = True
        Me.lblMenge.Name = "lblMenge"
        Me.lblMenge.StylePriority.UseBackColor = False
        Me.lblMenge.StylePriority.UseFont = False
        Me.lblMenge.StylePriority.UseForeColor = False
        Me.lblMenge.StylePriority.UseTextAlignment = False
        Me.lblMenge.Text = "Menge"
        Me.lblMenge.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblMenge.Weight = 0.18010696481985158R
        '
        'lblEinzelpreis
        '
        Me.lblEinzelpreis.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblEinzelpreis.Dpi = 25.4!
        Me.lblEinzelpreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblEinzelpreis.ForeColor = System.Drawing.Color.White
        Me.lblEinzelpreis.Multiline = True
        Me.lblEinzelpreis.Name = "lblEinzelpreis"
        Me.lblEinzelpreis.StylePriority.UseBackColor = False
        Me.lblEinzelpreis.StylePriority.UseFont = False
        Me.lblEinzelpreis.StylePriority.UseForeColor = False
        Me.lblEinzelpreis.StylePriority.UseTextAlignment = False
        Me.lblEinzelpreis.Text = "Einzelpreis"
        Me.lblEinzelpreis.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblEinzelpreis.Weight = 0.37352958018144994R
        '
        'lblGesamtpreis
        '
        Me.lblGesamtpreis.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblGesamtpreis.Dpi = 25.4!
        Me.lblGesamtpreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblGesamtpreis.ForeColor = System.Drawing.Color.White
        Me.lblGesamtpreis.Multiline = True
        Me.lblGesamtpreis.Name = "lblGesamtpreis"
        Me.lblGesamtpreis.StylePriority.UseBackColor = False
        Me.lblGesamtpreis.StylePriority.UseFont = False
        Me.lblGesamtpreis.StylePriority.UseForeColor = False
        Me.lblGesamtpreis.StylePriority.UseTextAlignment = False
        Me.lblGesamtpreis.Text = "Gesamtpreis"
        Me.lblGesamtpreis.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblGesamtpreis.Weight = 0.37352958018144994R
        '
        'GroupFooterBand1
        '
        Me.GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblMwSt, Me.XrLabel4, Me.lblBruttopreis, Me.XrLabelBrutto, Me.lblNettopreis, Me.XrLabel1})
        Me.GroupFooterBand1.Dpi = 25.4!
        Me.GroupFooterBand1.HeightF = 33.29516!
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'lblMwSt
        '
        Me.lblMwSt.Dpi = 25.4!
        Me.lblMwSt.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblMwSt.LocationFloat = New DevExpress.Utils.PointFloat(83.86355!, 5.841988!)
        Me.lblMwSt.Multiline = True
        Me.lblMwSt.Name = "lblMwSt"
        Me.lblMwSt.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.lblMwSt.SizeF = New System.Drawing.SizeF(38.63641!, 5.842!)
        Me.lblMwSt.StylePriority.UseFont = False
        Me.lblMwSt.Text = "MwSt:"
        '
        'XrLabel4
        '
        Me.XrLabel4.Dpi = 25.4!
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * ToDecimal(([AuftrMwSt]/ 100))")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(122.5!, 5.841996!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(37.49991!, 5.842001!)
        Me.XrLabel4.StylePriority.UseFont = False
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.XrLabel4.Summary = XrSummary1
        Me.XrLabel4.Text = "XrLabel1"
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabel4.TextFormatString = "{0:C2}"
        '
        'lblBruttopreis
        '
        Me.lblBruttopreis.Dpi = 25.4!
        Me.lblBruttopreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblBruttopreis.LocationFloat = New DevExpress.Utils.PointFloat(83.86356!, 11.68399!)
        Me.lblBruttopreis.Multiline = True
        Me.lblBruttopreis.Name = "lblBruttopreis"
        Me.lblBruttopreis.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.lblBruttopreis.SizeF = New System.Drawing.SizeF(38.63638!, 5.842!)
        Me.lblBruttopreis.StylePriority.UseFont = False
        Me.lblBruttopreis.Text = "Brutto:"
        '
        'XrLabelBrutto
        '
        Me.XrLabelBrutto.Dpi = 25.4!
        Me.XrLabelBrutto.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * (1 + ToDecimal(([AuftrMwSt]/ 100)))")})
        Me.XrLabelBrutto.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelBrutto.LocationFloat = New DevExpress.Utils.PointFloat(122.5!, 11.68399!)
        Me.XrLabelBrutto.Multiline = True
        Me.XrLabelBrutto.Name = "XrLabelBrutto"
        Me.XrLabelBrutto.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrLabelBrutto.SizeF = New System.Drawing.SizeF(37.5!, 5.842001!)
        Me.XrLabelBrutto.StylePriority.UseFont = False
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.XrLabelBrutto.Summary = XrSummary2
        Me.XrLabelBrutto.Text = "XrLabel1"
        Me.XrLabelBrutto.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabelBrutto.TextFormatString = "{0:C2}"
        '
        'lblNettopreis
        '
        Me.lblNettopreis.Dpi = 25.4!
        Me.lblNettopreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblNettopreis.LocationFloat = New DevExpress.Utils.PointFloat(83.86366!, 0.0!)
        Me.lblNettopreis.Multiline = True
        Me.lblNettopreis.Name = "lblNettopreis"
        Me.lblNettopreis.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.lblNettopreis.SizeF = New System.Drawing.SizeF(38.63633!, 5.842!)
        Me.lblNettopreis.StylePriority.UseFont = False
        Me.lblNettopreis.StylePriority.UseTextAlignment = False
        Me.lblNettopreis.Text = "Gesamtpreis:"
        Me.lblNettopreis.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 25.4!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis])")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(122.5!, 0.0!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0!, 0!, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(37.49997!, 5.842!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        XrSummary5.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.XrLabel1.Summary = XrSummary5
        Me.XrLabel1.Text = "XrLabel1"
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrLabel1.TextFormatString = "{0:C2}"
        '
        'VehicleDisplayMode
        '
        Me.VehicleDisplayMode.Name = "VehicleDisplayMode"
        Me.VehicleDisplayMode.Type = GetType(Integer)
        Me.VehicleDisplayMode.ValueInfo = "0"
        Me.VehicleDisplayMode.Visible = False
        '
        'PersonnelDisplayMode
        '
        Me.PersonnelDisplayMode.Name = "PersonnelDisplayMode"
        Me.PersonnelDisplayMode.Type = GetType(Integer)
        Me.PersonnelDisplayMode.ValueInfo = "0"
        Me.PersonnelDisplayMode.Visible = False
        '
        'InvoiceReportJobId
        '
        Me.InvoiceReportJobId.Description = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Name = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Type = GetType(Long)
        Me.InvoiceReportJobId.ValueInfo = "0"
        Me.InvoiceReportJobId.Visible = False
        '
        'subrptInvoiceDetailsCumulated
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.GroupFooterBand1})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "vw_AuftragsAbrechnBuchungen"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(25.0!, 20.0!, 0.0!, 25.4!)
        Me.PageHeightF = 297.0!
        Me.PageWidthF = 210.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.VehicleDisplayMode, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.PersonnelDisplayMode, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.InvoiceReportJobId, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.VehicleDisplayMode, Me.PersonnelDisplayMode, Me.InvoiceReportJobId})
        Me.ReportUnit = CType(2, DevExpress.XtraReports.UI.ReportUnit)
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 2.5!
        Me.Version = "25.1"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents lblArtikel As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblMenge As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblEinzelpreis As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblGesamtpreis As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents lblNettopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VehicleDisplayMode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PersonnelDisplayMode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents lblMwSt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBruttopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelBrutto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents InvoiceReportJobId As DevExpress.XtraReports.Parameters.Parameter
End Class
