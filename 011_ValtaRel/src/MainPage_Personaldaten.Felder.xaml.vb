Imports System.Windows.Controls
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Personaldaten
    Inherits Page

#Region "Fields"

#End Region

End Class
