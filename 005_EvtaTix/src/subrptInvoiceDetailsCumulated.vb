Public Class subrptInvoiceDetailsCumulated
    Implements IInvoiceBruttoProvider

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Verbindungsparameter für alle SQL-Datenquellen setzen
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds IsNot DevExpress.DataAccess.Sql.SqlDataSource Then
                Continue For
            Else
                ' Late-bound call; only SqlDataSource instances reach this line.
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ' Neues Event: Gibt den berechneten Brutto-Wert (als Decimal) zurück
    Public Event BruttoCalculated(ByVal brutto As Decimal) Implements IInvoiceBruttoProvider.BruttoCalculated

    ''' <summary>
    ''' Fires once per order, since the summary runs per group; e.g. net 100 with AuftrMwSt 19 gives
    ''' 119.
    ''' </summary>
    Private Sub XrLabelBrutto_SummaryCalculated(sender As Object, e As DevExpress.XtraReports.UI.TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated

        Dim sumBrutto As Decimal
        ' A null or DBNull sum is passed on as 0 instead of failing the conversion.
        If e.Value IsNot Nothing AndAlso e.Value IsNot DBNull.Value Then
            ' Den Summenwert aus e.Value extrahieren:
            sumBrutto = Convert.ToDecimal(e.Value)
        Else
            sumBrutto = 0
        End If

        ' Gesamtbrutto weitergeben:
        RaiseEvent BruttoCalculated(sumBrutto)
    End Sub

End Class
