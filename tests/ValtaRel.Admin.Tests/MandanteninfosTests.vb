' Mandanteninfos (166, SubPage_Settings_Mandanteninfos): the client's own e-invoice terms as the page saves them, through
' its statements (read from its file) with its parameters. A new value goes in through the insert batch (it reads the
' result rows the procedure writes); a changed or emptied one is found by the page's select, its btId read as
' SqlHierarchyId and sent back as the HIERARCHYID UDT parameter of the update or delete batch.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Types

Public Class MandanteninfosTests
    Implements IClassFixture(Of SqlServerFixture)

    Private Const Seite As String = "SubPage_Settings_Mandanteninfos.xaml.vb"
    Private ReadOnly Db As SqlServerFixture
    Private Shared ReadOnly ValidFrom As Date = New Date(1900, 1, 1), ValidTo As Date = New Date(9999, 12, 31)

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>InsertCynerenKundeBusinessTermValue's batch; gives the msgType of the result rows.</summary>
    Private Shared Function Einfuegen(conn As SqlConnection, ClientID As Long, BT As String, Value As String) As String()
        Using SQLCmd As New SqlCommand(Anweisung(Seite, "DECLARE @cynerenKundeBusinessTermsToInsert"), conn)
            SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
            SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
            SQLCmd.Parameters.AddWithValue("@businessTermValue", Value)
            SQLCmd.Parameters.AddWithValue("@ValidFrom", ValidFrom)
            SQLCmd.Parameters.AddWithValue("@ValidTo", ValidTo)
            Return Typen(SQLCmd)
        End Using
    End Function

    ''' <summary>The page's select of ValidateCynerenKundeBusinessTermValue: the btId of the term's last row valid now
    ''' (Nothing when there is none).</summary>
    Private Shared Function Gueltig(conn As SqlConnection, ClientID As Long, BT As String, ByRef Wert As Object) As Object
        Dim btId As Object = Nothing
        Wert = Nothing
        Using SQLCmd As New SqlCommand(Anweisung(Seite, "WHERE businessterm=@BT"), conn)
            SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
            SQLCmd.Parameters.AddWithValue("@BT", BT)
            SQLCmd.Parameters.AddWithValue("@ValidDate", FormatDateToSQLDate(Now))
            Using SQLReader = SQLCmd.ExecuteReader
                While SQLReader.Read
                    btId = CType(SQLReader("btId"), SqlHierarchyId)
                    Wert = SQLReader("businessTermValue")
                End While
            End Using
        End Using
        Return btId
    End Function

    ''' <summary>The update or delete batch of the page with its parameters, the btId as its UDT parameter.</summary>
    Private Shared Function Senden(conn As SqlConnection, Anfang As String, ClientID As Long, BT As String, Value As String, HierarchyID As SqlHierarchyId) As SqlCommand
        Dim SQLCmd As New SqlCommand(Anweisung(Seite, Anfang), conn)
        SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
        SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
        If Value IsNot Nothing Then SQLCmd.Parameters.AddWithValue("@businessTermValue", Value)
        SQLCmd.Parameters.AddWithValue("@ValidFrom", FormatDateToSQLDate(ValidFrom))
        SQLCmd.Parameters.AddWithValue("@ValidTo", FormatDateToSQLDate(ValidTo))
        Dim param As New SqlParameter("@HierarchyID", SqlDbType.Udt)
        param.UdtTypeName = "HIERARCHYID"
        param.Value = HierarchyID
        SQLCmd.Parameters.Add(param)
        Return SQLCmd
    End Function

    Private Shared Function Typen(SQLCmd As SqlCommand) As String()
        Dim lst As New List(Of String)
        Using SQLReader = SQLCmd.ExecuteReader
            While SQLReader.Read
                Dim msgNumber As String = SQLReader("msgNumber")
                lst.Add(CStr(SQLReader("msgType")))
            End While
        End Using
        Return lst.ToArray()
    End Function

    <Fact>
    Public Sub Mandanteninfos_speichern_aendern_leeren()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' the first save of a client: inserts only, each answered by its own 'ok' row, under the btId /1/
            Assert.Equal({"ok"}, Einfuegen(conn, 1601, "BT-27", "Muster GmbH"))
            Assert.Equal({"ok"}, Einfuegen(conn, 1601, "BT-35", "Musterstraße 1"))
            Dim Wert As Object = Nothing
            Dim btId As SqlHierarchyId = Gueltig(conn, 1601, "BT-27", Wert)
            Assert.Equal({"/1/", "Muster GmbH"}, {btId.ToString(), CStr(Wert)})

            ' changed, then emptied: the row of that btId is updated, then deleted
            Using cmd = Senden(conn, "DECLARE @cynerenKundeBusinessTermsToUpdate", 1601, "BT-27", "Muster AG", btId)
                Assert.Equal({"ok"}, Typen(cmd))
            End Using
            Assert.Equal({"/1/", "Muster AG"}, {Gueltig(conn, 1601, "BT-27", Wert).ToString(), CStr(Wert)})
            Using cmd = Senden(conn, "DECLARE @cynerenKundeBusinessTermsToDelete", 1601, "BT-27", Nothing, btId)
                cmd.ExecuteNonQuery()
            End Using
            Assert.Null(Gueltig(conn, 1601, "BT-27", Wert))
            Assert.NotNull(Gueltig(conn, 1601, "BT-35", Wert))
        End Using
    End Sub
End Class
