' Stammdaten > Tabellen: each lookup editor's list (its SELECT), a new entry (003's SQL.InsertInto with the page's
' values, no key), a change (SQL.UpdateTable by the key) and the page's delete (or deactivation). Keys the page sets
' after the insert (Kraftstoffe, Gerätegruppen) follow. The other pages' grids that the Stammdaten menu reaches with
' a Base.db source: Lohnzuschläge (11, saved by Mod_Save.SaveData) and Spezialitäten (32). The delete of Kolonnen, refused
' while a person of the client has the Kolonne, and of Fehlzeiten bearbeiten, refused while the type is booked.
Public Class TabellenTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The database of the SqlServerFixture that xUnit creates once for this class and shares among
    ''' all its tests; each test opens its own connection on it through Verbinden.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>
    ''' Seite: DBObjectID; Liste: the page's list (@ClientID/@Year); Neu: "column=value;..." as the page adds them
    ''' ({C}: client, {J}: year); Aenderung: "column=value"; Loeschen: the page's delete ({ID}: the key).
    ''' </summary>
    <Theory>
    <InlineData(503, "tblBetriebszweige", "BetriebsID", "SELECT * FROM tblBetriebszweige WHERE ClientID=@ClientID ORDER BY NameVorname",
        "NameVorname='Bauhof';ClientID={C}", "NameVorname='Gärtnerei'", "DELETE FROM tblBetriebszweige WHERE ClientID={C} AND BetriebsID={ID}")>
    <InlineData(504, "tblEinheiten", "EinhID", "SELECT * FROM tblEinheiten WHERE ClientID=@ClientID ORDER BY isfixiert desc,Einheit",
        "Einheit='Std';ClientID={C}", "Einheit='h'", "DELETE FROM tblEinheiten WHERE EinhID={ID} AND ClientID={C}")>
    <InlineData(505, "tblPersonalkolonne", "KolID", "SELECT * FROM tblPersonalkolonne WHERE ClientID=@ClientID ORDER BY Kolonne",
        "Kolonne='Kolonne Süd';ClientID={C}", "Kolonne='Kolonne West'", "DELETE FROM tblPersonalkolonne WHERE KolID={ID}")>
    <InlineData(506, "tblVerwKostenstelle", "VerwKostenstID", "SELECT * FROM tblVerwKostenstelle WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY VerwKostenstBeschreib",
        "VerwKostenstCode='4711';VerwKostenstBeschreib='Winterdienst';Budget='1000';ClientID={C};Year={J};MandantID=1;Art=1", "Budget='2000'",
        "UPDATE tblVerwKostenstelle SET IsDeleted = 1 WHERE VerwkostenstID={ID}")>
    <InlineData(508, "tblVerwFachbereiche", "VerwFachberID", "SELECT * FROM tblVerwFachbereiche WHERE ClientID=@ClientID",
        "VerwFachberBeschreib='Nord';ClientID={C}", "VerwFachberBeschreib='Süd'", "DELETE FROM tblVerwFachbereiche WHERE VerwFachberID={ID}")>
    <InlineData(509, "Klasse", "KlasseID", "SELECT * FROM Klasse WHERE ClientID=@ClientID AND Year=@Year",
        "Klasse='A';Kunde='Stadt';Haushalt='0';HausNr='12';ClientID={C};Year={J}", "Klasse='B'", "DELETE FROM Klasse WHERE KlasseID={ID}")>
    <InlineData(510, "tblKraftstoffe", "KraftstoffID", "SELECT * FROM tblKraftstoffe WHERE ClientID=@ClientID AND Year=@Year ORDER BY Kraftstoff",
        "Kraftstoff='Diesel';ClientID={C};Year={J};Literpreis=0", "Kraftstoff='Benzin'", "DELETE FROM tblKraftstoffe WHERE KraftstoffID={ID}")>
    <InlineData(511, "tblGerätegruppe", "GeräteGrID", "SELECT * FROM tblGerätegruppe WHERE ClientID=@ClientID ORDER BY CASE WHEN Gerätegruppe = 'Ohne' THEN 0 ELSE 1 END, Gerätegruppe",
        "Gerätegruppe='Streuer';ClientID={C}", "Gerätegruppe='Pflüge'", "DELETE FROM tblGerätegruppe WHERE GeräteGrID={ID}")>
    <InlineData(512, "Klasse", "KlasseID", "SELECT * FROM Klasse WHERE ClientID=@ClientID AND [Year]=@Year AND IsDeleted=0",
        "Klasse='Friedhof';Kunde='Stadt';Haushalt='1';HausNr='3';ClientID={C};Year={J}", "Sortierung=2", "UPDATE Klasse SET IsDeleted=1 WHERE KlasseID={ID}")>
    <InlineData(514, "tblVerwKostenstelle", "VerwKostenstID", "SELECT * FROM tblVerwKostenstelle WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY VerwKostenstCode",
        "VerwKostenstCode='0815';VerwKostenstBeschreib='Sachkonto';ClientID={C};Year={J};Art=2", "Budget='50'", "UPDATE tblVerwKostenstelle SET IsDeleted = 1 WHERE VerwkostenstID={ID}")>
    <InlineData(517, "tblGrobeinteilung", "GrobNr", "SELECT * FROM tblGrobeinteilung WHERE ClientID = @ClientID AND Year = @Year ORDER BY Sort",
        "Grobeinteilung='Grünflächen';Budget=500;GrobNr=1;ClientID={C};Year={J}", "Budget=700", "DELETE FROM tblGrobeinteilung WHERE GrobNr={ID}")>
    <InlineData(137, "tblErsatzteilgruppe", "ErsatzGrID", "SELECT tblErsatzteilGruppe.ErsatzGrID, tblErsatzteilGruppe.Ersatzteilgruppe FROM tblErsatzteilGruppe WHERE (((tblErsatzteilGruppe.ClientID)=@ClientID) AND ((tblErsatzteilGruppe.Ressource)='Fahrzeuge')) ORDER BY Ersatzteilgruppe",
        "Ersatzteilgruppe='Bremsen';Ressource='Fahrzeuge';ClientID={C}", "Ersatzteilgruppe='Reifen'", "DELETE FROM tblErsatzteilGruppe WHERE ErsatzGrID={ID}")>
    Public Sub Tabelle_auflisten_anlegen_aendern_loeschen(Seite As Integer, Tabelle As String, Schluessel As String, Liste As String, Neu As String, Aenderung As String, Loeschen As String)
        Using conn = Verbinden(Db)
            ' Fills the client and year placeholders as plain text. {ID} is filled only later, in
            ' the delete, because the key exists only after the insert. With Mandant 7,
            ' "ClientID={C}" becomes "ClientID=7".
            Dim Ersetzen = Function(s As String) s.Replace("{C}", CStr(Mandant)).Replace("{J}", CStr(Jahr))
            Dim Werte As New Dictionary(Of String, String)
            ' Each "column=value" part is split at its first "=" only, so a value that holds "="
            ' stays whole. A part without "=" makes the index (1) fail, and a column named twice
            ' makes Dictionary.Add throw. Values keep their SQL quotes, such as "'Bauhof'", and
            ' reach InsertInto unchanged.
            For Each p In Ersetzen(Neu).Split(";"c)
                Werte.Add(Split(p, "=", 2)(0), Split(p, "=", 2)(1))
            Next
            SQL.InsertInto(Tabelle, Werte, conn)
            ' The new row is taken as the one with the highest key in the whole table. The table
            ' supplies the key, except where Neu names it, as GrobNr=1 does for page 517.
            Dim ID As Long = CLng(Wert("SELECT MAX([" & Schluessel & "]) FROM [" & Tabelle & "]", conn))
            ' The message carries the page number, so a failing InlineData row can be told apart
            ' from the others.
            Assert.True(ID > 0, "Seite " & Seite)
            ' Written as a lambda so the list is read again after the delete. Every list gets both
            ' @ClientID and @Year, and (0) takes the first result table.
            Dim Auflisten = Function() Ergebnisse(Liste, conn, "@ClientID", CInt(Mandant), "@Year", CInt(Jahr))(0)
            Assert.Contains(ID, Auflisten().Rows.Cast(Of DataRow).Select(Function(r) CLng(r(Schluessel))))

            ' The change is a single column, split at its first "=" as Neu is, and written to the
            ' row found by the key column and ID.
            SQL.UpdateTable(Tabelle, Schluessel, ID, "", New Dictionary(Of String, String) From {{Split(Aenderung, "=", 2)(0), Split(Aenderung, "=", 2)(1)}}, conn)
            ' The value read back is compared as text with the expected value stripped of its
            ' single quotes. "Klasse='B'" expects "B", and "Sortierung=2", which has no quotes,
            ' expects "2".
            Assert.Equal(Split(Aenderung, "=", 2)(1).Trim("'"c), CStr(Wert("SELECT [" & Split(Aenderung, "=", 2)(0) & "] FROM [" & Tabelle & "] WHERE [" & Schluessel & "] = @ID", conn, "@ID", ID)))

            ' Placeholders are filled in the order {C}, {J}, {ID}. Some deletes, such as page
            ' 505's, need only the key.
            SQL.ExecuteSQLString(Ersetzen(Loeschen).Replace("{ID}", CStr(ID)), conn)
            ' A real delete is checked by the key's absence from the page's list.
            If Loeschen.StartsWith("DELETE") Then Assert.DoesNotContain(ID, Auflisten().Rows.Cast(Of DataRow).Select(Function(r) CLng(r(Schluessel))))
            ' A deactivation keeps the row, and the lists of pages 506 and 514 do not filter on
            ' IsDeleted, so the flag itself is read.
            If Loeschen.StartsWith("UPDATE") Then Assert.True(CBool(Wert("SELECT IsDeleted FROM [" & Tabelle & "] WHERE [" & Schluessel & "] = @ID", conn, "@ID", ID)))
        End Using
    End Sub

    <Fact>
    Public Sub Produkte_und_Teile()
        Using conn = Verbinden(Db)
            ' Produkte (518): the page's own insert with the next ProdID
            Using cmd As New SqlClient.SqlCommand("INSERT INTO [tbl Leistungsgruppen] (Produkt, Budget, ProdID, ClientID, [Year]) VALUES (@Produkt, @Budget, @ProdID, @ClientID, @Year)", conn)
                cmd.Parameters.AddWithValue("@Produkt", "Pflege")
                cmd.Parameters.AddWithValue("@Budget", 100)
                ' The table does not generate this key. The value comes from GetNextMaxIDFromTable
                ' for ProdID, as in the page's own insert.
                cmd.Parameters.AddWithValue("@ProdID", GetNextMaxIDFromTable("tbl Leistungsgruppen", "ProdID", conn))
                cmd.Parameters.AddWithValue("@ClientID", Mandant)
                cmd.Parameters.AddWithValue("@Year", Jahr)
                cmd.ExecuteNonQuery()
            End Using
            ' Wert yields the first column of the first row, filtered here by the fixture's client
            ' and year.
            Assert.Equal("Pflege", Wert("SELECT Produkt FROM [tbl Leistungsgruppen] WHERE [tbl Leistungsgruppen].ClientID = @ClientID AND [tbl Leistungsgruppen].Year = @Year", conn, "@ClientID", Mandant, "@Year", Jahr))

            ' a part of a group (Ersatzteile) given to a vehicle: the Spezialitäten grid (32)
            SQL.InsertInto("tblErsatzteilgruppe", New Dictionary(Of String, String) From {{"Ersatzteilgruppe", "'Bremsen'"}, {"Ressource", "'Fahrzeuge'"}, {"ClientID", Mandant}}, conn)
            ' The group's key is read back as the table's highest ErsatzGrID right after its
            ' insert. Text values carry their SQL quotes, because InsertInto takes them unchanged.
            SQL.InsertInto("tblErsatzteilDetails", New Dictionary(Of String, String) From {{"ErsatzGrID", CLng(Wert("SELECT MAX(ErsatzGrID) FROM tblErsatzteilGruppe", conn))},
                {"Sonstiges", "''"}, {"Kennzeichen", "''"}, {"Langtext", "'Bremsscheibe'"}, {"ArtNr", "'BS-1'"}, {"Intervall", "0"}}, conn)
            ' INSERT ... SELECT ties the vehicle to the newest detail row, and SCOPE_IDENTITY
            ' returns the key of this assignment.
            Dim ID As Long = Wert("INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail, Datum) SELECT @C, N'M-AB 1', MAX(ErsatzDetID), '20260301' FROM tblErsatzteilDetails; SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            ' The Spezialitäten grid must show the detail's Langtext through the assignment's
            ' FzErsatzDetail.
            Assert.Equal("Bremsscheibe", Zeile(Tabelle(32, "FzErsatzDetID", conn), "FzErsatzDetID", ID)("Langtext"))
            ' Laden is asked for a lower-case column name and the value is lowered, so the stored
            ' case of "M-AB 1" does not matter.
            Assert.Equal("m-ab 1", CStr(Laden(32, "FzErsatzDetID", ID, conn)("kennzeichen")).ToLower)

            ' Lohnzuschläge (11): the page saves through Mod_Save.SaveData
            ID = SaveData("tblLohnzuschläge", "LohnzuschlagID", 0, True, False, 34, New List(Of Object) From {Textfeld(9001, "Lohnzuschlag", "Nachtzuschlag")},
                          "Lohnzuschläge", 11, 23, False, False, conn, True)
            Assert.Equal("nachtzuschlag", CStr(Laden(11, "LohnzuschlagID", ID, conn)("lohnzuschlag")).ToLower)
        End Using
    End Sub

    <Fact>
    Public Sub Kolonne_loeschen_nur_ohne_Personal()
        Using conn = Verbinden(Db)
            ' Three Kolonnen, all named "K", so they differ only by key. Range(1, 3) just counts
            ' to three.
            Dim Kolonnen = Enumerable.Range(1, 3).Select(Function(i) CLng(Wert("INSERT INTO tblPersonalkolonne (ClientID, Kolonne) VALUES (@C, N'K'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant))).ToArray()
            ' Only the first Kolonne gets a person, through tblPersonaldetails.KolID for the same
            ' client and year.
            Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES (N'K1', @C, @J, N'Kolonne', N'Karl');
                INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], KolID) VALUES (N'K1', @C, @J, @K)", conn, "@C", Mandant, "@J", Jahr, "@K", Kolonnen(0))
            ' The page's own check statement, found in its code file by its opening text, so the
            ' test runs the page's SQL.
            Dim Pruefung = Anweisung("Page_EditKolonne.xaml.vb", "SELECT * FROM vw_Personaldaten WHERE KolID")
            ' The check returns one row for the occupied Kolonne and none for the empty one; the
            ' page's refusal depends on this count.
            Assert.Equal({1, 0}, Kolonnen.Take(2).Select(Function(k) Ergebnisse(Pruefung, conn, "@KolID", k, "@ClientID", Mandant)(0).Rows.Count))

            ' The page's statement ends in "KolID=", so the key is appended as text. Only the
            ' second Kolonne, whose check found no person, is deleted.
            SQL.ExecuteSQLString(Anweisung("Page_EditKolonne.xaml.vb", "DELETE FROM tblPersonalkolonne WHERE KolID=") & Kolonnen(1), conn)
            ' The occupied Kolonne and the untouched third one remain.
            Assert.Equal({Kolonnen(0), Kolonnen(2)}, Ergebnisse("SELECT KolID FROM tblPersonalkolonne WHERE KolID IN (" & String.Join(",", Kolonnen) & ") ORDER BY KolID", conn)(0).Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))))
        End Using
    End Sub

    <Fact>
    Public Sub Fehlzeit_loeschen_nur_ohne_Buchung()
        Using conn = Verbinden(Db)
            ' 801 is booked on its performance area, 802 is not
            Wert("INSERT INTO tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten) VALUES (801, @C, N'Kur'), (802, @C, N'Schule');
                INSERT INTO tblBesonderheiten (BesonderheitenID, ClientID, Besonderheiten, Typ) VALUES (801, @C, N'Kur', N'Fehlzeit'), (802, @C, N'Schule', N'Fehlzeit');
                INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Besonderheiten) VALUES (8801, @C, @J, 801), (8802, @C, @J, 802);
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 8801, '20260302')", conn, "@C", Mandant, "@J", Jahr)
            Const Seite = "SubPage_Personaldaten_EditFehlzeiten.xaml.vb"

            ' The page's delete runs only for 802, the type that has no booking.
            Ergebnisse(Anweisung(Seite, "DELETE FROM t"), conn, "@FehlzeitenID", 802, "@ClientID", Mandant)
            ' Keys from both tables are combined. Distinct folds 801's two rows into one, and an
            ' 802 left in either table would show up, so the delete must clear both tables.
            Assert.Equal({801}, Ergebnisse("SELECT FehlzeitenID FROM tblFehlzeiten WHERE FehlzeitenID IN (801, 802) UNION ALL SELECT BesonderheitenID FROM tblBesonderheiten WHERE BesonderheitenID IN (801, 802)", conn)(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).Distinct())
            Dim Pruefung = Anweisung(Seite, "WHERE [tbl Leistungsbereiche].Besonderheiten=@FehlzeitenID")
            ' The page's check finds 801 through its performance area 8801, which has a day
            ' report, and finds nothing for 802.
            Assert.Equal({1, 0}, {801, 802}.Select(Function(f) Ergebnisse(Pruefung, conn, "@FehlzeitenID", f, "@ClientID", Mandant)(0).Rows.Count))
        End Using
    End Sub
End Class
