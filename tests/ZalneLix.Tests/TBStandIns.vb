' Test-only stand-ins for the names of 012's WPF MainWindow that ModImportTB (compiled here) touches.
Partial Public Class MainWindow
    Public img_ImportTB, TeBloTitle_ImportTB As Object
End Class

' WPF's image source, which ReadMobileTB sets on img_ImportTB.
Namespace Windows.Media.Imaging
    Public Class BitmapImage
        Public ReadOnly UriSource As Uri
        Public Sub New(Quelle As Uri)
            UriSource = Quelle
        End Sub
    End Class
End Namespace
