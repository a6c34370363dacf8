Imports System.Reflection
Imports System.Security.Claims
Imports System.Threading
Imports System.Windows.Forms
Imports FubarDev.FtpServer
Imports FubarDev.FtpServer.AccountManagement
Imports FubarDev.FtpServer.FileSystem.DotNet
Imports Microsoft.Extensions.DependencyInjection

' The upload as the form runs it against a loopback FTP server on port 21 (the port SafeUpload's FTP setting uses),
' which takes the user name the code logs in with; the host name is pointed at the loopback address.
Partial Public Class SafeUploadTests
    ''' <summary>
    ''' Login check for the test FTP server: only the user name "uploaduser" is accepted, with any
    ''' password, and it gets a principal with a name claim; every other name is an invalid login.
    ''' </summary>
    Private Class UploadUser
        Implements IMembershipProvider
        Public Function ValidateUserAsync(username As String, password As String) As Task(Of MemberValidationResult) Implements IMembershipProvider.ValidateUserAsync
            If username <> "uploaduser" Then Return Task.FromResult(New MemberValidationResult(MemberValidationStatus.InvalidLogin))
            Return Task.FromResult(New MemberValidationResult(MemberValidationStatus.AuthenticatedUser, New ClaimsPrincipal(New ClaimsIdentity({New Claim(ClaimTypes.Name, username)}, "test"))))
        End Function
    End Class

    ''' <summary>Runs test(shown form, server root) with an FTP server on 127.0.0.1:21 holding /httpdocs/CynerenFTP/{Upload,Datenbanken_SafeUpload}.</summary>
    Private Shared Sub MitFtpServer(test As Action(Of Global.SafeUpload.SafeUpload, String))
        ' The server root gets the folder tree the form works in: uploads land under Upload, and
        ' the asserts look for finished data under Datenbanken_SafeUpload.
        Dim strRoot = NewFolder()
        Directory.CreateDirectory(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Upload"))
        Directory.CreateDirectory(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Datenbanken_SafeUpload"))
        Dim services As New ServiceCollection()
        services.AddLogging()
        services.Configure(Of DotNetFileSystemOptions)(Sub(o) o.RootPath = strRoot)
        services.Configure(Of FtpServerOptions)(Sub(o)
                                                    o.ServerAddress = "127.0.0.1"
                                                    ' The port is fixed at 21 rather than 0 because the
                                                    ' form connects on its own FTP port and the test
                                                    ' cannot hand it another one.
                                                    o.Port = 21
                                                End Sub)
        services.AddFtpServer(Function(b) b.UseDotNetFileSystem())
        ' Registers the user check above as the server's membership provider.
        services.AddSingleton(Of IMembershipProvider, UploadUser)()
        Dim provider = services.BuildServiceProvider()
        Dim host = provider.GetRequiredService(Of IFtpServerHost)()
        ' Blocks until the listener runs; the returned port is not needed because it is 21.
        StartFtpServer(provider)
        Try
            Using frm As New Global.SafeUpload.SafeUpload
                ' The form is shown so its controls are laid out and visible, as the button hit
                ' test in the first test needs.
                frm.Show()
                Dim t = GetType(Global.SafeUpload.SafeUpload)
                ' The host field is set after construction, so it replaces whatever the form chose
                ' and points the upload at the loopback server.
                t.GetField("strHost", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, "127.0.0.1")
                Dim dict = CType(t.GetField("dictSettings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Dictionary(Of String, String))
                ' The settings dictionary is changed in place: FTP as the protocol and a direct
                ' connection without a proxy.
                dict("Protocol") = "FTP"
                dict("Proxy") = "Direkte Verbindung"
                test(frm, strRoot)
            End Using
        Finally
            ' This cleanup also runs when the test fails, so the fixed port is released before the
            ' next test starts its own server.
            host.StopAsync(CancellationToken.None).Wait()
            Try
                provider.Dispose()
            Catch ex As InvalidOperationException
            End Try
        End Try
    End Sub

    <Fact>
    Public Sub Upload_AbbrechenIsOnTopWhileTheUploadRuns()
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' the upload folder's name holds the date
        Dim strFile = Path.Combine(NewFolder(), "daten.bin")
        ' New Byte(999999) gives 1,000,000 bytes, enough to keep the upload running across several
        ' timer ticks.
        File.WriteAllBytes(strFile, New Byte(999999) {})
        ' Puts the stubs/cmd folder, five levels above the binaries, at the front of PATH, so
        ' programs called by name are looked up there first.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/cmd")) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        MitFtpServer(Sub(frm, strRoot)
                         CType(Member(frm, "tbName"), TextBox).Text = "Tester"
                         CType(Member(frm, "tbGrund"), TextBox).Text = "Test"
                         Dim lvw = CType(Member(frm, "lvwDateien"), ListView)
                         ' The list is cleared so only the test file goes up; the final assert
                         ' expects exactly one matching file on the server.
                         lvw.Items.Clear()
                         lvw.Items.Add(strFile)
                         Dim btn = CType(Member(frm, "btnDateienUebertragen"), Button)
                         ' While the upload runs, a click on the button's middle must reach the button ("Abbrechen").
                         Dim boolOben As Boolean? = Nothing
                         ' A failed upload shows its MsgBox on the upload thread and the click waits for it: it is answered
                         ' and its text kept, so the test fails on it instead of waiting for ever.
                         Dim Meldungen As New List(Of String)
                         ' The timer ticks on the UI thread while PerformClick is still running,
                         ' so the click keeps messages flowing; each tick checks the button and
                         ' closes any message box.
                         Dim timer As New Windows.Forms.Timer With {.Interval = 1}
                         AddHandler timer.Tick, Sub()
                                                    ' Hit test at the button's centre in form
                                                    ' coordinates: GetChildAtPoint returns the topmost
                                                    ' child there, so a control lying over the button
                                                    ' gives a different result. Only the first tick that
                                                    ' sees "Abbrechen" records the answer, because
                                                    ' boolOben is no longer Nothing after it.
                                                    If btn.Text = "Abbrechen" AndAlso boolOben Is Nothing Then boolOben = frm.GetChildAtPoint(New Drawing.Point(btn.Left + btn.Width \ 2, btn.Top + btn.Height \ 2)) Is btn
                                                    MeldungenSchliessen(frm, Meldungen)
                                                End Sub
                         timer.Start()
                         btn.PerformClick() ' "Hochladen": runs until the upload is done
                         timer.Stop()
                         ' Checked before the button, so a failed upload shows up as its message
                         ' rather than as a missing hit-test result.
                         Assert.Empty(Meldungen)
                         Assert.True(boolOben)
                         Assert.Equal("Beenden", btn.Text)
                         ' Searched in all subfolders because the upload folder's name includes
                         ' the date and cannot be predicted here.
                         Assert.Single(Directory.GetFiles(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Datenbanken_SafeUpload"), "daten.bin*.cyneren", SearchOption.AllDirectories))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Upload_Cancelled_EndsWithoutErrorAndRemovesTheFolderFromTheServer()
        ' A local upload folder as the form leaves it before the transfer: a protocol file and an
        ' encrypted archive.
        Dim strLocal = Path.Combine(NewFolder(), "Tester_1")
        Directory.CreateDirectory(strLocal)
        File.WriteAllText(Path.Combine(strLocal, "Protokoll.txt"), "Name: Tester")
        File.WriteAllBytes(Path.Combine(strLocal, "a.7z.cyneren"), New Byte(999999) {})
        MitFtpServer(Sub(frm, strRoot)
                         Dim t = GetType(Global.SafeUpload.SafeUpload)
                         ' Sets the fields WinSCPUpload reads, so the test can call the transfer
                         ' step on its own, without the packing steps before it.
                         t.GetField("strUploadDirectory", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, strLocal & "\")
                         t.GetField("strUploadFolder", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, "Tester_1")
                         t.GetField("boolAbort", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, True) ' "Abbrechen" was clicked
                         ' Runs on a background thread as the form does; Join(60000) limits the
                         ' wait, and a hung thread cannot keep the test process alive.
                         Dim upload As New Thread(Sub() t.GetMethod("WinSCPUpload", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)) With {.IsBackground = True}
                         upload.Start()
                         Assert.True(upload.Join(60000))
                         ' A cancelled upload does not count as an error.
                         Assert.False(CBool(t.GetField("boolError", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                         ' The cancel removes the partly uploaded folder from Upload, and nothing
                         ' reaches Datenbanken_SafeUpload.
                         Assert.False(Directory.Exists(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Upload", "Tester_1")))
                         Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Datenbanken_SafeUpload")))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Upload_AFileThatFailsToTransferIsReportedAsAnError()
        Dim strLocal = Path.Combine(NewFolder(), "Tester_2")
        Directory.CreateDirectory(strLocal)
        File.WriteAllText(Path.Combine(strLocal, "Protokoll.txt"), "Name: Tester")
        ' New Byte(999) gives 1,000 bytes.
        File.WriteAllBytes(Path.Combine(strLocal, "a.7z.cyneren"), New Byte(999) {})
        MitFtpServer(Sub(frm, strRoot)
                         ' The server cannot store a.7z.cyneren: a folder of that name stands in its place.
                         Directory.CreateDirectory(Path.Combine(strRoot, "httpdocs", "CynerenFTP", "Upload", "Tester_2", "a.7z.cyneren"))
                         Dim t = GetType(Global.SafeUpload.SafeUpload)
                         t.GetField("strUploadDirectory", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, strLocal & "\")
                         t.GetField("strUploadFolder", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, "Tester_2")
                         t.GetField("strSpecialText", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, "Dateien hochladen (100%)")
                         Dim upload As New Thread(Sub() t.GetMethod("WinSCPUpload", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)) With {.IsBackground = True}
                         upload.Start()
                         Dim Meldungen As New List(Of String)
                         Dim intWarten = 0
                         ' Polls every 100 ms for up to 601 rounds, about 60 seconds, closing
                         ' message boxes between polls, because the upload thread cannot finish
                         ' until its error box is closed.
                         Do Until upload.Join(100) OrElse intWarten > 600
                             MeldungenSchliessen(frm, Meldungen) ' the error box waits on the upload thread
                             intWarten += 1
                         Loop
                         ' Exactly one message is expected, and it must be the transfer error.
                         Assert.StartsWith("Fehler beim Übertragen der Daten.", Meldungen.Single())
                         Assert.True(CBool(t.GetField("boolError", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                     End Sub)
    End Sub
End Class
