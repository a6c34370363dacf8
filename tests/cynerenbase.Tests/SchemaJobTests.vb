Imports System.Data.SqlClient
Imports System.IO
Imports cyneren.base

' 003's jobs that use the objects of database/003_cynerenbase.sql, run through 003's own code against the
' SQL Server stand-in on rows made here. Each test uses its own client number, so the tests share one database.
Public Class SchemaJobTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Copied once from the class fixture. Conn uses it, and the GetNextVisitDate calls need it
    ''' too, because they take server and database names instead of a connection.
    ''' </summary>
    Private ReadOnly Server As String

    ''' <summary>
    ''' xUnit builds a new instance for each test and hands every one the same fixture, so all tests
    ''' here work in one database.
    ''' </summary>
    Public Sub New(fixture As SqlServerFixture)
        Server = fixture.Server
    End Sub

    ''' <summary>
    ''' The True argument is in the position that SqlHelperTests.Conn uses for its open flag, so
    ''' each test gets an opened connection with no application lock. The closed connection in the
    ''' media test is made separately.
    ''' </summary>
    Private Function Conn() As SqlConnection
        Return MakeNewSQLConnection(Server, SqlServerFixture.Database, "Dinob", "x", 5, True, False, Nothing, 0)
    End Function

    ''' <summary>Runs one statement with @p0, @p1 … and returns the first cell.</summary>
    Private Shared Function Wert(c As SqlConnection, strSQL As String, ParamArray werte() As Object) As Object
        ' The command lives only for this one call. It runs on whatever connection the caller
        ' passes, whether that connection is open or closed.
        Using cmd As New SqlCommand(strSQL, c)
            For i = 0 To werte.Length - 1
                ' Parameters are named by position: the first extra argument binds to @p0, the
                ' second to @p1, and so on. The SQL text must use the same numbering. AddWithValue
                ' takes the SQL type from the .NET value, so a Date becomes a datetime parameter.
                cmd.Parameters.AddWithValue("@p" & i, werte(i))
            Next
            ' For the INSERT … OUTPUT Inserted.X statements this first cell is the new identity,
            ' which callers convert with CInt. For plain INSERT or UPDATE statements the result is
            ' ignored.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function NeuerOrdner() As String
        ' A GUID in "N" format gives a unique folder name on every call, so repeated runs and
        ' several calls within one test never share files.
        Dim strOrdner = Path.Combine(Path.GetTempPath(), "cynerenbase_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strOrdner)
        ' The trailing backslash lets callers append file or folder names directly, as in
        ' strBackend & "KE\…" in the media assertions.
        Return strOrdner & "\"
    End Function

    ''' <summary>
    ''' A register "Bruecken" of the client with two fields (crack text, closed flag), one object type, one
    ''' control type and one section. Returns (ObjectKatasterID, field crack, field closed, control type, section).
    ''' </summary>
    Private Shared Function Kataster_anlegen(c As SqlConnection, lngClientID As Integer) As (Kataster As Integer, Riss As Integer, Gesperrt As Integer, Kontrollart As Integer, Abschnitt As Integer)
        ' Both fields below use the same standard ID 5, so the register and its fields refer to
        ' one standard.
        Dim lngKataster = CInt(Wert(c, "INSERT INTO tblObjectKataster (ObjectKatasterStandardID, ClientID) OUTPUT Inserted.ObjectKatasterID VALUES (5, @p0)", lngClientID))
        ' One statement text serves both fields. @p0 is the client, and only the label caption
        ' (@p1) and the field name (@p2) change.
        Dim strFeld = "INSERT INTO tblObjectServerKontrollField (ClientID, KatasterName, ObjectKatasterStandardID, KatasterKategorie, LabelCaption, FieldName)
            OUTPUT Inserted.ObjectKontrollFieldID VALUES (@p0, N'Bruecken', 5, N'Schaden', @p1, @p2)"
        Dim lngRiss = CInt(Wert(c, strFeld, lngClientID, "Riss:", "txtRiss"))
        Dim lngGesperrt = CInt(Wert(c, strFeld, lngClientID, "Gesperrt", "chkGesperrt"))
        ' The object type's ID is not kept. It is tied to the register only through the register
        ' name in its Group text, and the first test expects its value Brücke to come back as
        ' "Objectart|Brücke".
        Wert(c, "INSERT INTO tblFieldValue (FieldValue, ClientID, FieldIdentity, [Group]) VALUES (N'Brücke', @p0, 1, N'Bruecken|ObjectArt')", lngClientID)
        ' The control type's Group carries a "Kataster_" prefix before the register name, unlike
        ' the object type's Group. Its ID is what SaveKatasterKontrolle receives as the control
        ' type.
        Dim lngKontrollart = CInt(Wert(c, "INSERT INTO tblFieldValue (FieldValue, ClientID, FieldIdentity, [Group]) OUTPUT Inserted.FieldValueID VALUES (N'Regelkontrolle', @p0, 0, N'Kataster_Bruecken|Kontrollart')", lngClientID))
        ' The section row carries no register name. Its ID is passed to CreateObject.
        Dim lngAbschnitt = CInt(Wert(c, "INSERT INTO [tbl NK Abschnitte] (ClientID, Abschnitt) OUTPUT Inserted.NKAbschnittID VALUES (@p0, N'K 12 Nord')", lngClientID))
        ' The named tuple lets the tests write k.Riss, k.Kontrollart and so on instead of Item1 …
        ' Item5.
        Return (lngKataster, lngRiss, lngGesperrt, lngKontrollart, lngAbschnitt)
    End Function

    <Fact>
    Public Sub Kataster_Objekt_Kontrolle_und_Flexitabelle()
        Using c = Conn()
            Dim k = Kataster_anlegen(c, 7)
            ' The first argument is the object's external number. GetMaxExternObjectID then
            ' reports the next free number: 17 + 1 = 18.
            Dim lngObjekt = Kataster.CreateObject(17, 1, k.Abschnitt, k.Kataster, 1.5, 11.5, 48.25, "", c)
            Assert.True(lngObjekt > 0)
            ' Field values are passed as "fieldID|value". The closed flag is saved as "Wahr" and
            ' read back as "Ja". The second date is the one that ends up in
            ' tblObject.NextVisitDate.
            Kataster.SaveKatasterKontrolle(lngObjekt, k.Kontrollart, New Date(2026, 3, 2), New Date(2027, 3, 2), "Mobile",
                                           New List(Of String) From {k.Riss & "|Riss", k.Gesperrt & "|Wahr"}, True, 7, 0, c)
            ' The refresh runs after the save, so the flexi table holds this object's values
            ' before they are read back.
            Kataster.RefreshKatasterFlexiTable(lngObjekt, c)

            ' Values come back as "name|value" strings, and field columns are named "ID" plus the
            ' field ID. With a crack field of ID 12, for example, the entry is "ID12|Riss". The
            ' generation reads 2 after the single control saved above.
            Dim lstWerte = Kataster.GetSingleKatasterValues_ActGeneration("Bruecken", 7, lngObjekt, c)
            Assert.Contains("ID" & k.Riss & "|Riss", lstWerte)
            Assert.Contains("ID" & k.Gesperrt & "|Ja", lstWerte)
            Assert.Contains("Akt_Generation|2", lstWerte)
            Assert.Contains("Objectart|Brücke", lstWerte)
            Assert.Equal(New Date(2027, 3, 2), Wert(c, "SELECT NextVisitDate FROM tblObject WHERE ObjectID = @p0", lngObjekt))
            Assert.Equal(k.Kataster, Kataster.GetObjectKatasterID("Bruecken", 7, c))
            ' The control does not change the numbering: 17 is still the highest live number.
            Assert.Equal(18L, Kataster.GetMaxExternObjectID(k.Kataster, c))

            ' Once the only object is deleted, none counts, so the next number falls back to 0 + 1
            ' = 1. Restoring it brings back 17 + 1 = 18.
            Kataster.DeleteObject(lngObjekt, 3, c)
            Assert.Equal(1L, Kataster.GetMaxExternObjectID(k.Kataster, c))
            Kataster.RestoreObject(lngObjekt, c)
            Assert.Equal(18L, Kataster.GetMaxExternObjectID(k.Kataster, c))

            ' A live object may hold NULL instead of 0 in deleteUserID; both count as live.
            Wert(c, "UPDATE tblObject SET deleteUserID = NULL WHERE ObjectID = @p0", lngObjekt)
            ' Object 30 is now the highest number, so the next free one is 31.
            Kataster.CreateObject(30, 1, k.Abschnitt, k.Kataster, 2.5, 11.5, 48.25, "", c)
            Assert.Equal(31L, Kataster.GetMaxExternObjectID(k.Kataster, c))
        End Using
    End Sub

    <Fact>
    Public Sub Kataster_naechster_Kontrolltermin_aus_Filter()
        Using c = Conn()
            Dim k = Kataster_anlegen(c, 8)
            ' Object number 1 with zero station and coordinates; the visit date does not depend on
            ' them.
            Dim lngObjekt = Kataster.CreateObject(1, 1, k.Abschnitt, k.Kataster, 0, 0, 0, "", c)
            ' The saved crack value "keiner" does not decide the result. The calls below differ
            ' only in the values passed to GetNextVisitDate, and they give different dates.
            Kataster.SaveKatasterKontrolle(lngObjekt, k.Kontrollart, New Date(2026, 3, 2), New Date(2026, 3, 2), "Mobile",
                                           New List(Of String) From {k.Riss & "|keiner"}, False, 8, 0, c)
            Kataster.RefreshKatasterFlexiTable(lngObjekt, c)
            ' The filter text is a SQL-like fragment that uses '*' wildcards on the field column,
            ' for example " AND [ID12] LIKE '*Riss*'". Binding it as a parameter means its quotes
            ' need no escaping.
            Dim lngFilter = CInt(Wert(c, "INSERT INTO tblFlexiFilter (ClientID, Filtername, FilterComplete) OUTPUT Inserted.FlexiFilterID VALUES (8, N'Risse', @p0)",
                                      " AND [ID" & k.Riss & "] LIKE '*Riss*'"))
            ' Two rules for the register: the filter row gives 30 days, and the row with a NULL
            ' filter gives 89 days when the filter does not match. From a Monday, 30 days lands on
            ' a Wednesday, so no weekday shift applies to the first call below.
            Wert(c, "INSERT INTO tblObjectNextVisitOffsetDays (ObjectKatasterID, ObjectFilterID, NextVisitOffsetDays, Sort) VALUES (@p0, @p1, 30, 1), (@p0, NULL, 89, -1)", k.Kataster, lngFilter)

            ' Monday 2 March 2026: a crack brings the visit forward to 30 days, otherwise the default of 89 days (a Saturday, moved to Friday).
            Assert.Equal(New Date(2026, 4, 1), Kataster.GetNextVisitDate(k.Kataster, "Bruecken", 8, New Date(2026, 3, 2), lngObjekt,
                         New List(Of String) From {k.Riss & "|Riss"}, Server, SqlServerFixture.Database, "Dinob", "x"))
            ' Same object and control date as above. Only the passed crack value changes, so the
            ' filter misses and the NULL-filter rule applies.
            Assert.Equal(New Date(2026, 5, 29), Kataster.GetNextVisitDate(k.Kataster, "Bruecken", 8, New Date(2026, 3, 2), lngObjekt,
                         New List(Of String) From {k.Riss & "|heil"}, Server, SqlServerFixture.Database, "Dinob", "x"))
            ' A control on Sunday 1 March 2026: 89 days later is Friday 29 May, which stays.
            Assert.Equal(New Date(2026, 5, 29), Kataster.GetNextVisitDate(k.Kataster, "Bruecken", 8, New Date(2026, 3, 1), lngObjekt,
                         New List(Of String) From {k.Riss & "|heil"}, Server, SqlServerFixture.Database, "Dinob", "x"))
        End Using
    End Sub

    <Fact>
    Public Sub Kataster_Auftrag_aus_Kontrolle()
        Using c = Conn()
            Dim k = Kataster_anlegen(c, 9)
            ' Station 2 reappears as "(km 2)" in the task text.
            Dim lngObjekt = Kataster.CreateObject(23, 1, k.Abschnitt, k.Kataster, 2, 11.5, 48.25, "", c)
            Kataster.SaveKatasterKontrolle(lngObjekt, k.Kontrollart, New Date(2026, 3, 2), New Date(2027, 3, 2), "Mobile",
                                           New List(Of String) From {k.Riss & "|Riss", k.Gesperrt & "|Wahr"}, False, 9, 0, c)

            ' The task text is built from the object type, the object number, the category and the
            ' labels of the saved fields. The closed flag appears by its label alone; the crack
            ' field shows its label followed by the value.
            Dim lngAuftrag = Kataster.CreateTaskFromKataster(lngObjekt, "Bruecken", 9, 1, "tester", NeuerOrdner(), c)

            Assert.True(lngAuftrag > 0)
            Assert.Equal("Brücke (23) Schaden: Gesperrt, Riss: Riss (km 2)", Wert(c, "SELECT Auftrag FROM tblAuftragserinnerung WHERE AuftragsErinnID = @p0", lngAuftrag))
            ' KatObjGen joins register, object ID and generation with "|". The generation is 1
            ' here, where no flexi refresh has run.
            Assert.Equal("Bruecken|" & lngObjekt & "|1", Wert(c, "SELECT KatObjGen FROM tblAuftragserinnerung WHERE AuftragsErinnID = @p0", lngAuftrag))
            ' The task's category is the one whose Bauwerk is the register name followed by
            ' "schäden".
            Assert.Equal("Bruecken" & "schäden", Wert(c, "SELECT k.Bauwerk FROM tblAuftragserinnerung a INNER JOIN tblAuftragserinnerungKategorien k ON k.KatKontrID = a.Kategorie WHERE a.AuftragsErinnID = @p0", lngAuftrag))
            ' Creating the task writes its ID back into the object's control row.
            Assert.Equal(lngAuftrag, CLng(Wert(c, "SELECT AuftragsErinnID FROM tblObjectKontrolle WHERE ObjectID = @p0", lngObjekt)))
        End Using
    End Sub

    <Fact>
    Public Sub Medien_eines_Datensatzes_ablegen_finden_und_loeschen()
        Using c = Conn()
            ' The client has a short name 'Nord' and a description 'Stadt Nord'. The stored path
            ' uses the description without its space, 'StadtNord'.
            Dim lngClient = CInt(Wert(c, "INSERT INTO tblClient (Client, ClientDescription, [Level]) OUTPUT Inserted.ClientID VALUES (N'Nord', N'Stadt Nord', 1)"))
            ' Area 3 is mapped to the group 'Auftraege', which becomes the last folder of the
            ' stored path.
            Wert(c, "INSERT INTO tblDragAndDropArea (AreaID, [Group]) VALUES (3, N'Auftraege')")
            Dim strBackend = NeuerOrdner()
            ' The source file sits in its own folder, apart from the backend folder it is copied
            ' into.
            Dim strDatei = NeuerOrdner() & "Protokoll.PDF"
            File.WriteAllText(strDatei, "pdf")

            ' The file is copied into the backend under a running six-digit number that keeps the
            ' original extension.
            DragAndDrop.SaveMedia(3, 42, "", strDatei, strBackend, lngClient, 1, "tester", c)

            Dim lstMedien = DragAndDrop.GetMedia(3, 42, "", strBackend, lngClient, c)
            ' Each entry is a "|"-separated string. Field 0 is the stored path, 2 the running
            ' number, 3 the kind folder, 4 the extension and 5 the original name without its
            ' extension.
            Dim felder = Assert.Single(lstMedien).Split("|"c)
            Assert.EndsWith("KE\StadtNord\Dokumente\Auftraege\000001.PDF", felder(0))
            Assert.Equal({"False", "1", "Dokumente", "PDF", "Protokoll"}, felder.Skip(1).Take(5))
            Assert.Equal("True", felder(8))

            ' Deleting by the stored path removes both the database entry and the copied file, as
            ' the two checks below show.
            DragAndDrop.DeleteMedia(1, False, felder(0), c)
            Assert.Empty(DragAndDrop.GetMedia(3, 42, "", strBackend, lngClient, c))
            Assert.False(File.Exists(strBackend & "KE\StadtNord\Dokumente\Auftraege\000001.PDF"))

            ' A voice memo, saved and found through a closed connection, which each call opens and closes again.
            Dim strMemo = NeuerOrdner() & "Anruf.M4A"
            File.WriteAllText(strMemo, "m4a")
            ' The short overload with open flag False gives a closed connection. The felder array
            ' is already filled before cZu is disposed.
            Using cZu = MakeNewSQLConnection(Server, SqlServerFixture.Database, "Dinob", "x", 5, False)
                DragAndDrop.SaveMedia(3, 42, "", strMemo, strBackend, lngClient, 1, "tester", cZu)
                felder = Assert.Single(DragAndDrop.GetMedia(3, 42, "", strBackend, lngClient, cZu)).Split("|"c)
            End Using
            ' The M4A extension files the memo under Sprachmemos instead of Dokumente. It gets
            ' number 000002 although 000001 was deleted, so numbers are not reused.
            Assert.EndsWith("KE\StadtNord\Sprachmemos\Auftraege\000002.M4A", felder(0))
            Assert.Equal({"Sprachmemos", "True"}, {felder(3), felder(8)})
        End Using
    End Sub

    <Fact>
    Public Sub Medien_eines_Katasterobjekts()
        Using c = Conn()
            Dim k = Kataster_anlegen(c, 10)
            ' This client has only a description. 'Land Ost' becomes the folder 'LandOst'.
            Dim lngClient = CInt(Wert(c, "INSERT INTO tblClient (ClientDescription) OUTPUT Inserted.ClientID VALUES (N'Land Ost')"))
            ' IDENTITY_INSERT must be on to give tblUser an explicit ID; SqlHelperTests shows
            ' error 544 without it. User 10 is passed both to SaveKatasterKontrolle and to
            ' SaveMedia.
            Wert(c, "SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser) VALUES (10, N'tester10'); SET IDENTITY_INSERT tblUser OFF")
            Dim lngObjekt = Kataster.CreateObject(5, 1, k.Abschnitt, k.Kataster, 0, 0, 0, "", c)
            ' An empty list of field values, which still gives a control for the object.
            Kataster.SaveKatasterKontrolle(lngObjekt, k.Kontrollart, New Date(2026, 3, 2), New Date(2027, 3, 2), "0", New List(Of String), False, 10, 10, c)
            Dim strBackend = NeuerOrdner()
            Dim strDatei = NeuerOrdner() & "Gutachten.PDF"
            File.WriteAllText(strDatei, "pdf")

            ' Area 0 with the object ID as the record files the medium under the register instead
            ' of an area group.
            DragAndDrop.SaveMedia(0, lngObjekt, "", strDatei, strBackend, lngClient, 10, "tester10", c)

            Dim felder = Assert.Single(DragAndDrop.GetMedia(0, lngObjekt, "", strBackend, lngClient, c)).Split("|"c)
            ' The folder is the register name, then the object ID rounded down to hundreds and
            ' padded to six digits, then the object ID, then "001". For object 1234: 1234 \ 100 *
            ' 100 = 1200, giving Bruecken\001200\1234\001\.
            Dim strOrdner = "KE\LandOst\Dokumente\Bruecken\" & Right("000000" & (lngObjekt \ 100) * 100, 6) & "\" & lngObjekt & "\001\"
            ' The file name is the running number from field 2, padded to six digits.
            Assert.EndsWith(strOrdner & Right("000000" & felder(2), 6) & ".PDF", felder(0))
            Assert.Equal({"True", "Gutachten", "True"}, {felder(1), felder(5), felder(8)})
        End Using
    End Sub

    <Fact>
    Public Sub Telematik_POI_Import()
        Using c = Conn()
            ' A result of 0 is expected from this call when the point of interest and its rows are
            ' written.
            Dim intErgebnis = Telematik.WritePOIThreadSafe("Hauptstraße", 1, "3xxx|10.1|50.2|10.3|50.4|", 1010, 1030, 5020, 5040, "L", 4711, 3,
                                                           New Date(2026, 1, 1), 6, 11, c)
            Assert.Equal(0, intErgebnis)

            Dim lngPOI = CInt(Wert(c, "SELECT TelePOIID FROM tblTelePOI WHERE POIName = N'Hauptstraße'"))
            ' The POI ID is expected to be negative.
            Assert.True(lngPOI < 0)
            ' The new section keeps the POI ID as text in SchnittID and refers to itself through
            ' RefNKAbschnID.
            Dim lngAbschnitt = CInt(Wert(c, "SELECT NKAbschnittID FROM [tbl NK Abschnitte] WHERE SchnittID = @p0 AND RefNKAbschnID = NKAbschnittID", lngPOI.ToString))
            ' The section name is the road class, the POI name, two spaces and the POI ID in
            ' parentheses. For ID -5 that gives "L Hauptstraße  (-5)".
            Assert.Equal("L Hauptstraße  (" & lngPOI & ")", Wert(c, "SELECT Abschnitt FROM [tbl NK Abschnitte] WHERE NKAbschnittID = @p0", lngAbschnitt))
            Assert.Equal(lngAbschnitt, CInt(Wert(c, "SELECT NKAbschnittID FROM tblTelePOINKGueltig WHERE TelePOIID = @p0", lngPOI)))
            ' The number 4711 is stored as text in the detail row whose type is the following
            ' argument, 3.
            Assert.Equal("4711", Wert(c, "SELECT POIDetail FROM tblTelePOIDetail WHERE TelePOIID = @p0 AND TelePOIDetailTypID = 3", lngPOI))
            Assert.Equal(1, CInt(Wert(c, "SELECT COUNT(*) FROM tblTelePOIOSM WHERE TelePOIID = @p0", lngPOI)))
        End Using
    End Sub

    <Fact>
    Public Sub Telematik_POI_mit_Puffer_unter_deutschem_Zahlenformat()
        ' The culture is saved here and restored in Finally, so later tests on this thread keep
        ' theirs even if an assertion fails.
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes 2.2 as "2,2". The check below shows that the buffer still reaches the
        ' column as 2.2.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using c = Conn()
                ' The non-thread-safe variant returns a value that is expected to be nonzero; the
                ' buffer of 2.2 m is passed as a Double.
                Dim lngNK = Telematik.WritePOI("Puffergasse", 1, "3xxx|10.1|50.2|10.3|50.4|", 1010, 1030, 5020, 5040, "K", 815, New Date(2026, 1, 1), 2.2, 13, c)
                Assert.NotEqual(0, lngNK)
                Assert.Equal(2.2, CDbl(Wert(c, "SELECT PufferMeter FROM tblTelePOI WHERE POIName = N'Puffergasse'")))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Sub

    <Fact>
    Public Sub Telematik_Schaeden_und_ihre_Auftraege()
        Using c = Conn()
            Dim lngEinsatz = CInt(Wert(c, "INSERT INTO tblTeleEinsatz (ClientID, [Year]) OUTPUT Inserted.TeleEinsatzID VALUES (12, 2026)"))
            ' Three GPS points of one operation, at 9:00:00, 9:00:05 and 9:00:09. Only the first
            ' and last get device and sensor rows.
            Dim strPunkt = "INSERT INTO tblTeleGPS (TeleEinsatzID, Zeitstempel, Station, Hoehe) OUTPUT Inserted.TeleGPSID VALUES (@p0, @p1, 120, 310)"
            Dim lngSchaden = CInt(Wert(c, strPunkt, lngEinsatz, New Date(2026, 3, 2, 9, 0, 0)))
            Wert(c, strPunkt, lngEinsatz, New Date(2026, 3, 2, 9, 0, 5))
            Dim lngEnde = CInt(Wert(c, strPunkt, lngEinsatz, New Date(2026, 3, 2, 9, 0, 9)))
            Dim lngFahrbahn = CInt(Wert(c, "INSERT INTO tblTeleKatalog (Kurzname, TeleKatalogGruppeID) OUTPUT Inserted.TeleKatalogID VALUES (N'Fahrbahn', 3)"))
            ' Riss is a child of Fahrbahn and carries ProbNr 77, which later reaches the task.
            Dim lngRiss = CInt(Wert(c, "INSERT INTO tblTeleKatalog (Kurzname, TeleKatalogGruppeID, TeleKatalogParentID, ProbNr) OUTPUT Inserted.TeleKatalogID VALUES (N'Riss', 4, @p0, N'77')", lngFahrbahn))
            Dim lngEndeKat = CInt(Wert(c, "INSERT INTO tblTeleKatalog (Kurzname, TeleKatalogGruppeID) OUTPUT Inserted.TeleKatalogID VALUES (N'Ende', 5)"))
            Dim lngBemerkung = CInt(Wert(c, "INSERT INTO tblTeleBemerkungen (TeleBemerkung) OUTPUT Inserted.TeleBemerkID VALUES (N'tief')"))
            ' The sensor value is attached through the device row of GPS point @p0, so a point
            ' without a device row gets no value.
            Dim strSensor = "INSERT INTO tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert)
                SELECT TeleGPSGeraetID, @p1, @p2 FROM tblTeleGPSGeraet WHERE TeleGPSID = @p0"
            Wert(c, "INSERT INTO tblTeleGPSGeraet (TeleGPSID) VALUES (@p0), (@p1)", lngSchaden, lngEnde)
            ' The damage point holds the Riss catalog ID. The end point holds the remark ID under
            ' sensor 159 and the Ende catalog ID under sensor 158.
            Wert(c, strSensor, lngSchaden, 158, lngRiss)
            Wert(c, strSensor, lngEnde, 159, lngBemerkung)
            Wert(c, strSensor, lngEnde, 158, lngEndeKat)
            ' The task's TeleEinsatzID column receives the damage point's GPS ID.
            ' GetTeleGPSIDFromAuftrag is then expected to return exactly that ID.
            Dim lngAuftrag = CInt(Wert(c, "INSERT INTO tblAuftragserinnerung (ClientID, TeleEinsatzID) OUTPUT Inserted.AuftragsErinnID VALUES (12, @p0)", lngSchaden))

            Dim strSchaden = Assert.Single(Telematik.GetStramotSchaden(lngEinsatz, lngSchaden, c))
            ' After the first field come the kind, station 120 and height 310, then the parent and
            ' child catalog names, the end catalog name and the remark text.
            Assert.Equal({"Dokumentation", "", "120", "0", "310", "", "", "", "Fahrbahn", "Riss", "Ende", "tief"}, strSchaden.Split("|"c).Skip(1))
            ' The view pairs the damage point with the end point as its BisTeleGPSID.
            Assert.Equal(lngEnde, CInt(Wert(c, "SELECT BisTeleGPSID FROM vw_TeleSchaeden WHERE TeleGPSID = @p0", lngSchaden)))
            Assert.Equal(CLng(lngSchaden), Telematik.GetTeleGPSIDFromAuftrag(lngEinsatz, lngAuftrag, c))

            ' The ProbNr of the task's catalog entry, 77, is copied into the task.
            Telematik.UpdateTele_ProbNr(c)
            Assert.Equal("77", Wert(c, "SELECT ProbNr FROM tblAuftragserinnerung WHERE AuftragsErinnID = @p0", lngAuftrag))
        End Using
    End Sub

    <Fact>
    Public Sub Geo_Auftraege_erhalten_die_Lage_ihres_Objekts()
        Using c = Conn()
            Dim k = Kataster_anlegen(c, 13)
            Dim lngObjekt = Kataster.CreateObject(1, 1, k.Abschnitt, k.Kataster, 0, 11.5, 48.25, "", c)
            Dim lngAuftrag = CInt(Wert(c, "INSERT INTO tblAuftragserinnerung (ClientID) OUTPUT Inserted.AuftragsErinnID VALUES (13)"))
            ' The control row is the only link between the task and the object.
            Wert(c, "INSERT INTO tblObjectKontrolle (ObjectID, Generation, AuftragsErinnID) VALUES (@p0, 1, @p1)", lngObjekt, lngAuftrag)

            clsGEO.SetGPSFromMKAuftraege(c)

            ' Both values are the object's coordinates times 6,000,000: 48.25 × 6,000,000 =
            ' 289,500,000 for X, and 11.5 × 6,000,000 = 69,000,000 for Y.
            Assert.Equal(289500000L, CLng(Wert(c, "SELECT X FROM tblAuftragserinnerung WHERE AuftragsErinnID = @p0", lngAuftrag)))
            Assert.Equal(69000000L, CLng(Wert(c, "SELECT Y FROM tblAuftragserinnerung WHERE AuftragsErinnID = @p0", lngAuftrag)))
        End Using
    End Sub

    <Fact>
    Public Sub Mailhistorie_haelt_die_gesendete_Mail_fest()
        ' Sending needs an SMTP server with TLS and a reachable google.com; the history step after a
        ' successful send is called directly.
        Using c = Conn()
            Dim mail As New Net.Mail.MailMessage("absender@example.org", "empfaenger@example.org", "Auftrag 7", "Bitte erledigen")
            ' WriteHistory is a private instance method, so it is reached through reflection with
            ' NonPublic and Instance flags.
            Dim writeHistory = GetType(clsMail).GetMethod("WriteHistory", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' The arguments must match WriteHistory's parameter order: message first, then
            ' connection. A second connection from Conn is passed, not c. The user name from the
            ' constructor is what ends up in Username.
            writeHistory.Invoke(New clsMail("", 1, "mmuster"), {mail, Conn()})

            Assert.Equal("empfaenger@example.org", Wert(c, "SELECT MailEmpfänger FROM tblMailHistorie WHERE MailBetreff = @p0 AND Username = @p1", "Auftrag 7", "mmuster"))
        End Using
    End Sub

    <Fact>
    Public Sub Fehlerprotokoll_wird_geschrieben_und_nach_Status_gelesen()
        Using c = Conn()
            ' The text is stored exactly as passed, including the pipes and the trailing space.
            ' ErrorState 'ImportTB' is used to find the row.
            Log.WriteIntoCynerenErrorLog("Spalte fehlt|Datei: a.csv |", "DOM\mmuster", 3, "ZalneLix", 0, "ImportTB", c)

            Assert.Equal("Spalte fehlt|Datei: a.csv |", Wert(c, "SELECT ErrorInfo FROM tblCynerenErrorLog WHERE ErrorState = @p0", "ImportTB"))
            ' The user ID 3 is stored, and the time of the error is filled in by the write.
            Assert.Equal(3, CInt(Wert(c, "SELECT UserID FROM tblCynerenErrorLog WHERE ErrorState = @p0 AND DateTimeOfError IS NOT NULL", "ImportTB")))
        End Using
    End Sub

    <Fact>
    Public Sub Programmobjekte_und_Jahreswechsel()
        Using c = Conn()
            Wert(c, "INSERT INTO tblSQLObject (DBObjectID, CynerenObjectID, DinobObjectID) VALUES (81, 2147359790, N'2147359790')")
            ' The stored ID comes back as a Long. An unknown object ID, such as 82, gives 0 rather
            ' than an exception.
            Assert.Equal(2147359790L, Functions.GetCynerenObjectID(81, c))
            Assert.Equal(0L, Functions.GetCynerenObjectID(82, c))

            ' Week 53 as the last week to check makes the year change run on any day.
            Functions.CheckMakeJahreswechsel(c, 53)
            ' After the year change the current year is expected to exist.
            Assert.True(Functions.IsYearExists(Now.Year, c))
        End Using
    End Sub

    <Fact>
    Public Sub Werte_Mandant_Fahrzeug_und_Wegegeld()
        Using c = Conn()
            Dim lngClient = CInt(Wert(c, "INSERT INTO tblClient (Client, ClientDescription, [Level]) OUTPUT Inserted.ClientID VALUES (N'Sued', N'Landkreis Süd', 1)"))
            ' GetClientName returns the description, not the short name.
            Assert.Equal("Landkreis Süd", GetValues.GetClientName(lngClient, c))

            Dim lngFuG = CInt(Wert(c, "INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen, Fahrzeugbeschreibung) OUTPUT Inserted.FuGID VALUES (@p0, 2026, N'M-AB 12', N'Unimog')", lngClient))
            ' The vehicle is found by plate, client and year, and its ID comes back as a string.
            Assert.Equal(CStr(lngFuG), GetValues.GetFuGID("M-AB 12", lngClient, 2026, c))
            Assert.Equal("M-AB 12", GetValues.GetKennzeichen(lngFuG, c))
            Assert.Equal("Unimog", GetValues.GetFahrzeugbeschreibung(lngFuG, c))

            ' getWegegeldID receives PersID 501, while the allowance row is keyed by [Pers Nr]
            ' '4711'. The personnel row is what connects the two.
            Wert(c, "SET IDENTITY_INSERT [tbl Personaldaten] ON; INSERT INTO [tbl Personaldaten] (PersID, [Pers Nr], ClientID, [Year], Name) VALUES (501, N'4711', @p0, 2026, N'Muster'); SET IDENTITY_INSERT [tbl Personaldaten] OFF", lngClient)
            Wert(c, "INSERT INTO tblWegegeldPersonal ([Pers Nr], ClientID, WegegeldID, km) VALUES (N'4711', @p0, 6, 12)", lngClient)
            Wert(c, "INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich) VALUES (30, @p0, 2026, N'Streuen')", lngClient)
            ' Service area 30 is passed as the string "30"; with no allowance yet on that day, ID
            ' 6 is returned.
            Assert.Equal(6, GetValues.getWegegeldID(501, lngClient, New Date(2026, 3, 2), "30", c))

            ' At most one allowance per person and day.
            Dim lngBlatt = CInt(Wert(c, "INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) OUTPUT Inserted.[Blatt Nr] VALUES (@p0, 2026, 30, '20260302')", lngClient))
            ' The Name column holds the personnel number '4711'.
            Wert(c, "INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, WegegeldID) VALUES (@p0, N'4711', 6)", lngBlatt)
            Assert.Equal(0, GetValues.getWegegeldID(501, lngClient, New Date(2026, 3, 2), "30", c))
        End Using
    End Sub

    <Fact>
    Public Sub ReadIni_Vorlagenpfad_liegt_im_Ordner_der_ini()
        Dim strOrdner = NeuerOrdner()
        ' The ini sets only the server, so templatepath comes from the ini's own folder.
        File.WriteAllLines(strOrdner & "Config.ini", {"server=sql01"})
        ' ReadIni takes the folder without its trailing separator, and the template path is that
        ' folder plus "ExcelReports\".
        Assert.Equal(strOrdner & "ExcelReports\", Functions.ReadIni(strOrdner.TrimEnd("\"c))("templatepath"))
    End Sub
End Class
