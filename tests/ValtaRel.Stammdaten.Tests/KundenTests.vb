' Kunden (DBObjectID 70, Flexi source 14) through the page's own code and XAML (VorlageZReO_MainPage_Kunden.xaml, the page
' the menu opens): a customer of the grid shown in its fields, two fields changed and saved (SaveWithoutLockScreen: the
' check, then Kunden_Update), a new customer (Kunden_Insert), an organisation without name refused with the page's
' message, a customer deactivated into the grid's deleted rows; and its contacts through SubPage_Kunden_Ansprechpartner.
Public Class KundenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The page showing a customer of the grid; GoSetData (the page's timer) sets the salutation type.</summary>
    Private Shared Function Zeigen(Maske As MainPage_Kunden, ID As Long) As MainPage_Kunden
        Maske.UC_Flexi.SetFocusonID(ID)
        Aufruf(Maske, "GoSetData", Nothing, Nothing)
        Return Maske
    End Function

    <Fact>
    Public Sub Kunde_zeigen_aendern_anlegen_Pflichtfeld_deaktivieren()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblKunden (ClientID, Name, Straße, [PLZ und Ort]) VALUES (@C, N'Neil GmbH', N'Hauptstraße 1', N'12345 Beispielstadt'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Zeigen(Seite(Of MainPage_Kunden)(conn), ID)
            ' the start's first-use preparation (FillAndUpdateAnrede: COLLATE Latin1_General_CI_AI ... LIKE; it strips quotes
            ' from the names of the first start's customers) runs without a message
            Assert.Empty(Meldungen.Where(Function(m) Not m.StartsWith("Soll das Modul jetzt für die erste Verwendung")))
            Assert.Equal({"Neil GmbH", "Hauptstraße 1", "Firma / Verein / Sonstiges"}, {Eingabe(Maske.UC_Name).Text, Eingabe(Maske.UC_Straße).Text, Maske.TeBlo_Anrede.Text})

            ' the rename, confirmed, renames the road classes of the customer's client only (Kunden_updateDependencies)
            Wert("INSERT INTO Klasse (ClientID, [Year], Klasse, Kunde) VALUES (@C, 2026, N'K', N'Neil GmbH'), (@C + 1, 2026, N'K', N'Neil GmbH')", conn, "@C", Mandant)
            Eingabe(Maske.UC_Name).Text = "Müller & Söhne"
            Eingabe(Maske.UC_Telefon).Text = "0815"
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.Equal({"Müller & Söhne", "0815", "Hauptstraße 1"}, Ergebnisse("SELECT Name, Telefon, Straße FROM tblKunden WHERE Kundennummer = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal({"Müller & Söhne", "Neil GmbH"}, Ergebnisse("SELECT Kunde FROM Klasse WHERE Kunde IN (N'Neil GmbH', N'Müller & Söhne') ORDER BY ClientID", conn)(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Name).Text = "Stadt Beispiel"
            Eingabe(Maske.UC_PLZundOrt).Text = "54321 Musterdorf"
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.True(Neu > ID)
            Assert.Equal({"Stadt Beispiel", "54321 Musterdorf", CStr(Mandant)}, Ergebnisse("SELECT Name, [PLZ und Ort], ClientID FROM tblKunden WHERE Kundennummer = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())

            ' an organisation needs its name
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Straße).Text = "Weg 2"
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

            ' deactivating (DeleteFlexiRow) saves IsDeleted 1: the row leaves the grid for its deleted rows
            Aufruf(Maske, "BtnAbort_Click", Nothing, Nothing)
            Zeigen(Maske, ID).DeleteFlexiRow()
            Assert.Null(Zeile(Tabelle(14, "Kundennummer", conn), "Kundennummer", ID))
            Assert.NotNull(Zeile(Tabelle(14, "Kundennummer", conn, True), "Kundennummer", ID))
        End Using
    End Sub

    <Fact>
    Public Sub Erste_Vorbereitung_behaelt_die_Namen()
        Using conn = Verbinden(Db)
            ' a client of its own, as FillAndUpdateAnrede runs once per client: a person with a title and no Name, and a
            ' person whose first name ends in z and surname starts with h
            lngActClientID = Mandant + 70
            Dim Dr As Long = Wert("INSERT INTO tblKunden (ClientID, Anrede, Vorname, NachName) VALUES (@C, N'Dr.', N'Anna', N'Meier'); SELECT SCOPE_IDENTITY()", conn, "@C", lngActClientID)
            Dim Heinz As Long = Wert("INSERT INTO tblKunden (ClientID, Name) VALUES (@C, N'Heinz Hoffmann'); SELECT SCOPE_IDENTITY()", conn, "@C", lngActClientID)
            Seite(Of MainPage_Kunden)(conn)
            Assert.Equal("Dr. Anna Meier", Convert.ToString(Wert("SELECT Name FROM tblKunden WHERE Kundennummer = @ID", conn, "@ID", Dr)))
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM tblKunden WHERE Kundennummer = @ID AND Anrede = N'Firma / Verein / Sonstiges'", conn, "@ID", Heinz)))
        End Using
    End Sub

    <Fact>
    Public Sub Ansprechpartner_anlegen_aendern_loeschen()
        Using conn = Verbinden(Db)
            Dim Kunde As Long = Wert("INSERT INTO tblKunden (ClientID, Name) VALUES (@C, N'Stadt Beispiel'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Zeigen(Seite(Of MainPage_Kunden)(conn), Kunde)

            ' "Hinzufügen": the dialog takes the selected customer (Kunden_InsertAnsprech)
            Dim Dialog As New SubPage_Kunden_Ansprechpartner
            Assert.Equal(CStr(Kunde), Eingabe(Dialog.UC_ID).Text)
            Eingabe(Dialog.UC_Ansprechpartner).Text = "Erika Beispiel"
            Eingabe(Dialog.UC_Durchwahl).Text = "0815"
            Aufruf(Dialog, "btnSave_Click", Nothing, Nothing)
            Dim AnsprechJD As Long = Wert("SELECT AnsprechJD FROM tblLieferantenAnsprech WHERE KundenID = @K", conn, "@K", Kunde)

            ' "Editieren": filled from the contact, two fields changed (Kunden_checkForDependenciesAnsprech, Kunden_UpdateAnsprech)
            strActOpenArgs = CStr(AnsprechJD)
            Dialog = New SubPage_Kunden_Ansprechpartner
            Assert.Equal("0815", Eingabe(Dialog.UC_Durchwahl).Text)
            Eingabe(Dialog.UC_Durchwahl).Text = "4711"
            Eingabe(Dialog.UC_Mail).Text = "erika@example.org"
            Aufruf(Dialog, "btnSave_Click", Nothing, Nothing)
            Assert.Equal({"Erika Beispiel", "4711", "erika@example.org"}, Ergebnisse("SELECT AnsprechPartner, AnsprechTel, AnsprechMail FROM tblLieferantenAnsprech WHERE AnsprechJD = " & AnsprechJD, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())

            ' the page's list of contacts (SetAnsprechpartner, which reads them on a worker thread), then "Löschen" in its menu
            Aufruf(Maske, "SetAnsprechpartner")

            Assert.Equal("Erika Beispiel", CType(Maske.SP_Ansprechpartner.Children(0), UC_ElementAssigned).UC_Title)
            Aufruf(Maske, "MI_DeleteAnsprechpartner_Click", New MenuItem With {.Tag = AnsprechJD}, Nothing)
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM tblLieferantenAnsprech WHERE KundenID = @K", conn, "@K", Kunde)))
        End Using
    End Sub
End Class
