Imports System
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.LocalServices
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.UI.Editing
Imports DotSpatial.Projections
Imports DotSpatial.Topology

Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Types
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows.Media.Effects
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Windows
Imports System.Windows.Controls
Imports GalriTix.SessionInfo

Partial Public Class MainWindow

    Inherits MetroWindow


End Class
