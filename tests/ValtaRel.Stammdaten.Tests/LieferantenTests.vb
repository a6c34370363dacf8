' Lieferanten (DBObjectID 69, Flexi source 15) as MainPage_Lieferanten calls its procedures: a new supplier from the
' page's fields (GetSaveValues' pipe form split into the insert type), a change after the check, deactivating a
' supplier with invoices asks first, a supplier with invoices is not deleted; its contacts as the subpage saves them.
Public Class LieferantenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared ReadOnly Werte As String() = {"LieferantJD", "lieferColumnName", "lieferValue"}

    <Fact>
    Public Sub Lieferant_anlegen_aendern_pruefen_loeschen()
        Using conn = Verbinden(Db)
            Dim Felder As New List(Of Object) From {Textfeld(2001, "NameVorname", "Baustoff Meier"), Textfeld(2002, "Ort", "Musterstadt")}
            Dim ID As Long = NeueID(Prozedur(conn, "dbo.Lieferanten_INSERT", "dbo.tblt_Lieferanten_ValuesToInsert", "@lieferValuesToInsert", {"lieferColumnName", "lieferValue"},
                                             GetSaveValues(Felder, 0, lngActClientID, 0, strActUsername, Now, True))(0))
            Assert.True(ID > 0)
            Dim r = Zeile(Tabelle(15, "LieferantJD", conn), "LieferantJD", ID)
            Assert.Equal({"Baustoff Meier", "Musterstadt"}, {CStr(r("NameVorname")), CStr(r("Ort"))})
            Assert.Equal("Baustoff Meier", Laden(15, "LieferantJD", ID, conn)("namevorname"))

            Dim Aenderung = GetSaveValues(New List(Of Object) From {Textfeld(2003, "Tel", "0815")}, ID, 0, 0, "", Nothing, True)
            Dim Pruefung = Prozedur(conn, "dbo.Lieferanten_checkForDependenciesWithValidation", "dbo.tblt_Lieferanten_Values", "@lieferValuesToValidateAndCheckForDepend", Werte, Aenderung, False)
            Assert.Equal(0, Pruefung(0).Rows.Count)
            Assert.Equal(ID, NeueID(Prozedur(conn, "dbo.Lieferanten_Update", "dbo.tblt_Lieferanten_Values", "@lieferValuesToUpdate", Werte, Aenderung)(0)))
            Assert.Equal("0815", Wert("SELECT Tel FROM tblLieferanten WHERE LieferantJD = @ID", conn, "@ID", ID))

            ' with an invoice: deactivating asks (warning), deleting is refused (error)
            Wert("INSERT INTO tblRechnungen (ClientID, [Year], LieferantJD, Preis) VALUES (@C, @J, @ID, 10)", conn, "@C", Mandant, "@J", Jahr, "@ID", ID)
            Pruefung = Prozedur(conn, "dbo.Lieferanten_checkForDependenciesWithValidation", "dbo.tblt_Lieferanten_Values", "@lieferValuesToValidateAndCheckForDepend", Werte, {ID & "|isdeleted|1"}, False)
            Assert.Equal("warning", Pruefung(0).Rows(0)("msgType"))
            Dim Loeschen = "DECLARE @valToInsert dbo.tblt_Lieferanten_lieferantenJds
                INSERT INTO  @valToInsert(lieferantJD)
                VALUES (" & ID & ")
                EXEC dbo.Lieferanten_Delete
                @lieferJDsToDelete  = @valToInsert, @userID  = " & lngActUserID
            Assert.Equal("error", Ergebnisse(Loeschen, conn)(0).Rows(0)("msgType"))
            Wert("DELETE FROM tblRechnungen", conn)
            Assert.Equal("ok", Ergebnisse(Loeschen, conn)(0).Rows(0)("msgType"))
            Assert.Null(Zeile(Tabelle(15, "LieferantJD", conn), "LieferantJD", ID))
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
