' Code-behind for a password page that puts the main window into admin mode when the entry
' matches, and otherwise keeps admin mode off.
Imports System.Windows

Public Class Page_Passwort

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Clears the box each time the page is shown, so a previous entry is never left in it.
        If e.NewValue Then
            txtPassword.Password = ""
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Password", "", True)
    End Sub

    Private Sub btnAdminActivate_Click(sender As Object, e As RoutedEventArgs)
        Dim strActPW As String = "ADMIN_PASSWORD_PLACEHOLDER"

        ' On a match, the current version and title are saved before ByteVersion becomes 3 and the
        ' window swaps its child area for the admin area.
        If txtPassword.Password = strActPW Then
            Member_Page_Settings.cboCheckAdminMode.IsChecked = True
            boolAdminMode = True
            byteOldVersion = ByteVersion
            strOldTitle = Member_MainWindows.Title
            GalriTix.ByteVersion = 3
            Member_MainWindows.Title = "GALRITIX | ADMIN"
            Member_MainWindows.brdChildForm.Visibility = Visibility.Hidden
            Member_MainWindows.brdAdminMode.Visibility = Visibility.Visible
            SwitchLockScreen("Password", "", True)

        Else
            ' A wrong entry also unticks the settings checkbox, keeping it in line with
            ' boolAdminMode.
            Member_Page_Settings.cboCheckAdminMode.IsChecked = False
            boolAdminMode = False

        End If

    End Sub

End Class
