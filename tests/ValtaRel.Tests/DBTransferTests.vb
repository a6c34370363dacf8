' Mod_DBTransfer (011's copy of Base.db tables into SQL Server, compiled here with DBTransferStandIns.vb) against
' the SQL Server stand-in: CreateSQLBaseTable makes the tblSQL table from the SQLite definition, CopyTable_SQLite_SQL
' fills it by SqlBulkCopy, GetForeignKeys reads the keys that point at a table from the catalog views.
Imports System.IO
Imports System.Reflection

Public Class DBTransferTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly Db As SqlServerFixture
    ''' <summary>
    ''' Each test instance gets its own temporary Base.db name, a GUID in "N" form without hyphens,
    ''' so runs never share the file that Dispose deletes afterwards.
    ''' </summary>
    Private ReadOnly strBaseDb As String = Path.Combine(Path.GetTempPath(), "Base_" & Guid.NewGuid.ToString("N") & ".db")

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled SQLite connections can keep the file open, so the pools are cleared before
        ' File.Delete removes it.
        SQLiteConnection.ClearAllPools()
        File.Delete(strBaseDb)
    End Sub

    ''' <summary>
    ''' Mod_DBTransfer's methods are non-public and shared, so they are found by name and invoked
    ''' with no instance; args must follow the method's parameter order.
    ''' </summary>
    Private Shared Function Rufe(strName As String, ParamArray args As Object()) As Object
        Return GetType(Mod_DBTransfer).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    <Fact>
    Public Sub BaseDb_Tabellen_werden_mit_Schluesseln_nach_SQL_Server_kopiert()
        Using conn As New SQLiteConnection("Data Source=" & strBaseDb)
            conn.Open()
            ' The third table uses quoted identifiers, so the copied definitions cover quoted and
            ' unquoted names; row 7 holds a NULL Wert and Aktiv 0.
            Using cmd As New SQLiteCommand("CREATE TABLE tblDBTest (TestID INTEGER PRIMARY KEY, Name TEXT, Wert DOUBLE, Aktiv BOOLEAN NOT NULL DEFAULT 1);
                CREATE TABLE tblDBTestDetail (DetailID INTEGER PRIMARY KEY, TestID INTEGER REFERENCES tblDBTest (TestID), Notiz TEXT);
                CREATE TABLE ""tblDBTestFoto"" (""FotoID"" INTEGER PRIMARY KEY, ""DetailID"" INTEGER REFERENCES ""tblDBTestDetail""(""DetailID""), ""Datei"" TEXT);
                INSERT INTO tblDBTest VALUES (3, 'Linde', 2.5, 1), (7, 'Eiche', NULL, 0);
                INSERT INTO tblDBTestDetail VALUES (1, 7, 'Astbruch')", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        Using cnnSQL = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Using cnnSQLite = cyneren.base.SQLite.MakeNewSQLiteConnection(strBaseDb, "", True)
                ' The order puts each referenced table before the one pointing at it; the target
                ' name swaps the prefix, e.g. tblDBTestDetail becomes tblSQLTestDetail.
                For Each strTabelle In {"tblDBTest", "tblDBTestDetail", "tblDBTestFoto"}
                    Rufe("CreateSQLBaseTable", strTabelle, cnnSQLite, cnnSQL)
                    Rufe("CopyTable_SQLite_SQL", strTabelle, strTabelle.Replace("tblDB", "tblSQL"), False, cnnSQL, cnnSQLite)
                Next
            End Using

            Dim dt = GetValuesFromSQLDT("SELECT T.TestID, T.Name, T.Wert, T.Aktiv, D.Notiz FROM tblSQLTest T LEFT JOIN tblSQLTestDetail D ON D.TestID = T.TestID ORDER BY T.TestID", cnnSQL)
            ' Rows compare as pipe-joined invariant strings: NULL becomes empty, the boolean reads
            ' True/False, and TestID 3 has no detail row, so its Notiz is empty.
            Assert.Equal({"3|Linde|2.5|True|", "7|Eiche||False|Astbruch"},
                         dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(o) Convert.ToString(o, Globalization.CultureInfo.InvariantCulture)))))

            ' The key of tblSQLTestDetail that points at tblSQLTest, as BaseDBtoMSSQL drops and re-adds it.
            Dim Schluessel As LinkedList(Of Dictionary(Of String, String)) = Rufe("GetForeignKeys", "tblSQLTest", cnnSQL)
            ' tblSQLTestFoto points at tblSQLTestDetail rather than at tblSQLTest, so exactly one
            ' key is expected.
            Assert.Single(Schluessel)
            Dim fk = Schluessel.First.Value
            ' The REFERENCES clause gave no ON DELETE rule, so the key reads NO_ACTION.
            Assert.Equal({"tblSQLTestDetail", "TestID", "tblSQLTest", "TestID", "NO_ACTION"}, {fk("table"), fk("column"), fk("referenced_table"), fk("referenced_column"), fk("onDelete")})
        End Using
    End Sub
End Class
