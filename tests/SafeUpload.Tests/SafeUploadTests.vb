Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports cyneren.base
Imports FubarDev.FtpServer
Imports FubarDev.FtpServer.FileSystem.DotNet
Imports Microsoft.Extensions.DependencyInjection

' Jobs of SafeUpload: settings with the 3DES-encrypted proxy password, the name rule, the command line "1;name;file…"
' (decrypt), unpacking a 7-Zip archive and the upload through WinSCP (here its stand-in) to a loopback FTP server.
<Collection("SafeUpload")>
Public Class SafeUploadTests
    ''' <summary>
    ''' Returns a new, empty, GUID-named temp folder on each call.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim strDir = Path.Combine(Path.GetTempPath(), "SafeUpload_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    ''' <summary>
    ''' Looks the name up as a non-public property first, which covers the controls; otherwise it
    ''' calls a non-public parameterless method of that name and returns its result, so Member(frm,
    ''' "SaveSettings") runs the method. If neither exists, the call on Nothing throws.
    ''' </summary>
    Private Shared Function Member(frm As Form, strName As String) As Object
        Dim t = frm.GetType()
        Dim p = t.GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance)
        If p IsNot Nothing Then Return p.GetValue(frm)
        Return t.GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Function

    ''' <summary>Answers the message boxes open beside frm as a user would (MsgBox waits for a click on the thread that
    ''' showed it): their texts go to Meldungen, the boxes are closed.</summary>
    Friend Shared Sub MeldungenSchliessen(frm As Form, Meldungen As List(Of String))
        ' ToList takes a snapshot first, because closing forms changes Application.OpenForms
        ' during the loop; every open form except frm is treated as a message box.
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot frm).ToList()
            ' A form without a msgbox_text field adds Nothing, because of the ?. operator.
            Meldungen.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)))
            ' Invoke runs Close on the thread that owns the box, which may be the upload thread,
            ' and waits until it has been done.
            f.Invoke(New MethodInvoker(AddressOf f.Close))
        Next
    End Sub

    <Fact>
    Public Sub Settings_ProxyPasswordIsStoredEncryptedAndReadBack()
        ' The settings file lives in a fresh temp folder, so the test reads and writes only its
        ' own file.
        Dim strIni = Path.Combine(NewFolder(), "Config.ini")
        Using frm As New Global.SafeUpload.SafeUpload
            GetType(Global.SafeUpload.SafeUpload).GetField("strIniPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, strIni)
            CType(Member(frm, "tb_ProxyPW"), TextBox).Text = "geheim 123"
            Member(frm, "SaveSettings")
            Dim strLine = File.ReadAllLines(strIni).Single(Function(l) l.StartsWith("ProxyPW="))
            ' The stored line must be neither the plain text nor empty; the exact encrypted value
            ' is not checked.
            Assert.NotEqual("ProxyPW=geheim 123", strLine)
            Assert.NotEqual("ProxyPW=", strLine)

            ' The box is cleared, so the restored text can only come from reading the file.
            CType(Member(frm, "tb_ProxyPW"), TextBox).Text = ""
            Member(frm, "ReadSettings")
            Assert.Equal("geheim 123", CType(Member(frm, "tb_ProxyPW"), TextBox).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Name_AllowsOnlyLettersDigitsAndSpace()
        Using frm As New Global.SafeUpload.SafeUpload
            ' Letters, digits and the space pass, while an umlaut and an underscore are rejected.
            Assert.True(frm.IsAllowed("Tester 12"))
            Assert.False(frm.IsAllowed("Müller"))
            Assert.False(frm.IsAllowed("a_b"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandLine_Mode1_DecryptsTheFilesAndExits0()
        Dim strFile = Path.Combine(NewFolder(), "daten.txt")
        File.WriteAllText(strFile, "Inhalt")
        ' With boolDelete set, encryption removes the source, as the next assert confirms.
        clsCrypt.boolDelete = True
        clsCrypt.AES_Encrypt(strFile)
        Assert.False(File.Exists(strFile))

        ' Mode 1 restores the original and removes the encrypted copy.
        Assert.Equal(0, Modus1(strFile & ".cyneren"))
        Assert.Equal("Inhalt", File.ReadAllText(strFile))
        Assert.False(File.Exists(strFile & ".cyneren"))
    End Sub

    ''' <summary>Runs SafeUpload.exe in mode 1 on strFile and returns its exit code.</summary>
    Private Shared Function Modus1(strFile As String) As Integer
        ' The README's form: a name with a space, so the argument comes in quotes up to the last file's end.
        Dim strExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SafeUpload.exe")
        Dim psi As New ProcessStartInfo(strExe, """1;Max Muster;" & strFile & """") With {.UseShellExecute = False}
        ' Under Mono the executable is started through "mono", with the same single quoted
        ' argument.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then psi = New ProcessStartInfo("mono", """" & strExe & """ ""1;Max Muster;" & strFile & """") With {.UseShellExecute = False}
        ' MONO_IOMAP=all makes Mono map path case and backslashes, so Windows-style paths resolve.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            ' A run that takes over 60 seconds is killed.
            If Not p.WaitForExit(60000) Then p.Kill()
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub CommandLine_Mode1_ExitsWith1ForADamagedFile()
        Dim strFile = Path.Combine(NewFolder(), "kaputt.txt.cyneren")
        ' Plain text too short for an encrypted file: the program must exit with 1 and keep the
        ' file.
        File.WriteAllText(strFile, "zu kurz")
        Assert.Equal(1, Modus1(strFile))
        Assert.True(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub UnzipAFile_KeepsTheArchiveWhen7ZipFails()
        Dim strFile = Path.Combine(NewFolder(), "daten.7z")
        File.WriteAllText(strFile, "kein Archiv") ' 7-Zip ends with an error on it
        ' Same PATH change as in the upload test, so the 7-Zip called by name is taken from
        ' stubs/cmd.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/cmd")) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim Meldungen As New List(Of String)
        ' UnzipAFile runs on the test thread and its MsgBox waits for a click; the box's modal
        ' loop still delivers timer ticks, and the tick closes the box and keeps its text.
        Using frm As New Global.SafeUpload.SafeUpload, timer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub() MeldungenSchliessen(frm, Meldungen)
            timer.Start()
            frm.UnzipAFile(strFile)
        End Using
        Assert.True(File.Exists(strFile))
        ' The archive stays in place and exactly one error message was shown.
        Assert.StartsWith("Fehler beim entpacken der Datei.", Meldungen.Single())
    End Sub

    <Fact>
    Public Sub Upload_PutsTheFolderOnTheServerMovesItAndRemovesTheLocalCopy()
        Dim strRoot = NewFolder()
        ' No httpdocs level here: this test drives WinSCP itself and uses the server paths
        ' directly.
        Directory.CreateDirectory(Path.Combine(strRoot, "CynerenFTP", "Upload"))
        Directory.CreateDirectory(Path.Combine(strRoot, "CynerenFTP", "Datenbanken_SafeUpload"))
        Dim strLocal = Path.Combine(NewFolder(), "Tester_1")
        Directory.CreateDirectory(strLocal)
        File.WriteAllText(Path.Combine(strLocal, "Protokoll.txt"), "Name: Tester")
        File.WriteAllBytes(Path.Combine(strLocal, "a.7z.cyneren"), New Byte(99999) {})

        Dim services As New ServiceCollection()
        services.AddLogging()
        services.Configure(Of DotNetFileSystemOptions)(Sub(o) o.RootPath = strRoot)
        services.Configure(Of FtpServerOptions)(Sub(o)
                                                    o.ServerAddress = "127.0.0.1"
                                                    o.Port = 0 ' the server takes a free port and tells it once its listener runs
                                                End Sub)
        ' Anonymous login, since this test connects with its own session rather than the form's
        ' user.
        services.AddFtpServer(Function(b) b.UseDotNetFileSystem().EnableAnonymousAuthentication())
        Dim provider = services.BuildServiceProvider()
        Try
            Dim host = provider.GetRequiredService(Of IFtpServerHost)()
            Dim intPort = StartFtpServer(provider)
            Try
                Dim dblProgress As Double
                Using session As New WinSCP.Session
                    AddHandler session.FileTransferProgress, Sub(s, e) dblProgress = e.OverallProgress
                    session.Open(New WinSCP.SessionOptions With {.Protocol = WinSCP.Protocol.Ftp, .FtpMode = WinSCP.FtpMode.Passive,
                                 .HostName = "127.0.0.1", .PortNumber = intPort, .UserName = "anonymous", .Password = "test@example.com"})
                    session.ListDirectory("/CynerenFTP/Upload")
                    ' With remove set to True the local folder is deleted after the transfer, as
                    ' asserted below; the trailing separator makes the folder itself arrive as
                    ' Tester_1 under Upload.
                    session.PutFiles(strLocal & Path.DirectorySeparatorChar, "/CynerenFTP/Upload/", True, Nothing)
                    Assert.True(session.FileExists("/CynerenFTP/Upload/Tester_1"))
                    ' The target ends in "/", so the folder keeps its name inside
                    ' Datenbanken_SafeUpload.
                    session.MoveFile("/CynerenFTP/Upload/Tester_1", "/CynerenFTP/Datenbanken_SafeUpload/")
                    session.Close()
                End Using
                ' The overall progress must reach 1.0, meaning the whole transfer was reported.
                Assert.Equal(1.0, dblProgress)
                Assert.False(Directory.Exists(strLocal))
                ' New Byte(99999) gives 100,000 bytes, so the file arrived whole.
                Assert.Equal(100000, New FileInfo(Path.Combine(strRoot, "CynerenFTP", "Datenbanken_SafeUpload", "Tester_1", "a.7z.cyneren")).Length)
                Assert.Equal("Name: Tester", File.ReadAllText(Path.Combine(strRoot, "CynerenFTP", "Datenbanken_SafeUpload", "Tester_1", "Protokoll.txt")))
            Finally
                host.StopAsync(CancellationToken.None).Wait()
            End Try
        Finally
            ' The FTP server's own dispose may trip over its connection list after the stop; that is not 013's job.
            Try
                provider.Dispose()
            Catch ex As InvalidOperationException
            End Try
        End Try
    End Sub

    ''' <summary>Starts the provider's FTP server and returns its port once its listener runs (StartAsync returns before that).</summary>
    Private Shared Function StartFtpServer(provider As IServiceProvider) As Integer
        ' Written by the handler on the server's thread; Set and Wait on the event make that write
        ' visible before the return.
        Dim intPort As Integer
        Using started As New ManualResetEventSlim()
            ' The handler is attached before StartAsync, so the event cannot fire before anyone
            ' listens.
            AddHandler provider.GetRequiredService(Of IFtpServer)().ListenerStarted, Sub(s, e)
                                                                                         intPort = e.Port
                                                                                         started.Set()
                                                                                     End Sub
            provider.GetRequiredService(Of IFtpServerHost)().StartAsync(CancellationToken.None).Wait()
            ' (A port another program holds leaves the listener unstarted: the upload would go to that program.)
            Assert.True(started.Wait(10000), "The FTP server's listener did not start.")
        End Using
        ' With Port 0 configured, this is the free port the server chose.
        Return intPort
    End Function
End Class
