''' <summary>
''' Points each SQL data source found for this report at the shared connection parameters with a
''' 600-second command timeout at construction. It then rebuilds each source's result schema
''' whenever the report demands its data.
''' </summary>
Public Class subrptZusatztext

    ' DataSource wird vor Öffnen des Reports angestossen
    Private Sub subrptZusatztext_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        For Each ds As DevExpress.DataAccess.Sql.SqlDataSource In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.RebuildResultSchema()
            End If
        Next
    End Sub

    Public Sub New()
        InitializeComponent()

        ' Typed Object, so the property assignments below are resolved late-bound at run time.
        Dim c As Object
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            c = ds
            If TypeOf c Is DevExpress.DataAccess.Sql.SqlDataSource Then
                c.ConnectionParameters = Functions.ReportconnectionParameters
                c.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

End Class
