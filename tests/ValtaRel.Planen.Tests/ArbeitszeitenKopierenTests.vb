' Arbeitszeiten kopieren (SubPage_Arbeitszeiten_Kopieren, a WPF page): its save sends, in one transaction, a table
' variable of dbo.tblt_AZ_PersNr filled with the chosen persons, then AZ_copyArbTypPers with the persons as a
' table-valued parameter (the page's CreateDataTableFromValues: persNr, clientId) and reads back the persons whose
' days could not be copied. Run here as the page builds the statements.
Imports System.Data.SqlClient

Public Class ArbeitszeitenKopierenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Modelle_auf_Personen_kopieren()
        ' The same client number goes into the seeded rows, the procedure's @clientId and every
        ' person row of the table-valued parameter.
        Const lngActClientID As Integer = 77
        Using c = MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' Person 701's two March days (types 2 and 3) are the models the procedure copies onto
            ' the chosen persons.
            PlanenDaten.Sql(c, "INSERT INTO tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, TypID, NettoStd) VALUES ('701', @p0, '20260302', 2, 8), ('701', @p0, '20260303', 3, 6)", lngActClientID)
            ' Marking 703's March 2026 payroll as done is what makes the procedure name 703 back
            ' instead of copying to it.
            PlanenDaten.Sql(c, "INSERT INTO tblLohnErledigt (ClientID, [Year], Monat, PersNr) VALUES (@p0, 2026, 3, '703')", lngActClientID)
            Dim lstPersNr As New List(Of String) From {"702", "703"}
            Dim lstNichtKopiert As New List(Of String)

            ' Both statements run in this one transaction, and the Commit below makes the copied
            ' rows visible to the counts afterwards.
            Using mySQLTransaction As SqlTransaction = c.BeginTransaction
                Dim tableName = "tblt_AZ_PersNr", proc = "AZ_copyArbTypPers"
                ' Each person becomes a quoted pair with single quotes doubled; for 702 and 703
                ' with client 77 this gives ('702', 77),('703', 77).
                Dim persNrPlaceholders As String = String.Join(",", lstPersNr.Select(Function(v) $"('{Replace(v, "'", "''")}', " & lngActClientID & ")"))
                Dim strSQL = $"DECLARE @meinePersNrn [dbo].[{tableName}]
                    INSERT INTO @meinePersNrn(persNr, clientId)
                    VALUES {persNrPlaceholders};"
                ExecuteSQLString(strSQL, c, 0, mySQLTransaction)

                strSQL = $"DECLARE @RC INT EXECUTE @RC = [dbo].[{proc}] 
                    @persNr,
                    @clientId,
                    @fromDate,
                    @toDate,
                    @replicateFor"
                Using mySQLCommand As New SqlCommand(strSQL, c, mySQLTransaction)
                    ' @persNr is the source person whose days are copied.
                    mySQLCommand.Parameters.Add("@persNr", SqlDbType.NVarChar, 50).Value = "701"
                    mySQLCommand.Parameters.Add("@clientId", SqlDbType.Int).Value = lngActClientID
                    mySQLCommand.Parameters.Add("@fromDate", SqlDbType.Date).Value = #3/1/2026#
                    mySQLCommand.Parameters.Add("@toDate", SqlDbType.Date).Value = #3/31/2026#
                    Dim dt As New DataTable
                    dt.Columns.Add("persNr", GetType(String))
                    dt.Columns.Add("clientId", GetType(Integer))
                    ' One row per chosen target person, in the column order of the table type.
                    For Each k In lstPersNr
                        dt.Rows.Add(k, lngActClientID)
                    Next
                    Dim [paramArray] = New SqlParameter("@replicateFor", SqlDbType.Structured)
                    ' A Structured parameter needs the table type's name so SQL Server can bind
                    ' the DataTable to dbo.tblt_AZ_PersNr.
                    [paramArray].TypeName = "dbo." + tableName + ""
                    [paramArray].Value = dt
                    mySQLCommand.Parameters.Add([paramArray])
                    Using myReader = mySQLCommand.ExecuteReader
                        While myReader.Read
                            ' Each row the procedure returns is a person whose days were not
                            ' copied.
                            lstNichtKopiert.Add(myReader("PersNr"))
                        End While
                    End Using
                End Using
                mySQLTransaction.Commit()
            End Using

            ' 703's March payroll is closed: named back, nothing copied; 702 gets 701's two days.
            Assert.Equal({"703"}, lstNichtKopiert)
            ' Only types 2 and 3 are counted, matching 701's two seeded days.
            Assert.Equal(2, CInt(PlanenDaten.Wert(c, "SELECT COUNT(*) FROM tblArbeitszeitTypPersNr WHERE PersNr = '702' AND ClientID = @p0 AND TypID IN (2, 3)", lngActClientID)))
            Assert.Equal(0, CInt(PlanenDaten.Wert(c, "SELECT COUNT(*) FROM tblArbeitszeitTypPersNr WHERE PersNr = '703' AND ClientID = @p0", lngActClientID)))
        End Using
    End Sub
End Class
