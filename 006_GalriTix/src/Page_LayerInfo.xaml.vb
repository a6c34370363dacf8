' Shows the HTML held in HtmlString in an embedded web browser whenever the page becomes visible.
' Closing hides the main window's child-form border.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports Cyneren.Functions.General
Imports Cyneren.UserManagement
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports Esri.ArcGISRuntime.UI

Public Class Page_LayerInfo
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            ' HtmlString is read at display time, so it must be set before the page is made
            ' visible.
            WebBrowser.NavigateToString(HtmlString)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        Member_MainWindows.brdChildForm.Visibility = Visibility.Collapsed
    End Sub
End Class
