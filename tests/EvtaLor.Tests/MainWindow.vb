' Stands in for the WPF names 009's MainWindow.xaml.vb reaches (MainWindow.xaml's label, progress bar and panel, the
' Application with its ApplicationTitle resource, DispatcherTimer, Brushes, Visibility), since WPF cannot load under Mono.
' Names in namespace EvtaLor win over the file's imported WPF ones. Visibility is held as its number.
Partial Public Class MainWindow
    Public lblLoading As New Element, lblLoading_Process As New Element, SP_Update As New Element, PGLoading As New Element
End Class

Public Class Element
    Public Inhalte As New List(Of Object)
    Public Foreground As Object
    Public Visibility As Integer
    Public Value As Double
    Public Property Content As Object
        Get
            Return Inhalte.LastOrDefault
        End Get
        Set(value As Object)
            Inhalte.Add(value)
        End Set
    End Property
    Public Sub UpdateLayout()
    End Sub
End Class

Public Class Application
    Public Shared Current As New Application
    Public Beendet As Boolean
    Public ReadOnly Property Resources As New Dictionary(Of String, Object) From {{"ApplicationTitle", "DINOB"}}
    Public Sub Shutdown()
        Beendet = True
    End Sub
End Class

Public Class DispatcherTimer
End Class

Public Class RoutedEventArgs
End Class

Public Class Brushes
    Public Shared IndianRed As Object = "IndianRed"
End Class

Namespace Windows
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
End Namespace
