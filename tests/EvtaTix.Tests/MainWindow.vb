' Stands in for 005's WPF MainWindow, which cannot load under Mono: only the names Functions reaches.
Public Class MainWindow
    Public brdLoading, ImgPage2, txtLoading, TeBloTitle, Title As Object
    Public ReadOnly Dispatcher As New StandInDispatcher

    Public Class StandInDispatcher
        Public Sub Invoke(Aktion As Action)
            Aktion()
        End Sub
    End Class
End Class
