<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class subrptInvoiceCollectiveByRessource
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim QueryParameter3 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter4 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter5 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(subrptInvoiceCollectiveByRessource))
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary3 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary4 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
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
        Me.InvoiceReportJobId = New DevExpress.XtraReports.Parameters.Parameter()
        Me.VehicleDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PersonnelDisplayMode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.lblArtikel = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblMenge = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblEinzelpreis = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblGesamtpreis = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.lblZwischensumme = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLabelBrutto = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBruttopreis = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblMwSt = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblNettopreis = New DevExpress.XtraReports.UI.XRLabel()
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
        '
        'XrTable2
        '
        Me.XrTable2.Dpi = 25.4!
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(1.78019E-06!, 0.0!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(165.0!, 5.842!)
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
        Me.XrTableCell2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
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
        Me.XrTableCell3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell3.StylePriority.UseFont = False
        Me.XrTableCell3.StylePriority.UseTextAlignment = False
        Me.XrTableCell3.Text = "XrTableCell3"
        Me.XrTableCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrTableCell3.Weight = 24.242698882536445R
        '
        'XrTableCell9
        '
        Me.XrTableCell9.Dpi = 25.4!
        Me.XrTableCell9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RabEPreis]")})
        Me.XrTableCell9.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell9.Multiline = True
        Me.XrTableCell9.Name = "XrTableCell9"
        Me.XrTableCell9.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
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
        Me.XrTableCell10.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell10.StylePriority.UseFont = False
        Me.XrTableCell10.StylePriority.UseTextAlignment = False
        Me.XrTableCell10.Text = "XrTableCell10"
        Me.XrTableCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrTableCell10.TextFormatString = "{0:C2}"
        Me.XrTableCell10.Weight = 50.27764874060341R
        '
        'InvoiceReportJobId
        '
        Me.InvoiceReportJobId.Description = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Name = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Type = GetType(Long)
        Me.InvoiceReportJobId.ValueInfo = "0"
        Me.InvoiceReportJobId.Visible = False
        '
        'VehicleDisplayMode
        '
        Me.VehicleDisplayMode.Description = "VehicleDisplayMode"
        Me.VehicleDisplayMode.Name = "VehicleDisplayMode"
        Me.VehicleDisplayMode.Type = GetType(Integer)
        Me.VehicleDisplayMode.ValueInfo = "0"
        Me.VehicleDisplayMode.Visible = False
        '
        'PersonnelDisplayMode
        '
        Me.PersonnelDisplayMode.Description = "PersonnelDisplayMode"
        Me.PersonnelDisplayMode.Name = "PersonnelDisplayMode"
        Me.PersonnelDisplayMode.Type = GetType(Integer)
        Me.PersonnelDisplayMode.ValueInfo = "0"
        Me.PersonnelDisplayMode.Visible = False
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        QueryParameter3.Name = "InvoiceReportJobId"
        QueryParameter3.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter3.Value = New DevExpress.DataAccess.Expression("?InvoiceReportJobId", GetType(Long))
        QueryParameter4.Name = "VehicleDisplayMode"
        QueryParameter4.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter4.Value = New DevExpress.DataAccess.Expression("?VehicleDisplayMode", GetType(Integer))
        QueryParameter5.Name = "PersonnelDisplayMode"
        QueryParameter5.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter5.Value = New DevExpress.DataAccess.Expression("?PersonnelDisplayMode", GetType(Integer))
        CustomSqlQuery1.Parameters.AddRange(New DevExpress.DataAccess.Sql.QueryParameter() {QueryParameter3, QueryParameter4, QueryParameter5})
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1})
        Me.GroupHeaderBand1.Dpi = 25.4!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("ResourceSort", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 5.842!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 25.4!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ResourceGroupName]")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(164.9999!, 5.842!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.Text = "XrLabel1"
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.GroupHeader1.Dpi = 25.4!
        Me.GroupHeader1.HeightF = 5.470834!
        Me.GroupHeader1.Level = 1
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'XrTable1
        '
        Me.XrTable1.Dpi = 25.4!
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(165.0!, 5.470834!)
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
        Me.GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.lblZwischensumme, Me.XrLabel8})
        Me.GroupFooterBand1.Dpi = 25.4!
        Me.GroupFooterBand1.HeightF = 7.451418!
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'XrLine1
        '
        Me.XrLine1.BorderColor = System.Drawing.Color.LightGray
        Me.XrLine1.Dpi = 25.4!
        Me.XrLine1.ForeColor = System.Drawing.Color.LightGray
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.9291745!, 6.922252!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(164.0708!, 0.5291667!)
        Me.XrLine1.StylePriority.UseBorderColor = False
        Me.XrLine1.StylePriority.UseForeColor = False
        '
        'lblZwischensumme
        '
        Me.lblZwischensumme.Dpi = 25.4!
        Me.lblZwischensumme.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblZwischensumme.LocationFloat = New DevExpress.Utils.PointFloat(112.1432!, 0.0!)
        Me.lblZwischensumme.Multiline = True
        Me.lblZwischensumme.Name = "lblZwischensumme"
        Me.lblZwischensumme.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblZwischensumme.SizeF = New System.Drawing.SizeF(28.8504!, 5.0!)
        Me.lblZwischensumme.StylePriority.UseFont = False
        Me.lblZwischensumme.StylePriority.UseTextAlignment = False
        Me.lblZwischensumme.Text = "Zwischensumme:"
        Me.lblZwischensumme.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel8
        '
        Me.XrLabel8.Dpi = 25.4!
        Me.XrLabel8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis])")})
        Me.XrLabel8.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(140.9937!, 0.0!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(24.00626!, 5.0!)
        Me.XrLabel8.StylePriority.UseFont = False
        Me.XrLabel8.StylePriority.UseTextAlignment = False
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.XrLabel8.Summary = XrSummary1
        Me.XrLabel8.Text = "XrLabel1"
        Me.XrLabel8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrLabel8.TextFormatString = "{0:C2}"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelBrutto, Me.lblBruttopreis, Me.XrLabel4, Me.lblMwSt, Me.XrLabel2, Me.lblNettopreis})
        Me.ReportFooter.Dpi = 25.4!
        Me.ReportFooter.HeightF = 25.4!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrLabelBrutto
        '
        Me.XrLabelBrutto.Dpi = 25.4!
        Me.XrLabelBrutto.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * (1 + ToDecimal(([AuftrMwSt] / 100)))")})
        Me.XrLabelBrutto.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelBrutto.LocationFloat = New DevExpress.Utils.PointFloat(140.9937!, 11.68401!)
        Me.XrLabelBrutto.Multiline = True
        Me.XrLabelBrutto.Name = "XrLabelBrutto"
        Me.XrLabelBrutto.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabelBrutto.SizeF = New System.Drawing.SizeF(24.00635!, 5.842!)
        Me.XrLabelBrutto.StylePriority.UseFont = False
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.XrLabelBrutto.Summary = XrSummary2
        Me.XrLabelBrutto.Text = "XrLabel1"
        Me.XrLabelBrutto.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabelBrutto.TextFormatString = "{0:C2}"
        '
        'lblBruttopreis
        '
        Me.lblBruttopreis.Dpi = 25.4!
        Me.lblBruttopreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblBruttopreis.LocationFloat = New DevExpress.Utils.PointFloat(112.1432!, 11.68401!)
        Me.lblBruttopreis.Multiline = True
        Me.lblBruttopreis.Name = "lblBruttopreis"
        Me.lblBruttopreis.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblBruttopreis.SizeF = New System.Drawing.SizeF(28.8504!, 5.842!)
        Me.lblBruttopreis.StylePriority.UseFont = False
        Me.lblBruttopreis.Text = "Brutto:"
        '
        'XrLabel4
        '
        Me.XrLabel4.Dpi = 25.4!
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis]) * ToDecimal(([AuftrMwSt] / 100))")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(140.9937!, 5.842004!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(24.00623!, 5.842!)
        Me.XrLabel4.StylePriority.UseFont = False
        XrSummary3.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.XrLabel4.Summary = XrSummary3
        Me.XrLabel4.Text = "XrLabel1"
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabel4.TextFormatString = "{0:C2}"
        '
        'lblMwSt
        '
        Me.lblMwSt.Dpi = 25.4!
        Me.lblMwSt.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblMwSt.LocationFloat = New DevExpress.Utils.PointFloat(112.1433!, 5.842004!)
        Me.lblMwSt.Multiline = True
        Me.lblMwSt.Name = "lblMwSt"
        Me.lblMwSt.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblMwSt.SizeF = New System.Drawing.SizeF(28.8503!, 5.842!)
        Me.lblMwSt.StylePriority.UseFont = False
        Me.lblMwSt.Text = "MwSt:"
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 25.4!
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([Sum_RabGesamtPreis])")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(140.9937!, 0.0!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(24.00635!, 5.842!)
        Me.XrLabel2.StylePriority.UseFont = False
        XrSummary4.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.XrLabel2.Summary = XrSummary4
        Me.XrLabel2.Text = "XrLabel1"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrLabel2.TextFormatString = "{0:C2}"
        '
        'lblNettopreis
        '
        Me.lblNettopreis.Dpi = 25.4!
        Me.lblNettopreis.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblNettopreis.LocationFloat = New DevExpress.Utils.PointFloat(112.1433!, 0.0!)
        Me.lblNettopreis.Multiline = True
        Me.lblNettopreis.Name = "lblNettopreis"
        Me.lblNettopreis.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblNettopreis.SizeF = New System.Drawing.SizeF(28.85039!, 5.842!)
        Me.lblNettopreis.StylePriority.UseFont = False
        Me.lblNettopreis.Text = "Summe:"
        '
        'subrptInvoiceCollectiveByRessource
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.GroupHeader1, Me.GroupFooterBand1, Me.ReportFooter})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(25.0!, 20.0!, 0.0!, 25.4!)
        Me.PageHeightF = 297.0!
        Me.PageWidthF = 210.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.InvoiceReportJobId, Me.VehicleDisplayMode, Me.PersonnelDisplayMode})
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.Pixels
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
    Friend WithEvents InvoiceReportJobId As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents VehicleDisplayMode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PersonnelDisplayMode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents lblArtikel As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblMenge As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblEinzelpreis As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblGesamtpreis As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents lblZwischensumme As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrLabelBrutto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBruttopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblMwSt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblNettopreis As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
End Class
