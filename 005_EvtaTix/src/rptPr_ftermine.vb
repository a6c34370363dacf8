' Sets up a DevExpress report before it runs. The constructor points its SQL data sources at
' shared connection settings and fills the client and year parameters. Printing warns when no rows
' came back, and finishing the print hides the loading screen. Text comparison mode makes the
' footer placeholder replacement case-insensitive.
Option Compare Text

Public Class rptPrüftermine

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        For Each objDataSource In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf (objDataSource) Is DevExpress.DataAccess.Sql.SqlDataSource Then
                objDataSource.ConnectionParameters = Functions.ReportconnectionParameters
            End If
        Next

        Me.ScriptsSource = String.Empty
        Me.Parameters.Item("pClientID").Value = Functions.intPARClientID
        Me.Parameters.Item("pJahrSQL").Value = Functions.intPARYear
    End Sub

    Private Sub rptPrüftermine_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        Call SetLoadingScreen(False)
    End Sub

    Private Sub rptPrüftermine_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.BeforePrint
        ' The report still prints when it is empty; the message only tells the user to change the
        ' year filter.
        If Me.RowCount = 0 Then
            System.Windows.MessageBox.Show("Keine Prüftermine für das aktuelle Jahr vorhanden. Bitte wechseln Sie das Jahr über den Berichtsfilter.", "Keine Prüftermine vorhanden.")
        End If
    End Sub

    Private Sub lblFußzeile_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles lblFußzeile.BeforePrint
        Me.lblFußzeile.Text = Replace(Me.lblFußzeile.Text, "DINOB", strApplicationTitle)
    End Sub
End Class
