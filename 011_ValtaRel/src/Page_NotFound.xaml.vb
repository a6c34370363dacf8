''' <summary>
''' Interaktionslogik für Page_NotFound.xaml
''' </summary>
Public Class Page_NotFound
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Closes whichever tab is currently selected in the main window's tab control.
        MainWindow_Global.TabControl_Main.Items.Remove(MainWindow_Global.TabControl_Main.SelectedItem)
        ' Then selects the first remaining tab.
        MainWindow_Global.TabControl_Main.SelectedIndex = 0
    End Sub
End Class
