' Loads the page's compiled XAML markup into this partial page class, at most once per instance.
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Windows.Threading
Imports ClosedXML.Excel
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports LiveCharts
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls
Imports OsmSharp.Streams.Filters
Imports System.Windows.Media.Animation
Imports Syncfusion.Data
Imports Syncfusion.Windows.Controls.Notification
Imports Syncfusion.Windows.Shared
Imports System.Timers

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set to True before LoadComponent runs, so any later InitializeComponent call on the same
    ''' instance skips reloading the markup.
    ''' </summary>
    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If Not _contentLoaded Then
            _contentLoaded = True
            Dim resourceLocater As New System.Uri("/ValtaRel;component/module/telematik/einsatzmanager/mainpage_einsatzmanager.xaml", System.UriKind.Relative)
            System.Windows.Application.LoadComponent(Me, resourceLocater)
        End If
    End Sub

End Class
