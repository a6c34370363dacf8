' Test helper: starts the SQL Server stand-in (stubs/SqlServer) on a free loopback port with the
' schema of database/, waits until it accepts connections, and stops it on Dispose.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Construct once per test run: the constructor returns only after a TCP connect to Port succeeds,
''' so Server is usable straight away.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public Const Database As String = "cynerentest"
    Public ReadOnly Port As Integer
    ''' <summary>Server name for connection strings and 003's MakeNewSQLConnection: "127.0.0.1,port".</summary>
    Public ReadOnly Server As String
    Private ReadOnly _proc As Process
    Private ReadOnly _dataDir As String
    Private ReadOnly _log As New Text.StringBuilder()

    Public Sub New()
        ' Starts at the folder of the test assembly and walks upward until a folder holds
        ' stubs/SqlServer/SqlServer.csproj, throwing once the filesystem root is passed.
        Dim dir As New DirectoryInfo(Path.GetDirectoryName(New Uri(GetType(SqlServerFixture).Assembly.CodeBase).LocalPath))
        Do Until File.Exists(Path.Combine(dir.FullName, "stubs", "SqlServer", "SqlServer.csproj"))
            dir = dir.Parent
            If dir Is Nothing Then Throw New InvalidOperationException("stubs/SqlServer not found above " & AppDomain.CurrentDomain.BaseDirectory)
        Loop
        Dim root As String = dir.FullName
        Dim project As String = Path.Combine(root, "stubs", "SqlServer")
        Dim dll As String = Path.Combine(project, "bin", "Release", "net10.0", "SqlServer.dll")
        ' The Release build is preferred over Debug; if neither exists, dotnet build runs and is
        ' awaited, and the Debug path is used because Debug is that command's default
        ' configuration.
        If Not File.Exists(dll) Then dll = Path.Combine(project, "bin", "Debug", "net10.0", "SqlServer.dll")
        If Not File.Exists(dll) Then Start("build """ & project & """", root).WaitForExit()

        ' Binding port 0 lets the OS pick a free loopback port; the listener stops at once so the
        ' child process can bind it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Server = "127.0.0.1," & Port
        ' A fresh GUID-named temp folder per fixture keeps fixtures' data apart; Dispose deletes
        ' it.
        _dataDir = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
        _proc = Start($"""{dll}"" --port {Port} --data ""{_dataDir}"" --schema ""{Path.Combine(root, "database")}"" --database {Database} --exit-with {Process.GetCurrentProcess().Id}", root)

        ' Polls every 100 ms for up to 60 s; a refused connect throws SocketException, and it
        ' fails early with the captured output if the process has exited.
        Dim until As Date = Date.UtcNow.AddSeconds(60)
        Do
            Try
                Using c As New TcpClient()
                    c.Connect(IPAddress.Loopback, Port)
                End Using
                Exit Do
            Catch ex As SocketException
                If _proc.HasExited OrElse Date.UtcNow > until Then Throw New InvalidOperationException("SQL Server stand-in did not start: " & _log.ToString())
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Private Function Start(args As String, dir As String) As Process
        Dim psi As New ProcessStartInfo("dotnet", args) With {.UseShellExecute = False, .WorkingDirectory = dir,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim p As Process = Process.Start(psi)
        AddHandler p.OutputDataReceived, AddressOf Logge
        AddHandler p.ErrorDataReceived, AddressOf Logge
        ' Both streams are read asynchronously so the child cannot block on a full pipe.
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        Return p
    End Function

    Private Sub Logge(sender As Object, e As DataReceivedEventArgs)
        ' Output and error events can arrive on different threads, hence the lock.
        SyncLock _log
            _log.AppendLine(e.Data)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every failure is swallowed so Dispose never throws, for instance while files are still
        ' locked.
        Try
            If Not _proc.HasExited Then _proc.Kill()
            _proc.WaitForExit(5000)
            Directory.Delete(_dataDir, True)
        Catch
        End Try
    End Sub
End Class
