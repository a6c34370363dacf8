' On construction, each SQL data source on the report gets the shared report connection parameters
' and a 600-second command timeout; each time the brutto label's summary is calculated, the total
' is raised through BruttoCalculated as a Decimal.
Imports DevExpress.XtraPrinting.Drawing

Public Class subrptInvoiceDetailsByProbNr
    Implements IInvoiceBruttoProvider

    Public Event BruttoCalculated As IInvoiceBruttoProvider.BruttoCalculatedEventHandler Implements IInvoiceBruttoProvider.BruttoCalculated

    Public Sub New()
        InitializeComponent()
        For Each dataSource As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            ' dataSource is typed Object, so these property sets are late-bound, and the type
            ' check keeps other kinds of source untouched.
            If TypeOf dataSource Is DevExpress.DataAccess.Sql.SqlDataSource Then
                dataSource.ConnectionParameters = Functions.ReportconnectionParameters
                dataSource.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As DevExpress.XtraReports.UI.TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoValue As Decimal = 0
        ' A missing or DBNull summary is reported as 0 rather than skipped, so subscribers get a
        ' value on every calculation.
        If e.Value IsNot Nothing AndAlso Not Convert.IsDBNull(e.Value) Then
            bruttoValue = Convert.ToDecimal(e.Value)
        End If

        RaiseEvent BruttoCalculated(bruttoValue)
    End Sub

End Class
