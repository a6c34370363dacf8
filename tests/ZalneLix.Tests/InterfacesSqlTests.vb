' 012's text export, Tisoware import and mobile day-report import on the SQL Server stand-in: the statements and
' procedure calls as the modules send them (their windows, the save dialog and the Access files do not run here).
Public Class InterfacesSqlTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    ''' <summary>
    ''' The module-level globals the code under test reads are set here. xUnit builds a new instance
    ''' for each test, so every test starts with client 5 and user 7; strActSQLUser is left as it
    ''' stands.
    ''' </summary>
    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        strActServer = Db.Server
        strActDatabase = SqlServerFixture.Database
        strActSQLPassword = ""
        lngActClientID = 5
        lngActUserID = 7
    End Sub

    ''' <summary>
    ''' Opens a new connection with the global SQL user and an empty password; each caller disposes
    ''' it with Using.
    ''' </summary>
    Private Function Verbindung() As SqlClient.SqlConnection
        Return MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, strActSQLUser, "", 5, True)
    End Function

    Private Shared Sub Sql(conn As SqlClient.SqlConnection, text As String, ParamArray werte As Object())
        Using cmd As New SqlClient.SqlCommand(text, conn)
            For i = 0 To werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, werte(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' ModExport.SetExport: Cyneren_queryToText gives the rows as text (header, delimiter, LF), which is written to the
    ' file line by line; Cyneren_wirteQueryToTblSchnittJournal then journals the exported rows.
    <Fact>
    Public Sub Textexport_schreibt_die_Zeilen_der_Abfrage_und_das_Journal()
        Dim strDatei = Path.Combine(Path.GetTempPath(), "ZalneLix_" & Guid.NewGuid.ToString("N") & ".csv")
        Using conn = Verbindung()
            Sql(conn, "CREATE TABLE tblExportTest (ID int, Kennzeichen nvarchar(50), Menge float)")
            Sql(conn, "INSERT INTO tblExportTest VALUES (1, @p0, 2.5), (2, @p1, 4)", "WE-A 1", "WE-B 2")
            Dim dctParameters As New Dictionary(Of String, String)
            ' Replacing @UserID with lngActUserID turns the filter into "WHERE 7 = 7", so all rows
            ' are returned. The doubled-quote replace leaves this query unchanged, since it has
            ' none.
            dctParameters.Add("@stmtQuery", Replace(Replace("SELECT ID, Kennzeichen, Menge FROM tblExportTest WHERE @UserID = 7", "@UserID", lngActUserID), "''", "'"))
            ' The dictionary holds strings, so True is passed as its string form.
            dctParameters.Add("@includeHeader", True)
            dctParameters.Add("@delimiter", ";")
            dctParameters.Add("@textOut", "")
            ' "@textOut" names the output parameter; the returned value of the call is taken as
            ' the whole exported text.
            Dim strReturningText = cyneren.base.SQL.ExecuteStoredProcedure("Cyneren_queryToText", conn, dctParameters, 0, "@textOut")

            ' The text is split on LF and each piece written with WriteLine, so the file holds one
            ' line per piece, UTF-8 without a byte-order mark.
            Dim strAllLineArray() As String = Split(strReturningText, vbLf)
            Using objWriter As New IO.StreamWriter(strDatei, False, New System.Text.UTF8Encoding(False))
                For i = 0 To strAllLineArray.Count - 1
                    objWriter.WriteLine(strAllLineArray(i))
                Next
            End Using
            ' Exactly three lines are expected: the header, then each row joined by ";". Float 2.5
            ' prints as "2.5" and 4 as "4", and a trailing LF in the text would add a fourth,
            ' empty line.
            Assert.Equal({"ID;Kennzeichen;Menge", "1;WE-A 1;2.5", "2;WE-B 2;4"}, File.ReadAllLines(strDatei))

            dctParameters = New Dictionary(Of String, String) From {{"@stmtQuery", "SELECT ID FROM tblExportTest"}}
            cyneren.base.SQL.ExecuteStoredProcedure("Cyneren_wirteQueryToTblSchnittJournal", conn, dctParameters, 0, "")
            ' Two journal rows keyed '1' and '2' show one entry per ID the journal query returned.
            Assert.Equal(2, GetSingleIntFromSQL("SELECT COUNT(*) FROM tblSchnittJournal WHERE SchnittKey IN ('1', '2')", conn))
        End Using
        File.Delete(strDatei)
    End Sub

    ' ModTisoware.Tisoware_Import: after the files are imported, the two procedures turn the coming/leaving times into
    ' time-clock bookings and log the rows (coming/leaving, absence) of unknown persons.
    <Fact>
    Public Sub Tisoware_Prozeduren_buchen_Zeiten_und_warnen()
        Using conn = Verbindung()
            ' T1 is a known person whose transponder TR-77 receives the bookings; X9 (absence
            ' only) and X8 (coming time only) have no person row.
            Sql(conn, "INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name) VALUES ('T1', 5, 2026, 'Tiso')")
            Sql(conn, "INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], Transponder) VALUES ('T1', 5, 2026, 'TR-77')")
            Sql(conn, "INSERT INTO tblSchnittstelle_Tisoware (ClientID, PersNr, Datum, Kommen, Gehen) VALUES (5, 'T1', @p0, @p1, @p2)",
                New Date(2026, 4, 1), New Date(2026, 4, 1, 7, 0, 0), New Date(2026, 4, 1, 15, 30, 0))
            Sql(conn, "INSERT INTO tblSchnittstelle_Tisoware (ClientID, PersNr, Datum, Fehlzeit) VALUES (5, 'X9', @p0, 'Urlaub')", New Date(2026, 4, 2))
            Sql(conn, "INSERT INTO tblSchnittstelle_Tisoware (ClientID, PersNr, Datum, Kommen) VALUES (5, 'X8', @p0, @p0)", New Date(2026, 4, 3, 6, 0, 0))

            ' The booking procedure runs before the absence warning, one command each on the same
            ' connection.
            For Each strProzedur In {"EXECUTE [dbo].[Schnittstelle_Tisoware_PZE]", "EXECUTE [dbo].[Schnittstelle_Tisoware_Fehlz_Warn]"}
                Using MySQLCmd As New SqlClient.SqlCommand(strProzedur, conn)
                    MySQLCmd.ExecuteNonQuery()
                End Using
            Next

            ' STRING_AGG joins T1's booking codes with a space, so "K G" means exactly one coming
            ' and one leaving booking.
            Assert.Equal("K G", GetSingleStringFromSQL("SELECT STRING_AGG(Kennung, ' ') FROM tblPZE_Zeiten WHERE Transponder = 'TR-77'", conn))
            Assert.Contains("X9", GetSingleStringFromSQL("SELECT ErrorInfo FROM tblCynerenErrorLog WHERE SourceProcedure = 'Schnittstelle_Tisoware_Fehlz_Warn'", conn))
            ' The unknown X8's coming-only row is logged by the booking procedure as a warning
            ' that carries the day in day.month.year form.
            Assert.Equal("Warnung: Kommen/Gehen am 03.04.2026 für unbekannte Personalnummer X8", GetSingleStringFromSQL("SELECT ErrorInfo FROM tblCynerenErrorLog WHERE SourceProcedure = 'Schnittstelle_Tisoware_PZE'", conn))
            ' Every row with a coming time, the unknown X8's included, ends up marked processed.
            Assert.Equal(0, GetSingleIntFromSQL("SELECT COUNT(*) FROM tblSchnittstelle_Tisoware WHERE PZEVerarbeitet = 0 AND Kommen IS NOT NULL", conn))
        End Using
    End Sub

    ' ModImportTB.ReadMobileTB (its Access side does not run here): one sheet's SQL Server statements in the order and
    ' form the import sends them, the day report written by TB_Save, the log, the clean-ups (UpdateNachks: a -100
    ' surcharge's hours go to KM) and the next import's step 3, which keeps the saved day report.
    <Fact>
    Public Sub Tagesbericht_Import_bucht_Personal_Zuschlag_Fahrzeug_Material_und_speichert()
        ' The module's type, used below to call its non-public Shared helpers by reflection.
        Dim m = GetType(ModImportTB)
        lngActYear = 2026
        Using ConnSQL = Verbindung()
            ' Master data for one sheet: area 11 (LBID 110, surcharge link 0), person 41/M1 with
            ' travel allowance 3, surcharges 8 (Verarbeitung 0) and 9 (Verarbeitung -100), vehicle
            ' 52 and material Splitt stocked in store 1.
            Sql(ConnSQL, "INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, LBID, LohnzuschlID) VALUES (11, 5, 2026, 'Grünpflege', 110, 0)")
            Sql(ConnSQL, "SET IDENTITY_INSERT [tbl Personaldaten] ON; INSERT INTO [tbl Personaldaten] (PersID, [Pers Nr], ClientID, [Year], Name, Vorname) VALUES (41, 'M1', 5, 2026, 'Mobil', 'Mia'); SET IDENTITY_INSERT [tbl Personaldaten] OFF")
            Sql(ConnSQL, "INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], PersID) VALUES ('M1', 5, 2026, 41)")
            Sql(ConnSQL, "INSERT INTO tblWegegeldPersonal ([Pers Nr], ClientID, WegegeldID) VALUES ('M1', 5, 3)")
            Sql(ConnSQL, "SET IDENTITY_INSERT tblLohnzuschläge ON; INSERT INTO tblLohnzuschläge (LohnzuschlagID, ClientID, [Year], Lohnzuschlag, Verarbeitung) VALUES (8, 5, 2026, 'Nacht', 0), (9, 5, 2026, 'Umlage', -100); SET IDENTITY_INSERT tblLohnzuschläge OFF")
            Sql(ConnSQL, "SET IDENTITY_INSERT [tblFahrzeugeundGeräte] ON; INSERT INTO [tblFahrzeugeundGeräte] (FuGID, ClientID, [Year], Kennzeichen) VALUES (52, 5, 2026, 'WE-TB 5'); SET IDENTITY_INSERT [tblFahrzeugeundGeräte] OFF")
            Sql(ConnSQL, "INSERT INTO tblMaterial (ClientID, Material) VALUES (5, 'Splitt')")
            Sql(ConnSQL, "INSERT INTO tblLagerMaterial (ClientID, LagerID, Material, Bestand) VALUES (5, 1, 'Splitt', 10)")
            ' Ticks make the batch key unique per run, so this run's rows are found by
            ' EinleseVorgang and never mixed with another run's.
            Dim strBatch = "tb_test_" & Now.Ticks
            ' The compact year-month-day form is read by SQL Server independently of the session's
            ' language settings.
            Dim strDatum = "20260302"

            ' 5.3/5.4 the area and the header
            Dim intLBID = GetSingleIntFromSQL("SELECT [LBID] FROM [dbo].[tbl Leistungsbereiche] WHERE [ProbNr]='11' And [Year]=2026 And [ClientID]=5;", ConnSQL)
            Assert.Equal(110, intLBID)
            Dim intKalkID As Integer
            ' The header starts with KalkArtID 99 and TBStatus 3. SCOPE_IDENTITY gives the new
            ' KalkID, converted implicitly to Integer.
            Using cmd = New SqlClient.SqlCommand("INSERT INTO [dbo].[tblKalkulation]([TimeStamp], [LBID], [KalkArtID], [Datum], [ClientID], [UserID], [Year], [QuelleDBObjectID], [InternBemerk], [EinleseVorgang],[TBStatus]) VALUES(CURRENT_TIMESTAMP, @LBID, 99, @Datum, 5, 7, 2026, 107, 'tb1.mdb', @EinleseVorgang, 3); SELECT SCOPE_IDENTITY()", ConnSQL)
                cmd.Parameters.AddWithValue("@LBID", intLBID)
                cmd.Parameters.AddWithValue("@Datum", strDatum)
                cmd.Parameters.AddWithValue("@EinleseVorgang", strBatch)
                intKalkID = cmd.ExecuteScalar
            End Using

            ' 5.5 staff: pause = span less the app's hours, travel allowance, booking, surcharge, clean-up of allocations
            Dim strCalcHours = GetSingleStringFromSQL("SELECT [dbo].[returnDeciStd]('" & strDatum & " 07:00:00','" & strDatum & " 16:00:00') - 8.5", ConnSQL)
            Assert.Equal(0.5, Double.Parse(Replace(strCalcHours, ",", "."), Globalization.CultureInfo.InvariantCulture))
            Dim intWegegeldID = GetSingleIntFromSQL("EXECUTE [dbo].[getWegegeldID] @intPersID = 41, @intClientID = 5, @datDate = '" & strDatum & "', @strProbNr = N'11'", ConnSQL)
            Assert.Equal(3, intWegegeldID)
            ' The first column of the first row returned is the new KalkPersID; the indexing on
            ' IEnumerable is late-bound.
            Dim result As IEnumerable = GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_Pers] @KalkID = " & intKalkID & ", @PersID = 41, @dtVon = '" & strDatum & " 07:00:00', @dtBis = '" & strDatum & " 16:00:00', @Pause = 0.5, @WegegeldID = " & intWegegeldID, ConnSQL)
            Dim intKalkPersID As Integer = result(0).ItemArray(0)
            Assert.NotEqual(0, intKalkPersID)
            Dim result0 As IEnumerable = GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_Pers] @KalkID = " & intKalkID & ", @PersID = 999, @dtVon = '" & strDatum & " 07:00:00', @dtBis = '" & strDatum & " 08:00:00', @Pause = 0.0, @WegegeldID = 0", ConnSQL)
            Assert.Equal(0, CInt(result0(0).ItemArray(0)))          ' unknown person: logged by the import, not booked
            Dim result3 As IEnumerable = GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_Zuschl] @LZ = 8, @Std = 2, @KalkPersID = " & intKalkPersID, ConnSQL)
            Assert.NotEqual(0, CInt(result3(0).ItemArray(0)))
            ' Surcharge 9 is the -100 kind; its 4 hours are expected later in KM rather than as a
            ' surcharge row.
            GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_Zuschl] @LZ = 9, @Std = 4, @KalkPersID = " & intKalkPersID, ConnSQL)
            ' Deletes surcharges whose type equals the area's surcharge link. Area 11 links 0, so
            ' neither 8 nor 9 is removed here.
            ExecuteSQLString("DELETE From [dbo].[tblNachkLohnzuschläge] Where [IDZuschlag] IN(SELECT [tblNachkLohnzuschläge].[IDZuschlag]  From [dbo].[tblKalkPersonal]  INNER JOIN [dbo].[tblKalkulation] ON [tblKalkulation].[KalkID]=[tblKalkPersonal].[KalkID] INNER JOIN [dbo].[tblNachkLohnzuschläge] ON [tblNachkLohnzuschläge].[KalkPersID]=[tblKalkPersonal].[KalkPersID] INNER JOIN [dbo].[tbl Leistungsbereiche] ON [dbo].[tbl Leistungsbereiche].[LohnzuschlID]=[dbo].[tblNachkLohnzuschläge].[Lohnzuschlag] AND [tbl Leistungsbereiche].[LBID]=[tblKalkulation].[LBID] WHERE [tbl Leistungsbereiche].[Year]= 2026 And [tbl Leistungsbereiche].[ClientID] = 5); ", ConnSQL)

            ' 5.6 vehicle and material
            Dim result6 As IEnumerable = GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_FuG] @FUGID = 52, @FremdID = 0, @Std = 3.5, @KalkID = " & intKalkID & ", @RepBeschreibung = N'' ", ConnSQL)
            Assert.NotEqual(0, CInt(result6(0).ItemArray(0)))
            ' The store-material ID is looked up through the view by TBID 1 for client 5, then 1.5
            ' units are booked against it.
            Dim intLagerMatID = GetSingleIntFromSQL("SELECT [LagerMatID] FROM [vw_StammdatenMaterialmitLager] WHERE [TBID] = 1 AND [ClientID] = 5; ", ConnSQL)
            Dim result8 As IEnumerable = GetValuesFromSQL("EXECUTE [dbo].[TB_Insert_Mat] @LagerMatID = " & intLagerMatID & ", @KalkID = " & intKalkID & ", @amount = 1.5 ", ConnSQL)
            Assert.NotEqual(0, CInt(result8(0).ItemArray(0)))

            ' 5.7 save, then the import's clean-ups and its log
            Assert.NotEqual(0, GetSingleIntFromSQL("SELECT TOP (1) [KalkPersID] FROM [dbo].[tblKalkPersonal] WHERE [KalkID] = " & intKalkID & "", ConnSQL))
            ExecuteSQLString("EXECUTE [dbo].[TB_Save] @KalkID = " & intKalkID & "", ConnSQL)
            ' The report rows of this batch get their User cleared, as the import does after
            ' saving.
            ExecuteSQLString("UPDATE [dbo].[tbl Nachkalkulation] Set [User] = NULL WHERE [EinleseVorgang] = '" & strBatch & "'", ConnSQL)
            m.GetMethod("ReadMobileTB_specials", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {strBatch})
            ' The message carries "|Datei: tb1.mdb|" and the batch as its state; the log query
            ' below finds it by both and expects "tb" in ErrorOberflaeche.
            m.GetMethod("WriteDinobErrorLog", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing,
                {2, "7", strBatch, "Fehler [TB_Insert_Pers] - Person 999 nicht gefunden|BlattNr:1|Datei: tb1.mdb|strSQL: -", "ReadMobileTB", "-", "tb"})
            m.GetMethod("UpdateNachks", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {ConnSQL})

            Dim strBericht = "SELECT n.ProbNr, np.Name, np.Std, np.WegegeldID, FORMAT(np.von, 'HH:mm') AS von, z.Lohnzuschlag, np.KM, mt.Material, mt.Menge FROM [tbl Nachkalkulation] n INNER JOIN [tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr] LEFT JOIN tblNachkLohnzuschläge z ON z.ID = np.ID LEFT JOIN [tbl Nachk Material] mt ON mt.[Blatt Nr] = n.[Blatt Nr] WHERE n.KalkID = " & intKalkID
            Dim dt = GetValuesFromSQLDT(strBericht, ConnSQL)
            Assert.Equal(1, dt.Rows.Count)
            ' One row in all: area 11, M1, 8.5 hours (9 less the 0.5 pause), allowance 3, start
            ' 07:00, only surcharge 8 joined, KM 4 from the -100 surcharge, and Splitt 1.5. CStr
            ' uses the current culture on both sides.
            Assert.Equal({"11", "M1", CStr(8.5), "3", "07:00", "8", "4", "Splitt", CStr(1.5)}, dt.Rows(0).ItemArray.Select(Function(o) CStr(o)))
            Assert.Equal("WE-TB 5", GetSingleStringFromSQL("SELECT g.Kennzeichen FROM [tbl Nachk Geräte] g INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr] WHERE n.KalkID = " & intKalkID, ConnSQL))
            ' KalkArtID has moved from 99 to 1 after the save steps.
            Assert.Equal(1, GetSingleIntFromSQL("SELECT KalkArtID FROM tblKalkulation WHERE KalkID = " & intKalkID, ConnSQL))
            Dim result12 As IEnumerable = GetValuesFromSQL("SELECT [ErrorInfo],[DateTimeOfError],[ErrorState],[ErrorOberflaeche] FROM [dbo].[tblCynerenErrorLog] WHERE [ErrorState] = '" & strBatch & "'AND [ErrorInfo] LIKE '%|Datei: tb1.mdb|%' ORDER BY [ErrorLogID]", ConnSQL)
            Assert.Equal("tb", result12(0).ItemArray(3).ToString)

            ' the next import's step 3 clears the earlier runs' rows in the making; the saved day report stays
            Dim strTemp = ""
            ' One TB_Delete call is collected for each client 5 header that has a batch and an
            ' .mdb note, and all run as a single batch.
            For Each dtr As DataRow In GetValuesFromSQLDT("SELECT [KalkID] FROM [dbo].[tblKalkulation] WHERE [EinleseVorgang] IS NOT NULL AND [InternBemerk] LIKE '%.mdb%' AND [ClientID] = 5;", ConnSQL).Rows
                strTemp &= "EXECUTE [dbo].[TB_Delete] @KalkID = " & dtr("KalkID") & ";"
            Next
            ExecuteSQLString(strTemp, ConnSQL)
            Assert.Equal(0, GetSingleIntFromSQL("SELECT COUNT(*) FROM tblKalkulation WHERE KalkID = " & intKalkID, ConnSQL))
            ' The header is gone, yet the report rows, which keep the KalkID value, and the
            ' vehicle row read back unchanged.
            Assert.Equal(dt.Rows(0).ItemArray, GetValuesFromSQLDT(strBericht, ConnSQL).Rows(0).ItemArray)
            Assert.Equal("WE-TB 5", GetSingleStringFromSQL("SELECT g.Kennzeichen FROM [tbl Nachk Geräte] g INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr] WHERE n.KalkID = " & intKalkID, ConnSQL))
        End Using
    End Sub

    ' ReadMobileTB while another user's import holds the client's lock: it stops at the lock check and leaves that lock
    ' (and the other import's clean-ups) alone.
    <Fact>
    Public Sub Tagesbericht_Import_laesst_die_Sperre_eines_anderen_Benutzers_stehen()
        If Not UriParser.IsKnownScheme("pack") Then UriParser.Register(New GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1)
        Dim strBackend = strActBackendPath
        ' The backend path is swapped for a fresh temporary folder holding an empty tb1.mdb under
        ' TB_Update\Transfer\5; the saved path is restored in Finally.
        strActBackendPath = Path.Combine(Path.GetTempPath(), "ZalneLixTB_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Path.Combine(strActBackendPath, "TB_Update", "Transfer", "5"))
        File.WriteAllText(Path.Combine(strActBackendPath, "TB_Update", "Transfer", "5", "tb1.mdb"), "")
        Using ConnSQL = Verbindung()
            ' A lock row in group ReadMobileTB_Sperre for client 5, naming another user and
            ' stamped with the current time.
            Sql(ConnSQL, "INSERT INTO [dbo].[tblFieldValue]([FieldValue], [ClientID], [isDeleted], [FieldIdentity], [secondFieldValue], [Group]) VALUES('Kollege', 5, 0, 0, CAST(CURRENT_TIMESTAMP AS DATETIME), 'ReadMobileTB_Sperre')")
            MainWindow_Global = New MainWindow With {.img_ImportTB = New Anzeige, .TeBloTitle_ImportTB = New Anzeige, .brdLoading = New Anzeige, .PB_Loading = New Anzeige, .PB_Loading_Percent = New Anzeige, .PB_Title = New Anzeige}
            Try
                ' The import returns Nothing, shows the other user's name in the title, and leaves
                ' the lock row as it found it.
                Assert.Null(ReadMobileTB())
                Assert.Equal("Die Daten wurden bereits von Kollege eingelesen", MainWindow_Global.TeBloTitle_ImportTB.Text)
                Assert.Equal("Kollege", GetSingleStringFromSQL("SELECT [FieldValue] FROM [dbo].[tblFieldValue] WHERE [Group]='ReadMobileTB_Sperre' AND [ClientID] = 5", ConnSQL))
            Finally
                ' The clean-up runs even when an assertion fails: it removes the lock, clears the
                ' window, deletes the temporary folder and restores the backend path.
                Sql(ConnSQL, "DELETE FROM [dbo].[tblFieldValue] WHERE [Group]='ReadMobileTB_Sperre'")
                MainWindow_Global = Nothing
                Directory.Delete(strActBackendPath, True)
                strActBackendPath = strBackend
            End Try
        End Using
    End Sub

End Class
