' Handles the map menu's import item: when map use is allowed and an awaited GIS check succeeds,
' it switches the lock screen to the shape import page.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Effects
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.WebMap
Imports MahApps.Metro.Controls
Imports Newtonsoft.Json.Linq

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged



#Region "Menüleiste Values"


    ''' <summary>
    ''' Async Sub lets the click handler await the GIS check without blocking the UI thread.
    ''' </summary>
    Private Async Sub MI_Import_Click(sender As Object, e As RoutedEventArgs)
        If boolAllowUC_Map Then
            ' The page switch happens only when CheckGIS yields True; otherwise the click does
            ' nothing.
            If Await CheckGIS(lngActGISVersion, 3) = True Then
                SwitchLockScreen("ShapeImport", "/ValtaRel;component/Main/Pages/Page_MapShapeImport.xaml", True)
            End If
        End If
    End Sub
#End Region

End Class
