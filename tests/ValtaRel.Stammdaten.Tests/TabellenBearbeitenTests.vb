' Admin > "Tabellen bearbeiten" (clsDynamicAdminFunctions.EditTables opens Page_EditTables): a table chosen in its box,
' a value changed in its grid and "Speichern" (SqlCommandBuilder's UPDATE through the adapter Fill_DG made) stores it,
' again in the same opening; so does a day report that TB_Save wrote, its [TimeStamp] from GETDATE() and its Datum given
' to the millisecond (SQL Server holds datetime in 1/300 s: .132 as .133, and the UPDATE's WHERE compares the grid's
' values with the held ones). The search row above the grid holds the chosen table's columns and filters it.
Public Class TabellenBearbeitenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The page as the menu opens it, the table chosen in its box.</summary>
    Private Shared Function Oeffnen(conn As SqlClient.SqlConnection, Tabelle As String) As Page_EditTables
        Dim Maske = Seite(Of Page_EditTables)(conn)
        CType(Eingabe(Maske.UC_Tables), ComboBox).SelectedValue = Tabelle
        Return Maske
    End Function

    ''' <summary>The row's column changed in the page's grid, "Speichern".</summary>
    Private Shared Sub Aendern(Maske As Page_EditTables, IDFeld As String, ID As Long, Spalte As String, Neu As Object)
        Maske.DG.Items.Cast(Of DataRowView).Single(Function(r) CLng(r(IDFeld)) = ID)(Spalte) = Neu
        Aufruf(Maske, "BtnSaveChanges_Click", Nothing, Nothing)
    End Sub

    ''' <summary>Two saves in one opening both store; the next table chosen gets a search row of its own columns only,
    ''' its headers sort it and its search boxes filter it.</summary>
    <Fact>
    Public Sub Wert_aendern_und_speichern()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblEinheiten (ClientID, Einheit) VALUES (@C, N'Std'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim ID2 As Long = Wert("INSERT INTO tblEinheiten (ClientID, Einheit) VALUES (@C, N'km'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Wert("INSERT INTO tblFremdgeräte (ClientID, [Year], Kennzeichen) VALUES (@C, @J, N'Bagger 8'), (@C, @J, N'Radlader 3')", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Oeffnen(conn, "tblEinheiten")
            ' Fill_DG's own column per table column only (WPF would generate one more per column besides)
            Assert.False(Maske.DG.AutoGenerateColumns)
            For Each Aenderung In {(ID, "h"), (ID2, "Kilometer")}
                Aendern(Maske, "EinhID", Aenderung.Item1, "Einheit", Aenderung.Item2)
                Assert.Equal(Aenderung.Item2, Wert("SELECT Einheit FROM tblEinheiten WHERE EinhID = @ID", conn, "@ID", Aenderung.Item1))
            Next
            ' Each column's header: its caption above its search box (Fill_DG).
            Dim Koepfe = Function() Maske.SP_Search.Children.Cast(Of Border).Select(Function(b) CType(b.Child, StackPanel))
            Dim Suche = Function(Spalte As String) CType(Eingabe(Koepfe().Single(Function(k) CType(k.Children(0), TextBlock).Text = Spalte).Children(1)), TextBox)
            Suche("Einheit").Text = "zz"
            CType(Eingabe(Maske.UC_Tables), ComboBox).SelectedValue = "tblFremdgeräte"
            Dim Spalten = CType(Maske.DG.ItemsSource, DataView).Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)
            Assert.Contains("Kennzeichen", Spalten)
            Assert.Equal(Spalten, Koepfe().Select(Function(k) CType(k.Children(0), TextBlock).Text))
            ' a header clicked before any search sorts all rows; the first table's search (on Einheit) is not kept
            Aufruf(Maske, "OrderGrid", Koepfe().Single(Function(k) CType(k.Children(0), TextBlock).Text = "Kennzeichen"), Nothing)
            Assert.Contains("Radlader 3", Maske.DG.Items.Cast(Of DataRowView).Select(Function(r) r("Kennzeichen").ToString()))
            Suche("Kennzeichen").Text = "bagger"
            Assert.Equal("Bagger 8", Maske.DG.Items.Cast(Of DataRowView).Single()("Kennzeichen"))
        End Using
    End Sub

    <Fact>
    Public Sub Tagesbericht_von_TB_Save_aendern()
        Using conn = Verbinden(Db)
            Dim KalkID As Long = Wert("INSERT INTO tblKalkulation (ClientID, [Year], Datum) VALUES (@C, @J, '20260302 07:00:00.132'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Dim Blatt As Long = Wert("EXEC dbo.TB_Save @KalkID = @K", conn, "@K", KalkID)
            Aendern(Oeffnen(conn, "tbl Nachkalkulation"), "Blatt Nr", Blatt, "Bemerkung", "Streudienst")
            Assert.Equal("Streudienst", Wert("SELECT Bemerkung FROM [tbl Nachkalkulation] WHERE [Blatt Nr] = @B", conn, "@B", Blatt))
        End Using
    End Sub
End Class
