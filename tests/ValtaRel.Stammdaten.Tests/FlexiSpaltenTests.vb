' The grids' column definitions copied from Base.db into SQL Server (Mod_Flexi.RefreshFlexiColumnsForSQL, which UC_Flexi
' runs before it reads them): a row that cannot be copied leaves the source's definitions as they were.
Imports System.Data.SQLite
Imports System.IO

Public Class FlexiSpaltenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Spalten_bleiben_wenn_eine_Zeile_nicht_kopiert_wird()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName) VALUES (1, 9901, N'Alt')", conn)
            ' a Base.db whose second column of the source has no [Check] value
            strActSQLiteDatabase = Path.Combine(Path.GetTempPath(), "Spalten_" & Guid.NewGuid.ToString("N") & ".db")
            Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase), cmd As New SQLiteCommand("CREATE TABLE tblFlexiColumns (FlexiColIDPK INTEGER PRIMARY KEY, ColumnName TEXT,
                MaxWidth REAL DEFAULT 0, OrderPosition INTEGER DEFAULT 0, Format TEXT, DefaultWidth REAL DEFAULT 100, Foreground TEXT, FlexiColumnID INTEGER, ColumnCaption TEXT,
                ColumnType TEXT, [Check] BOOLEAN, Show BOOLEAN DEFAULT 1, PrimaryKey BOOLEAN DEFAULT 0, Locked BOOLEAN DEFAULT 0, Visible BOOLEAN DEFAULT 1, MinWidth REAL DEFAULT 0,
                FontWeight TEXT, FlexiSourceID INTEGER, ColumnAlignment INTEGER DEFAULT 0, FromTableName TEXT, [Function] TEXT, AllowChangeVisibility BOOLEAN DEFAULT 1, Formel TEXT,
                BUColumnID INTEGER DEFAULT 0);
                INSERT INTO tblFlexiColumns (ColumnName, FlexiColumnID, FlexiSourceID, [Check]) VALUES ('Neu', 1, 9901, 0), ('Ohne', 2, 9901, NULL)", lite)
                lite.Open()
                cmd.ExecuteNonQuery()
            End Using
            Assert.ThrowsAny(Of Exception)(Sub() RefreshFlexiColumnsForSQL(9901))
            SQLiteConnection.ClearAllPools()
            File.Delete(strActSQLiteDatabase)
            Assert.Equal({1, 0}, {"Alt", "Neu"}.Select(Function(n) CInt(Wert("SELECT COUNT(*) FROM tblFlexiColumns WHERE FlexiSourceID = 9901 AND ColumnName = @N", conn, "@N", n))))
        End Using
    End Sub
End Class
