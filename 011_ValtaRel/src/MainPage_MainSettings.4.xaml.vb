Imports System.Windows.Controls
Imports MahApps.Metro.Controls

Partial Public Class MainPage_MainSettings
    Inherits Page

End Class
