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
