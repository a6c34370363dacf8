' Measures SQL Server performance over a connection the caller supplies. One group of functions
' sums wait times from sys.dm_os_wait_stats by wait-type pattern. Another group times inserts, a
' full table read, serialized concurrent queries and connection setup. All wait figures come from
' one private helper that loads the DMV into a DataTable, which each public wait function filters
' and sums. The benchmarks use session-scoped temp tables, so InitializeTempTables must run first
' on the same open connection later passed to the insert, select and parallel benchmarks.
Imports System.Data.SqlClient
Imports System.Threading
Imports cyneren.base

Public Class clsSqlPerfTester

    ' --- IO/Latch/Lock/Parallel/ASYNC_NETWORK Wait Times ---
    Public Async Function GetIOWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        ' Each call runs a fresh DMV query. The values are cumulative server-wide counters, so one
        ' reading covers all waits since they were last reset. If no row matches, Sum returns 0.
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r)
                          Dim wt = r("wait_type").ToString()
                          ' The PAGEIOLATCH_ prefix matches every latch mode of that family.
                          ' ASYNC_IO_COMPLETION must match exactly.
                          Return wt.StartsWith("PAGEIOLATCH_") _
                                Or wt = "ASYNC_IO_COMPLETION"
                      End Function).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    Public Async Function GetTempDBWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r) r("wait_type").ToString().StartsWith("PAGELATCH_")).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    Public Async Function GetLockWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r) r("wait_type").ToString().StartsWith("LCK_")).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    Public Async Function GetParallelWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r)
                          Dim wt = r("wait_type").ToString()
                          ' This is the same filter as GetWaitStats, so both return the same sum.
                          Return wt = "CXPACKET" Or wt = "CXCONSUMER"
                      End Function).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    Public Async Function GetNetworkWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r) r("wait_type").ToString() = "ASYNC_NETWORK_IO").
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    ' --- TempTables-Init ---
    Public Async Function InitializeTempTables(SQLConn As SqlConnection) As Task
        ' Both tables start with # and exist only in this connection's session, so another
        ' connection cannot see them. Dropping any existing copy first lets the method run again
        ' on the same connection.
        Dim sql As String = "
IF OBJECT_ID('tempdb..#PerfInsertTest') IS NOT NULL DROP TABLE #PerfInsertTest;
IF OBJECT_ID('tempdb..#PerfReadTest') IS NOT NULL DROP TABLE #PerfReadTest;

CREATE TABLE #PerfInsertTest(
    ID INT IDENTITY(1,1),
    Wert NVARCHAR(100)
);

CREATE TABLE #PerfReadTest(
    ID INT IDENTITY(1,1),
    Daten NVARCHAR(100)
);

-- Für den Read-Test 100.000 Zeilen generieren
WITH x AS (
    SELECT TOP 100000 ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS Nr
    FROM sys.objects AS a CROSS JOIN sys.objects AS b
)
INSERT INTO #PerfReadTest(Daten)
SELECT CONCAT('Daten_', Nr) FROM x;
"
        Using cmd As New SqlCommand(sql, SQLConn)
            Await cmd.ExecuteNonQueryAsync()
        End Using
    End Function

    ' --- Insert-Benchmark ---
    Public Async Function RunInsertBenchmark(SQLConn As SqlConnection, iterationen As Integer) As Task(Of Long)
        Dim sw As New Stopwatch : sw.Start()
        ' Each iteration is a separate round trip and a separate implicit transaction, so the time
        ' grows with the number of iterations. If iterationen is 0 or less, the loop is skipped
        ' and the result is about 0.
        For i As Integer = 1 To iterationen
            Dim cmd As New SqlCommand("INSERT INTO #PerfInsertTest (Wert) VALUES (@v)", SQLConn)
            ' The values run Test_1, Test_2, up to Test_n.
            cmd.Parameters.AddWithValue("@v", "Test_" & i)
            Await cmd.ExecuteNonQueryAsync()
        Next
        sw.Stop()
        Return sw.ElapsedMilliseconds
    End Function

    ' --- Select-Benchmark ---
    Public Async Function RunSelectBenchmark(SQLConn As SqlConnection) As Task(Of Long)
        Dim sw = New Stopwatch()
        Dim cmd As New SqlCommand("SELECT * FROM #PerfReadTest", SQLConn)
        ' The timer starts after the command is built, so it measures execution plus streaming
        ' every row. The rows are read but never inspected.
        sw.Start()
        Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
            Do While Await reader.ReadAsync()
                ' nichts
            Loop
        End Using
        sw.Stop()
        Return sw.ElapsedMilliseconds
    End Function

    ' --- Parallel-Benchmark ---
    Public Async Function RunParallelBenchmark(SQLConn As SqlConnection, clients As Integer, loops As Integer) As Task(Of Long)
        Dim sw As New Stopwatch() : sw.Start()
        Dim tasks As New List(Of Task)
        ' The clients share one connection, so their queries run on it one at a time.
        Dim gate As New SemaphoreSlim(1, 1)
        For client As Integer = 1 To clients
            tasks.Add(Task.Run(Async Function()
                                   For i As Integer = 1 To loops
                                       ' ORDER BY NEWID() sorts the whole read table for each
                                       ' query. In total there are clients × loops queries, for
                                       ' example 4 × 10 = 40, run one at a time.
                                       Dim p As New SqlCommand("SELECT TOP 1 Daten FROM #PerfReadTest ORDER BY NEWID()", SQLConn)
                                       Await gate.WaitAsync()
                                       Try
                                           Await p.ExecuteScalarAsync()
                                       Finally
                                           ' The release sits in Finally so that a failing query
                                           ' cannot leave the other clients waiting forever.
                                           ' Task.WhenAll then rethrows that failure.
                                           gate.Release()
                                       End Try
                                   Next
                               End Function))
        Next
        Await Task.WhenAll(tasks)
        sw.Stop()
        Return sw.ElapsedMilliseconds
    End Function

    Public Async Function GetWaitStats(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r)
                          Dim wt = r("wait_type").ToString()
                          Return wt = "CXPACKET" Or wt = "CXCONSUMER"
                      End Function).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

    ' --- ConnectionSpeed ---
    Public Async Function MeasureConnectionSpeed() As Task(Of Long)
        ' This holds the total milliseconds across all five attempts.
        Dim dblStopWatchCumMilliSec As Long
        Dim i As Integer = 1
        Do
            Dim stopWatch As Stopwatch = New Stopwatch()
            stopWatch.Start()
            ' Only creating and disposing the connection is timed. The block is empty, so no query
            ' is sent.
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            End Using
            stopWatch.Stop()
            dblStopWatchCumMilliSec += stopWatch.ElapsedMilliseconds
            i += 1
        Loop Until i > 5
        ' Check time from new connection to SQL-DB
        Return dblStopWatchCumMilliSec \ 5
    End Function

    ' --- WaitStats-ReadTable ---
    Public Async Function ReadWaitStats(SQLConn As SqlConnection) As Task(Of DataTable)
        Dim newWaitStats As New DataTable()

        ' This returns the 50 largest rows by wait_time_ms, which can include zero-wait rows. The
        ' other wait functions do not use it.
        Dim cmd As New SqlCommand("
        SELECT TOP 50 wait_type, wait_time_ms, signal_wait_time_ms
        FROM sys.dm_os_wait_stats
        ORDER BY wait_time_ms DESC
        ", SQLConn)

        Using sqlrd = Await cmd.ExecuteReaderAsync()
            newWaitStats.Load(sqlrd)
        End Using

        Return newWaitStats
    End Function

    Private Async Function GetWaitStatsTable(SQLConn As SqlConnection) As Task(Of DataTable)
        Dim newWaitStats As New DataTable()
        ' The wait_time_ms > 0 filter drops idle wait types. The callers only sum, so those rows
        ' would add nothing anyway.
        Dim cmd As New SqlCommand("SELECT wait_type, wait_time_ms, signal_wait_time_ms
            FROM sys.dm_os_wait_stats
            WHERE wait_time_ms > 0", SQLConn)
        Using sqlrd = Await cmd.ExecuteReaderAsync()
            newWaitStats.Load(sqlrd)
        End Using
        Return newWaitStats
    End Function

    ' --- CPU Scheduler Yield Wait Times ---
    Public Async Function GetCPUWaitMs(SQLConn As SqlConnection) As Task(Of Long)
        Dim sum As Long = (Await GetWaitStatsTable(SQLConn)).
                AsEnumerable().
                Where(Function(r) r("wait_type").ToString().Contains("SOS_SCHEDULER_YIELD")).
                Sum(Function(r) CLng(r("wait_time_ms")))
        Return sum
    End Function

End Class
