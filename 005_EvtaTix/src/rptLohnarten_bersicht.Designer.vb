<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptLohnartenübersicht
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Report Designer
    ' It can be modified using the Report Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim XrTableCell18 As DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition = New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition(42.0!)
        Dim CrossTabColumnField1 As DevExpress.XtraReports.UI.CrossTab.CrossTabColumnField = New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnField()
        Dim CrossTabColumnField2 As DevExpress.XtraReports.UI.CrossTab.CrossTabColumnField = New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnField()
        Dim CrossTabDataField1 As DevExpress.XtraReports.UI.CrossTab.CrossTabDataField = New DevExpress.XtraReports.UI.CrossTab.CrossTabDataField()
        Dim XrTableCell2 As DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition = New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition(24.0!)
        Dim XrTableCell6 As DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition = New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition(24.0!)
        Dim XrTableCell10 As DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition = New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition(24.0!)
        Dim CrossTabRowField1 As DevExpress.XtraReports.UI.CrossTab.CrossTabRowField = New DevExpress.XtraReports.UI.CrossTab.CrossTabRowField()
        Dim CrossTabRowField2 As DevExpress.XtraReports.UI.CrossTab.CrossTabRowField = New DevExpress.XtraReports.UI.CrossTab.CrossTabRowField()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptLohnartenübersicht))
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.lblSeite = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.lblDatum = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.lblFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblPerson = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCrossTab1 = New DevExpress.XtraReports.UI.XRCrossTab()
        Me.CrossTabHeaderCell1 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabDataCell1 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell2 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell3 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell4 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell1 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell5 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell2 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell3 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell6 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell7 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell8 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell4 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell5 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell9 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabHeaderCell10 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell6 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell7 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.CrossTabTotalCell8 = New DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell()
        Me.SqlDataSource2 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.CrossTabGeneralStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CrossTabHeaderStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CrossTabDataStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CrossTabTotalStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Überschrift_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        CType(Me.XrCrossTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 96.0!
        Me.TopMargin.HeightF = 65.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblSeite, Me.lblDatum, Me.lblFußzeile})
        Me.BottomMargin.Dpi = 96.0!
        Me.BottomMargin.HeightF = 65.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'lblSeite
        '
        Me.lblSeite.Dpi = 96.0!
        Me.lblSeite.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblSeite.LocationFloat = New DevExpress.Utils.PointFloat(930.0!, 25.0!)
        Me.lblSeite.Name = "lblSeite"
        Me.lblSeite.SizeF = New System.Drawing.SizeF(140.5197!, 25.0!)
        Me.lblSeite.StylePriority.UseFont = False
        Me.lblSeite.StylePriority.UseTextAlignment = False
        Me.lblSeite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeite.TextFormatString = "Seite {0} von {1}"
        '
        'lblDatum
        '
        Me.lblDatum.Dpi = 96.0!
        Me.lblDatum.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblDatum.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.0!)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.lblDatum.SizeF = New System.Drawing.SizeF(83.0!, 25.0!)
        Me.lblDatum.StylePriority.UseFont = False
        Me.lblDatum.StylePriority.UseTextAlignment = False
        Me.lblDatum.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblDatum.TextFormatString = "{0:dd.MM.yyyy HH:mm}"
        '
        'lblFußzeile
        '
        Me.lblFußzeile.Dpi = 96.0!
        Me.lblFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(83.0!, 25.0!)
        Me.lblFußzeile.Multiline = True
        Me.lblFußzeile.Name = "lblFußzeile"
        Me.lblFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.lblFußzeile.SizeF = New System.Drawing.SizeF(847.0!, 25.0!)
        Me.lblFußzeile.StylePriority.UseFont = False
        Me.lblFußzeile.StylePriority.UseTextAlignment = False
        Me.lblFußzeile.Text = "CYNEREN | Lohnartenübersicht | [Date!MMMM yyyy]"
        Me.lblFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail
        '
        Me.Detail.Dpi = 96.0!
        Me.Detail.HeightF = 0.0!
        Me.Detail.Name = "Detail"
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblPerson, Me.XrCrossTab1})
        Me.GroupHeaderBand1.Dpi = 96.0!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Nam", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending), New DevExpress.XtraReports.UI.GroupField("PersNr", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 173.3!
        Me.GroupHeaderBand1.KeepTogether = True
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.StyleName = "Standardtext"
        '
        'lblPerson
        '
        Me.lblPerson.Dpi = 96.0!
        Me.lblPerson.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblPerson.Multiline = True
        Me.lblPerson.Name = "lblPerson"
        Me.lblPerson.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.lblPerson.SizeF = New System.Drawing.SizeF(451.0!, 25.0!)
        Me.lblPerson.StyleName = "Standardtext_bold"
        Me.lblPerson.Text = "[Nam], [PersNr]"
        '
        'XrCrossTab1
        '
        Me.XrCrossTab1.Cells.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CrossTabHeaderCell1, Me.CrossTabDataCell1, Me.CrossTabHeaderCell2, Me.CrossTabHeaderCell3, Me.CrossTabHeaderCell4, Me.CrossTabTotalCell1, Me.CrossTabHeaderCell5, Me.CrossTabTotalCell2, Me.CrossTabTotalCell3, Me.CrossTabHeaderCell6, Me.CrossTabHeaderCell7, Me.CrossTabHeaderCell8, Me.CrossTabTotalCell4, Me.CrossTabTotalCell5, Me.CrossTabHeaderCell9, Me.CrossTabHeaderCell10, Me.CrossTabTotalCell6, Me.CrossTabTotalCell7, Me.CrossTabTotalCell8})
        XrTableCell18.Visible = False
        Me.XrCrossTab1.ColumnDefinitions.AddRange(New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition() {New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition(101.0!), New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition(28.0!), New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition(42.0!), XrTableCell18, New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnDefinition(29.0!)})
        CrossTabColumnField1.FieldName = "Tag"
        CrossTabColumnField2.FieldName = "FT"
        CrossTabColumnField2.SortOrder = DevExpress.XtraReports.UI.XRColumnSortOrder.None
        Me.XrCrossTab1.ColumnFields.AddRange(New DevExpress.XtraReports.UI.CrossTab.CrossTabColumnField() {CrossTabColumnField1, CrossTabColumnField2})
        Me.XrCrossTab1.DataAreaStyleName = "CrossTabDataStyle1"
        CrossTabDataField1.FieldName = "Std"
        Me.XrCrossTab1.DataFields.AddRange(New DevExpress.XtraReports.UI.CrossTab.CrossTabDataField() {CrossTabDataField1})
        Me.XrCrossTab1.DataMember = "Query"
        Me.XrCrossTab1.DataSource = Me.SqlDataSource2
        Me.XrCrossTab1.Dpi = 96.0!
        Me.XrCrossTab1.FilterString = "[PersNr] = ?controlParameter1"
        Me.XrCrossTab1.GeneralStyleName = "CrossTabGeneralStyle1"
        Me.XrCrossTab1.HeaderAreaStyleName = "CrossTabHeaderStyle1"
        Me.XrCrossTab1.LayoutOptions.ColumnTotalsPosition = DevExpress.XtraReports.UI.CrossTab.TotalsPosition.BeforeData
        Me.XrCrossTab1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 37.5!)
        Me.XrCrossTab1.Name = "XrCrossTab1"
        Me.XrCrossTab1.Parameters.AddRange(New DevExpress.XtraReports.UI.XRControlParameter() {New DevExpress.XtraReports.UI.XRControlParameter("controlParameter1", Nothing, "Query.PersNr")})
        Me.XrCrossTab1.PrintOptions.AcrossThenDownOffset = 9.6!
        XrTableCell2.Visible = False
        XrTableCell6.Visible = False
        XrTableCell10.Visible = False
        Me.XrCrossTab1.RowDefinitions.AddRange(New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition() {New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition(24.0!), XrTableCell2, New DevExpress.XtraReports.UI.CrossTab.CrossTabRowDefinition(24.0!), XrTableCell6, XrTableCell10})
        CrossTabRowField1.FieldName = "Lohnart"
        CrossTabRowField2.FieldName = "Einheit"
        CrossTabRowField2.SortOrder = DevExpress.XtraReports.UI.XRColumnSortOrder.None
        Me.XrCrossTab1.RowFields.AddRange(New DevExpress.XtraReports.UI.CrossTab.CrossTabRowField() {CrossTabRowField1, CrossTabRowField2})
        Me.XrCrossTab1.SizeF = New System.Drawing.SizeF(242.0!, 120.0!)
        Me.XrCrossTab1.TotalAreaStyleName = "CrossTabTotalStyle1"
        '
        'CrossTabHeaderCell1
        '
        Me.CrossTabHeaderCell1.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CrossTabHeaderCell1.ColumnIndex = 0
        Me.CrossTabHeaderCell1.Dpi = 96.0!
        Me.CrossTabHeaderCell1.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CrossTabHeaderCell1.Name = "CrossTabHeaderCell1"
        Me.CrossTabHeaderCell1.RowIndex = 0
        Me.CrossTabHeaderCell1.RowSpan = 2
        Me.CrossTabHeaderCell1.Text = "Lohnart"
        '
        'CrossTabDataCell1
        '
        Me.CrossTabDataCell1.ColumnIndex = 4
        Me.CrossTabDataCell1.Dpi = 96.0!
        Me.CrossTabDataCell1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "BackColor", "IIF([FT]=True, Rgb(239, 239, 239),?)" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.CrossTabDataCell1.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabDataCell1.Name = "CrossTabDataCell1"
        Me.CrossTabDataCell1.RowIndex = 2
        Me.CrossTabDataCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabHeaderCell2
        '
        Me.CrossTabHeaderCell2.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CrossTabHeaderCell2.ColumnIndex = 4
        Me.CrossTabHeaderCell2.Dpi = 96.0!
        Me.CrossTabHeaderCell2.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabHeaderCell2.Name = "CrossTabHeaderCell2"
        Me.CrossTabHeaderCell2.RowIndex = 0
        Me.CrossTabHeaderCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabHeaderCell3
        '
        Me.CrossTabHeaderCell3.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CrossTabHeaderCell3.ColumnIndex = 0
        Me.CrossTabHeaderCell3.Dpi = 96.0!
        Me.CrossTabHeaderCell3.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabHeaderCell3.Name = "CrossTabHeaderCell3"
        Me.CrossTabHeaderCell3.RowIndex = 2
        '
        'CrossTabHeaderCell4
        '
        Me.CrossTabHeaderCell4.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CrossTabHeaderCell4.ColumnIndex = 0
        Me.CrossTabHeaderCell4.ColumnSpan = 2
        Me.CrossTabHeaderCell4.Dpi = 96.0!
        Me.CrossTabHeaderCell4.Name = "CrossTabHeaderCell4"
        Me.CrossTabHeaderCell4.RowIndex = 4
        Me.CrossTabHeaderCell4.Text = "Gesamtsumme"
        '
        'CrossTabTotalCell1
        '
        Me.CrossTabTotalCell1.ColumnIndex = 4
        Me.CrossTabTotalCell1.Dpi = 96.0!
        Me.CrossTabTotalCell1.Name = "CrossTabTotalCell1"
        Me.CrossTabTotalCell1.RowIndex = 4
        '
        'CrossTabHeaderCell5
        '
        Me.CrossTabHeaderCell5.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CrossTabHeaderCell5.ColumnIndex = 2
        Me.CrossTabHeaderCell5.Dpi = 96.0!
        Me.CrossTabHeaderCell5.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CrossTabHeaderCell5.Name = "CrossTabHeaderCell5"
        Me.CrossTabHeaderCell5.RowIndex = 0
        Me.CrossTabHeaderCell5.RowSpan = 2
        Me.CrossTabHeaderCell5.Text = "Summe"
        Me.CrossTabHeaderCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabTotalCell2
        '
        Me.CrossTabTotalCell2.ColumnIndex = 2
        Me.CrossTabTotalCell2.Dpi = 96.0!
        Me.CrossTabTotalCell2.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabTotalCell2.Name = "CrossTabTotalCell2"
        Me.CrossTabTotalCell2.RowIndex = 2
        Me.CrossTabTotalCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabTotalCell3
        '
        Me.CrossTabTotalCell3.ColumnIndex = 2
        Me.CrossTabTotalCell3.Dpi = 96.0!
        Me.CrossTabTotalCell3.Name = "CrossTabTotalCell3"
        Me.CrossTabTotalCell3.RowIndex = 4
        '
        'CrossTabHeaderCell6
        '
        Me.CrossTabHeaderCell6.ColumnIndex = 1
        Me.CrossTabHeaderCell6.Dpi = 96.0!
        Me.CrossTabHeaderCell6.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CrossTabHeaderCell6.Name = "CrossTabHeaderCell6"
        Me.CrossTabHeaderCell6.RowIndex = 0
        Me.CrossTabHeaderCell6.RowSpan = 2
        Me.CrossTabHeaderCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabHeaderCell7
        '
        Me.CrossTabHeaderCell7.BackColor = System.Drawing.Color.White
        Me.CrossTabHeaderCell7.ColumnIndex = 1
        Me.CrossTabHeaderCell7.Dpi = 96.0!
        Me.CrossTabHeaderCell7.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabHeaderCell7.Name = "CrossTabHeaderCell7"
        Me.CrossTabHeaderCell7.RowIndex = 2
        Me.CrossTabHeaderCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CrossTabHeaderCell8
        '
        Me.CrossTabHeaderCell8.ColumnIndex = 0
        Me.CrossTabHeaderCell8.ColumnSpan = 2
        Me.CrossTabHeaderCell8.Dpi = 96.0!
        Me.CrossTabHeaderCell8.Name = "CrossTabHeaderCell8"
        Me.CrossTabHeaderCell8.RowIndex = 3
        Me.CrossTabHeaderCell8.TextFormatString = "Total {0}"
        '
        'CrossTabTotalCell4
        '
        Me.CrossTabTotalCell4.ColumnIndex = 4
        Me.CrossTabTotalCell4.Dpi = 96.0!
        Me.CrossTabTotalCell4.Name = "CrossTabTotalCell4"
        Me.CrossTabTotalCell4.RowIndex = 3
        '
        'CrossTabTotalCell5
        '
        Me.CrossTabTotalCell5.ColumnIndex = 2
        Me.CrossTabTotalCell5.Dpi = 96.0!
        Me.CrossTabTotalCell5.Name = "CrossTabTotalCell5"
        Me.CrossTabTotalCell5.RowIndex = 3
        '
        'CrossTabHeaderCell9
        '
        Me.CrossTabHeaderCell9.ColumnIndex = 4
        Me.CrossTabHeaderCell9.Dpi = 96.0!
        Me.CrossTabHeaderCell9.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabHeaderCell9.Name = "CrossTabHeaderCell9"
        Me.CrossTabHeaderCell9.RowIndex = 1
        '
        'CrossTabHeaderCell10
        '
        Me.CrossTabHeaderCell10.ColumnIndex = 3
        Me.CrossTabHeaderCell10.Dpi = 96.0!
        Me.CrossTabHeaderCell10.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.CrossTabHeaderCell10.Name = "CrossTabHeaderCell10"
        Me.CrossTabHeaderCell10.RowIndex = 0
        Me.CrossTabHeaderCell10.RowSpan = 2
        Me.CrossTabHeaderCell10.TextFormatString = "Total {0}"
        '
        'CrossTabTotalCell6
        '
        Me.CrossTabTotalCell6.ColumnIndex = 3
        Me.CrossTabTotalCell6.Dpi = 96.0!
        Me.CrossTabTotalCell6.Name = "CrossTabTotalCell6"
        Me.CrossTabTotalCell6.RowIndex = 2
        '
        'CrossTabTotalCell7
        '
        Me.CrossTabTotalCell7.ColumnIndex = 3
        Me.CrossTabTotalCell7.Dpi = 96.0!
        Me.CrossTabTotalCell7.Name = "CrossTabTotalCell7"
        Me.CrossTabTotalCell7.RowIndex = 3
        '
        'CrossTabTotalCell8
        '
        Me.CrossTabTotalCell8.ColumnIndex = 3
        Me.CrossTabTotalCell8.Dpi = 96.0!
        Me.CrossTabTotalCell8.Name = "CrossTabTotalCell8"
        Me.CrossTabTotalCell8.RowIndex = 4
        '
        'SqlDataSource2
        '
        Me.SqlDataSource2.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource2.Name = "SqlDataSource2"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource2.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource2.ResultSchemaSerializable = resources.GetString("SqlDataSource2.ResultSchemaSerializable")
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblÜberschrift})
        Me.ReportHeader.Dpi = 96.0!
        Me.ReportHeader.HeightF = 37.60001!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblÜberschrift
        '
        Me.lblÜberschrift.CanShrink = True
        Me.lblÜberschrift.Dpi = 96.0!
        Me.lblÜberschrift.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblÜberschrift.Multiline = True
        Me.lblÜberschrift.Name = "lblÜberschrift"
        Me.lblÜberschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.lblÜberschrift.SizeF = New System.Drawing.SizeF(477.0!, 25.0!)
        Me.lblÜberschrift.StyleName = "Überschrift_blau"
        Me.lblÜberschrift.StylePriority.UseTextAlignment = False
        Me.lblÜberschrift.Text = "Lohnartenübersicht für [Date!MMMM yyyy]"
        Me.lblÜberschrift.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'CrossTabGeneralStyle1
        '
        Me.CrossTabGeneralStyle1.BackColor = System.Drawing.Color.White
        Me.CrossTabGeneralStyle1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.CrossTabGeneralStyle1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.CrossTabGeneralStyle1.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.CrossTabGeneralStyle1.ForeColor = System.Drawing.Color.Black
        Me.CrossTabGeneralStyle1.Name = "CrossTabGeneralStyle1"
        Me.CrossTabGeneralStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        '
        'CrossTabHeaderStyle1
        '
        Me.CrossTabHeaderStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.CrossTabHeaderStyle1.Name = "CrossTabHeaderStyle1"
        Me.CrossTabHeaderStyle1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'CrossTabDataStyle1
        '
        Me.CrossTabDataStyle1.Name = "CrossTabDataStyle1"
        Me.CrossTabDataStyle1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'CrossTabTotalStyle1
        '
        Me.CrossTabTotalStyle1.Name = "CrossTabTotalStyle1"
        Me.CrossTabTotalStyle1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Überschrift_blau
        '
        Me.Überschrift_blau.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Überschrift_blau.Name = "Überschrift_blau"
        Me.Überschrift_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'rptLohnartenübersicht
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.ReportHeader})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource2})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource2
        Me.Dpi = 96.0!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(26.0!, 26.0!, 65.0!, 65.0!)
        Me.PageHeightF = 793.7008!
        Me.PageWidthF = 1122.52!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.WpfPixels
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 12.5!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.CrossTabGeneralStyle1, Me.CrossTabHeaderStyle1, Me.CrossTabDataStyle1, Me.CrossTabTotalStyle1, Me.Standardtext_bold, Me.Standardtext, Me.Standardtext_bold_blau, Me.Überschrift_blau})
        Me.Version = "25.1"
        CType(Me.XrCrossTab1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents lblDatum As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents lblFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblSeite As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents lblPerson As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrCrossTab1 As DevExpress.XtraReports.UI.XRCrossTab
    Friend WithEvents CrossTabHeaderCell1 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabDataCell1 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell2 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell3 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell4 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell1 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell5 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell2 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell3 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabGeneralStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CrossTabHeaderStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CrossTabDataStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CrossTabTotalStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents lblÜberschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Überschrift_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents SqlDataSource2 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents CrossTabHeaderCell6 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell7 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell8 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell4 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell5 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell9 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabHeaderCell10 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell6 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell7 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
    Friend WithEvents CrossTabTotalCell8 As DevExpress.XtraReports.UI.CrossTab.XRCrossTabCell
End Class
