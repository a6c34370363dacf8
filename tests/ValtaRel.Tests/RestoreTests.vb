' A backup of ClsDynamicFunctions.BackupDatabase's form read back by the statements of Page_Login.RecoverDatabase
' (a WPF page that also sets Windows ACLs, so its statements are sent here as it sends them), against the SQL
' Server stand-in: the database gives the rows it had when it was backed up.
Imports System.IO

Public Class RestoreTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Sicherung_geaendert_und_wiederhergestellt_gibt_die_alten_Zeilen()
        Dim strDatenbank = SqlServerFixture.Database
        Dim strBackup = Path.Combine(Path.GetTempPath(), "Muster_" & Guid.NewGuid.ToString("N") & ".bak")
        Try
            Using conn = SQL.MakeNewSQLConnection(Db.Server, strDatenbank, "sa", "", 5, True)
                SQL.ExecuteSQLString("CREATE TABLE tblSicherung (ID int NOT NULL PRIMARY KEY, Name nvarchar(20)); INSERT INTO tblSicherung VALUES (1, 'alt')", conn)
                SQL.ExecuteSQLString("BACKUP DATABASE [" & strDatenbank & "] TO  DISK = N'" & strBackup & "' WITH  INIT ,  NOUNLOAD ,  NAME = N'Dinob-Vollständig Datenbank Sichern',  NOSKIP ,  STATS = 10,  NOFORMAT", conn)
                SQL.ExecuteSQLString("UPDATE tblSicherung SET Name = 'neu'; INSERT INTO tblSicherung VALUES (2, 'dazu')", conn)
            End Using

            ' RecoverDatabase: the database's files, the sessions on it, single user, the backup's files, RESTORE, multi user.
            Using conn = SQL.MakeNewSQLConnection(Db.Server, strDatenbank, "sa", "", 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("CHECKPOINT", conn)
                SQL.ExecuteSQLString("USE [" & strDatenbank & "]", conn)
                Dim dtDateien = SQL.GetValuesFromSQLDT("SELECT Filename, Name FROM dbo.sysfiles", conn)
                Assert.Contains(dtDateien.Rows.Cast(Of DataRow), Function(r) File.Exists(CStr(r("Filename"))))
                SQL.ExecuteSQLString("USE master", conn)
                Dim dtSitzungen = SQL.GetValuesFromSQLDT("sp_who", conn)
                Assert.Contains(dtSitzungen.Rows.Cast(Of DataRow), Function(r) CStr(r("dbname")) = "master" AndAlso CStr(r("hostname")) = Environment.MachineName)
                SQL.ExecuteSQLString("ALTER DATABASE [" & strDatenbank & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", conn)
                Dim dtSicherung = SQL.GetValuesFromSQLDT("RESTORE FILELISTONLY FROM DISK = N'" & strBackup & "' WITH FILE = 1, NOUNLOAD", conn)
                Dim strDaten = dtSicherung.Select("Type = 'D'")(0)("LogicalName"), strLog = dtSicherung.Select("Type <> 'D'")(0)("LogicalName")
                SQL.ExecuteSQLString("RESTORE DATABASE [" & strDatenbank & "] FROM DISK = N'" & strBackup & "' WITH FILE = 1, NOUNLOAD, STATS = 10, RECOVERY, REPLACE, MOVE N'" & strDaten & "' TO N'', MOVE N'" & strLog & "' TO N''", conn)
                SQL.ExecuteSQLString("ALTER DATABASE [" & strDatenbank & "] SET MULTI_USER", conn)
            End Using

            Using conn = SQL.MakeNewSQLConnection(Db.Server, strDatenbank, "sa", "", 5, True)
                Dim dt = SQL.GetValuesFromSQLDT("SELECT ID, Name FROM tblSicherung ORDER BY ID", conn)
                Assert.Equal({"1|alt"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("ID") & "|" & r("Name")))
            End Using
        Finally
            File.Delete(strBackup)
        End Try
    End Sub
End Class
