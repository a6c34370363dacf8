Partial Class rptAuftragsblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptAuftragsblatt))
        Dim Watermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand
        Me.lblFußzeile = New DevExpress.XtraReports.UI.XRLabel
        Me.lblDatum = New DevExpress.XtraReports.UI.XRPageInfo
        Me.lblSeite = New DevExpress.XtraReports.UI.XRPageInfo
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand
        Me.lblLängengrad = New DevExpress.XtraReports.UI.XRLabel
        Me.txtLängengrad = New DevExpress.XtraReports.UI.XRLabel
        Me.lblBreitengrad = New DevExpress.XtraReports.UI.XRLabel
        Me.txtBreitengrad = New DevExpress.XtraReports.UI.XRLabel
        Me.XrLine4 = New DevExpress.XtraReports.UI.XRLine
        Me.XrLine3 = New DevExpress.XtraReports.UI.XRLine
        Me.txtSachbearbeiter = New DevExpress.XtraReports.UI.XRLabel
        Me.lblSachbearbeiter = New DevExpress.XtraReports.UI.XRLabel
        Me.lblStatus = New DevExpress.XtraReports.UI.XRLabel
        Me.txtStatus = New DevExpress.XtraReports.UI.XRLabel
        Me.txtArbeit = New DevExpress.XtraReports.UI.XRLabel
        Me.txtFahrzeug = New DevExpress.XtraReports.UI.XRLabel
        Me.txtVerantwortlicher = New DevExpress.XtraReports.UI.XRLabel
        Me.txtSonstiges = New DevExpress.XtraReports.UI.XRLabel
        Me.txtOrtsbeschreibung = New DevExpress.XtraReports.UI.XRLabel
        Me.txtArbeitsort = New DevExpress.XtraReports.UI.XRLabel
        Me.lblArbeit = New DevExpress.XtraReports.UI.XRLabel
        Me.lblFahrzeug = New DevExpress.XtraReports.UI.XRLabel
        Me.lblVerantwortlicher = New DevExpress.XtraReports.UI.XRLabel
        Me.lblSonstiges = New DevExpress.XtraReports.UI.XRLabel
        Me.lblOrtsbeschreibung = New DevExpress.XtraReports.UI.XRLabel
        Me.lblArbeitsort = New DevExpress.XtraReports.UI.XRLabel
        Me.txtBeschreibung = New DevExpress.XtraReports.UI.XRLabel
        Me.lblErfasstAm = New DevExpress.XtraReports.UI.XRLabel
        Me.txtKategorie = New DevExpress.XtraReports.UI.XRLabel
        Me.lblKategorie = New DevExpress.XtraReports.UI.XRLabel
        Me.txtAuftragsart = New DevExpress.XtraReports.UI.XRLabel
        Me.lblAuftragsart = New DevExpress.XtraReports.UI.XRLabel
        Me.txtKDBestellNr = New DevExpress.XtraReports.UI.XRLabel
        Me.lblKDBestellNr = New DevExpress.XtraReports.UI.XRLabel
        Me.txtAuftragsdatum = New DevExpress.XtraReports.UI.XRLabel
        Me.lblAuftragsdatum = New DevExpress.XtraReports.UI.XRLabel
        Me.txtErfasstAm = New DevExpress.XtraReports.UI.XRLabel
        Me.txtErfasstVon = New DevExpress.XtraReports.UI.XRLabel
        Me.lblErfasstVon = New DevExpress.XtraReports.UI.XRLabel
        Me.lblBeschreibung = New DevExpress.XtraReports.UI.XRLabel
        Me.lblMWST = New DevExpress.XtraReports.UI.XRLabel
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand
        Me.Überschrift = New DevExpress.XtraReports.UI.XRControlStyle
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle
        Me.GroupFooter1 = New DevExpress.XtraReports.UI.GroupFooterBand
        Me.lblUnterschrift = New DevExpress.XtraReports.UI.XRLabel
        Me.lblErledigtAm = New DevExpress.XtraReports.UI.XRLabel
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine
        Me.txtErledigtAm = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand
        Me.XrPanel1 = New DevExpress.XtraReports.UI.XRPanel
        Me.XrPictureBox5 = New DevExpress.XtraReports.UI.XRPictureBox
        Me.lblWichtigkeit = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail2 = New DevExpress.XtraReports.UI.DetailBand
        Me.txtTermin = New DevExpress.XtraReports.UI.XRLabel
        Me.txtPrio = New DevExpress.XtraReports.UI.XRLabel
        Me.txtTerminwunsch = New DevExpress.XtraReports.UI.XRLabel
        Me.lblPrio = New DevExpress.XtraReports.UI.XRLabel
        Me.lblTermin = New DevExpress.XtraReports.UI.XRLabel
        Me.lblTerminwunsch = New DevExpress.XtraReports.UI.XRLabel
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.DetailReport2 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail3 = New DevExpress.XtraReports.UI.DetailBand
        Me.XrPanel2 = New DevExpress.XtraReports.UI.XRPanel
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox
        Me.XrLabel19 = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport3 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail4 = New DevExpress.XtraReports.UI.DetailBand
        Me.txtAnsprechpartner = New DevExpress.XtraReports.UI.XRLabel
        Me.lblAnsprechpartner = New DevExpress.XtraReports.UI.XRLabel
        Me.txtKunde = New DevExpress.XtraReports.UI.XRLabel
        Me.txtAuftragFür = New DevExpress.XtraReports.UI.XRLabel
        Me.lblKunde = New DevExpress.XtraReports.UI.XRLabel
        Me.lblAuftragFür = New DevExpress.XtraReports.UI.XRLabel
        Me.txtSollkosten = New DevExpress.XtraReports.UI.XRLabel
        Me.lblSollkosten = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport4 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail5 = New DevExpress.XtraReports.UI.DetailBand
        Me.XrPanel3 = New DevExpress.XtraReports.UI.XRPanel
        Me.XrPictureBox2 = New DevExpress.XtraReports.UI.XRPictureBox
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport5 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail6 = New DevExpress.XtraReports.UI.DetailBand
        Me.txtMWST = New DevExpress.XtraReports.UI.XRLabel
        Me.lblIstkosten = New DevExpress.XtraReports.UI.XRLabel
        Me.txtIstkosten = New DevExpress.XtraReports.UI.XRLabel
        Me.txtSachkonto = New DevExpress.XtraReports.UI.XRLabel
        Me.txtKostenstelle = New DevExpress.XtraReports.UI.XRLabel
        Me.txtKostenträger = New DevExpress.XtraReports.UI.XRLabel
        Me.lblSachkonto = New DevExpress.XtraReports.UI.XRLabel
        Me.lblKostenstelle = New DevExpress.XtraReports.UI.XRLabel
        Me.lblKostenträger = New DevExpress.XtraReports.UI.XRLabel
        Me.Standardtext_blau = New DevExpress.XtraReports.UI.XRControlStyle
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle
        Me.DetailReport6 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail7 = New DevExpress.XtraReports.UI.DetailBand
        Me.XrPanel4 = New DevExpress.XtraReports.UI.XRPanel
        Me.XrPictureBox3 = New DevExpress.XtraReports.UI.XRPictureBox
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel
        Me.DetailReport7 = New DevExpress.XtraReports.UI.DetailReportBand
        Me.Detail8 = New DevExpress.XtraReports.UI.DetailBand
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport
        Me.Überschrift_blau = New DevExpress.XtraReports.UI.XRControlStyle
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle
        Me.Zwischenüberschrift_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle
        Me.Standardtext_rot = New DevExpress.XtraReports.UI.XRControlStyle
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
        Me.lblFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblFußzeile.SizeF = New System.Drawing.SizeF(111.4396!, 5.841999!)
        Me.lblFußzeile.StylePriority.UseFont = False
        Me.lblFußzeile.StylePriority.UseTextAlignment = False
        Me.lblFußzeile.Text = "DINOB | Auftrag Nr. [AuftragsErinnID]"
        Me.lblFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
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
        Me.lblSeite.SizeF = New System.Drawing.SizeF(25.58517!, 5.8!)
        Me.lblSeite.StylePriority.UseFont = False
        Me.lblSeite.StylePriority.UseTextAlignment = False
        Me.lblSeite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeite.TextFormatString = "Seite {0} von {1}"
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblÜberschrift})
        Me.GroupHeaderBand1.Dpi = 25.4!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("AuftragsErinnID", DevExpress.XtraReports.UI.XRColumnSortOrder.Descending)})
        Me.GroupHeaderBand1.HeightF = 9.921875!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBand
        '
        'lblÜberschrift
        '
        Me.lblÜberschrift.Dpi = 25.4!
        Me.lblÜberschrift.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Bookmark", "[AuftragsErinnID]")})
        Me.lblÜberschrift.LocationFloat = New DevExpress.Utils.PointFloat(0.2143125!, 0.0!)
        Me.lblÜberschrift.Multiline = True
        Me.lblÜberschrift.Name = "lblÜberschrift"
        Me.lblÜberschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblÜberschrift.SizeF = New System.Drawing.SizeF(79.375!, 6.614583!)
        Me.lblÜberschrift.StyleName = "Überschrift_blau"
        Me.lblÜberschrift.Text = "Auftrag Nr. [AuftragsErinnID]"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblLängengrad, Me.txtLängengrad, Me.lblBreitengrad, Me.txtBreitengrad, Me.XrLine4, Me.XrLine3, Me.txtSachbearbeiter, Me.lblSachbearbeiter, Me.lblStatus, Me.txtStatus, Me.txtArbeit, Me.txtFahrzeug, Me.txtVerantwortlicher, Me.txtSonstiges, Me.txtOrtsbeschreibung, Me.txtArbeitsort, Me.lblArbeit, Me.lblFahrzeug, Me.lblVerantwortlicher, Me.lblSonstiges, Me.lblOrtsbeschreibung, Me.lblArbeitsort, Me.txtBeschreibung, Me.lblErfasstAm, Me.txtKategorie, Me.lblKategorie, Me.txtAuftragsart, Me.lblAuftragsart, Me.txtKDBestellNr, Me.lblKDBestellNr, Me.txtAuftragsdatum, Me.lblAuftragsdatum, Me.txtErfasstAm, Me.txtErfasstVon, Me.lblErfasstVon, Me.lblBeschreibung})
        Me.Detail.Dpi = 25.4!
        Me.Detail.HeightF = 105.5687!
        Me.Detail.HierarchyPrintOptions.Indent = 5.291667!
        Me.Detail.Name = "Detail"
        '
        'lblLängengrad
        '
        Me.lblLängengrad.CanShrink = True
        Me.lblLängengrad.Dpi = 25.4!
        Me.lblLängengrad.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 72.76041!)
        Me.lblLängengrad.Multiline = True
        Me.lblLängengrad.Name = "lblLängengrad"
        Me.lblLängengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblLängengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.lblLängengrad.SizeF = New System.Drawing.SizeF(28.31042!, 0.5291672!)
        Me.lblLängengrad.StyleName = "Standardtext_bold"
        Me.lblLängengrad.Text = "Längengrad:"
        Me.lblLängengrad.Visible = False
        '
        'txtLängengrad
        '
        Me.txtLängengrad.CanShrink = True
        Me.txtLängengrad.Dpi = 25.4!
        Me.txtLängengrad.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "ToDecimal([Y]) / ToDecimal(6000000)")})
        Me.txtLängengrad.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 72.76041!)
        Me.txtLängengrad.Multiline = True
        Me.txtLängengrad.Name = "txtLängengrad"
        Me.txtLängengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtLängengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.txtLängengrad.SizeF = New System.Drawing.SizeF(49.47708!, 0.5291672!)
        Me.txtLängengrad.StyleName = "Standardtext"
        Me.txtLängengrad.TextFormatString = "{0:#.#######}"
        Me.txtLängengrad.Visible = False
        '
        'lblBreitengrad
        '
        Me.lblBreitengrad.CanShrink = True
        Me.lblBreitengrad.Dpi = 25.4!
        Me.lblBreitengrad.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 72.76041!)
        Me.lblBreitengrad.Multiline = True
        Me.lblBreitengrad.Name = "lblBreitengrad"
        Me.lblBreitengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblBreitengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.lblBreitengrad.SizeF = New System.Drawing.SizeF(28.31042!, 0.5291672!)
        Me.lblBreitengrad.StyleName = "Standardtext_bold"
        Me.lblBreitengrad.Text = "Breitengrad:"
        Me.lblBreitengrad.Visible = False
        '
        'txtBreitengrad
        '
        Me.txtBreitengrad.CanShrink = True
        Me.txtBreitengrad.Dpi = 25.4!
        Me.txtBreitengrad.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "ToDecimal([X]) / ToDecimal(6000000)")})
        Me.txtBreitengrad.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 72.76041!)
        Me.txtBreitengrad.Multiline = True
        Me.txtBreitengrad.Name = "txtBreitengrad"
        Me.txtBreitengrad.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtBreitengrad.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.txtBreitengrad.SizeF = New System.Drawing.SizeF(49.47708!, 0.5291672!)
        Me.txtBreitengrad.StyleName = "Standardtext"
        Me.txtBreitengrad.TextFormatString = "{0:#.#######}"
        Me.txtBreitengrad.Visible = False
        '
        'XrLine4
        '
        Me.XrLine4.Dpi = 25.4!
        Me.XrLine4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 9.921875!)
        Me.XrLine4.Name = "XrLine4"
        Me.XrLine4.SizeF = New System.Drawing.SizeF(161.925!, 0.5291666!)
        Me.XrLine4.StylePriority.UseForeColor = False
        '
        'XrLine3
        '
        Me.XrLine3.Dpi = 25.4!
        Me.XrLine3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.XrLine3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 52.91666!)
        Me.XrLine3.Name = "XrLine3"
        Me.XrLine3.SizeF = New System.Drawing.SizeF(161.925!, 0.5291672!)
        Me.XrLine3.StylePriority.UseForeColor = False
        '
        'txtSachbearbeiter
        '
        Me.txtSachbearbeiter.CanShrink = True
        Me.txtSachbearbeiter.Dpi = 25.4!
        Me.txtSachbearbeiter.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 42.99479!)
        Me.txtSachbearbeiter.Multiline = True
        Me.txtSachbearbeiter.Name = "txtSachbearbeiter"
        Me.txtSachbearbeiter.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtSachbearbeiter.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtSachbearbeiter.StyleName = "Standardtext"
        Me.txtSachbearbeiter.Text = "[SachbAnrede] [SachbName]"
        '
        'lblSachbearbeiter
        '
        Me.lblSachbearbeiter.CanShrink = True
        Me.lblSachbearbeiter.Dpi = 25.4!
        Me.lblSachbearbeiter.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 42.99479!)
        Me.lblSachbearbeiter.Multiline = True
        Me.lblSachbearbeiter.Name = "lblSachbearbeiter"
        Me.lblSachbearbeiter.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblSachbearbeiter.SizeF = New System.Drawing.SizeF(28.31042!, 6.614586!)
        Me.lblSachbearbeiter.StyleName = "Standardtext_bold"
        Me.lblSachbearbeiter.Text = "Sachbearbeiter:"
        '
        'lblStatus
        '
        Me.lblStatus.CanShrink = True
        Me.lblStatus.Dpi = 25.4!
        Me.lblStatus.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 42.99479!)
        Me.lblStatus.Multiline = True
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblStatus.SizeF = New System.Drawing.SizeF(28.31042!, 6.614586!)
        Me.lblStatus.StyleName = "Standardtext_bold"
        Me.lblStatus.Text = "Status:"
        '
        'txtStatus
        '
        Me.txtStatus.CanShrink = True
        Me.txtStatus.Dpi = 25.4!
        Me.txtStatus.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftragsstatus]")})
        Me.txtStatus.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 42.99479!)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtStatus.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtStatus.StyleName = "Standardtext"
        Me.txtStatus.Text = "txtStatus"
        '
        'txtArbeit
        '
        Me.txtArbeit.CanShrink = True
        Me.txtArbeit.Dpi = 25.4!
        Me.txtArbeit.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 56.22396!)
        Me.txtArbeit.Multiline = True
        Me.txtArbeit.Name = "txtArbeit"
        Me.txtArbeit.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtArbeit.SizeF = New System.Drawing.SizeF(95.91145!, 6.614582!)
        Me.txtArbeit.StyleName = "Standardtext"
        Me.txtArbeit.Text = "[ProbNr] [Tätigkeit]"
        '
        'txtFahrzeug
        '
        Me.txtFahrzeug.CanShrink = True
        Me.txtFahrzeug.Dpi = 25.4!
        Me.txtFahrzeug.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BuchGerät]")})
        Me.txtFahrzeug.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 96.30833!)
        Me.txtFahrzeug.Multiline = True
        Me.txtFahrzeug.Name = "txtFahrzeug"
        Me.txtFahrzeug.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtFahrzeug.SizeF = New System.Drawing.SizeF(49.47708!, 6.614578!)
        Me.txtFahrzeug.StyleName = "Standardtext"
        Me.txtFahrzeug.Text = "txtFahrzeug"
        '
        'txtVerantwortlicher
        '
        Me.txtVerantwortlicher.CanShrink = True
        Me.txtVerantwortlicher.Dpi = 25.4!
        Me.txtVerantwortlicher.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Ausführer]")})
        Me.txtVerantwortlicher.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 96.30833!)
        Me.txtVerantwortlicher.Multiline = True
        Me.txtVerantwortlicher.Name = "txtVerantwortlicher"
        Me.txtVerantwortlicher.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtVerantwortlicher.SizeF = New System.Drawing.SizeF(49.47708!, 6.614578!)
        Me.txtVerantwortlicher.StyleName = "Standardtext"
        Me.txtVerantwortlicher.Text = "txtVerantwortlicher"
        '
        'txtSonstiges
        '
        Me.txtSonstiges.CanShrink = True
        Me.txtSonstiges.Dpi = 25.4!
        Me.txtSonstiges.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sonstiges]")})
        Me.txtSonstiges.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 86.38646!)
        Me.txtSonstiges.Multiline = True
        Me.txtSonstiges.Name = "txtSonstiges"
        Me.txtSonstiges.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtSonstiges.SizeF = New System.Drawing.SizeF(132.2917!, 6.614578!)
        Me.txtSonstiges.StyleName = "Standardtext"
        Me.txtSonstiges.StylePriority.UseTextAlignment = False
        Me.txtSonstiges.Text = "txtSonstiges"
        Me.txtSonstiges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'txtOrtsbeschreibung
        '
        Me.txtOrtsbeschreibung.CanShrink = True
        Me.txtOrtsbeschreibung.Dpi = 25.4!
        Me.txtOrtsbeschreibung.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Ortsbeschr]")})
        Me.txtOrtsbeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 76.46458!)
        Me.txtOrtsbeschreibung.Multiline = True
        Me.txtOrtsbeschreibung.Name = "txtOrtsbeschreibung"
        Me.txtOrtsbeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtOrtsbeschreibung.SizeF = New System.Drawing.SizeF(129.3458!, 6.614578!)
        Me.txtOrtsbeschreibung.StyleName = "Standardtext"
        Me.txtOrtsbeschreibung.StylePriority.UseTextAlignment = False
        Me.txtOrtsbeschreibung.Text = "txtOrtsbeschreibung"
        Me.txtOrtsbeschreibung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'txtArbeitsort
        '
        Me.txtArbeitsort.CanShrink = True
        Me.txtArbeitsort.Dpi = 25.4!
        Me.txtArbeitsort.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Abschnitt]")})
        Me.txtArbeitsort.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 66.14584!)
        Me.txtArbeitsort.Multiline = True
        Me.txtArbeitsort.Name = "txtArbeitsort"
        Me.txtArbeitsort.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtArbeitsort.SizeF = New System.Drawing.SizeF(132.2917!, 6.614578!)
        Me.txtArbeitsort.StyleName = "Standardtext"
        Me.txtArbeitsort.Text = "txtArbeitsort"
        '
        'lblArbeit
        '
        Me.lblArbeit.CanShrink = True
        Me.lblArbeit.Dpi = 25.4!
        Me.lblArbeit.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 56.22396!)
        Me.lblArbeit.Multiline = True
        Me.lblArbeit.Name = "lblArbeit"
        Me.lblArbeit.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblArbeit.SizeF = New System.Drawing.SizeF(28.31042!, 6.614582!)
        Me.lblArbeit.StyleName = "Standardtext_bold"
        Me.lblArbeit.Text = "Arbeit:"
        '
        'lblFahrzeug
        '
        Me.lblFahrzeug.CanShrink = True
        Me.lblFahrzeug.Dpi = 25.4!
        Me.lblFahrzeug.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 96.30833!)
        Me.lblFahrzeug.Multiline = True
        Me.lblFahrzeug.Name = "lblFahrzeug"
        Me.lblFahrzeug.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblFahrzeug.SizeF = New System.Drawing.SizeF(28.31042!, 6.614578!)
        Me.lblFahrzeug.StyleName = "Standardtext_bold"
        Me.lblFahrzeug.Text = "Fahrzeug:"
        '
        'lblVerantwortlicher
        '
        Me.lblVerantwortlicher.CanShrink = True
        Me.lblVerantwortlicher.Dpi = 25.4!
        Me.lblVerantwortlicher.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 96.30833!)
        Me.lblVerantwortlicher.Multiline = True
        Me.lblVerantwortlicher.Name = "lblVerantwortlicher"
        Me.lblVerantwortlicher.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblVerantwortlicher.SizeF = New System.Drawing.SizeF(28.31042!, 6.614578!)
        Me.lblVerantwortlicher.StyleName = "Standardtext_bold"
        Me.lblVerantwortlicher.Text = "Verantwortlicher:"
        '
        'lblSonstiges
        '
        Me.lblSonstiges.AutoWidth = True
        Me.lblSonstiges.CanShrink = True
        Me.lblSonstiges.Dpi = 25.4!
        Me.lblSonstiges.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 86.38646!)
        Me.lblSonstiges.Multiline = True
        Me.lblSonstiges.Name = "lblSonstiges"
        Me.lblSonstiges.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblSonstiges.SizeF = New System.Drawing.SizeF(28.31042!, 6.614578!)
        Me.lblSonstiges.StyleName = "Standardtext_bold"
        Me.lblSonstiges.Text = "Sonstiges:"
        '
        'lblOrtsbeschreibung
        '
        Me.lblOrtsbeschreibung.AutoWidth = True
        Me.lblOrtsbeschreibung.CanShrink = True
        Me.lblOrtsbeschreibung.Dpi = 25.4!
        Me.lblOrtsbeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 76.46458!)
        Me.lblOrtsbeschreibung.Multiline = True
        Me.lblOrtsbeschreibung.Name = "lblOrtsbeschreibung"
        Me.lblOrtsbeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblOrtsbeschreibung.SizeF = New System.Drawing.SizeF(28.31042!, 6.614578!)
        Me.lblOrtsbeschreibung.StyleName = "Standardtext_bold"
        Me.lblOrtsbeschreibung.Text = "Ortsbezeichnung:"
        '
        'lblArbeitsort
        '
        Me.lblArbeitsort.CanShrink = True
        Me.lblArbeitsort.Dpi = 25.4!
        Me.lblArbeitsort.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 66.14584!)
        Me.lblArbeitsort.Multiline = True
        Me.lblArbeitsort.Name = "lblArbeitsort"
        Me.lblArbeitsort.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblArbeitsort.SizeF = New System.Drawing.SizeF(28.31042!, 6.614578!)
        Me.lblArbeitsort.StyleName = "Standardtext_bold"
        Me.lblArbeitsort.Text = "Arbeitsort:"
        '
        'txtBeschreibung
        '
        Me.txtBeschreibung.AutoWidth = True
        Me.txtBeschreibung.CanShrink = True
        Me.txtBeschreibung.Dpi = 25.4!
        Me.txtBeschreibung.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftragstext]")})
        Me.txtBeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 0.0!)
        Me.txtBeschreibung.Multiline = True
        Me.txtBeschreibung.Name = "txtBeschreibung"
        Me.txtBeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtBeschreibung.SizeF = New System.Drawing.SizeF(132.2917!, 6.614583!)
        Me.txtBeschreibung.StyleName = "Standardtext"
        Me.txtBeschreibung.StylePriority.UseTextAlignment = False
        Me.txtBeschreibung.Text = "txtBeschreibung"
        Me.txtBeschreibung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleJustify
        '
        'lblErfasstAm
        '
        Me.lblErfasstAm.CanShrink = True
        Me.lblErfasstAm.Dpi = 25.4!
        Me.lblErfasstAm.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 13.22917!)
        Me.lblErfasstAm.Multiline = True
        Me.lblErfasstAm.Name = "lblErfasstAm"
        Me.lblErfasstAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblErfasstAm.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblErfasstAm.StyleName = "Standardtext_bold"
        Me.lblErfasstAm.Text = "Erfasst am:"
        '
        'txtKategorie
        '
        Me.txtKategorie.CanShrink = True
        Me.txtKategorie.Dpi = 25.4!
        Me.txtKategorie.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftrKategorie]")})
        Me.txtKategorie.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 33.07292!)
        Me.txtKategorie.Multiline = True
        Me.txtKategorie.Name = "txtKategorie"
        Me.txtKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtKategorie.SizeF = New System.Drawing.SizeF(49.47708!, 6.614582!)
        Me.txtKategorie.StyleName = "Standardtext"
        Me.txtKategorie.Text = "txtKategorie"
        '
        'lblKategorie
        '
        Me.lblKategorie.CanShrink = True
        Me.lblKategorie.Dpi = 25.4!
        Me.lblKategorie.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 33.07292!)
        Me.lblKategorie.Multiline = True
        Me.lblKategorie.Name = "lblKategorie"
        Me.lblKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblKategorie.SizeF = New System.Drawing.SizeF(28.31042!, 6.614582!)
        Me.lblKategorie.StyleName = "Standardtext_bold"
        Me.lblKategorie.Text = "Kategorie:"
        '
        'txtAuftragsart
        '
        Me.txtAuftragsart.CanShrink = True
        Me.txtAuftragsart.Dpi = 25.4!
        Me.txtAuftragsart.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Auftragsart]")})
        Me.txtAuftragsart.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 33.07292!)
        Me.txtAuftragsart.Multiline = True
        Me.txtAuftragsart.Name = "txtAuftragsart"
        Me.txtAuftragsart.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtAuftragsart.SizeF = New System.Drawing.SizeF(49.47708!, 6.614582!)
        Me.txtAuftragsart.StyleName = "Standardtext"
        Me.txtAuftragsart.Text = "txtAuftragsart"
        Me.txtAuftragsart.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'lblAuftragsart
        '
        Me.lblAuftragsart.CanShrink = True
        Me.lblAuftragsart.Dpi = 25.4!
        Me.lblAuftragsart.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 33.07292!)
        Me.lblAuftragsart.Multiline = True
        Me.lblAuftragsart.Name = "lblAuftragsart"
        Me.lblAuftragsart.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblAuftragsart.SizeF = New System.Drawing.SizeF(28.31042!, 6.614582!)
        Me.lblAuftragsart.StyleName = "Standardtext_bold"
        Me.lblAuftragsart.Text = "Auftragsart:"
        '
        'txtKDBestellNr
        '
        Me.txtKDBestellNr.CanShrink = True
        Me.txtKDBestellNr.Dpi = 25.4!
        Me.txtKDBestellNr.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FreiAuftNr]")})
        Me.txtKDBestellNr.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 23.15105!)
        Me.txtKDBestellNr.Multiline = True
        Me.txtKDBestellNr.Name = "txtKDBestellNr"
        Me.txtKDBestellNr.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtKDBestellNr.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtKDBestellNr.StyleName = "Standardtext"
        Me.txtKDBestellNr.Text = "txtKDBestellNr"
        '
        'lblKDBestellNr
        '
        Me.lblKDBestellNr.CanShrink = True
        Me.lblKDBestellNr.Dpi = 25.4!
        Me.lblKDBestellNr.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 23.15104!)
        Me.lblKDBestellNr.Multiline = True
        Me.lblKDBestellNr.Name = "lblKDBestellNr"
        Me.lblKDBestellNr.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblKDBestellNr.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblKDBestellNr.StyleName = "Standardtext_bold"
        Me.lblKDBestellNr.Text = "KD-Bestell-Nr.:"
        '
        'txtAuftragsdatum
        '
        Me.txtAuftragsdatum.CanShrink = True
        Me.txtAuftragsdatum.Dpi = 25.4!
        Me.txtAuftragsdatum.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftragsDatum]")})
        Me.txtAuftragsdatum.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 23.15104!)
        Me.txtAuftragsdatum.Multiline = True
        Me.txtAuftragsdatum.Name = "txtAuftragsdatum"
        Me.txtAuftragsdatum.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtAuftragsdatum.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtAuftragsdatum.StyleName = "Standardtext"
        Me.txtAuftragsdatum.Text = "txtAuftragsdatum"
        '
        'lblAuftragsdatum
        '
        Me.lblAuftragsdatum.CanShrink = True
        Me.lblAuftragsdatum.Dpi = 25.4!
        Me.lblAuftragsdatum.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 23.15104!)
        Me.lblAuftragsdatum.Multiline = True
        Me.lblAuftragsdatum.Name = "lblAuftragsdatum"
        Me.lblAuftragsdatum.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblAuftragsdatum.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblAuftragsdatum.StyleName = "Standardtext_bold"
        Me.lblAuftragsdatum.Text = "Auftragsdatum:"
        '
        'txtErfasstAm
        '
        Me.txtErfasstAm.CanShrink = True
        Me.txtErfasstAm.Dpi = 25.4!
        Me.txtErfasstAm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[MerkDatum]")})
        Me.txtErfasstAm.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 13.22917!)
        Me.txtErfasstAm.Multiline = True
        Me.txtErfasstAm.Name = "txtErfasstAm"
        Me.txtErfasstAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtErfasstAm.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtErfasstAm.StyleName = "Standardtext"
        Me.txtErfasstAm.Text = "txtErfasstAm"
        Me.txtErfasstAm.TextFormatString = "{0:d}"
        '
        'txtErfasstVon
        '
        Me.txtErfasstVon.CanShrink = True
        Me.txtErfasstVon.Dpi = 25.4!
        Me.txtErfasstVon.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErstelltName]")})
        Me.txtErfasstVon.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 13.22917!)
        Me.txtErfasstVon.Multiline = True
        Me.txtErfasstVon.Name = "txtErfasstVon"
        Me.txtErfasstVon.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtErfasstVon.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtErfasstVon.StyleName = "Standardtext"
        Me.txtErfasstVon.Text = "txtErfasstVon"
        '
        'lblErfasstVon
        '
        Me.lblErfasstVon.CanShrink = True
        Me.lblErfasstVon.Dpi = 25.4!
        Me.lblErfasstVon.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 13.22917!)
        Me.lblErfasstVon.Multiline = True
        Me.lblErfasstVon.Name = "lblErfasstVon"
        Me.lblErfasstVon.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblErfasstVon.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblErfasstVon.StyleName = "Standardtext_bold"
        Me.lblErfasstVon.Text = "Erfasst von:"
        '
        'lblBeschreibung
        '
        Me.lblBeschreibung.AnchorVertical = DevExpress.XtraReports.UI.VerticalAnchorStyles.Top
        Me.lblBeschreibung.AutoWidth = True
        Me.lblBeschreibung.CanShrink = True
        Me.lblBeschreibung.Dpi = 25.4!
        Me.lblBeschreibung.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblBeschreibung.Multiline = True
        Me.lblBeschreibung.Name = "lblBeschreibung"
        Me.lblBeschreibung.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblBeschreibung.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblBeschreibung.StyleName = "Standardtext_bold"
        Me.lblBeschreibung.StylePriority.UseTextAlignment = False
        Me.lblBeschreibung.Text = "Beschreibung:"
        Me.lblBeschreibung.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'lblMWST
        '
        Me.lblMWST.CanShrink = True
        Me.lblMWST.Dpi = 25.4!
        Me.lblMWST.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 33.07292!)
        Me.lblMWST.Multiline = True
        Me.lblMWST.Name = "lblMWST"
        Me.lblMWST.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblMWST.SizeF = New System.Drawing.SizeF(28.31042!, 6.614582!)
        Me.lblMWST.StyleName = "Standardtext_bold"
        Me.lblMWST.Text = "MwSt:"
        '
        'ReportHeader
        '
        Me.ReportHeader.Dpi = 25.4!
        Me.ReportHeader.HeightF = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.StyleName = "Standardtext"
        '
        'PageFooter
        '
        Me.PageFooter.Dpi = 25.4!
        Me.PageFooter.HeightF = 6.085417!
        Me.PageFooter.Name = "PageFooter"
        '
        'Überschrift
        '
        Me.Überschrift.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift.ForeColor = System.Drawing.Color.Black
        Me.Überschrift.Name = "Überschrift"
        Me.Überschrift.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblUnterschrift, Me.lblErledigtAm, Me.XrLine2, Me.XrLine1, Me.txtErledigtAm})
        Me.GroupFooter1.Dpi = 25.4!
        Me.GroupFooter1.HeightF = 31.45634!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'lblUnterschrift
        '
        Me.lblUnterschrift.Dpi = 25.4!
        Me.lblUnterschrift.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 22.19593!)
        Me.lblUnterschrift.Multiline = True
        Me.lblUnterschrift.Name = "lblUnterschrift"
        Me.lblUnterschrift.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblUnterschrift.SizeF = New System.Drawing.SizeF(26.45834!, 6.614582!)
        Me.lblUnterschrift.StyleName = "Standardtext"
        Me.lblUnterschrift.Text = "Erledigt von"
        '
        'lblErledigtAm
        '
        Me.lblErledigtAm.Dpi = 25.4!
        Me.lblErledigtAm.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 22.19593!)
        Me.lblErledigtAm.Multiline = True
        Me.lblErledigtAm.Name = "lblErledigtAm"
        Me.lblErledigtAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblErledigtAm.SizeF = New System.Drawing.SizeF(25.4!, 6.614582!)
        Me.lblErledigtAm.StyleName = "Standardtext"
        Me.lblErledigtAm.Text = "Erledigt am"
        '
        'XrLine2
        '
        Me.XrLine2.Dpi = 25.4!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 21.66677!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(66.14584!, 0.5291672!)
        '
        'XrLine1
        '
        Me.XrLine1.Dpi = 25.4!
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 21.66677!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(66.14583!, 0.5291672!)
        '
        'txtErledigtAm
        '
        Me.txtErledigtAm.Dpi = 25.4!
        Me.txtErledigtAm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErledigtAm]")})
        Me.txtErledigtAm.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 15.05218!)
        Me.txtErledigtAm.Multiline = True
        Me.txtErledigtAm.Name = "txtErledigtAm"
        Me.txtErledigtAm.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtErledigtAm.SizeF = New System.Drawing.SizeF(25.4!, 6.614582!)
        Me.txtErledigtAm.StyleName = "Standardtext"
        Me.txtErledigtAm.Text = "txtErledigtAm"
        Me.txtErledigtAm.TextFormatString = "{0:d}"
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail1, Me.DetailReport1})
        Me.DetailReport.DataSource = Me.SqlDataSource1
        Me.DetailReport.Dpi = 25.4!
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel1})
        Me.Detail1.Dpi = 25.4!
        Me.Detail1.HeightF = 7.0!
        Me.Detail1.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail1.KeepTogetherWithDetailReports = True
        Me.Detail1.Name = "Detail1"
        '
        'XrPanel1
        '
        Me.XrPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox5, Me.lblWichtigkeit})
        Me.XrPanel1.Dpi = 25.4!
        Me.XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel1.Name = "XrPanel1"
        Me.XrPanel1.SizeF = New System.Drawing.SizeF(161.93!, 6.5!)
        Me.XrPanel1.StylePriority.UseBackColor = False
        '
        'XrPictureBox5
        '
        Me.XrPictureBox5.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox5.Dpi = 25.4!
        Me.XrPictureBox5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport1].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_down])" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox5.LocationFloat = New DevExpress.Utils.PointFloat(157.3479!, 2.116667!)
        Me.XrPictureBox5.Name = "XrPictureBox5"
        Me.XrPictureBox5.SizeF = New System.Drawing.SizeF(2.910416!, 2.910417!)
        Me.XrPictureBox5.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox5.StylePriority.UseBackColor = False
        '
        'lblWichtigkeit
        '
        Me.lblWichtigkeit.Dpi = 25.4!
        Me.lblWichtigkeit.ForeColor = System.Drawing.Color.White
        Me.lblWichtigkeit.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0.0!)
        Me.lblWichtigkeit.Multiline = True
        Me.lblWichtigkeit.Name = "lblWichtigkeit"
        Me.lblWichtigkeit.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblWichtigkeit.SizeF = New System.Drawing.SizeF(27.08!, 6.5!)
        Me.lblWichtigkeit.StyleName = "Standardtext_bold_blau"
        Me.lblWichtigkeit.StylePriority.UseForeColor = False
        Me.lblWichtigkeit.StylePriority.UsePadding = False
        Me.lblWichtigkeit.StylePriority.UseTextAlignment = False
        Me.lblWichtigkeit.Text = "Wichtigkeit"
        Me.lblWichtigkeit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReport1
        '
        Me.DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail2})
        Me.DetailReport1.DataMember = "Query"
        Me.DetailReport1.DataSource = Me.SqlDataSource1
        Me.DetailReport1.Dpi = 25.4!
        Me.DetailReport1.DrillDownControl = Me.XrPictureBox5
        Me.DetailReport1.Level = 0
        Me.DetailReport1.Name = "DetailReport1"
        '
        'Detail2
        '
        Me.Detail2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.txtTermin, Me.txtPrio, Me.txtTerminwunsch, Me.lblPrio, Me.lblTermin, Me.lblTerminwunsch})
        Me.Detail2.Dpi = 25.4!
        Me.Detail2.HeightF = 23.15104!
        Me.Detail2.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail2.Name = "Detail2"
        '
        'txtTermin
        '
        Me.txtTermin.CanShrink = True
        Me.txtTermin.Dpi = 25.4!
        Me.txtTermin.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ErledigungsTermin]")})
        Me.txtTermin.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 13.22917!)
        Me.txtTermin.Multiline = True
        Me.txtTermin.Name = "txtTermin"
        Me.txtTermin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtTermin.SizeF = New System.Drawing.SizeF(49.47708!, 6.614584!)
        Me.txtTermin.StyleName = "Standardtext"
        Me.txtTermin.Text = "txtTermin"
        Me.txtTermin.TextFormatString = "{0:d}"
        '
        'txtPrio
        '
        Me.txtPrio.CanShrink = True
        Me.txtPrio.Dpi = 25.4!
        Me.txtPrio.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PrioText]")})
        Me.txtPrio.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 3.307292!)
        Me.txtPrio.Multiline = True
        Me.txtPrio.Name = "txtPrio"
        Me.txtPrio.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtPrio.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
        Me.txtPrio.StyleName = "Standardtext"
        Me.txtPrio.Text = "txtPrio"
        '
        'txtTerminwunsch
        '
        Me.txtTerminwunsch.CanShrink = True
        Me.txtTerminwunsch.Dpi = 25.4!
        Me.txtTerminwunsch.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BuchPers]")})
        Me.txtTerminwunsch.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 3.307292!)
        Me.txtTerminwunsch.Multiline = True
        Me.txtTerminwunsch.Name = "txtTerminwunsch"
        Me.txtTerminwunsch.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtTerminwunsch.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
        Me.txtTerminwunsch.StyleName = "Standardtext"
        Me.txtTerminwunsch.Text = "txtTerminwunsch"
        '
        'lblPrio
        '
        Me.lblPrio.CanShrink = True
        Me.lblPrio.Dpi = 25.4!
        Me.lblPrio.LocationFloat = New DevExpress.Utils.PointFloat(82.68229!, 3.307292!)
        Me.lblPrio.Multiline = True
        Me.lblPrio.Name = "lblPrio"
        Me.lblPrio.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblPrio.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblPrio.StyleName = "Standardtext_bold"
        Me.lblPrio.Text = "Priorität:"
        '
        'lblTermin
        '
        Me.lblTermin.CanShrink = True
        Me.lblTermin.Dpi = 25.4!
        Me.lblTermin.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 13.22917!)
        Me.lblTermin.Multiline = True
        Me.lblTermin.Name = "lblTermin"
        Me.lblTermin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblTermin.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblTermin.StyleName = "Standardtext_bold"
        Me.lblTermin.Text = "Termin:"
        '
        'lblTerminwunsch
        '
        Me.lblTerminwunsch.CanShrink = True
        Me.lblTerminwunsch.Dpi = 25.4!
        Me.lblTerminwunsch.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 3.307292!)
        Me.lblTerminwunsch.Multiline = True
        Me.lblTerminwunsch.Name = "lblTerminwunsch"
        Me.lblTerminwunsch.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblTerminwunsch.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblTerminwunsch.StyleName = "Standardtext_bold"
        Me.lblTerminwunsch.Text = "Terminwunsch:"
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'DetailReport2
        '
        Me.DetailReport2.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail3, Me.DetailReport3})
        Me.DetailReport2.DataSource = Me.SqlDataSource1
        Me.DetailReport2.Dpi = 25.4!
        Me.DetailReport2.Level = 1
        Me.DetailReport2.Name = "DetailReport2"
        '
        'Detail3
        '
        Me.Detail3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel2})
        Me.Detail3.Dpi = 25.4!
        Me.Detail3.HeightF = 7.0!
        Me.Detail3.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail3.KeepTogetherWithDetailReports = True
        Me.Detail3.Name = "Detail3"
        '
        'XrPanel2
        '
        Me.XrPanel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox1, Me.XrLabel19})
        Me.XrPanel2.Dpi = 25.4!
        Me.XrPanel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel2.Name = "XrPanel2"
        Me.XrPanel2.SizeF = New System.Drawing.SizeF(161.93!, 6.5!)
        Me.XrPanel2.StylePriority.UseBackColor = False
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox1.Dpi = 25.4!
        Me.XrPictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport3].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_down])" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(157.3479!, 2.116667!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(2.910416!, 2.910417!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox1.StylePriority.UseBackColor = False
        '
        'XrLabel19
        '
        Me.XrLabel19.Dpi = 25.4!
        Me.XrLabel19.ForeColor = System.Drawing.Color.White
        Me.XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0.0!)
        Me.XrLabel19.Multiline = True
        Me.XrLabel19.Name = "XrLabel19"
        Me.XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel19.SizeF = New System.Drawing.SizeF(36.9!, 6.5!)
        Me.XrLabel19.StyleName = "Standardtext_bold_blau"
        Me.XrLabel19.StylePriority.UseForeColor = False
        Me.XrLabel19.StylePriority.UseTextAlignment = False
        Me.XrLabel19.Text = "Kundeninformationen"
        Me.XrLabel19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReport3
        '
        Me.DetailReport3.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail4})
        Me.DetailReport3.DataMember = "Query"
        Me.DetailReport3.DataSource = Me.SqlDataSource1
        Me.DetailReport3.Dpi = 25.4!
        Me.DetailReport3.DrillDownControl = Me.XrPictureBox1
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
        Me.txtAnsprechpartner.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 13.22917!)
        Me.txtAnsprechpartner.Multiline = True
        Me.txtAnsprechpartner.Name = "txtAnsprechpartner"
        Me.txtAnsprechpartner.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtAnsprechpartner.SizeF = New System.Drawing.SizeF(52.91666!, 6.614584!)
        Me.txtAnsprechpartner.StyleName = "Standardtext"
        Me.txtAnsprechpartner.Text = "[AnsprechAnrede] [AnsprechPartner]"
        '
        'lblAnsprechpartner
        '
        Me.lblAnsprechpartner.CanShrink = True
        Me.lblAnsprechpartner.Dpi = 25.4!
        Me.lblAnsprechpartner.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 13.22917!)
        Me.lblAnsprechpartner.Multiline = True
        Me.lblAnsprechpartner.Name = "lblAnsprechpartner"
        Me.lblAnsprechpartner.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblAnsprechpartner.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblAnsprechpartner.StyleName = "Standardtext_bold"
        Me.lblAnsprechpartner.Text = "Ansprechpartner:"
        '
        'txtKunde
        '
        Me.txtKunde.CanShrink = True
        Me.txtKunde.Dpi = 25.4!
        Me.txtKunde.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KundeKomplettName]")})
        Me.txtKunde.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 3.307292!)
        Me.txtKunde.Multiline = True
        Me.txtKunde.Name = "txtKunde"
        Me.txtKunde.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtKunde.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
        Me.txtKunde.StyleName = "Standardtext"
        Me.txtKunde.Text = "txtKunde"
        '
        'txtAuftragFür
        '
        Me.txtAuftragFür.CanShrink = True
        Me.txtAuftragFür.Dpi = 25.4!
        Me.txtAuftragFür.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AuftragFuer]")})
        Me.txtAuftragFür.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 3.307292!)
        Me.txtAuftragFür.Multiline = True
        Me.txtAuftragFür.Name = "txtAuftragFür"
        Me.txtAuftragFür.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtAuftragFür.SizeF = New System.Drawing.SizeF(49.47708!, 6.614583!)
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
        Me.lblKunde.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblKunde.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblKunde.StyleName = "Standardtext_bold"
        Me.lblKunde.Text = "Kunde:"
        '
        'lblAuftragFür
        '
        Me.lblAuftragFür.CanShrink = True
        Me.lblAuftragFür.Dpi = 25.4!
        Me.lblAuftragFür.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 3.307292!)
        Me.lblAuftragFür.Multiline = True
        Me.lblAuftragFür.Name = "lblAuftragFür"
        Me.lblAuftragFür.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblAuftragFür.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblAuftragFür.StyleName = "Standardtext_bold"
        Me.lblAuftragFür.Text = "Auftrag für:"
        '
        'txtSollkosten
        '
        Me.txtSollkosten.CanShrink = True
        Me.txtSollkosten.Dpi = 25.4!
        Me.txtSollkosten.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vorkkosten]")})
        Me.txtSollkosten.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 42.99479!)
        Me.txtSollkosten.Multiline = True
        Me.txtSollkosten.Name = "txtSollkosten"
        Me.txtSollkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtSollkosten.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtSollkosten.StyleName = "Standardtext"
        Me.txtSollkosten.Text = "txtSollkosten"
        Me.txtSollkosten.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.txtSollkosten.TextFormatString = "{0:C}"
        '
        'lblSollkosten
        '
        Me.lblSollkosten.CanShrink = True
        Me.lblSollkosten.Dpi = 25.4!
        Me.lblSollkosten.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 42.99479!)
        Me.lblSollkosten.Multiline = True
        Me.lblSollkosten.Name = "lblSollkosten"
        Me.lblSollkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblSollkosten.SizeF = New System.Drawing.SizeF(28.31042!, 6.614586!)
        Me.lblSollkosten.StyleName = "Standardtext_bold"
        Me.lblSollkosten.Text = "Soll-Kosten:"
        '
        'DetailReport4
        '
        Me.DetailReport4.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail5, Me.DetailReport5})
        Me.DetailReport4.DataSource = Me.SqlDataSource1
        Me.DetailReport4.Dpi = 25.4!
        Me.DetailReport4.Level = 2
        Me.DetailReport4.Name = "DetailReport4"
        '
        'Detail5
        '
        Me.Detail5.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel3})
        Me.Detail5.Dpi = 25.4!
        Me.Detail5.HeightF = 7.0!
        Me.Detail5.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail5.KeepTogetherWithDetailReports = True
        Me.Detail5.Name = "Detail5"
        '
        'XrPanel3
        '
        Me.XrPanel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox2, Me.XrLabel20})
        Me.XrPanel3.Dpi = 25.4!
        Me.XrPanel3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel3.Name = "XrPanel3"
        Me.XrPanel3.SizeF = New System.Drawing.SizeF(161.93!, 6.5!)
        Me.XrPanel3.StylePriority.UseBackColor = False
        '
        'XrPictureBox2
        '
        Me.XrPictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox2.Dpi = 25.4!
        Me.XrPictureBox2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport5].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_down])" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox2.LocationFloat = New DevExpress.Utils.PointFloat(157.3479!, 2.116667!)
        Me.XrPictureBox2.Name = "XrPictureBox2"
        Me.XrPictureBox2.SizeF = New System.Drawing.SizeF(2.910416!, 2.910417!)
        Me.XrPictureBox2.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox2.StylePriority.UseBackColor = False
        '
        'XrLabel20
        '
        Me.XrLabel20.Dpi = 25.4!
        Me.XrLabel20.ForeColor = System.Drawing.Color.White
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0.0!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(49.57!, 6.5!)
        Me.XrLabel20.StyleName = "Standardtext_bold_blau"
        Me.XrLabel20.StylePriority.UseForeColor = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = "Fakturierungsinformationen"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReport5
        '
        Me.DetailReport5.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail6})
        Me.DetailReport5.DataMember = "Query"
        Me.DetailReport5.DataSource = Me.SqlDataSource1
        Me.DetailReport5.Dpi = 25.4!
        Me.DetailReport5.DrillDownControl = Me.XrPictureBox2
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
        Me.txtMWST.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 33.07292!)
        Me.txtMWST.Multiline = True
        Me.txtMWST.Name = "txtMWST"
        Me.txtMWST.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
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
        Me.lblIstkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblIstkosten.SizeF = New System.Drawing.SizeF(28.31042!, 6.614586!)
        Me.lblIstkosten.StyleName = "Standardtext_bold"
        Me.lblIstkosten.Text = "Brutto-Ist-Kosten:"
        '
        'txtIstkosten
        '
        Me.txtIstkosten.CanShrink = True
        Me.txtIstkosten.Dpi = 25.4!
        Me.txtIstkosten.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BruttoKosten]")})
        Me.txtIstkosten.LocationFloat = New DevExpress.Utils.PointFloat(110.9927!, 42.99479!)
        Me.txtIstkosten.Multiline = True
        Me.txtIstkosten.Name = "txtIstkosten"
        Me.txtIstkosten.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtIstkosten.SizeF = New System.Drawing.SizeF(49.47708!, 6.614586!)
        Me.txtIstkosten.StyleName = "Standardtext"
        Me.txtIstkosten.Text = "XrLabel17"
        Me.txtIstkosten.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.txtIstkosten.TextFormatString = "{0:C}"
        '
        'txtSachkonto
        '
        Me.txtSachkonto.CanShrink = True
        Me.txtSachkonto.Dpi = 25.4!
        Me.txtSachkonto.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 23.15104!)
        Me.txtSachkonto.Multiline = True
        Me.txtSachkonto.Name = "txtSachkonto"
        Me.txtSachkonto.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtSachkonto.SizeF = New System.Drawing.SizeF(79.375!, 6.614584!)
        Me.txtSachkonto.StyleName = "Standardtext"
        Me.txtSachkonto.Text = "[SachkBeschreib]"
        '
        'txtKostenstelle
        '
        Me.txtKostenstelle.CanShrink = True
        Me.txtKostenstelle.Dpi = 25.4!
        Me.txtKostenstelle.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 13.22917!)
        Me.txtKostenstelle.Multiline = True
        Me.txtKostenstelle.Name = "txtKostenstelle"
        Me.txtKostenstelle.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtKostenstelle.SizeF = New System.Drawing.SizeF(79.375!, 6.614584!)
        Me.txtKostenstelle.StyleName = "Standardtext"
        Me.txtKostenstelle.Text = "[VerwKSTBeschreib]"
        '
        'txtKostenträger
        '
        Me.txtKostenträger.CanShrink = True
        Me.txtKostenträger.Dpi = 25.4!
        Me.txtKostenträger.LocationFloat = New DevExpress.Utils.PointFloat(28.31042!, 3.307292!)
        Me.txtKostenträger.Multiline = True
        Me.txtKostenträger.Name = "txtKostenträger"
        Me.txtKostenträger.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.txtKostenträger.SizeF = New System.Drawing.SizeF(79.375!, 6.614583!)
        Me.txtKostenträger.StyleName = "Standardtext"
        Me.txtKostenträger.Text = "[KTR_Beschreib]"
        '
        'lblSachkonto
        '
        Me.lblSachkonto.CanShrink = True
        Me.lblSachkonto.Dpi = 25.4!
        Me.lblSachkonto.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 23.15104!)
        Me.lblSachkonto.Multiline = True
        Me.lblSachkonto.Name = "lblSachkonto"
        Me.lblSachkonto.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblSachkonto.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblSachkonto.StyleName = "Standardtext_bold"
        Me.lblSachkonto.Text = "Sachkonto:"
        '
        'lblKostenstelle
        '
        Me.lblKostenstelle.CanShrink = True
        Me.lblKostenstelle.Dpi = 25.4!
        Me.lblKostenstelle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 13.22917!)
        Me.lblKostenstelle.Multiline = True
        Me.lblKostenstelle.Name = "lblKostenstelle"
        Me.lblKostenstelle.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblKostenstelle.SizeF = New System.Drawing.SizeF(28.31042!, 6.614584!)
        Me.lblKostenstelle.StyleName = "Standardtext_bold"
        Me.lblKostenstelle.Text = "Kostenstelle:"
        '
        'lblKostenträger
        '
        Me.lblKostenträger.CanShrink = True
        Me.lblKostenträger.Dpi = 25.4!
        Me.lblKostenträger.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 3.307292!)
        Me.lblKostenträger.Multiline = True
        Me.lblKostenträger.Name = "lblKostenträger"
        Me.lblKostenträger.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.lblKostenträger.SizeF = New System.Drawing.SizeF(28.31042!, 6.614583!)
        Me.lblKostenträger.StyleName = "Standardtext_bold"
        Me.lblKostenträger.Text = "Kostenträger:"
        '
        'Standardtext_blau
        '
        Me.Standardtext_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_blau.Name = "Standardtext_blau"
        Me.Standardtext_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReport6
        '
        Me.DetailReport6.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail7, Me.DetailReport7})
        Me.DetailReport6.DataSource = Me.SqlDataSource1
        Me.DetailReport6.Dpi = 25.4!
        Me.DetailReport6.Level = 3
        Me.DetailReport6.Name = "DetailReport6"
        '
        'Detail7
        '
        Me.Detail7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel4})
        Me.Detail7.Dpi = 25.4!
        Me.Detail7.HeightF = 7.0!
        Me.Detail7.HierarchyPrintOptions.Indent = 5.08!
        Me.Detail7.Name = "Detail7"
        '
        'XrPanel4
        '
        Me.XrPanel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox3, Me.XrLabel21})
        Me.XrPanel4.Dpi = 25.4!
        Me.XrPanel4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel4.Name = "XrPanel4"
        Me.XrPanel4.SizeF = New System.Drawing.SizeF(161.93!, 6.5!)
        Me.XrPanel4.StylePriority.UseBackColor = False
        '
        'XrPictureBox3
        '
        Me.XrPictureBox3.BackColor = System.Drawing.Color.Transparent
        Me.XrPictureBox3.Dpi = 25.4!
        Me.XrPictureBox3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "IIf([ReportItems.DetailReport7].[DrillDownExpanded], [Images.arrow_up], [Images.arrow_down])" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrPictureBox3.LocationFloat = New DevExpress.Utils.PointFloat(157.3479!, 2.116667!)
        Me.XrPictureBox3.Name = "XrPictureBox3"
        Me.XrPictureBox3.SizeF = New System.Drawing.SizeF(2.910416!, 2.910417!)
        Me.XrPictureBox3.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrPictureBox3.StylePriority.UseBackColor = False
        '
        'XrLabel21
        '
        Me.XrLabel21.Dpi = 25.4!
        Me.XrLabel21.ForeColor = System.Drawing.Color.White
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(2.645833!, 0.0!)
        Me.XrLabel21.Multiline = True
        Me.XrLabel21.Name = "XrLabel21"
        Me.XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel21.SizeF = New System.Drawing.SizeF(27.08!, 6.5!)
        Me.XrLabel21.StyleName = "Standardtext_bold_blau"
        Me.XrLabel21.StylePriority.UseForeColor = False
        Me.XrLabel21.StylePriority.UseTextAlignment = False
        Me.XrLabel21.Text = "Auftragsbilder"
        Me.XrLabel21.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReport7
        '
        Me.DetailReport7.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail8})
        Me.DetailReport7.DataSource = Me.SqlDataSource1
        Me.DetailReport7.Dpi = 25.4!
        Me.DetailReport7.DrillDownControl = Me.XrPictureBox3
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
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(57.67916!, 5.842!)
        Me.XrLabel1.Text = "Keine Bilder hinterlegt."
        Me.XrLabel1.Visible = False
        '
        'XrSubreport1
        '
        Me.XrSubreport1.Dpi = 25.4!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.5291666!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parIDHerkunft", Nothing, "Query.AuftragsErinnID"))
        Me.XrSubreport1.ReportSource = New EvtaTix.subrptPictures
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(161.925!, 4.783667!)
        '
        'Überschrift_blau
        '
        Me.Überschrift_blau.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Überschrift_blau.Name = "Überschrift_blau"
        Me.Überschrift_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Zwischenüberschrift_bold_blau
        '
        Me.Zwischenüberschrift_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Zwischenüberschrift_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Zwischenüberschrift_bold_blau.Name = "Zwischenüberschrift_bold_blau"
        Me.Zwischenüberschrift_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_rot
        '
        Me.Standardtext_rot.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_rot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Standardtext_rot.Name = "Standardtext_rot"
        Me.Standardtext_rot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'rptAuftragsblatt
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageFooter, Me.GroupHeaderBand1, Me.GroupFooter1, Me.DetailReport, Me.DetailReport2, Me.DetailReport4, Me.DetailReport6})
        Me.Bookmark = "Auftragsnummer"
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.ImageResources.AddRange(New DevExpress.XtraPrinting.Drawing.ImageItem() {New DevExpress.XtraPrinting.Drawing.ImageItem("arrow_up", New DevExpress.XtraPrinting.Drawing.ImageSource("img", resources.GetString("$this.ImageResources"))), New DevExpress.XtraPrinting.Drawing.ImageItem("arrow_down", New DevExpress.XtraPrinting.Drawing.ImageSource("img", resources.GetString("$this.ImageResources1")))})
        Me.Margins = New DevExpress.Drawing.DXMargins(23.28333!, 23.8125!, 17.19792!, 17.19792!)
        Me.PageHeightF = 297.0!
        Me.PageWidthF = 210.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.Millimeters
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 3.307292!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Überschrift, Me.Standardtext, Me.Standardtext_blau, Me.Standardtext_bold_blau, Me.Überschrift_blau, Me.Standardtext_bold, Me.Zwischenüberschrift_bold_blau, Me.Standardtext_rot})
        Me.Version = "25.1"
        Watermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {Watermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
