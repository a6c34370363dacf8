Imports System.ComponentModel
Imports System.Windows.Threading
Imports cyneren.base
Imports dinob.data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports OsmSharp

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

End Class
