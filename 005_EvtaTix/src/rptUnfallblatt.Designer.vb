<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptUnfallblatt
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

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents lblFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblDatum As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents lblSeite As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLine4 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents txtSachbearbeiter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblSachbearbeiter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblStatus As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtStatus As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtHalter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtBemerkung As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtFahrer As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtUnfallort As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblHalter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBemerkung As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblUnfallort As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblFahrer As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtBeschreibung As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblErfasstAm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKategorie As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKategorie As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtAuftragsart As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblAuftragsart As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtAktenzeichen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblAktenzeichen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtUnfalldatum As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblUnfalldatum As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtErfasstAm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtErfasstVon As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblErfasstVon As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBeschreibung As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents lblÜberschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupFooter1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents lblErledigtVon As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblErledigtAm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents txtErledigtAm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PanelWichtigkeit As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblWichtigkeit As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport1 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail2 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents txtTermin As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtPrio As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtWache As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblPrio As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblTermin As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblWache As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport2 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail3 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PanelKundeninformationen As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblKundeninformationen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport3 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail4 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents txtAnsprechpartner As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblAnsprechpartner As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKunde As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtAuftragFür As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKunde As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblAuftragFür As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport4 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail5 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PanelFakturierungsinformationen As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblFakturierungsinformationen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport5 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail6 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents txtMWST As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblIstkosten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtIstkosten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblSollkosten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtSollkosten As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblMWST As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtSachkonto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKostenstelle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKostenträger As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblSachkonto As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKostenstelle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKostenträger As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport6 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail7 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PanelAuftragsbilder As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblAuftragsbilder As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport7 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail8 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents SqlDataSource2 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents Überschrift As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Überschrift_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Zwischenüberschrift_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_rot As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents txtKM As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKennzeichen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtKennzeichen As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblFahrzeugart As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtFahrzeugart As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblKM As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblLängengrad As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtLängengrad As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblBreitengrad As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtBreitengrad As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPictureBox3 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrPictureBox2 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrPictureBox1 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrPictureBox5 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel

    Private lstReportBreaks As List(Of Integer)
End Class
