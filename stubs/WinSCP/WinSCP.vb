' Stand-in for WinSCP .NET (WinSCPnet.dll, namespace WinSCP), the members that 013_SafeUpload calls.
' FTP/FTPS hands on to FluentFTP, SFTP to SSH.NET; raw setting ProxyMethod=2 routes both through a SOCKS5 proxy.
Imports System.Net
Imports FluentFTP
Imports Renci.SshNet

''' <summary>
''' WinSCP's Protocol enum also has Webdav and S3, which this stub leaves out.
''' </summary>
Public Enum Protocol
    Sftp = 0
    Scp = 1
    Ftp = 2
End Enum

Public Enum FtpMode
    Passive = 0
    Active = 1
End Enum

Public Enum FtpSecure
    None = 0
    Implicit = 1
    Explicit = 3
End Enum

Public Class SessionOptions
    Public Property Protocol As Protocol = Protocol.Sftp
    Public Property HostName As String
    Public Property PortNumber As Integer
    Public Property UserName As String
    Public Property Password As String
    Public Property FtpMode As FtpMode = FtpMode.Passive
    Public Property FtpSecure As FtpSecure = FtpSecure.None
    Public Property SshHostKeyFingerprint As String
    Public Property TimeoutInMilliseconds As Integer = 15000
    Friend ReadOnly RawSettings As New Dictionary(Of String, String)

    Public Sub AddRawSettings(setting As String, value As String)
        RawSettings(setting) = value
    End Sub
End Class

''' <summary>
''' There are no transfer settings here, and PutFiles ignores its options argument. WinSCP's
''' TransferOptions carry the transfer mode, file mask, permissions and similar settings, and
''' PutFiles applies them.
''' </summary>
Public Class TransferOptions
End Class

''' <summary>As in WinSCP: a file that fails to transfer is kept in Failures, not thrown; Check throws the first.</summary>
Public Class TransferOperationResult
    Public ReadOnly Property Failures As New List(Of Exception)

    Public Sub Check()
        If Failures.Count > 0 Then Throw Failures(0)
    End Sub
End Class

''' <summary>
''' This stub always returns it empty, whereas WinSCP's RemoteDirectoryInfo lists the directory's
''' entries in Files.
''' </summary>
Public Class RemoteDirectoryInfo
End Class

''' <summary>
''' Only the overall fraction and Cancel are given here; WinSCP's event arguments also name the
''' current file and give its own progress and speed.
''' </summary>
Public Class FileTransferProgressEventArgs
    Inherits EventArgs
    Public Property OverallProgress As Double
    Public Property Cancel As Boolean
End Class

Public Delegate Sub FileTransferProgressEventHandler(sender As Object, e As FileTransferProgressEventArgs)

Public NotInheritable Class Session
    Implements IDisposable

    Public Event FileTransferProgress As FileTransferProgressEventHandler

    Private ftp As FtpClient
    Private sftp As SftpClient
    Private lngTotal, lngDone As Long

    Public Sub Open(options As SessionOptions)
        Dim proxy = options.RawSettings.ContainsKey("ProxyMethod") AndAlso options.RawSettings("ProxyMethod") = "2"
        Dim proxyHost = If(proxy, options.RawSettings("ProxyHost"), Nothing)
        Dim proxyPort = If(proxy, CInt(options.RawSettings("ProxyPort")), 0)
        Dim proxyUser = If(options.RawSettings.ContainsKey("ProxyUsername"), options.RawSettings("ProxyUsername"), Nothing)
        Dim proxyPw = If(options.RawSettings.ContainsKey("ProxyPassword"), options.RawSettings("ProxyPassword"), Nothing)

        If options.Protocol = Protocol.Ftp Then
            Dim port = If(options.PortNumber = 0, If(options.FtpSecure = FtpSecure.Implicit, 990, 21), options.PortNumber)
            If proxy Then
                ftp = New FluentFTP.Proxy.SyncProxy.FtpClientSocks5Proxy(New FtpProxyProfile With {
                    .ProxyHost = proxyHost, .ProxyPort = proxyPort,
                    .ProxyCredentials = If(proxyUser Is Nothing, Nothing, New NetworkCredential(proxyUser, proxyPw)),
                    .FtpHost = options.HostName, .FtpPort = port,
                    .FtpCredentials = New NetworkCredential(options.UserName, options.Password)})
            Else
                ftp = New FtpClient(options.HostName, options.UserName, options.Password, port)
            End If
            ftp.Config.EncryptionMode = If(options.FtpSecure = FtpSecure.Explicit, FtpEncryptionMode.Explicit,
                                           If(options.FtpSecure = FtpSecure.Implicit, FtpEncryptionMode.Implicit, FtpEncryptionMode.None))
            ftp.Config.DataConnectionType = If(options.FtpMode = FtpMode.Passive, FtpDataConnectionType.AutoPassive, FtpDataConnectionType.AutoActive)
            ftp.Config.ConnectTimeout = options.TimeoutInMilliseconds
            ftp.Config.ReadTimeout = options.TimeoutInMilliseconds
            ftp.Connect()
        ElseIf options.Protocol = Protocol.Sftp Then
            Dim port = If(options.PortNumber = 0, 22, options.PortNumber)
            Dim auth = New PasswordAuthenticationMethod(options.UserName, options.Password)
            Dim info = If(proxy, New ConnectionInfo(options.HostName, port, options.UserName, ProxyTypes.Socks5, proxyHost, proxyPort, proxyUser, proxyPw, auth),
                                 New ConnectionInfo(options.HostName, port, options.UserName, auth))
            info.Timeout = TimeSpan.FromMilliseconds(options.TimeoutInMilliseconds)
            sftp = New SftpClient(info)
            ' WinSCP refuses a server whose host key does not match the given fingerprint ("ssh-ed25519 255 <SHA-256 base64>").
            Dim strExpected = If(options.SshHostKeyFingerprint, "").Trim().Split(" "c).Last().TrimEnd("="c)
            ' Only a base64 SHA-256 fingerprint is compared, so a fingerprint in WinSCP's MD5 form
            ' never matches and the host key is rejected here, while WinSCP accepts either form.
            AddHandler sftp.HostKeyReceived, Sub(s, e) e.CanTrust = e.FingerPrintSHA256.TrimEnd("="c) = strExpected
            sftp.Connect()
        Else
            ' Scp also ends up here, although WinSCP opens SCP sessions.
            Throw New NotSupportedException("Protokoll " & options.Protocol.ToString() & " wird nicht unterstützt.")
        End If
    End Sub

    Public Function ListDirectory(path As String) As RemoteDirectoryInfo
        If ftp IsNot Nothing Then
            ' A missing FTP directory raises IOException here, whereas WinSCP reports remote
            ' errors as SessionRemoteException.
            If Not ftp.DirectoryExists(path) Then Throw New IOException("Verzeichnis " & path & " nicht gefunden.")
            ftp.GetListing(path)
        Else
            sftp.ListDirectory(path).ToList()
        End If
        Return New RemoteDirectoryInfo()
    End Function

    ''' <summary>Uploads a file, or a folder (path ending in \ or /) as a folder of that name, into remotePath; remove deletes the local source.</summary>
    Public Function PutFiles(localPath As String, remotePath As String, remove As Boolean, options As TransferOptions) As TransferOperationResult
        Dim strLocal = localPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Dim strSource = strLocal.TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim strTarget = remotePath.TrimEnd("/"c) & "/" & IO.Path.GetFileName(strSource)
        Dim files As New List(Of String)
        If Directory.Exists(strSource) Then
            files.AddRange(Directory.GetFiles(strSource, "*", SearchOption.AllDirectories))
        Else
            files.Add(strSource)
        End If
        lngTotal = files.Sum(Function(f) New FileInfo(f).Length)
        lngDone = 0
        Try
            For Each f In files
                Dim strRemote = strTarget & f.Substring(strSource.Length).Replace(IO.Path.DirectorySeparatorChar, "/"c)
                Using fs As New ProgressStream(File.OpenRead(f), Me)
                    If ftp IsNot Nothing Then
                        ftp.UploadStream(fs, strRemote, FtpRemoteExists.Overwrite, True)
                    Else
                        CreateSftpDirectories(strRemote.Substring(0, strRemote.LastIndexOf("/"c)))
                        sftp.UploadFile(fs, strRemote, True)
                    End If
                End Using
            Next
        Catch ex As Exception When TypeOf ex Is OperationCanceledException OrElse TypeOf ex.InnerException Is OperationCanceledException
            ' A transfer cancelled from FileTransferProgress ends the batch without an error and leaves the session
            ' usable, as in WinSCP. FluentFTP wraps the cancel in an FtpException and leaves the aborted transfer's
            ' reply unread on the control connection; a new login (the old connection dropped without waiting for
            ' a reply to QUIT) puts the session back in step.
            If ftp IsNot Nothing Then
                ftp.Config.DisconnectWithQuit = False
                ftp.Disconnect()
                ftp.Config.DisconnectWithQuit = True
                ftp.Connect()
            End If
            Return New TransferOperationResult()
        Catch ex As Exception
            ' The batch stops at the failed file, which is reported in the result; the local files stay.
            Dim result As New TransferOperationResult()
            result.Failures.Add(ex)
            Return result
        End Try
        If remove Then
            If Directory.Exists(strSource) Then Directory.Delete(strSource, True) Else File.Delete(strSource)
        End If
        Return New TransferOperationResult()
    End Function

    Private Sub CreateSftpDirectories(path As String)
        If path = "" OrElse sftp.Exists(path) Then Return
        CreateSftpDirectories(path.Substring(0, path.LastIndexOf("/"c)))
        sftp.CreateDirectory(path)
    End Sub

    Friend Sub Progress(lngBytes As Long)
        lngDone += lngBytes
        Dim e As New FileTransferProgressEventArgs With {.OverallProgress = If(lngTotal = 0, 1, lngDone / lngTotal)}
        RaiseEvent FileTransferProgress(Me, e)
        If e.Cancel Then Throw New OperationCanceledException()
    End Sub

    Public Function FileExists(path As String) As Boolean
        If ftp IsNot Nothing Then Return ftp.FileExists(path) OrElse ftp.DirectoryExists(path)
        Return sftp.Exists(path)
    End Function

    ''' <summary>
    ''' Removes exactly the one path given and returns nothing, whereas WinSCP's RemoveFiles also
    ''' takes wildcards and returns a RemovalOperationResult.
    ''' </summary>
    Public Sub RemoveFiles(path As String)
        If ftp IsNot Nothing Then
            If ftp.DirectoryExists(path) Then ftp.DeleteDirectory(path) Else ftp.DeleteFile(path)
        Else
            RemoveSftp(path)
        End If
    End Sub

    Private Sub RemoveSftp(path As String)
        If sftp.GetAttributes(path).IsDirectory Then
            For Each entry In sftp.ListDirectory(path)
                If entry.Name <> "." AndAlso entry.Name <> ".." Then RemoveSftp(entry.FullName)
            Next
            sftp.DeleteDirectory(path)
        Else
            sftp.DeleteFile(path)
        End If
    End Sub

    ''' <summary>Moves a remote file or folder; a target ending in / means "into this folder".</summary>
    Public Sub MoveFile(sourcePath As String, targetPath As String)
        If targetPath.EndsWith("/") Then targetPath &= sourcePath.TrimEnd("/"c).Split("/"c).Last()
        If ftp IsNot Nothing Then ftp.Rename(sourcePath, targetPath) Else sftp.RenameFile(sourcePath, targetPath)
    End Sub

    Public Sub Close()
        If ftp IsNot Nothing Then ftp.Disconnect()
        If sftp IsNot Nothing AndAlso sftp.IsConnected Then sftp.Disconnect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If ftp IsNot Nothing Then ftp.Dispose()
        If sftp IsNot Nothing Then sftp.Dispose()
        ftp = Nothing
        sftp = Nothing
    End Sub

    ''' <summary>Reports the bytes read from a local file to the session's FileTransferProgress.</summary>
    Private Class ProgressStream
        Inherits Stream
        Private ReadOnly inner As Stream
        Private ReadOnly owner As Session

        Public Sub New(inner As Stream, owner As Session)
            Me.inner = inner
            Me.owner = owner
        End Sub

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Dim n = inner.Read(buffer, offset, count)
            owner.Progress(n)
            Return n
        End Function

        Public Overrides ReadOnly Property CanRead As Boolean = True
        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return inner.CanSeek
            End Get
        End Property
        Public Overrides ReadOnly Property CanWrite As Boolean = False
        Public Overrides ReadOnly Property Length As Long
            Get
                Return inner.Length
            End Get
        End Property
        Public Overrides Property Position As Long
            Get
                Return inner.Position
            End Get
            Set(value As Long)
                inner.Position = value
            End Set
        End Property
        Public Overrides Sub Flush()
        End Sub
        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Return inner.Seek(offset, origin)
        End Function
        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub
        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
            Throw New NotSupportedException()
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Class
