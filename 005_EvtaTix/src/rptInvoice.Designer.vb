<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim QueryParameter1 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter2 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoice))
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Dim Watermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrPanel1 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabelWatermarkMarker = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblTextAboveTable = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblRechnungsüberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPanel3 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel25 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblFreeText1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPanel2 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrLabelPaymentInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelPayment = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrBarCodePayment = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblTextBelowTable = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeaderBand2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblFreeText2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserId = New DevExpress.XtraReports.Parameters.Parameter()
        Me.InvoiceReportJobId = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PanelStaticPage2 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrPageBreakStaticPage2 = New DevExpress.XtraReports.UI.XRPageBreak()
        Me.XrLabelStaticPage2Text = New DevExpress.XtraReports.UI.XRLabel()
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
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSubreport1})
        Me.Detail.Dpi = 25.4!
        Me.Detail.HeightF = 13.60705!
        Me.Detail.Name = "Detail"
        '
        'XrSubreport1
        '
        Me.XrSubreport1.Dpi = 25.4!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(170.0!, 11.06705!)
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox1.Dpi = 25.4!
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(120.0!, 0.0!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(50.0!, 30.0!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox1.StylePriority.UseBackColor = False
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        QueryParameter1.Name = "UserId"
        QueryParameter1.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter1.Value = New DevExpress.DataAccess.Expression("?UserId", GetType(Integer))
        QueryParameter2.Name = "InvoiceReportJobId"
        QueryParameter2.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter2.Value = New DevExpress.DataAccess.Expression("?InvoiceReportJobId", GetType(Long))
        CustomSqlQuery1.Parameters.AddRange(New DevExpress.DataAccess.Sql.QueryParameter() {QueryParameter1, QueryParameter2})
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel1})
        Me.GroupHeaderBand1.Dpi = 25.4!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("InvoiceGroupId", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 45.0!
        Me.GroupHeaderBand1.Level = 1
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBand
        Me.GroupHeaderBand1.RepeatEveryPage = True
        '
        'XrPanel1
        '
        Me.XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelWatermarkMarker, Me.XrPictureBox1})
        Me.XrPanel1.Dpi = 25.4!
        Me.XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 0.0!)
        Me.XrPanel1.Name = "XrPanel1"
        Me.XrPanel1.SizeF = New System.Drawing.SizeF(170.0!, 45.0!)
        '
        'XrLabelWatermarkMarker
        '
        Me.XrLabelWatermarkMarker.CanGrow = False
        Me.XrLabelWatermarkMarker.Dpi = 25.4!
        Me.XrLabelWatermarkMarker.ForeColor = System.Drawing.Color.Transparent
        Me.XrLabelWatermarkMarker.LocationFloat = New DevExpress.Utils.PointFloat(2.539977!, 2.540001!)
        Me.XrLabelWatermarkMarker.Name = "XrLabelWatermarkMarker"
        Me.XrLabelWatermarkMarker.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabelWatermarkMarker.SizeF = New System.Drawing.SizeF(1.0!, 1.0!)
        Me.XrLabelWatermarkMarker.StylePriority.UseForeColor = False
        Me.XrLabelWatermarkMarker.Text = "."
        '
        'lblTextAboveTable
        '
        Me.lblTextAboveTable.Dpi = 25.4!
        Me.lblTextAboveTable.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TextAboveTable]")})
        Me.lblTextAboveTable.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 100.8137!)
        Me.lblTextAboveTable.Multiline = True
        Me.lblTextAboveTable.Name = "lblTextAboveTable"
        Me.lblTextAboveTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblTextAboveTable.SizeF = New System.Drawing.SizeF(170.0!, 5.841995!)
        Me.lblTextAboveTable.Text = "lblTextAboveTable"
        '
        'XrLabel20
        '
        Me.XrLabel20.Dpi = 25.4!
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftrag]")})
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(19.04997!, 89.68004!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(150.95!, 5.842003!)
        Me.XrLabel20.Text = "XrLabel20"
        '
        'XrLabel19
        '
        Me.XrLabel19.Dpi = 25.4!
        Me.XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(19.04997!, 83.83804!)
        Me.XrLabel19.Multiline = True
        Me.XrLabel19.Name = "XrLabel19"
        Me.XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel19.SizeF = New System.Drawing.SizeF(102.1292!, 5.842003!)
        Me.XrLabel19.Text = "[PeriodFrom!dd.MM.yyyy] - [PeriodTo!dd.MM.yyyy]"
        '
        'XrLabel18
        '
        Me.XrLabel18.Dpi = 25.4!
        Me.XrLabel18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[OrderNumber]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Bookmark", "[InvoiceGroupName]")})
        Me.XrLabel18.LocationFloat = New DevExpress.Utils.PointFloat(19.04997!, 77.99605!)
        Me.XrLabel18.Multiline = True
        Me.XrLabel18.Name = "XrLabel18"
        Me.XrLabel18.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel18.SizeF = New System.Drawing.SizeF(48.15416!, 5.842003!)
        Me.XrLabel18.Text = "XrLabel18"
        '
        'XrLabel17
        '
        Me.XrLabel17.Dpi = 25.4!
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 89.68004!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(19.05!, 5.842003!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.Text = "Maßnahme:"
        '
        'XrLabel16
        '
        Me.XrLabel16.Dpi = 25.4!
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 83.83804!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(19.04998!, 5.842003!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.Text = "Zeitraum:"
        '
        'XrLabel15
        '
        Me.XrLabel15.Dpi = 25.4!
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 77.99605!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(19.05!, 5.842003!)
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.Text = "Auftrag Nr.:"
        '
        'lblRechnungsüberschrift
        '
        Me.lblRechnungsüberschrift.Dpi = 25.4!
        Me.lblRechnungsüberschrift.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblRechnungsüberschrift.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 68.47105!)
        Me.lblRechnungsüberschrift.Multiline = True
        Me.lblRechnungsüberschrift.Name = "lblRechnungsüberschrift"
        Me.lblRechnungsüberschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblRechnungsüberschrift.SizeF = New System.Drawing.SizeF(102.6583!, 5.842003!)
        Me.lblRechnungsüberschrift.StylePriority.UseFont = False
        Me.lblRechnungsüberschrift.Text = "Rechnung Nr: [InvoiceNumber]"
        '
        'XrPanel3
        '
        Me.XrPanel3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel25, Me.XrLabel13, Me.XrLabel12, Me.XrLabel11, Me.XrLabel10, Me.XrLabel9, Me.XrLabel8, Me.XrLabel7, Me.XrLabel6, Me.lblFreeText1})
        Me.XrPanel3.Dpi = 25.4!
        Me.XrPanel3.LocationFloat = New DevExpress.Utils.PointFloat(97.23956!, 0.0!)
        Me.XrPanel3.Name = "XrPanel3"
        Me.XrPanel3.SizeF = New System.Drawing.SizeF(72.76042!, 55.82709!)
        '
        'XrLabel25
        '
        Me.XrLabel25.Dpi = 25.4!
        Me.XrLabel25.ForeColor = System.Drawing.Color.Red
        Me.XrLabel25.LocationFloat = New DevExpress.Utils.PointFloat(7.629395E-06!, 37.98735!)
        Me.XrLabel25.Multiline = True
        Me.XrLabel25.Name = "XrLabel25"
        Me.XrLabel25.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel25.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel25.StylePriority.UseForeColor = False
        Me.XrLabel25.Text = "Steuernummer:"
        '
        'XrLabel13
        '
        Me.XrLabel13.Dpi = 25.4!
        Me.XrLabel13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "LocalDateTimeNow()")})
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(25.40002!, 49.98509!)
        Me.XrLabel13.Multiline = True
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(47.36038!, 5.842003!)
        Me.XrLabel13.TextFormatString = "{0:dd.MM.yyyy}"
        '
        'XrLabel12
        '
        Me.XrLabel12.Dpi = 25.4!
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 49.98509!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel12.Text = "Datum:"
        '
        'XrLabel11
        '
        Me.XrLabel11.Dpi = 25.4!
        Me.XrLabel11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Telefon]")})
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(25.40002!, 26.30334!)
        Me.XrLabel11.Multiline = True
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(47.36038!, 5.842003!)
        Me.XrLabel11.Text = "XrLabel11"
        '
        'XrLabel10
        '
        Me.XrLabel10.Dpi = 25.4!
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mail]")})
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(25.40002!, 32.14534!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(47.36038!, 5.842003!)
        Me.XrLabel10.Text = "XrLabel10"
        '
        'XrLabel9
        '
        Me.XrLabel9.Dpi = 25.4!
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(25.40002!, 20.46134!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(47.36038!, 5.841999!)
        Me.XrLabel9.Text = "[Anrede] [Name]"
        '
        'XrLabel8
        '
        Me.XrLabel8.Dpi = 25.4!
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(1.525879E-05!, 32.14534!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel8.Text = "E-Mail:"
        '
        'XrLabel7
        '
        Me.XrLabel7.Dpi = 25.4!
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(1.525879E-05!, 26.30334!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel7.Text = "Telefon:"
        '
        'XrLabel6
        '
        Me.XrLabel6.Dpi = 25.4!
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(1.525879E-05!, 20.46134!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel6.Text = "Sachbearbeiter:"
        '
        'lblFreeText1
        '
        Me.lblFreeText1.Dpi = 25.4!
        Me.lblFreeText1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FreeText1]")})
        Me.lblFreeText1.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.lblFreeText1.ForeColor = System.Drawing.Color.Black
        Me.lblFreeText1.LocationFloat = New DevExpress.Utils.PointFloat(3.051758E-05!, 2.540001!)
        Me.lblFreeText1.Multiline = True
        Me.lblFreeText1.Name = "lblFreeText1"
        Me.lblFreeText1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblFreeText1.SizeF = New System.Drawing.SizeF(72.76038!, 14.72516!)
        Me.lblFreeText1.StylePriority.UseFont = False
        Me.lblFreeText1.StylePriority.UseForeColor = False
        Me.lblFreeText1.Text = "Testkunde" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Teststraße 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "11111 Testhausen"
        '
        'XrPanel2
        '
        Me.XrPanel2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel4, Me.XrLabel3, Me.XrLabel2, Me.XrLabel1})
        Me.XrPanel2.Dpi = 25.4!
        Me.XrPanel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel2.Name = "XrPanel2"
        Me.XrPanel2.SizeF = New System.Drawing.SizeF(85.0!, 45.0!)
        '
        'XrLabel4
        '
        Me.XrLabel4.Dpi = 25.4!
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabel4.ForeColor = System.Drawing.Color.Red
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(84.99999!, 5.0!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseForeColor = False
        Me.XrLabel4.Text = "Testkunde, Teststraße 1, 11111 Testhausen"
        '
        'XrLabel3
        '
        Me.XrLabel3.Dpi = 25.4!
        Me.XrLabel3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KundePLZ_Ort]")})
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 15.0!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(84.99999!, 4.999999!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.Text = "XrLabel3"
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 25.4!
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KundeStrasse]")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(84.99999!, 5.0!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.Text = "XrLabel2"
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 25.4!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KundeKomplettName]")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 5.000001!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(84.99999!, 5.0!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.Text = "XrLabel1"
        '
        'GroupFooterBand1
        '
        Me.GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageBreakStaticPage2, Me.PanelStaticPage2, Me.XrLabelPaymentInfo, Me.XrLabelPayment, Me.XrBarCodePayment, Me.XrLabel24, Me.XrLabel23, Me.lblTextBelowTable})
        Me.GroupFooterBand1.Dpi = 25.4!
        Me.GroupFooterBand1.HeightF = 94.67262!
        Me.GroupFooterBand1.Level = 1
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'XrLabelPaymentInfo
        '
        Me.XrLabelPaymentInfo.Dpi = 25.4!
        Me.XrLabelPaymentInfo.LocationFloat = New DevExpress.Utils.PointFloat(93.90583!, 69.86494!)
        Me.XrLabelPaymentInfo.Multiline = True
        Me.XrLabelPaymentInfo.Name = "XrLabelPaymentInfo"
        Me.XrLabelPaymentInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabelPaymentInfo.SizeF = New System.Drawing.SizeF(73.55416!, 5.842001!)
        Me.XrLabelPaymentInfo.Text = "Zahlungsinfo"
        '
        'XrLabelPayment
        '
        Me.XrLabelPayment.Dpi = 25.4!
        Me.XrLabelPayment.LocationFloat = New DevExpress.Utils.PointFloat(93.90583!, 14.02292!)
        Me.XrLabelPayment.Multiline = True
        Me.XrLabelPayment.Name = "XrLabelPayment"
        Me.XrLabelPayment.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabelPayment.SizeF = New System.Drawing.SizeF(73.55416!, 5.842001!)
        Me.XrLabelPayment.Text = "Einfach per Banking App scannen und bezahlen."
        '
        'XrBarCodePayment
        '
        Me.XrBarCodePayment.Dpi = 25.4!
        Me.XrBarCodePayment.LocationFloat = New DevExpress.Utils.PointFloat(93.90583!, 19.86493!)
        Me.XrBarCodePayment.Module = 0.508!
        Me.XrBarCodePayment.Name = "XrBarCodePayment"
        Me.XrBarCodePayment.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.645833!, 2.645833!, 0.0!, 0.0!, 25.4!)
        Me.XrBarCodePayment.SizeF = New System.Drawing.SizeF(50.0!, 50.0!)
        Me.XrBarCodePayment.Symbology = Code128Generator1
        '
        'XrLabel24
        '
        Me.XrLabel24.Dpi = 25.4!
        Me.XrLabel24.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Name]")})
        Me.XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 28.29984!)
        Me.XrLabel24.Multiline = True
        Me.XrLabel24.Name = "XrLabel24"
        Me.XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel24.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel24.Text = "XrLabel24"
        '
        'XrLabel23
        '
        Me.XrLabel23.Dpi = 25.4!
        Me.XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 14.02292!)
        Me.XrLabel23.Multiline = True
        Me.XrLabel23.Name = "XrLabel23"
        Me.XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel23.SizeF = New System.Drawing.SizeF(56.35625!, 5.842001!)
        Me.XrLabel23.Text = "Mit freundlichen Grüßen"
        '
        'lblTextBelowTable
        '
        Me.lblTextBelowTable.Dpi = 25.4!
        Me.lblTextBelowTable.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TextBelowTable]")})
        Me.lblTextBelowTable.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 2.539994!)
        Me.lblTextBelowTable.Multiline = True
        Me.lblTextBelowTable.Name = "lblTextBelowTable"
        Me.lblTextBelowTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblTextBelowTable.SizeF = New System.Drawing.SizeF(170.0!, 5.842001!)
        Me.lblTextBelowTable.Text = "lblTextBelowTable"
        '
        'GroupHeaderBand2
        '
        Me.GroupHeaderBand2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblFreeText2, Me.XrPanel2, Me.XrLabel20, Me.XrLabel19, Me.XrLabel18, Me.XrLabel17, Me.XrLabel16, Me.XrLabel15, Me.lblRechnungsüberschrift, Me.XrPanel3, Me.lblTextAboveTable})
        Me.GroupHeaderBand2.Dpi = 25.4!
        Me.GroupHeaderBand2.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("InvoiceGroupId", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand2.HeightF = 108.4586!
        Me.GroupHeaderBand2.Name = "GroupHeaderBand2"
        '
        'lblFreeText2
        '
        Me.lblFreeText2.Dpi = 25.4!
        Me.lblFreeText2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FreeText2]")})
        Me.lblFreeText2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 60.0!)
        Me.lblFreeText2.Multiline = True
        Me.lblFreeText2.Name = "lblFreeText2"
        Me.lblFreeText2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblFreeText2.SizeF = New System.Drawing.SizeF(170.0!, 5.841999!)
        Me.lblFreeText2.Text = "lblFreeText2"
        '
        'UserId
        '
        Me.UserId.Description = "UserId"
        Me.UserId.Name = "UserId"
        Me.UserId.Type = GetType(Integer)
        Me.UserId.ValueInfo = "0"
        Me.UserId.Visible = False
        '
        'InvoiceReportJobId
        '
        Me.InvoiceReportJobId.Description = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Name = "InvoiceReportJobId"
        Me.InvoiceReportJobId.Type = GetType(Long)
        Me.InvoiceReportJobId.ValueInfo = "0"
        Me.InvoiceReportJobId.Visible = False
        '
        'PanelStaticPage2
        '
        Me.PanelStaticPage2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelStaticPage2Text})
        Me.PanelStaticPage2.Dpi = 25.4!
        Me.PanelStaticPage2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 78.37428!)
        Me.PanelStaticPage2.Name = "PanelStaticPage2"
        Me.PanelStaticPage2.SizeF = New System.Drawing.SizeF(170.0!, 13.75833!)
        '
        'XrPageBreakStaticPage2
        '
        Me.XrPageBreakStaticPage2.Dpi = 25.4!
        Me.XrPageBreakStaticPage2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 80.91428!)
        Me.XrPageBreakStaticPage2.Name = "XrPageBreakStaticPage2"
        '
        'XrLabelStaticPage2Text
        '
        Me.XrLabelStaticPage2Text.CanShrink = True
        Me.XrLabelStaticPage2Text.Dpi = 25.4!
        Me.XrLabelStaticPage2Text.LocationFloat = New DevExpress.Utils.PointFloat(1.614888E-05!, 5.37632!)
        Me.XrLabelStaticPage2Text.Multiline = True
        Me.XrLabelStaticPage2Text.Name = "XrLabelStaticPage2Text"
        Me.XrLabelStaticPage2Text.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabelStaticPage2Text.SizeF = New System.Drawing.SizeF(169.9999!, 5.842003!)
        Me.XrLabelStaticPage2Text.Text = "XrLabelStaticPage2Text"
        '
        'rptInvoice
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.GroupFooterBand1, Me.GroupHeaderBand2})
        Me.Bookmark = "Auftrag/Kunde"
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 0.0!, 25.4!)
        Me.PageHeightF = 297
        Me.PageWidthF = 210
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserId, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.InvoiceReportJobId, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.UserId, Me.InvoiceReportJobId})
        Me.ReportUnit = CType(2, DevExpress.XtraReports.UI.ReportUnit)
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 2.5!
        Me.Version = "25.1"
        Watermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {Watermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrPictureBox1 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents XrPanel1 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrPanel2 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPanel3 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblFreeText1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel13 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel19 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel18 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblRechnungsüberschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblTextAboveTable As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblTextBelowTable As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel24 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel23 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents GroupHeaderBand2 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabel25 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrBarCodePayment As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabelPayment As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelPaymentInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblFreeText2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelWatermarkMarker As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserId As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents InvoiceReportJobId As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrPageBreakStaticPage2 As DevExpress.XtraReports.UI.XRPageBreak
    Friend WithEvents PanelStaticPage2 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabelStaticPage2Text As DevExpress.XtraReports.UI.XRLabel
End Class
