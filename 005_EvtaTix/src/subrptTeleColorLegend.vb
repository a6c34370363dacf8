Public Class subrptTeleColorLegend
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me)
            ' Same connection parameters and 600-second timeout as the main report, overriding the
            ' designer connection name.
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

    End Sub
End Class
