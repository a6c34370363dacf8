' Two small editors with the statements they send: Materialgruppen (SubPage_EditMaterialgruppen: list, duplicate
' check, new through SQL.InsertInto, change through SQL.UpdateTable, delete; the group is the material's MatGruppID)
' and the building objects of Bestandszuweisung (Page_EditBestandszuweisung: list, new, change, delete).
Imports System.Data.SqlClient

Public Class MaterialgruppenBauwerkeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Materialgruppen_und_Bauobjekte_bearbeiten()
        Using conn = Verbinden(Db)
            ' Dublette is the page's duplicate check: a name counts as taken when this client
            ' already has a group of exactly that name, so it is false before the insert and true
            ' after it.
            Dim Dublette = Function(Name As String) Ergebnisse("SELECT Materialgruppe
        FROM tblMaterialgruppe
        WHERE (((Materialgruppe)=@Materialgruppe) AND ((ClientID)=@ClientID))", conn, "@ClientID", Mandant, "@Materialgruppe", Name)(0).Rows.Count > 0
            Assert.False(Dublette("O'Brien-Kies"))
            ' InsertInto takes each value as a ready SQL literal, so the name is wrapped in quotes
            ' and its apostrophe doubled; "O'Brien-Kies" is sent as 'O''Brien-Kies' and stored
            ' with one apostrophe.
            SQL.InsertInto("tblMaterialgruppe", New Dictionary(Of String, String) From {{"Materialgruppe", "'" & "O'Brien-Kies".Replace("'", "''") & "'"}, {"ClientID", lngActClientID}}, conn)
            Assert.True(Dublette("O'Brien-Kies"))
            ' Taking the first row by name assumes no other group of this client sorts before the
            ' new one.
            Dim ID = CLng(Ergebnisse("SELECT * FROM tblMaterialgruppe
        WHERE ClientID=@ClientID
        ORDER BY Materialgruppe", conn, "@ClientID", Mandant)(0).Rows(0)("MatGruppID"))
            SQL.UpdateTable("tblMaterialgruppe", "MatGruppID", CStr(ID), "", New Dictionary(Of String, String) From {{"Materialgruppe", "'Splitt'"}}, conn)
            Assert.Equal("Splitt", Wert("SELECT Materialgruppe FROM tblMaterialgruppe WHERE MatGruppID = @ID", conn, "@ID", ID))
            SQL.ExecuteSQLString("DELETE FROM tblMaterialgruppe WHERE MatGruppID=" & ID & "", conn, 0, Nothing)
            ' After the delete the same check reports the renamed group's name as free again.
            Assert.False(Dublette("Splitt"))

            ' The building object goes through parameters, so "Brücke" and "m²" need no quoting;
            ' the row is written under lngActClientID but read back under Mandant, so both must
            ' name the same client.
            Using command As New SqlCommand("INSERT INTO tblBauwerke (Bauwerk, Einheit, ClientID)
                            VALUES (@Bauwerk, @Einheit, @ClientID)", conn)
                command.Parameters.Add("@Bauwerk", SqlDbType.NVarChar).Value = "Brücke"
                command.Parameters.Add("@Einheit", SqlDbType.NVarChar).Value = "m²"
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                command.ExecuteNonQuery()
            End Using
            ' Liste queries again on each call, so every use after a change sees the table as it
            ' now is.
            Dim Liste = Function() Ergebnisse("SELECT * FROM tblBauwerke
        WHERE ClientID=@ClientID
        ORDER BY Bauwerk", conn, "@ClientID", Mandant)(0)
            Dim BauwID = CLng(Liste().Rows(0)("BauwID"))
            Using command As New SqlCommand("UPDATE tblBauwerke
                            SET Bauwerk=@Bauwerk, Einheit=@Einheit
                            WHERE BauwID=@BauwID AND ClientID=@ClientID", conn)
                command.Parameters.Add("@Bauwerk", SqlDbType.NVarChar).Value = "Brücke"
                command.Parameters.Add("@Einheit", SqlDbType.NVarChar).Value = "m"
                command.Parameters.Add("@BauwID", SqlDbType.BigInt).Value = BauwID
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                command.ExecuteNonQuery()
            End Using
            Assert.Equal("Brücke|m", Liste().Rows(0)("Bauwerk") & "|" & Liste().Rows(0)("Einheit"))
            SQL.ExecuteSQLString("DELETE FROM tblBauwerke WHERE BauwID=" & BauwID & " AND ClientID=" & CLng(lngActClientID) & "", conn, 0, Nothing)
            ' No rows left shows the delete removed this client's only building object.
            Assert.Equal(0, Liste().Rows.Count)
        End Using
    End Sub
End Class
