' Test-only stand-ins for the names of 012's WPF MainWindow that ModImportTB (compiled here) touches.
Partial Public Class MainWindow
    Public img_ImportTB, TeBloTitle_ImportTB As Object
End Class
