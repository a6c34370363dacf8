' Report that repoints its SQL data sources to the report connection, puts the application title
' into the footer and clears the loading screen after printing.
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.Parameters
Imports dinob
Public Class rptAuftragKostenaufstellung
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' False leaves out subreports, so their SQL sources keep their own connection settings.
        For Each obj In DataSourceManager.GetDataSources(Me, False)

            If TypeOf (obj) Is SqlDataSource Then
                obj.ConnectionParameters = ReportconnectionParameters()
                obj.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
        ' Fügt den Initialisierungscode nach dem InitializeComponent()-Aufruf hinzu. 
    End Sub
    Private Sub lblFußzeile_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' CompareMethod.Text makes the placeholder match regardless of letter case.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "strFuß", strApplicationTitle, , , CompareMethod.Text)
    End Sub

    Private Sub rptAuftragKostenaufstellung_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        SetLoadingScreen(False)
    End Sub
End Class
