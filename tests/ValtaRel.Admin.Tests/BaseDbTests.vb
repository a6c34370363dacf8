' 011's Base.db as it ships: Verwaltung's "Datenbanksicherung" (MainWindow MI_DatabaseBackup: MakeFunction(8),
' Mod_Funktionen.MakeFunction compiled here) reaches ClsDynamicFunctions.BackupDatabase, which hands SafeUpload (013), beside
' the folder the start read the ini from, '0;<client>;<backup>' while the backup exists and deletes it after; and
' every table Mod_DBTransfer.BaseDBtoMSSQL copies at each start has its definition, made into the server's table
' by Mod_DBTransfer's own CreateSQLBaseTable. A shell script stands in SafeUpload and writes down its arguments.
Imports System.IO
Imports System.Reflection
Imports System.Threading

Public Class BaseDbTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Datensicherung_aus_dem_Menue_geht_an_SafeUpload()
        StartTests.Starten(Db)
        strActApplicationPath = AppDomain.CurrentDomain.BaseDirectory
        strActClientname = "Muster GmbH"
        Dim strSafeUpload = Path.Combine(strActIniPath, "SafeUpload", "SafeUpload.exe")
        Dim strSicherungen = Path.Combine(strActApplicationPath, "Backup")
        Directory.CreateDirectory(Path.GetDirectoryName(strSafeUpload))
        File.WriteAllText(strSafeUpload, "#!/bin/sh" & vbLf & "printf '%s\n' ""$*"" > ""$0.tmp""; ls ""$(dirname ""$0"")/../Backup"" >> ""$0.tmp""; mv ""$0.tmp"" ""$0.args""" & vbLf)
        Process.Start("chmod", "+x """ & strSafeUpload & """").WaitForExit()

        ' Windows looks for the bare "SafeUpload.exe" in WorkingDirectory, Mono in the current folder.
        Dim strOrdner = Environment.CurrentDirectory
        Environment.CurrentDirectory = Path.GetDirectoryName(strSafeUpload)
        Dim Kultur = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Using Folge As New Dispatcherfolge
            Try
                MakeFunction(8, "")
                Folge.Abarbeiten()
            Finally
                Thread.CurrentThread.CurrentCulture = Kultur
                Environment.CurrentDirectory = strOrdner
            End Try
        End Using
        Dim Zeilen = File.ReadAllLines(strSafeUpload & ".args")
        Directory.Delete(Path.GetDirectoryName(strSafeUpload), True)
        Assert.Equal("Datenbanksicherung: Soll nun eine Datenbanksicherung erstellt werden?", Meldungen.Single)

        ' SafeUpload reads "<mode>;<name>;<file>;…": mode 0 lists the file for upload under the client's name.
        Dim Teile = Zeilen(0).Split(";"c)
        Assert.Equal({"0", "Muster GmbH"}, Teile.Take(2))
        ' The backup was there while SafeUpload ran (Mono's start drops the "\" before the name, Windows keeps it).
        Assert.EndsWith(Zeilen(1), Teile(2))
        Assert.Matches("^Muster GmbH_\d\d_\d\d_\d{4}-\d\d_\d\d_\d\d\.bak$", Zeilen(1))
        Assert.Empty(Directory.GetFiles(strSicherungen))
        Directory.Delete(strSicherungen)
    End Sub

    <Fact>
    Public Sub Tabellen_der_Uebertragung_an_den_Server()
        Dim Erstelle = GetType(BaseDbTests).Assembly.GetType("ValtaRel.Admin.Tests.Mod_DBTransfer").GetMethod("CreateSQLBaseTable", BindingFlags.NonPublic Or BindingFlags.Static)
        Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), "", True),
              conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' The list of Mod_DBTransfer.BaseDBtoMSSQL (tblDBObject first: nothing here drops the keys that point at it).
            For Each strTabelle In {"tblDBObject", "tblDBObjectMenu", "tblDBObjectCustomer", "tblDBLicenceModul", "tblDBSchnittstellen", "tblDBSchnittstellenDetail",
                                    "tblDBCynerenKundenObject", "tbl_Invoice_businessTermsRecrusiv", "tbl_Invoice_Iso_6523_ICD_list"}
                Erstelle.Invoke(Nothing, {strTabelle, lite, conn})
                Dim Spalten As New List(Of String)
                Using cmd As New SQLiteCommand("PRAGMA table_info([" & strTabelle & "])", lite), rd = cmd.ExecuteReader()
                    While rd.Read()
                        Spalten.Add("[" & rd.GetString(1) & "]")
                    End While
                End Using
                ' The copy maps every column by name onto the server's table.
                Zeilen(conn, "SELECT " & String.Join(",", Spalten) & " FROM [" & strTabelle.Replace("tblDB", "tblSQL") & "]")
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Uebertragung_mit_Fehler_laesst_die_Schluessel_stehen()
        StartTests.Starten(Db)
        Dim strKopie = Path.Combine(Path.GetTempPath(), "Base_" & Guid.NewGuid.ToString("N") & ".db")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), strKopie)
        Try
            ' A Base.db without its last listed table: the transfer stops there, after tblSQLObject's keys were dropped.
            Using lite As New SQLiteConnection("Data Source=" & strKopie), cmd As New SQLiteCommand("DROP TABLE tbl_Invoice_Iso_6523_ICD_list", lite)
                lite.Open()
                cmd.ExecuteNonQuery()
            End Using
            BaseDBtoMSSQL(True)
            Assert.Empty(Meldungen)
            strActSQLiteDatabase = strKopie
            BaseDBtoMSSQL(True)
            Assert.Single(Meldungen)
            ' The keys of tblSQLObjectMenu and tblSQLObjectCustomer that point at tblSQLObject are there again.
            Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
                Assert.Equal({"tblSQLObjectCustomer", "tblSQLObjectMenu"}, Lies(conn, "SELECT OBJECT_NAME(parent_object_id) AS T FROM sys.foreign_keys
                    WHERE referenced_object_id = OBJECT_ID('tblSQLObject') ORDER BY T").AsEnumerable().Select(Function(r) CStr(r("T"))))
            End Using
        Finally
            SQLiteConnection.ClearAllPools()
            File.Delete(strKopie)
        End Try
    End Sub
End Class
