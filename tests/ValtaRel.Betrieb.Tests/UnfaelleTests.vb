' Unfälle (94): a changed accident is saved through Mod_Save.SaveData into the table the page names
' (strSaveTablename) under its key AuftragsErinnID, the accident's order row.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class UnfaelleTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Unfall_aendern()
        Dim Seite = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MainPage_Unfaelle.xaml.vb"))
        Dim Tabelle = Regex.Match(Seite, "strSaveTablename As String = ""([^""]+)""").Groups(1).Value
        Dim ID = Zeile("dbo.tblAuftragserinnerung", "ClientID", NeuerMandant(), "Auftrag", "Auffahrunfall", "AuftrUnterscheid", 1)
        ' the page's field Auftrag (its column in tblSQLBuColumn), changed by the user
        DicClsMainBUColumnDetails(9401) = New BUColumnDetails With {.ColumnName = "Auftrag", .ColumnType = "8"}
        Dim Text As New TextBox With {.Text = "Auffahrunfall, Stoßstange"}
        Dim Feld As New StackPanel
        Feld.Children.Add(New UC_TextblockTitle With {.UC_ColumnID = 9401})
        Feld.Children.Add(Eingabe(Of UC_TextboxText)(Text))
        Using conn = Verbindung()
            Assert.Equal(ID, SaveData(Tabelle, "AuftragsErinnID", ID, False, False, 3, New List(Of Object) From {Text}, "Unfälle", 26, 94, False, True, conn, True))
        End Using
        Assert.Equal("Auffahrunfall, Stoßstange", Wert("SELECT Auftrag FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @id", "@id", ID))
    End Sub
End Class
