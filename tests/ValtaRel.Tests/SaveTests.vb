' Mod_Save.SaveData (compiled here with SaveStandIns.vb) against the SQL Server stand-in: the page's fields, each
' a title with its tblSQLBuColumn ID beside an input control, become an INSERT of a new record (with the client,
' year and user columns the table has) and an UPDATE of an existing one after a history row of each old value.
Public Class SaveTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared Function Feld(ColumnID As Long, Eingabe As UserControl, Inhalt As FrameworkElement) As Object
        Dim sp As New StackPanel
        sp.Children.Add(New UC_TextblockTitle With {.UC_ColumnID = ColumnID})
        Dim g As New Grid
        g.Children.Add(Inhalt)
        Eingabe.Content = g
        sp.Children.Add(Eingabe)
        Return Inhalt
    End Function

    <Fact>
    Public Sub Neuer_Datensatz_und_Aenderung_mit_Historie()
        DicClsMainBUColumnDetails = New Dictionary(Of Long, BUColumnDetails) From {
            {11, New BUColumnDetails With {.ColumnName = "Name", .ColumnType = 8}},
            {12, New BUColumnDetails With {.ColumnName = "Menge", .ColumnType = 4}},
            {13, New BUColumnDetails With {.ColumnName = "Aktiv", .ColumnType = 1}}}
        lngActClientID = 5 : lngActYear = 2026 : lngActUserID = 7 : strActUsername = "mmuster"
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            SQL.ExecuteSQLString("CREATE TABLE tblSaveTest (SaveTestID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50),
                Menge decimal(10,2), Aktiv bit, ClientID int, [Year] int, [User] nvarchar(50))", conn)
            Dim txtName As New TextBox With {.Text = "O'Neil"}
            Dim lst As New List(Of Object) From {Feld(11, New UC_TextboxText, txtName),
                Feld(12, New UC_TextboxNumbers, New TextBox With {.Text = "12,5"}),
                Feld(13, New UC_ToggleSwitch, New MahApps.Metro.Controls.ToggleSwitch With {.IsOn = True})}

            Dim ID As Long = SaveData("tblSaveTest", "SaveTestID", 0, True, False, 0, lst, "Test", 0, 0, False, False, conn)
            Dim dt As New DataTable
            Using da As New SqlClient.SqlDataAdapter("SELECT * FROM tblSaveTest", conn)
                da.Fill(dt)
            End Using
            Assert.Equal(1, dt.Rows.Count)
            Dim r = dt.Rows(0)
            Assert.Equal(ID, CLng(r("SaveTestID")))
            Assert.Equal("O'Neil", r("Name"))
            Assert.Equal(12.5D, CDec(r("Menge")))
            Assert.True(CBool(r("Aktiv")))
            Assert.Equal({5L, 2026L}, {CLng(r("ClientID")), CLng(r("Year"))})
            Assert.Equal("mmuster", r("User"))

            txtName.Text = "Meier"
            Assert.Equal(ID, SaveData("tblSaveTest", "SaveTestID", ID, False, False, 0, lst.Take(1).ToList, "Test", 0, 0, False, False, conn))
            Assert.Equal("Meier", SQL.GetSingleStringFromSQL("SELECT Name FROM tblSaveTest WHERE SaveTestID = " & ID, conn))
            Assert.Equal("11|" & ID & "|O'Neil|7", SQL.GetSingleStringFromSQL(
                "SELECT CAST(ColumnID AS nvarchar) + '|' + CAST(DS_PKID AS nvarchar) + '|' + OldValue + '|' + CAST(UserID AS nvarchar) FROM tblUpdateHistory", conn))
            ' nothing changed: no update, 0 as for a failed save
            Assert.Equal(0L, SaveData("tblSaveTest", "SaveTestID", ID, False, False, 0, New List(Of Object), "Test", 0, 0, False, False, conn))
        End Using
    End Sub
End Class
