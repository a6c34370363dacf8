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

Public Class Page_Info

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Member_Page_Info = Me
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' The texts are refreshed only when the page turns visible, so values changed while it is
        ' hidden appear the next time it opens.
        If e.NewValue Then
            TeBlo_LizenzFuer.Text = "Lizenziert für: " + strActClient
            TeBlo_LizenzNummer.Text = "Version: " + AppInfo.FileVersion.ToString
            ' Strips the title prefix, e.g. "GIS | Pro" becomes "Edition: Pro".
            TeBlo_LizenzVersion.Text = "Edition: " + Replace(Member_MainWindows.Title, "GIS | ", "")
            TeBlo_Copyright.Text = AppInfo.LegalCopyright
            TeBlo_User.Text = "Benutzername: " + Environment.UserName
            TeBlo_Server.Text = "Server: " + strServer
            TeBlo_Datenbank.Text = "Datenbank: " + strDatabase
            ' Joins with & so the ID is concatenated as text whatever its type.
            TeBlo_ClientID.Text = "ClientID: " & lngActClientID
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Info", "", True)
    End Sub

End Class
