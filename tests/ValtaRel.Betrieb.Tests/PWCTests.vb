' PWC (96) through Mod_PWC (compiled here): the time-clock files of the download folder are moved in by robocopy
' (stubs/cmd stand-in), read into tblPZE_Zeiten and archived, and written as day reports through tblKalkulation,
' TB_Insert_Pers_PWC and TB_Save (TB_Delete for drafts left over); the PWC grid (source 49) shows the bookings, Orte's
' top ten (its statement read from MainPage_Orte.xaml.vb) the report's costs under its section, moved by Leistungserfassung;
' Tisoware's stamps (without Ort) stand in the grid beside them.
Imports System.Globalization
Imports System.IO

<Collection("Betrieb")>
Public Class PWCTests
    Inherits BetriebTest

    ''' <summary>
    ''' Each test instance gets its own temp folder (GUID in "N" format, with no hyphens), so the
    ''' Download and Backend files of one test never meet those of another.
    ''' </summary>
    Private ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "pwc-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The booking day is two days back. The file names, the expected von/bis times and the archive
    ''' folder's year and month all derive from it.
    ''' </summary>
    Private ReadOnly Tag As Date = Today.AddDays(-2)

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
        ' The Download folder must exist before Stammdaten registers it and Datei writes into it.
        Directory.CreateDirectory(Path.Combine(Ordner, "Download"))
        strActBackendPath = Path.Combine(Ordner, "Backend")
        ' The year comes from Tag rather than Today, so the master rows of Stammdaten carry the
        ' booking day's year.
        lngActYear = Tag.Year
        lngActDBObjectID = 96
        ' Walks up from the test binaries' folder until it finds a folder holding
        ' stubs/cmd/robocopy.exe.
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(dir.FullName, "stubs", "cmd", "robocopy.exe"))
            dir = dir.Parent
        Loop
        Dim strPath = Path.Combine(dir.FullName, "stubs", "cmd")
        ' Prepends the stub folder to PATH, joined with ":", so that a robocopy call resolves to
        ' the stub. The StartsWith check keeps later test instances from prepending it again.
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(strPath) Then Environment.SetEnvironmentVariable("PATH", strPath & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>Person 4711 with transponder 815, the client's road section B<client>05 (the terminal for coming,
    ''' B<client>12 the one for leaving) and work number 1200.</summary>
    Private Sub Stammdaten(c As Long)
        ' Zeile returns the new row's key, which becomes the PersID of the details row.
        Dim pers = Zeile("dbo.[tbl Personaldaten]", "Pers Nr", "4711", "ClientID", c, "Year", lngActYear, "Name", "Muster", "Vorname", "Max")
        ' The row holds the 13-digit padded transponder while the file names carry 815. The grid's
        ' Pers Nr 4711 shows that the two are matched.
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "4711", "ClientID", c, "Year", lngActYear, "PersID", pers, "Transponder", "0000000000815")
        ' Only the coming terminal B<client>05 has a section row; B<client>12 has none.
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "STRABS_NR", "B" & c & "05", "Abschnitt", "B" & c & "05")
        ' ProbNr matches the work number 1200 in the file names, and LBID 77 is what the written
        ' report must carry.
        Zeile("dbo.[tbl Leistungsbereiche]", "ProbNr", 1200, "ClientID", c, "Year", lngActYear, "LBID", 77, "Leistungsbereich", "Winterdienst")
        Zeile("dbo.tblFieldValue", "Group", "ValtaRel_PWCDownloadPath", "ClientID", c, "FieldValue", Path.Combine(Ordner, "Download"))
    End Sub

    ''' <summary>
    ''' The file is empty, so everything read comes from its name: &lt;Tag as
    ''' yyyy-MM-dd&gt;_&lt;HHmmss&gt;_&lt;Ort&gt;_815_1200_&lt;Nr&gt;.pwc.
    ''' </summary>
    Private Sub Datei(Zeit As String, Ort As String, Nr As Integer)
        File.WriteAllText(Path.Combine(Ordner, "Download", $"{Tag:yyyy-MM-dd}_{Zeit}_{Ort}_815_1200_{Nr}.pwc"), "")
    End Sub

    <Fact>
    Public Sub Stempelungen_werden_eingelesen_und_als_Tagesbericht_geschrieben()
        ' A fresh client keeps this test's rows apart from those of other tests.
        Dim c = NeuerMandant()
        Stammdaten(c)
        ' Coming is 05:57:55 at B<client>05 and leaving is 16:30:00 at B<client>12; these become
        ' von and bis.
        Datei("055755", "B" & c & "05", 1)
        Datei("163000", "B" & c & "12", 2)
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        Dim strMonat As String
        ' Under de-DE, MonthName gives the German month name that names the archive folder. The
        ' Finally block restores the thread's culture even if the read throws.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Mod_PWC.ReadPWCData(False)
            strMonat = MonthName(Tag.Month)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try

        ' Both files have been moved out of the download folder.
        Assert.Empty(Directory.GetFiles(Path.Combine(Ordner, "Download")))
        ' The archive path is Backend/PWC/Archive/<year>/<month name>/<work number>.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(strActBackendPath, "PWC", "Archive", CStr(Tag.Year), strMonat, "1200")).Length)
        Dim grid = Abfrage(GridSource(49, 96))
        ' The coming and leaving pair forms a single grid row.
        Assert.Equal(1, grid.Rows.Count)
        Assert.Equal({"4711", "B" & c & "05", "1200", "1"}, {CStr(grid.Rows(0)("Pers Nr")), CStr(grid.Rows(0)("PWC_Ort")), CStr(grid.Rows(0)("PWC_ArbNr")), CStr(grid.Rows(0)("TB_Bezug"))})

        Dim tb = Abfrage("SELECT n.EinleseVorgang, n.LBID, p.Name, p.von, p.bis, p.Zuschlagsstunden FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] p ON p.[Blatt Nr] = n.[Blatt Nr] WHERE n.ClientID = @c", "@c", c)
        Assert.Equal(1, tb.Rows.Count)
        ' The report's EinleseVorgang equals the grid row's ID, which links the report to its
        ' booking.
        Assert.Equal({CStr(grid.Rows(0)("ID")), "77", "4711"}, {CStr(tb.Rows(0)(0)), CStr(tb.Rows(0)(1)), CStr(tb.Rows(0)(2))})
        Assert.Equal({Tag.AddHours(5).AddMinutes(57).AddSeconds(55), Tag.AddHours(16).AddMinutes(30)}, {CDate(tb.Rows(0)("von")), CDate(tb.Rows(0)("bis"))})
        Assert.Equal(1.0, CDbl(tb.Rows(0)("Zuschlagsstunden")))
        ' No KalkArtID 99 draft of the client is left behind.
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblKalkulation WHERE ClientID = @c AND KalkArtID = 99", "@c", c)))
        Assert.Contains("Es wurden 1 Tagesberichte eingelesen", lstStatusInfos)
        ' No ReadPWCData lock row remains for the client after the read.
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblFieldValue WHERE [Group] = 'ReadPWCData' AND ClientID = @c", "@c", c)))

        ' with its costs (staff, two materials, no vehicle), the report stands in Orte's top ten under its section's name; the Leistungserfassung page's Ort moves it
        Abfrage("UPDATE dbo.[tbl Nachk Personal] SET Euro = 100 WHERE [Blatt Nr] = @b; INSERT INTO dbo.[tbl Nachk Material] ([Blatt Nr], Euro) VALUES (@b, 20), (@b, 5)", "@b", Wert("SELECT [Blatt Nr] FROM dbo.[tbl Nachkalkulation] WHERE ClientID = @c", "@c", c))
        ' Runs the TOP 10 statement taken from MainPage_Orte.xaml.vb and yields "section|cost" per
        ' row: 100 staff plus 20 and 5 material gives 125.
        Dim Orte = Function() Abfrage(Anweisung("MainPage_Orte.xaml.vb", "Select TOP 10", lngActYear, c)).AsEnumerable().Select(Function(r) r(1) & "|" & CDbl(r(2))).ToArray()
        Assert.Equal({"B" & c & "05|125"}, Orte())
        ' Adds section A<client>. The test expects it to be the first entry of the page's UC_Ort,
        ' since after saving the report is listed under A<client> with the same 125.
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "A" & c)
        Dim p = Seite(Of MainPage_Leistungserfassung)()
        Innen(p.UC_Ort).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal({"A" & c & "|125"}, Orte())

        ' the person's Tisoware times of the day (Tisoware import, Schnittstelle_Tisoware_PZE: stamps without Ort) are listed beside them
        Zeile("dbo.tblSchnittstelle_Tisoware", "ClientID", c, "PersNr", "4711", "Datum", Tag, "Kommen", Tag.AddHours(7), "Gehen", Tag.AddHours(15))
        ' Turns the Tisoware come/go row into stamps without Ort.
        Wert("EXEC dbo.Schnittstelle_Tisoware_PZE")
        grid = Abfrage(GridSource(49, 96))
        ' PZE_K must remain a Date column once both sources stand in the grid.
        Assert.Equal(GetType(Date), grid.Columns("PZE_K").DataType)
        ' Rows are compared sorted, so the grid's row order does not matter. The Tisoware row has
        ' an empty Ort and "Tisoware" as its work number.
        Assert.Equal({"|Tisoware|07:00", "B" & c & "05|1200|05:57"}, grid.AsEnumerable().Select(Function(r) r("PWC_Ort") & "|" & r("PWC_ArbNr") & "|" & CDate(r("PZE_K")).ToString("HH:mm")).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub Datei_mit_unlesbarem_Datum_wird_uebergangen_und_die_Sperre_geloest()
        Dim c = NeuerMandant()
        Zeile("dbo.tblFieldValue", "Group", "ValtaRel_PWCDownloadPath", "ClientID", c, "FieldValue", Path.Combine(Ordner, "Download"))
        ' The date part "yyyy-xx-01" cannot be read as a date.
        File.WriteAllText(Path.Combine(Ordner, "Download", $"{Tag:yyyy}-xx-01_055755_B{c}05_815_1200_1.pwc"), "")
        ' Work queued on the dispatcher during the read is run by Abarbeiten before the
        ' assertions.
        Using Folge As New Dispatcherfolge
            Mod_PWC.ReadPWCData(False)
            Folge.Abarbeiten()
        End Using

        ' The lock row is released even though the file was passed over.
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblFieldValue WHERE [Group] = 'ReadPWCData' AND ClientID = @c", "@c", c)))
        ' GetFiles searches only the top folder, so this counts the unreadable file left directly
        ' in Backend/PWC, outside the archive.
        Assert.Single(Directory.GetFiles(Path.Combine(strActBackendPath, "PWC"), "*.pwc"))
    End Sub

    <Fact>
    Public Sub Liegengebliebene_Entwuerfe_werden_geloescht_und_Unbekannte_gemeldet()
        Dim c = NeuerMandant()
        ' This is a leftover draft: KalkArtID 99, marked "PWC_" plus the current user ID.
        Dim alt = Zeile("dbo.tblKalkulation", "ClientID", c, "KalkArtID", 99, "InternBemerk", "PWC_" & lngActUserID)
        Zeile("dbo.tblKalkPersonal", "KalkID", alt, "PersID", 31)
        ' The stamp's IP holds section and work number joined by "|". Its transponder's details
        ' row (next line) has no PersID.
        Dim stempel = Zeile("dbo.tblPZE_Zeiten", "Transponder", "0000000000999", "Date_Time", Tag.AddHours(6), "Kennung", "K", "IP", "Z" & c & "|1200")
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "999", "ClientID", c, "Year", lngActYear, "Transponder", "0000000000999")
        Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "STRABS_NR", "Z" & c)
        ' a day report of the client that is no PWC report keeps its surcharge hours
        Dim pers = Zeile("dbo.[tbl Nachk Personal]", "Blatt Nr", Zeile("dbo.[tbl Nachkalkulation]", "ClientID", c, "Year", lngActYear), "Zuschlagsstunden", 2)

        Try
            Mod_PWC.PWC_TagesberichteSchreiben(False)
        Finally
            ' The stamp carries no client, so it is removed whether or not the call throws.
            Abfrage("DELETE FROM dbo.tblPZE_Zeiten WHERE PZEID = @id", "@id", stempel)
        End Try

        ' Both the draft's staff row and the draft itself are deleted.
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblKalkPersonal WHERE KalkID = @k", "@k", alt)))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblKalkulation WHERE KalkID = @k", "@k", alt)))
        Assert.Contains(lstMessages, Function(m) m.Contains("PersID bei PersNr 999 nicht gefunden"))
        ' A report that is not a PWC report keeps its Zuschlagsstunden at 2.
        Assert.Equal(2.0, CDbl(Wert("SELECT Zuschlagsstunden FROM dbo.[tbl Nachk Personal] WHERE ID = @id", "@id", pers)))
    End Sub
End Class
