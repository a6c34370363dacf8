' Code-behind for a page whose Abort handler calls SwitchLockScreen with the active module,
' current page URI and False.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Syncfusion.Data.Extensions
Imports System.Windows

Public Class SubPage_Auftragsmanager_Genehmigungsbemerkung

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' NavigationService.Source holds the URI of the page the hosting navigator currently
        ' shows.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

End Class
