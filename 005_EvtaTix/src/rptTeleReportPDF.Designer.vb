Partial Class rptTeleReportPDF
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the Microsoft Report Designer
    'It can be modified using the Microsoft Report Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery2 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery3 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTeleReportPDF))
        Dim CustomSqlQuery4 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim Watermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.lblDatumFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.txtFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSeiteFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell18 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell19 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell20 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell73 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell74 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.lblUnterschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine3 = New DevExpress.XtraReports.UI.XRLine()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.XrTableSummary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow6 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell101 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell102 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell103 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell104 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell105 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell106 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell107 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell108 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell109 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell110 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell111 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell112 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell113 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell114 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell115 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell116 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell117 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell118 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell119 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell120 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell121 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell122 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell123 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell124 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell125 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell126 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableGroupsSummary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow7 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell127 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell128 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell129 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell130 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell131 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell132 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell133 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell134 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell135 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell136 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell137 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell138 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell139 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell140 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell141 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell142 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell143 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell144 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell145 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell146 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell147 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell148 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell149 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell150 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell151 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell152 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTable4Summary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow8 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell153 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell154 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell155 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell156 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell157 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell158 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell159 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell160 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell161 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell162 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell163 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell164 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell165 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell166 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell167 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell168 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell169 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell170 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell171 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell172 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell173 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell174 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell175 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell176 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell177 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell178 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.DetailSummary = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupHeaderSummary = New DevExpress.XtraReports.UI.GroupHeaderBand()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableGroupsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable4Summary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 25.4!
        Me.TopMargin.HeightF = 8.2!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblDatumFußzeile, Me.txtFußzeile, Me.lblSeiteFußzeile})
        Me.BottomMargin.Dpi = 25.4!
        Me.BottomMargin.HeightF = 9.52!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'lblDatumFußzeile
        '
        Me.lblDatumFußzeile.Dpi = 25.4!
        Me.lblDatumFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblDatumFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.6515985!)
        Me.lblDatumFußzeile.Name = "lblDatumFußzeile"
        Me.lblDatumFußzeile.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.lblDatumFußzeile.SizeF = New System.Drawing.SizeF(21.96042!, 5.800001!)
        Me.lblDatumFußzeile.StylePriority.UseFont = False
        Me.lblDatumFußzeile.StylePriority.UseTextAlignment = False
        Me.lblDatumFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblDatumFußzeile.TextFormatString = "{0:dd.MM.yyyy HH:mm}"
        '
        'txtFußzeile
        '
        Me.txtFußzeile.Dpi = 25.4!
        Me.txtFußzeile.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "CONCAT('strFuß | Einsatz ', [sqlHeader].[TeleEinsatzID])")})
        Me.txtFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.txtFußzeile.ForeColor = System.Drawing.Color.Black
        Me.txtFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(21.96042!, 0.567601!)
        Me.txtFußzeile.Multiline = True
        Me.txtFußzeile.Name = "txtFußzeile"
        Me.txtFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.txtFußzeile.SizeF = New System.Drawing.SizeF(240.362!, 5.842!)
        Me.txtFußzeile.StylePriority.UseFont = False
        Me.txtFußzeile.StylePriority.UseForeColor = False
        Me.txtFußzeile.StylePriority.UseTextAlignment = False
        Me.txtFußzeile.Text = "strFuß | Einsatz [TeleEinsatzID]"
        Me.txtFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'lblSeiteFußzeile
        '
        Me.lblSeiteFußzeile.Dpi = 25.4!
        Me.lblSeiteFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblSeiteFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(262.3224!, 0.6515994!)
        Me.lblSeiteFußzeile.Name = "lblSeiteFußzeile"
        Me.lblSeiteFußzeile.SizeF = New System.Drawing.SizeF(23.67758!, 5.799999!)
        Me.lblSeiteFußzeile.StylePriority.UseFont = False
        Me.lblSeiteFußzeile.StylePriority.UseTextAlignment = False
        Me.lblSeiteFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeiteFußzeile.TextFormatString = "Seite {0} von {1}"
        '
        'Detail
        '
        Me.Detail.Dpi = 25.4!
        Me.Detail.HeightF = 0.0!
        Me.Detail.Name = "Detail"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine3, Me.XrLabel2, Me.XrLabel1, Me.XrLine1, Me.lblUnterschrift, Me.XrLine2, Me.XrSubreport1, Me.XrLabel3, Me.XrPictureBox1, Me.XrTable3, Me.XrTable1, Me.XrTable2, Me.lblÜberschrift})
        Me.ReportHeader.Dpi = 25.4!
        Me.ReportHeader.HeightF = 136.282!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrSubreport1
        '
        Me.XrSubreport1.Dpi = 25.4!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(214.9736!, 37.23542!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pTeleEinsatzID", Nothing, "sqlHeader.TeleEinsatzID"))
        Me.XrSubreport1.ReportSource = New EvtaTix.subrptTeleColorLegend()
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(48.3678!, 10.33991!)
        '
        'XrLabel3
        '
        Me.XrLabel3.Dpi = 25.4!
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(214.9736!, 29.73542!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.Text = "Legende:"
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.BorderColor = System.Drawing.Color.LightGray
        Me.XrPictureBox1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrPictureBox1.Dpi = 25.4!
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(6.461143E-05!, 30.0!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(191.0298!, 99.50073!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox1.StylePriority.UseBorderColor = False
        Me.XrPictureBox1.StylePriority.UseBorders = False
        '
        'XrTable3
        '
        Me.XrTable3.Dpi = 25.4!
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 18.73125!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        '
        'XrTableRow3
        '
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell17, Me.XrTableCell18, Me.XrTableCell19, Me.XrTableCell20})
        Me.XrTableRow3.Dpi = 25.4!
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.Weight = 7.5616311910865413R
        '
        'XrTableCell17
        '
        Me.XrTableCell17.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell17.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell17.Dpi = 25.4!
        Me.XrTableCell17.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell17.Multiline = True
        Me.XrTableCell17.Name = "XrTableCell17"
        Me.XrTableCell17.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell17.StylePriority.UseBorderColor = False
        Me.XrTableCell17.StylePriority.UseBorders = False
        Me.XrTableCell17.StylePriority.UseFont = False
        Me.XrTableCell17.StylePriority.UseTextAlignment = False
        Me.XrTableCell17.Text = "Fahrzeug:"
        Me.XrTableCell17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell17.Weight = 30.681196144665918R
        '
        'XrTableCell18
        '
        Me.XrTableCell18.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell18.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell18.Dpi = 25.4!
        Me.XrTableCell18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Fahrzeugname]")})
        Me.XrTableCell18.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell18.Multiline = True
        Me.XrTableCell18.Name = "XrTableCell18"
        Me.XrTableCell18.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell18.StylePriority.UseBorderColor = False
        Me.XrTableCell18.StylePriority.UseBorders = False
        Me.XrTableCell18.StylePriority.UseFont = False
        Me.XrTableCell18.StylePriority.UseTextAlignment = False
        Me.XrTableCell18.Text = "XX-AB-123"
        Me.XrTableCell18.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell18.Weight = 107.44377333775595R
        '
        'XrTableCell19
        '
        Me.XrTableCell19.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell19.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell19.Dpi = 25.4!
        Me.XrTableCell19.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell19.Multiline = True
        Me.XrTableCell19.Name = "XrTableCell19"
        Me.XrTableCell19.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell19.StylePriority.UseBorderColor = False
        Me.XrTableCell19.StylePriority.UseBorders = False
        Me.XrTableCell19.StylePriority.UseFont = False
        Me.XrTableCell19.StylePriority.UseTextAlignment = False
        Me.XrTableCell19.Text = "Geräte:"
        Me.XrTableCell19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell19.Weight = 30.915020005259876R
        '
        'XrTableCell20
        '
        Me.XrTableCell20.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell20.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell20.Dpi = 25.4!
        Me.XrTableCell20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Geraete]")})
        Me.XrTableCell20.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell20.Multiline = True
        Me.XrTableCell20.Name = "XrTableCell20"
        Me.XrTableCell20.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell20.StylePriority.UseBorderColor = False
        Me.XrTableCell20.StylePriority.UseBorders = False
        Me.XrTableCell20.StylePriority.UseFont = False
        Me.XrTableCell20.StylePriority.UseTextAlignment = False
        Me.XrTableCell20.Text = "Pflug (92339050), Streuer (92339049)"
        Me.XrTableCell20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell20.Weight = 312.41829298302137R
        '
        'XrTable1
        '
        Me.XrTable1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable1.Dpi = 25.4!
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.73125!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(286.5!, 5.0!)
        Me.XrTable1.StylePriority.UseBorders = False
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell1, Me.XrTableCell2, Me.XrTableCell3, Me.XrTableCell4, Me.XrTableCell5, Me.XrTableCell6, Me.XrTableCell7, Me.XrTableCell8, Me.XrTableCell9, Me.XrTableCell10, Me.XrTableCell73, Me.XrTableCell74})
        Me.XrTableRow1.Dpi = 25.4!
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.Weight = 7.5616217077168702R
        '
        'XrTableCell1
        '
        Me.XrTableCell1.Dpi = 25.4!
        Me.XrTableCell1.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell1.Multiline = True
        Me.XrTableCell1.Name = "XrTableCell1"
        Me.XrTableCell1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell1.StylePriority.UseFont = False
        Me.XrTableCell1.StylePriority.UseTextAlignment = False
        Me.XrTableCell1.Text = "Datum:"
        Me.XrTableCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell1.Weight = 71.795610680983297R
        '
        'XrTableCell2
        '
        Me.XrTableCell2.Dpi = 25.4!
        Me.XrTableCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[startDatum]")})
        Me.XrTableCell2.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell2.Multiline = True
        Me.XrTableCell2.Name = "XrTableCell2"
        Me.XrTableCell2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell2.StylePriority.UseFont = False
        Me.XrTableCell2.StylePriority.UseTextAlignment = False
        Me.XrTableCell2.Text = "23.09.2024"
        Me.XrTableCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell2.TextFormatString = "{0:dd.MM.yyyy}"
        Me.XrTableCell2.Weight = 94.470628706604297R
        '
        'XrTableCell3
        '
        Me.XrTableCell3.Dpi = 25.4!
        Me.XrTableCell3.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell3.Multiline = True
        Me.XrTableCell3.Name = "XrTableCell3"
        Me.XrTableCell3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell3.StylePriority.UseFont = False
        Me.XrTableCell3.StylePriority.UseTextAlignment = False
        Me.XrTableCell3.Text = "Beginn:"
        Me.XrTableCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell3.Weight = 80.999501991611374R
        '
        'XrTableCell4
        '
        Me.XrTableCell4.Dpi = 25.4!
        Me.XrTableCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[startZeit]")})
        Me.XrTableCell4.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell4.Multiline = True
        Me.XrTableCell4.Name = "XrTableCell4"
        Me.XrTableCell4.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell4.StylePriority.UseFont = False
        Me.XrTableCell4.StylePriority.UseTextAlignment = False
        Me.XrTableCell4.Text = "04:00:33"
        Me.XrTableCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell4.Weight = 75.954054838052122R
        '
        'XrTableCell5
        '
        Me.XrTableCell5.Dpi = 25.4!
        Me.XrTableCell5.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell5.Multiline = True
        Me.XrTableCell5.Name = "XrTableCell5"
        Me.XrTableCell5.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell5.StylePriority.UseFont = False
        Me.XrTableCell5.StylePriority.UseTextAlignment = False
        Me.XrTableCell5.Text = "Ende:"
        Me.XrTableCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell5.Weight = 72.342733265949649R
        '
        'XrTableCell6
        '
        Me.XrTableCell6.Dpi = 25.4!
        Me.XrTableCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[endZeit]")})
        Me.XrTableCell6.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell6.Multiline = True
        Me.XrTableCell6.Name = "XrTableCell6"
        Me.XrTableCell6.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell6.StylePriority.UseFont = False
        Me.XrTableCell6.StylePriority.UseTextAlignment = False
        Me.XrTableCell6.Text = "06:48:47"
        Me.XrTableCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell6.Weight = 132.13459011072365R
        '
        'XrTableCell7
        '
        Me.XrTableCell7.Dpi = 25.4!
        Me.XrTableCell7.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell7.Multiline = True
        Me.XrTableCell7.Name = "XrTableCell7"
        Me.XrTableCell7.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell7.StylePriority.UseFont = False
        Me.XrTableCell7.StylePriority.UseTextAlignment = False
        Me.XrTableCell7.Text = "Einsatznummer:"
        Me.XrTableCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell7.Weight = 113.95643907022895R
        '
        'XrTableCell8
        '
        Me.XrTableCell8.Dpi = 25.4!
        Me.XrTableCell8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TeleEinsatzID]")})
        Me.XrTableCell8.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell8.Multiline = True
        Me.XrTableCell8.Name = "XrTableCell8"
        Me.XrTableCell8.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell8.StylePriority.UseFont = False
        Me.XrTableCell8.StylePriority.UseTextAlignment = False
        Me.XrTableCell8.Text = "240100085"
        Me.XrTableCell8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell8.Weight = 96.282090046550696R
        '
        'XrTableCell9
        '
        Me.XrTableCell9.Dpi = 25.4!
        Me.XrTableCell9.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell9.Multiline = True
        Me.XrTableCell9.Name = "XrTableCell9"
        Me.XrTableCell9.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell9.StylePriority.UseFont = False
        Me.XrTableCell9.StylePriority.UseTextAlignment = False
        Me.XrTableCell9.Text = "Einsatzstatus:"
        Me.XrTableCell9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell9.Weight = 108.90856122831556R
        '
        'XrTableCell10
        '
        Me.XrTableCell10.Dpi = 25.4!
        Me.XrTableCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Einsatzstatus]")})
        Me.XrTableCell10.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell10.Multiline = True
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell10.StylePriority.UseFont = False
        Me.XrTableCell10.StylePriority.UseTextAlignment = False
        Me.XrTableCell10.Text = "unbestätigt"
        Me.XrTableCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell10.Weight = 108.13117242478807R
        '
        'XrTableCell73
        '
        Me.XrTableCell73.Dpi = 25.4!
        Me.XrTableCell73.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell73.Multiline = True
        Me.XrTableCell73.Name = "XrTableCell73"
        Me.XrTableCell73.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell73.StylePriority.UseFont = False
        Me.XrTableCell73.StylePriority.UseTextAlignment = False
        Me.XrTableCell73.Text = "Güte:"
        Me.XrTableCell73.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell73.Weight = 78.389377762157322R
        '
        'XrTableCell74
        '
        Me.XrTableCell74.Dpi = 25.4!
        Me.XrTableCell74.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Streckenguete]")})
        Me.XrTableCell74.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell74.Multiline = True
        Me.XrTableCell74.Name = "XrTableCell74"
        Me.XrTableCell74.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell74.StylePriority.UseFont = False
        Me.XrTableCell74.StylePriority.UseTextAlignment = False
        Me.XrTableCell74.Text = "XrTableCell74"
        Me.XrTableCell74.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell74.TextFormatString = "{0} %"
        Me.XrTableCell74.Weight = 95.242694740381649R
        '
        'XrTable2
        '
        Me.XrTable2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable2.Dpi = 25.4!
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 13.73125!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTable2.StylePriority.UseBorders = False
        '
        'XrTableRow2
        '
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell11, Me.XrTableCell12, Me.XrTableCell13, Me.XrTableCell14, Me.XrTableCell15, Me.XrTableCell16})
        Me.XrTableRow2.Dpi = 25.4!
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.Weight = 7.5616311910865413R
        '
        'XrTableCell11
        '
        Me.XrTableCell11.Dpi = 25.4!
        Me.XrTableCell11.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell11.Multiline = True
        Me.XrTableCell11.Name = "XrTableCell11"
        Me.XrTableCell11.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell11.StylePriority.UseFont = False
        Me.XrTableCell11.StylePriority.UseTextAlignment = False
        Me.XrTableCell11.Text = "Stelle:"
        Me.XrTableCell11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell11.Weight = 33.177095439351474R
        '
        'XrTableCell12
        '
        Me.XrTableCell12.Dpi = 25.4!
        Me.XrTableCell12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Stelle]")})
        Me.XrTableCell12.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell12.Multiline = True
        Me.XrTableCell12.Name = "XrTableCell12"
        Me.XrTableCell12.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell12.StylePriority.UseFont = False
        Me.XrTableCell12.StylePriority.UseTextAlignment = False
        Me.XrTableCell12.Text = "SM Musterstadt ()"
        Me.XrTableCell12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell12.Weight = 116.18429377736411R
        '
        'XrTableCell13
        '
        Me.XrTableCell13.Dpi = 25.4!
        Me.XrTableCell13.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell13.Multiline = True
        Me.XrTableCell13.Name = "XrTableCell13"
        Me.XrTableCell13.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell13.StylePriority.UseFont = False
        Me.XrTableCell13.StylePriority.UseTextAlignment = False
        Me.XrTableCell13.Text = "Produkte:"
        Me.XrTableCell13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell13.Weight = 33.429947420947303R
        '
        'XrTableCell14
        '
        Me.XrTableCell14.Dpi = 25.4!
        Me.XrTableCell14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Produkte]")})
        Me.XrTableCell14.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell14.Multiline = True
        Me.XrTableCell14.Name = "XrTableCell14"
        Me.XrTableCell14.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell14.StylePriority.UseFont = False
        Me.XrTableCell14.StylePriority.UseTextAlignment = False
        Me.XrTableCell14.Text = "295/296"
        Me.XrTableCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell14.Weight = 61.060099139624041R
        '
        'XrTableCell15
        '
        Me.XrTableCell15.Dpi = 25.4!
        Me.XrTableCell15.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell15.Multiline = True
        Me.XrTableCell15.Name = "XrTableCell15"
        Me.XrTableCell15.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell15.StylePriority.UseFont = False
        Me.XrTableCell15.StylePriority.UseTextAlignment = False
        Me.XrTableCell15.Text = "Personal:"
        Me.XrTableCell15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell15.Weight = 52.659771938876219R
        '
        'XrTableCell16
        '
        Me.XrTableCell16.Dpi = 25.4!
        Me.XrTableCell16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Personal]")})
        Me.XrTableCell16.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrTableCell16.Multiline = True
        Me.XrTableCell16.Name = "XrTableCell16"
        Me.XrTableCell16.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.508!, 0.508!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell16.StylePriority.UseFont = False
        Me.XrTableCell16.StylePriority.UseTextAlignment = False
        Me.XrTableCell16.Text = "anonymisierter Fahrer"
        Me.XrTableCell16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrTableCell16.Weight = 224.11351762563373R
        '
        'lblÜberschrift
        '
        Me.lblÜberschrift.Dpi = 25.4!
        Me.lblÜberschrift.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblÜberschrift.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblÜberschrift.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblÜberschrift.Multiline = True
        Me.lblÜberschrift.Name = "lblÜberschrift"
        Me.lblÜberschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblÜberschrift.SizeF = New System.Drawing.SizeF(259.0771!, 7.5!)
        Me.lblÜberschrift.StylePriority.UseFont = False
        Me.lblÜberschrift.StylePriority.UseForeColor = False
        Me.lblÜberschrift.Text = "Kartenbericht"
        '
        'ReportFooter
        '
        Me.ReportFooter.Dpi = 25.4!
        Me.ReportFooter.HeightF = 25.4!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'lblUnterschrift
        '
        Me.lblUnterschrift.Dpi = 25.4!
        Me.lblUnterschrift.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.lblUnterschrift.LocationFloat = New DevExpress.Utils.PointFloat(214.9736!, 73.02917!)
        Me.lblUnterschrift.Multiline = True
        Me.lblUnterschrift.Name = "lblUnterschrift"
        Me.lblUnterschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblUnterschrift.SizeF = New System.Drawing.SizeF(26.45834!, 6.614582!)
        Me.lblUnterschrift.StylePriority.UseFont = False
        Me.lblUnterschrift.Text = "Ort, Datum"
        '
        'XrLine2
        '
        Me.XrLine2.Dpi = 25.4!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(215.0!, 72.5!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(66.14584!, 0.5291672!)
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 25.4!
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(214.9736!, 88.02917!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(26.45834!, 6.614582!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.Text = "Arbeitgeber"
        '
        'XrLine1
        '
        Me.XrLine1.Dpi = 25.4!
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(215.0!, 87.5!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(66.14584!, 0.5291672!)
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 25.4!
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(214.9736!, 105.5292!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(26.45834!, 6.614582!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.Text = "Arbeitnehmer"
        '
        'XrLine3
        '
        Me.XrLine3.Dpi = 25.4!
        Me.XrLine3.LocationFloat = New DevExpress.Utils.PointFloat(215.0!, 105.0!)
        Me.XrLine3.Name = "XrLine3"
        Me.XrLine3.SizeF = New System.Drawing.SizeF(66.14584!, 0.5291672!)
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "sqlHeader"
        CustomSqlQuery1.Sql = "SELECT * FROM tmptblTeleReportPDF1_188_21;"
        CustomSqlQuery2.Name = "sqlColumns"
        CustomSqlQuery2.Sql = "SELECT * FROM tmptblTeleReportPDF2_188_21;"
        CustomSqlQuery3.Name = "sqlResults"
        CustomSqlQuery3.Sql = resources.GetString("CustomSqlQuery3.Sql")
        CustomSqlQuery4.Name = "sqlSummary"
        CustomSqlQuery4.Sql = resources.GetString("CustomSqlQuery4.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1, CustomSqlQuery2, CustomSqlQuery3, CustomSqlQuery4})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'XrTableSummary
        '
        Me.XrTableSummary.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableSummary.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableSummary.Dpi = 25.4!
        Me.XrTableSummary.LocationFloat = New DevExpress.Utils.PointFloat(6.458163E-05!, 0.0!)
        Me.XrTableSummary.Name = "XrTableSummary"
        Me.XrTableSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow6})
        Me.XrTableSummary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTableSummary.StylePriority.UseBorderColor = False
        Me.XrTableSummary.StylePriority.UseBorders = False
        '
        'XrTableRow6
        '
        Me.XrTableRow6.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell101, Me.XrTableCell102, Me.XrTableCell103, Me.XrTableCell104, Me.XrTableCell105, Me.XrTableCell106, Me.XrTableCell107, Me.XrTableCell108, Me.XrTableCell109, Me.XrTableCell110, Me.XrTableCell111, Me.XrTableCell112, Me.XrTableCell113, Me.XrTableCell114, Me.XrTableCell115, Me.XrTableCell116, Me.XrTableCell117, Me.XrTableCell118, Me.XrTableCell119, Me.XrTableCell120, Me.XrTableCell121, Me.XrTableCell122, Me.XrTableCell123, Me.XrTableCell124, Me.XrTableCell125, Me.XrTableCell126})
        Me.XrTableRow6.Dpi = 25.4!
        Me.XrTableRow6.Name = "XrTableRow6"
        Me.XrTableRow6.Weight = 1.0R
        '
        'XrTableCell101
        '
        Me.XrTableCell101.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell101.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell101.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell101.Dpi = 25.4!
        Me.XrTableCell101.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[2]")})
        Me.XrTableCell101.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell101.Multiline = True
        Me.XrTableCell101.Name = "XrTableCell101"
        Me.XrTableCell101.StylePriority.UseBackColor = False
        Me.XrTableCell101.StylePriority.UseBorderColor = False
        Me.XrTableCell101.StylePriority.UseBorders = False
        Me.XrTableCell101.StylePriority.UseFont = False
        Me.XrTableCell101.StylePriority.UseTextAlignment = False
        Me.XrTableCell101.Text = "XrTableCell21"
        Me.XrTableCell101.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell101.Weight = 1.2251308833949437R
        '
        'XrTableCell102
        '
        Me.XrTableCell102.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell102.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell102.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell102.Dpi = 25.4!
        Me.XrTableCell102.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[3]")})
        Me.XrTableCell102.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell102.Multiline = True
        Me.XrTableCell102.Name = "XrTableCell102"
        Me.XrTableCell102.StylePriority.UseBackColor = False
        Me.XrTableCell102.StylePriority.UseBorderColor = False
        Me.XrTableCell102.StylePriority.UseBorders = False
        Me.XrTableCell102.StylePriority.UseFont = False
        Me.XrTableCell102.StylePriority.UseTextAlignment = False
        Me.XrTableCell102.Text = "XrTableCell22"
        Me.XrTableCell102.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell102.Weight = 1.2705061015450307R
        '
        'XrTableCell103
        '
        Me.XrTableCell103.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell103.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell103.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell103.Dpi = 25.4!
        Me.XrTableCell103.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[4]")})
        Me.XrTableCell103.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell103.Multiline = True
        Me.XrTableCell103.Name = "XrTableCell103"
        Me.XrTableCell103.StylePriority.UseBackColor = False
        Me.XrTableCell103.StylePriority.UseBorderColor = False
        Me.XrTableCell103.StylePriority.UseBorders = False
        Me.XrTableCell103.StylePriority.UseFont = False
        Me.XrTableCell103.StylePriority.UseTextAlignment = False
        Me.XrTableCell103.Text = "XrTableCell23"
        Me.XrTableCell103.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell103.Weight = 1.1108048487595494R
        '
        'XrTableCell104
        '
        Me.XrTableCell104.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell104.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell104.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell104.Dpi = 25.4!
        Me.XrTableCell104.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[5]")})
        Me.XrTableCell104.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell104.Multiline = True
        Me.XrTableCell104.Name = "XrTableCell104"
        Me.XrTableCell104.StylePriority.UseBackColor = False
        Me.XrTableCell104.StylePriority.UseBorderColor = False
        Me.XrTableCell104.StylePriority.UseBorders = False
        Me.XrTableCell104.StylePriority.UseFont = False
        Me.XrTableCell104.StylePriority.UseTextAlignment = False
        Me.XrTableCell104.Text = "XrTableCell24"
        Me.XrTableCell104.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell104.TextFormatString = "{0: #,0.000}"
        Me.XrTableCell104.Weight = 1.1142231124463147R
        '
        'XrTableCell105
        '
        Me.XrTableCell105.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell105.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell105.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell105.Dpi = 25.4!
        Me.XrTableCell105.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[6]")})
        Me.XrTableCell105.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell105.Multiline = True
        Me.XrTableCell105.Name = "XrTableCell105"
        Me.XrTableCell105.StylePriority.UseBackColor = False
        Me.XrTableCell105.StylePriority.UseBorderColor = False
        Me.XrTableCell105.StylePriority.UseBorders = False
        Me.XrTableCell105.StylePriority.UseFont = False
        Me.XrTableCell105.StylePriority.UseTextAlignment = False
        Me.XrTableCell105.Text = "XrTableCell25"
        Me.XrTableCell105.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell105.Weight = 0.93126598275530206R
        '
        'XrTableCell106
        '
        Me.XrTableCell106.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell106.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell106.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell106.Dpi = 25.4!
        Me.XrTableCell106.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[7]")})
        Me.XrTableCell106.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell106.Multiline = True
        Me.XrTableCell106.Name = "XrTableCell106"
        Me.XrTableCell106.Padding = New DevExpress.XtraPrinting.PaddingInfo(1.0!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell106.StylePriority.UseBackColor = False
        Me.XrTableCell106.StylePriority.UseBorderColor = False
        Me.XrTableCell106.StylePriority.UseBorders = False
        Me.XrTableCell106.StylePriority.UseFont = False
        Me.XrTableCell106.StylePriority.UsePadding = False
        Me.XrTableCell106.StylePriority.UseTextAlignment = False
        Me.XrTableCell106.Text = "XrTableCell26"
        Me.XrTableCell106.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell106.Weight = 1.3589664458695434R
        '
        'XrTableCell107
        '
        Me.XrTableCell107.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell107.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell107.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell107.Dpi = 25.4!
        Me.XrTableCell107.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[8]")})
        Me.XrTableCell107.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell107.Multiline = True
        Me.XrTableCell107.Name = "XrTableCell107"
        Me.XrTableCell107.StylePriority.UseBackColor = False
        Me.XrTableCell107.StylePriority.UseBorderColor = False
        Me.XrTableCell107.StylePriority.UseBorders = False
        Me.XrTableCell107.StylePriority.UseFont = False
        Me.XrTableCell107.StylePriority.UseTextAlignment = False
        Me.XrTableCell107.Text = "XrTableCell27"
        Me.XrTableCell107.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell107.Weight = 1.146716092669242R
        '
        'XrTableCell108
        '
        Me.XrTableCell108.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell108.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell108.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell108.Dpi = 25.4!
        Me.XrTableCell108.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[9]")})
        Me.XrTableCell108.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell108.Multiline = True
        Me.XrTableCell108.Name = "XrTableCell108"
        Me.XrTableCell108.StylePriority.UseBackColor = False
        Me.XrTableCell108.StylePriority.UseBorderColor = False
        Me.XrTableCell108.StylePriority.UseBorders = False
        Me.XrTableCell108.StylePriority.UseFont = False
        Me.XrTableCell108.StylePriority.UseTextAlignment = False
        Me.XrTableCell108.Text = "XrTableCell28"
        Me.XrTableCell108.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell108.Weight = 1.1467147888590936R
        '
        'XrTableCell109
        '
        Me.XrTableCell109.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell109.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell109.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell109.Dpi = 25.4!
        Me.XrTableCell109.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[10]")})
        Me.XrTableCell109.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell109.Multiline = True
        Me.XrTableCell109.Name = "XrTableCell109"
        Me.XrTableCell109.StylePriority.UseBackColor = False
        Me.XrTableCell109.StylePriority.UseBorderColor = False
        Me.XrTableCell109.StylePriority.UseBorders = False
        Me.XrTableCell109.StylePriority.UseFont = False
        Me.XrTableCell109.StylePriority.UseTextAlignment = False
        Me.XrTableCell109.Text = "XrTableCell29"
        Me.XrTableCell109.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell109.Weight = 1.1467115293337224R
        '
        'XrTableCell110
        '
        Me.XrTableCell110.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell110.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell110.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell110.Dpi = 25.4!
        Me.XrTableCell110.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[11]")})
        Me.XrTableCell110.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell110.Multiline = True
        Me.XrTableCell110.Name = "XrTableCell110"
        Me.XrTableCell110.StylePriority.UseBackColor = False
        Me.XrTableCell110.StylePriority.UseBorderColor = False
        Me.XrTableCell110.StylePriority.UseBorders = False
        Me.XrTableCell110.StylePriority.UseFont = False
        Me.XrTableCell110.StylePriority.UseTextAlignment = False
        Me.XrTableCell110.Text = "XrTableCell30"
        Me.XrTableCell110.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell110.Weight = 1.1467141369540192R
        '
        'XrTableCell111
        '
        Me.XrTableCell111.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell111.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell111.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell111.Dpi = 25.4!
        Me.XrTableCell111.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[12]")})
        Me.XrTableCell111.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell111.Multiline = True
        Me.XrTableCell111.Name = "XrTableCell111"
        Me.XrTableCell111.StylePriority.UseBackColor = False
        Me.XrTableCell111.StylePriority.UseBorderColor = False
        Me.XrTableCell111.StylePriority.UseBorders = False
        Me.XrTableCell111.StylePriority.UseFont = False
        Me.XrTableCell111.StylePriority.UseTextAlignment = False
        Me.XrTableCell111.Text = "XrTableCell31"
        Me.XrTableCell111.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell111.Weight = 1.1467141369540195R
        '
        'XrTableCell112
        '
        Me.XrTableCell112.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell112.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell112.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell112.Dpi = 25.4!
        Me.XrTableCell112.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[13]")})
        Me.XrTableCell112.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell112.Multiline = True
        Me.XrTableCell112.Name = "XrTableCell112"
        Me.XrTableCell112.StylePriority.UseBackColor = False
        Me.XrTableCell112.StylePriority.UseBorderColor = False
        Me.XrTableCell112.StylePriority.UseBorders = False
        Me.XrTableCell112.StylePriority.UseFont = False
        Me.XrTableCell112.StylePriority.UseTextAlignment = False
        Me.XrTableCell112.Text = "XrTableCell32"
        Me.XrTableCell112.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell112.Weight = 1.1735217774158269R
        '
        'XrTableCell113
        '
        Me.XrTableCell113.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell113.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell113.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell113.Dpi = 25.4!
        Me.XrTableCell113.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[14]")})
        Me.XrTableCell113.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell113.Multiline = True
        Me.XrTableCell113.Name = "XrTableCell113"
        Me.XrTableCell113.StylePriority.UseBackColor = False
        Me.XrTableCell113.StylePriority.UseBorderColor = False
        Me.XrTableCell113.StylePriority.UseBorders = False
        Me.XrTableCell113.StylePriority.UseFont = False
        Me.XrTableCell113.StylePriority.UseTextAlignment = False
        Me.XrTableCell113.Text = "XrTableCell33"
        Me.XrTableCell113.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell113.Weight = 1.119906496492212R
        '
        'XrTableCell114
        '
        Me.XrTableCell114.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell114.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell114.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell114.Dpi = 25.4!
        Me.XrTableCell114.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[15]")})
        Me.XrTableCell114.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell114.Multiline = True
        Me.XrTableCell114.Name = "XrTableCell114"
        Me.XrTableCell114.StylePriority.UseBackColor = False
        Me.XrTableCell114.StylePriority.UseBorderColor = False
        Me.XrTableCell114.StylePriority.UseBorders = False
        Me.XrTableCell114.StylePriority.UseFont = False
        Me.XrTableCell114.StylePriority.UseTextAlignment = False
        Me.XrTableCell114.Text = "XrTableCell34"
        Me.XrTableCell114.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell114.Weight = 1.1467167445743165R
        '
        'XrTableCell115
        '
        Me.XrTableCell115.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell115.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell115.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell115.Dpi = 25.4!
        Me.XrTableCell115.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[16]")})
        Me.XrTableCell115.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell115.Multiline = True
        Me.XrTableCell115.Name = "XrTableCell115"
        Me.XrTableCell115.StylePriority.UseBackColor = False
        Me.XrTableCell115.StylePriority.UseBorderColor = False
        Me.XrTableCell115.StylePriority.UseBorders = False
        Me.XrTableCell115.StylePriority.UseFont = False
        Me.XrTableCell115.StylePriority.UseTextAlignment = False
        Me.XrTableCell115.Text = "XrTableCell35"
        Me.XrTableCell115.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell115.Weight = 1.1467141369540195R
        '
        'XrTableCell116
        '
        Me.XrTableCell116.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell116.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell116.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell116.Dpi = 25.4!
        Me.XrTableCell116.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[17]")})
        Me.XrTableCell116.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell116.Multiline = True
        Me.XrTableCell116.Name = "XrTableCell116"
        Me.XrTableCell116.StylePriority.UseBackColor = False
        Me.XrTableCell116.StylePriority.UseBorderColor = False
        Me.XrTableCell116.StylePriority.UseBorders = False
        Me.XrTableCell116.StylePriority.UseFont = False
        Me.XrTableCell116.StylePriority.UseTextAlignment = False
        Me.XrTableCell116.Text = "XrTableCell36"
        Me.XrTableCell116.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell116.Weight = 1.1467167445743163R
        '
        'XrTableCell117
        '
        Me.XrTableCell117.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell117.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell117.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell117.Dpi = 25.4!
        Me.XrTableCell117.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[18]")})
        Me.XrTableCell117.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell117.Multiline = True
        Me.XrTableCell117.Name = "XrTableCell117"
        Me.XrTableCell117.StylePriority.UseBackColor = False
        Me.XrTableCell117.StylePriority.UseBorderColor = False
        Me.XrTableCell117.StylePriority.UseBorders = False
        Me.XrTableCell117.StylePriority.UseFont = False
        Me.XrTableCell117.StylePriority.UseTextAlignment = False
        Me.XrTableCell117.Text = "XrTableCell37"
        Me.XrTableCell117.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell117.Weight = 1.1467128331438712R
        '
        'XrTableCell118
        '
        Me.XrTableCell118.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell118.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell118.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell118.Dpi = 25.4!
        Me.XrTableCell118.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[19]")})
        Me.XrTableCell118.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell118.Multiline = True
        Me.XrTableCell118.Name = "XrTableCell118"
        Me.XrTableCell118.StylePriority.UseBackColor = False
        Me.XrTableCell118.StylePriority.UseBorderColor = False
        Me.XrTableCell118.StylePriority.UseBorders = False
        Me.XrTableCell118.StylePriority.UseFont = False
        Me.XrTableCell118.StylePriority.UseTextAlignment = False
        Me.XrTableCell118.Text = "XrTableCell38"
        Me.XrTableCell118.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell118.Weight = 1.1467115293337224R
        '
        'XrTableCell119
        '
        Me.XrTableCell119.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell119.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell119.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell119.Dpi = 25.4!
        Me.XrTableCell119.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[20]")})
        Me.XrTableCell119.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell119.Multiline = True
        Me.XrTableCell119.Name = "XrTableCell119"
        Me.XrTableCell119.StylePriority.UseBackColor = False
        Me.XrTableCell119.StylePriority.UseBorderColor = False
        Me.XrTableCell119.StylePriority.UseBorders = False
        Me.XrTableCell119.StylePriority.UseFont = False
        Me.XrTableCell119.StylePriority.UseTextAlignment = False
        Me.XrTableCell119.Text = "XrTableCell39"
        Me.XrTableCell119.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell119.Weight = 1.146712833143871R
        '
        'XrTableCell120
        '
        Me.XrTableCell120.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell120.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell120.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell120.Dpi = 25.4!
        Me.XrTableCell120.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[21]")})
        Me.XrTableCell120.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell120.Multiline = True
        Me.XrTableCell120.Name = "XrTableCell120"
        Me.XrTableCell120.StylePriority.UseBackColor = False
        Me.XrTableCell120.StylePriority.UseBorderColor = False
        Me.XrTableCell120.StylePriority.UseBorders = False
        Me.XrTableCell120.StylePriority.UseFont = False
        Me.XrTableCell120.StylePriority.UseTextAlignment = False
        Me.XrTableCell120.Text = "XrTableCell40"
        Me.XrTableCell120.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell120.Weight = 1.1467189447539416R
        '
        'XrTableCell121
        '
        Me.XrTableCell121.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell121.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell121.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell121.Dpi = 25.4!
        Me.XrTableCell121.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[22]")})
        Me.XrTableCell121.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell121.Multiline = True
        Me.XrTableCell121.Name = "XrTableCell121"
        Me.XrTableCell121.StylePriority.UseBackColor = False
        Me.XrTableCell121.StylePriority.UseBorderColor = False
        Me.XrTableCell121.StylePriority.UseBorders = False
        Me.XrTableCell121.StylePriority.UseFont = False
        Me.XrTableCell121.StylePriority.UseTextAlignment = False
        Me.XrTableCell121.Text = "XrTableCell41"
        Me.XrTableCell121.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell121.Weight = 1.146716663086182R
        '
        'XrTableCell122
        '
        Me.XrTableCell122.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell122.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell122.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell122.Dpi = 25.4!
        Me.XrTableCell122.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[23]")})
        Me.XrTableCell122.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell122.Multiline = True
        Me.XrTableCell122.Name = "XrTableCell122"
        Me.XrTableCell122.StylePriority.UseBackColor = False
        Me.XrTableCell122.StylePriority.UseBorderColor = False
        Me.XrTableCell122.StylePriority.UseBorders = False
        Me.XrTableCell122.StylePriority.UseFont = False
        Me.XrTableCell122.StylePriority.UseTextAlignment = False
        Me.XrTableCell122.Text = "XrTableCell42"
        Me.XrTableCell122.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell122.Visible = False
        Me.XrTableCell122.Weight = 0.045218695802209827R
        '
        'XrTableCell123
        '
        Me.XrTableCell123.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell123.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell123.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell123.Dpi = 25.4!
        Me.XrTableCell123.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[24]")})
        Me.XrTableCell123.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell123.Multiline = True
        Me.XrTableCell123.Name = "XrTableCell123"
        Me.XrTableCell123.StylePriority.UseBackColor = False
        Me.XrTableCell123.StylePriority.UseBorderColor = False
        Me.XrTableCell123.StylePriority.UseBorders = False
        Me.XrTableCell123.StylePriority.UseFont = False
        Me.XrTableCell123.StylePriority.UseTextAlignment = False
        Me.XrTableCell123.Text = "XrTableCell43"
        Me.XrTableCell123.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell123.Visible = False
        Me.XrTableCell123.Weight = 0.045216088179826919R
        '
        'XrTableCell124
        '
        Me.XrTableCell124.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell124.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell124.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell124.Dpi = 25.4!
        Me.XrTableCell124.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[25]")})
        Me.XrTableCell124.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell124.Multiline = True
        Me.XrTableCell124.Name = "XrTableCell124"
        Me.XrTableCell124.StylePriority.UseBackColor = False
        Me.XrTableCell124.StylePriority.UseBorderColor = False
        Me.XrTableCell124.StylePriority.UseBorders = False
        Me.XrTableCell124.StylePriority.UseFont = False
        Me.XrTableCell124.StylePriority.UseTextAlignment = False
        Me.XrTableCell124.Text = "XrTableCell44"
        Me.XrTableCell124.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell124.Visible = False
        Me.XrTableCell124.Weight = 0.045216088181078363R
        '
        'XrTableCell125
        '
        Me.XrTableCell125.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell125.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell125.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell125.Dpi = 25.4!
        Me.XrTableCell125.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[26]")})
        Me.XrTableCell125.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell125.Multiline = True
        Me.XrTableCell125.Name = "XrTableCell125"
        Me.XrTableCell125.StylePriority.UseBackColor = False
        Me.XrTableCell125.StylePriority.UseBorderColor = False
        Me.XrTableCell125.StylePriority.UseBorders = False
        Me.XrTableCell125.StylePriority.UseFont = False
        Me.XrTableCell125.StylePriority.UseTextAlignment = False
        Me.XrTableCell125.Text = "XrTableCell45"
        Me.XrTableCell125.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell125.Visible = False
        Me.XrTableCell125.Weight = 0.045216088179409248R
        '
        'XrTableCell126
        '
        Me.XrTableCell126.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell126.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell126.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell126.Dpi = 25.4!
        Me.XrTableCell126.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[27]")})
        Me.XrTableCell126.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell126.Multiline = True
        Me.XrTableCell126.Name = "XrTableCell126"
        Me.XrTableCell126.StylePriority.UseBackColor = False
        Me.XrTableCell126.StylePriority.UseBorderColor = False
        Me.XrTableCell126.StylePriority.UseBorders = False
        Me.XrTableCell126.StylePriority.UseFont = False
        Me.XrTableCell126.StylePriority.UseTextAlignment = False
        Me.XrTableCell126.Text = "XrTableCell46"
        Me.XrTableCell126.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell126.Visible = False
        Me.XrTableCell126.Weight = 0.045215816415496212R
        '
        'XrTableGroupsSummary
        '
        Me.XrTableGroupsSummary.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableGroupsSummary.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableGroupsSummary.Dpi = 25.4!
        Me.XrTableGroupsSummary.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.6104117!)
        Me.XrTableGroupsSummary.Name = "XrTableGroupsSummary"
        Me.XrTableGroupsSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableGroupsSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow7})
        Me.XrTableGroupsSummary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTableGroupsSummary.StylePriority.UseBackColor = False
        Me.XrTableGroupsSummary.StylePriority.UseBorderColor = False
        Me.XrTableGroupsSummary.StylePriority.UseBorders = False
        Me.XrTableGroupsSummary.StylePriority.UseForeColor = False
        '
        'XrTableRow7
        '
        Me.XrTableRow7.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell127, Me.XrTableCell128, Me.XrTableCell129, Me.XrTableCell130, Me.XrTableCell131, Me.XrTableCell132, Me.XrTableCell133, Me.XrTableCell134, Me.XrTableCell135, Me.XrTableCell136, Me.XrTableCell137, Me.XrTableCell138, Me.XrTableCell139, Me.XrTableCell140, Me.XrTableCell141, Me.XrTableCell142, Me.XrTableCell143, Me.XrTableCell144, Me.XrTableCell145, Me.XrTableCell146, Me.XrTableCell147, Me.XrTableCell148, Me.XrTableCell149, Me.XrTableCell150, Me.XrTableCell151, Me.XrTableCell152})
        Me.XrTableRow7.Dpi = 25.4!
        Me.XrTableRow7.Name = "XrTableRow7"
        Me.XrTableRow7.StylePriority.UseBackColor = False
        Me.XrTableRow7.StylePriority.UseForeColor = False
        Me.XrTableRow7.Weight = 1.0R
        '
        'XrTableCell127
        '
        Me.XrTableCell127.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell127.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell127.Dpi = 25.4!
        Me.XrTableCell127.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell127.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell127.Multiline = True
        Me.XrTableCell127.Name = "XrTableCell127"
        Me.XrTableCell127.StylePriority.UseBackColor = False
        Me.XrTableCell127.StylePriority.UseBorders = False
        Me.XrTableCell127.StylePriority.UseFont = False
        Me.XrTableCell127.StylePriority.UseForeColor = False
        Me.XrTableCell127.StylePriority.UseTextAlignment = False
        Me.XrTableCell127.Text = "XrTableCell75"
        Me.XrTableCell127.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell127.Weight = 1.303453752480567R
        '
        'XrTableCell128
        '
        Me.XrTableCell128.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell128.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell128.Dpi = 25.4!
        Me.XrTableCell128.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell128.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell128.Multiline = True
        Me.XrTableCell128.Name = "XrTableCell128"
        Me.XrTableCell128.StylePriority.UseBackColor = False
        Me.XrTableCell128.StylePriority.UseBorders = False
        Me.XrTableCell128.StylePriority.UseFont = False
        Me.XrTableCell128.StylePriority.UseForeColor = False
        Me.XrTableCell128.StylePriority.UseTextAlignment = False
        Me.XrTableCell128.Text = "XrTableCell76"
        Me.XrTableCell128.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell128.Weight = 1.3517288392690732R
        '
        'XrTableCell129
        '
        Me.XrTableCell129.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell129.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell129.Dpi = 25.4!
        Me.XrTableCell129.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell129.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell129.Multiline = True
        Me.XrTableCell129.Name = "XrTableCell129"
        Me.XrTableCell129.StylePriority.UseBackColor = False
        Me.XrTableCell129.StylePriority.UseBorders = False
        Me.XrTableCell129.StylePriority.UseFont = False
        Me.XrTableCell129.StylePriority.UseForeColor = False
        Me.XrTableCell129.StylePriority.UseTextAlignment = False
        Me.XrTableCell129.Text = "XrTableCell77"
        Me.XrTableCell129.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell129.Weight = 1.1818185674738513R
        '
        'XrTableCell130
        '
        Me.XrTableCell130.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell130.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell130.Dpi = 25.4!
        Me.XrTableCell130.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell130.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell130.Multiline = True
        Me.XrTableCell130.Name = "XrTableCell130"
        Me.XrTableCell130.StylePriority.UseBackColor = False
        Me.XrTableCell130.StylePriority.UseBorders = False
        Me.XrTableCell130.StylePriority.UseFont = False
        Me.XrTableCell130.StylePriority.UseForeColor = False
        Me.XrTableCell130.StylePriority.UseTextAlignment = False
        Me.XrTableCell130.Text = "Strecke"
        Me.XrTableCell130.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell130.Weight = 1.1854553220852737R
        '
        'XrTableCell131
        '
        Me.XrTableCell131.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell131.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell131.Dpi = 25.4!
        Me.XrTableCell131.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell131.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell131.Multiline = True
        Me.XrTableCell131.Name = "XrTableCell131"
        Me.XrTableCell131.StylePriority.UseBackColor = False
        Me.XrTableCell131.StylePriority.UseBorders = False
        Me.XrTableCell131.StylePriority.UseFont = False
        Me.XrTableCell131.StylePriority.UseForeColor = False
        Me.XrTableCell131.StylePriority.UseTextAlignment = False
        Me.XrTableCell131.Text = "Baulast"
        Me.XrTableCell131.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell131.Weight = 0.99080347201670038R
        '
        'XrTableCell132
        '
        Me.XrTableCell132.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell132.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell132.Dpi = 25.4!
        Me.XrTableCell132.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell132.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell132.Multiline = True
        Me.XrTableCell132.Name = "XrTableCell132"
        Me.XrTableCell132.StylePriority.UseBackColor = False
        Me.XrTableCell132.StylePriority.UseBorders = False
        Me.XrTableCell132.StylePriority.UseFont = False
        Me.XrTableCell132.StylePriority.UseForeColor = False
        Me.XrTableCell132.StylePriority.UseTextAlignment = False
        Me.XrTableCell132.Text = "Standzeit"
        Me.XrTableCell132.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell132.Weight = 1.4458506717640236R
        '
        'XrTableCell133
        '
        Me.XrTableCell133.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell133.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell133.Dpi = 25.4!
        Me.XrTableCell133.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell133.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell133.Multiline = True
        Me.XrTableCell133.Name = "XrTableCell133"
        Me.XrTableCell133.StylePriority.UseBackColor = False
        Me.XrTableCell133.StylePriority.UseBorders = False
        Me.XrTableCell133.StylePriority.UseFont = False
        Me.XrTableCell133.StylePriority.UseForeColor = False
        Me.XrTableCell133.StylePriority.UseTextAlignment = False
        Me.XrTableCell133.Text = "XrTableCell81"
        Me.XrTableCell133.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell133.Weight = 1.2200237932039135R
        '
        'XrTableCell134
        '
        Me.XrTableCell134.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell134.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell134.Dpi = 25.4!
        Me.XrTableCell134.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell134.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell134.Multiline = True
        Me.XrTableCell134.Name = "XrTableCell134"
        Me.XrTableCell134.StylePriority.UseBackColor = False
        Me.XrTableCell134.StylePriority.UseBorders = False
        Me.XrTableCell134.StylePriority.UseFont = False
        Me.XrTableCell134.StylePriority.UseForeColor = False
        Me.XrTableCell134.StylePriority.UseTextAlignment = False
        Me.XrTableCell134.Text = "XrTableCell82"
        Me.XrTableCell134.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell134.Weight = 1.2200237932039135R
        '
        'XrTableCell135
        '
        Me.XrTableCell135.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell135.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell135.Dpi = 25.4!
        Me.XrTableCell135.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell135.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell135.Multiline = True
        Me.XrTableCell135.Name = "XrTableCell135"
        Me.XrTableCell135.StylePriority.UseBackColor = False
        Me.XrTableCell135.StylePriority.UseBorders = False
        Me.XrTableCell135.StylePriority.UseFont = False
        Me.XrTableCell135.StylePriority.UseForeColor = False
        Me.XrTableCell135.StylePriority.UseTextAlignment = False
        Me.XrTableCell135.Text = "XrTableCell83"
        Me.XrTableCell135.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell135.Weight = 1.2200237932039135R
        '
        'XrTableCell136
        '
        Me.XrTableCell136.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell136.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell136.Dpi = 25.4!
        Me.XrTableCell136.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell136.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell136.Multiline = True
        Me.XrTableCell136.Name = "XrTableCell136"
        Me.XrTableCell136.StylePriority.UseBackColor = False
        Me.XrTableCell136.StylePriority.UseBorders = False
        Me.XrTableCell136.StylePriority.UseFont = False
        Me.XrTableCell136.StylePriority.UseForeColor = False
        Me.XrTableCell136.StylePriority.UseTextAlignment = False
        Me.XrTableCell136.Text = "XrTableCell84"
        Me.XrTableCell136.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell136.Weight = 1.2200237932039135R
        '
        'XrTableCell137
        '
        Me.XrTableCell137.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell137.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell137.Dpi = 25.4!
        Me.XrTableCell137.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell137.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell137.Multiline = True
        Me.XrTableCell137.Name = "XrTableCell137"
        Me.XrTableCell137.StylePriority.UseBackColor = False
        Me.XrTableCell137.StylePriority.UseBorders = False
        Me.XrTableCell137.StylePriority.UseFont = False
        Me.XrTableCell137.StylePriority.UseForeColor = False
        Me.XrTableCell137.StylePriority.UseTextAlignment = False
        Me.XrTableCell137.Text = "XrTableCell85"
        Me.XrTableCell137.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell137.Weight = 1.2200237932039135R
        '
        'XrTableCell138
        '
        Me.XrTableCell138.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell138.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell138.Dpi = 25.4!
        Me.XrTableCell138.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell138.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell138.Multiline = True
        Me.XrTableCell138.Name = "XrTableCell138"
        Me.XrTableCell138.StylePriority.UseBackColor = False
        Me.XrTableCell138.StylePriority.UseBorders = False
        Me.XrTableCell138.StylePriority.UseFont = False
        Me.XrTableCell138.StylePriority.UseForeColor = False
        Me.XrTableCell138.StylePriority.UseTextAlignment = False
        Me.XrTableCell138.Text = "XrTableCell86"
        Me.XrTableCell138.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell138.Weight = 1.2200237932039135R
        '
        'XrTableCell139
        '
        Me.XrTableCell139.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell139.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell139.Dpi = 25.4!
        Me.XrTableCell139.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell139.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell139.Multiline = True
        Me.XrTableCell139.Name = "XrTableCell139"
        Me.XrTableCell139.StylePriority.UseBackColor = False
        Me.XrTableCell139.StylePriority.UseBorders = False
        Me.XrTableCell139.StylePriority.UseFont = False
        Me.XrTableCell139.StylePriority.UseForeColor = False
        Me.XrTableCell139.StylePriority.UseTextAlignment = False
        Me.XrTableCell139.Text = "XrTableCell87"
        Me.XrTableCell139.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell139.Weight = 1.2200237932039135R
        '
        'XrTableCell140
        '
        Me.XrTableCell140.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell140.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell140.Dpi = 25.4!
        Me.XrTableCell140.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell140.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell140.Multiline = True
        Me.XrTableCell140.Name = "XrTableCell140"
        Me.XrTableCell140.StylePriority.UseBackColor = False
        Me.XrTableCell140.StylePriority.UseBorders = False
        Me.XrTableCell140.StylePriority.UseFont = False
        Me.XrTableCell140.StylePriority.UseForeColor = False
        Me.XrTableCell140.StylePriority.UseTextAlignment = False
        Me.XrTableCell140.Text = "XrTableCell88"
        Me.XrTableCell140.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell140.Weight = 1.2200237932039135R
        '
        'XrTableCell141
        '
        Me.XrTableCell141.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell141.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell141.Dpi = 25.4!
        Me.XrTableCell141.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell141.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell141.Multiline = True
        Me.XrTableCell141.Name = "XrTableCell141"
        Me.XrTableCell141.StylePriority.UseBackColor = False
        Me.XrTableCell141.StylePriority.UseBorders = False
        Me.XrTableCell141.StylePriority.UseFont = False
        Me.XrTableCell141.StylePriority.UseForeColor = False
        Me.XrTableCell141.StylePriority.UseTextAlignment = False
        Me.XrTableCell141.Text = "XrTableCell89"
        Me.XrTableCell141.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell141.Weight = 1.2200237932039135R
        '
        'XrTableCell142
        '
        Me.XrTableCell142.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell142.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell142.Dpi = 25.4!
        Me.XrTableCell142.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell142.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell142.Multiline = True
        Me.XrTableCell142.Name = "XrTableCell142"
        Me.XrTableCell142.StylePriority.UseBackColor = False
        Me.XrTableCell142.StylePriority.UseBorders = False
        Me.XrTableCell142.StylePriority.UseFont = False
        Me.XrTableCell142.StylePriority.UseForeColor = False
        Me.XrTableCell142.StylePriority.UseTextAlignment = False
        Me.XrTableCell142.Text = "XrTableCell90"
        Me.XrTableCell142.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell142.Weight = 1.2200237932039135R
        '
        'XrTableCell143
        '
        Me.XrTableCell143.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell143.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell143.Dpi = 25.4!
        Me.XrTableCell143.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell143.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell143.Multiline = True
        Me.XrTableCell143.Name = "XrTableCell143"
        Me.XrTableCell143.StylePriority.UseBackColor = False
        Me.XrTableCell143.StylePriority.UseBorders = False
        Me.XrTableCell143.StylePriority.UseFont = False
        Me.XrTableCell143.StylePriority.UseForeColor = False
        Me.XrTableCell143.StylePriority.UseTextAlignment = False
        Me.XrTableCell143.Text = "XrTableCell91"
        Me.XrTableCell143.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell143.Weight = 1.2200237932039135R
        '
        'XrTableCell144
        '
        Me.XrTableCell144.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell144.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell144.Dpi = 25.4!
        Me.XrTableCell144.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell144.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell144.Multiline = True
        Me.XrTableCell144.Name = "XrTableCell144"
        Me.XrTableCell144.StylePriority.UseBackColor = False
        Me.XrTableCell144.StylePriority.UseBorders = False
        Me.XrTableCell144.StylePriority.UseFont = False
        Me.XrTableCell144.StylePriority.UseForeColor = False
        Me.XrTableCell144.StylePriority.UseTextAlignment = False
        Me.XrTableCell144.Text = "XrTableCell92"
        Me.XrTableCell144.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell144.Weight = 1.2200237932039135R
        '
        'XrTableCell145
        '
        Me.XrTableCell145.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell145.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell145.Dpi = 25.4!
        Me.XrTableCell145.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell145.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell145.Multiline = True
        Me.XrTableCell145.Name = "XrTableCell145"
        Me.XrTableCell145.StylePriority.UseBackColor = False
        Me.XrTableCell145.StylePriority.UseBorders = False
        Me.XrTableCell145.StylePriority.UseFont = False
        Me.XrTableCell145.StylePriority.UseForeColor = False
        Me.XrTableCell145.StylePriority.UseTextAlignment = False
        Me.XrTableCell145.Text = "XrTableCell93"
        Me.XrTableCell145.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell145.Weight = 1.2200237932039135R
        '
        'XrTableCell146
        '
        Me.XrTableCell146.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell146.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell146.Dpi = 25.4!
        Me.XrTableCell146.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell146.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell146.Multiline = True
        Me.XrTableCell146.Name = "XrTableCell146"
        Me.XrTableCell146.StylePriority.UseBackColor = False
        Me.XrTableCell146.StylePriority.UseBorders = False
        Me.XrTableCell146.StylePriority.UseFont = False
        Me.XrTableCell146.StylePriority.UseForeColor = False
        Me.XrTableCell146.StylePriority.UseTextAlignment = False
        Me.XrTableCell146.Text = "XrTableCell94"
        Me.XrTableCell146.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell146.Weight = 1.2200237932039135R
        '
        'XrTableCell147
        '
        Me.XrTableCell147.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell147.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell147.Dpi = 25.4!
        Me.XrTableCell147.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell147.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell147.Multiline = True
        Me.XrTableCell147.Name = "XrTableCell147"
        Me.XrTableCell147.StylePriority.UseBackColor = False
        Me.XrTableCell147.StylePriority.UseBorders = False
        Me.XrTableCell147.StylePriority.UseFont = False
        Me.XrTableCell147.StylePriority.UseForeColor = False
        Me.XrTableCell147.StylePriority.UseTextAlignment = False
        Me.XrTableCell147.Text = "XrTableCell95"
        Me.XrTableCell147.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell147.Weight = 1.2200237932039135R
        '
        'XrTableCell148
        '
        Me.XrTableCell148.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell148.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell148.Dpi = 25.4!
        Me.XrTableCell148.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell148.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell148.Multiline = True
        Me.XrTableCell148.Name = "XrTableCell148"
        Me.XrTableCell148.StylePriority.UseBackColor = False
        Me.XrTableCell148.StylePriority.UseBorders = False
        Me.XrTableCell148.StylePriority.UseFont = False
        Me.XrTableCell148.StylePriority.UseForeColor = False
        Me.XrTableCell148.StylePriority.UseTextAlignment = False
        Me.XrTableCell148.Text = "XrTableCell96"
        Me.XrTableCell148.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell148.Visible = False
        Me.XrTableCell148.Weight = 0.048106058077378666R
        '
        'XrTableCell149
        '
        Me.XrTableCell149.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell149.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell149.Dpi = 25.4!
        Me.XrTableCell149.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell149.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell149.Multiline = True
        Me.XrTableCell149.Name = "XrTableCell149"
        Me.XrTableCell149.StylePriority.UseBackColor = False
        Me.XrTableCell149.StylePriority.UseBorders = False
        Me.XrTableCell149.StylePriority.UseFont = False
        Me.XrTableCell149.StylePriority.UseForeColor = False
        Me.XrTableCell149.StylePriority.UseTextAlignment = False
        Me.XrTableCell149.Text = "XrTableCell97"
        Me.XrTableCell149.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell149.Visible = False
        Me.XrTableCell149.Weight = 0.048106679648073136R
        '
        'XrTableCell150
        '
        Me.XrTableCell150.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell150.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell150.Dpi = 25.4!
        Me.XrTableCell150.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell150.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell150.Multiline = True
        Me.XrTableCell150.Name = "XrTableCell150"
        Me.XrTableCell150.StylePriority.UseBackColor = False
        Me.XrTableCell150.StylePriority.UseBorders = False
        Me.XrTableCell150.StylePriority.UseFont = False
        Me.XrTableCell150.StylePriority.UseForeColor = False
        Me.XrTableCell150.StylePriority.UseTextAlignment = False
        Me.XrTableCell150.Text = "XrTableCell98"
        Me.XrTableCell150.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell150.Visible = False
        Me.XrTableCell150.Weight = 0.048106853046511408R
        '
        'XrTableCell151
        '
        Me.XrTableCell151.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell151.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell151.Dpi = 25.4!
        Me.XrTableCell151.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell151.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell151.Multiline = True
        Me.XrTableCell151.Name = "XrTableCell151"
        Me.XrTableCell151.StylePriority.UseBackColor = False
        Me.XrTableCell151.StylePriority.UseBorders = False
        Me.XrTableCell151.StylePriority.UseFont = False
        Me.XrTableCell151.StylePriority.UseForeColor = False
        Me.XrTableCell151.StylePriority.UseTextAlignment = False
        Me.XrTableCell151.Text = "XrTableCell99"
        Me.XrTableCell151.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell151.Visible = False
        Me.XrTableCell151.Weight = 0.048106828002475899R
        '
        'XrTableCell152
        '
        Me.XrTableCell152.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell152.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell152.Dpi = 25.4!
        Me.XrTableCell152.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell152.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell152.Multiline = True
        Me.XrTableCell152.Name = "XrTableCell152"
        Me.XrTableCell152.StylePriority.UseBackColor = False
        Me.XrTableCell152.StylePriority.UseBorders = False
        Me.XrTableCell152.StylePriority.UseFont = False
        Me.XrTableCell152.StylePriority.UseForeColor = False
        Me.XrTableCell152.StylePriority.UseTextAlignment = False
        Me.XrTableCell152.Text = "XrTableCell100"
        Me.XrTableCell152.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell152.Visible = False
        Me.XrTableCell152.Weight = 0.048106058077378666R
        '
        'XrTable4Summary
        '
        Me.XrTable4Summary.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrTable4Summary.Dpi = 25.4!
        Me.XrTable4Summary.ForeColor = System.Drawing.Color.Black
        Me.XrTable4Summary.LocationFloat = New DevExpress.Utils.PointFloat(6.459554E-05!, 5.610413!)
        Me.XrTable4Summary.Name = "XrTable4Summary"
        Me.XrTable4Summary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTable4Summary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow8})
        Me.XrTable4Summary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTable4Summary.StylePriority.UseBackColor = False
        Me.XrTable4Summary.StylePriority.UseForeColor = False
        '
        'XrTableRow8
        '
        Me.XrTableRow8.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrTableRow8.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell153, Me.XrTableCell154, Me.XrTableCell155, Me.XrTableCell156, Me.XrTableCell157, Me.XrTableCell158, Me.XrTableCell159, Me.XrTableCell160, Me.XrTableCell161, Me.XrTableCell162, Me.XrTableCell163, Me.XrTableCell164, Me.XrTableCell165, Me.XrTableCell166, Me.XrTableCell167, Me.XrTableCell168, Me.XrTableCell169, Me.XrTableCell170, Me.XrTableCell171, Me.XrTableCell172, Me.XrTableCell173, Me.XrTableCell174, Me.XrTableCell175, Me.XrTableCell176, Me.XrTableCell177, Me.XrTableCell178})
        Me.XrTableRow8.Dpi = 25.4!
        Me.XrTableRow8.ForeColor = System.Drawing.Color.Black
        Me.XrTableRow8.Name = "XrTableRow8"
        Me.XrTableRow8.StylePriority.UseBackColor = False
        Me.XrTableRow8.StylePriority.UseForeColor = False
        Me.XrTableRow8.Weight = 1.0R
        '
        'XrTableCell153
        '
        Me.XrTableCell153.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell153.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell153.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell153.Dpi = 25.4!
        Me.XrTableCell153.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell153.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell153.Multiline = True
        Me.XrTableCell153.Name = "XrTableCell153"
        Me.XrTableCell153.StylePriority.UseBackColor = False
        Me.XrTableCell153.StylePriority.UseBorderColor = False
        Me.XrTableCell153.StylePriority.UseBorders = False
        Me.XrTableCell153.StylePriority.UseFont = False
        Me.XrTableCell153.StylePriority.UseForeColor = False
        Me.XrTableCell153.StylePriority.UseTextAlignment = False
        Me.XrTableCell153.Text = "hh:mm:ss"
        Me.XrTableCell153.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell153.Weight = 1.2251308833949437R
        '
        'XrTableCell154
        '
        Me.XrTableCell154.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell154.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell154.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell154.Dpi = 25.4!
        Me.XrTableCell154.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell154.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell154.Multiline = True
        Me.XrTableCell154.Name = "XrTableCell154"
        Me.XrTableCell154.StylePriority.UseBackColor = False
        Me.XrTableCell154.StylePriority.UseBorderColor = False
        Me.XrTableCell154.StylePriority.UseBorders = False
        Me.XrTableCell154.StylePriority.UseFont = False
        Me.XrTableCell154.StylePriority.UseForeColor = False
        Me.XrTableCell154.StylePriority.UseTextAlignment = False
        Me.XrTableCell154.Text = "hh:mm:ss"
        Me.XrTableCell154.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell154.Weight = 1.2705061015450307R
        '
        'XrTableCell155
        '
        Me.XrTableCell155.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell155.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell155.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell155.Dpi = 25.4!
        Me.XrTableCell155.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell155.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell155.Multiline = True
        Me.XrTableCell155.Name = "XrTableCell155"
        Me.XrTableCell155.StylePriority.UseBackColor = False
        Me.XrTableCell155.StylePriority.UseBorderColor = False
        Me.XrTableCell155.StylePriority.UseBorders = False
        Me.XrTableCell155.StylePriority.UseFont = False
        Me.XrTableCell155.StylePriority.UseForeColor = False
        Me.XrTableCell155.StylePriority.UseTextAlignment = False
        Me.XrTableCell155.Text = "hh:mm:ss"
        Me.XrTableCell155.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell155.Weight = 1.1108048487595494R
        '
        'XrTableCell156
        '
        Me.XrTableCell156.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell156.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell156.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell156.Dpi = 25.4!
        Me.XrTableCell156.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell156.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell156.Multiline = True
        Me.XrTableCell156.Name = "XrTableCell156"
        Me.XrTableCell156.StylePriority.UseBackColor = False
        Me.XrTableCell156.StylePriority.UseBorderColor = False
        Me.XrTableCell156.StylePriority.UseBorders = False
        Me.XrTableCell156.StylePriority.UseFont = False
        Me.XrTableCell156.StylePriority.UseForeColor = False
        Me.XrTableCell156.StylePriority.UseTextAlignment = False
        Me.XrTableCell156.Text = "XrTableCell24"
        Me.XrTableCell156.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell156.Weight = 1.1142121376038054R
        '
        'XrTableCell157
        '
        Me.XrTableCell157.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell157.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell157.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell157.Dpi = 25.4!
        Me.XrTableCell157.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell157.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell157.Multiline = True
        Me.XrTableCell157.Name = "XrTableCell157"
        Me.XrTableCell157.StylePriority.UseBackColor = False
        Me.XrTableCell157.StylePriority.UseBorderColor = False
        Me.XrTableCell157.StylePriority.UseBorders = False
        Me.XrTableCell157.StylePriority.UseFont = False
        Me.XrTableCell157.StylePriority.UseForeColor = False
        Me.XrTableCell157.StylePriority.UseTextAlignment = False
        Me.XrTableCell157.Text = "XrTableCell25"
        Me.XrTableCell157.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell157.Weight = 0.93126735166327593R
        '
        'XrTableCell158
        '
        Me.XrTableCell158.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell158.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell158.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell158.Dpi = 25.4!
        Me.XrTableCell158.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell158.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell158.Multiline = True
        Me.XrTableCell158.Name = "XrTableCell158"
        Me.XrTableCell158.StylePriority.UseBackColor = False
        Me.XrTableCell158.StylePriority.UseBorderColor = False
        Me.XrTableCell158.StylePriority.UseBorders = False
        Me.XrTableCell158.StylePriority.UseFont = False
        Me.XrTableCell158.StylePriority.UseForeColor = False
        Me.XrTableCell158.StylePriority.UseTextAlignment = False
        Me.XrTableCell158.Text = "XrTableCell26"
        Me.XrTableCell158.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell158.Weight = 1.3589760842952523R
        '
        'XrTableCell159
        '
        Me.XrTableCell159.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell159.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell159.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell159.Dpi = 25.4!
        Me.XrTableCell159.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell159.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell159.Multiline = True
        Me.XrTableCell159.Name = "XrTableCell159"
        Me.XrTableCell159.StylePriority.UseBackColor = False
        Me.XrTableCell159.StylePriority.UseBorderColor = False
        Me.XrTableCell159.StylePriority.UseBorders = False
        Me.XrTableCell159.StylePriority.UseFont = False
        Me.XrTableCell159.StylePriority.UseForeColor = False
        Me.XrTableCell159.StylePriority.UseTextAlignment = False
        Me.XrTableCell159.Text = "XrTableCell27"
        Me.XrTableCell159.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell159.Weight = 1.1467151191360805R
        '
        'XrTableCell160
        '
        Me.XrTableCell160.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell160.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell160.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell160.Dpi = 25.4!
        Me.XrTableCell160.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell160.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell160.Multiline = True
        Me.XrTableCell160.Name = "XrTableCell160"
        Me.XrTableCell160.StylePriority.UseBackColor = False
        Me.XrTableCell160.StylePriority.UseBorderColor = False
        Me.XrTableCell160.StylePriority.UseBorders = False
        Me.XrTableCell160.StylePriority.UseFont = False
        Me.XrTableCell160.StylePriority.UseForeColor = False
        Me.XrTableCell160.StylePriority.UseTextAlignment = False
        Me.XrTableCell160.Text = "XrTableCell28"
        Me.XrTableCell160.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell160.Weight = 1.14671120770647R
        '
        'XrTableCell161
        '
        Me.XrTableCell161.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell161.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell161.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell161.Dpi = 25.4!
        Me.XrTableCell161.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell161.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell161.Multiline = True
        Me.XrTableCell161.Name = "XrTableCell161"
        Me.XrTableCell161.StylePriority.UseBackColor = False
        Me.XrTableCell161.StylePriority.UseBorderColor = False
        Me.XrTableCell161.StylePriority.UseBorders = False
        Me.XrTableCell161.StylePriority.UseFont = False
        Me.XrTableCell161.StylePriority.UseForeColor = False
        Me.XrTableCell161.StylePriority.UseTextAlignment = False
        Me.XrTableCell161.Text = "XrTableCell29"
        Me.XrTableCell161.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell161.Weight = 1.146715119136081R
        '
        'XrTableCell162
        '
        Me.XrTableCell162.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell162.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell162.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell162.Dpi = 25.4!
        Me.XrTableCell162.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell162.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell162.Multiline = True
        Me.XrTableCell162.Name = "XrTableCell162"
        Me.XrTableCell162.StylePriority.UseBackColor = False
        Me.XrTableCell162.StylePriority.UseBorderColor = False
        Me.XrTableCell162.StylePriority.UseBorders = False
        Me.XrTableCell162.StylePriority.UseFont = False
        Me.XrTableCell162.StylePriority.UseForeColor = False
        Me.XrTableCell162.StylePriority.UseTextAlignment = False
        Me.XrTableCell162.Text = "XrTableCell30"
        Me.XrTableCell162.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell162.Weight = 1.14671251151634R
        '
        'XrTableCell163
        '
        Me.XrTableCell163.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell163.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell163.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell163.Dpi = 25.4!
        Me.XrTableCell163.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell163.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell163.Multiline = True
        Me.XrTableCell163.Name = "XrTableCell163"
        Me.XrTableCell163.StylePriority.UseBackColor = False
        Me.XrTableCell163.StylePriority.UseBorderColor = False
        Me.XrTableCell163.StylePriority.UseBorders = False
        Me.XrTableCell163.StylePriority.UseFont = False
        Me.XrTableCell163.StylePriority.UseForeColor = False
        Me.XrTableCell163.StylePriority.UseTextAlignment = False
        Me.XrTableCell163.Text = "XrTableCell31"
        Me.XrTableCell163.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell163.Weight = 1.1467151191360807R
        '
        'XrTableCell164
        '
        Me.XrTableCell164.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell164.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell164.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell164.Dpi = 25.4!
        Me.XrTableCell164.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell164.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell164.Multiline = True
        Me.XrTableCell164.Name = "XrTableCell164"
        Me.XrTableCell164.StylePriority.UseBackColor = False
        Me.XrTableCell164.StylePriority.UseBorderColor = False
        Me.XrTableCell164.StylePriority.UseBorders = False
        Me.XrTableCell164.StylePriority.UseFont = False
        Me.XrTableCell164.StylePriority.UseForeColor = False
        Me.XrTableCell164.StylePriority.UseTextAlignment = False
        Me.XrTableCell164.Text = "XrTableCell32"
        Me.XrTableCell164.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell164.Weight = 1.1735188424472667R
        '
        'XrTableCell165
        '
        Me.XrTableCell165.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell165.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell165.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell165.Dpi = 25.4!
        Me.XrTableCell165.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell165.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell165.Multiline = True
        Me.XrTableCell165.Name = "XrTableCell165"
        Me.XrTableCell165.StylePriority.UseBackColor = False
        Me.XrTableCell165.StylePriority.UseBorderColor = False
        Me.XrTableCell165.StylePriority.UseBorders = False
        Me.XrTableCell165.StylePriority.UseFont = False
        Me.XrTableCell165.StylePriority.UseForeColor = False
        Me.XrTableCell165.StylePriority.UseTextAlignment = False
        Me.XrTableCell165.Text = "XrTableCell33"
        Me.XrTableCell165.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell165.Weight = 1.1199074843952839R
        '
        'XrTableCell166
        '
        Me.XrTableCell166.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell166.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell166.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell166.Dpi = 25.4!
        Me.XrTableCell166.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell166.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell166.Multiline = True
        Me.XrTableCell166.Name = "XrTableCell166"
        Me.XrTableCell166.StylePriority.UseBackColor = False
        Me.XrTableCell166.StylePriority.UseBorderColor = False
        Me.XrTableCell166.StylePriority.UseBorders = False
        Me.XrTableCell166.StylePriority.UseFont = False
        Me.XrTableCell166.StylePriority.UseForeColor = False
        Me.XrTableCell166.StylePriority.UseTextAlignment = False
        Me.XrTableCell166.Text = "XrTableCell34"
        Me.XrTableCell166.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell166.Weight = 1.1467154450885482R
        '
        'XrTableCell167
        '
        Me.XrTableCell167.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell167.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell167.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell167.Dpi = 25.4!
        Me.XrTableCell167.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell167.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell167.Multiline = True
        Me.XrTableCell167.Name = "XrTableCell167"
        Me.XrTableCell167.StylePriority.UseBackColor = False
        Me.XrTableCell167.StylePriority.UseBorderColor = False
        Me.XrTableCell167.StylePriority.UseBorders = False
        Me.XrTableCell167.StylePriority.UseFont = False
        Me.XrTableCell167.StylePriority.UseForeColor = False
        Me.XrTableCell167.StylePriority.UseTextAlignment = False
        Me.XrTableCell167.Text = "XrTableCell35"
        Me.XrTableCell167.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell167.Weight = 1.1467125115163401R
        '
        'XrTableCell168
        '
        Me.XrTableCell168.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell168.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell168.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell168.Dpi = 25.4!
        Me.XrTableCell168.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell168.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell168.Multiline = True
        Me.XrTableCell168.Name = "XrTableCell168"
        Me.XrTableCell168.StylePriority.UseBackColor = False
        Me.XrTableCell168.StylePriority.UseBorderColor = False
        Me.XrTableCell168.StylePriority.UseBorders = False
        Me.XrTableCell168.StylePriority.UseFont = False
        Me.XrTableCell168.StylePriority.UseForeColor = False
        Me.XrTableCell168.StylePriority.UseTextAlignment = False
        Me.XrTableCell168.Text = "XrTableCell36"
        Me.XrTableCell168.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell168.Weight = 1.1467086000867295R
        '
        'XrTableCell169
        '
        Me.XrTableCell169.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell169.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell169.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell169.Dpi = 25.4!
        Me.XrTableCell169.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell169.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell169.Multiline = True
        Me.XrTableCell169.Name = "XrTableCell169"
        Me.XrTableCell169.StylePriority.UseBackColor = False
        Me.XrTableCell169.StylePriority.UseBorderColor = False
        Me.XrTableCell169.StylePriority.UseBorders = False
        Me.XrTableCell169.StylePriority.UseFont = False
        Me.XrTableCell169.StylePriority.UseForeColor = False
        Me.XrTableCell169.StylePriority.UseTextAlignment = False
        Me.XrTableCell169.Text = "XrTableCell37"
        Me.XrTableCell169.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell169.Weight = 1.1467125115163401R
        '
        'XrTableCell170
        '
        Me.XrTableCell170.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell170.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell170.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell170.Dpi = 25.4!
        Me.XrTableCell170.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell170.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell170.Multiline = True
        Me.XrTableCell170.Name = "XrTableCell170"
        Me.XrTableCell170.StylePriority.UseBackColor = False
        Me.XrTableCell170.StylePriority.UseBorderColor = False
        Me.XrTableCell170.StylePriority.UseBorders = False
        Me.XrTableCell170.StylePriority.UseFont = False
        Me.XrTableCell170.StylePriority.UseForeColor = False
        Me.XrTableCell170.StylePriority.UseTextAlignment = False
        Me.XrTableCell170.Text = "XrTableCell38"
        Me.XrTableCell170.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell170.Weight = 1.1467151191360805R
        '
        'XrTableCell171
        '
        Me.XrTableCell171.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell171.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell171.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell171.Dpi = 25.4!
        Me.XrTableCell171.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell171.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell171.Multiline = True
        Me.XrTableCell171.Name = "XrTableCell171"
        Me.XrTableCell171.StylePriority.UseBackColor = False
        Me.XrTableCell171.StylePriority.UseBorderColor = False
        Me.XrTableCell171.StylePriority.UseBorders = False
        Me.XrTableCell171.StylePriority.UseFont = False
        Me.XrTableCell171.StylePriority.UseForeColor = False
        Me.XrTableCell171.StylePriority.UseTextAlignment = False
        Me.XrTableCell171.Text = "XrTableCell39"
        Me.XrTableCell171.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell171.Weight = 1.1467125115163403R
        '
        'XrTableCell172
        '
        Me.XrTableCell172.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell172.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell172.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell172.Dpi = 25.4!
        Me.XrTableCell172.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell172.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell172.Multiline = True
        Me.XrTableCell172.Name = "XrTableCell172"
        Me.XrTableCell172.StylePriority.UseBackColor = False
        Me.XrTableCell172.StylePriority.UseBorderColor = False
        Me.XrTableCell172.StylePriority.UseBorders = False
        Me.XrTableCell172.StylePriority.UseFont = False
        Me.XrTableCell172.StylePriority.UseForeColor = False
        Me.XrTableCell172.StylePriority.UseTextAlignment = False
        Me.XrTableCell172.Text = "XrTableCell40"
        Me.XrTableCell172.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell172.Weight = 1.1467216381854315R
        '
        'XrTableCell173
        '
        Me.XrTableCell173.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell173.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell173.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell173.Dpi = 25.4!
        Me.XrTableCell173.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell173.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell173.Multiline = True
        Me.XrTableCell173.Name = "XrTableCell173"
        Me.XrTableCell173.StylePriority.UseBackColor = False
        Me.XrTableCell173.StylePriority.UseBorderColor = False
        Me.XrTableCell173.StylePriority.UseBorders = False
        Me.XrTableCell173.StylePriority.UseFont = False
        Me.XrTableCell173.StylePriority.UseForeColor = False
        Me.XrTableCell173.StylePriority.UseTextAlignment = False
        Me.XrTableCell173.Text = "XrTableCell41"
        Me.XrTableCell173.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell173.Weight = 1.14671120770647R
        '
        'XrTableCell174
        '
        Me.XrTableCell174.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell174.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell174.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell174.Dpi = 25.4!
        Me.XrTableCell174.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell174.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell174.Multiline = True
        Me.XrTableCell174.Name = "XrTableCell174"
        Me.XrTableCell174.StylePriority.UseBackColor = False
        Me.XrTableCell174.StylePriority.UseBorderColor = False
        Me.XrTableCell174.StylePriority.UseBorders = False
        Me.XrTableCell174.StylePriority.UseFont = False
        Me.XrTableCell174.StylePriority.UseForeColor = False
        Me.XrTableCell174.StylePriority.UseTextAlignment = False
        Me.XrTableCell174.Text = "XrTableCell42"
        Me.XrTableCell174.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell174.Visible = False
        Me.XrTableCell174.Weight = 0.045215428555885229R
        '
        'XrTableCell175
        '
        Me.XrTableCell175.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell175.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell175.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell175.Dpi = 25.4!
        Me.XrTableCell175.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell175.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell175.Multiline = True
        Me.XrTableCell175.Name = "XrTableCell175"
        Me.XrTableCell175.StylePriority.UseBackColor = False
        Me.XrTableCell175.StylePriority.UseBorderColor = False
        Me.XrTableCell175.StylePriority.UseBorders = False
        Me.XrTableCell175.StylePriority.UseFont = False
        Me.XrTableCell175.StylePriority.UseForeColor = False
        Me.XrTableCell175.StylePriority.UseTextAlignment = False
        Me.XrTableCell175.Text = "XrTableCell43"
        Me.XrTableCell175.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell175.Visible = False
        Me.XrTableCell175.Weight = 0.045216201549088452R
        '
        'XrTableCell176
        '
        Me.XrTableCell176.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell176.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell176.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell176.Dpi = 25.4!
        Me.XrTableCell176.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell176.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell176.Multiline = True
        Me.XrTableCell176.Name = "XrTableCell176"
        Me.XrTableCell176.StylePriority.UseBackColor = False
        Me.XrTableCell176.StylePriority.UseBorderColor = False
        Me.XrTableCell176.StylePriority.UseBorders = False
        Me.XrTableCell176.StylePriority.UseFont = False
        Me.XrTableCell176.StylePriority.UseForeColor = False
        Me.XrTableCell176.StylePriority.UseTextAlignment = False
        Me.XrTableCell176.Text = "XrTableCell44"
        Me.XrTableCell176.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell176.Visible = False
        Me.XrTableCell176.Weight = 0.045216201549088902R
        '
        'XrTableCell177
        '
        Me.XrTableCell177.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell177.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell177.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell177.Dpi = 25.4!
        Me.XrTableCell177.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell177.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell177.Multiline = True
        Me.XrTableCell177.Name = "XrTableCell177"
        Me.XrTableCell177.StylePriority.UseBackColor = False
        Me.XrTableCell177.StylePriority.UseBorderColor = False
        Me.XrTableCell177.StylePriority.UseBorders = False
        Me.XrTableCell177.StylePriority.UseFont = False
        Me.XrTableCell177.StylePriority.UseForeColor = False
        Me.XrTableCell177.StylePriority.UseTextAlignment = False
        Me.XrTableCell177.Text = "XrTableCell45"
        Me.XrTableCell177.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell177.Visible = False
        Me.XrTableCell177.Weight = 0.045218809168829253R
        '
        'XrTableCell178
        '
        Me.XrTableCell178.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell178.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell178.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell178.Dpi = 25.4!
        Me.XrTableCell178.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell178.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell178.Multiline = True
        Me.XrTableCell178.Name = "XrTableCell178"
        Me.XrTableCell178.StylePriority.UseBackColor = False
        Me.XrTableCell178.StylePriority.UseBorderColor = False
        Me.XrTableCell178.StylePriority.UseBorders = False
        Me.XrTableCell178.StylePriority.UseFont = False
        Me.XrTableCell178.StylePriority.UseForeColor = False
        Me.XrTableCell178.StylePriority.UseTextAlignment = False
        Me.XrTableCell178.Text = "XrTableCell46"
        Me.XrTableCell178.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell178.Visible = False
        Me.XrTableCell178.Weight = 0.045225328218180259R
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.DetailSummary, Me.GroupHeaderSummary})
        Me.DetailReport.DataMember = "sqlSummary"
        Me.DetailReport.DataSource = Me.SqlDataSource1
        Me.DetailReport.Dpi = 25.4!
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'DetailSummary
        '
        Me.DetailSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableSummary})
        Me.DetailSummary.Dpi = 25.4!
        Me.DetailSummary.HeightF = 5.0!
        Me.DetailSummary.HierarchyPrintOptions.Indent = 5.08!
        Me.DetailSummary.Name = "DetailSummary"
        '
        'GroupHeaderSummary
        '
        Me.GroupHeaderSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableGroupsSummary, Me.XrTable4Summary})
        Me.GroupHeaderSummary.Dpi = 25.4!
        Me.GroupHeaderSummary.HeightF = 10.61041!
        Me.GroupHeaderSummary.Name = "GroupHeaderSummary"
        '
        'rptTeleReportPDF
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.ReportFooter, Me.DetailReport})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "sqlHeader"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(5.0!, 5.5!, 8.2!, 9.52!)
        Me.PageHeightF = 210.0!
        Me.PageWidthF = 297.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.Millimeter
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 2.5!
        Me.Version = "25.1"
        Watermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {Watermark1})
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableGroupsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable4Summary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents lblDatumFußzeile As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents lblSeiteFußzeile As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell18 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell19 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell20 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell73 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell74 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents lblÜberschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents lblUnterschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents XrTableRow6 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell101 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell102 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell103 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell104 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell105 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell106 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell107 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell108 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell109 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell110 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell111 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell112 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell113 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell114 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell115 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell116 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell117 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell118 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell119 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell120 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell121 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell122 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell123 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell124 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell125 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell126 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableRow7 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell127 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell128 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell129 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell130 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell131 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell132 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell133 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell134 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell135 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell136 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell137 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell138 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell139 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell140 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell141 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell142 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell143 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell144 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell145 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell146 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell147 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell148 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell149 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell150 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell151 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell152 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableRow8 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell153 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell154 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell155 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell156 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell157 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell158 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell159 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell160 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell161 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell162 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell163 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell164 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell165 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell166 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell167 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell168 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell169 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell170 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell171 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell172 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell173 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell174 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell175 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell176 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell177 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell178 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents DetailSummary As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents GroupHeaderSummary As DevExpress.XtraReports.UI.GroupHeaderBand

End Class
