Imports System.Reflection

' 012's jobs against the SQL Server stand-in: SmartCity export and import of a work order, and the text import's
' column mapping from an interface definition to the insert into the target table.
Public Class ZalneLixSqlTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    ''' <summary>
    ''' The fixture is shared by every test of the class through IClassFixture, and its Server names
    ''' the SQL Server instance that every connection here opens.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the constructor resets the module-level
    ''' globals the production code reads. These are the server, the database, client 5, user 7 and
    ''' a fresh backend folder.
    ''' </summary>
    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        strActServer = Db.Server
        strActDatabase = SqlServerFixture.Database
        lngActClientID = 5
        lngActUserID = 7
        strActSQLPassword = ""
        ' A GUID per instance keeps runs from sharing files. The trailing separator lets the code
        ' append subfolder names such as "Schnittstelle_SmartCity\..." directly.
        strActBackendPath = Path.Combine(Path.GetTempPath(), "ZalneLix_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
    End Sub

    ''' <summary>
    ''' This deletes the backend folder with everything the export wrote. The Exists check covers
    ''' tests that never create it, such as the text import tests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(strActBackendPath) Then Directory.Delete(strActBackendPath, True)
    End Sub

    Private Function Verbindung() As SqlClient.SqlConnection
        Return MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, strActSQLUser, "", 5, True)
    End Function

    <Fact>
    Public Sub SmartCity_Export_und_Import_eines_Auftrags()
        Using conn = Verbindung()
            ' The import later sets identity 3 ("angenommen"), giving the expected Status "3". The
            ' exported order starts with status 4 ("erledigt").
            ExecuteSQLString("INSERT INTO tblFieldValue (FieldValue, FieldIdentity, ClientID, [Group]) VALUES ('angenommen', 3, 5, 'Auftragsstatus'), ('erledigt', 4, 5, 'Auftragsstatus')", conn)
            ' Coordinates are stored scaled by 6000000. The export swaps them, so its X is
            ' 75000000 / 6000000 = 12.5 and its Y is 288000000 / 6000000 = 48.
            Dim lngID = InsertIntoWithResult("tblAuftragserinnerung", New Dictionary(Of String, String) From {
                {"ClientID", "5"}, {"TeleEinsatzID", "4711"}, {"Auftrag", "'Ast auf Weg'"}, {"Status", "4"}, {"X", "288000000"}, {"Y", "75000000"}}, conn)
            Directory.CreateDirectory(strActBackendPath & "Schnittstelle_SmartCity\Processing\Upload")

            SmartCity_Export(lngID)

            ' The status file in Upload and its copy in the archive.
            Dim strDateien = Directory.GetFiles(strActBackendPath, "*dinob_" & lngID & "_*.xml", SearchOption.AllDirectories)
            Assert.Equal(2, strDateien.Length)
            ' ReadXml is private to ModSmartCity, so Privat calls it through reflection. It
            ' returns the file's entries as a name-value dictionary.
            Dim dic As Dictionary(Of String, String) = ZalneLixTests.Privat(GetType(ModSmartCity), "ReadXml", strDateien(0))
            Assert.Equal("4711", dic("SCID"))
            Assert.Equal(CStr(lngID), dic("DINOBID"))
            Assert.Equal("4", dic("Status"))
            Assert.Equal(CStr(12.5), dic("X"))     ' column Y / 6000000
            ' This is column X / 6000000, that is 288000000 / 6000000.
            Assert.Equal(CStr(48), dic("Y"))

            ' The import of that file gives a new order with the same number and place, in the status "angenommen".
            ZalneLixTests.Privat(GetType(ModSmartCity), "SaveValues", dic, conn)
            ' Only IDs above the exported order's are selected, so the original row is excluded
            ' and only the import's new row remains.
            Dim dt = GetValuesFromSQLDT("SELECT TeleEinsatzID, Auftrag, Status, X, Y, Name, Merkdatum FROM tblAuftragserinnerung WHERE AuftragsErinnID > " & lngID, conn)
            Assert.Equal(1, dt.Rows.Count)
            ' The import writes X and Y back at the stored scale, undoing the export's swap and
            ' division.
            Assert.Equal({"4711", "Ast auf Weg", "3", "288000000", "75000000", "9999999999"}, dt.Rows(0).ItemArray.Take(6).Select(Function(o) CStr(o)))
            Assert.Equal(Today, CDate(dt.Rows(0)("Merkdatum")))
        End Using
    End Sub

    <Fact>
    Public Sub Textimport_ordnet_Spalten_zu_und_formatiert_die_Werte()
        Using conn = Verbindung()
            ExecuteSQLString("CREATE TABLE tblImportTest (ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Kennzeichen nvarchar(50), Datum datetime, Menge decimal(18,2), Bar bit, ClientID int, [Year] int);
                INSERT INTO tblSQLBuTable (BuTableID, Tablename) VALUES (90, 'tblImportTest');
                INSERT INTO tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType) VALUES (901, 90, 'Kennzeichen', 3), (902, 90, 'Datum', 8), (903, 90, 'Menge', 4), (904, 90, 'Bar', 1)", conn)
        End Using
        ' The interface's columns as tblDBSchnittstellenDetail in Base.db gives them (Base.db's SQLite does not load under Mono).
        Dim m = GetType(ModFunktionen)
        ' The interface definition is private cached state of ModFunktionen and is filled through
        ' reflection. Setting lngCachedSchnittstellenID to 77 matches the 77 passed to
        ' FillDictionarys and SaveValues.
        Dim lst As IList = m.GetField("LstSchnittstellenDetails", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        lst.Clear()
        ' Each tuple holds the column ID, the zero-based field of the split line and the format.
        ' For "190826;KFZ-1;wahr;1.234,5", field 0 is Datum (YYMMDD), 1 is Kennzeichen, 2 is Bar
        ' and 3 is Menge.
        For Each t In {(901L, 1, ""), (902L, 0, "YYMMDD"), (903L, 3, ""), (904L, 2, "")}
            Dim d = Activator.CreateInstance(m.GetNestedType("SchnittstellenDetailDefinition", BindingFlags.NonPublic))
            ' Only Kennzeichen is required, so the second line's empty field 1 is what rejects it.
            d.ColumnID = t.Item1 : d.Position = t.Item2 : d.Format = t.Item3 : d.Pflichtfeld = (t.Item1 = 901)
            d.SuchenErsetzen = "" : d.ColumnIDVerbindungView = ""
            lst.Add(d)
        Next
        m.GetField("lngCachedSchnittstellenID", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, 77L)
        ' These lists and dictionaries are shared module state, so leftovers from an earlier test
        ' would otherwise be counted.
        LstSaveFinal.Clear() : LstSaveErrors.Clear() : ClearDictionaries()

        For Each strZeile In {"190826;KFZ-1;wahr;1.234,5", "190827;;falsch;1"}
            ' The order matters: fill the line's fields, queue its insert or error, then clear so
            ' the next line starts empty.
            FillDictionarys(77, Split(strZeile, ";"), Nothing)
            SaveValues(77, "Test", Nothing)
            ClearDictionaries()
        Next

        ' The second line lacks its required number plate: reported, not written.
        Assert.Equal({"Es gibt Pflichtfelder, die nicht gefüllt sind!"}, LstSaveErrors)
        ' SaveValues only queues the insert as SQL text, so the test executes it itself.
        Assert.Single(LstSaveFinal)
        Using conn = Verbindung()
            ExecuteSQLString(LstSaveFinal(0), conn)
            Dim dt = GetValuesFromSQLDT("SELECT Kennzeichen, Datum, Menge, Bar, ClientID, [Year] FROM tblImportTest", conn)
            Assert.Equal(1, dt.Rows.Count)
            ' ClientID 5 comes from lngActClientID. The expected date and amount use the current
            ' culture, as CStr does on the read side.
            Assert.Equal({"KFZ-1", CStr(#8/26/2019#), Format(1234.5, "0.00"), "True", "5", "2019"}, dt.Rows(0).ItemArray.Select(Function(o) CStr(o)))
        End Using
    End Sub

End Class
