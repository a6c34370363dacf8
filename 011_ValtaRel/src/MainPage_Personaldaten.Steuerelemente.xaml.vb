Imports System.Windows.Controls
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Personaldaten
    Inherits Page

#Region "Controls"
#End Region

End Class
