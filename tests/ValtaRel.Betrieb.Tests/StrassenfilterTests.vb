' Straßenfilter of the telematics reports (SubPage_Einsatzmanager_Strassenfilter): the user's earlier choice is
' deleted and the chosen road sections (their Schnitt) are bulk copied into tmptblTeleStrassenFilterIDUser, as the
' page does.
Imports System.Data.SqlClient

<Collection("Betrieb")>
Public Class StrassenfilterTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Gewaehlte_Abschnitte_des_Benutzers()
        lngActUserID = 7001
        ' There are two passes, {11, 12} and then {13}; the second pass must remove the first
        ' pass's rows, so only 13 is left at the end.
        For Each Auswahl In {New Integer() {11, 12}, New Integer() {13}}
            Using SQLCon = Verbindung()
                ' Deleting first makes each pass replace the user's earlier choice instead of
                ' adding to it; without this line the table would end with 11, 12 and 13.
                ExecuteSQLString("DELETE FROM tmptblTeleStrassenFilterIDUser WHERE UserID=" & lngActUserID & "", SQLCon, 0, Nothing)
                Dim table As New DataTable
                table.Columns.AddRange(New DataColumn() {New DataColumn("UserID", GetType(Integer)), New DataColumn("StrassenFilterPK", GetType(Integer))})
                For Each lngSchnitt In Auswahl
                    table.Rows.Add(lngActUserID, lngSchnitt)
                Next
                Using TheTransaction As SqlTransaction = SQLCon.BeginTransaction
                    ' The bulk copy is given the open transaction so its rows are written inside
                    ' it.
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SQLCon, SqlBulkCopyOptions.Default, TheTransaction)
                        bulkCopy.DestinationTableName = "tmptblTeleStrassenFilterIDUser"
                        ' Columns are mapped by name, so the DataTable's column order need not
                        ' match the destination table's.
                        For Each col As String In New String() {"UserID", "StrassenFilterPK"}
                            bulkCopy.ColumnMappings.Add(col, col)
                        Next
                        bulkCopy.WriteToServer(table)
                    End Using
                    ' The copied rows stay uncommitted until here.
                    TheTransaction.Commit()
                End Using
            End Using
        Next
        ' Exactly one row, 13, is expected: the second choice replaced the first.
        Assert.Equal({13}, Abfrage("SELECT StrassenFilterPK FROM tmptblTeleStrassenFilterIDUser WHERE UserID = @u", "@u", lngActUserID).AsEnumerable().Select(Function(r) CInt(r(0))))
        lngActUserID = 7
    End Sub
End Class
