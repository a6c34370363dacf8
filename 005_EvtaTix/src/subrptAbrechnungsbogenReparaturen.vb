' Points each SQL data source of this report at the shared report connection and, before printing,
' sets the group header's drill-down state from a shared flag.
Imports System.ComponentModel
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraPrinting.Drawing

Public Class subrptAbrechnungsbogenReparaturen

    Public Sub New()
        InitializeComponent()

        Dim datasources = DataSourceManager.GetDataSources(Me, False)
        Dim ds As Object
        For Each ds In datasources
            ' ds is Object, so the members below bind late; this check keeps other source types
            ' away from them.
            If TypeOf ds Is SqlDataSource Then
                ds.ConnectionParameters = Functions.ReportconnectionParameters()
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next ds
    End Sub

    Private Sub subrptAbrechnungsbogenReparaturen_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        GroupHeaderBand1.DrillDownExpanded = Functions.bolDetailsbands
    End Sub

End Class
