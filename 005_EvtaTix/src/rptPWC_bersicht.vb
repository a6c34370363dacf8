' Configures a DevExpress report. The constructor points its SQL data sources at the shared report
' connection and passes the current user's ID. After printing, the loading screen is hidden, and
' the footer replaces a placeholder with the application title.
Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Public Class rptPWCÜbersicht
    Public Sub New()
        MyBase.New()
        InitializeComponent() 'Entwurf notwendig

        For Each oDataSource As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf oDataSource Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ' oDataSource is typed Object, so these member accesses are late-bound.
                oDataSource.ConnectionParameters = Functions.ReportconnectionParameters
                ' Timeout in seconds: 600 allows queries up to ten minutes.
                oDataSource.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        Me.ScriptsSource = String.Empty

        'Parameter
        Me.Parameters("pUserID").Value = Functions.lngActUserID
    End Sub
    Private Sub rptPWCÜbersicht_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        ' Runs once printing completes, turning the loading screen off.
        Functions.SetLoadingScreen(False)
    End Sub

    Private Sub lblFußzeile_BeforePrint(sender As Object, e As ComponentModel.CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text matches regardless
        ' of case.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "CYNEREN", Functions.strApplicationTitle, 1, -1, CompareMethod.Text)
    End Sub
End Class
