''' <summary>
''' Report that, when built, gives each of its own SQL data sources the shared connection parameters
''' and a 600-second command timeout, and rebuilds their result schemas whenever it asks for data.
''' </summary>
Public Class subrptLohndatenWochenÜStd
	Private Sub subrptLohndatenWochenÜStd_DataSourceDemanded(sender As Object, e As EventArgs) Handles MyBase.DataSourceDemanded
		For Each ds As DevExpress.DataAccess.Sql.SqlDataSource In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
			If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
				ds.RebuildResultSchema()
			End If
		Next
	End Sub
	Public Sub New()
		InitializeComponent()
		For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
			If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
				ds.ConnectionParameters = Functions.ReportconnectionParameters
				' The timeout is in seconds, so queries may run up to ten minutes.
				ds.ConnectionOptions.DbCommandTimeout = 600
			End If
		Next
	End Sub
End Class
