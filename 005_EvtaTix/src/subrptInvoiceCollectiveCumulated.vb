' Points every SQL data source of this subreport at the shared report connection with a 600-second
' command timeout, then raises BruttoCalculated with the gross total summed in its brutto label.
Imports DevExpress.DataAccess.Sql

Public Class subrptInvoiceCollectiveCumulated
    Implements IInvoiceBruttoProvider

    Public Sub New()
        InitializeComponent()

        For Each dataSource As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf dataSource Is SqlDataSource Then
                dataSource.ConnectionParameters = Functions.ReportconnectionParameters
                dataSource.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Public Event BruttoCalculated As IInvoiceBruttoProvider.BruttoCalculatedEventHandler Implements IInvoiceBruttoProvider.BruttoCalculated

    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As DevExpress.XtraReports.UI.TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoSum As Decimal = 0

        ' A missing or DBNull summary is reported as 0 instead of being passed to
        ' Convert.ToDecimal.
        If e.Value IsNot Nothing AndAlso Not e.Value Is DBNull.Value Then
            bruttoSum = Convert.ToDecimal(e.Value)
        End If

        RaiseEvent BruttoCalculated(bruttoSum)
    End Sub
End Class
