Partial Class rptUnfallblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptUnfallblatt))
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.lblFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblDatum = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.lblSeite = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.lblLängengrad = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtLängengrad = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBreitengrad = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtBreitengrad = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtWache = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblWache = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKennzeichen = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKennzeichen = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblFahrzeugart = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtFahrzeugart = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKM = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKM = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine4 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine3 = New DevExpress.XtraReports.UI.XRLine()
        Me.txtSachbearbeiter = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSachbearbeiter = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblStatus = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtStatus = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtHalter = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtBemerkung = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtFahrer = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtUnfallort = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblHalter = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBemerkung = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblUnfallort = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblFahrer = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtBeschreibung = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblErfasstAm = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKategorie = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKategorie = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtAuftragsart = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblAuftragsart = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtAktenzeichen = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblAktenzeichen = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtUnfalldatum = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblUnfalldatum = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtErfasstAm = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtErfasstVon = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblErfasstVon = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblBeschreibung = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.GroupFooter1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.lblErledigtVon = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblErledigtAm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.txtErledigtAm = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.PanelWichtigkeit = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrPictureBox3 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.lblWichtigkeit = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail2 = New DevExpress.XtraReports.UI.DetailBand()
        Me.txtTermin = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtPrio = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblPrio = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblTermin = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport2 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail3 = New DevExpress.XtraReports.UI.DetailBand()
        Me.PanelKundeninformationen = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrPictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.lblKundeninformationen = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport3 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail4 = New DevExpress.XtraReports.UI.DetailBand()
        Me.txtAnsprechpartner = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblAnsprechpartner = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKunde = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtAuftragFür = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKunde = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblAuftragFür = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport4 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail5 = New DevExpress.XtraReports.UI.DetailBand()
        Me.PanelFakturierungsinformationen = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.lblFakturierungsinformationen = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport5 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail6 = New DevExpress.XtraReports.UI.DetailBand()
        Me.txtMWST = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblIstkosten = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtIstkosten = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSollkosten = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtSollkosten = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblMWST = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtSachkonto = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKostenstelle = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtKostenträger = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSachkonto = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKostenstelle = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblKostenträger = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport6 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail7 = New DevExpress.XtraReports.UI.DetailBand()
        Me.PanelAuftragsbilder = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrPictureBox5 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.lblAuftragsbilder = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReport7 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail8 = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.SqlDataSource2 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.Überschrift = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Überschrift_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Zwischenüberschrift_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_rot = New DevExpress.XtraReports.UI.XRControlStyle()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 25.4!
        Me.TopMargin.HeightF = 17.19792!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblFußzeile, Me.lblDatum, Me.lblSeite})
        Me.BottomMargin.Dpi = 25.4!
        Me.BottomMargin.HeightF = 17.19792!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'lblFußzeile
        '
        Me.lblFußzeile.Dpi = 25.4!
        Me.lblFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(22.17494!, 5.8!)
        Me.lblFußzeile.Multiline = True
        Me.lblFußzeile.Name = "lblFußzeile"
        Me.lblFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblFußzeile.SizeF = New System.Drawing.SizeF(111.4396!, 5.841999!)
        Me.lblFußzeile.StylePriority.UseFont = False
        Me.lblFußzeile.StylePriority.UseTextAlignment = False
        Me.lblFußzeile.Text = "CYNEREN | Unfall Nr. [AuftragsErinnID]"
        Me.lblFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.BottomRight
        '
        'lblDatum
        '
        Me.lblDatum.Dpi = 25.4!
        Me.lblDatum.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblDatum.LocationFloat = New DevExpress.Utils.PointFloat(0.2143125!, 5.842!)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.lblDatum.SizeF = New System.Drawing.SizeF(21.96042!, 5.799999!)
        Me.lblDatum.StylePriority.UseFont = False
        Me.lblDatum.StylePriority.UseTextAlignment = False
        Me.lblDatum.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblDatum.TextFormatString = "{0:dd.MM.yyyy HH:mm}"
        '
        'lblSeite
        '
        Me.lblSeite.Dpi = 25.4!
        Me.lblSeite.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblSeite.LocationFloat = New DevExpress.Utils.PointFloat(133.6146!, 5.84199!)
        Me.lblSeite.Name = "lblSeite"
        Me.lblSeite.RunningBand = Me.GroupHeaderBand1
        Me.lblSeite.SizeF = New System.Drawing.SizeF(27.1198!, 5.8!)
        Me.lblSeite.StylePriority.UseFont = False
        Me.lblSeite.StylePriority.UseTextAlignment = False
        Me.lblSeite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeite.TextFormatString = "Seite {0} von {1}"
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblÜberschrift})
        Me.GroupHeaderBand1.Dpi = 25.4!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("AuftragsErinnID", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 9.921875!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBand
        '
        'lblÜberschrift
        '
        Me.lblÜberschrift.Dpi = 25.4!
        Me.lblÜberschrift.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Bookmark", "[AuftragsErinnID]")})
        Me.lblÜberschrift.LocationFloat = New DevExpress.Utils.PointFloat(0.2143125!, 0!)
        Me.lblÜberschrift.Multiline = True
        Me.lblÜberschrift.Name = "lblÜberschrift"
        Me.lblÜberschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblÜberschrift.SizeF = New System.Drawing.SizeF(79.375!, 6.614583!)
        Me.lblÜberschrift.StyleName = "Überschrift_blau"
        Me.lblÜberschrift.Text = "Unfall Nr. [AuftragsErinnID]"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblLängengrad, Me.txtLängengrad, Me.lblBreitengrad, Me.txtBreitengrad, Me.txtWache, Me.lblWache, Me.lblKennzeichen, Me.txtKennzeichen, Me.lblFahrzeugart, Me.txtFahrzeugart, Me.lblKM, Me.txtKM, Me.XrLine4, Me.XrLine3, Me.txtSachbearbeiter, Me.lblSachbearbeiter, Me.lblStatus, Me.txtStatus, Me.txtHalter, Me.txtBemerkung, Me.txtFahrer, Me.txtUnfallort, Me.lblHalter, Me.lblBemerkung, Me.lblUnfallort, Me.lblFahrer, Me.txtBeschreibung, Me.lblErfasstAm, Me.txtKategorie, Me.lblKategorie, Me.txtAuftragsart, Me.lblAuftragsart, Me.txtAktenzeichen, Me.lblAktenzeichen, Me.txtUnfalldatum, Me.lblUnfalldatum, Me.txtErfasstAm, Me.txtErfasstVon, Me.lblErfasstVon, Me.lblBeschreibung})
        Me.Detail.Dpi = 25.4!
        Me.Detail.HeightF = 116.0198!
        Me.Detail.HierarchyPrintOptions.Indent = 5.291667!
        Me.Detail.Name = "Detail"
        '
        'lblLängengrad
        '
        Me.lblLängengrad.CanShrink = True
        Me.lblLängengrad.Dpi = 25.4!
        Me.lblLängengrad.LocationFloat = New DevExpress.Utils.PointFloat(0!, 49.60938!)
        Me.lblLängengrad.Multiline = True
        Me.lblLängengrad.Name = "lblLängengrad"
        Me.lblLängengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblLängengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.Suppress
        Me.lblLängengrad.SizeF = New System.Drawing.SizeF(28.575!, 1.058334!)
        Me.lblLängengrad.StyleName = "Standardtext_bold"
        Me.lblLängengrad.Text = "Längengrad:"
        Me.lblLängengrad.Visible = False
        '
        'txtLängengrad
        '
        Me.txtLängengrad.CanShrink = True
        Me.txtLängengrad.Dpi = 25.4!
        Me.txtLängengrad.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "ToDecimal([Y]) / ToDecimal(6000000)")})
        Me.txtLängengrad.LocationFloat = New DevExpress.Utils.PointFloat(28.78931!, 49.60938!)
        Me.txtLängengrad.Multiline = True
        Me.txtLängengrad.Name = "txtLängengrad"
        Me.txtLängengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtLängengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.Suppress
        Me.txtLängengrad.SizeF = New System.Drawing.SizeF(49.47708!, 1.058334!)
        Me.txtLängengrad.StyleName = "Standardtext"
        Me.txtLängengrad.TextFormatString = "{0:#.#######}"
        Me.txtLängengrad.Visible = False
        '
        'lblBreitengrad
        '
        Me.lblBreitengrad.CanShrink = True
        Me.lblBreitengrad.Dpi = 25.4!
        Me.lblBreitengrad.LocationFloat = New DevExpress.Utils.PointFloat(83.11094!, 49.60938!)
        Me.lblBreitengrad.Multiline = True
        Me.lblBreitengrad.Name = "lblBreitengrad"
        Me.lblBreitengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblBreitengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.Suppress
        Me.lblBreitengrad.SizeF = New System.Drawing.SizeF(28.575!, 1.058334!)
        Me.lblBreitengrad.StyleName = "Standardtext_bold"
        Me.lblBreitengrad.Text = "Breitengrad:"
        Me.lblBreitengrad.Visible = False
        '
        'txtBreitengrad
        '
        Me.txtBreitengrad.CanShrink = True
        Me.txtBreitengrad.Dpi = 25.4!
        Me.txtBreitengrad.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "ToDecimal([X]) / ToDecimal(6000000)")})
        Me.txtBreitengrad.LocationFloat = New DevExpress.Utils.PointFloat(111.6859!, 49.60938!)
        Me.txtBreitengrad.Multiline = True
        Me.txtBreitengrad.Name = "txtBreitengrad"
        Me.txtBreitengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtBreitengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.Suppress
        Me.txtBreitengrad.SizeF = New System.Drawing.SizeF(49.47708!, 1.058334!)
        Me.txtBreitengrad.StyleName = "Standardtext"
        Me.txtBreitengrad.TextFormatString = "{0:#.#######}"
        Me.txtBreitengrad.Visible = False
        '
        'txtWache
        '
        Me.txtWache.CanShrink = True
        Me.txtWache.Dpi = 25.4!
        Me.txtWache.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BuchPers]")})
        Me.txtWache.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 83.34375!)
        Me.txtWache.Multiline = True
        Me.txtWache.Name = "txtWache"
        Me.txtWache.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtWache.SizeF = New System.Drawing.SizeF(49.47709!, 6.614578!)
        Me.txtWache.StyleName = "Standardtext"
        Me.txtWache.Text = "txtWache"
        '
        'lblWache
        '
        Me.lblWache.CanShrink = True
        Me.lblWache.Dpi = 25.4!
        Me.lblWache.LocationFloat = New DevExpress.Utils.PointFloat(0!, 83.34375!)
        Me.lblWache.Multiline = True
        Me.lblWache.Name = "lblWache"
        Me.lblWache.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblWache.SizeF = New System.Drawing.SizeF(28.575!, 6.614578!)
        Me.lblWache.StyleName = "Standardtext_bold"
        Me.lblWache.Text = "Polizeiwache:"
        '
        'lblKennzeichen
        '
        Me.lblKennzeichen.CanShrink = True
        Me.lblKennzeichen.Dpi = 25.4!
        Me.lblKennzeichen.LocationFloat = New DevExpress.Utils.PointFloat(82.89663!, 63.5!)
        Me.lblKennzeichen.Multiline = True
        Me.lblKennzeichen.Name = "lblKennzeichen"
        Me.lblKennzeichen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKennzeichen.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblKennzeichen.StyleName = "Standardtext_bold"
        Me.lblKennzeichen.Text = "Kennzeichen:"
        '
        'txtKennzeichen
        '
        Me.txtKennzeichen.CanShrink = True
        Me.txtKennzeichen.Dpi = 25.4!
        Me.txtKennzeichen.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[strErledigt]")})
        Me.txtKennzeichen.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 63.5!)
        Me.txtKennzeichen.Multiline = True
        Me.txtKennzeichen.Name = "txtKennzeichen"
        Me.txtKennzeichen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKennzeichen.SizeF = New System.Drawing.SizeF(49.47708!, 6.614571!)
        Me.txtKennzeichen.StyleName = "Standardtext"
        Me.txtKennzeichen.Text = "XrLabel3"
        '
        'lblFahrzeugart
        '
        Me.lblFahrzeugart.CanShrink = True
        Me.lblFahrzeugart.Dpi = 25.4!
        Me.lblFahrzeugart.LocationFloat = New DevExpress.Utils.PointFloat(0!, 63.5!)
        Me.lblFahrzeugart.Multiline = True
        Me.lblFahrzeugart.Name = "lblFahrzeugart"
        Me.lblFahrzeugart.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblFahrzeugart.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblFahrzeugart.StyleName = "Standardtext_bold"
        Me.lblFahrzeugart.Text = "Fahrzeugart:"
        '
        'txtFahrzeugart
        '
        Me.txtFahrzeugart.CanShrink = True
        Me.txtFahrzeugart.Dpi = 25.4!
        Me.txtFahrzeugart.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BuchMat]")})
        Me.txtFahrzeugart.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 63.5!)
        Me.txtFahrzeugart.Multiline = True
        Me.txtFahrzeugart.Name = "txtFahrzeugart"
        Me.txtFahrzeugart.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtFahrzeugart.SizeF = New System.Drawing.SizeF(35.19175!, 6.614571!)
        Me.txtFahrzeugart.StyleName = "Standardtext"
        Me.txtFahrzeugart.Text = "txtFahrzeugart"
        '
        'lblKM
        '
        Me.lblKM.CanShrink = True
        Me.lblKM.Dpi = 25.4!
        Me.lblKM.EditOptions.Enabled = True
        Me.lblKM.LocationFloat = New DevExpress.Utils.PointFloat(0!, 42.99479!)
        Me.lblKM.Multiline = True
        Me.lblKM.Name = "lblKM"
        Me.lblKM.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKM.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblKM.StyleName = "Standardtext_bold"
        Me.lblKM.Text = "Station/Kilometer:"
        '
        'txtKM
        '
        Me.txtKM.CanShrink = True
        Me.txtKM.Dpi = 25.4!
        Me.txtKM.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnfallKM]")})
        Me.txtKM.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 42.99479!)
        Me.txtKM.Multiline = True
        Me.txtKM.Name = "txtKM"
        Me.txtKM.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKM.SizeF = New System.Drawing.SizeF(49.47705!, 6.614586!)
        Me.txtKM.StyleName = "Standardtext"
        Me.txtKM.Text = "txtKM"
        Me.txtKM.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'XrLine4
        '
        Me.XrLine4.Dpi = 25.4!
        Me.XrLine4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine4.LocationFloat = New DevExpress.Utils.PointFloat(0!, 19.84375!)
        Me.XrLine4.Name = "XrLine4"
        Me.XrLine4.SizeF = New System.Drawing.SizeF(161.163!, 0.5291672!)
        Me.XrLine4.StylePriority.UseForeColor = False
        '
        'XrLine3
        '
        Me.XrLine3.Dpi = 25.4!
        Me.XrLine3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine3.LocationFloat = New DevExpress.Utils.PointFloat(0!, 93.26563!)
        Me.XrLine3.Name = "XrLine3"
        Me.XrLine3.SizeF = New System.Drawing.SizeF(161.163!, 0.5291672!)
        Me.XrLine3.StylePriority.UseForeColor = False
        '
        'txtSachbearbeiter
        '
        Me.txtSachbearbeiter.CanShrink = True
        Me.txtSachbearbeiter.Dpi = 25.4!
        Me.txtSachbearbeiter.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 96.57291!)
        Me.txtSachbearbeiter.Multiline = True
        Me.txtSachbearbeiter.Name = "txtSachbearbeiter"
        Me.txtSachbearbeiter.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtSachbearbeiter.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtSachbearbeiter.StyleName = "Standardtext"
        Me.txtSachbearbeiter.Text = "[SachbAnrede] [SachbName]"
        '
        'lblSachbearbeiter
        '
        Me.lblSachbearbeiter.CanShrink = True
        Me.lblSachbearbeiter.Dpi = 25.4!
        Me.lblSachbearbeiter.LocationFloat = New DevExpress.Utils.PointFloat(82.8966!, 96.57291!)
        Me.lblSachbearbeiter.Multiline = True
        Me.lblSachbearbeiter.Name = "lblSachbearbeiter"
        Me.lblSachbearbeiter.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblSachbearbeiter.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblSachbearbeiter.StyleName = "Standardtext_bold"
        Me.lblSachbearbeiter.Text = "Sachbearbeiter:"
        '
        'lblStatus
        '
        Me.lblStatus.CanShrink = True
        Me.lblStatus.Dpi = 25.4!
        Me.lblStatus.LocationFloat = New DevExpress.Utils.PointFloat(0!, 96.57291!)
        Me.lblStatus.Multiline = True
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblStatus.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblStatus.StyleName = "Standardtext_bold"
        Me.lblStatus.Text = "Status:"
        '
        'txtStatus
        '
        Me.txtStatus.CanShrink = True
        Me.txtStatus.Dpi = 25.4!
        Me.txtStatus.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftragsstatus]")})
        Me.txtStatus.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 96.57291!)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtStatus.SizeF = New System.Drawing.SizeF(49.47709!, 6.614586!)
        Me.txtStatus.StyleName = "Standardtext"
        Me.txtStatus.Text = "txtStatus"
        '
        'txtHalter
        '
        Me.txtHalter.CanShrink = True
        Me.txtHalter.Dpi = 25.4!
        Me.txtHalter.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BuchGerät]")})
        Me.txtHalter.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 73.42188!)
        Me.txtHalter.Multiline = True
        Me.txtHalter.Name = "txtHalter"
        Me.txtHalter.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtHalter.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtHalter.StyleName = "Standardtext"
        Me.txtHalter.Text = "txtHalter"
        '
        'txtBemerkung
        '
        Me.txtBemerkung.CanShrink = True
        Me.txtBemerkung.Dpi = 25.4!
        Me.txtBemerkung.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sonstiges]")})
        Me.txtBemerkung.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 53.57813!)
        Me.txtBemerkung.Multiline = True
        Me.txtBemerkung.Name = "txtBemerkung"
        Me.txtBemerkung.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtBemerkung.SizeF = New System.Drawing.SizeF(132.2917!, 6.614582!)
        Me.txtBemerkung.StyleName = "Standardtext"
        Me.txtBemerkung.StylePriority.UseTextAlignment = False
        Me.txtBemerkung.Text = "txtBemerkung"
        Me.txtBemerkung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'txtFahrer
        '
        Me.txtFahrer.CanShrink = True
        Me.txtFahrer.Dpi = 25.4!
        Me.txtFahrer.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Ortsbeschr]")})
        Me.txtFahrer.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 73.42188!)
        Me.txtFahrer.Multiline = True
        Me.txtFahrer.Name = "txtFahrer"
        Me.txtFahrer.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtFahrer.SizeF = New System.Drawing.SizeF(49.26277!, 6.614594!)
        Me.txtFahrer.StyleName = "Standardtext"
        Me.txtFahrer.StylePriority.UseTextAlignment = False
        Me.txtFahrer.Text = "txtFahrer"
        Me.txtFahrer.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'txtUnfallort
        '
        Me.txtUnfallort.CanShrink = True
        Me.txtUnfallort.Dpi = 25.4!
        Me.txtUnfallort.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Abschnitt]")})
        Me.txtUnfallort.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 33.07292!)
        Me.txtUnfallort.Multiline = True
        Me.txtUnfallort.Name = "txtUnfallort"
        Me.txtUnfallort.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtUnfallort.SizeF = New System.Drawing.SizeF(132.1594!, 6.614582!)
        Me.txtUnfallort.StyleName = "Standardtext"
        Me.txtUnfallort.Text = "txtUnfallort"
        '
        'lblHalter
        '
        Me.lblHalter.CanShrink = True
        Me.lblHalter.Dpi = 25.4!
        Me.lblHalter.LocationFloat = New DevExpress.Utils.PointFloat(82.8966!, 73.42188!)
        Me.lblHalter.Multiline = True
        Me.lblHalter.Name = "lblHalter"
        Me.lblHalter.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblHalter.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblHalter.StyleName = "Standardtext_bold"
        Me.lblHalter.Text = "Halter:"
        '
        'lblBemerkung
        '
        Me.lblBemerkung.CanShrink = True
        Me.lblBemerkung.Dpi = 25.4!
        Me.lblBemerkung.LocationFloat = New DevExpress.Utils.PointFloat(0!, 53.57813!)
        Me.lblBemerkung.Multiline = True
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblBemerkung.SizeF = New System.Drawing.SizeF(28.575!, 6.614582!)
        Me.lblBemerkung.StyleName = "Standardtext_bold"
        Me.lblBemerkung.Text = "Bemerkung:"
        '
        'lblUnfallort
        '
        Me.lblUnfallort.CanShrink = True
        Me.lblUnfallort.Dpi = 25.4!
        Me.lblUnfallort.LocationFloat = New DevExpress.Utils.PointFloat(0!, 33.07292!)
        Me.lblUnfallort.Multiline = True
        Me.lblUnfallort.Name = "lblUnfallort"
        Me.lblUnfallort.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblUnfallort.SizeF = New System.Drawing.SizeF(28.575!, 6.614582!)
        Me.lblUnfallort.StyleName = "Standardtext_bold"
        Me.lblUnfallort.Text = "Unfallort:"
        '
        'lblFahrer
        '
        Me.lblFahrer.CanShrink = True
        Me.lblFahrer.Dpi = 25.4!
        Me.lblFahrer.LocationFloat = New DevExpress.Utils.PointFloat(0!, 73.42188!)
        Me.lblFahrer.Multiline = True
        Me.lblFahrer.Name = "lblFahrer"
        Me.lblFahrer.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblFahrer.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblFahrer.StyleName = "Standardtext_bold"
        Me.lblFahrer.Text = "Fahrer:"
        '
        'txtBeschreibung
        '
        Me.txtBeschreibung.CanShrink = True
        Me.txtBeschreibung.Dpi = 25.4!
        Me.txtBeschreibung.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Kostenträger]")})
        Me.txtBeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 0!)
        Me.txtBeschreibung.Multiline = True
        Me.txtBeschreibung.Name = "txtBeschreibung"
        Me.txtBeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtBeschreibung.SizeF = New System.Drawing.SizeF(131.7308!, 6.614583!)
        Me.txtBeschreibung.StyleName = "Standardtext"
        Me.txtBeschreibung.StylePriority.UseTextAlignment = False
        Me.txtBeschreibung.Text = "txtBeschreibung"
        Me.txtBeschreibung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'lblErfasstAm
        '
        Me.lblErfasstAm.CanShrink = True
        Me.lblErfasstAm.Dpi = 25.4!
        Me.lblErfasstAm.LocationFloat = New DevExpress.Utils.PointFloat(0!, 9.921875!)
        Me.lblErfasstAm.Multiline = True
        Me.lblErfasstAm.Name = "lblErfasstAm"
        Me.lblErfasstAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblErfasstAm.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblErfasstAm.StyleName = "Standardtext_bold"
        Me.lblErfasstAm.Text = "Erfasst am:"
        '
        'txtKategorie
        '
        Me.txtKategorie.CanShrink = True
        Me.txtKategorie.Dpi = 25.4!
        Me.txtKategorie.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftrKategorie]")})
        Me.txtKategorie.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 23.15104!)
        Me.txtKategorie.Multiline = True
        Me.txtKategorie.Name = "txtKategorie"
        Me.txtKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKategorie.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtKategorie.StyleName = "Standardtext"
        Me.txtKategorie.Text = "txtKategorie"
        '
        'lblKategorie
        '
        Me.lblKategorie.CanShrink = True
        Me.lblKategorie.Dpi = 25.4!
        Me.lblKategorie.LocationFloat = New DevExpress.Utils.PointFloat(82.89663!, 23.15104!)
        Me.lblKategorie.Multiline = True
        Me.lblKategorie.Name = "lblKategorie"
        Me.lblKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKategorie.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblKategorie.StyleName = "Standardtext_bold"
        Me.lblKategorie.Text = "Kategorie:"
        '
        'txtAuftragsart
        '
        Me.txtAuftragsart.CanShrink = True
        Me.txtAuftragsart.Dpi = 25.4!
        Me.txtAuftragsart.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftragsart]")})
        Me.txtAuftragsart.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 106.4948!)
        Me.txtAuftragsart.Multiline = True
        Me.txtAuftragsart.Name = "txtAuftragsart"
        Me.txtAuftragsart.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtAuftragsart.SizeF = New System.Drawing.SizeF(49.47709!, 6.614586!)
        Me.txtAuftragsart.StyleName = "Standardtext"
        Me.txtAuftragsart.Text = "txtAuftragsart"
        Me.txtAuftragsart.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'lblAuftragsart
        '
        Me.lblAuftragsart.CanShrink = True
        Me.lblAuftragsart.Dpi = 25.4!
        Me.lblAuftragsart.LocationFloat = New DevExpress.Utils.PointFloat(0!, 106.4948!)
        Me.lblAuftragsart.Multiline = True
        Me.lblAuftragsart.Name = "lblAuftragsart"
        Me.lblAuftragsart.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblAuftragsart.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblAuftragsart.StyleName = "Standardtext_bold"
        Me.lblAuftragsart.Text = "Auftragsart:"
        '
        'txtAktenzeichen
        '
        Me.txtAktenzeichen.CanShrink = True
        Me.txtAktenzeichen.Dpi = 25.4!
        Me.txtAktenzeichen.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FreiAuftNr]")})
        Me.txtAktenzeichen.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 83.34375!)
        Me.txtAktenzeichen.Multiline = True
        Me.txtAktenzeichen.Name = "txtAktenzeichen"
        Me.txtAktenzeichen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtAktenzeichen.SizeF = New System.Drawing.SizeF(49.47708!, 6.614578!)
        Me.txtAktenzeichen.StyleName = "Standardtext"
        Me.txtAktenzeichen.Text = "txtAktenzeichen"
        '
        'lblAktenzeichen
        '
        Me.lblAktenzeichen.CanShrink = True
        Me.lblAktenzeichen.Dpi = 25.4!
        Me.lblAktenzeichen.LocationFloat = New DevExpress.Utils.PointFloat(82.8966!, 83.34375!)
        Me.lblAktenzeichen.Multiline = True
        Me.lblAktenzeichen.Name = "lblAktenzeichen"
        Me.lblAktenzeichen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblAktenzeichen.SizeF = New System.Drawing.SizeF(28.575!, 6.614578!)
        Me.lblAktenzeichen.StyleName = "Standardtext_bold"
        Me.lblAktenzeichen.Text = "Aktenzeichen:"
        '
        'txtUnfalldatum
        '
        Me.txtUnfalldatum.CanShrink = True
        Me.txtUnfalldatum.Dpi = 25.4!
        Me.txtUnfalldatum.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftragsDatum]")})
        Me.txtUnfalldatum.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 23.15104!)
        Me.txtUnfalldatum.Multiline = True
        Me.txtUnfalldatum.Name = "txtUnfalldatum"
        Me.txtUnfalldatum.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtUnfalldatum.SizeF = New System.Drawing.SizeF(49.47709!, 6.614584!)
        Me.txtUnfalldatum.StyleName = "Standardtext"
        Me.txtUnfalldatum.Text = "txtUnfalldatum"
        '
        'lblUnfalldatum
        '
        Me.lblUnfalldatum.CanShrink = True
        Me.lblUnfalldatum.Dpi = 25.4!
        Me.lblUnfalldatum.LocationFloat = New DevExpress.Utils.PointFloat(0!, 23.15104!)
        Me.lblUnfalldatum.Multiline = True
        Me.lblUnfalldatum.Name = "lblUnfalldatum"
        Me.lblUnfalldatum.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblUnfalldatum.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblUnfalldatum.StyleName = "Standardtext_bold"
        Me.lblUnfalldatum.Text = "Unfalldatum:"
        '
        'txtErfasstAm
        '
        Me.txtErfasstAm.CanShrink = True
        Me.txtErfasstAm.Dpi = 25.4!
        Me.txtErfasstAm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[MerkDatum]")})
        Me.txtErfasstAm.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 9.921875!)
        Me.txtErfasstAm.Multiline = True
        Me.txtErfasstAm.Name = "txtErfasstAm"
        Me.txtErfasstAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtErfasstAm.SizeF = New System.Drawing.SizeF(49.47709!, 6.614584!)
        Me.txtErfasstAm.StyleName = "Standardtext"
        Me.txtErfasstAm.Text = "txtErfasstAm"
        Me.txtErfasstAm.TextFormatString = "{0:d}"
        '
        'txtErfasstVon
        '
        Me.txtErfasstVon.CanShrink = True
        Me.txtErfasstVon.Dpi = 25.4!
        Me.txtErfasstVon.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErstelltName]")})
        Me.txtErfasstVon.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 9.921875!)
        Me.txtErfasstVon.Multiline = True
        Me.txtErfasstVon.Name = "txtErfasstVon"
        Me.txtErfasstVon.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtErfasstVon.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtErfasstVon.StyleName = "Standardtext"
        Me.txtErfasstVon.Text = "txtErfasstVon"
        '
        'lblErfasstVon
        '
        Me.lblErfasstVon.CanShrink = True
        Me.lblErfasstVon.Dpi = 25.4!
        Me.lblErfasstVon.LocationFloat = New DevExpress.Utils.PointFloat(82.8966!, 9.921875!)
        Me.lblErfasstVon.Multiline = True
        Me.lblErfasstVon.Name = "lblErfasstVon"
        Me.lblErfasstVon.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblErfasstVon.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblErfasstVon.StyleName = "Standardtext_bold"
        Me.lblErfasstVon.Text = "Erfasst von:"
        '
        'lblBeschreibung
        '
        Me.lblBeschreibung.AnchorVertical = DevExpress.XtraReports.UI.VerticalAnchorStyles.Top
        Me.lblBeschreibung.CanShrink = True
        Me.lblBeschreibung.Dpi = 25.4!
        Me.lblBeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.lblBeschreibung.Multiline = True
        Me.lblBeschreibung.Name = "lblBeschreibung"
        Me.lblBeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblBeschreibung.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblBeschreibung.StyleName = "Standardtext_bold"
        Me.lblBeschreibung.StylePriority.UseTextAlignment = False
        Me.lblBeschreibung.Text = "Beschreibung:"
        Me.lblBeschreibung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'ReportHeader
        '
        Me.ReportHeader.Dpi = 25.4!
        Me.ReportHeader.HeightF = 0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.StyleName = "Standardtext"
        '
        'PageFooter
        '
        Me.PageFooter.Dpi = 25.4!
        Me.PageFooter.HeightF = 6.085417!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblErledigtVon, Me.lblErledigtAm, Me.XrLine2, Me.XrLine1, Me.txtErledigtAm})
        Me.GroupFooter1.Dpi = 25.4!
        Me.GroupFooter1.HeightF = 26.45833!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'lblErledigtVon
        '
        Me.lblErledigtVon.Dpi = 25.4!
        Me.lblErledigtVon.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 13.75833!)
        Me.lblErledigtVon.Multiline = True
        Me.lblErledigtVon.Name = "lblErledigtVon"
        Me.lblErledigtVon.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblErledigtVon.SizeF = New System.Drawing.SizeF(26.45834!, 6.614584!)
        Me.lblErledigtVon.StyleName = "Standardtext"
        Me.lblErledigtVon.Text = "Erledigt von"
        '
        'lblErledigtAm
        '
        Me.lblErledigtAm.Dpi = 25.4!
        Me.lblErledigtAm.LocationFloat = New DevExpress.Utils.PointFloat(0.2143126!, 13.75833!)
        Me.lblErledigtAm.Multiline = True
        Me.lblErledigtAm.Name = "lblErledigtAm"
        Me.lblErledigtAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblErledigtAm.SizeF = New System.Drawing.SizeF(25.4!, 6.614584!)
        Me.lblErledigtAm.StyleName = "Standardtext"
        Me.lblErledigtAm.Text = "Erledigt am"
        '
        'XrLine2
        '
        Me.XrLine2.Dpi = 25.4!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 13.22917!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(66.14584!, 0.5291672!)
        '
        'XrLine1
        '
        Me.XrLine1.Dpi = 25.4!
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.2143126!, 13.22917!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(66.14583!, 0.5291672!)
        '
        'txtErledigtAm
        '
        Me.txtErledigtAm.Dpi = 25.4!
        Me.txtErledigtAm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErledigtAm]")})
        Me.txtErledigtAm.LocationFloat = New DevExpress.Utils.PointFloat(0.2143126!, 6.614583!)
        Me.txtErledigtAm.Multiline = True
        Me.txtErledigtAm.Name = "txtErledigtAm"
        Me.txtErledigtAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtErledigtAm.SizeF = New System.Drawing.SizeF(25.4!, 6.614583!)
        Me.txtErledigtAm.StyleName = "Standardtext"
        Me.txtErledigtAm.Text = "txtErledigtAm"
        Me.txtErledigtAm.TextFormatString = "{0:d}"
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail1, Me.DetailReport1})
        Me.DetailReport.Dpi = 25.4!
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PanelWichtigkeit})
        Me.Detail1.Dpi = 25.4!
        Me.Detail1.HeightF = 7.0!
        Me.Detail1.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail1.KeepTogetherWithDetailReports = True
        Me.Detail1.Name = "Detail1"
        '
        'PanelWichtigkeit
        '
        Me.PanelWichtigkeit.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.PanelWichtigkeit.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox3, Me.lblWichtigkeit})
        Me.PanelWichtigkeit.Dpi = 25.4!
        Me.PanelWichtigkeit.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.PanelWichtigkeit.Name = "PanelWichtigkeit"
        Me.PanelWichtigkeit.SizeF = New System.Drawing.SizeF(161.16!, 6.5!)
        Me.PanelWichtigkeit.StylePriority.UseBackColor = False
        '
        'XrPictureBox3
        '
        Me.XrPictureBox3.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox3.Dpi = 25.4!
        Me.XrPictureBox3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport1].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_d" & _
                    "own])" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox3.LocationFloat = New DevExpress.Utils.PointFloat(157.3953!, 2.116667!)
        Me.XrPictureBox3.Name = "XrPictureBox3"
        Me.XrPictureBox3.SizeF = New System.Drawing.SizeF(2.910431!, 2.910417!)
        Me.XrPictureBox3.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox3.StylePriority.UseBackColor = False
        '
        'lblWichtigkeit
        '
        Me.lblWichtigkeit.Dpi = 25.4!
        Me.lblWichtigkeit.ForeColor = System.Drawing.Color.White
        Me.lblWichtigkeit.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0!)
        Me.lblWichtigkeit.Multiline = True
        Me.lblWichtigkeit.Name = "lblWichtigkeit"
        Me.lblWichtigkeit.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblWichtigkeit.SizeF = New System.Drawing.SizeF(27.08!, 6.5!)
        Me.lblWichtigkeit.StyleName = "Standardtext_bold_blau"
        Me.lblWichtigkeit.StylePriority.UseForeColor = False
        Me.lblWichtigkeit.StylePriority.UseTextAlignment = False
        Me.lblWichtigkeit.Text = "Wichtigkeit"
        Me.lblWichtigkeit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DetailReport1
        '
        Me.DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail2})
        Me.DetailReport1.DataMember = "Query"
        Me.DetailReport1.Dpi = 25.4!
        Me.DetailReport1.DrillDownControl = Me.XrPictureBox3
        Me.DetailReport1.Level = 0
        Me.DetailReport1.Name = "DetailReport1"
        '
        'Detail2
        '
        Me.Detail2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.txtTermin, Me.txtPrio, Me.lblPrio, Me.lblTermin})
        Me.Detail2.Dpi = 25.4!
        Me.Detail2.HeightF = 13.22917!
        Me.Detail2.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail2.Name = "Detail2"
        '
        'txtTermin
        '
        Me.txtTermin.CanShrink = True
        Me.txtTermin.Dpi = 25.4!
        Me.txtTermin.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErledigungsTermin]")})
        Me.txtTermin.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 3.307292!)
        Me.txtTermin.Multiline = True
        Me.txtTermin.Name = "txtTermin"
        Me.txtTermin.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtTermin.SizeF = New System.Drawing.SizeF(49.47709!, 6.614583!)
        Me.txtTermin.StyleName = "Standardtext"
        Me.txtTermin.Text = "txtTermin"
        Me.txtTermin.TextFormatString = "{0:d}"
        '
        'txtPrio
        '
        Me.txtPrio.CanShrink = True
        Me.txtPrio.Dpi = 25.4!
        Me.txtPrio.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PrioText]")})
        Me.txtPrio.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 3.307292!)
        Me.txtPrio.Multiline = True
        Me.txtPrio.Name = "txtPrio"
        Me.txtPrio.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtPrio.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
        Me.txtPrio.StyleName = "Standardtext"
        Me.txtPrio.Text = "txtPrio"
        '
        'lblPrio
        '
        Me.lblPrio.CanShrink = True
        Me.lblPrio.Dpi = 25.4!
        Me.lblPrio.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 3.307292!)
        Me.lblPrio.Multiline = True
        Me.lblPrio.Name = "lblPrio"
        Me.lblPrio.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblPrio.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblPrio.StyleName = "Standardtext_bold"
        Me.lblPrio.Text = "Priorität:"
        '
        'lblTermin
        '
        Me.lblTermin.CanShrink = True
        Me.lblTermin.Dpi = 25.4!
        Me.lblTermin.LocationFloat = New DevExpress.Utils.PointFloat(0!, 3.307292!)
        Me.lblTermin.Multiline = True
        Me.lblTermin.Name = "lblTermin"
        Me.lblTermin.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblTermin.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblTermin.StyleName = "Standardtext_bold"
        Me.lblTermin.Text = "Termin:"
        '
        'DetailReport2
        '
        Me.DetailReport2.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail3, Me.DetailReport3})
        Me.DetailReport2.Dpi = 25.4!
        Me.DetailReport2.Level = 1
        Me.DetailReport2.Name = "DetailReport2"
        '
        'Detail3
        '
        Me.Detail3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PanelKundeninformationen})
        Me.Detail3.Dpi = 25.4!
        Me.Detail3.HeightF = 7.0!
        Me.Detail3.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail3.KeepTogetherWithDetailReports = True
        Me.Detail3.Name = "Detail3"
        '
        'PanelKundeninformationen
        '
        Me.PanelKundeninformationen.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.PanelKundeninformationen.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox2, Me.lblKundeninformationen})
        Me.PanelKundeninformationen.Dpi = 25.4!
        Me.PanelKundeninformationen.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.PanelKundeninformationen.Name = "PanelKundeninformationen"
        Me.PanelKundeninformationen.SizeF = New System.Drawing.SizeF(161.16!, 6.5!)
        Me.PanelKundeninformationen.StylePriority.UseBackColor = False
        '
        'XrPictureBox2
        '
        Me.XrPictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox2.Dpi = 25.4!
        Me.XrPictureBox2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport3].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_d" & _
                    "own])" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox2.LocationFloat = New DevExpress.Utils.PointFloat(157.3953!, 2.116667!)
        Me.XrPictureBox2.Name = "XrPictureBox2"
        Me.XrPictureBox2.SizeF = New System.Drawing.SizeF(2.910431!, 2.910417!)
        Me.XrPictureBox2.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox2.StylePriority.UseBackColor = False
        '
        'lblKundeninformationen
        '
        Me.lblKundeninformationen.Dpi = 25.4!
        Me.lblKundeninformationen.ForeColor = System.Drawing.Color.White
        Me.lblKundeninformationen.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0!)
        Me.lblKundeninformationen.Multiline = True
        Me.lblKundeninformationen.Name = "lblKundeninformationen"
        Me.lblKundeninformationen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKundeninformationen.SizeF = New System.Drawing.SizeF(36.9!, 6.5!)
        Me.lblKundeninformationen.StyleName = "Standardtext_bold_blau"
        Me.lblKundeninformationen.StylePriority.UseForeColor = False
        Me.lblKundeninformationen.StylePriority.UseTextAlignment = False
        Me.lblKundeninformationen.Text = "Kundeninformationen"
        Me.lblKundeninformationen.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DetailReport3
        '
        Me.DetailReport3.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail4})
        Me.DetailReport3.DataMember = "Query"
        Me.DetailReport3.Dpi = 25.4!
        Me.DetailReport3.DrillDownControl = Me.XrPictureBox2
        Me.DetailReport3.Level = 0
        Me.DetailReport3.Name = "DetailReport3"
        '
        'Detail4
        '
        Me.Detail4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.txtAnsprechpartner, Me.lblAnsprechpartner, Me.txtKunde, Me.txtAuftragFür, Me.lblKunde, Me.lblAuftragFür})
        Me.Detail4.Dpi = 25.4!
        Me.Detail4.HeightF = 23.15104!
        Me.Detail4.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail4.Name = "Detail4"
        '
        'txtAnsprechpartner
        '
        Me.txtAnsprechpartner.CanShrink = True
        Me.txtAnsprechpartner.Dpi = 25.4!
        Me.txtAnsprechpartner.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 13.22917!)
        Me.txtAnsprechpartner.Multiline = True
        Me.txtAnsprechpartner.Name = "txtAnsprechpartner"
        Me.txtAnsprechpartner.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtAnsprechpartner.SizeF = New System.Drawing.SizeF(52.91667!, 6.614584!)
        Me.txtAnsprechpartner.StyleName = "Standardtext"
        Me.txtAnsprechpartner.Text = "[AnsprechAnrede] [AnsprechPartner]"
        '
        'lblAnsprechpartner
        '
        Me.lblAnsprechpartner.CanShrink = True
        Me.lblAnsprechpartner.Dpi = 25.4!
        Me.lblAnsprechpartner.LocationFloat = New DevExpress.Utils.PointFloat(0!, 13.22917!)
        Me.lblAnsprechpartner.Multiline = True
        Me.lblAnsprechpartner.Name = "lblAnsprechpartner"
        Me.lblAnsprechpartner.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblAnsprechpartner.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblAnsprechpartner.StyleName = "Standardtext_bold"
        Me.lblAnsprechpartner.Text = "Ansprechpartner:"
        '
        'txtKunde
        '
        Me.txtKunde.CanShrink = True
        Me.txtKunde.Dpi = 25.4!
        Me.txtKunde.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KundeKomplettName]")})
        Me.txtKunde.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 3.307292!)
        Me.txtKunde.Multiline = True
        Me.txtKunde.Name = "txtKunde"
        Me.txtKunde.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKunde.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
        Me.txtKunde.StyleName = "Standardtext"
        Me.txtKunde.Text = "txtKunde"
        '
        'txtAuftragFür
        '
        Me.txtAuftragFür.CanShrink = True
        Me.txtAuftragFür.Dpi = 25.4!
        Me.txtAuftragFür.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftragFuer]")})
        Me.txtAuftragFür.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 3.307292!)
        Me.txtAuftragFür.Multiline = True
        Me.txtAuftragFür.Name = "txtAuftragFür"
        Me.txtAuftragFür.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtAuftragFür.SizeF = New System.Drawing.SizeF(49.47709!, 6.614583!)
        Me.txtAuftragFür.StyleName = "Standardtext"
        Me.txtAuftragFür.Text = "txtAuftragFür"
        '
        'lblKunde
        '
        Me.lblKunde.CanShrink = True
        Me.lblKunde.Dpi = 25.4!
        Me.lblKunde.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 3.307292!)
        Me.lblKunde.Multiline = True
        Me.lblKunde.Name = "lblKunde"
        Me.lblKunde.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKunde.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblKunde.StyleName = "Standardtext_bold"
        Me.lblKunde.Text = "Kunde:"
        '
        'lblAuftragFür
        '
        Me.lblAuftragFür.CanShrink = True
        Me.lblAuftragFür.Dpi = 25.4!
        Me.lblAuftragFür.LocationFloat = New DevExpress.Utils.PointFloat(0!, 3.307292!)
        Me.lblAuftragFür.Multiline = True
        Me.lblAuftragFür.Name = "lblAuftragFür"
        Me.lblAuftragFür.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblAuftragFür.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblAuftragFür.StyleName = "Standardtext_bold"
        Me.lblAuftragFür.Text = "Auftrag für:"
        '
        'DetailReport4
        '
        Me.DetailReport4.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail5, Me.DetailReport5})
        Me.DetailReport4.Dpi = 25.4!
        Me.DetailReport4.Level = 2
        Me.DetailReport4.Name = "DetailReport4"
        '
        'Detail5
        '
        Me.Detail5.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PanelFakturierungsinformationen})
        Me.Detail5.Dpi = 25.4!
        Me.Detail5.HeightF = 7.0!
        Me.Detail5.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail5.KeepTogetherWithDetailReports = True
        Me.Detail5.Name = "Detail5"
        '
        'PanelFakturierungsinformationen
        '
        Me.PanelFakturierungsinformationen.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.PanelFakturierungsinformationen.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox1, Me.lblFakturierungsinformationen})
        Me.PanelFakturierungsinformationen.Dpi = 25.4!
        Me.PanelFakturierungsinformationen.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.PanelFakturierungsinformationen.Name = "PanelFakturierungsinformationen"
        Me.PanelFakturierungsinformationen.SizeF = New System.Drawing.SizeF(161.16!, 6.5!)
        Me.PanelFakturierungsinformationen.StylePriority.UseBackColor = False
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox1.Dpi = 25.4!
        Me.XrPictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport5].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_d" & _
                    "own])" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(157.3953!, 2.116667!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(2.910431!, 2.910417!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox1.StylePriority.UseBackColor = False
        '
        'lblFakturierungsinformationen
        '
        Me.lblFakturierungsinformationen.Dpi = 25.4!
        Me.lblFakturierungsinformationen.ForeColor = System.Drawing.Color.White
        Me.lblFakturierungsinformationen.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0!)
        Me.lblFakturierungsinformationen.Multiline = True
        Me.lblFakturierungsinformationen.Name = "lblFakturierungsinformationen"
        Me.lblFakturierungsinformationen.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblFakturierungsinformationen.SizeF = New System.Drawing.SizeF(49.57!, 6.5!)
        Me.lblFakturierungsinformationen.StyleName = "Standardtext_bold_blau"
        Me.lblFakturierungsinformationen.StylePriority.UseForeColor = False
        Me.lblFakturierungsinformationen.StylePriority.UseTextAlignment = False
        Me.lblFakturierungsinformationen.Text = "Fakturierungsinformationen"
        Me.lblFakturierungsinformationen.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DetailReport5
        '
        Me.DetailReport5.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail6})
        Me.DetailReport5.DataMember = "Query"
        Me.DetailReport5.Dpi = 25.4!
        Me.DetailReport5.DrillDownControl = Me.XrPictureBox1
        Me.DetailReport5.Level = 0
        Me.DetailReport5.Name = "DetailReport5"
        '
        'Detail6
        '
        Me.Detail6.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.txtMWST, Me.lblIstkosten, Me.txtIstkosten, Me.lblSollkosten, Me.txtSollkosten, Me.lblMWST, Me.txtSachkonto, Me.txtKostenstelle, Me.txtKostenträger, Me.lblSachkonto, Me.lblKostenstelle, Me.lblKostenträger})
        Me.Detail6.Dpi = 25.4!
        Me.Detail6.HeightF = 52.91666!
        Me.Detail6.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail6.Name = "Detail6"
        '
        'txtMWST
        '
        Me.txtMWST.CanShrink = True
        Me.txtMWST.Dpi = 25.4!
        Me.txtMWST.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 33.07292!)
        Me.txtMWST.Multiline = True
        Me.txtMWST.Name = "txtMWST"
        Me.txtMWST.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtMWST.SizeF = New System.Drawing.SizeF(19.84375!, 6.614582!)
        Me.txtMWST.StyleName = "Standardtext"
        Me.txtMWST.Text = "[MWSt] %"
        '
        'lblIstkosten
        '
        Me.lblIstkosten.CanShrink = True
        Me.lblIstkosten.Dpi = 25.4!
        Me.lblIstkosten.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 42.99479!)
        Me.lblIstkosten.Multiline = True
        Me.lblIstkosten.Name = "lblIstkosten"
        Me.lblIstkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblIstkosten.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblIstkosten.StyleName = "Standardtext_bold"
        Me.lblIstkosten.Text = "Brutto-Ist-Kosten:"
        '
        'txtIstkosten
        '
        Me.txtIstkosten.CanShrink = True
        Me.txtIstkosten.Dpi = 25.4!
        Me.txtIstkosten.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BruttoKosten]")})
        Me.txtIstkosten.LocationFloat = New DevExpress.Utils.PointFloat(111.4716!, 42.99479!)
        Me.txtIstkosten.Multiline = True
        Me.txtIstkosten.Name = "txtIstkosten"
        Me.txtIstkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtIstkosten.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtIstkosten.StyleName = "Standardtext"
        Me.txtIstkosten.Text = "XrLabel17"
        Me.txtIstkosten.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        Me.txtIstkosten.TextFormatString = "{0:C}"
        '
        'lblSollkosten
        '
        Me.lblSollkosten.CanShrink = True
        Me.lblSollkosten.Dpi = 25.4!
        Me.lblSollkosten.LocationFloat = New DevExpress.Utils.PointFloat(0!, 42.99479!)
        Me.lblSollkosten.Multiline = True
        Me.lblSollkosten.Name = "lblSollkosten"
        Me.lblSollkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblSollkosten.SizeF = New System.Drawing.SizeF(28.575!, 6.614586!)
        Me.lblSollkosten.StyleName = "Standardtext_bold"
        Me.lblSollkosten.Text = "Soll-Kosten:"
        '
        'txtSollkosten
        '
        Me.txtSollkosten.CanShrink = True
        Me.txtSollkosten.Dpi = 25.4!
        Me.txtSollkosten.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vorkkosten]")})
        Me.txtSollkosten.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 42.99479!)
        Me.txtSollkosten.Multiline = True
        Me.txtSollkosten.Name = "txtSollkosten"
        Me.txtSollkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtSollkosten.SizeF = New System.Drawing.SizeF(49.47709!, 6.614586!)
        Me.txtSollkosten.StyleName = "Standardtext"
        Me.txtSollkosten.Text = "txtSollkosten"
        Me.txtSollkosten.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        Me.txtSollkosten.TextFormatString = "{0:C}"
        '
        'lblMWST
        '
        Me.lblMWST.CanShrink = True
        Me.lblMWST.Dpi = 25.4!
        Me.lblMWST.LocationFloat = New DevExpress.Utils.PointFloat(0!, 33.07292!)
        Me.lblMWST.Multiline = True
        Me.lblMWST.Name = "lblMWST"
        Me.lblMWST.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblMWST.SizeF = New System.Drawing.SizeF(28.575!, 6.614582!)
        Me.lblMWST.StyleName = "Standardtext_bold"
        Me.lblMWST.Text = "MwSt:"
        '
        'txtSachkonto
        '
        Me.txtSachkonto.CanShrink = True
        Me.txtSachkonto.Dpi = 25.4!
        Me.txtSachkonto.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 23.15104!)
        Me.txtSachkonto.Multiline = True
        Me.txtSachkonto.Name = "txtSachkonto"
        Me.txtSachkonto.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtSachkonto.SizeF = New System.Drawing.SizeF(79.375!, 6.614584!)
        Me.txtSachkonto.StyleName = "Standardtext"
        Me.txtSachkonto.Text = "[SachkBeschreib]"
        '
        'txtKostenstelle
        '
        Me.txtKostenstelle.CanShrink = True
        Me.txtKostenstelle.Dpi = 25.4!
        Me.txtKostenstelle.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 13.22917!)
        Me.txtKostenstelle.Multiline = True
        Me.txtKostenstelle.Name = "txtKostenstelle"
        Me.txtKostenstelle.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKostenstelle.SizeF = New System.Drawing.SizeF(79.375!, 6.614584!)
        Me.txtKostenstelle.StyleName = "Standardtext"
        Me.txtKostenstelle.Text = "[VerwKSTBeschreib]"
        '
        'txtKostenträger
        '
        Me.txtKostenträger.CanShrink = True
        Me.txtKostenträger.Dpi = 25.4!
        Me.txtKostenträger.LocationFloat = New DevExpress.Utils.PointFloat(28.575!, 3.307292!)
        Me.txtKostenträger.Multiline = True
        Me.txtKostenträger.Name = "txtKostenträger"
        Me.txtKostenträger.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.txtKostenträger.SizeF = New System.Drawing.SizeF(79.375!, 6.614583!)
        Me.txtKostenträger.StyleName = "Standardtext"
        Me.txtKostenträger.Text = "[KTR_Beschreib]"
        '
        'lblSachkonto
        '
        Me.lblSachkonto.CanShrink = True
        Me.lblSachkonto.Dpi = 25.4!
        Me.lblSachkonto.LocationFloat = New DevExpress.Utils.PointFloat(0!, 23.15104!)
        Me.lblSachkonto.Multiline = True
        Me.lblSachkonto.Name = "lblSachkonto"
        Me.lblSachkonto.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblSachkonto.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblSachkonto.StyleName = "Standardtext_bold"
        Me.lblSachkonto.Text = "Sachkonto:"
        '
        'lblKostenstelle
        '
        Me.lblKostenstelle.CanShrink = True
        Me.lblKostenstelle.Dpi = 25.4!
        Me.lblKostenstelle.LocationFloat = New DevExpress.Utils.PointFloat(0!, 13.22917!)
        Me.lblKostenstelle.Multiline = True
        Me.lblKostenstelle.Name = "lblKostenstelle"
        Me.lblKostenstelle.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKostenstelle.SizeF = New System.Drawing.SizeF(28.575!, 6.614584!)
        Me.lblKostenstelle.StyleName = "Standardtext_bold"
        Me.lblKostenstelle.Text = "Kostenstelle:"
        '
        'lblKostenträger
        '
        Me.lblKostenträger.CanShrink = True
        Me.lblKostenträger.Dpi = 25.4!
        Me.lblKostenträger.LocationFloat = New DevExpress.Utils.PointFloat(0!, 3.307292!)
        Me.lblKostenträger.Multiline = True
        Me.lblKostenträger.Name = "lblKostenträger"
        Me.lblKostenträger.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblKostenträger.SizeF = New System.Drawing.SizeF(28.575!, 6.614583!)
        Me.lblKostenträger.StyleName = "Standardtext_bold"
        Me.lblKostenträger.Text = "Kostenträger:"
        '
        'DetailReport6
        '
        Me.DetailReport6.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail7, Me.DetailReport7})
        Me.DetailReport6.Dpi = 25.4!
        Me.DetailReport6.Level = 3
        Me.DetailReport6.Name = "DetailReport6"
        '
        'Detail7
        '
        Me.Detail7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PanelAuftragsbilder})
        Me.Detail7.Dpi = 25.4!
        Me.Detail7.HeightF = 7.0!
        Me.Detail7.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail7.KeepTogetherWithDetailReports = True
        Me.Detail7.Name = "Detail7"
        '
        'PanelAuftragsbilder
        '
        Me.PanelAuftragsbilder.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.PanelAuftragsbilder.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox5, Me.lblAuftragsbilder})
        Me.PanelAuftragsbilder.Dpi = 25.4!
        Me.PanelAuftragsbilder.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.PanelAuftragsbilder.Name = "PanelAuftragsbilder"
        Me.PanelAuftragsbilder.SizeF = New System.Drawing.SizeF(161.16!, 6.5!)
        Me.PanelAuftragsbilder.StylePriority.UseBackColor = False
        '
        'XrPictureBox5
        '
        Me.XrPictureBox5.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox5.Dpi = 25.4!
        Me.XrPictureBox5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport7].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_d" & _
                    "own])" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox5.LocationFloat = New DevExpress.Utils.PointFloat(157.3953!, 2.116667!)
        Me.XrPictureBox5.Name = "XrPictureBox5"
        Me.XrPictureBox5.SizeF = New System.Drawing.SizeF(2.910431!, 2.910417!)
        Me.XrPictureBox5.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox5.StylePriority.UseBackColor = False
        '
        'lblAuftragsbilder
        '
        Me.lblAuftragsbilder.Dpi = 25.4!
        Me.lblAuftragsbilder.ForeColor = System.Drawing.Color.White
        Me.lblAuftragsbilder.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0!)
        Me.lblAuftragsbilder.Multiline = True
        Me.lblAuftragsbilder.Name = "lblAuftragsbilder"
        Me.lblAuftragsbilder.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.lblAuftragsbilder.SizeF = New System.Drawing.SizeF(27.08!, 6.5!)
        Me.lblAuftragsbilder.StyleName = "Standardtext_bold_blau"
        Me.lblAuftragsbilder.StylePriority.UseForeColor = False
        Me.lblAuftragsbilder.StylePriority.UseTextAlignment = False
        Me.lblAuftragsbilder.Text = "Unfallbilder"
        Me.lblAuftragsbilder.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DetailReport7
        '
        Me.DetailReport7.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail8})
        Me.DetailReport7.Dpi = 25.4!
        Me.DetailReport7.DrillDownControl = Me.XrPictureBox5
        Me.DetailReport7.Level = 0
        Me.DetailReport7.Name = "DetailReport7"
        '
        'Detail8
        '
        Me.Detail8.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.XrSubreport1})
        Me.Detail8.Dpi = 25.4!
        Me.Detail8.HeightF = 9.686358!
        Me.Detail8.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail8.Name = "Detail8"
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 25.4!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "IIF([ReportItems.XrSubreport1].[ReportSourceRowCount]>0, False, True)")})
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.2143119!, 1.198522!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(1, 1, 0, 0, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(57.67916!, 5.842!)
        Me.XrLabel1.Text = "Keine Bilder hinterlegt."
        Me.XrLabel1.Visible = False
        '
        'XrSubreport1
        '
        Me.XrSubreport1.Dpi = 25.4!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0.5291666!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parIDHerkunft", Nothing, "Query.AuftragsErinnID"))
        Me.XrSubreport1.ReportSource = New EvtaTix.subrptPictures()
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(161.163!, 4.783667!)
        '
        'SqlDataSource2
        '
        Me.SqlDataSource2.ConnectionName = "localhost_Cyneren2_Connection 2"
        Me.SqlDataSource2.Name = "SqlDataSource2"
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource2.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource2.ResultSchemaSerializable = resources.GetString("SqlDataSource2.ResultSchemaSerializable")
        '
        'Überschrift
        '
        Me.Überschrift.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift.ForeColor = System.Drawing.Color.Black
        Me.Überschrift.Name = "Überschrift"
        Me.Überschrift.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext_blau
        '
        Me.Standardtext_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_blau.Name = "Standardtext_blau"
        Me.Standardtext_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Überschrift_blau
        '
        Me.Überschrift_blau.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Überschrift_blau.Name = "Überschrift_blau"
        Me.Überschrift_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Zwischenüberschrift_bold_blau
        '
        Me.Zwischenüberschrift_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Zwischenüberschrift_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Zwischenüberschrift_bold_blau.Name = "Zwischenüberschrift_bold_blau"
        Me.Zwischenüberschrift_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Standardtext_rot
        '
        Me.Standardtext_rot.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_rot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Standardtext_rot.Name = "Standardtext_rot"
        Me.Standardtext_rot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'rptUnfallblatt
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageFooter, Me.GroupHeaderBand1, Me.GroupFooter1, Me.DetailReport, Me.DetailReport2, Me.DetailReport4, Me.DetailReport6})
        Me.Bookmark = "Unfall Nummer"
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource2})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource2
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.ImageResources.AddRange(New DevExpress.XtraPrinting.Drawing.ImageItem() {New DevExpress.XtraPrinting.Drawing.ImageItem("arrow_down", New DevExpress.XtraPrinting.Drawing.ImageSource(My.Resources.Resources.arrow_down_white, True)), New DevExpress.XtraPrinting.Drawing.ImageItem("arrow_up", New DevExpress.XtraPrinting.Drawing.ImageSource(My.Resources.Resources.arrow_up_white, True))})
        Me.Margins = New DevExpress.Drawing.DXMargins(23.28333!, 24.87083!, 17.19792!, 17.19792!)
        Me.PageHeightF = 297.0!
        Me.PageWidthF = 210.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 3.307292!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Überschrift, Me.Standardtext, Me.Standardtext_blau, Me.Standardtext_bold_blau, Me.Überschrift_blau, Me.Standardtext_bold, Me.Zwischenüberschrift_bold_blau, Me.Standardtext_rot})
        Me.Version = "25.1"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
