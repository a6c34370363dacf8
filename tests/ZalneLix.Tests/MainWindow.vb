' Stands in for 012's WPF MainWindow, which cannot load under Mono: only the names the linked modules reach.
Public Class MainWindow
    Public boolFindParameter As Boolean
    Public brdLoading, PB_Loading, PB_Loading_Percent, PB_Title, TeBloSSTitle, txtFlyout_InfoText, brdFlyout_InfoColor, FlyoutHinweis As Object
    Public Function FindResource(Key As Object) As Object
        Return Nothing
    End Function
End Class

' WPF's Visibility and an element of the window (loading border, bar, text, image), for RefreshBorder and ReadMobileTB.
Public Enum Visibility
    Visible
    Hidden
    Collapsed
End Enum

Public Class Anzeige
    Public Visibility As Visibility = Visibility.Collapsed
    Public Value As Object
    Public Text As String
    Public Source As Object
End Class

' MsgBox of the linked modules: keeps the text instead of waiting for a click.
Public Module Meldung
    Public Meldungen As New List(Of String)
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
End Module
