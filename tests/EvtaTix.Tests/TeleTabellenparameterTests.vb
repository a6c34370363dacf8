Imports System.Data.SqlClient

' 005's telematics reports hand the deployments to their procedure as a table-valued parameter of
' dbo.tblt_teleEinsatzIds (TelematikData.GetMultipleRecordSets, a stored-procedure call) and read back every result
' set. The report's own procedure (teleGetReportData) is not in database/; a procedure of the test returns what it
' was handed.
Public Class TeleTabellenparameterTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Einsaetze_als_Tabellenparameter()
        Dim strVerbindung = "Data Source=" & Db.Server & ";Initial Catalog=" & SqlServerFixture.Database & ";User ID=sa;Password="
        Using c As New SqlConnection(strVerbindung)
            c.Open()
            Using cmd As New SqlCommand("CREATE PROCEDURE dbo.test_EinsatzIds @teleEinsatzIds dbo.tblt_teleEinsatzIds READONLY
                AS
                BEGIN
                    SELECT TeleEinsatzID FROM @teleEinsatzIds ORDER BY TeleEinsatzID;
                    SELECT COUNT(*) AS Anzahl FROM @teleEinsatzIds;
                END", c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim tvpParameter As New DataTable
        tvpParameter.Columns.Add("TeleEinsatzID", GetType(Integer))
        tvpParameter.Rows.Add(250100015)
        tvpParameter.Rows.Add(12)

        Dim recordSets = New TelematikData().GetMultipleRecordSets(strVerbindung, "test_EinsatzIds", tvpParameter, "dbo.tblt_teleEinsatzIds")

        Assert.Equal(2, recordSets.Count)
        Assert.Equal({12, 250100015}, recordSets(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TeleEinsatzID"))))
        Assert.Equal(2, CInt(recordSets(1).Rows(0)("Anzahl")))
    End Sub
End Class
