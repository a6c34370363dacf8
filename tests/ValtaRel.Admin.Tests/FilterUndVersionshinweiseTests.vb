' Two statements of 011's shell as its pages send them: the release notes of the settings page (MainSettings.13
' LoadReleaseNotes) from the Base.db the program ships, and the lines of a saved grid filter (Page_FlexiFilter) in
' tblFlexiFilterDetails on the SQL Server stand-in: written one per condition, read back when the filter is chosen, and
' the lines of filters that are gone removed when the filter generator opens (RemoveFilterReste).
Imports System.IO

Public Class FilterUndVersionshinweiseTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Versionshinweise_aus_Base_db()
        Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), "", True),
              cmd As New SQLiteCommand("SELECT ID, Version, Notes, ReleaseDate FROM tblDBReleaseNotes
            ORDER BY Version DESC", lite),
              rd = cmd.ExecuteReader()
            Assert.Equal(4, rd.FieldCount)
        End Using
    End Sub

    <Fact>
    Public Sub Filterzeilen_speichern_lesen_und_Reste_entfernen()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Dim intFilterID = CInt(Lies(conn, "INSERT INTO dbo.tblFlexiFilter (ClientID, UserID, Modul, Filtername, [Enabled]) VALUES (1, 7, @p0, @p1, 1); SELECT SCOPE_IDENTITY()", "Kunden", "Offene").Rows(0)(0))
            For Each strVariables In {"Name|Text|=|Muster|||True|AND", "Ort|Text|=|Musterstadt|||True|AND"}
                SQL.ExecuteSQLString("INSERT INTO dbo.tblFlexiFilterDetails(FilterDetail, FlexiFilterID) VALUES(N'" & Replace(strVariables, "'", "''") & "', " & intFilterID & ")", conn, 0, Nothing)
            Next
            ' A line whose filter was deleted.
            SQL.ExecuteSQLString("INSERT INTO dbo.tblFlexiFilterDetails(FilterDetail, FlexiFilterID) VALUES(N'Alt|Text|=|x|||True|AND', " & (intFilterID + 1) & ")", conn, 0, Nothing)

            Using cmd As New SqlClient.SqlCommand("DELETE FROM tblFlexiFilterDetails
        FROM tblFlexiFilter RIGHT OUTER JOIN tblFlexiFilterDetails ON tblFlexiFilter.FlexiFilterID = tblFlexiFilterDetails.FlexiFilterID
        WHERE (tblFlexiFilter.Filtername IS NULL)", conn)
                Assert.Equal(1, cmd.ExecuteNonQuery())
            End Using
            Dim Zeilen = Lies(conn, "SELECT FilterDetail FROM dbo.tblFlexiFilterDetails WHERE FlexiFilterID = " & intFilterID & "")
            Assert.Equal({"Name|Text|=|Muster|||True|AND", "Ort|Text|=|Musterstadt|||True|AND"}, Zeilen.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        End Using
    End Sub
End Class
