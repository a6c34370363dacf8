Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class subrptInvoiceDetailsByRessource
    Implements IInvoiceBruttoProvider

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ' Each SQL source uses the connection parameters supplied at runtime rather than
                ' the connection name stored by the designer.
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ' The timeout is in seconds, so 600 lets a query run up to ten minutes.
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    ' Ereignisdeklaration
    Public Event BruttoCalculated(BruttoSum As Decimal) Implements IInvoiceBruttoProvider.BruttoCalculated
    ' <--- Ereignis ist hier deklariert
    ' Event-Handler für die XrLabel Summary-Berechnung (kann im Designer zugewiesen werden)
    Private Sub XrLabelBrutto_SummaryCalculated(ByVal sender As Object, ByVal e As TextFormatEventArgs) Handles XrLabelBrutto.SummaryCalculated
        Dim bruttoSum As Decimal = 0
        ' A missing or DBNull total still raises the event, with 0, instead of failing the
        ' conversion.
        If e.Value IsNot Nothing AndAlso e.Value IsNot DBNull.Value Then
            bruttoSum = Convert.ToDecimal(e.Value)
        End If
        ' Ereignis auslösen, wenn der Brutto-Gesamtwert verfügbar ist
        RaiseEvent BruttoCalculated(bruttoSum)
    End Sub

End Class
