' A DevExpress report class whose code here sets up its SQL data and adjusts output at print time.
' The constructor first builds the layout, then points every SqlDataSource in it at the shared
' report connection with a long command timeout, clears scripts and fills the pUserID parameter.
' At print time, BeforePrint sets the expanded state of four drill-down bands from
' bolDetailsbands. AfterPrint calls SetLoadingScreen(False), and the footer label swaps a
' placeholder for the application title as it prints.
Imports System.ComponentModel
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Partial Public Class rptFahrzeugblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on lblFußzeile_BeforePrint can attach to this
    ''' label.
    ''' </summary>
    Friend WithEvents lblFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport1 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents DetailReport3 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents DetailReport5 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents XrLabel48 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel47 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel46 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel45 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel44 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel60 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel59 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel58 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel57 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel56 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel55 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel54 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel53 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel52 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel51 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel61 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrLabel62 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel63 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel43 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel64 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel65 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine4 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents pUserID As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents DetailReport6 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail7 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrPanel4 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabel66 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPictureBox4 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents DetailReport7 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail8 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrLine5 As DevExpress.XtraReports.UI.XRLine

    ''' <summary>
    ''' InitializeComponent has to run before the rest, because until it does the report has no data
    ''' sources to find and no "pUserID" entry in Parameters to look up.
    ''' </summary>
    Sub New()
        MyBase.New()
        InitializeComponent()
        For Each source In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            ' Only SqlDataSource instances get the new connection and timeout. Any other kind of
            ' data source keeps its own settings.
            If TypeOf source Is DevExpress.DataAccess.Sql.SqlDataSource Then
                source.ConnectionParameters = Functions.ReportconnectionParameters
                ' DbCommandTimeout is in seconds, so each query may run for up to 10 minutes
                ' before it is aborted.
                source.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
        ' Clears any script code stored with the report layout.
        ScriptsSource = String.Empty

        ' The user id is copied once, at construction, so a later change to Functions.lngActUserID
        ' does not reach an existing instance.
        Parameters("pUserID").Value = Functions.lngActUserID
    End Sub

    ''' <summary>
    ''' AfterPrint fires once document generation has finished, so SetLoadingScreen(False) follows
    ''' the work that BeforePrint starts.
    ''' </summary>
    Private Sub rptFahrzeugblatt_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        SetLoadingScreen(False)
    End Sub

    ''' <summary>
    ''' Runs before each document build, so all four bands open or collapse together according to
    ''' the value bolDetailsbands has at that moment.
    ''' </summary>
    Private Sub rptFahrzeugblatt_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        DetailReport1.DrillDownExpanded = bolDetailsbands
        DetailReport3.DrillDownExpanded = bolDetailsbands
        DetailReport5.DrillDownExpanded = bolDetailsbands
        DetailReport7.DrillDownExpanded = bolDetailsbands
    End Sub

    Private Sub lblFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' CompareMethod.Text makes the match case-insensitive, and the default count replaces
        ' every occurrence. For example, "Erstellt mit dinob" becomes "Erstellt mit " followed by
        ' the title. The label's own Text is overwritten, so a later print finds no placeholder
        ' left unless the title itself contains it.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "DINOB", strApplicationTitle, , , CompareMethod.Text)
    End Sub

End Class
