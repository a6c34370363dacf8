Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Data.SqlClient
Imports System.Windows

Public Class Page_TelematikStatistik_Kilometer

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Stores the loaded page instance in a shared variable so that other code can reach this
        ' page.
        Member_Page_TelematikStatistik_Kilometer = Me
    End Sub

End Class
