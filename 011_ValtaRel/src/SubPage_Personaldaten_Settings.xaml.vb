' Settings subpage handlers: cancel and save both call SwitchLockScreen with empty texts and
' differ only in the flag.
Imports System.Windows

Partial Class SubPage_Personaldaten_Settings
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim value As Boolean = e.NewValue
    End Sub


    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("", "", False)
    End Sub


    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("", "", True)
    End Sub

End Class
