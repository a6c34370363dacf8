''' <summary>
''' Program info: version, user, client and connection of the running program.
''' </summary>
Public Class Page_Info

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        TeBloTitle.Text = strActApplicationTitle
        ' Each value sits on its own line, and the connection line joins server and database with
        ' " | ".
        TeBloInfo.Text = "Version: " & strActVersionsNumber & vbNewLine &
                         "Benutzer: " & strActUsername & vbNewLine &
                         "Mandant: " & strActClientname & vbNewLine &
                         "Verbindung: " & strActServer & " | " & strActDatabase
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        ' Closing passes this page's own component path to SwitchLockScreen with False.
        SwitchLockScreen("Info", "/ValtaRel;component/Main/Page_Info.xaml", False)
    End Sub

End Class
