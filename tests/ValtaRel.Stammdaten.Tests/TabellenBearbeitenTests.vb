' Admin > "Tabellen bearbeiten" (clsDynamicAdminFunctions.EditTables opens Page_EditTables): a table chosen in its box,
' a value changed in its grid and "Speichern" (SqlCommandBuilder's UPDATE through the adapter Fill_DG made) stores it;
' so does a day report that TB_Save wrote, its [TimeStamp] from GETDATE() and its Datum given to the millisecond (SQL
' Server holds datetime in 1/300 s: .132 as .133, and the UPDATE's WHERE compares the grid's values with the held ones).
Public Class TabellenBearbeitenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The page as the menu opens it, the table chosen, the row's column changed in the grid, "Speichern".</summary>
    Private Shared Sub Aendern(conn As SqlClient.SqlConnection, Tabelle As String, IDFeld As String, ID As Long, Spalte As String, Neu As Object)
        Dim Maske = Seite(Of Page_EditTables)(conn)
        CType(Eingabe(Maske.UC_Tables), ComboBox).SelectedValue = Tabelle
        Maske.DG.Items.Cast(Of DataRowView).Single(Function(r) CLng(r(IDFeld)) = ID)(Spalte) = Neu
        Aufruf(Maske, "BtnSaveChanges_Click", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub Wert_aendern_und_speichern()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblEinheiten (ClientID, Einheit) VALUES (@C, N'Std'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Aendern(conn, "tblEinheiten", "EinhID", ID, "Einheit", "h")
            Assert.Equal("h", Wert("SELECT Einheit FROM tblEinheiten WHERE EinhID = @ID", conn, "@ID", ID))
        End Using
    End Sub

    <Fact>
    Public Sub Tagesbericht_von_TB_Save_aendern()
        Using conn = Verbinden(Db)
            Dim KalkID As Long = Wert("INSERT INTO tblKalkulation (ClientID, [Year], Datum) VALUES (@C, @J, '20260302 07:00:00.132'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Dim Blatt As Long = Wert("EXEC dbo.TB_Save @KalkID = @K", conn, "@K", KalkID)
            Aendern(conn, "tbl Nachkalkulation", "Blatt Nr", Blatt, "Bemerkung", "Streudienst")
            Assert.Equal("Streudienst", Wert("SELECT Bemerkung FROM [tbl Nachkalkulation] WHERE [Blatt Nr] = @B", conn, "@B", Blatt))
        End Using
    End Sub
End Class
