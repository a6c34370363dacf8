Public Class subrptColorLegend

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' macht dass die Berichtareigenschaften bereits vor der Zuweisung zur Designoberfläche aktualisiert werden
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            ' Late-bound assignment replaces the designer connection for every SQL data source.
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then ds.ConnectionParameters = Functions.ReportconnectionParameters
        Next
    End Sub

End Class
