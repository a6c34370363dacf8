' Einstellungen' server statistics as the pages send them (read from their files; clsSqlPerfTester compiled): sessions
' and requests with their text, blocking, CPU and memory (MainSettings.SQLInfos), the wait statistics (clsSqlPerfTester),
' DBCC CHECKDB (MainSettings.SQLWartung), DBCC SHRINKFILE from master (MainSettings) and the client versions sorted by
' PARSENAME (Page_MainSettings). The stand-in answers from its own sessions, process and data file; it keeps no waits.
Imports System.Data.SqlClient

Public Class ServerstatistikTests
    Implements IClassFixture(Of SqlServerFixture)

    Private Const Seite As String = "MainPage_MainSettings.SQLInfos.xaml.vb"
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Function Verbindung(Optional strDatenbank As String = SqlServerFixture.Database) As SqlConnection
        Return SQL.MakeNewSQLConnection(Db.Server, strDatenbank, "sa", "", 5, True)
    End Function

    <Fact>
    Public Async Function Statistiken_kommen_aus_dem_Server_selbst() As Task
        Using conn = Verbindung(), Halter = Verbindung(), Wartender = Verbindung()
            ' Active sessions: the asking request itself, with its own text.
            Dim Eigene = DatenbankdateienTests.Abfrage(conn, Anweisung(Seite, "ORDER BY r.total_elapsed_time DESC"), "@DbName").Rows.Cast(Of DataRow).Single()
            Assert.Equal(CInt(Lies(conn, "SELECT @@SPID").Rows(0)(0)), CInt(Eigene("session_id")))
            Assert.Contains("sys.dm_exec_sessions", CStr(Eigene("SqlText")))

            ' Blocking: a session waiting for the application lock another session holds.
            Dim HalterSpid = CInt(Lies(Halter, "SELECT @@SPID").Rows(0)(0))
            Call New SqlCommand("EXEC sp_getapplock @Resource = 'Statistik', @LockMode = 'Exclusive', @LockOwner = 'Session'", Halter).ExecuteNonQuery()
            Dim Warten = Task.Run(Sub() Call New SqlCommand("EXEC sp_getapplock @Resource = 'Statistik', @LockMode = 'Exclusive', @LockOwner = 'Session'", Wartender).ExecuteNonQuery())
            Dim Blockiert As DataTable
            Dim i = 0
            Do
                Threading.Thread.Sleep(50)
                Blockiert = DatenbankdateienTests.Abfrage(conn, Anweisung(Seite, "AND r.blocking_session_id <> 0"), "@DbName")
                i += 1
            Loop Until Blockiert.Rows.Count > 0 OrElse i > 100
            Assert.Equal(HalterSpid, CInt(Blockiert.Rows.Cast(Of DataRow).Single()("blocking_session_id")))
            Call New SqlCommand("EXEC sp_releaseapplock @Resource = 'Statistik', @LockOwner = 'Session'", Halter).ExecuteNonQuery()
            Await Warten

            ' CPU and memory of the server's process, the wait statistics it does not keep.
            Assert.InRange(CInt(DatenbankdateienTests.Abfrage(conn, Anweisung(Seite, "RING_BUFFER_SCHEDULER_MONITOR"), "@DbName").Rows(0)("SqlCPUPercent")), 0, 100)
            Dim RAM = DatenbankdateienTests.Abfrage(conn, Anweisung(Seite, "AS SqlUsedMemoryMB"), "@DbName").Rows(0)
            Assert.True(CDbl(RAM("SqlUsedMemoryMB")) > 0 AndAlso CInt(RAM("SqlMaxMemoryMB")) > 0)
            Assert.InRange(CInt(RAM("SqlUsedPercentOfMax")), 0, 100)
            Dim Waits = Await New clsSqlPerfTester().ReadWaitStats(conn)
            Assert.Equal(0, Waits.Rows.Count)
            Assert.Equal(1, Waits.Columns.IndexOf("wait_time_ms"))

            ' Client versions by the numbers of their parts (3.10 after 3.9).
            For Each v In {"3.9.5|anna", "3.10.2|bernd", "3.10.2|carl"}
                Lies(conn, "INSERT INTO tblFieldValue (FieldValue, secondFieldValue, [Group]) VALUES (@p0, 'x', @p1)", v.Split("|"c)(0), "ClientYearQueryVersion_" & v.Split("|"c)(1))
            Next
            Dim Versionen = Lies(conn, Anweisung("MainPage_MainSettings.Optionen.xaml.vb", "STRING_AGG("))
            Assert.Equal({"3.10.2", "3.9.5"}, Versionen.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FieldValue"))))
            Assert.Equal({"bernd", "carl"}, CStr(Versionen.Rows(0)("Users")).Split({", "}, StringSplitOptions.None).OrderBy(Function(x) x))

            ' DBCC CHECKDB finds nothing in a sound database; SHRINKFILE of the data file and of the log (emptied).
            Const Pruefung As String = "MainPage_MainSettings.SQLWartung.xaml.vb"
            Assert.Equal(0, DatenbankdateienTests.Abfrage(conn, Anweisung(Pruefung, "DBCC CHECKDB") & SqlServerFixture.Database & Anweisung(Pruefung, "') WITH NO_INFOMSGS"), "@DbName").Rows.Count)
            Using Master = Verbindung("master")
                For Each strDatei In {SqlServerFixture.Database, SqlServerFixture.Database & "_log"}
                    Call New SqlCommand(Anweisung("MainPage_MainSettings.vb", "DECLARE @sql NVARCHAR(MAX)", SqlServerFixture.Database, strDatei, 1), Master).ExecuteNonQuery()
                Next
            End Using
            Assert.Equal(0L, CLng(Lies(conn, "SELECT size FROM sys.master_files WHERE database_id = DB_ID() AND type = 1").Rows(0)(0)))
        End Using
    End Function
End Class
