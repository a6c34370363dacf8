' The database files and drives that 011's settings pages and notification centre read from the catalog, as the pages
' send the statements: the files of the database (MainSettings.SystemInfo), its size (Mod_Funktionen.FlexiListen GetSQLDBSize,
' ModNotifications Noti_CheckDBSize), maximum and growth of the data file (Einstellungen GetInfoDatabase), the logical
' log name (MainSettings.SQLInfos) and the drives with their free share (MainSettings.SQLServer,
' Dinob_GetDiskFreeSpace). They are the stand-in's real data file and write-ahead log and the volume they lie on.
Imports System.Data.SqlClient
Imports System.IO

Public Class DatenbankdateienTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The statement with the database's name in its one parameter, as the pages pass it.</summary>
    Friend Shared Function Abfrage(conn As SqlConnection, strSQL As String, strParameter As String) As DataTable
        Using cmd As New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue(strParameter, SqlServerFixture.Database)
            Dim dt As New DataTable
            Using rd = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
            Return dt
        End Using
    End Function

    <Fact>
    Public Sub Dateien_Groesse_und_Laufwerk_der_Datenbank()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Dim Dateien = Lies(conn, "SELECT name AS Name, physical_name AS FileName, size * CONVERT(float, 8) AS Size, file_id AS ID, [type] 
                FROM sys.master_files AS s 
                WHERE (database_id = DB_ID()) ORDER BY [type]")
            Assert.Equal(2, Dateien.Rows.Count)
            Dim strDatei = CStr(Dateien.Rows(0)("FileName"))
            Assert.True(File.Exists(strDatei))
            Assert.Equal(((New FileInfo(strDatei).Length + 8191) \ 8192) * 8, CLng(Dateien.Rows(0)("Size")))
            Assert.Equal({1, 2}, Dateien.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))))

            Dim dblGB = CDbl(Abfrage(conn, "SELECT SUM(CAST(size AS bigint)) * 8.0 / 1024 / 1024 AS SizeGB
        FROM sys.master_files
        WHERE database_id = DB_ID(@DatabaseName) AND type_desc = 'ROWS'
        GROUP BY database_id;", "@DatabaseName").Rows(0)("SizeGB"))
            Assert.Equal(CDbl(Dateien.Rows(0)("Size")) / 1024 / 1024, dblGB, 6)
            Dim Noti = Lies(conn, "SELECT
            CONVERT(nvarchar(128), SERVERPROPERTY('Edition')) AS Edition,
            CONVERT(int, SERVERPROPERTY('ProductMajorVersion')) AS MajorVersion,
            (SELECT SUM(CAST(size AS bigint)) * 8.0 / 1024 / 1024
             FROM sys.master_files
             WHERE database_id=DB_ID() AND type_desc='ROWS') AS SizeGB").Rows(0)
            Assert.Equal(16, Convert.ToInt32(Noti("MajorVersion")))
            Assert.Equal(dblGB, Convert.ToDouble(Noti("SizeGB")), 6)

            ' Einstellungen (GetInfoDatabase): the data file grows without limit; MainSettings.SQLInfos: the log's logical name.
            Using cmdSizeActual As New SqlCommand("DECLARE @LogicalName sysname,
            @SizeMB BIGINT,
            @MaxSize VARCHAR(50),
            @Growth VARCHAR(50);
            SELECT TOP 1
            @LogicalName = mf.name,
            @SizeMB = CAST(mf.size AS BIGINT) * 8 / 1024,
            @MaxSize = CASE 
            WHEN mf.max_size = -1 THEN 'UNLIMITED'
            ELSE CAST((CAST(mf.max_size AS BIGINT) * 8 / 1024) AS varchar(50)) 
            END,
            @Growth = CASE 
            WHEN mf.is_percent_growth = 1 THEN CAST(mf.growth AS varchar(20)) + ' %'
            ELSE CAST((CAST(mf.growth AS BIGINT) * 8 / 1024) AS varchar(20)) 
            END
            FROM sys.master_files mf
            WHERE DB_NAME(mf.database_id) = @DbName
            AND mf.type = 0;
            SELECT @SizeMB AS Size ,
            @MaxSize AS MaxSize,
            @Growth AS Growth;", conn)
                cmdSizeActual.Parameters.AddWithValue("@DbName", SqlServerFixture.Database)
                Using Result = cmdSizeActual.ExecuteReader()
                    Assert.True(Result.Read)
                    Assert.Equal("UNLIMITED", Result("MaxSize"))
                    Assert.Equal("64", Result("Growth"))
                End Using
            End Using
            Assert.Equal(SqlServerFixture.Database & "_log", Abfrage(conn, "SELECT mf.name AS LogicalName
            FROM sys.master_files AS mf
            WHERE mf.database_id = DB_ID(@DbName) AND mf.type = 1;", "@DbName").Rows(0)("LogicalName"))

            ' MainSettings.SQLServer: the drive of the files with its size and free share.
            Dim Laufwerk = DriveInfo.GetDrives().Where(Function(d) strDatei.StartsWith(d.RootDirectory.FullName)).OrderByDescending(Function(d) d.RootDirectory.FullName.Length).First()
            Using cmd As New SqlCommand("Dinob_GetDiskFreeSpace", conn)
                cmd.CommandType = CommandType.StoredProcedure
                Dim dtbFreeSpace As New DataTable
                Using rd = cmd.ExecuteReader()
                    dtbFreeSpace.Load(rd)
                End Using
                Dim Zeile = dtbFreeSpace.Rows.Cast(Of DataRow).Single()
                Assert.Equal(Laufwerk.RootDirectory.FullName.Substring(0, 1), Zeile("Drive").ToString)
                Assert.Equal(Math.Round(CDec(Laufwerk.TotalSize / 1073741824.0), 2), CDec(Zeile("TotalGB")))
                Assert.InRange(CDec(Zeile("PercentFree")), 0D, 100D)
            End Using
        End Using
    End Sub
End Class
