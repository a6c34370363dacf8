' The grid sources (Base.db) of the pages the menu reaches that had none: each statement, its placeholders put in as
' the program puts them in (GetFlexiTableSource; the terminal's @EinsatzID by the page's BreakDownSource, whose
' statement is read from its file), runs on the stand-in with every column of its tblFlexiColumns rows, the page's
' key column the one marked PrimaryKey.
Imports System.Data.SQLite
Imports System.IO

<Collection("Betrieb")>
Public Class GridQuellenTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Theory>
    <InlineData(24, 82, "RNr")>
    <InlineData(25, 87, "ObjectNotesID")>
    <InlineData(26, 94, "AuftragsErinnID")>
    <InlineData(28, 97, "Bestandsnr")>
    <InlineData(37, 125, "AuftragsErinnID")>
    <InlineData(38, 127, "TelePOIID")>
    <InlineData(42, 64, "TeleEinsatzID")>
    <InlineData(50, 178, "LogID")>
    <InlineData(51, 64, "Schnitt")>
    <InlineData(52, 64, "TeleEinsatzID")>
    <InlineData(53, 197, "PersID")>
    Public Sub Quelle_der_Seite_liefert_ihren_Schluessel(SourceID As Long, DBObjectID As Long, Schluessel As String)
        Dim c = NeuerMandant()
        Dim Quelle = GridSource(SourceID, DBObjectID)
        Dim Einsatz As Long = 0
        If Quelle.Contains("=@EinsatzID") Then
            ' the terminal: the unconfirmed deployment of the driver logged on
            Dim u = Zeile("dbo.tblUser", "NTUser", "fahrer" & c)
            Zeile("dbo.tblPersonaldetails", "Pers Nr", "77", "ClientID", c, "Year", lngActYear, "NTUser", "fahrer" & c)
            Zeile("dbo.[tbl Personaldaten]", "Pers Nr", "77", "ClientID", c, "Year", lngActYear, "Name", "Muster", "Vorname", "Max")
            Zeile("dbo.tblTeleEinsatzStatusTypStatic", "TeleEinsatzStatusTypID", c, "EinsatzStatusTyp", "Unbestätigt")
            Einsatz = Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "Personal", "Muster, Max", "TeleEinsatzStatusTypID", c)
            Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "Personal", "Muster, Max")
            Dim IDs = Abfrage(Anweisung("MainPage_Einsatzmanager.Schaeden.xaml.vb", "SELECT vw_TeleEinsatzDaten.TeleEinsatzID"), "@UserID", u, "@Typ", "Unbestätigt")
            Quelle = Replace(Quelle, "=@EinsatzID", " IN (" & String.Join(",", IDs.AsEnumerable().Select(Function(r) r(0))) & ")")
        End If
        Dim dt = Abfrage(Quelle)

        Dim Schluessel_der_Spalten As New List(Of String)
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db") & ";Read Only=True"),
              cmd As New SQLiteCommand("SELECT ColumnName, PrimaryKey FROM tblFlexiColumns WHERE FlexiSourceID = @id", conn)
            conn.Open()
            cmd.Parameters.AddWithValue("@id", SourceID)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Assert.True(dt.Columns.Contains(r.GetString(0)), r.GetString(0) & " fehlt in Quelle " & SourceID)
                    If r.GetBoolean(1) Then Schluessel_der_Spalten.Add(r.GetString(0))
                End While
            End Using
        End Using
        Assert.Equal({Schluessel}, Schluessel_der_Spalten)
        If Einsatz > 0 Then Assert.Equal({Einsatz}, dt.AsEnumerable().Select(Function(r) CLng(r(Schluessel))))
    End Sub
End Class
