''' <summary>
''' Points its SQL data sources at the shared report connection on construction, and reports the
''' computed summary of its gross label to listeners through BruttoCalculated.
''' </summary>
Public Class subrptInvoiceCollectiveByOrder
    Implements IInvoiceBruttoProvider
    Public Sub New()
        InitializeComponent()
        Dim SqlDataSource = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)

        For Each sDS As Object In SqlDataSource
            ' Only SQL sources get the shared connection and a 600-second timeout; others keep
            ' their designed settings.
            If TypeOf sDS Is DevExpress.DataAccess.Sql.SqlDataSource Then
                sDS.ConnectionParameters = Functions.ReportconnectionParameters
                sDS.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Public Event BruttoCalculated(ByVal bruttoValue As Decimal) Implements IInvoiceBruttoProvider.BruttoCalculated

    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As DevExpress.XtraReports.UI.TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoValue As Decimal = 0D

        ' A missing or DBNull summary is still raised, as 0.
        If e.Value IsNot Nothing AndAlso Not TypeOf e.Value Is DBNull Then
            bruttoValue = Convert.ToDecimal(e.Value)
        End If

        ' Brutto-Wert über das Event bekannt geben
        RaiseEvent BruttoCalculated(bruttoValue)
    End Sub
End Class
