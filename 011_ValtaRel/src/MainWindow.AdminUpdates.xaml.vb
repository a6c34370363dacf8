Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports cyneren.base
Imports ValtaRel.Mod_Funktionen
Imports ValtaRel.ModNotifications
Partial Public Class MainWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Hides the update banner, then waits until the message is closed before restarting the timer,
    ''' so no new update check runs while the message is open.
    ''' </summary>
    Public Async Sub RefreshPage()
        brdNewUpdateAvailable.Visibility = Visibility.Collapsed
        'Update vorbereiten
        Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Update vorbereitet", "Das Update wird beim nächsten Neustart von CYNEREN automatisch eingespielt.", "Ok", "", "", "", 0)
        TimerCheckForUpdates.Start()
    End Sub

    Private Async Sub MI_DeletePic_Click(sender As Object, e As RoutedEventArgs)
        ' ShowMessageBox returns True only for the first button, "Ja"; any other answer leaves the
        ' picture as it is.
        If Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Bild entfernen", "Möchten Sie das Bild wirklich entfernen?", "Ja", "Nein", "", "", 0) Then
            ModImages.DeleteImage(26, lngActUserID)
            ' The header picture of the current user is set again right after the delete, so the
            ' window shows the change without a reload.
            ModImages.SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)
        End If
    End Sub
#Region "Notifikations"
    Private Async Sub BtnNotificationcenter_Click(sender As Object, e As RoutedEventArgs)
        ' The notifications are loaded and awaited first, so the flyout opens with the refreshed
        ' list and the icon switches to its "off" image only after loading ends.
        Await SetNotifications()

        ImgNotification.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/notification_off_white_24px.png"))

        FlyoutNotificationCenter.IsOpen = True
    End Sub
    Private Async Sub BtnRefreshNotifikations_Click(sender As Object, e As RoutedEventArgs)
        Await SetNotifications()
    End Sub
#End Region

    ''' <summary>
    ''' Only a double-click on the image starts this. After a "Ja", the user must enter the password
    ''' from strActPW_DA. The current Windows account is then entered as a new user, and the
    ''' application restarts.
    ''' </summary>
    Private Async Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.ClickCount = 2 Then
            If Await ShowMessageBox(Mod_Funktionen.CurrentWindow,
                                    "Benutzer eintragen",
                                    "Soll der aktuelle Benutzer nun eingetragen werden?",
                                    "Ja",
                                    "Nein", "", "", 0) Then
                Dim Settings = New LoginDialogSettings With {
                    .AffirmativeButtonText = "Weiter",
                    .NegativeButtonText = "Abbrechen",
                    .AnimateHide = False,
                    .AnimateShow = False,
                    .EnablePasswordPreview = False,
                    .ShouldHideUsername = True,
                    .NegativeButtonVisibility = Visibility.Visible,
                    .PasswordWatermark = "Passwort"
                }
                Dim Result As LoginDialogData
                Dim IsRightPW As Boolean = False

                ' Repeats the login dialog until the password matches; a wrong password shows a
                ' message and asks again.
                While Not IsRightPW
                    Result = Await DialogManager.ShowLoginAsync(MainWindow_Global, "Authentifizierung", "Sie müssen sich authentifizieren um fortfahren zu können!" + vbCrLf + "Bitte tragen Sie ein gültiges Passwort ein.", Settings)

                    ' The dialog returns Nothing when it is cancelled, and then the method ends
                    ' without writing anything.
                    If Result IsNot Nothing Then
                        If Result.Password = strActPW_DA Then
                            IsRightPW = True

                        Else
                            Await ShowMessageBox(Mod_Funktionen.CurrentWindow,
                                                 "Falsches Passwort",
                                                 "Die Passwort-Eingabe war nicht korrekt." + vbCrLf + "Bitte versuchen Sie es erneut",
                                                 "Ok", "", "", "", 0)
                        End If

                    Else
                        Exit Sub
                    End If

                End While

                Using conCYNEREN = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The dictionary values are SQL literal text, so text values carry their own
                    ' quotes with apostrophes doubled, and numbers stay unquoted. For example, the
                    ' account O'Neil becomes 'O''Neil'.
                    Dim dctInsert As New Dictionary(Of String, String) From {
                        {
                            "NTUser", "'" & Environment.UserName.Replace("'", "''") & "'"
                        },
                        {
                            "LastYear", lngActYear
                        },
                        {
                            "LastClientID", lngActClientID
                        },
                        {
                            "datCreate", "'" & Functions.FormatDateToSQLDateTime(Now()) & "'"
                        },
                        {
                            "isDeleted", 0
                        },
                        {
                            "HideStartUp", 1
                        }
                    }
                    SQL.InsertInto("tblUser", dctInsert, conCYNEREN)

                    ' The new UserID is read back by account name, client and year. If no row
                    ' matches, the call returns its default 0.
                    Dim lngID = SQL.GetSingleLongFromSQL("SELECT UserID FROM tblUser WHERE NTUser='" & Environment.UserName.Replace("'", "''") & "' AND LastClientID=" & lngActClientID & " AND LastYear=" & lngActYear & "", conCYNEREN, 0)

                    ' With 0, the access rows are skipped and the user row stays without client or
                    ' object access.
                    If lngID > 0 Then
                        dctInsert = New Dictionary(Of String, String) From {
                            {
                                "UserID", lngID
                            },
                            {
                                "ClientID", lngActClientID
                            }
                        }
                        SQL.InsertInto("tblUserClientAccess", dctInsert, conCYNEREN)

                        dctInsert = New Dictionary(Of String, String) From {
                            {
                                "ObjectID", 1212920911
                            },
                            {
                                "UserID", lngID
                            }
                        }
                        SQL.InsertInto("tblUserObjectAccess", dctInsert, conCYNEREN)
                    End If
                End Using
                ' Restart starts a new instance of the application, and Shutdown then closes this
                ' one, so the next start runs with the new user.
                System.Windows.Forms.Application.Restart()
                System.Windows.Application.Current.Shutdown()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Accounts in the matching domain whose user name is in the list below get admin mode at once.
    ''' Everyone else must enter the password.
    ''' </summary>
    Private Async Sub MI_StartAdminMode_Click(sender As Object, e As RoutedEventArgs)
        If Environment.UserDomainName.ToLower = "cyneren" Then
            Dim lstAdmins As New List(Of String) From {
                "k.berger",
                "lena.vogt",
                "petra.sommer",
                "jonas.keller",
                "r.hoffmann",
                "sara.brandt",
                "felix.keller",
                "paul.keller",
                "Praktikant"
            }
            If lstAdmins.Contains(strActUsername) Then
                Mod_Funktionen.SetAdminMode(True, True)
                Exit Sub
            End If
        End If

        Dim Settings = New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .EnablePasswordPreview = False,
            .ShouldHideUsername = True,
            .NegativeButtonVisibility = Visibility.Visible,
            .PasswordWatermark = "Passwort"
        }
        Dim Result As LoginDialogData
        Dim IsRightPW As Boolean = False

        While Not IsRightPW
            Result = Await DialogManager.ShowLoginAsync(MainWindow_Global, "Authentifizierung", "Sie müssen sich authentifizieren um fortfahren zu können!" + vbCrLf + "Bitte tragen Sie ein gültiges Passwort ein.", Settings)

            ' A cancelled dialog (Nothing) also sets IsRightPW, but only so that the loop ends;
            ' admin mode is set only in the branch where the password matches.
            If Result IsNot Nothing Then
                If Result.Password = strActPW_DA Then
                    IsRightPW = True
                    Mod_Funktionen.SetAdminMode(True, True)
                Else
                    Await ShowMessageBox(Mod_Funktionen.CurrentWindow,
                                         "Falsches Passwort",
                                         "Die Passwort-Eingabe war nicht korrekt." + vbCrLf + "Bitte versuchen Sie es erneut",
                                         "Ok", "", "", "", 0)
                End If

            Else
                IsRightPW = True
            End If

        End While
    End Sub

    ''' <summary>
    ''' Startup step of RunBackgroundStartupProceduresAsync: hooks Timer_CheckForUpdates_Tick to
    ''' TimerCheckForUpdates and starts it. The timer starts with interval 0, so the first tick checks
    ''' at once and sets the 5-minute interval; BrdNewUpdateAvailable_Click stops it for the download
    ''' and RefreshPage starts it again. The timer belongs to the UI thread, so it is started through
    ''' that thread's dispatcher. The check asks only the update server; SQLConn is not needed.
    ''' </summary>
    Private Sub StartUpdate(SQLConn As SqlClient.SqlConnection)
        ' Invoke runs the block on the UI thread and waits for it, so the handler is attached and
        ' the timer is running before the startup step goes on.
        Dispatcher.Invoke(Sub()
                              AddHandler TimerCheckForUpdates.Tick, AddressOf Timer_CheckForUpdates_Tick
                              TimerCheckForUpdates.Start()
                          End Sub)
    End Sub

    Private Async Sub Timer_CheckForUpdates_Tick()
        ' Interval.Minutes is only the minutes part of the TimeSpan. It is 0 on the first tick,
        ' which then sets 5 minutes, so every later tick comes five minutes after the previous
        ' one.
        If TimerCheckForUpdates.Interval.Minutes = 0 Then
            TimerCheckForUpdates.Interval = TimeSpan.FromMinutes(5)
        End If

        Dim Pfad As String = "https://updates.example/downloads/ValtaRel/ValtaRel.zip"
        ' Trailing backslashes are trimmed before the subfolder is appended, so "C:\Backend\" and
        ' "C:\Backend" both give "C:\Backend\FE\Module\ValtaRel".
        Dim target As String = strActBackendPath.TrimEnd("\"c) & "\FE\Module\ValtaRel"

        ' The download and extraction run on a thread pool thread so the window stays responsive.
        ' After the Await, the code is back on the UI thread, where the banner can be changed.
        If Await Task.Run(Function() DownloadAndExtractZipToDir(Pfad, target)) Then
            ' A successful extraction shows the banner. A False result hides it again, even if an
            ' earlier tick had shown it.
            brdNewUpdateAvailable.Visibility = Visibility.Visible
        Else
            brdNewUpdateAvailable.Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
