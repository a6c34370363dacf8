Imports System.Data.SqlClient
Imports cyneren.base

' 003's SQL helpers, unchanged, against the SQL Server stand-in (stubs/SqlServer) with the schema of database/.
Public Class SqlHelperTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Copied from the class fixture; every connection of this class uses it.
    ''' </summary>
    Private ReadOnly Server As String

    Public Sub New(fixture As SqlServerFixture)
        Server = fixture.Server
    End Sub

    ''' <summary>
    ''' Without a lock name and with open False the connection stays closed. With a lock name it
    ''' comes back open while the lock is held, and Nothing when another connection already holds
    ''' it.
    ''' </summary>
    Private Function Conn(Optional open As Boolean = False, Optional appLock As String = Nothing) As SqlConnection
        Return MakeNewSQLConnection(Server, SqlServerFixture.Database, "Dinob", "x", 5, open, False, appLock, 0)
    End Function

    <Fact>
    Public Sub ConnectionWithAndWithoutAppLock()
        Using c = Conn()
            Assert.Equal(ConnectionState.Closed, c.State)
            ' The helper reads on a closed connection, and the connection is still closed
            ' afterwards.
            Assert.Equal(SqlServerFixture.Database, GetSingleStringFromSQL("SELECT DB_NAME()", c))
        End Using
        Using holder = Conn(appLock:="PlanerLock")
            Assert.Equal(ConnectionState.Open, holder.State)
            ' Asking for the lock again while holder keeps it returns Nothing.
            Assert.Null(Conn(appLock:="PlanerLock"))
        End Using
        ' Disposing holder releases the lock, so the same name can be taken again.
        Using again = Conn(appLock:="PlanerLock")
            Assert.NotNull(again)
        End Using
    End Sub

    <Fact>
    Public Sub WriteAndReadRows()
        Using c = Conn(open:=True)
            ExecuteSQLString("CREATE TABLE tblTestRows (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50), Menge int, Datum datetime)", c)
            Assert.Equal(0L, GetMaxID("tblTestRows", "ID", c)) ' MAX of an empty table is NULL
            ' Values go into the SQL as literals, so text needs quotes, and the N prefix keeps 'ü'
            ' intact.
            InsertInto("tblTestRows", New Dictionary(Of String, String) From {{"Name", "N'Müller'"}, {"Menge", "3"}, {"Datum", "'20260301'"}}, c)
            Dim id As Long = InsertIntoWithResult("tblTestRows", New Dictionary(Of String, String) From {{"Name", "'Schmidt'"}, {"Menge", "5"}}, c)
            ' InsertIntoWithResult returns the new identity, which is 2 for the second row.
            Assert.Equal(2L, id)
            ' The two rows give 3 + 5 = 8.
            Assert.Equal(8, GetSingleIntFromSQL("SELECT SUM(Menge) FROM tblTestRows", c))
            ' a key field with ID 0 and no text ID changes no row, not every row
            UpdateTable("tblTestRows", "ID", 0, "", New Dictionary(Of String, String) From {{"Menge", "7"}}, c)
            ' The sum is still 8, which shows that no row took Menge 7.
            Assert.Equal(8, GetSingleIntFromSQL("SELECT SUM(Menge) FROM tblTestRows", c))
            Assert.Equal("Müller", GetSingleStringFromSQL("SELECT TOP 1 Name FROM [dbo].[tblTestRows] ORDER BY ID", c))
            Assert.Equal(New Date(2026, 3, 1), GetSingleDateFromSQL("SELECT Datum FROM tblTestRows WHERE ID = 1", c))
            ' Rows can be indexed by column name.
            Dim rows = GetValuesFromSQL("SELECT Name, Menge FROM tblTestRows ORDER BY ID", c).ToList()
            Assert.Equal("Schmidt", rows(1)("Name"))
            ' A query with no rows returns Nothing, not an empty sequence.
            Assert.Null(GetValuesFromSQL("SELECT Name FROM tblTestRows WHERE ID = 99", c))
            Dim dt As DataTable = GetValuesFromSQLDT("SELECT ID, Name FROM tblTestRows WHERE Menge > 4", c)
            Assert.Equal(1, dt.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FieldValuesAreSetFoundAndUpdated()
        Using c = Conn(open:=True)
            Functions.SetFieldValue(FieldValue:="angenommen", lngClientID:="77", FieldIdentity:="4", Group:="Auftragsstatus", secondFieldValue:="#FF00FF00", SQLConn:=c)
            Dim found = Functions.GetFieldValue(lngClientID:="77", Group:="Auftragsstatus", SQLConn:=c)
            ' One row comes back as nine entries: index 0 holds the value, 1 the ID and 5 the
            ' second value.
            Assert.Equal(9, found.Count)
            Assert.Equal("angenommen", found(0))
            Assert.Equal("#FF00FF00", found(5))
            Functions.UpdateFieldValue(FieldValueID:=CLng(found(1)), UpdateColumn:="FieldValue", UpdateValue:="erledigt", SQLConn:=c)
            Assert.Equal("erledigt", Functions.GetFieldValue(lngClientID:="77", Group:="Auftragsstatus", SQLConn:=c)(0))
            ' Order statuses are returned as "value|FieldIdentity".
            Assert.Equal(New List(Of String) From {"erledigt|4"}, Auftraege.GetListAuftragsstatus(77, c))
        End Using
    End Sub

    <Fact>
    Public Sub StoredProcedureReturnsItsOutputParameter()
        Using c = Conn(open:=True)
            ExecuteSQLString("CREATE PROCEDURE dbo.Test_Verdoppeln @Wert int, @textOut nvarchar(100) OUTPUT AS
BEGIN
    SET @textOut = CAST(@Wert * 2 AS nvarchar(100))
END", c)
            ' All parameters are passed as strings, and "@textOut" is named as the output whose
            ' text is returned: 21 × 2 = "42".
            Dim result = ExecuteStoredProcedure("Test_Verdoppeln", c, New Dictionary(Of String, String) From {{"@Wert", "21"}, {"@textOut", ""}}, 0, "@textOut")
            Assert.Equal("42", result)
        End Using
    End Sub

    <Fact>
    Public Sub RolledBackTransactionLeavesNoRow()
        Using c = Conn(open:=True)
            ExecuteSQLString("CREATE TABLE tblTestTA (ID int)", c)
            Dim ta = c.BeginTransaction()
            ' The transaction must be passed on, because SqlClient rejects a command on a
            ' connection with a pending local transaction unless that transaction is set on it.
            ExecuteSQLString("INSERT INTO tblTestTA (ID) VALUES (1)", c, 0, ta)
            ta.Rollback()
            ' After the rollback the table is empty.
            Assert.Equal(0, GetSingleIntFromSQL("SELECT COUNT(*) FROM tblTestTA", c))
        End Using
    End Sub

    <Fact>
    Public Sub SqlErrorReachesTheCaller()
        Using c = Conn()
            ' The helper wraps the SqlException in a plain Exception whose message names the
            ' missing table.
            Dim ex = Assert.Throws(Of Exception)(Sub() ExecuteSQLString("SELECT * FROM tblGibtEsNicht", c))
            Assert.IsType(Of SqlException)(ex.InnerException)
            Assert.Contains("tblGibtEsNicht", ex.Message)
            ' The connection was closed before the call and stays closed after the error.
            Assert.Equal(ConnectionState.Closed, c.State)
        End Using
        ' an unknown column is refused as SQL Server refuses it (207), not read as a text
        Using c = Conn(True)
            Dim cmd As New SqlCommand("SELECT TOP 1 [gibtsnicht] AS x, TBID FROM tblMaterial WHERE [gibtsnicht] = 'gibtsnicht'", c)
            Dim sqlEx = Assert.Throws(Of SqlException)(Sub() cmd.ExecuteScalar())
            Assert.Equal(207, sqlEx.Number)
            Assert.Equal("Invalid column name 'gibtsnicht'.", sqlEx.Errors(0).Message)
            ' a negative length in LEFT (CHARINDEX of a missing separator, less 1) is refused (537)
            sqlEx = Assert.Throws(Of SqlException)(Sub() Call New SqlCommand("SELECT LEFT(N'abc', CHARINDEX(N'|', N'abc') - 1)", c).ExecuteScalar())
            Assert.Equal({"537: Invalid length parameter passed to the LEFT or SUBSTRING function."}, sqlEx.Errors.Cast(Of SqlError).Select(Function(e) e.Number & ": " & e.Message))
            ' an explicit value for an IDENTITY column while IDENTITY_INSERT is off is refused (544)
            cmd.CommandText = "INSERT INTO tblUser (UserID, NTUser) VALUES (5, 'x')"
            ' Error 544 needs no IDENTITY_INSERT set, which is why the medium test turns it on
            ' before giving tblUser an explicit ID.
            Assert.Equal(544, Assert.Throws(Of SqlException)(Sub() cmd.ExecuteNonQuery()).Number)
        End Using
    End Sub
End Class
