' Prepares the report before use: every SQL data source gets the shared connection parameters and
' a 600-second command timeout, report scripts are cleared and the client ID parameter is filled;
' the footer placeholder is replaced when printed and the loading screen is hidden after printing.
Option Compare Text

Public Class rptTeleEinsatzübersicht

    Public Sub New()

        InitializeComponent()

        ' Parameter werden in der ParameterPanelLayoutItems Collection festgelegt
        Me.RequestParameters = False

        ' Allgemeine Einstellungen aller SQL Server Verbindungen dieses Berichts ändern
        Dim dataSources = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
        For Each dataSource As Object In dataSources
            ' The type check limits the late-bound property assignments below to SQL data sources.
            If TypeOf dataSource Is DevExpress.DataAccess.Sql.SqlDataSource Then
                dataSource.ConnectionParameters = Functions.ReportconnectionParameters
                dataSource.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
        Me.ScriptsSource = String.Empty

        ' Datenbankabfrage auf Parameter ClientID anpassen
        Me.Parameters("pClientID").Value = Functions.intPARClientID

    End Sub

    Private Sub txtFußzeile_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtFußzeile.BeforePrint
        ' Under Option Compare Text, matching the placeholder ignores case.
        txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", Functions.strApplicationTitle)
    End Sub

    Private Sub rptTeleEinsatzübersicht_AfterPrint(sender As Object, e As System.EventArgs) Handles Me.AfterPrint
        Functions.SetLoadingScreen(False)
    End Sub

End Class
