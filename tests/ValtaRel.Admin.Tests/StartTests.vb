' 011's start (MainWindow.5, compiled here with AdminStandIns.vb) against the SQL Server stand-in: the ini beside
' the exe gives server, database and backend, Base.db is found, one argument (as 009 EvtaLor passes it) is taken;
' then the server check and the licence check of MainWindow.6 with 003's calls: without the machine's key in
' tblsFehler the licence is refused, at every start.
Imports System.IO
Imports System.Threading

Public Class StartTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ' Catches what an Async Sub throws, which would otherwise end the test host.
    Friend Class Fehlerfang
        Inherits SynchronizationContext
        Public Fehler As Exception
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Try
                d(state)
            Catch ex As Exception
                Fehler = ex
            End Try
        End Sub
    End Class

    ''' <summary>Runs MainWindow's Initialized handler with Config.ini beside the exe, as the program starts.</summary>
    Friend Shared Function Starten(Db As SqlServerFixture, ParamArray Argumente As String()) As Exception
        ' The exe's folder ends with a separator on Windows; the test host under Mono gives it without.
        If Not AppDomain.CurrentDomain.BaseDirectory.EndsWith(Path.DirectorySeparatorChar) Then
            Dim Setup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or
                Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain), AppDomainSetup)
            Setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar
        End If
        Dim strIni = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.ini")
        File.WriteAllLines(strIni, {"server=" & Db.Server, "database=" & SqlServerFixture.Database, "backendpfad=" & Path.GetTempPath()})
        ParameterArgs.Clear()
        ParameterArgs.AddRange(Argumente)
        Meldungen.Clear()
        Beendet = False
        Dim Fang As New Fehlerfang
        SynchronizationContext.SetSynchronizationContext(Fang)
        Try
            MainWindow_Global = New MainWindow
            MainWindow_Global.Initialisieren()
        Finally
            SynchronizationContext.SetSynchronizationContext(Nothing)
            File.Delete(strIni)
        End Try
        Return Fang.Fehler
    End Function

    <Fact>
    Public Async Function Start_bis_zur_Lizenz_ohne_Schluessel_abgelehnt() As Task
        Assert.Null(Starten(Db, "0"))
        Assert.True(Meldungen.Count = 0, String.Join("|", Meldungen))
        Assert.False(Beendet)
        Assert.Equal(Db.Server, strActServer)
        Assert.Equal(SqlServerFixture.Database, strActDatabase)
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory & "Base.db", strActSQLiteDatabase)
        ' The folder the ini is read from, where BackupDatabase looks for SafeUpload.
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory, strActIniPath)

        ' MainWindow.6: server, database, then the licence of product 00007.
        Assert.True(Await SQL.CheckSQLServer(strActServer, strActSQLUser, strActSQLPassword, strActBackendPath))
        Assert.True(SQL.CheckDatabase(True, strActDatabase, strActServer, strActSQLUser, strActSQLPassword, strActBackendPath))
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' (The machine's product key comes from WMI and the Windows account; under Mono reading it fails,
            ' which the check takes as "no licence" too.)
            Assert.False(clsLicense.CheckLicense(Nothing, Nothing, "00007", False, conn))
            ' tblsFehler holds no key of product 00007; the settings page lists the devices from it.
            Assert.Equal(0L, clsLicense.GetFoundLicenses("Basis", "00007", conn))
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblsFehler ORDER by sFehlTimestamp DESC"))
        End Using
        ' Started again: still no licence.
        Assert.Null(Starten(Db))
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Assert.False(clsLicense.CheckLicense(Nothing, Nothing, "00007", False, conn))
        End Using
    End Function
End Class
