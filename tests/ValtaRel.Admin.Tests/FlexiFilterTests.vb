' Saved grid filters (page_flexifilter): a filter with its rows as the page saves them (tblFlexiFilter, one
' tblFlexiFilterDetails row per filter row), the rows read back when the filter is chosen, and the clean-up at the
' page's start that drops rows whose filter is gone.
Public Class FlexiFilterTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Filter_speichern_laden_und_aufraeumen()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Lies(conn, "INSERT INTO dbo.tblFlexiFilter(FilterDetails, FilterComplete, ClientID, Enabled, Modul, Filtername, UserID, SortString) VALUES ('', '', 5, 1, 'Kunden', @p0, 7, '')", "Nord")
            Dim intSelectedFilterID As Integer = SQL.GetSingleIntFromSQL("SELECT FlexiFilterID FROM dbo.tblFlexiFilter WHERE Filtername='Nord' AND Modul='Kunden' AND UserID=7 AND ClientID=5", conn, 0)
            Dim strVariables As String = "Name|Text|=|O'Neil||ASC|True|UND"
            Dim strSql = "INSERT INTO dbo.tblFlexiFilterDetails(FilterDetail, FlexiFilterID)"
            strSql &= " VALUES(N'" & Replace(strVariables, "'", "''") & "', " & intSelectedFilterID & ")"
            Call SQL.ExecuteSQLString(strSql, conn, 0, Nothing)
            Assert.Equal(strVariables, Lies(conn, "SELECT FilterDetail FROM dbo.tblFlexiFilterDetails WHERE FlexiFilterID = " & intSelectedFilterID & "").Rows(0)(0))

            ' the filter deleted without its rows: the page's start removes them
            SQL.ExecuteSQLString("DELETE FROM tblFlexiFilter WHERE FlexiFilterID = " & intSelectedFilterID & "", conn, 0, Nothing)
            SQL.ExecuteSQLString("DELETE FROM tblFlexiFilterDetails
        FROM tblFlexiFilter RIGHT OUTER JOIN tblFlexiFilterDetails ON tblFlexiFilter.FlexiFilterID = tblFlexiFilterDetails.FlexiFilterID
        WHERE (tblFlexiFilter.Filtername IS NULL)", conn, 0, Nothing)
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblFlexiFilterDetails"))
        End Using
    End Sub
End Class
