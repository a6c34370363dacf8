' Änderungsprotokoll (MainPage_Admin_ChangeLog, from a page's context menu; for Fahrzeuge und Geräte, 18): a vehicle
' made by FahrzeugUndGeraete_INSERT and changed by FahrzeugUndGeraete_Update as that page calls them, and the
' protocol's own statement listing the changes with their action, user and old and new value.
Imports System.Data.SqlClient

''' <summary>
''' xUnit builds one SqlServerFixture for this class and hands the same instance to every test
''' through the constructor, so the test writes into the fixture's shared database.
''' </summary>
Public Class ChangeLogTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Neues_und_geaendertes_Fahrzeug_im_Protokoll()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' The insert procedure takes the new vehicle as column-name/value pairs in a
            ' table-valued parameter; Lies binds "M-LOG 1" to @p0, and userID 7 is what later
            ' shows in the log rows.
            Lies(conn, "DECLARE @valToInsert dbo.tblt_FahrzeugUndGeraete_ValuesToInsert
            INSERT INTO  @valToInsert(fugColumnName, fugValue)
            VALUES ('Kennzeichen', @p0), ('ClientID', '5'), ('Year', '2026'), ('Hersteller', 'MAN')
            EXEC dbo.FahrzeugUndGeraete_INSERT 
            @fugValuesToInsert  = @valToInsert, @userID  = 7", "M-LOG 1")
            ' The new FuGID is read back by its plate so that the update below can address the
            ' same row.
            Dim FuGID = CLng(Lies(conn, "SELECT FuGID FROM tblFahrzeugeundGeräte WHERE Kennzeichen = @p0", "M-LOG 1").Rows(0)(0))
            ' Kennzeichen is resent unchanged, Hersteller goes from MAN to Mercedes and
            ' Fahrzeugbeschreibung is newly filled, so only the last two should yield update rows.
            Lies(conn, "DECLARE @valToUpdate dbo.tblt_FahrzeugUndGeraete_Values;
                INSERT INTO  @valToUpdate(FuGID, fugColumnName, fugValue)
                VALUES (@p0, 'Kennzeichen', 'M-LOG 1'), (@p0, 'Hersteller', 'Mercedes'), (@p0, 'Fahrzeugbeschreibung', 'Unimog')
                EXEC dbo.FahrzeugUndGeraete_Update 
                @fugValuesToUpdate = @valToUpdate, @userID  = 7", FuGID)

            Dim strList As New List(Of String) From {"FahrzeugUndGeraete_Update", "Fahrzeug_Delete", "FahrzeugUndGeraete_Insert"}
            ' One named parameter per context, giving "IN (@ctx0,@ctx1,@ctx2)", each bound to the
            ' matching entry of strList in the loop below.
            Dim lstChangeContexts = strList.Select(Function(c, i) "@ctx" & i).ToList()
            Dim strSQL = $"SELECT * FROM tbl_Cyneren_changelog WHERE ChangeContext IN ({String.Join(",", lstChangeContexts)}) ORDER BY changeTimestamp DESC"
            Dim Zeilen As New List(Of String)
            Using cmd As New SqlCommand(strSQL, conn)
                For i = 0 To strList.Count - 1
                    cmd.Parameters.AddWithValue(lstChangeContexts(i), strList(i))
                Next
                Using rd = cmd.ExecuteReader
                    Do While rd.Read
                        ' Each row becomes "action user old > new"; an empty old value leaves two
                        ' spaces, as in "i 7  > Kennzeichen: M-LOG 1".
                        Zeilen.Add(rd("changeAction") & " " & CLng(rd("userId")) & " " & Nz(rd("oldValue"), "") & " > " & Nz(rd("newValue"), Nothing))
                        Assert.IsType(Of Date)(rd("changeTimestamp"))
                    Loop
                End Using
            End Using
            ' Sorting makes the comparison independent of the timestamp order the query returns.
            Zeilen.Sort()
            ' One insert row keyed by the plate and two update rows, each value prefixed by the
            ' plate and column; the unchanged Kennzeichen logs nothing.
            Assert.Equal({"i 7  > Kennzeichen: M-LOG 1", "u 7 M-LOG 1 | Fahrzeugbeschreibung:  > M-LOG 1 | Fahrzeugbeschreibung: Unimog", "u 7 M-LOG 1 | Hersteller: MAN > M-LOG 1 | Hersteller: Mercedes"}, Zeilen)
        End Using
    End Sub
End Class
