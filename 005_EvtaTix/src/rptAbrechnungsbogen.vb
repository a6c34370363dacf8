' Report that points its SQL data sources at shared connection settings, fills the user parameter,
' and puts the application title into the footer when printing.
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.Parameters
Imports System.ComponentModel
Imports Dinob

Public Class rptAbrechnungsbogen

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        For Each ds In DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ' Only SqlDataSource entries get these settings; the timeout is 600 seconds per
                ' command.
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        'Excpetion für die Suchparameter 
        ScriptsSource = String.Empty

        ' Overwrites any default value the pUserID parameter has.
        Parameters("pUserID").Value = Functions.lngActUserID

    End Sub

    Private Sub rptAbrechnungsbogen_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        Call Functions.SetLoadingScreen(False)
    End Sub

    Private Sub lblFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' Case-insensitive, replacing every occurrence from the first character.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "DINOB", Functions.strApplicationTitle, 1, , CompareMethod.Text)
    End Sub
End Class
