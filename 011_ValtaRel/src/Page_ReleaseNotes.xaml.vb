' Shows the running build's version and file date on the release-notes page and opens an external
' changelog page when the version-info border is clicked. The search button asks whether to
' download an update, either at once when the main window's update indicator is already visible or
' after a timestamp check on a background task. A yes answer fills the shared download source,
' target file and target folder, then calls MakeFunction with 84.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class Page_ReleaseNotes

    Private brdVersionsinfo As Border

    ''' <summary>
    ''' Content is read once at initialization, so the mouse handler is attached to the hosted
    ''' border itself rather than to the user control.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim objBorder As Border
        objBorder = UC_Versionsinfo.Content
        brdVersionsinfo = objBorder
        AddHandler brdVersionsinfo.MouseDown, AddressOf UC_MouseDown
    End Sub

    Private Sub UC_MouseDown(sender As Object, e As RoutedEventArgs)
        System.Diagnostics.Process.Start("https://wiki.cyneren.example/4kjcfLF1WzUcpPbXiT2F/changelog/readme/readme")
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is a boxed Boolean; the labels refresh each time the page becomes visible, and
        ' the date is the last write time of the file found at the application path plus the app
        ' domain's friendly name.
        If e.NewValue Then
            TeBloVersion.Text = ActAppInfo.FileVersion.ToString
            TeBloVersionDate.UC_Title = "vom " & New FileInfo(strActApplicationPath & AppDomain.CurrentDomain.FriendlyName).LastWriteTime
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        Call MakeFunction(81, "OpenUpdateTab")
        Call Abort(Nothing, Nothing)
    End Sub 'MI_Edit_Click

    Private Async Sub btnSearchUpdate_Click(sender As Object, e As RoutedEventArgs)
        ' With the indicator already visible, no timestamp check runs and the user is asked
        ' straight away.
        If MainWindow_Global.brdNewUpdateAvailable.Visibility = Visibility.Visible Then
            If Await ShowMessageBox(CurrentWindow, "Es stehen Updates zur Verfügung", "Es wurden Updates gefunden." & vbCrLf & "Soll das Update nun heruntergeladen werden?", "Ja", "Nein", "", "", 0) Then
                strActDownloadFile = "https://www.cyneren.example/downloads/ValtaRel/ValtaRel.zip"
                ' The zip name includes the user ID. For example, user 42 gets ValtaRel_42_.zip.
                strActDownloadDestFile = strActApplicationPath & "ValtaRel_" & lngActUserID & "_.zip"
                strActDownloadDestPath = strActBackendPath.TrimEnd("\"c) & "\FE\Module\ValtaRel"
                ' The three shared download values are set before this call because the call
                ' itself passes no download details.
                Call MakeFunction(84, "")
                btnSearchUpdate.Content = "Nach Updates suchen"
            End If
        Else
            Dim u As String = "https://www.cyneren.example/downloads/ValtaRel/ValtaRel.zip"
            Dim downloadpath As String = strActBackendPath.TrimEnd("\"c) & "\FE\Module\ValtaRel"

            ' The caption doubles as a busy flag: while it reads "suchen..." further clicks do
            ' nothing, and every branch below sets it back.
            If Not btnSearchUpdate.Content = "suchen..." Then
                btnSearchUpdate.Content = "suchen..."

                ' CheckTimeStamps runs on a worker thread so the window stays responsive; True
                ' selects the update prompt.
                Dim newversion As Boolean = Await Task.Run(Function() CheckTimeStamps(u, downloadpath))
                If newversion Then
                    btnSearchUpdate.Content = "Nach Updates suchen"
                    If Await ShowMessageBox(CurrentWindow, "Es stehen Updates zur Verfügung", "Es wurden Updates gefunden." & vbCrLf & "Soll das Update nun heruntergeladen werden?", "Ja", "Nein", "", "", 0) Then
                        strActDownloadFile = u
                        strActDownloadDestFile = strActApplicationPath & "ValtaRel_" & lngActUserID & "_.zip"
                        strActDownloadDestPath = downloadpath
                        Call MakeFunction(84, "")
                    End If
                Else
                    btnSearchUpdate.Content = "Nach Updates suchen"
                    ' Even when no update is found, the user may fetch the latest package again
                    ' into the same targets.
                    If Await ShowMessageBox(CurrentWindow, "Keine Updates gefunden", "Möchten Sie die letzte Version herunterladen?", "Ja", "Nein", "", "", 0) Then
                        strActDownloadFile = u
                        strActDownloadDestFile = strActApplicationPath & "ValtaRel_" & lngActUserID & "_.zip"
                        strActDownloadDestPath = downloadpath
                        Call MakeFunction(84, "")
                    End If
                End If
            End If
        End If
    End Sub

End Class
