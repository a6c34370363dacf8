' The main menu (Mod_CreateMenu.CreateMainMenu, compiled here with MenuStandIns.vb) from the rows of
' tblDBObjectMenu in a Base.db made by the test: the tree by parent ID, hidden rows and, outside admin mode,
' admin-only or locked modules left out, a folder left empty collapsed, the tag MenuItem_Click splits.
Imports System.IO

Public Class MenuTests
    Implements IDisposable

    Private ReadOnly strBaseDb As String = Path.Combine(Path.GetTempPath(), "Base_" & Guid.NewGuid.ToString("N") & ".db")

    Public Sub New()
        Using conn As New SQLiteConnection("Data Source=" & strBaseDb)
            conn.Open()
            Using cmd As New SQLiteCommand("CREATE TABLE tblDBObjectMenu (DBObjectMenuID INTEGER PRIMARY KEY, DBObjectMenuParentID INTEGER,
                DBObjectID INTEGER, MenuName TEXT, Visible BOOLEAN NOT NULL DEFAULT 1, OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0);
                INSERT INTO tblDBObjectMenu VALUES (1, 0, NULL, 'Stammdaten', 1, 0), (2, 1, 10, 'Personal', 1, 0),
                (3, 1, 11, 'Benutzerlog', 1, 1), (4, 0, NULL, 'Betrieb', 1, 0), (5, 4, 12, 'Kataster', 1, 0),
                (6, 0, 13, 'Versteckt', 0, 0), (7, 99, 83, 'Portal', 1, 0)", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        strActSQLiteDatabase = strBaseDb
        lstNoAccess = New List(Of Long) From {12}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SQLiteConnection.ClearAllPools()
        File.Delete(strBaseDb)
    End Sub

    Private Shared Function Namen(Items As List(Of MenuItem)) As String
        Return String.Join(",", Items.Select(Function(m) CStr(m.Header)))
    End Function

    <Fact>
    Public Sub Hauptmenue_aus_BaseDb()
        boolAdminMode = False
        CreateMainMenu()
        Dim Top = MainWindow_Global.MenuMain.Items
        Assert.Equal("Stammdaten,Betrieb,Portal", Namen(Top))
        Assert.Equal("Personal", Namen(Top(0).Items))
        Assert.Equal("2|1|Personal|10", Top(0).Items(0).Tag)
        Assert.Equal(Visibility.Visible, Top(0).Visibility)
        Assert.Equal(Visibility.Collapsed, Top(1).Visibility)
        Assert.Equal(4, lstAllMenus.Count)

        boolAdminMode = True
        CreateMainMenu()
        Top = MainWindow_Global.MenuMain.Items
        Assert.Equal("Personal,Benutzerlog", Namen(Top(0).Items))
        Assert.Equal("Kataster", Namen(Top(1).Items))
        Assert.Equal(Visibility.Visible, Top(1).Visibility)
    End Sub
End Class
