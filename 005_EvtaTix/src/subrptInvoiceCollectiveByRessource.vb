' Report section that points every SQL data source at the shared report connection with a long
' command timeout, then passes the brutto summary of XrLabelBrutto to subscribers through the
' IInvoiceBruttoProvider event.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class subrptInvoiceCollectiveByRessource
    Implements IInvoiceBruttoProvider

    Public Sub New()
        InitializeComponent()

        'Alle SqlDataSource Verbindungen auf das SubReport auf die Endpoint-Anmeldedaten anpassen.
        For Each dataSource As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf dataSource Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ' dataSource is typed Object, so this assignment is late-bound; the TypeOf check
                ' ensures only SqlDataSource instances reach it.
                dataSource.ConnectionParameters = Functions.ReportconnectionParameters

                ' The timeout is in seconds, so 600 allows ten minutes per query.
                dataSource.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    ' Event zum Übertragen des Brutto-Wertes
    Public Event BruttoCalculated(brutto As Decimal) Implements IInvoiceBruttoProvider.BruttoCalculated
    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoAmount As Decimal = 0D

        ' A missing or DBNull summary, for example when there are no rows, is reported as 0
        ' instead of reaching Convert.
        If e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
            bruttoAmount = Convert.ToDecimal(e.Value)
        End If

        RaiseEvent BruttoCalculated(bruttoAmount)
    End Sub

End Class
