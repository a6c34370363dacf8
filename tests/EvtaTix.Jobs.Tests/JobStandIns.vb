' Test-only stand-ins for what 005's MainWindow.xaml.vb and its reports touch beyond their own code: the window's XAML
' elements (ribbon items, preview), RoutedEventArgs and DispatcherTimer (WPF does not load under Mono), the message box,
' Environment.Exit (noted, the process goes on) and the shell that opens a file (noted). Names in namespace EvtaTix win
' over the files' imported ones.
Partial Public Class MainWindow
    Public WithEvents btnRestoreReport, btnLargePictures, btnShowPictures, btnDuplexdruck, btnZeitformat, btnDetails,
        btnOnlyLastPage, btnDetailbands, btnExportSinglePDF, btnHilfe As New Knopf
    Public ReadOnly documentPreview1 As New Vorschau
    Public brdLoading, ImgPage2, txtLoading, TeBloTitle, Title, WindowState, Dispatcher As Object
    Public Versteckt As Boolean

    Public Sub Hide()
        Versteckt = True
    End Sub
End Class

Public Class Knopf
    Public IsEnabled, IsVisible As Boolean
    Public IsChecked As Boolean?
    Public Event ItemClick(sender As Object, e As Object)
    Public Event CheckedChanged(sender As Object, e As Object)
    Public Event Loaded(sender As Object, e As Object)
End Class

Public Class Vorschau
    Public DocumentSource As Object
End Class

Public Class RoutedEventArgs
    Inherits EventArgs
End Class

Public Class DispatcherTimer
    Public Event Tick(sender As Object, e As EventArgs)
    Public Sub Start()
    End Sub
    Public Sub [Stop]()
    End Sub
End Class

Public Module Meldungen
    Public ReadOnly Texte As New List(Of String)

    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Texte.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
End Module

Public NotInheritable Class Environment
    Public Shared ReadOnly Property NewLine As String = System.Environment.NewLine
    Public Shared Beendet As Integer?

    Public Enum SpecialFolder
        Desktop = System.Environment.SpecialFolder.Desktop
    End Enum

    Public Shared Function GetFolderPath(Ordner As SpecialFolder) As String
        Return System.Environment.GetFolderPath(CType(Ordner, System.Environment.SpecialFolder))
    End Function

    Public Shared Sub [Exit](exitCode As Integer)
        Beendet = exitCode
    End Sub
End Class

''' <summary>Starts programs as Process does; a file handed to the shell (UseShellExecute) is only noted.</summary>
Public Class Process
    Inherits System.Diagnostics.Process
    Public Shared ReadOnly Geoeffnet As New List(Of String)

    Public Shared Shadows Function Start(Info As ProcessStartInfo) As Process
        If Info.UseShellExecute Then
            Geoeffnet.Add(Info.FileName)
            Return Nothing
        End If
        Dim p As New Process With {.StartInfo = Info}
        DirectCast(p, System.Diagnostics.Process).Start()
        Return p
    End Function
End Class
