Imports System.Data.OleDb
Imports System.IO
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Globalization

''' <summary>
''' All members share the module-level settings strActBackendPath, lngActClientID, lngActUserID,
''' lngActYear, strActNTUser and the SQL login values. ReadMobileTB is the only public entry point,
''' and every helper below is called from it.
''' </summary>
Module ModImportTB
    ''' <summary>
    ''' Imports every mdb daily report found in the client's transfer folder into the SQL tables and
    ''' archives each file. It returns the batch key of the run. Any exit before the lock is taken
    ''' returns Nothing, because the assignment at the end is never reached on those paths. After an
    ''' error caught by the outer handler, the batch key is still returned.
    ''' </summary>
    Public Function ReadMobileTB() As String
        ' The path is per client and relies on strActBackendPath ending with a backslash.
        Dim strSourcePath As String = strActBackendPath & "TB_Update\Transfer\" & lngActClientID & "\"

        ' The folder is passed as the second argument with an empty first argument. The per-file
        ' check further down passes the arguments the other way round.
        If Functions.FileExistsWithTimeOut("", strSourcePath, 5000) = False Then
            ' Kein Zugriff auf Remote-Pfad
            MainWindow_Global.img_ImportTB.Source = New Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/error_red_64px.png"))
            ' No connection or lock exists yet, so this exit leaves nothing behind in the
            ' database.
            MainWindow_Global.TeBloTitle_ImportTB.Text = "Das Verzeichnis (" & strSourcePath & ") konnte nicht gefunden werden"
            Exit Function
        End If

        ' Definition der Zielpfade
        Dim strArchivePath As String = strActBackendPath & "TB_Update\Archive\" & lngActClientID & "\"
        ' Only the client-level root is built here. The year and month subfolders are added in
        ' step 6, based on each file's last write time.
        Dim strErrorArchivePath As String = strActBackendPath & "TB_Update\ErrorArchive\" & lngActClientID & "\"

        ' Name der bearbeitenden Datei
        Dim strSourceF As String

        'Abrufen aller Dateinamen im Verzeichnis
        Dim DirInfo As New DirectoryInfo(strSourcePath)
        ' This listing is taken once. It feeds both the count check below and the main loop, so a
        ' file dropped into the folder after this point waits for the next run.
        Dim SourceFiles() As FileInfo = DirInfo.GetFiles
        Dim f As FileInfo
        'Erzeuge Liste, in die alle zutreffenden mdbs übertragen werden.
        Dim objListOfFiles As New List(Of String)

        For Each f In SourceFiles
            ' Contains is an ordinal, case-sensitive substring test. "A.mdb" and "A.mdb.bak" both
            ' pass, and "A.MDB" does not. The list is used only to decide whether there is
            ' anything to import.
            If f.Name.Contains(".mdb") Then objListOfFiles.Add(f.Name)
        Next
        ' No lock has been taken yet, so leaving here needs no cleanup.
        If objListOfFiles.Count = 0 Then
            ' An empty folder is reported with the green icon, the same as a successful import.
            MainWindow_Global.img_ImportTB.Source = New Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/check_green_64px.png"))
            MainWindow_Global.TeBloTitle_ImportTB.Text = "Keine Daten zum Einlesen vorhanden"
            Exit Function
        End If

        ' This counter advances once per entry of SourceFiles and only drives the progress
        ' display.
        Dim intCounterCurrentFile As Long = 0

        ' #####################################################################
        ' 1. Erzeugung der Verbindung
        ' #####################################################################
        Dim ConnSQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
        ' strBatch stays Nothing until this run holds the lock. The Finally block uses that to
        ' decide whether to run the specials and release the lock.
        Dim strBatch As String

        ' Every path out of this block, including the Exit Function at the lock check, passes
        ' through the Finally block below.
        Try
            ConnSQL.Open()

            ' #################################################################
            ' 2. Sperrtabelle
            ' #################################################################
            Dim strErrSelect As String

            ' A lock older than 15 minutes is deleted in the same batch, before it is read. So a
            ' lock left behind by a run that never reached step 8 blocks other users for at most
            ' 15 minutes.
            strErrSelect = "DELETE FROM dbo.tblFieldValue "
            ' This check covers only the client from lngActClientID, so imports of different
            ' clients do not block each other.
            strErrSelect &= " WHERE [tblFieldValue].[Group] = 'ReadMobileTB_Sperre' AND tblFieldValue.ClientID = " & lngActClientID
            ' Because the test is strictly greater than 15, a lock written 15 minutes ago still
            ' blocks. At 16 minutes it is removed before the SELECT runs.
            strErrSelect &= " AND  DATEDIFF(Minute,CAST(tblFieldValue.secondFieldValue AS DATETIME),CAST(CURRENT_TIMESTAMP AS DATETIME))>15;"
            strErrSelect &= "SELECT [FieldValue] FROM [dbo].[tblFieldValue] "
            strErrSelect &= "WHERE [Group]='ReadMobileTB_Sperre' AND [ClientID] = " & lngActClientID
            ' The DELETE and the SELECT are sent as one batch. The value read back is the NT user
            ' stored in FieldValue by whichever run holds the lock. An empty string is taken as no
            ' lock.
            Dim strCheckUser As String = SQL.GetSingleStringFromSQL(strErrSelect, ConnSQL)
            ' The read and the insert are two separate round trips on the same connection.
            If strCheckUser <> "" Then
                MainWindow_Global.img_ImportTB.Source = New Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/check_green_64px.png"))
                ' Leaving here goes through Finally with strBatch still Nothing. The connection is
                ' closed, and the other user's lock row stays in place.
                MainWindow_Global.TeBloTitle_ImportTB.Text = "Die Daten wurden bereits von " & strCheckUser & " eingelesen"
                Exit Function
            Else
                ' FieldValue holds the user shown to others at the check above. secondFieldValue
                ' holds the timestamp that the 15-minute expiry compares against.
                strErrSelect = "INSERT INTO [dbo].[tblFieldValue]([FieldValue], [ClientID], [isDeleted], [FieldIdentity], [secondFieldValue], [Group])"
                ' The NT user name is embedded as text, so its quotes are doubled.
                strErrSelect &= "VALUES('" & Replace(strActNTUser, "'", "''") & "', " & lngActClientID & ", 0, 0, CAST(CURRENT_TIMESTAMP AS DATETIME), 'ReadMobileTB_Sperre');"
                ' From this statement on, the lock belongs to this run and is removed in step 8.
                SQL.ExecuteSQLString(strErrSelect, ConnSQL)
            End If

            ' The batch key is the NT user plus the start time. It tags every inserted row and log
            ' entry of this run and is used in step 6 and in ReadMobileTB_specials.
            strBatch = strActNTUser & "_" & Functions.FormatDateToSQLDateTime(Now)
            Dim strSQL As String

            ' #################################################################
            ' 3. Vorherige Importe über diesen Client löschen
            ' #################################################################
            strSQL = "SELECT [KalkID]"
            ' These conditions match what step 5.4 writes: the batch key in EinleseVorgang and the
            ' mdb file name in InternBemerk. Rows of this client still matching from any earlier
            ' run are therefore removed before the new import starts.
            strSQL &= " FROM [dbo].[tblKalkulation]"
            strSQL &= " WHERE [EinleseVorgang] IS NOT NULL"
            strSQL &= " AND [InternBemerk] LIKE '%.mdb%'"

            strSQL &= " AND [ClientID] = " & lngActClientID & ";"

            ' A Nothing result skips the deletion entirely.
            Dim DT As DataTable = SQL.GetValuesFromSQLDT(strSQL, ConnSQL)

            Dim strTemp As String = ""

            If IsNothing(DT) = False Then
                For Each dtr As DataRow In DT.Rows
                    ' All deletions are collected into a single text and sent in one call. For
                    ' KalkIDs 5 and 8 this gives "EXECUTE [dbo].[TB_Delete] @KalkID = 5;EXECUTE
                    ' [dbo].[TB_Delete] @KalkID = 8;".
                    strTemp &= "EXECUTE [dbo].[TB_Delete] @KalkID = " & dtr("KalkID") & ";"
                Next
                ' The whole batch runs on the shared connection before any new row is inserted.
                SQL.ExecuteSQLString(strTemp, ConnSQL)
            End If

            ' #################################################################
            ' 4. Einlesen der einzelnen TBs
            ' #################################################################
            For Each f In SourceFiles
                ' The counter also counts files that are not mdb, so progress runs against
                ' SourceFiles.Length.
                intCounterCurrentFile += 1
                ' For a folder holding a.mdb and notes.txt, the display shows 1 of 2 and then 2 of
                ' 2, even though only one file is imported.
                RefreshBorder(True, intCounterCurrentFile, SourceFiles.Length, "Daten werden eingelesen...")

                ' This is the same substring test as the filter above, so exactly the files
                ' counted there are read here.
                If Not f.Name.Contains(".mdb") Then Continue For
                Dim strSourceFile As String = f.Name

                ' strSourceF and strSourceFile are declared outside the inner Try. The Finally
                ' block below reuses them to find the log entries and to move this file.
                strSourceF = strSourcePath & strSourceFile

                ' Each file has its own error handling. An exception anywhere in reading one file
                ' is logged with number 10 and the loop goes on with the next file. The Finally
                ' block archives the file in either case.
                Try
                    ' If this check fails, nothing is read. The Finally block still queries the
                    ' log and tries to move the file.
                    If Functions.FileExistsWithTimeOut(strSourceF, "", 5000) Then
                        ' These values are per file. intLBID keeps the last sheet's
                        ' Leistungsbereich, which the vehicle branch reads for older files.
                        Dim intBlattNr As Integer = 0
                        Dim intLBID As Integer = 0
                        Dim intKalkID As Integer = 0
                        Dim intNachkID As Integer = 0
                        Dim strDatum As String = ""
                        Dim strCalcHours As String
                        Dim strErrorInsertPers As String

                        ' Verbindung zur mdb mittels OleDB
                        Using Conn_OLEDB As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strSourceF & ";Jet OLEDB:Database Password=<MDB_PASSWORD>;")
                            Conn_OLEDB.Open()

                            ' #################################################################
                            ' 5.2 Auslesen der Kopfdaten
                            ' #################################################################
                            strSQL = "SELECT BlattNr,Datum,AuftragsErinnID,NKAbschnittID,ProbNr,Leistung,Beschreibung,ErstelltVon,NTUser "
                            strSQL &= "FROM tblNachkalkulation_TB"

                            ' This reader stays open while the personnel and equipment commands
                            ' run on the same Access connection inside its loop.
                            Using Comm_OLEDB As New OleDbCommand(strSQL, Conn_OLEDB)
                                Using Reader_OLEDB As OleDbDataReader = Comm_OLEDB.ExecuteReader

                                    ' A file with no header rows skips straight to step 5.7.
                                    If Reader_OLEDB.HasRows Then
                                        Dim intAuftrErinnID As Int32

                                        ' Each header row is one report sheet identified by
                                        ' BlattNr. Each sheet yields at most one tblKalkulation
                                        ' row.
                                        While Reader_OLEDB.Read
                                            ' Initialisierung
                                            intKalkID = 0
                                            ' The value is converted implicitly. A DBNull BlattNr
                                            ' throws and ends the whole file through the per-file
                                            ' handler.
                                            intBlattNr = Reader_OLEDB.GetValue(0)
                                            ' strDatum is the date part reused for every personnel
                                            ' time of this sheet and for the Datum parameter.
                                            strDatum = Functions.FormatDateToSQLDate(Reader_OLEDB.GetValue(1))

                                            ' #################################################################
                                            ' 5.3 Suche LBID
                                            ' #################################################################
                                            strSQL = "SELECT [LBID] "
                                            ' The lookup uses the session year lngActYear, not the
                                            ' year of the sheet's date. A sheet from another year
                                            ' therefore matches only if that ProbNr also exists
                                            ' for the session year.
                                            strSQL &= "FROM [dbo].[tbl Leistungsbereiche] "
                                            ' ProbNr is embedded as text, so its quotes are
                                            ' doubled. For example, 12'A becomes '12''A'.
                                            strSQL &= "WHERE [ProbNr]='" & Replace(Reader_OLEDB.GetValue(4).ToString, "'", "''") & "' "
                                            strSQL &= "And [Year]=" & lngActYear & " And [ClientID]=" & lngActClientID & ";"

                                            ' A result of 0 is taken as "no Leistungsbereich for
                                            ' this ProbNr, year and client".
                                            intLBID = SQL.GetSingleIntFromSQL(strSQL, ConnSQL)

                                            ' When no LBID is found, the branch below only
                                            ' prefixes the SQL text, and the KalkID check then
                                            ' skips the sheet.
                                            If intLBID <> 0 Then
                                                ' #################################################################
                                                ' 5.4 Eintragen Kopfdaten (INSERT)
                                                ' #################################################################

                                                intAuftrErinnID = IIf(IsDBNull(Reader_OLEDB.GetValue(2)), 0, Reader_OLEDB.GetValue(2))

                                                ' Prüfung ob AuftrErinnID bekannt ist
                                                If intAuftrErinnID <> Nothing Then

                                                    ' The query returns the ID itself when it exists. A
                                                    ' result of 0 means the order is unknown.
                                                    Dim intCheck As Integer = SQL.GetSingleIntFromSQL("SELECT [AuftragsErinnID] FROM [dbo].[tblAuftragserinnerung] WHERE [AuftragsErinnID] = " & intAuftrErinnID, ConnSQL)

                                                    ' As above, Nothing here stands for 0.
                                                    If intCheck = Nothing Then
                                                        ' The sheet is still imported, only without an
                                                        ' order. This message has no "|Datei: " fragment, so
                                                        ' step 6 does not count it against the file. It is
                                                        ' logged with the LBID query text, because strSQL
                                                        ' still holds that query.
                                                        WriteDinobErrorLog(1, lngActUserID, strBatch, "Warnung: Der Auftrag wurde nicht in den Tagesbericht (" & Reader_OLEDB.GetValue(1) & " - BlattNr: " & intBlattNr & ") übernommen. Die Auftragsnummer " & intAuftrErinnID & " konnte in DINOB nicht gefunden werden.|| ", "ReadMobileTB", Replace(strSQL, "'", "''"))
                                                        ' Setting 0 makes the insert below pass DBNull for
                                                        ' AuftrErinnID.
                                                        intAuftrErinnID = Nothing
                                                    End If
                                                End If

                                                ' The fixed values KalkArtID 99 and QuelleDBObjectID
                                                ' 107, together with UserID, are what step 5.7 later
                                                ' uses to find the rows created here. InternBemerk
                                                ' and EinleseVorgang are what step 3 uses in the
                                                ' next run.
                                                strSQL = "INSERT INTO " _
                                                    & "[dbo].[tblKalkulation]([TimeStamp], [BestPflID], [LBID], [Bemerk], [KalkArtID], [VerwKostID], [KalkStatus], [AuftrErinnID], [VerantwID], [VerwSachkID], [Datum], [VerwKTRID], [NKAbschnittID], [ClientID], [Leistung], [UserID], [Year], [QuelleDBObjectID], [InternBemerk], [EinleseVorgang],[TBStatus]) " _
                                                    & "VALUES(CURRENT_TIMESTAMP, @BestPflID, @LBID, @Bemerk, @KalkArtID, @VerwKostID, @KalkStatus, @AuftrErinnID, @VerantwID, @VerwSachkID, @Datum, @VerwKTRID, @NKAbschnittID, @ClientID, @Leistung, @UserID, @Year, @QuelleDBObjectID, @InternBemerk, @EinleseVorgang, @TBStatus); SELECT SCOPE_IDENTITY()"

                                                ' Despite its name, Conn_SQL is a command on the
                                                ' shared connection ConnSQL.
                                                Using Conn_SQL = New SqlCommand(strSQL, ConnSQL)
                                                    Conn_SQL.Parameters.AddWithValue("@BestPflID", 0)
                                                    Conn_SQL.Parameters.AddWithValue("@LBID", intLBID)
                                                    ' Beschreibung from the mdb is stored as Bemerk,
                                                    ' with DBNull passed through unchanged.
                                                    Conn_SQL.Parameters.AddWithValue("@Bemerk", If(IsDBNull(Reader_OLEDB.GetValue(6)), DBNull.Value, Reader_OLEDB.GetValue(6)))
                                                    Conn_SQL.Parameters.AddWithValue("@KalkArtID", 99)
                                                    Conn_SQL.Parameters.AddWithValue("@VerwKostID", 0)
                                                    Conn_SQL.Parameters.AddWithValue("@KalkStatus", 0)
                                                    ' An order that was missing or not found is stored
                                                    ' as NULL rather than 0.
                                                    Conn_SQL.Parameters.AddWithValue("@AuftrErinnID", If(intAuftrErinnID = 0, DBNull.Value, intAuftrErinnID))
                                                    ' VerantwID takes ErstelltVon from the mdb.
                                                    ' GetErrorText joins on this value to show the
                                                    ' responsible person's name.
                                                    Conn_SQL.Parameters.AddWithValue("@VerantwID", Reader_OLEDB.GetValue(7))
                                                    Conn_SQL.Parameters.AddWithValue("@VerwSachkID", 0)
                                                    ' The date is passed as text, so SQL Server converts
                                                    ' it to the column type.
                                                    Conn_SQL.Parameters.AddWithValue("@Datum", strDatum)
                                                    Conn_SQL.Parameters.AddWithValue("@VerwKTRID", 0)
                                                    ' NKAbschnittID is passed as read. GetErrorText and
                                                    ' the error text of step 5.5.1 look up the section
                                                    ' name with it.
                                                    Conn_SQL.Parameters.AddWithValue("@NKAbschnittID", Reader_OLEDB.GetValue(3))
                                                    Conn_SQL.Parameters.AddWithValue("@ClientID", lngActClientID)
                                                    ' A missing Leistung is stored as 0, not NULL.
                                                    Conn_SQL.Parameters.AddWithValue("@Leistung", If(IsDBNull(Reader_OLEDB.GetValue(5)), 0, Reader_OLEDB.GetValue(5)))
                                                    Conn_SQL.Parameters.AddWithValue("@UserID", lngActUserID)
                                                    Conn_SQL.Parameters.AddWithValue("@Year", lngActYear)
                                                    Conn_SQL.Parameters.AddWithValue("@QuelleDBObjectID", 107)
                                                    ' Storing the file name here makes the row match the
                                                    ' "%.mdb%" filter of step 3 in later runs.
                                                    Conn_SQL.Parameters.AddWithValue("@InternBemerk", strSourceFile)
                                                    Conn_SQL.Parameters.AddWithValue("@EinleseVorgang", strBatch)
                                                    Conn_SQL.Parameters.AddWithValue("@TBStatus", 3)

                                                    ' SCOPE_IDENTITY returns the new KalkID of this
                                                    ' insert. Its decimal result is converted to
                                                    ' Integer.
                                                    intKalkID = Conn_SQL.ExecuteScalar
                                                End Using
                                            Else
                                                ' The prefix shows up in the log entry below. A log
                                                ' text then starts "Keine LBID gefunden | SELECT
                                                ' [LBID] ...".
                                                strSQL = "Keine LBID gefunden | " & strSQL
                                            End If

                                            ' KalkID 0 means either no LBID was found or the
                                            ' insert returned nothing. The whole sheet is then
                                            ' skipped, including personnel, vehicles and
                                            ' materials.
                                            If intKalkID = 0 Then
                                                WriteDinobErrorLog(1, lngActUserID, strBatch, "Fehler INSERT [tblKalkulation]|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"))
                                                ' This continues the header loop, so the next sheet
                                                ' is processed.
                                                Continue While
                                            End If

                                            ' #################################################################
                                            ' 5.5 Auslesen und Eintragen Nachk-Personal
                                            ' #################################################################
                                            strSQL = "Select NachkID,BlattNr,Personal_ID,Personal_Von,Personal_Bis,Personal_Std from tblNachkALL_TB where BlattNr=" & intBlattNr & " AND Personal_ID IS NOT NULL"

                                            ' Only rows with a Personal_ID are personnel. The
                                            ' reader columns are 0 NachkID, 1 BlattNr, 2
                                            ' Personal_ID, 3 Personal_Von, 4 Personal_Bis, 5
                                            ' Personal_Std.
                                            Using objNKPersCommand As New OleDbCommand(strSQL, Conn_OLEDB)
                                                Using Reader_OLEDB2 As OleDbDataReader = objNKPersCommand.ExecuteReader
                                                    ' A sheet without personnel rows still reaches the
                                                    ' personnel check of step 5.6, which logs it with
                                                    ' number 7 and skips it.
                                                    If Reader_OLEDB2.HasRows Then
                                                        Dim strPause As String
                                                        Dim intKalkPersID As Integer

                                                        ' Every pass of this loop books one person with that
                                                        ' person's surcharges.
                                                        While Reader_OLEDB2.Read
                                                            ' #################################################################
                                                            ' 5.5.1 Übertragung des Personals
                                                            ' #################################################################
                                                            intNachkID = Reader_OLEDB2.GetValue(0)

                                                            ' Berechnung der Arbeitszeit (Reader_OLEDB2)
                                                            strSQL = "SELECT [dbo].[returnDeciStd]('" & strDatum & " " & Format(Reader_OLEDB2.GetValue(3), "HH:mm:ss") & "','" _
                                                                & strDatum & " " & Format(Reader_OLEDB2.GetValue(4), "HH:mm:ss") & "') - " _
                                                                & SqlDecimalLiteral(Reader_OLEDB2.GetValue(5))

                                                            ' The from and to times are the sheet date plus the
                                                            ' time of day. Personal_Std is subtracted from what
                                                            ' returnDeciStd gives for that span, and the
                                                            ' difference is passed on as @Pause. If the function
                                                            ' yields 8.5 and Personal_Std is 8, the pause is
                                                            ' 0.5.
                                                            strCalcHours = SQL.GetSingleStringFromSQL(strSQL, ConnSQL)

                                                            ' The result goes into the SQL text as a numeric
                                                            ' literal, so a German decimal comma is turned into
                                                            ' a point, e.g. "0,5" becomes "0.5". An empty result
                                                            ' becomes "0.0".
                                                            If String.IsNullOrEmpty(strCalcHours) Then strCalcHours = "0.0" Else strCalcHours = Replace(strCalcHours, ",", ".")

                                                            ' #################################################################
                                                            ' 5.5.1.1 --Lesen oder Schreiben der Pausendaten--
                                                            ' #################################################################
                                                            strSQL = "EXECUTE [dbo].[getWegegeldID] @intPersID = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(2)) & ","
                                                            ' getWegegeldID receives person, client, sheet date
                                                            ' and ProbNr. Its integer result is passed to
                                                            ' TB_Insert_Pers without a check.
                                                            strSQL &= " @intClientID = " & lngActClientID & ","
                                                            ' This formats the same header date column that
                                                            ' strDatum came from.
                                                            strSQL &= " @datDate = '" & Functions.FormatDateToSQLDate(Reader_OLEDB.GetValue(1)) & "',"
                                                            ' ProbNr is sent as a Unicode literal, with quotes
                                                            ' doubled as in the LBID lookup.
                                                            strSQL &= " @strProbNr = N'" & Replace(Reader_OLEDB.GetValue(4).ToString, "'", "''") & "'"

                                                            ' An empty result becomes 0 and is passed on as
                                                            ' @WegegeldID = 0.
                                                            Dim intWegegeldID As Integer = SQL.GetSingleIntFromSQL(strSQL, ConnSQL)

                                                            ' #################################################################
                                                            ' 5.4.2.1 Zuordnung der Personen
                                                            ' #################################################################
                                                            strSQL = "EXECUTE [dbo].[TB_Insert_Pers] @KalkID = " & intKalkID & ", "
                                                            ' The query's Personal_ID IS NOT NULL filter keeps
                                                            ' SqlIntegerLiteral from returning an empty string
                                                            ' here.
                                                            strSQL &= "@PersID = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(2)) & ", "
                                                            strSQL &= "@dtVon = '" & strDatum & " " & Format(Reader_OLEDB2.GetValue(3), "HH:mm:ss") & "', "
                                                            strSQL &= "@dtBis = '" & strDatum & " " & Format(Reader_OLEDB2.GetValue(4), "HH:mm:ss") & "', "
                                                            ' strCalcHours is inserted without quotes, which is
                                                            ' why it was normalized to a point decimal above.
                                                            strSQL &= "@Pause = " & strCalcHours & ", "
                                                            strSQL &= "@WegegeldID = " & intWegegeldID

                                                            ' The result is used as an indexable list of rows
                                                            ' through late binding. result(0).ItemArray gives
                                                            ' the first row's columns.
                                                            Dim result As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                                                            ' Column 0 of the procedure result is the new
                                                            ' KalkPersID and column 1 is its message. A missing
                                                            ' result, DBNull or 0 is treated as failure. The
                                                            ' person is logged with name, section, order and
                                                            ' times, and its surcharges are skipped.
                                                            If result Is Nothing OrElse IsDBNull(result(0).ItemArray(0)) OrElse result(0).ItemArray(0) = 0 Then

                                                                ' A person can have a row per year, so the most
                                                                ' recent year's name is taken.
                                                                strSQL = "SELECT TOP(1) [NameVorname] FROM [dbo].[vw_Personaldaten] "
                                                                strSQL &= "WHERE [PersID] = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(2)) & " ORDER BY [Year] DESC"
                                                                ' The text built here reads "date | name | ProbNr |
                                                                ' section | order | from | to". It is stored as the
                                                                ' GUI text of the log entry.
                                                                strErrorInsertPers = strDatum & " | " & SQL.GetSingleStringFromSQL(strSQL, ConnSQL) & " | "
                                                                strSQL = "SELECT TOP (1)[Abschnitt] FROM [dbo].[tbl NK Abschnitte] WHERE [NKAbschnittID] = " & SqlIntegerLiteral(Reader_OLEDB.GetValue(3)) & ""
                                                                strErrorInsertPers &= Reader_OLEDB.GetValue(4) & " | " & SQL.GetSingleStringFromSQL(strSQL, ConnSQL)
                                                                ' The raw mdb order number is used here, not the
                                                                ' checked intAuftrErinnID, and DBNull shows as "-".
                                                                strErrorInsertPers &= " | " & IIf(IsDBNull(Reader_OLEDB.GetValue(2)), "-", Reader_OLEDB.GetValue(2))
                                                                strErrorInsertPers &= " | " & Format(Reader_OLEDB2.GetValue(3), "HH:mm:ss")
                                                                strErrorInsertPers &= " | " & Format(Reader_OLEDB2.GetValue(4), "HH:mm:ss")
                                                                ' This is logged with number 2. When the procedure
                                                                ' returned a row, its column 1 message is put in
                                                                ' front of the BlattNr fragment.
                                                                WriteDinobErrorLog(2, lngActUserID, strBatch, "Fehler [TB_Insert_Pers] - " & If(result Is Nothing, "", result(0).ItemArray(1)) & "|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"), strErrorInsertPers)
                                                                ' This continues the personnel loop, not the header
                                                                ' loop. Only this person and its surcharges are
                                                                ' skipped, and the sheet goes on with the next
                                                                ' person.
                                                                Continue While
                                                            End If

                                                            ' The new KalkPersID is the parent key passed to
                                                            ' every surcharge of this person.
                                                            intKalkPersID = result(0).ItemArray(0)

                                                            ' #################################################################
                                                            ' 5.5.2 Übertragung der Zuschläge
                                                            ' #################################################################

                                                            strSQL = "SELECT LohnzuschlagID, Std FROM tblNachkLohnzuschläge_TB "
                                                            ' Surcharges belong to a personnel row through
                                                            ' BlattNr and NachkID. Rows with zero or negative
                                                            ' hours are not read.
                                                            strSQL &= "WHERE BlattNr = " & intBlattNr & " AND NachkID = " & intNachkID & " AND Std >0"

                                                            ' The reader runs on the Access connection while the
                                                            ' personnel reader is still open.
                                                            Using objLZCommand As New OleDbCommand(strSQL, Conn_OLEDB)
                                                                Using Reader_OLEDB3 As OleDbDataReader = objLZCommand.ExecuteReader
                                                                    If Reader_OLEDB3.HasRows Then
                                                                        While Reader_OLEDB3.Read
                                                                            ' Each surcharge row is inserted on its own with the
                                                                            ' surcharge ID, its hours and the KalkPersID.
                                                                            strSQL = "EXECUTE [dbo].[TB_Insert_Zuschl] "
                                                                            strSQL &= "@LZ = " & SqlIntegerLiteral(Reader_OLEDB3.GetValue(0)) & ", "
                                                                            ' A DBNull Std never reaches this call, because Std
                                                                            ' > 0 is false for NULL in the query.
                                                                            strSQL &= "@Std = " & SqlDecimalLiteral(Reader_OLEDB3.GetValue(1)) & ", "
                                                                            strSQL &= "@KalkPersID = " & intKalkPersID

                                                                            ' The result is read the same way as TB_Insert_Pers:
                                                                            ' column 0 is an ID and column 1 is a message.
                                                                            Dim resultZuschl As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                                                                            ' A failed surcharge is logged with number 3 plus
                                                                            ' the sheet's header text, and the remaining
                                                                            ' surcharges and the sheet go on.
                                                                            If resultZuschl Is Nothing OrElse resultZuschl(0).ItemArray(0) = 0 Then
                                                                                WriteDinobErrorLog(3, lngActUserID, strBatch, "Fehler [TB_Insert_Zuschl] - " & If(resultZuschl Is Nothing, "", resultZuschl(0).ItemArray(1)) & "|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"), GetErrorText(intKalkID, ConnSQL))
                                                                            End If

                                                                        End While
                                                                    End If
                                                                End Using
                                                            End Using

                                                            ' #################################################################
                                                            ' 5.5.2.1 Löschen der Lohnzuschläge bei Verarbeitung -100 (Umlagen)
                                                            ' #################################################################
                                                            strSQL = "DELETE From [dbo].[tblNachkLohnzuschläge]"
                                                            ' The subquery selects surcharges whose Lohnzuschlag
                                                            ' equals the LohnzuschlID of the Leistungsbereich of
                                                            ' their calculation row. It is limited only by year
                                                            ' and client, not by this KalkID, so rows of other
                                                            ' sheets are removed as well.
                                                            strSQL &= " Where [IDZuschlag] IN(SELECT [tblNachkLohnzuschläge].[IDZuschlag] "
                                                            strSQL &= " From [dbo].[tblKalkPersonal] "
                                                            strSQL &= " INNER JOIN [dbo].[tblKalkulation] ON [tblKalkulation].[KalkID]=[tblKalkPersonal].[KalkID]"
                                                            strSQL &= " INNER JOIN [dbo].[tblNachkLohnzuschläge] ON [tblNachkLohnzuschläge].[KalkPersID]=[tblKalkPersonal].[KalkPersID]"
                                                            ' The join on both LohnzuschlID and LBID ties each
                                                            ' surcharge to its own calculation row's
                                                            ' Leistungsbereich.
                                                            strSQL &= " INNER JOIN [dbo].[tbl Leistungsbereiche] ON [dbo].[tbl Leistungsbereiche].[LohnzuschlID]=[dbo].[tblNachkLohnzuschläge].[Lohnzuschlag] AND [tbl Leistungsbereiche].[LBID]=[tblKalkulation].[LBID]"
                                                            strSQL &= " WHERE [tbl Leistungsbereiche].[Year]= " & lngActYear & " And [tbl Leistungsbereiche].[ClientID] = " & lngActClientID & "); "
                                                            ' This runs once per booked person. Later runs find
                                                            ' only surcharges added since the previous run.
                                                            SQL.ExecuteSQLString(strSQL, ConnSQL)

                                                        End While
                                                    End If
                                                End Using
                                            End Using

                                            ' #################################################################
                                            ' 5.6 Auslesen und Eintragen der Materialien und Maschinen
                                            ' #################################################################
                                            ' Sicherstellen, dass Personal geschrieben und gespeichert wurde.
                                            strSQL = "SELECT TOP (1) [KalkPersID] FROM [dbo].[tblKalkPersonal] WHERE [KalkID] = " & intKalkID & ""
                                            ' This query reads the database after the personnel
                                            ' loop, so it sees only persons that TB_Insert_Pers
                                            ' actually stored for this KalkID.
                                            Dim intCheck2 As Integer = SQL.GetSingleIntFromSQL(strSQL, ConnSQL)

                                            ' For an Integer result, Nothing means 0, so this
                                            ' branch runs when no personnel row exists.
                                            If intCheck2 = Nothing Then
                                                ' The row is logged with number 7 even when the
                                                ' sheet has no vehicle or material rows at all. The
                                                ' calculation row stays and is deleted in step 5.7.
                                                WriteDinobErrorLog(7, lngActUserID, strBatch, "Fehler. In diesem Bericht wurden keine Personen, jedoch Fahrzeuge oder Materialien verbucht. Datensatz wird übersprungen.|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL:-", "ReadMobileTB", Replace(strSQL, "'", "''"), GetErrorText(intKalkID, ConnSQL))
                                                ' The personnel reader is already closed here, so
                                                ' this continues the header loop with the next
                                                ' sheet.
                                                Continue While
                                            End If

                                            ' Maschinen
                                            ' Sortierung nach Kfz_Repariert
                                            'Behebung von Problem, das bei der Übertragung von alten TBs (Vor 2021) entsteht, die den Grund aufzeichnet.
                                            'SQL-Select wird folgend aus zwei Schritten aufgebaut. Nur der 2. Schritt ohne RepBeschreibung.

                                            Dim boolQuelleVonLVTB As Boolean = False

                                            ' Nachfrage zur Ermittlung der Korrektheit der DB-Struktur. Bei älteren OleDB-Instanzen kann die Abfrage auf Kfz_Repariert einen Fehler auslösen.
                                            strSQL = "Select NachkID,BlattNr,Kfz_FuGID,KfZ_Std,Fremd_FuGID,Fremd_Std,Material_TBID,Material_Menge,Kfz_Repariert,Kfz_Reparaturbeschreibung "
                                            ' The reader columns are 0 NachkID, 1 BlattNr, 2
                                            ' Kfz_FuGID, 3 KfZ_Std, 4 Fremd_FuGID, 5 Fremd_Std, 6
                                            ' Material_TBID, 7 Material_Menge, 8 Kfz_Repariert and
                                            ' 9 Kfz_Reparaturbeschreibung. The fallback query
                                            ' keeps positions 0 to 7 unchanged.
                                            strSQL &= "from tblNachkALL_TB where BlattNr=" & intBlattNr & " AND Personal_ID IS NULL Order by Kfz_Repariert asc"
                                            ' This is only a probe. The reader is opened and
                                            ' closed at once, and any exception at all selects the
                                            ' reduced query, not only a missing column.
                                            Try
                                                Using objNKFugFremdMatCommand As New OleDbCommand(strSQL, Conn_OLEDB)
                                                    Using Reader_OLEDB2 As OleDbDataReader = objNKFugFremdMatCommand.ExecuteReader

                                                    End Using
                                                End Using
                                            Catch ex As Exception
                                                ' This flag chooses how @RepBeschreibung is built in
                                                ' the vehicle branch.
                                                boolQuelleVonLVTB = True
                                                strSQL = "Select NachkID,BlattNr,Kfz_FuGID,KfZ_Std,Fremd_FuGID,Fremd_Std,Material_TBID,Material_Menge "
                                                ' The reduced query has no ORDER BY, so rows come
                                                ' back in the Access default order.
                                                strSQL &= "from tblNachkALL_TB where BlattNr=" & intBlattNr & " AND Personal_ID IS NULL"
                                            End Try

                                            ' The query chosen above is run again, this time for
                                            ' real.
                                            Using objNKFugFremdMatCommand As New OleDbCommand(strSQL, Conn_OLEDB)
                                                Using Reader_OLEDB2 As OleDbDataReader = objNKFugFremdMatCommand.ExecuteReader
                                                    ' A sheet with personnel but no other rows ends here
                                                    ' with nothing more to book.
                                                    If Reader_OLEDB2.HasRows Then
                                                        ' A row with none of columns 2, 4 and 6 set is
                                                        ' passed over without a log entry.
                                                        While Reader_OLEDB2.Read
                                                            ' Each row is booked as exactly one kind: vehicle if
                                                            ' Kfz_FuGID is set, otherwise external equipment,
                                                            ' otherwise material. The Continue While statements
                                                            ' keep a row from being booked twice.
                                                            If Not IsDBNull(Reader_OLEDB2.GetValue(2)) Then
                                                                ' The statement is built up in pieces. The last
                                                                ' parameter depends on the file layout and is added
                                                                ' by one of the branches below.
                                                                strSQL = "EXECUTE [dbo].[TB_Insert_FuG] "
                                                                ' FremdID 0 marks this as a vehicle booking. The
                                                                ' external branch below uses FUGID 0 instead.
                                                                strSQL &= "@FUGID = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(2)) & ", "
                                                                strSQL &= "@FremdID = 0, "
                                                                strSQL &= "@Std = " & SqlDecimalLiteral(Reader_OLEDB2.GetValue(3)) & ", "
                                                                strSQL &= "@KalkID = " & intKalkID & ", "
                                                                ' In this branch, intLBID is the LBID of the current
                                                                ' sheet, found in step 5.3.
                                                                If boolQuelleVonLVTB Then
                                                                    ' Older files have no repair flag. The repair text
                                                                    ' is set when the Leistungsbereich has
                                                                    ' Besonderheiten = 4 and a non-empty Tätigkeit.
                                                                    If SQL.GetSingleStringFromSQL("SELECT [Tätigkeit] FROM [dbo].[tbl Leistungsbereiche] WHERE [Besonderheiten] = 4 AND [LBID] = " & intLBID & ";", ConnSQL) = "" Then
                                                                        strSQL &= "@RepBeschreibung = N'' "
                                                                    Else
                                                                        strSQL &= "@RepBeschreibung = N'Reparatur' "
                                                                    End If
                                                                Else
                                                                    ' If column 9 cannot be read, the boolean
                                                                    ' Kfz_Repariert decides between 'Reparatur' and an
                                                                    ' empty text. DBNull counts as not repaired.
                                                                    Try
                                                                        ' ToString of DBNull is an empty string, so a
                                                                        ' missing description gives N''. Quotes in the text
                                                                        ' are doubled.
                                                                        strSQL &= "@RepBeschreibung = N'" & Replace(Reader_OLEDB2.GetValue(9).ToString, "'", "''") & "' "
                                                                    Catch ex As Exception
                                                                        ' This branch is reached only if reading column 9
                                                                        ' itself throws.
                                                                        If Not IsDBNull(Reader_OLEDB2.GetValue(8)) Then
                                                                            ' Kfz_Repariert is compared as a Boolean through
                                                                            ' late binding.
                                                                            If Reader_OLEDB2.GetValue(8) = True Then
                                                                                strSQL &= "@RepBeschreibung = N'Reparatur' "
                                                                            Else
                                                                                strSQL &= "@RepBeschreibung = N'' "
                                                                            End If
                                                                        Else
                                                                            strSQL &= "@RepBeschreibung = N'' "
                                                                        End If
                                                                    End Try
                                                                End If
                                                                ' The vehicle booking is inserted on the shared SQL
                                                                ' connection.
                                                                Dim resultFuG As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                                                                ' This is logged with number 4. The check only reads
                                                                ' column 0.
                                                                If resultFuG Is Nothing OrElse resultFuG(0).ItemArray(0) = 0 Then
                                                                    WriteDinobErrorLog(4, lngActUserID, strBatch, "Fehler [TB_Insert_FuG] FuG - " & If(resultFuG Is Nothing, "", resultFuG(0).ItemArray(1)) & "|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"), GetErrorText(intKalkID, ConnSQL))
                                                                End If
                                                                Continue While
                                                            End If

                                                            ' This branch is reached only when Kfz_FuGID was
                                                            ' null. Fremd_FuGID decides it.
                                                            If Not IsDBNull(Reader_OLEDB2.GetValue(4)) Then
                                                                ' Here, FUGID 0 marks the row as external equipment.
                                                                strSQL = "EXECUTE [dbo].[TB_Insert_FuG] "
                                                                strSQL &= "@FUGID = 0, "
                                                                strSQL &= "@FremdID = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(4)) & ", "
                                                                strSQL &= "@Std = " & SqlDecimalLiteral(Reader_OLEDB2.GetValue(5)) & ", "
                                                                strSQL &= "@KalkID = " & intKalkID & ", "
                                                                ' External equipment never gets a repair
                                                                ' description.
                                                                strSQL &= "@RepBeschreibung = N'' "
                                                                Dim result7 As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                                                                If result7 Is Nothing OrElse result7(0).ItemArray(0) = 0 Then
                                                                    WriteDinobErrorLog(5, lngActUserID, strBatch, "Fehler [TB_Insert_FuG] Fremd - " & If(result7 Is Nothing, "", result7(0).ItemArray(1)) & "|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"), GetErrorText(intKalkID, ConnSQL))
                                                                End If
                                                                ' This stops the same row from also being booked as
                                                                ' material.
                                                                Continue While
                                                            End If

                                                            ' Material is booked only when both vehicle and
                                                            ' external columns were null.
                                                            If Not IsDBNull(Reader_OLEDB2.GetValue(6)) Then
                                                                ' The mdb stores its own material ID. The view maps
                                                                ' that TBID to a stock material of this client.
                                                                strSQL = "SELECT [LagerMatID] "
                                                                strSQL &= "FROM [vw_StammdatenMaterialmitLager] "
                                                                strSQL &= "WHERE [TBID] = " & SqlIntegerLiteral(Reader_OLEDB2.GetValue(6)) & " "
                                                                strSQL &= "AND [ClientID] = " & lngActClientID & "; "

                                                                ' The looked-up LagerMatID is passed on unchecked,
                                                                ' whatever the lookup returned.
                                                                Dim intLagerMatID = SQL.GetSingleIntFromSQL(strSQL, ConnSQL)

                                                                ' The material booking uses the stock ID, the KalkID
                                                                ' and the quantity.
                                                                strSQL = "EXECUTE [dbo].[TB_Insert_Mat] "
                                                                strSQL &= "@LagerMatID = " & intLagerMatID & ", "
                                                                strSQL &= "@KalkID = " & intKalkID & ", "
                                                                ' The quantity is formatted with invariant culture.
                                                                ' A DBNull value throws and ends this file.
                                                                strSQL &= "@amount = " & SqlDecimalLiteral(Reader_OLEDB2.GetValue(7)) & " "
                                                                Dim result8 As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                                                                ' This is logged with number 6 plus the sheet's
                                                                ' header text, and the next row follows.
                                                                If result8 Is Nothing OrElse result8(0).ItemArray(0) = 0 Then
                                                                    WriteDinobErrorLog(6, lngActUserID, strBatch, "Fehler [TB_Insert_Mat] - " & If(result8 Is Nothing, "", result8(0).ItemArray(1)) & "|BlattNr:" & intBlattNr & "|Datei: " & strSourceFile & "|strSQL: " & Replace(strSQL, "'", "''"), "ReadMobileTB", Replace(strSQL, "'", "''"), GetErrorText(intKalkID, ConnSQL))
                                                                End If
                                                            End If
                                                        End While
                                                    End If
                                                End Using
                                            End Using
                                        End While
                                    End If
                                End Using
                            End Using
                        End Using

                        ' #################################################################
                        ' 5.7 Speichern der übertragenen Daten
                        ' #################################################################

                        ' Ausgelesene KalkIDs in DT speichern
                        strSQL = "SELECT [KalkID] FROM [dbo].[tblKalkulation] "
                        ' There is no batch or file condition here. Every row of this user that
                        ' still matches is visited after each file, including rows from earlier
                        ' files of the same run.
                        strSQL &= "WHERE [UserID] = " & lngActUserID & " AND [QuelleDBObjectID]=107 AND [KalkArtID]=99"
                        ' A Nothing result means no matching row was found.
                        Dim DT_KalkIDs As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                        ' The message has the "|Datei:" fragment, so step 6 moves the file to
                        ' ErrorArchive.
                        If DT_KalkIDs Is Nothing Then
                            WriteDinobErrorLog(8, lngActUserID, strBatch, "Aus dieser Datei konnte kein Tagesbericht übernommen werden.(Aufgrund anderer Fehler, siehe Log)|BlattNr:-|Datei: " & strSourceFile & "|strSQL:-", "ReadMobileTB", "-")
                        Else

                            ' Row is late-bound. Its ItemArray(0) is the KalkID.
                            For Each Row In DT_KalkIDs

                                ' intKalkID is reused here. Its value from the sheet loop is no
                                ' longer needed.
                                intKalkID = Row.ItemArray(0)
                                ' Sicherstellen, dass Personal geschrieben und gespeichert wurde.
                                strSQL = "SELECT TOP (1) [KalkPersID] FROM [dbo].[tblKalkPersonal] WHERE [KalkID] = " & intKalkID & ""
                                ' This is the same personnel check as in step 5.6, repeated for
                                ' each row found above.
                                Dim intCheck2 As Integer = SQL.GetSingleIntFromSQL(strSQL, ConnSQL)
                                ' Only a calculation row with at least one personnel booking is
                                ' saved with TB_Save. Any other row is deleted, so it is not
                                ' picked up again.
                                If intCheck2 <> Nothing Then
                                    ' Hochschreiben
                                    strSQL = "EXECUTE [dbo].[TB_Save] @KalkID = " & intKalkID & ""
                                    ' TB_Save receives only the KalkID.
                                    SQL.ExecuteSQLString(strSQL, ConnSQL)
                                Else
                                    ' This is logged with number 9 under the current file's name,
                                    ' even when the row was created for an earlier file.
                                    WriteDinobErrorLog(9, lngActUserID, strBatch, "Fehler. Datensatz ohne Personalbuchung wird übersprungen. KalkID:" & intKalkID & " |BlattNr:-|Datei: " & strSourceFile & "|strSQL:-", "ReadMobileTB", "-")
                                    ' Deleting the row keeps it out of the next file's pass and
                                    ' out of step 3 of the next run.
                                    strSQL = "EXECUTE [dbo].[TB_Delete] @KalkID =" & intKalkID & ""
                                    SQL.ExecuteSQLString(strSQL, ConnSQL)
                                    Continue For
                                End If

                            Next
                        End If

                        ' ReadMobileTB_specials fills [User] only where it is NULL, so it is
                        ' cleared here for all rows of this batch.
                        strSQL = "UPDATE [dbo].[tbl Nachkalkulation] Set [User] = NULL WHERE [EinleseVorgang] = '" & Replace(strBatch, "'", "''") & "'"
                        ' The statement runs after every file. Rows written for earlier files of
                        ' the same batch are cleared again each time.
                        SQL.ExecuteSQLString(strSQL, ConnSQL)

                    End If

                Catch ex As Exception
                    ' ex.Message may contain apostrophes. WriteDinobErrorLog removes them from
                    ' ErrorInfo, and the entry carries the "|Datei:" fragment, so the file goes to
                    ' ErrorArchive.
                    WriteDinobErrorLog(10, lngActUserID, strBatch, "Fehler. Allgemeiner Fehler beim Einlesen der Datei. " & ex.Message & " |BlattNr:-|Datei: " & strSourceFile & "|strSQL:-", "ReadMobileTB", "-")
                Finally
                    ' #################################################################
                    ' 6. Einträge aus tblCynerenErrorLog finden
                    ' #################################################################
                    Try

                        ' Errors are matched to a file only through the batch and the fragment
                        ' "|Datei: <name>|" in ErrorInfo, so every message logged for a file must
                        ' contain that fragment or the file is archived as clean. Apostrophes are
                        ' dropped from the name here because WriteDinobErrorLog strips them from
                        ' ErrorInfo as well.
                        strSQL = "SELECT [ErrorInfo],[DateTimeOfError],[ErrorState],[ErrorOberflaeche] FROM [dbo].[tblCynerenErrorLog] "
                        ' WriteDinobErrorLog passes strBatch as its ErrorState argument. That is
                        ' why the batch key is matched against this column.
                        strSQL &= "WHERE [ErrorState] = '" & Replace(strBatch, "'", "''") & "'"
                        ' For a.mdb, the pattern is LIKE '%|Datei: a.mdb|%'. Entries of other
                        ' files in the same batch do not match.
                        strSQL &= "AND [ErrorInfo] LIKE '%|Datei: " & Replace(strSourceFile, "'", "") & "|%' ORDER BY [ErrorLogID]"

                        ' The loop below expects every returned row to have the four selected
                        ' columns in this order.
                        Dim errorRows As IEnumerable = SQL.GetValuesFromSQL(strSQL, ConnSQL)

                        ' A file with no logged error goes to Archive, otherwise to ErrorArchive
                        ' together with a .log file. Both use year and month of the last write
                        ' time. MonthName follows the current culture, so folder names are
                        ' localized.
                        If errorRows Is Nothing Then
                            ' The same path scheme is used in both branches. Only the root folder
                            ' differs.
                            Dim strArchDest As String
                            ' Under a German culture, a file last written in March of year Y goes
                            ' to <Archive>\<client>\Y\März\.
                            strArchDest = strArchivePath & Year(f.LastWriteTime) & "\" & MonthName(Month(f.LastWriteTime)) & "\"

                            ' CreateDirectory does nothing when the folder already exists, and it
                            ' creates missing parent folders too.
                            Directory.CreateDirectory(strArchDest)

                            ' File.Move in .NET Framework 4.8 throws if the target exists, so an
                            ' earlier archived copy with the same name is deleted first.
                            If System.IO.File.Exists(strArchDest & Replace(strSourceFile, ".mdb", ".md1")) Then
                                System.IO.File.Delete(strArchDest & Replace(strSourceFile, ".mdb", ".md1"))
                            End If
                            ' The move takes the file out of the transfer folder, so the next run
                            ' does not read it again. Replace renames every ".mdb" in the name, so
                            ' "x.mdb.mdb" becomes "x.md1.md1".
                            System.IO.File.Move(strSourceF, strArchDest & Replace(strSourceFile, ".mdb", ".md1"))
                        Else
                            Dim strArchDest As String
                            ' This is the ErrorArchive variant of the year and month folder.
                            strArchDest = strErrorArchivePath & Year(f.LastWriteTime) & "\" & MonthName(Month(f.LastWriteTime)) & "\"

                            Directory.CreateDirectory(strArchDest)

                            If System.IO.File.Exists(strArchDest & Replace(strSourceFile, ".mdb", ".md1")) Then
                                System.IO.File.Delete(strArchDest & Replace(strSourceFile, ".mdb", ".md1"))
                            End If
                            ' The archived copy gets the same .md1 name as in the Archive branch.
                            System.IO.File.Move(strSourceF, strArchDest & Replace(strSourceFile, ".mdb", ".md1"))

                            ' The log text collects one line per matched log entry, in ErrorLogID
                            ' order.
                            Dim strTextErr As String = ""

                            ' errorRow is late-bound. ItemArray holds ErrorInfo, DateTimeOfError,
                            ' ErrorState and ErrorOberflaeche in the order selected above.
                            For Each errorRow In errorRows
                                ' ErrorInfo is split at '|'. Part 0 is the message and part 1
                                ' starts with "BlattNr:". Every message written in this module has
                                ' at least one '|'.
                                Dim strInfoParts() As String = errorRow.ItemArray(0).ToString.Split(CType("|", Char))
                                'Blattnummer Datum EinleseVorgang TBInformation

                                strTextErr &= errorRow.ItemArray(1).ToString & " | "
                                ' For "Fehler INSERT [tblKalkulation]|BlattNr:12|Datei:
                                ' a.mdb|strSQL: ...", the line gets "Fehler INSERT
                                ' [tblKalkulation] | BlattNr in der mdb:12 | ". The parts after
                                ' the second '|' are not written.
                                strTextErr &= strInfoParts(0) & " | " & Replace(strInfoParts(1), "BlattNr:", "BlattNr in der mdb:") & " | "
                                strTextErr &= "EinleseVorgang: '" & errorRow.ItemArray(2).ToString & "'"
                                ' The fourth column is shown as the report information. An empty
                                ' value is shown as "-".
                                strTextErr &= " | TB Informationen: " & If(errorRow.ItemArray(3).ToString = "", "-", errorRow.ItemArray(3).ToString) & Environment.NewLine

                            Next
                            ' WriteAllText replaces an existing .log of the same name, matching
                            ' the replaced .md1 above.
                            If String.IsNullOrEmpty(strTextErr) = False Then System.IO.File.WriteAllText(strArchDest & Replace(strSourceFile, ".mdb", ".log"), strTextErr)
                        End If
                    Catch ex As Exception
                        ' An archiving error only shows a message box. If the move did not happen,
                        ' the mdb stays in the transfer folder and is read again next run, and the
                        ' loop continues with the next file.
                        MsgBox("Fehler beim Archivieren der Datei. " & ex.Message)
                    End Try

                End Try

            Next

        Catch ex As Exception
            ' This catches failures outside the per-file handling, such as opening the connection
            ' or the lock and step 3 queries. No further files are processed.
            MsgBox("Allgemeiner Fehler. Funktion " & ex.Message)
        Finally
            ' The progress bar is set to full whether the import finished or stopped early.
            RefreshBorder(True, 100, 100, "Daten werden archiviert...")

            ' Steps 7 and 8 run only when this run took the lock (strBatch is set right after it), so an
            ' exit at the lock check leaves another user's lock and import alone.
            If strBatch IsNot Nothing Then
                '#################################################################
                ' 7. Specials nach Kunden
                '#################################################################
                ReadMobileTB_specials(strBatch)

                ' The connection is known to be open here, because strBatch is only set after the
                ' lock was taken on it.
                UpdateNachks(ConnSQL)

                ' #################################################################
                ' 8. Sperrtabelle leeren
                ' #################################################################
                Dim strWait As String = "DELETE FROM [dbo].[tblFieldValue] WHERE [Group]='ReadMobileTB_Sperre' AND [ClientID] = " & lngActClientID
                ' This removes every lock row of the client, not only the one written by this run.
                SQL.ExecuteSQLString(strWait, ConnSQL)
            End If
            ' #################################################################
            ' 9. Aufräumen
            ' #################################################################
            ConnSQL.Close()

        End Try

        ' This is reached on normal completion and after the outer handler.
        ReadMobileTB = strBatch
    End Function
    ''' <summary>
    ''' Copies InklUmgZuschläge into KM for surcharges with Verarbeitung -100, then deletes those
    ''' surcharges. The copy must run before the delete. Both statements cover all rows, not only
    ''' this batch.
    ''' </summary>
    Private Sub UpdateNachks(SQLConn As SqlConnection)

        ' KM of each personnel row receives InklUmgZuschläge of its surcharge whose type has
        ' Verarbeitung -100, matched through [tbl Nachk Personal].ID. If several such surcharges
        ' meet one personnel row, SQL Server's UPDATE ... FROM uses any one of them.
        SQL.ExecuteSQLString("UPDATE [tbl Nachk Personal]
        Set [tbl Nachk Personal].KM = tblNachkLohnzuschläge.InklUmgZuschläge
        FROM dbo.[tbl Nachkalkulation]
        INNER JOIN dbo.[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
        INNER JOIN dbo.tblNachkLohnzuschläge ON tblNachkLohnzuschläge.ID = [tbl Nachk Personal].ID
        INNER JOIN dbo.tblLohnzuschläge ON tblLohnzuschläge.LohnzuschlagID = tblNachkLohnzuschläge.Lohnzuschlag
        WHERE tblLohnzuschläge.Verarbeitung = -100", SQLConn)
        ' The same joins as the update select the surcharges to delete. Running this before the
        ' update would leave nothing to copy into KM.
        SQL.ExecuteSQLString("Delete tblNachkLohnzuschläge
        FROM dbo.[tbl Nachkalkulation]
        INNER JOIN dbo.[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
        INNER JOIN dbo.tblNachkLohnzuschläge ON tblNachkLohnzuschläge.ID = [tbl Nachk Personal].ID
        INNER JOIN dbo.tblLohnzuschläge ON tblLohnzuschläge.LohnzuschlagID = tblNachkLohnzuschläge.Lohnzuschlag
        WHERE tblLohnzuschläge.Verarbeitung = -100", SQLConn)
    End Sub

    ''' <summary>
    ''' Uses its own connection. Any error in these updates is swallowed.
    ''' </summary>
    Private Sub ReadMobileTB_specials(strBatch As Object)
        '/////////////////////////////////////////////////////////////////////////+
        ' FUnktionalität, die in jeder Tagesbericht übertragen
        ' Werden muss, aber meist nur für einen Kunden gilt.
        '/////////////////////////////////////////////////////////////////////////+
        Try
            ' The connection is separate from the import connection, and Using disposes of it even
            ' when an update throws. The final time update has no WHERE clause and touches every
            ' row of [tbl Nachk Personal].
            Using conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                ' Any failure from here on, including the open, ends up in the empty catch.
                conn_SQL.Open()
                ' Sets the shared customer name as a side effect.
                strActKunde = GetValues.GetKunde(conn_SQL)

                ' Update VerwHaushalt: NK-Abschnitt
                If strActKunde = "Stadt Weimar" Then
                    ' For one customer, the budget ID comes from the Leistungsbereich with the
                    ' same client, ProbNr and year. This update is limited to rows of this batch.
                    SQL.ExecuteSQLString("UPDATE [dbo].[tbl Nachkalkulation] " _
                                                      & "SET [VerwHauhsID] = [tbl Leistungsbereiche].[VerwHauhsID] " _
                                                      & "From [dbo].[tbl Nachkalkulation] " _
                                                          & "INNER Join [dbo].[tbl Leistungsbereiche] " _
                                                                    & "On [tbl Leistungsbereiche].[ClientID] = [tbl Nachkalkulation].[ClientID] " _
                                                                    & "And [tbl Leistungsbereiche].[ProbNr] = [tbl Nachkalkulation].[ProbNr] " _
                                                                    & "And [tbl Leistungsbereiche].[Year] = [tbl Nachkalkulation].[Year] " _
                                                      & "WHERE [tbl Nachkalkulation].[EinleseVorgang] = '" & Replace(strBatch, "'", "''") & "'; " _
                                                      , conn_SQL)
                End If

                ' For another customer, empty User values are filled with the personnel's NT user,
                ' matched on [erstellt von] = PersNr with client and year. The update is not
                ' limited to this batch, and the main import cleared User for this batch so these
                ' rows qualify.
                If strActKunde = "Landkreis Osnabrück" Then
                    ' Personnel entries without an NT user leave User as NULL.
                    SQL.ExecuteSQLString("UPDATE [tbl Nachkalkulation]" _
                                     & " SET [tbl Nachkalkulation].[User] = [vw_Personaldaten].[NTUser]" _
                                     & " FROM vw_Personaldaten INNER JOIN" _
                                     & " [tbl Nachkalkulation] ON [tbl Nachkalkulation].[erstellt von] = vw_Personaldaten.PersNr AND [tbl Nachkalkulation].ClientID = vw_Personaldaten.ClientID AND vw_Personaldaten.Year = [tbl Nachkalkulation].Year" _
                                       & " WHERE ([tbl Nachkalkulation].[User] IS NULL) AND (NOT (vw_Personaldaten.NTUser IS NULL))", conn_SQL)
                End If


                ' Korrektur des Datumanteils in von/ bis Spalte der Personaldaten
                SQL.ExecuteSQLString("UPDATE [dbo].[tbl Nachk Personal] " _
                     & "SET [von] = CONCAT('18991230 ',FORMAT([von],'HH:mm:ss')), " _
                         & "[bis] = CONCAT('18991230 ',FORMAT([bis],'HH:mm:ss')) " _
                     , conn_SQL)

            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Every error of the import is written through here. The numbers 1 to 10 tell the call sites
    ''' apart. Writing on its own connection makes each entry readable at once by the step 6 query
    ''' on the import connection, and any failure to log is swallowed.
    ''' </summary>
    Private Sub WriteDinobErrorLog(ByVal intErrorNumber As Integer, ByVal strUserInfo As String, ByVal strErrorState As String, ByVal strErrorInfo As String, ByVal strSourceProcedure As String, ByVal strSQLStatement As String, Optional strErrorGUI As String = "")
        Try
            Dim strSQL As String

            ' Each procedure argument is bound to a command parameter of the same name. For
            ' example, "@ErrorNumber = @ErrorNumber" passes the value added below.
            strSQL = "EXECUTE [dbo].[Write_Log] @ErrorNumber = @ErrorNumber, "
            strSQL &= "@UserInfo = @UserInfo, "
            strSQL &= "@ErrorState = @ErrorState, "
            strSQL &= "@ErrorInfo = @ErrorInfo, "
            strSQL &= "@SourceProcedure = @SourceProcedure, "
            strSQL &= "@SQLStatement = @SQLStatement, "
            strSQL &= "@strErrorGUI = @strErrorGUI "

            ' A new connection is opened and closed for every log entry.
            Using ConnSQLErrorLog As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                ConnSQLErrorLog.Open()
                Using Conn_SQL As SqlCommand = New SqlCommand(strSQL, ConnSQLErrorLog)
                    Conn_SQL.Parameters.AddWithValue("@ErrorNumber", intErrorNumber)
                    ' The If(x, "") form replaces Nothing with an empty string, so no parameter is
                    ' sent as a missing value. lngActUserID arrives here already converted to a
                    ' string.
                    Conn_SQL.Parameters.AddWithValue("@UserInfo", If(strUserInfo, ""))
                    Conn_SQL.Parameters.AddWithValue("@ErrorState", If(strErrorState, ""))
                    ' Apostrophes are removed from the message only, so a file named a'b.mdb is
                    ' logged as "Datei: ab.mdb". Step 6 searches for that form.
                    Conn_SQL.Parameters.AddWithValue("@ErrorInfo", If(Replace(strErrorInfo, "'", ""), ""))
                    Conn_SQL.Parameters.AddWithValue("@SourceProcedure", If(strSourceProcedure, ""))
                    Conn_SQL.Parameters.AddWithValue("@SQLStatement", If(strSQLStatement, ""))
                    Conn_SQL.Parameters.AddWithValue("@strErrorGUI", If(strErrorGUI, ""))
                    ' The procedure's result is not read.
                    Conn_SQL.ExecuteNonQuery()
                End Using

            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for DBNull, which leaves the value empty in the SQL text. CLng
    ''' rounds to even, e.g. 2.5 becomes 2.
    ''' </summary>
    Private Function SqlIntegerLiteral(ByVal value As Object) As String
        ' Used for IDs embedded in SQL text. A DBNull ID gives an empty value, such as "@PersID =
        ' ,".
        If IsDBNull(value) Then Return ""
        ' Invariant culture keeps the digits free of any culture grouping. For example, 42.0
        ' becomes "42".
        Return CLng(value).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Invariant culture keeps the decimal point regardless of the German UI culture, e.g. 7.5
    ''' gives "7.5", not "7,5". CDec throws on DBNull, and the per-file catch at 474 then logs the
    ''' whole file.
    ''' </summary>
    Private Function SqlDecimalLiteral(ByVal value As Object) As String
        ' Used for hours and quantities embedded as numeric literals. A whole number such as 3
        ' becomes "3".
        Return CDec(value).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the header data of one calculation row as a single text for the error log. Because
    ''' of the inner joins, nothing is found for a row without personnel or without a matching
    ''' Leistungsbereich, section or responsible person.
    ''' </summary>
    Private Function GetErrorText(ByVal intKalkID As Integer, ByVal Conn_SQL As SqlConnection) As String
        ' Gibt die Kopfdaten im Datensatz als All-in-One-Text für den Errorlog zurück
        Dim strErrText As String

        ' MIN over the personnel rows gives the earliest from and to times of the calculation row.
        ' CONCAT turns a NULL order number into an empty segment, giving text like "<Datum> |
        ' Name, Vorname | ProbNr | Abschnitt |  | <von>-<bis>".
        strErrText = SQL.GetSingleStringFromSQL("SELECT CONCAT([tblKalkulation].[Datum], ' | ', [tbl Personaldaten].[Name], ', ', [tbl Personaldaten].[Vorname], ' | ', [tbl Leistungsbereiche].[ProbNr], ' | ', [tbl NK Abschnitte].[Abschnitt], ' | ', [tblKalkulation].[AuftrErinnID], ' | ', MIN([tblKalkPersonal].[von]), '-', MIN([tblKalkPersonal].[bis])) AS [ErrText]" _
                            & " FROM [dbo].[tblKalkulation]" _
                            & " INNER JOIN [dbo].[tblKalkPersonal] ON [tblKalkPersonal].[KalkID]=[tblKalkulation].[KalkID]" _
                            & " INNER JOIN [dbo].[tbl Leistungsbereiche] ON [tbl Leistungsbereiche].[LBID]=[tblKalkulation].[LBID]" _
                            & " INNER JOIN [dbo].[tbl NK Abschnitte] ON [tbl NK Abschnitte].[NKAbschnittID]=[tblKalkulation].[NKAbschnittID]" _
                            & " INNER JOIN [dbo].[tbl Personaldaten] ON [tbl Personaldaten].[PersID]=[dbo].[tblKalkulation].[VerantwID]" _
                            & "WHERE [dbo].[tblKalkulation].[KalkID]=" & intKalkID _
                            & "GROUP BY [tblKalkulation].[Datum], [tbl Personaldaten].[Name], [tbl Personaldaten].[Vorname], [tbl Leistungsbereiche].[ProbNr], [tbl NK Abschnitte].[Abschnitt], [tblKalkulation].[AuftrErinnID];", Conn_SQL)

        ' The text goes into the error log entry's GUI column for numbers 3 to 7.
        Return strErrText

    End Function
End Module
