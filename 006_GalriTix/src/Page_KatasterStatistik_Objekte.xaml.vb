' Holds the code-behind class for the page named Page_KatasterStatistik_Objekte; the class
' declares no handlers or members of its own.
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

Public Class Page_KatasterStatistik_Objekte

End Class
