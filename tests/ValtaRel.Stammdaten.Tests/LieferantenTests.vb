' Lieferanten (DBObjectID 69, Flexi source 15) through the page's own code: the page built from its XAML, a supplier
' of the grid shown in its fields (SetFields), two fields changed and saved (SaveWithoutLockScreen: the check, then
' Lieferanten_Update), a new supplier (Lieferanten_INSERT), the name left empty refused with the page's message;
' deactivating a supplier with invoices asks first, a supplier with invoices is not deleted; its contacts as the
' subpage saves them.
Public Class LieferantenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Lieferant_zeigen_aendern_anlegen_Pflichtfeld()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblLieferanten (ClientID, NameVorname, Ort, Tel) VALUES (@C, N'Baustoff Meier', N'Musterstadt', N'0815'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Lieferanten)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"Baustoff Meier", "Musterstadt", "0815"}, {Eingabe(Maske.UC_NameVorname).Text, Eingabe(Maske.UC_Ort).Text, Eingabe(Maske.UC_Tel).Text})

            Eingabe(Maske.UC_Ort).Text = "Neustadt"
            Eingabe(Maske.UC_Tel).Text = "4711"
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.Equal({"Neustadt", "4711", "Baustoff Meier"}, Ergebnisse("SELECT Ort, Tel, NameVorname FROM tblLieferanten WHERE LieferantJD = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_NameVorname).Text = "Holz GmbH"
            Eingabe(Maske.UC_PLZ).Text = "12345"
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.True(Neu > ID)
            Assert.Equal({"Holz GmbH", "12345", CStr(Mandant), "1"}, Ergebnisse("SELECT NameVorname, PLZ, ClientID, LieferantUnterscheidID FROM tblLieferanten WHERE LieferantJD = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal("Holz GmbH", Eingabe(Maske.UC_NameVorname).Text)

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Ort).Text = "Irgendwo"
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Lieferant_mit_Rechnung_deaktivieren_loeschen()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblLieferanten (ClientID, NameVorname) VALUES (@C, N'Kies AG'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Wert("INSERT INTO tblRechnungen (ClientID, [Year], LieferantJD, Preis) VALUES (@C, @J, @ID, 10)", conn, "@C", Mandant, "@J", Jahr, "@ID", ID)
            Dim Maske = Seite(Of MainPage_Lieferanten)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)

            ' DeleteFlexiRow: the question, then the check names the invoices; No keeps the supplier, Yes deactivates it
            Antworten.Enqueue(True) : Antworten.Enqueue(False)
            Maske.DeleteFlexiRow()
            Assert.Equal({"Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Der Lieferant hat 1 Rechnung(en). Soll er trotzdem deaktiviert werden?"}, Meldungen.ToArray())
            Assert.False(CBool(Wert("SELECT isdeleted FROM tblLieferanten WHERE LieferantJD = @ID", conn, "@ID", ID)))
            Maske.UC_Flexi.SetFocusonID(ID)
            Maske.DeleteFlexiRow()
            Assert.True(CBool(Wert("SELECT isdeleted FROM tblLieferanten WHERE LieferantJD = @ID", conn, "@ID", ID)))
            Assert.Null(Zeile(Tabelle(15, "LieferantJD", conn), "LieferantJD", ID))

            ' SQL_Delete: refused while the supplier has invoices
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SQL_Delete", ID))
            Assert.Single(Meldungen)
            Wert("DELETE FROM tblRechnungen", conn)
            Aufruf(Maske, "SQL_Delete", ID)
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM tblLieferanten WHERE LieferantJD = @ID", conn, "@ID", ID)))
        End Using
    End Sub

    <Fact>
    Public Sub Ansprechpartner_anlegen_aendern_loeschen()
        Using conn = Verbinden(Db)
            Dim Lieferant As Long = Wert("INSERT INTO tblLieferanten (ClientID, NameVorname) VALUES (@C, N'Holz GmbH'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Neu = GetSaveValues(New List(Of Object) From {Textfeld(2101, "LieferantJD", CStr(Lieferant)), Textfeld(2102, "AnsprechPartner", "Max Holz")}, 0, , , , , True)
            Dim AnsprechJD As Long = NeueID(Prozedur(conn, "dbo.Lieferanten_InsertAnsprech", "dbo.tblt_Lieferanten_ValuesToInsertAnsprech", "@lieferAnsprechValuesToInsert",
                                                     {"lieferAnsprechColumnName", "lieferAnsprechValue"}, Neu)(0))
            Dim Spalten = {"AnsprechJD", "lieferAnsprechColumnName", "lieferAnsprechValue"}
            Assert.Equal("error", Prozedur(conn, "dbo.Lieferanten_checkForDependenciesAnsprech", "dbo.tblt_Lieferanten_ValuesAnsprech", "@lieferAnsprechValuesToCheckForDepend",
                                           Spalten, {AnsprechJD & "|AnsprechPartner|"}, False)(0).Rows(0)("msgType"))
            Assert.Equal(AnsprechJD, NeueID(Prozedur(conn, "dbo.Lieferanten_UpdateAnsprech", "dbo.tblt_Lieferanten_ValuesAnsprech", "@lieferAnsprechValuesToUpdate",
                                                     Spalten, {AnsprechJD & "|AnsprechMail|holz@example.org"})(0)))
            Assert.Equal("holz@example.org", Wert("SELECT AnsprechMail FROM tblLieferantenAnsprech WHERE LieferantJD = @L", conn, "@L", Lieferant))
            Assert.Equal("ok", Ergebnisse("DECLARE @valToInsert dbo.tblt_Lieferanten_ansprechJds
                INSERT INTO  @valToInsert(ansprechJD)
                VALUES (" & AnsprechJD & ")
                EXEC dbo.Lieferanten_DeleteAnsprech
                @ansprechJdsToDelete  = @valToInsert, @userID  = " & lngActUserID, conn)(0).Rows(0)("msgType"))
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM tblLieferantenAnsprech WHERE LieferantJD = @L", conn, "@L", Lieferant)))
        End Using
    End Sub
End Class
