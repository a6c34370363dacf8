' Backs the proxy and tab logic of a settings page. Saving reads the proxy toggle and server text
' into shared fields, checks that the server parses as a Uri, persists it through SaveProxy and
' offers a restart. Changing tabs scrolls SV_Info to the top and recolours the headers. Selecting
' the last tab locks the admin view until the login dialog's password matches strActPW_DA.
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainPage_MainSettings
    Inherits Page


    Private Async Sub btnSaveProxy_Click(sender As Object, e As RoutedEventArgs)
        ' The switch is reached by position (third child of the content's child), so the TSB_Proxy
        ' layout must keep that order.
        If TSB_Proxy.Content.child.children(2).IsOn = True Then
            boolUseProxy = True
        Else
            boolUseProxy = False
        End If
        strActProxyServer = UC_Proxy.Content.children(0).Text

        ' The Uri is built only to validate. An empty or relative address throws and leaves before
        ' saving, though both fields above are already changed in memory.
        Try
            Dim uriProxyTestResult As New Uri(strActProxyServer)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        ' Application.Restart starts a new instance and Shutdown then ends this one.
        If SaveProxy() Then
            If Await ShowMessageBox(CurrentWindow, "Proxyeinstellungen speichern", "Damit die Änderungen wirksam werden, müssen Sie das Programm neustarten" & vbCrLf & "Möchten Sie das Programm jetzt neustarten?", "Ja", "Nein", "", "", 0) = True Then
                System.Windows.Forms.Application.Restart()
                Application.Current.Shutdown()
            End If
        End If
    End Sub

    Private Async Sub btnUpdateApp_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Async Sub MetroAnimatedTabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If MATC.SelectedIndex >= 0 Then

            SV_Info.ScrollToTop()

            'Set the Header Forecolor
            Call SetMTCForecolor(sender, Nothing)

            'AdminMode check

            If MATC.SelectedIndex = MATC.Items.Count - 1 Then
                ' The admin view stays blurred and disabled while the login runs, so nothing in it
                ' can be used before authentication.
                SVAdmin.Effect = LoginEffect
                SVAdmin.IsEnabled = False

                If boolAdminMode = False Then
                    'Login-Dialog hier
                    Dim loginDialog As New MahApps.Metro.Controls.Dialogs.LoginDialogSettings()

                    loginDialog.AffirmativeButtonText = "Weiter"
                    loginDialog.NegativeButtonText = "Abbrechen"
                    loginDialog.AnimateHide = False
                    loginDialog.AnimateShow = False
                    loginDialog.EnablePasswordPreview = False
                    loginDialog.ShouldHideUsername = True
                    loginDialog.NegativeButtonVisibility = Windows.Visibility.Visible
                    loginDialog.PasswordWatermark = "Passwort"

                    Dim boolLoginCorrect As Boolean = False
                    ' The dialog repeats until the password matches. Cancelling returns Nothing
                    ' and exits, which leaves the admin view locked.
                    While boolLoginCorrect = False
                        Dim loginDialogResult As MahApps.Metro.Controls.Dialogs.LoginDialogData = Await DialogManager.ShowLoginAsync(MainWindow_Global, "Authentifizierung", "Sie müssen sich authentifizieren um fortfahren zu können!" + vbCrLf + "Bitte tragen Sie ein gültiges Passwort ein.", loginDialog)

                        If Not loginDialogResult Is Nothing Then
                            Dim customPassword = loginDialogResult.Password

                            If customPassword = strActPW_DA Then
                                boolLoginCorrect = True
                            Else
                                Await ShowMessageBox(CurrentWindow, "Falsches Passwort", "Die Passwort-Eingabe war nicht korrekt." + vbCrLf + "Bitte versuchen Sie es erneut", "Ok", "", "", "", 0)
                            End If
                        Else
                            Exit Sub
                        End If
                    End While
                End If

                SVAdmin.Effect = Nothing
                SVAdmin.IsEnabled = True

                ' The versions load only while this flag is False, so they are not fetched again
                ' on each visit.
                If boolCynerenUserVersionsLoaded = False Then
                    LoadCynerenUserVersions()
                End If
            End If
        End If
    End Sub

End Class
