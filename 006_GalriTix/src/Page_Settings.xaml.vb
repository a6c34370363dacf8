' Settings page that copies program-wide flags into its checkboxes each time it becomes visible,
' and passes checkbox clicks on to shared handlers or sets the flags directly. Admin mode is
' entered through a separate password page and left by restoring the saved version value, window
' title and banner. Proxy changes are copied from the controls into shared state, checked as a
' URI, stored by SaveProxy and followed by an offer to restart, since they take effect only at
' startup.
Imports System.Windows
Imports DotSpatial.Topology

Public Class Page_Settings

  Private Sub Page_Initialized(sender As Object, e As EventArgs)
    ' Publishes this instance through a shared reference so that code outside the page can reach
    ' its controls.
    Member_Page_Settings = Me
  End Sub

  Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
    ' Only the change to visible refreshes the controls, so flags changed elsewhere while the page
    ' was hidden show correctly when it is reopened.
    If e.NewValue Then
      cboLoadDynamicGraphics.IsChecked = boolLoadDynamicGraphics
      cboDrawPointOutline.IsChecked = boolDrawPointOutline
      cboCheckDrawTextsymbol.IsChecked = boolDrawTextsymbol
      cboProxy.IsChecked = boolUseProxy
      cboCheckAdminMode.IsChecked = boolAdminMode

      ' This sentinel address is shown as an empty field rather than displayed literally.
      If strActProxyServer = "http://0.0.0.0:0" Then
        txtProxyadress.Text = ""
      Else
        txtProxyadress.Text = strActProxyServer
      End If
    End If
  End Sub

  Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
    SwitchLockScreen("Settings", "", True)
  End Sub

  Private Sub cboCheckDrawTextsymbol_Click(sender As Object, e As RoutedEventArgs)
    CheckDrawTextsymbol(sender, e)
  End Sub

  Private Sub cboLoadDynamicGraphics_Click(sender As Object, e As RoutedEventArgs)
    CheckLoadDynamicGraphics(sender, e)
  End Sub

  Private Sub cboDrawPointOutline_Click(sender As Object, e As RoutedEventArgs)
    CheckDrawPointOutline(sender, e)
  End Sub

  Private Sub cboCheckAdminMode_Click(sender As Object, e As RoutedEventArgs)
    ' Checking the box does not set boolAdminMode here; the settings screen is closed and the
    ' password page opened, and that page decides whether the mode is granted.
    If cboCheckAdminMode.IsChecked Then
      SwitchLockScreen("Settings","",True)
      SwitchLockScreen("Password", "/GalriTix;component/Page_Passwort.xaml", True)
    Else
      'Checkbox auf Null setzen damit bei erneutem PW-Erzeugnis auch die Checkbox false ist
      boolAdminMode = False
      ' Leaving admin mode restores the version byte and title captured before it was entered, and
      ' hides the admin banner.
      ByteVersion = byteOldVersion
      Member_MainWindows.Title = strOldTitle
      Member_MainWindows.brdAdminMode.Visibility = Visibility.Collapsed
    End If
    

  End Sub

  Private Async Sub cboProxy_Click(sender As Object, e As RoutedEventArgs)

    ' Only clearing the box acts at once, switching the proxy off and saving; ticking it has no
    ' effect until the save button is used.
    If cboProxy.IsChecked = False Then

      If cboProxy.IsChecked Then
        boolUseProxy = True
      Else
        boolUseProxy = False
      End If
      ' The address text is stored even while the proxy is switched off, so it is kept for later
      ' use.
      strActProxyServer = txtProxyadress.Text

      If SaveProxy() Then

        Dim mySettings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings() With {
                          .AffirmativeButtonText = "Ja",
                          .NegativeButtonText = "Nein",
                          .DefaultButtonFocus = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Negative,
                          .AnimateHide = False,
                          .AnimateShow = False
                          }

        Dim Status = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(CType(System.Windows.Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow),
                                                                                         "Proxyeinstellungen speichern",
                                                                                         "Damit die Änderungen wirksam werden, müssen Sie das Programm neustarten" & vbCrLf & "Möchten Sie das Programm jetzt neustarten?",
                                                                                         MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
        ' Restart launches a new process before Shutdown ends the current WPF application;
        ' answering no leaves the change inactive until the next start.
        If Status = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
          System.Windows.Forms.Application.Restart()
          System.Windows.Application.Current.Shutdown()
        End If

      End If

    End If
  End Sub

  Private Async Sub btnSaveProxy_Click(sender As Object, e As RoutedEventArgs)

    If cboProxy.IsChecked Then
      boolUseProxy = True
    Else
      boolUseProxy = False
    End If
    strActProxyServer = txtProxyadress.Text

    Try
      ' Creating the Uri only checks the text; on a malformed address the exception message is
      ' shown and nothing is saved, although the shared flag and address were already updated
      ' above.
      Dim MyUri As New System.Uri(strActProxyServer)
    Catch ex As Exception
      MsgBox(ex.Message)
      Exit Sub
    End Try

    ' The restart prompt appears only when SaveProxy reports success.
    If SaveProxy() Then

      Dim mySettings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings() With {
                        .AffirmativeButtonText = "Ja",
                        .NegativeButtonText = "Nein",
                        .DefaultButtonFocus = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Negative,
                        .AnimateHide = False,
                        .AnimateShow = False
                        }

      Dim Status = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(CType(System.Windows.Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow),
                                                                                       "Proxyeinstellungen speichern",
                                                                                       "Damit die Änderungen wirksam werden, müssen Sie das Programm neustarten" & vbCrLf & "Möchten Sie das Programm jetzt neustarten?",
                                                                                       MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
      If Status = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
        System.Windows.Forms.Application.Restart()
        System.Windows.Application.Current.Shutdown()
      End If

    End If

  End Sub
End Class
