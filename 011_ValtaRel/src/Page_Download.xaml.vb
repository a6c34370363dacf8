Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Windows
Imports ValtaRel.Mod_LockScreen

Public Class Page_Download

    ''' <summary>
    ''' Counts failed download attempts; the completion handler retries while it is below 3, so one
    ''' failing download is tried four times in all, and ResetPage sets it back to 0.
    ''' </summary>
    Private intVersuche As Integer
    ''' <summary>
    ''' The client of the current download attempt; each retry builds a new one, and it is set to
    ''' Nothing once an attempt ends.
    ''' </summary>
    Private WebC As WebClient
    ''' <summary>
    ''' Set by Abort before cancelling, so that the completion handler treats the cancelled attempt
    ''' as aborted and not as an error to retry.
    ''' </summary>
    Private boolAbort As Boolean
    Private strModulname As String = "Download"

    ''' <summary>
    ''' Starts one asynchronous download attempt from strActDownloadFile to strActDownloadDestFile.
    ''' Progress and completion arrive through the two handlers attached here, and the completion
    ''' handler calls this method again for each retry.
    ''' </summary>
    Private Sub Download_Initialized()

        ' Without a source or a target there is nothing to fetch, so the lock screen is released
        ' at once.
        If IsNothing(strActDownloadDestFile) Or IsNothing(strActDownloadFile) Then
            SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
            Exit Sub
        End If

        WebC = New WebClient
        WebC.Credentials = New NetworkCredential(strFTPUser, strFTPPassword)

        If boolUseProxy Then
            Dim myProxy = New WebProxy(strActProxyServer)
            WebC.Proxy = myProxy
        End If

        AddHandler WebC.DownloadProgressChanged, AddressOf WebC_DownloadProgressChanged
        AddHandler WebC.DownloadFileCompleted, AddressOf WebC_DownloadCompleted

        WebC.DownloadFileAsync(New Uri(strActDownloadFile), strActDownloadDestFile)

    End Sub

    Private Sub WebC_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)

        TeBloTitle.Text = "Download läuft..."
        TeBloDownloadText.Text = "Die erforderlichen Dateien werden heruntergeladen." & vbNewLine & "Bitte haben Sie einen Moment Geduld."
        PB_Loading.Value = e.ProgressPercentage
        TeBloProgressStatus.Text = e.ProgressPercentage & " %"
        ' Byte counts are shown in units of 1,000,000 with one decimal, so 2,500,000 of 10,000,000
        ' bytes reads "2.5 / 10.0 MB" (the separator follows the current culture).
        TeBloProgressStatus2.Text = (e.BytesReceived / 1000000).ToString("N1") & " / " & (e.TotalBytesToReceive / 1000000).ToString("N1") & " MB"

    End Sub

    ''' <summary>
    ''' Puts the texts, the progress bar, the abort flag and the retry counter back to their start
    ''' values after each finished, failed or aborted download.
    ''' </summary>
    Private Sub ResetPage()

        boolAbort = False
        intVersuche = 0
        TeBloTitle.Text = "Download vorbereiten..."
        TeBloDownloadText.Text = "Der Download wird vorbereitet." & vbNewLine & "Bitte haben Sie einen Moment Geduld."
        TeBloProgressStatus.Text = "0 %"
        PB_Loading.Value = 0
        TeBloProgressStatus2.Text = "0 / 0 MB"

    End Sub

    ''' <summary>
    ''' Empties a folder depending on its depth: files first, then each subfolder by recursion, then
    ''' the folder itself. A file named FAQ.zip directly in it is kept; the folder is then not
    ''' empty, so Directory.Delete raises and its message is shown.
    ''' </summary>
    Private Sub DeleteAllFilesAndFolders(ByVal DeleteFolder As String)

        If Directory.Exists(DeleteFolder) Then
            If Directory.Exists(DeleteFolder) Then
                Try
                    For Each Folderfile As String In Directory.GetFiles(DeleteFolder)
                        If Folderfile = DeleteFolder & "\FAQ.zip" Then
                            'Eine geöffnete FAQ darf nicht gelöscht werden.
                        Else
                            File.Delete(Folderfile)
                        End If
                    Next
                    For Each Subfolders As String In Directory.GetDirectories(DeleteFolder)
                        DeleteAllFilesAndFolders(Subfolders)
                    Next
                    Directory.Delete(DeleteFolder)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If

        End If

    End Sub

    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)

        Dim MessageResult = Await ShowMessageBox(CurrentWindow, "Download abbrechen", "Möchten Sie den Download wirklich abbrechen?", "Ja", "Nein", "", "", 0)

        If MessageResult Then

            ' While a client exists, only the cancel is requested; the cleanup runs in
            ' WebC_DownloadCompleted once the cancellation arrives.
            If Not IsNothing(WebC) Then
                boolAbort = True
                WebC.CancelAsync()
            Else
                ResetPage()
                SwitchLockScreen(strModulname, Me.NavigationService.Source.ToString, False)
            End If

        End If

    End Sub

    Private Async Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        If e.NewValue Then

            boolAbort = False
            ' A target file left from an earlier run is removed first. If it cannot be removed, no
            ' download is started.
            If File.Exists(strActDownloadDestFile) Then
                Try
                    File.Delete(strActDownloadDestFile)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End If

            Download_Initialized()

            ' These texts show until the first progress event overwrites them.
            TeBloTitle.Text = "Download vorbereiten..."
            TeBloDownloadText.Text = "Der Download wird vorbereitet." & vbNewLine & "Bitte haben Sie einen Moment Geduld."
            PB_Loading.Value = 0

        End If

    End Sub

    Private Async Sub WebC_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)

        ' An aborted attempt is cleaned up and its partial file deleted, with no retry and no
        ' unpacking.
        If boolAbort Then

            WebC = DirectCast(sender, WebClient)
            WebC.Dispose()
            WebC = Nothing

            Try
                File.Delete(strActDownloadDestFile)
            Catch ex As Exception
                'nix
            End Try

            ResetPage()
            SwitchLockScreen(strModulname, Me.NavigationService.Source.ToString, False)
            Exit Sub

        End If

        If Not IsNothing(e.Error) Then

            ' Gives up after three retries; the lock screen is switched with an empty source and
            ' True, unlike the other exits.
            If intVersuche >= 3 Then

                Await ShowMessageBox(CurrentWindow, "Download fehlgeschlagen", e.Error.Message, "OK", "", "", "", 0)

                WebC = DirectCast(sender, WebClient)
                WebC.Dispose()
                WebC = Nothing
                ResetPage()
                SwitchLockScreen(strModulname, "", True)
                Exit Sub

            Else

                ' Only the old client is disposed here; the WebC field is replaced by the new
                ' client that Download_Initialized creates.
                sender.Dispose()
                sender = Nothing
                Download_Initialized()
                intVersuche += 1
                Exit Sub

            End If

        Else

            If Not IsNothing(sender) Then
                WebC = DirectCast(sender, WebClient)
                WebC.Dispose()
                WebC = Nothing
            End If

        End If

        If File.Exists(strActDownloadDestFile) Then

            TeBloTitle.Text = "Dateien werden entpackt..."
            TeBloDownloadText.Text = "Die heruntergeladenen Dateien werden gerade entpackt." & vbNewLine & "Bitte haben Sie einen Moment Geduld."

            ' DoEvents lets the window draw the new texts before the blocking delete and unpack
            ' work on this thread.
            For i2 As Integer = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Next

            ' The target folder is emptied first, because ExtractToDirectory raises on files that
            ' already exist.
            DeleteAllFilesAndFolders(strActDownloadDestPath)

            System.Threading.Thread.Sleep(1000)

            Try
                ZipFile.ExtractToDirectory(strActDownloadDestFile, strActDownloadDestPath)
                System.Threading.Thread.Sleep(1000)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            File.Delete(strActDownloadDestFile)

        End If

        ResetPage()

        Try

            ' In the settings module the stored page is refreshed, and otherwise the main window.
            ' Any failure is ignored so that the lock screen is still released.
            If strActModul = "Einstellungen" Then
                DicMainPages(lngActDBObjectID).RefreshPage()
            Else
                MainWindow_Global.RefreshPage()
            End If

        Catch
            'Nix
        End Try

        Try
            ' The final unlock runs only when the page still has a navigation source.
            If Not IsNothing(Me.NavigationService.Source) Then
                SwitchLockScreen(strModulname, Me.NavigationService.Source.ToString, False)
            End If
        Catch
            'Nix
        End Try

    End Sub

End Class
