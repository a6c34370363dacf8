' Pairs a UI element with a text string in a private class nested inside the page class.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Imports MahApps.Metro.Controls

Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

#Region "Admin"

    Private Class AdminCommandSearchItem
        ''' <summary>
        ''' Both properties start as Nothing until assigned, as the class sets no defaults.
        ''' </summary>
        Public Property Element As UIElement
        Public Property SearchText As String
    End Class

#End Region

End Class
