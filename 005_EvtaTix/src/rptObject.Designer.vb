<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptObject
    Inherits DevExpress.XtraReports.UI.XtraReport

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

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim customSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptObject))
        Dim xrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.lblFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblDatum = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.lblSeite = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.SubreportObjectDetails = New DevExpress.XtraReports.UI.XRSubreport()
        Me.GroupHeaderObjectnummer = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblDoppelpfeil = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKontrolledaten = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblHeader = New DevExpress.XtraReports.UI.XRLabel()
        Me.SubreportObjectCurrent = New DevExpress.XtraReports.UI.XRSubreport()
        Me.lblStandardbild = New DevExpress.XtraReports.UI.XRLabel()
        Me.picStandardbild = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.txtObjectnummer = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtNächsteKontrolle = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtBreite = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtLänge = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtNKAbschnitt = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKM = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblNKAbschnitt = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBreite = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblLänge = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblNächsteKontrolle = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblObjectnummer = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKM = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeaderGeneration = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblKontrolldaten = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblGeneration = New DevExpress.XtraReports.UI.XRLabel()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.Überschrift = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Zwischenüberschrift_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Zwischenüberschrift_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_rot = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_grün = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_rot = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_grün = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Fußzeile = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Gruppierung_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Gruppierung_grau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Überschrift_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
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
        Me.BottomMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblFußzeile, Me.lblDatum, Me.lblSeite})
        Me.BottomMargin.Dpi = 96.0!
        Me.BottomMargin.HeightF = 65.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'lblFußzeile
        '
        Me.lblFußzeile.Dpi = 96.0!
        Me.lblFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(83.81079!, 21.92126!)
        Me.lblFußzeile.Multiline = True
        Me.lblFußzeile.Name = "lblFußzeile"
        Me.lblFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblFußzeile.SizeF = New System.Drawing.SizeF(438.0001!, 22.08!)
        Me.lblFußzeile.StyleName = "Fußzeile"
        Me.lblFußzeile.StylePriority.UseFont = False
        Me.lblFußzeile.StylePriority.UseTextAlignment = False
        Me.lblFußzeile.Text = "Objektblatt | [Objectnummer]"
        Me.lblFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'lblDatum
        '
        Me.lblDatum.Dpi = 96.0!
        Me.lblDatum.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblDatum.LocationFloat = New DevExpress.Utils.PointFloat(0.810791!, 22.08002!)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.lblDatum.SizeF = New System.Drawing.SizeF(83.0!, 21.92126!)
        Me.lblDatum.StyleName = "Fußzeile"
        Me.lblDatum.StylePriority.UseFont = False
        Me.lblDatum.TextFormatString = "{0:dd.MM.yyyy HH:mm}"
        '
        'lblSeite
        '
        Me.lblSeite.Dpi = 96.0!
        Me.lblSeite.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblSeite.LocationFloat = New DevExpress.Utils.PointFloat(521.8109!, 21.92126!)
        Me.lblSeite.Name = "lblSeite"
        Me.lblSeite.SizeF = New System.Drawing.SizeF(79.88989!, 21.92126!)
        Me.lblSeite.StyleName = "Fußzeile"
        Me.lblSeite.StylePriority.UseFont = False
        Me.lblSeite.StylePriority.UseTextAlignment = False
        Me.lblSeite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeite.TextFormatString = "Seite {0} von {1}"
        '
        'ReportHeader
        '
        Me.ReportHeader.Dpi = 96.0!
        Me.ReportHeader.HeightF = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSubreport1, Me.SubreportObjectDetails})
        Me.Detail.Dpi = 96.0!
        Me.Detail.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "IIF(Contains([ReportItems.lblHeader].[Text],'Objekthistorie'),True,False)" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.Detail.HeightF = 37.36963!
        Me.Detail.HierarchyPrintOptions.Indent = 19.2!
        Me.Detail.Name = "Detail"
        '
        'XrSubreport1
        '
        Me.XrSubreport1.CanShrink = True
        Me.XrSubreport1.Dpi = 96.0!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 15.63953!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parIDHerkunft", Nothing, "Query.ObjectKontrollID"))
        Me.XrSubreport1.ReportSource = New EvtaTix.subrptPictures
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(601.7007!, 11.7301!)
        Me.XrSubreport1.Visible = False
        '
        'SubreportObjectDetails
        '
        Me.SubreportObjectDetails.CanShrink = True
        Me.SubreportObjectDetails.Dpi = 96.0!
        Me.SubreportObjectDetails.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.SubreportObjectDetails.Name = "SubreportObjectDetails"
        Me.SubreportObjectDetails.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("suprptObjectKontrollID", Nothing, "Query.ObjectKontrollID"))
        Me.SubreportObjectDetails.ReportSource = New EvtaTix.subrptObjectDetails
        Me.SubreportObjectDetails.SizeF = New System.Drawing.SizeF(601.7008!, 13.48981!)
        '
        'GroupHeaderObjectnummer
        '
        Me.GroupHeaderObjectnummer.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblDoppelpfeil, Me.lblKontrolledaten, Me.XrLabel4, Me.XrLabel3, Me.XrLabel2, Me.XrLabel1, Me.lblHeader, Me.SubreportObjectCurrent, Me.lblStandardbild, Me.picStandardbild, Me.XrLine2, Me.XrLine1, Me.txtObjectnummer, Me.txtNächsteKontrolle, Me.txtBreite, Me.txtLänge, Me.txtNKAbschnitt, Me.lblKM, Me.lblNKAbschnitt, Me.lblBreite, Me.lblLänge, Me.lblNächsteKontrolle, Me.lblObjectnummer, Me.txtKM})
        Me.GroupHeaderObjectnummer.Dpi = 96.0!
        Me.GroupHeaderObjectnummer.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Objectnummer", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderObjectnummer.HeightF = 371.2004!
        Me.GroupHeaderObjectnummer.Level = 1
        Me.GroupHeaderObjectnummer.Name = "GroupHeaderObjectnummer"
        Me.GroupHeaderObjectnummer.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBandExceptFirstEntry
        '
        'lblDoppelpfeil
        '
        Me.lblDoppelpfeil.Dpi = 96.0!
        Me.lblDoppelpfeil.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblDoppelpfeil.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblDoppelpfeil.Multiline = True
        Me.lblDoppelpfeil.Name = "lblDoppelpfeil"
        Me.lblDoppelpfeil.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblDoppelpfeil.SizeF = New System.Drawing.SizeF(15.0!, 22.08!)
        Me.lblDoppelpfeil.StyleName = "Überschrift"
        Me.lblDoppelpfeil.StylePriority.UseForeColor = False
        Me.lblDoppelpfeil.Text = "»"
        '
        'lblKontrolledaten
        '
        Me.lblKontrolledaten.Dpi = 96.0!
        Me.lblKontrolledaten.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 339.1205!)
        Me.lblKontrolledaten.Name = "lblKontrolledaten"
        Me.lblKontrolledaten.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKontrolledaten.SizeF = New System.Drawing.SizeF(360.0!, 22.08!)
        Me.lblKontrolledaten.StyleName = "Zwischenüberschrift_bold"
        Me.lblKontrolledaten.Text = "Kontrolldaten | Feststellungen aller Generationen"
        Me.lblKontrolledaten.WordWrap = False
        '
        'XrLabel4
        '
        Me.XrLabel4.Dpi = 96.0!
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Objectart]")})
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(77.0!, 146.3903!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(173.7008!, 20.0!)
        Me.XrLabel4.StyleName = "Standardtext"
        Me.XrLabel4.Text = "txtObjectart"
        '
        'XrLabel3
        '
        Me.XrLabel3.Dpi = 96.0!
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 146.3903!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.XrLabel3.StyleName = "Standardtext_bold"
        Me.XrLabel3.Text = "Objektart:"
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 96.0!
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 47.27063!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(96.0!, 22.08!)
        Me.XrLabel2.StyleName = "Zwischenüberschrift_bold"
        Me.XrLabel2.Text = "Kopfdaten"
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 96.0!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?parObjectID")})
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(139.7008!, 33.27063!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(96.0!, 22.08!)
        Me.XrLabel1.Text = "XrLabel1"
        '
        'lblHeader
        '
        Me.lblHeader.Dpi = 96.0!
        Me.lblHeader.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lblHeader.LocationFloat = New DevExpress.Utils.PointFloat(16.81079!, 0.0!)
        Me.lblHeader.Multiline = True
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblHeader.SizeF = New System.Drawing.SizeF(234.7008!, 22.08!)
        Me.lblHeader.StyleName = "Überschrift_blau"
        Me.lblHeader.StylePriority.UseFont = False
        Me.lblHeader.StylePriority.UseForeColor = False
        Me.lblHeader.Text = "Objektblatt"
        '
        'SubreportObjectCurrent
        '
        Me.SubreportObjectCurrent.Dpi = 96.0!
        Me.SubreportObjectCurrent.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 315.7106!)
        Me.SubreportObjectCurrent.Name = "SubreportObjectCurrent"
        Me.SubreportObjectCurrent.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("subrptObjectID", Nothing, "Query.ObjectID"))
        Me.SubreportObjectCurrent.ReportSource = New EvtaTix.subrptObjectCurrent
        Me.SubreportObjectCurrent.SizeF = New System.Drawing.SizeF(601.7007!, 18.48981!)
        '
        'lblStandardbild
        '
        Me.lblStandardbild.Dpi = 96.0!
        Me.lblStandardbild.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "IsNullOrEmpty([ReportItems.picStandardbild].[ImageSource])")})
        Me.lblStandardbild.LocationFloat = New DevExpress.Utils.PointFloat(368.8109!, 126.3903!)
        Me.lblStandardbild.Multiline = True
        Me.lblStandardbild.Name = "lblStandardbild"
        Me.lblStandardbild.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblStandardbild.SizeF = New System.Drawing.SizeF(153.0!, 58.33804!)
        Me.lblStandardbild.StylePriority.UseTextAlignment = False
        Me.lblStandardbild.Text = "Für dieses Objekt wurde noch kein Standardbild zugeordnet!"
        Me.lblStandardbild.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.lblStandardbild.Visible = False
        '
        'picStandardbild
        '
        Me.picStandardbild.Dpi = 96.0!
        Me.picStandardbild.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[ObjectID]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageUrl", "[ObjectID]")})
        Me.picStandardbild.LocationFloat = New DevExpress.Utils.PointFloat(259.8109!, 11.31033!)
        Me.picStandardbild.Name = "picStandardbild"
        Me.picStandardbild.SizeF = New System.Drawing.SizeF(341.8898!, 287.2799!)
        Me.picStandardbild.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        '
        'XrLine2
        '
        Me.XrLine2.Dpi = 96.0!
        Me.XrLine2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine2.KeepTogether = False
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 224.77!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(250.7008!, 2.0!)
        Me.XrLine2.StylePriority.UseForeColor = False
        '
        'XrLine1
        '
        Me.XrLine1.Dpi = 96.0!
        Me.XrLine1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine1.KeepTogether = False
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 170.39!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(250.7008!, 2.0!)
        Me.XrLine1.StylePriority.UseForeColor = False
        '
        'txtObjectnummer
        '
        Me.txtObjectnummer.Dpi = 96.0!
        Me.txtObjectnummer.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Objectnummer]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Bookmark", "[Objectnummer]")})
        Me.txtObjectnummer.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtObjectnummer.LocationFloat = New DevExpress.Utils.PointFloat(77.0!, 126.3903!)
        Me.txtObjectnummer.Multiline = True
        Me.txtObjectnummer.Name = "txtObjectnummer"
        Me.txtObjectnummer.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtObjectnummer.SizeF = New System.Drawing.SizeF(173.7008!, 20.0!)
        Me.txtObjectnummer.StyleName = "Standardtext"
        Me.txtObjectnummer.StylePriority.UseFont = False
        Me.txtObjectnummer.StylePriority.UseTextAlignment = False
        Me.txtObjectnummer.Text = "txtObjectnummer"
        Me.txtObjectnummer.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'txtNächsteKontrolle
        '
        Me.txtNächsteKontrolle.Dpi = 96.0!
        Me.txtNächsteKontrolle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nächste Kontrolle]")})
        Me.txtNächsteKontrolle.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtNächsteKontrolle.LocationFloat = New DevExpress.Utils.PointFloat(112.0!, 85.0!)
        Me.txtNächsteKontrolle.Multiline = True
        Me.txtNächsteKontrolle.Name = "txtNächsteKontrolle"
        Me.txtNächsteKontrolle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtNächsteKontrolle.SizeF = New System.Drawing.SizeF(138.7008!, 20.0!)
        Me.txtNächsteKontrolle.StyleName = "Standardtext"
        Me.txtNächsteKontrolle.StylePriority.UseFont = False
        Me.txtNächsteKontrolle.Text = "txtNächsteKontrolle"
        Me.txtNächsteKontrolle.TextFormatString = "{0:d}"
        '
        'txtBreite
        '
        Me.txtBreite.Dpi = 96.0!
        Me.txtBreite.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Breite]")})
        Me.txtBreite.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtBreite.LocationFloat = New DevExpress.Utils.PointFloat(77.81079!, 250.77!)
        Me.txtBreite.Multiline = True
        Me.txtBreite.Name = "txtBreite"
        Me.txtBreite.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtBreite.SizeF = New System.Drawing.SizeF(173.7008!, 20.0!)
        Me.txtBreite.StyleName = "Standardtext"
        Me.txtBreite.StylePriority.UseFont = False
        Me.txtBreite.StylePriority.UseTextAlignment = False
        Me.txtBreite.Text = "txtBreite"
        Me.txtBreite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'txtLänge
        '
        Me.txtLänge.Dpi = 96.0!
        Me.txtLänge.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Länge]")})
        Me.txtLänge.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtLänge.LocationFloat = New DevExpress.Utils.PointFloat(77.0!, 230.77!)
        Me.txtLänge.Multiline = True
        Me.txtLänge.Name = "txtLänge"
        Me.txtLänge.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtLänge.SizeF = New System.Drawing.SizeF(173.7008!, 20.0!)
        Me.txtLänge.StyleName = "Standardtext"
        Me.txtLänge.StylePriority.UseFont = False
        Me.txtLänge.StylePriority.UseTextAlignment = False
        Me.txtLänge.Text = "txtLänge"
        Me.txtLänge.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'txtNKAbschnitt
        '
        Me.txtNKAbschnitt.Dpi = 96.0!
        Me.txtNKAbschnitt.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NKAbschnitt]")})
        Me.txtNKAbschnitt.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtNKAbschnitt.LocationFloat = New DevExpress.Utils.PointFloat(77.0!, 180.768!)
        Me.txtNKAbschnitt.Multiline = True
        Me.txtNKAbschnitt.Name = "txtNKAbschnitt"
        Me.txtNKAbschnitt.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtNKAbschnitt.SizeF = New System.Drawing.SizeF(173.7008!, 20.0!)
        Me.txtNKAbschnitt.StyleName = "Standardtext"
        Me.txtNKAbschnitt.StylePriority.UseFont = False
        Me.txtNKAbschnitt.StylePriority.UseTextAlignment = False
        Me.txtNKAbschnitt.Text = "txtNKAbschnitt"
        Me.txtNKAbschnitt.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'lblKM
        '
        Me.lblKM.Dpi = 96.0!
        Me.lblKM.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblKM.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 200.768!)
        Me.lblKM.Multiline = True
        Me.lblKM.Name = "lblKM"
        Me.lblKM.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKM.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.lblKM.StyleName = "Standardtext_bold"
        Me.lblKM.StylePriority.UseFont = False
        Me.lblKM.Text = "Kilometer:"
        '
        'lblNKAbschnitt
        '
        Me.lblNKAbschnitt.CanGrow = False
        Me.lblNKAbschnitt.Dpi = 96.0!
        Me.lblNKAbschnitt.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblNKAbschnitt.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 180.768!)
        Me.lblNKAbschnitt.Multiline = True
        Me.lblNKAbschnitt.Name = "lblNKAbschnitt"
        Me.lblNKAbschnitt.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblNKAbschnitt.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.lblNKAbschnitt.StyleName = "Standardtext_bold"
        Me.lblNKAbschnitt.StylePriority.UseFont = False
        Me.lblNKAbschnitt.StylePriority.UseTextAlignment = False
        Me.lblNKAbschnitt.Text = "Ortsdetails:"
        Me.lblNKAbschnitt.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'lblBreite
        '
        Me.lblBreite.Dpi = 96.0!
        Me.lblBreite.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblBreite.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 250.77!)
        Me.lblBreite.Multiline = True
        Me.lblBreite.Name = "lblBreite"
        Me.lblBreite.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblBreite.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.lblBreite.StyleName = "Standardtext_bold"
        Me.lblBreite.StylePriority.UseFont = False
        Me.lblBreite.Text = "Breitengrad:"
        '
        'lblLänge
        '
        Me.lblLänge.Dpi = 96.0!
        Me.lblLänge.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblLänge.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 230.77!)
        Me.lblLänge.Multiline = True
        Me.lblLänge.Name = "lblLänge"
        Me.lblLänge.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblLänge.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.lblLänge.StyleName = "Standardtext_bold"
        Me.lblLänge.StylePriority.UseFont = False
        Me.lblLänge.Text = "Längengrad:"
        '
        'lblNächsteKontrolle
        '
        Me.lblNächsteKontrolle.Dpi = 96.0!
        Me.lblNächsteKontrolle.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblNächsteKontrolle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 85.0!)
        Me.lblNächsteKontrolle.Multiline = True
        Me.lblNächsteKontrolle.Name = "lblNächsteKontrolle"
        Me.lblNächsteKontrolle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblNächsteKontrolle.SizeF = New System.Drawing.SizeF(112.0!, 20.0!)
        Me.lblNächsteKontrolle.StyleName = "Standardtext_bold"
        Me.lblNächsteKontrolle.StylePriority.UseFont = False
        Me.lblNächsteKontrolle.Text = "nächste Kontrolle:"
        '
        'lblObjectnummer
        '
        Me.lblObjectnummer.Dpi = 96.0!
        Me.lblObjectnummer.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblObjectnummer.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 126.3903!)
        Me.lblObjectnummer.Multiline = True
        Me.lblObjectnummer.Name = "lblObjectnummer"
        Me.lblObjectnummer.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblObjectnummer.SizeF = New System.Drawing.SizeF(77.0!, 20.0!)
        Me.lblObjectnummer.StyleName = "Standardtext_bold"
        Me.lblObjectnummer.StylePriority.UseFont = False
        Me.lblObjectnummer.Text = "Objektnr.:"
        '
        'txtKM
        '
        Me.txtKM.Dpi = 96.0!
        Me.txtKM.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Kilometer]")})
        Me.txtKM.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.txtKM.LocationFloat = New DevExpress.Utils.PointFloat(77.0!, 200.768!)
        Me.txtKM.Multiline = True
        Me.txtKM.Name = "txtKM"
        Me.txtKM.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.txtKM.SizeF = New System.Drawing.SizeF(174.5116!, 20.0!)
        Me.txtKM.StyleName = "Standardtext"
        Me.txtKM.StylePriority.UseFont = False
        Me.txtKM.StylePriority.UseTextAlignment = False
        Me.txtKM.Text = "txtKM"
        Me.txtKM.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupHeaderGeneration
        '
        Me.GroupHeaderGeneration.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblKontrolldaten, Me.lblGeneration})
        Me.GroupHeaderGeneration.Dpi = 96.0!
        Me.GroupHeaderGeneration.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "IIF(Contains([ReportItems.lblHeader].[Text],'Objekthistorie'),True,False)")})
        Me.GroupHeaderGeneration.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Generation", DevExpress.XtraReports.UI.XRColumnSortOrder.Descending)})
        Me.GroupHeaderGeneration.HeightF = 40.16003!
        Me.GroupHeaderGeneration.Name = "GroupHeaderGeneration"
        '
        'lblKontrolldaten
        '
        Me.lblKontrolldaten.Dpi = 96.0!
        Me.lblKontrolldaten.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblKontrolldaten.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 18.07996!)
        Me.lblKontrolldaten.Multiline = True
        Me.lblKontrolldaten.Name = "lblKontrolldaten"
        Me.lblKontrolldaten.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblKontrolldaten.SizeF = New System.Drawing.SizeF(601.7007!, 22.08001!)
        Me.lblKontrolldaten.StyleName = "Fußzeile"
        Me.lblKontrolldaten.StylePriority.UseFont = False
        Me.lblKontrolldaten.Text = "Kontrolldatum: [KontrollDatum!dd.MM.yyyy]  |  Kontrolleur: [Kontrolleur]  |  erfas" &
    "st: [createDate] ([CreateFrom])"
        '
        'lblGeneration
        '
        Me.lblGeneration.Dpi = 96.0!
        Me.lblGeneration.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblGeneration.ForeColor = System.Drawing.Color.White
        Me.lblGeneration.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblGeneration.Multiline = True
        Me.lblGeneration.Name = "lblGeneration"
        Me.lblGeneration.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.lblGeneration.SizeF = New System.Drawing.SizeF(601.7007!, 18.08002!)
        Me.lblGeneration.StyleName = "Gruppierung_blau"
        Me.lblGeneration.StylePriority.UseFont = False
        Me.lblGeneration.StylePriority.UseForeColor = False
        Me.lblGeneration.Text = "[Generation]. Generation [KontrollArt]"
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        customSqlQuery1.Name = "Query"
        customSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {customSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'Überschrift
        '
        Me.Überschrift.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift.ForeColor = System.Drawing.Color.Black
        Me.Überschrift.Name = "Überschrift"
        Me.Überschrift.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Zwischenüberschrift_bold_blau
        '
        Me.Zwischenüberschrift_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Zwischenüberschrift_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Zwischenüberschrift_bold_blau.Name = "Zwischenüberschrift_bold_blau"
        Me.Zwischenüberschrift_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Zwischenüberschrift_bold
        '
        Me.Zwischenüberschrift_bold.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Zwischenüberschrift_bold.ForeColor = System.Drawing.Color.Black
        Me.Zwischenüberschrift_bold.Name = "Zwischenüberschrift_bold"
        Me.Zwischenüberschrift_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_blau
        '
        Me.Standardtext_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_blau.Name = "Standardtext_blau"
        Me.Standardtext_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_rot
        '
        Me.Standardtext_rot.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_rot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Standardtext_rot.Name = "Standardtext_rot"
        Me.Standardtext_rot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_grün
        '
        Me.Standardtext_grün.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_grün.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.Standardtext_grün.Name = "Standardtext_grün"
        Me.Standardtext_grün.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold_rot
        '
        Me.Standardtext_bold_rot.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_rot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Standardtext_bold_rot.Name = "Standardtext_bold_rot"
        Me.Standardtext_bold_rot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold_grün
        '
        Me.Standardtext_bold_grün.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_grün.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.Standardtext_bold_grün.Name = "Standardtext_bold_grün"
        Me.Standardtext_bold_grün.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Fußzeile
        '
        Me.Fußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.Fußzeile.ForeColor = System.Drawing.Color.Black
        Me.Fußzeile.Name = "Fußzeile"
        Me.Fußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Gruppierung_blau
        '
        Me.Gruppierung_blau.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Gruppierung_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_blau.ForeColor = System.Drawing.Color.White
        Me.Gruppierung_blau.Name = "Gruppierung_blau"
        Me.Gruppierung_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Gruppierung_grau
        '
        Me.Gruppierung_grau.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.Gruppierung_grau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_grau.ForeColor = System.Drawing.Color.Black
        Me.Gruppierung_grau.Name = "Gruppierung_grau"
        Me.Gruppierung_grau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Überschrift_blau
        '
        Me.Überschrift_blau.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Überschrift_blau.Name = "Überschrift_blau"
        Me.Überschrift_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel7})
        Me.PageHeader.Dpi = 96.0!
        Me.PageHeader.HeightF = 48.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'XrLabel7
        '
        Me.XrLabel7.Dpi = 96.0!
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "IIf(IsNullOrEmpty([DeleteDate]), false, true)" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrLabel7.ForeColor = System.Drawing.Color.Red
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(0.810791!, 0.0!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(600.8899!, 28.00001!)
        Me.XrLabel7.StyleName = "Zwischenüberschrift_bold"
        Me.XrLabel7.StylePriority.UseForeColor = False
        Me.XrLabel7.Text = "Dieses Objekt wurde am [DeleteDate] von [DeleteUser] deaktiviert! "
        '
        'rptObject
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.GroupHeaderObjectnummer, Me.GroupHeaderGeneration, Me.PageHeader})
        Me.Bookmark = "Objektnummer"
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 96.0!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(96.0!, 96.0!, 65.0!, 65.0!)
        Me.PageHeightF = 1122.52!
        Me.PageWidthF = 793.7008!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.WpfPixels
        Me.SnapGridSize = 9.448819!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Überschrift, Me.Zwischenüberschrift_bold_blau, Me.Zwischenüberschrift_bold, Me.Standardtext, Me.Standardtext_blau, Me.Standardtext_rot, Me.Standardtext_grün, Me.Standardtext_bold, Me.Standardtext_bold_blau, Me.Standardtext_bold_rot, Me.Standardtext_bold_grün, Me.Fußzeile, Me.Gruppierung_blau, Me.Gruppierung_grau, Me.Überschrift_blau})
        Me.Version = "25.1"
        xrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {xrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents lblFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblDatum As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents lblSeite As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents SubreportObjectDetails As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents GroupHeaderObjectnummer As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents lblDoppelpfeil As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKontrolledaten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblHeader As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SubreportObjectCurrent As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents lblStandardbild As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents picStandardbild As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents txtObjectnummer As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtNächsteKontrolle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtBreite As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtLänge As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtNKAbschnitt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKM As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblNKAbschnitt As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBreite As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblLänge As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblNächsteKontrolle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblObjectnummer As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKM As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeaderGeneration As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents lblKontrolldaten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblGeneration As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents Überschrift As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Zwischenüberschrift_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Zwischenüberschrift_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_rot As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_grün As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_rot As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_grün As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Fußzeile As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Gruppierung_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Gruppierung_grau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Überschrift_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
End Class
