' Stands in for the WPF names Page_ShapeImport's import and save handlers touch (see MainWindow.vb for the page's
' named elements): the routed event arguments, the mouse cursors, the user controls whose TextBox is
' Content.children(0) (empty, as WPF's), and the panels, borders and colour box.
Public Class RoutedEventArgs
End Class

Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

Public Class Cursors
    Public Shared ReadOnly Wait As New Object, Arrow As New Object
End Class

Public Class Eingabe
    Public ReadOnly Content As New Inhalt
    Public Class Inhalt
        Public ReadOnly children As New List(Of Object) From {New TextBox With {.Text = ""}}
    End Class
    Public Property Text As String
        Get
            Return Content.children(0).Text
        End Get
        Set(Wert As String)
            Content.children(0).Text = Wert
        End Set
    End Property
End Class

Public Class Bedienfeld
    Public IsEnabled As Boolean
    Public Visibility As Visibility
    Public Background As Object = New SolidColorBrush(System.Drawing.Color.Blue)
End Class
