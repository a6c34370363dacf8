<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class subrptObjectCurrent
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

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(subrptObjectCurrent))
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.lblGeneration = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKontrollübersicht = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKontrolldaten = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.txtLabelBeschriftung = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtValue = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKatasterKategorie = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.Gruppierung_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Fußzeile = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Gruppierung_grau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Zwischenüberschrift_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.subrptObjectID = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 96.0!
        Me.TopMargin.HeightF = 87.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 96.0!
        Me.BottomMargin.HeightF = 68.64563!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblGeneration, Me.lblKontrollübersicht, Me.lblKontrolldaten})
        Me.ReportHeader.Dpi = 96.0!
        Me.ReportHeader.HeightF = 71.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblGeneration
        '
        Me.lblGeneration.Dpi = 96.0!
        Me.lblGeneration.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblGeneration.ForeColor = System.Drawing.Color.White
        Me.lblGeneration.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 30.83997!)
        Me.lblGeneration.Multiline = True
        Me.lblGeneration.Name = "lblGeneration"
        Me.lblGeneration.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblGeneration.SizeF = New System.Drawing.SizeF(601.7007!, 18.08002!)
        Me.lblGeneration.StyleName = "Gruppierung_blau"
        Me.lblGeneration.StylePriority.UseFont = False
        Me.lblGeneration.StylePriority.UseForeColor = False
        Me.lblGeneration.StylePriority.UseTextAlignment = False
        Me.lblGeneration.Text = "[Generation]. Generation [KontrollArt]"
        Me.lblGeneration.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'lblKontrollübersicht
        '
        Me.lblKontrollübersicht.Dpi = 96.0!
        Me.lblKontrollübersicht.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblKontrollübersicht.ForeColor = System.Drawing.Color.Black
        Me.lblKontrollübersicht.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.9599611!)
        Me.lblKontrollübersicht.Multiline = True
        Me.lblKontrollübersicht.Name = "lblKontrollübersicht"
        Me.lblKontrollübersicht.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKontrollübersicht.SizeF = New System.Drawing.SizeF(360.0!, 22.07999!)
        Me.lblKontrollübersicht.StyleName = "Zwischenüberschrift_bold_blau"
        Me.lblKontrollübersicht.StylePriority.UseFont = False
        Me.lblKontrollübersicht.StylePriority.UseForeColor = False
        Me.lblKontrollübersicht.StylePriority.UseTextAlignment = False
        Me.lblKontrollübersicht.Text = "Kontrolldaten | Übersicht aktuelle Generation"
        Me.lblKontrollübersicht.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'lblKontrolldaten
        '
        Me.lblKontrolldaten.Dpi = 96.0!
        Me.lblKontrolldaten.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblKontrolldaten.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 48.91999!)
        Me.lblKontrolldaten.Multiline = True
        Me.lblKontrolldaten.Name = "lblKontrolldaten"
        Me.lblKontrolldaten.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKontrolldaten.SizeF = New System.Drawing.SizeF(601.7007!, 22.08001!)
        Me.lblKontrolldaten.StyleName = "Fußzeile"
        Me.lblKontrolldaten.StylePriority.UseFont = False
        Me.lblKontrolldaten.StylePriority.UseTextAlignment = False
        Me.lblKontrolldaten.Text = "Kontrolldatum: [KontrollDatum]  |  Kontrolleur: [Kontrolleur]  |  erfasst: [creat" &
    "eDate] ([CreateUser])"
        Me.lblKontrolldaten.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.txtLabelBeschriftung, Me.txtValue})
        Me.Detail.Dpi = 96.0!
        Me.Detail.HeightF = 23.32285!
        Me.Detail.HierarchyPrintOptions.Indent = 19.2!
        Me.Detail.MultiColumn.Layout = DevExpress.XtraPrinting.ColumnLayout.AcrossThenDown
        Me.Detail.MultiColumn.Mode = DevExpress.XtraReports.UI.MultiColumnMode.UseColumnWidth
        Me.Detail.Name = "Detail"
        Me.Detail.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("TabIndex", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrLine1
        '
        Me.XrLine1.BorderColor = System.Drawing.Color.LightGray
        Me.XrLine1.Dpi = 96.0!
        Me.XrLine1.ForeColor = System.Drawing.Color.LightGray
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.2991943!, 18.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(601.4015!, 5.322847!)
        Me.XrLine1.StylePriority.UseBorderColor = False
        Me.XrLine1.StylePriority.UseForeColor = False
        '
        'txtLabelBeschriftung
        '
        Me.txtLabelBeschriftung.Dpi = 96.0!
        Me.txtLabelBeschriftung.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LabelBeschriftung]")})
        Me.txtLabelBeschriftung.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtLabelBeschriftung.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.txtLabelBeschriftung.Multiline = True
        Me.txtLabelBeschriftung.Name = "txtLabelBeschriftung"
        Me.txtLabelBeschriftung.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtLabelBeschriftung.SizeF = New System.Drawing.SizeF(300.0!, 18.0!)
        Me.txtLabelBeschriftung.StyleName = "Standardtext"
        Me.txtLabelBeschriftung.StylePriority.UseFont = False
        Me.txtLabelBeschriftung.StylePriority.UseTextAlignment = False
        Me.txtLabelBeschriftung.Text = "txtLabelBeschriftung"
        Me.txtLabelBeschriftung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'txtValue
        '
        Me.txtValue.Dpi = 96.0!
        Me.txtValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Val]")})
        Me.txtValue.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtValue.LocationFloat = New DevExpress.Utils.PointFloat(302.0!, 0.0!)
        Me.txtValue.Multiline = True
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtValue.SizeF = New System.Drawing.SizeF(299.7007!, 18.0!)
        Me.txtValue.StyleName = "Standardtext"
        Me.txtValue.StylePriority.UseFont = False
        Me.txtValue.StylePriority.UseTextAlignment = False
        Me.txtValue.Text = "txtValue"
        Me.txtValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'lblKatasterKategorie
        '
        Me.lblKatasterKategorie.Dpi = 96.0!
        Me.lblKatasterKategorie.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KatasterKategorie]")})
        Me.lblKatasterKategorie.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblKatasterKategorie.Multiline = True
        Me.lblKatasterKategorie.Name = "lblKatasterKategorie"
        Me.lblKatasterKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKatasterKategorie.SizeF = New System.Drawing.SizeF(601.7007!, 22.08!)
        Me.lblKatasterKategorie.StyleName = "Standardtext_bold"
        Me.lblKatasterKategorie.Text = "lblKatasterKategorie"
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblKatasterKategorie})
        Me.GroupHeaderBand1.Dpi = 96.0!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SortCategory", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 22.08!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.RepeatEveryPage = True
        '
        'GroupFooterBand1
        '
        Me.GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2})
        Me.GroupFooterBand1.Dpi = 96.0!
        Me.GroupFooterBand1.HeightF = 21.2428!
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'XrLine2
        '
        Me.XrLine2.BorderColor = System.Drawing.Color.Transparent
        Me.XrLine2.Dpi = 96.0!
        Me.XrLine2.ForeColor = System.Drawing.Color.Transparent
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(601.7007!, 5.440947!)
        Me.XrLine2.StylePriority.UseBorderColor = False
        Me.XrLine2.StylePriority.UseForeColor = False
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_DinobTests_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'Gruppierung_blau
        '
        Me.Gruppierung_blau.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Gruppierung_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_blau.ForeColor = System.Drawing.Color.White
        Me.Gruppierung_blau.Name = "Gruppierung_blau"
        Me.Gruppierung_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Fußzeile
        '
        Me.Fußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.Fußzeile.ForeColor = System.Drawing.Color.Black
        Me.Fußzeile.Name = "Fußzeile"
        Me.Fußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Gruppierung_grau
        '
        Me.Gruppierung_grau.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.Gruppierung_grau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_grau.ForeColor = System.Drawing.Color.Black
        Me.Gruppierung_grau.Name = "Gruppierung_grau"
        Me.Gruppierung_grau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Zwischenüberschrift_bold_blau
        '
        Me.Zwischenüberschrift_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Zwischenüberschrift_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Zwischenüberschrift_bold_blau.Name = "Zwischenüberschrift_bold_blau"
        Me.Zwischenüberschrift_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'subrptObjectID
        '
        Me.subrptObjectID.Description = "subrptObjectID"
        Me.subrptObjectID.Name = "subrptObjectID"
        Me.subrptObjectID.Type = GetType(Integer)
        Me.subrptObjectID.ValueInfo = "0"
        Me.subrptObjectID.Visible = False
        '
        'subrptObjectCurrent
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.GroupHeaderBand1, Me.GroupFooterBand1})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 96.0!
        Me.FilterString = "[ObjectID] = ?subrptObjectID"
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(96.0!, 96.0!, 87.0!, 68.64563!)
        Me.PageHeightF = 1122.52!
        Me.PageWidthF = 793.7008!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.subrptObjectID})
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.SnapGridSize = 9.448819!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Gruppierung_blau, Me.Standardtext_bold, Me.Standardtext_bold_blau, Me.Fußzeile, Me.Standardtext, Me.Gruppierung_grau, Me.Zwischenüberschrift_bold_blau})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.Version = "25.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents lblGeneration As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKontrollübersicht As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKontrolldaten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents txtLabelBeschriftung As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtValue As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents lblKatasterKategorie As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents Gruppierung_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Fußzeile As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Gruppierung_grau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Zwischenüberschrift_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents subrptObjectID As DevExpress.XtraReports.Parameters.Parameter
End Class
