' Kunden (DBObjectID 70, Flexi source 14) through the page's own database code (MainPage_Kunden.11.xaml.vb with the
' page's properties from VorlageZReO_MainPage_Kunden.xaml.vb): a new customer saved by Kunden_Insert, a change by
' Kunden_Update after Kunden_checkForDependenciesWithValidation, an emptied name refused, a deactivated customer
' moved to the grid's deleted rows; a renamed customer whose name a road class holds (Klasse.Kunde) hands the new name
' on through Kunden_updateDependencies; and the contacts of the subpage (statements of SubPage_Kunden_Ansprechpartner).
Imports System.Reflection

Public Class KundenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared Function Aufruf(Of T)(Seite As MainPage_Kunden, Methode As String, ID As Long) As T
        Dim mi = GetType(MainPage_Kunden).GetMethod(Methode, BindingFlags.NonPublic Or BindingFlags.Instance)
        Return CType(mi.Invoke(Seite, New Object() {ID, Jahr}), Task(Of T)).Result
    End Function

    <Fact>
    Public Sub Kunde_anlegen_aendern_pruefen_deaktivieren()
        Using conn = Verbinden(Db)
            Dim Seite As New MainPage_Kunden
            Dim txtName = Textfeld(1001, "Name", "O'Neil GmbH")
            Seite.MainPagePropertys.lstCheckChanges.AddRange({txtName, Textfeld(1002, "PLZ und Ort", "12345 Beispielstadt")})

            Dim ID As Long = Aufruf(Of Long)(Seite, "SQL_SaveOrUpdate", 0)
            Assert.True(ID > 0)
            Dim r = Zeile(Tabelle(14, "Kundennummer", conn), "Kundennummer", ID)
            Assert.Equal({"O'Neil GmbH", "12345 Beispielstadt", CStr(Mandant)}, {CStr(r("Name")), CStr(r("PLZ und Ort")), CStr(r("ClientID"))})
            Assert.Equal("O'Neil GmbH", Laden(14, "Kundennummer", ID, conn)("name"))

            ' a change passes the check and is saved
            txtName.Text = "Müller & Söhne"
            Seite.MainPagePropertys.lstCheckChanges.RemoveAt(1)
            Assert.True(Aufruf(Of Boolean)(Seite, "SQL_CheckAbhaengigkeiten", ID))
            Assert.Equal(ID, Aufruf(Of Long)(Seite, "SQL_SaveOrUpdate", ID))
            Assert.Equal("Müller & Söhne", Wert("SELECT Name FROM tblKunden WHERE Kundennummer = @ID", conn, "@ID", ID))

            ' an emptied name is refused by the check
            txtName.Text = ""
            Meldungen.Clear()
            Assert.False(Aufruf(Of Boolean)(Seite, "SQL_CheckAbhaengigkeiten", ID))
            Assert.Equal({"Der Kunde braucht einen Namen."}, Meldungen.ToArray())

            ' deactivating (DeleteFlexiRow) saves IsDeleted 1: the row leaves the grid for its deleted rows
            Seite.MainPagePropertys.lstCheckChanges.Clear()
            Seite.MainPagePropertys.lstCheckChanges.Add(Textfeld(1003, "IsDeleted", "1"))
            Assert.Equal(ID, Aufruf(Of Long)(Seite, "SQL_SaveOrUpdate", ID))
            Assert.Null(Zeile(Tabelle(14, "Kundennummer", conn), "Kundennummer", ID))
            Assert.NotNull(Zeile(Tabelle(14, "Kundennummer", conn, True), "Kundennummer", ID))
        End Using
    End Sub

    <Fact>
    Public Sub Umbenannter_Kunde_wird_in_der_Klasse_angepasst()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblKunden (ClientID, Name) VALUES (@C, N'Landkreis Nord'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Klasse As Long = Wert("INSERT INTO Klasse (ClientID, [Year], Klasse, Kunde) VALUES (@C, @J, N'K', N'Landkreis Nord'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Dim Seite As New MainPage_Kunden
            Seite.MainPagePropertys.lstCheckChanges.Add(Textfeld(1001, "Name", "Landkreis Nord-Ost"))
            Meldungen.Clear()
            Assert.True(Aufruf(Of Boolean)(Seite, "SQL_CheckAbhaengigkeiten", ID))
            Assert.StartsWith("Soll der Kunde wirklich geändert werden?", Meldungen.Single())
            Assert.Equal("Landkreis Nord-Ost", Wert("SELECT Kunde FROM Klasse WHERE KlasseID = @K", conn, "@K", Klasse))
        End Using
    End Sub

    <Fact>
    Public Sub Ansprechpartner_anlegen_aendern_loeschen()
        Using conn = Verbinden(Db)
            Dim Kunde As Long = Wert("INSERT INTO tblKunden (ClientID, Name) VALUES (@C, N'Stadt Beispiel'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            ' the subpage's fields as GetSaveValues gives them: "0|column|value" for a new contact
            Dim Neu = GetSaveValues(New List(Of Object) From {Textfeld(1101, "KundenID", CStr(Kunde)), Textfeld(1102, "AnsprechPartner", "Erika Beispiel"),
                                                               Textfeld(1103, "AnsprechTel", "0815")}, 0, , , , , True)
            Dim AnsprechJD As Long = NeueID(Prozedur(conn, "dbo.Kunden_InsertAnsprech", "dbo.tblt_Kunden_ValuesToInsertAnsprech", "@KundenAnsprechValuesToInsert",
                                                     {"KundenAnsprechColumnName", "KundenAnsprechValue"}, Neu)(0))
            Assert.True(AnsprechJD > 0)

            Dim Aenderung = {AnsprechJD & "|AnsprechTel|4711"}
            Assert.Equal(0, Prozedur(conn, "dbo.Kunden_checkForDependenciesAnsprech", "dbo.tblt_Kunden_ValuesAnsprech", "@KundenAnsprechValuesToCheckForDepend",
                                     {"AnsprechJD", "KundenAnsprechColumnName", "KundenAnsprechValue"}, Aenderung, False)(0).Rows.Count)
            Assert.Equal(AnsprechJD, NeueID(Prozedur(conn, "dbo.Kunden_UpdateAnsprech", "dbo.tblt_Kunden_ValuesAnsprech", "@KundenAnsprechValuesToUpdate",
                                                     {"AnsprechJD", "KundenAnsprechColumnName", "KundenAnsprechValue"}, Aenderung)(0)))
            Assert.Equal("error", Prozedur(conn, "dbo.Kunden_checkForDependenciesAnsprech", "dbo.tblt_Kunden_ValuesAnsprech", "@KundenAnsprechValuesToCheckForDepend",
                                           {"AnsprechJD", "KundenAnsprechColumnName", "KundenAnsprechValue"}, {AnsprechJD & "|AnsprechPartner|"}, False)(0).Rows(0)("msgType"))

            ' the page's list of contacts (SetAnsprechpartner)
            Dim Liste = Ergebnisse("SELECT AnsprechAnrede, AnsprechAbteilung, AnsprechPartner, AnsprechTel, AnsprechTel2, AnsprechMail, AnsprechFax, AnsprechJD
                FROM tblLieferantenAnsprech INNER JOIN tblKunden ON tblLieferantenAnsprech.KundenID = tblKunden.Kundennummer WHERE KundenID=" & Kunde, conn)(0)
            Assert.Equal({"Erika Beispiel", "4711"}, {CStr(Liste.Rows(0)("AnsprechPartner")), CStr(Liste.Rows(0)("AnsprechTel"))})

            ' SQL_DeleteAnsprechpartner
            Dim Loeschen = Ergebnisse("DECLARE @valToInsert dbo.tblt_Kunden_ansprechJds
                INSERT INTO  @valToInsert(ansprechJD)
                VALUES (" & AnsprechJD & ")
                EXEC dbo.Kunden_DeleteAnsprech
                @ansprechJdsToDelete  = @valToInsert, @userID  = " & lngActUserID, conn)(0)
            Assert.Equal("ok", Loeschen.Rows(0)("msgType"))
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM tblLieferantenAnsprech WHERE KundenID = @K", conn, "@K", Kunde)))
        End Using
    End Sub
End Class
