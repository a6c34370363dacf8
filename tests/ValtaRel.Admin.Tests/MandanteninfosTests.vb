' Mandanteninfos (166, SubPage_Settings_Mandanteninfos): the client's own e-invoice terms as the page saves them. A
' new value goes in through the page's insert batch (read from its file; it reads the result rows the procedure writes);
' a changed or emptied one is updated or deleted by its btId. The page reads btId as SqlHierarchyId and sends it as
' a UDT parameter, which the stand-in does not carry, so the update and delete take the btId from the table here.
Imports System.Data.SqlClient

Public Class MandanteninfosTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>InsertCynerenKundeBusinessTermValue's batch; gives the msgType of the result rows.</summary>
    Private Shared Function Einfuegen(conn As SqlConnection, ClientID As Long, BT As String, Value As String) As String()
        Dim SQL As String = Anweisung("SubPage_Settings_Mandanteninfos.xaml.vb", "DECLARE @cynerenKundeBusinessTermsToInsert")
        Using SQLCmd As New SqlCommand(SQL, conn)
            SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
            SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
            SQLCmd.Parameters.AddWithValue("@businessTermValue", Value)
            SQLCmd.Parameters.AddWithValue("@ValidFrom", New Date(1900, 1, 1))
            SQLCmd.Parameters.AddWithValue("@ValidTo", New Date(9999, 12, 31))
            Dim Typen As New List(Of String)
            Using SQLReader = SQLCmd.ExecuteReader
                While SQLReader.Read
                    Dim msgNumber As String = SQLReader("msgNumber")
                    Typen.Add(CStr(SQLReader("msgType")))
                End While
            End Using
            Return Typen.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Mandanteninfos_speichern_aendern_leeren()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' the first save of a client: inserts only, each answered by its own 'ok' row
            Assert.Equal({"ok"}, Einfuegen(conn, 1601, "BT-27", "Muster GmbH"))
            Assert.Equal({"ok"}, Einfuegen(conn, 1601, "BT-35", "Musterstraße 1"))
            Const Werte As String = "SELECT * FROM tbl_CynerenKunde_businessTerms WHERE businessterm=@p0 AND ClientID=1601 AND validFrom <= @p1 AND validTo >= @p1"
            Assert.Equal("Muster GmbH", Lies(conn, Werte, "BT-27", Now).Rows(0)("businessTermValue"))

            ' changed, then emptied: the row of that btId is updated, then deleted
            Const Batch As String = "DECLARE @v [dbo].[tblt_CynerenKunde_buinessTerm_Values];
                INSERT INTO @v (ClientID, btId, businessTerm, businessTermValue, validFrom, validTo)
                SELECT ClientID, btId, businessTerm, @p1, validFrom, validTo FROM tbl_CynerenKunde_businessTerms WHERE ClientID = 1601 AND businessTerm = @p0;
                IF OBJECT_ID('tempdb..#CynerenKunde_update_businessTermsResults') IS NOT NULL DROP TABLE #CynerenKunde_update_businessTermsResults;
                DECLARE @r tblt_CynerenKunde_businessTerms_ValidateResult;
                SELECT * INTO #CynerenKunde_update_businessTermsResults FROM @r;
                EXEC [dbo].CynerenKunde_{0}_businessTerms @cynerenKundeBusinessTermsTo{1} = @v;
                SELECT * FROM #CynerenKunde_update_businessTermsResults;"
            Assert.Equal("ok", Lies(conn, String.Format(Batch, "update", "Update"), "BT-27", "Muster AG").Rows(0)("msgType"))
            Assert.Equal("Muster AG", Lies(conn, Werte, "BT-27", Now).Rows(0)("businessTermValue"))
            Lies(conn, String.Format(Batch, "delete", "Delete"), "BT-27", DBNull.Value)
            Assert.Equal({0, 1}, {Zeilen(conn, Werte, "BT-27", Now), Zeilen(conn, Werte, "BT-35", Now)})
        End Using
    End Sub
End Class
