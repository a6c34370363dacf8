' Moves PWC files from a configured download folder into the backend's PWC folder, parses each
' file name into one time entry in tblPZE_Zeiten, archives the file, and then builds day reports
' from the view vw_PZEZeiten. ReadPWCData drives the run: it reads the download path, takes a
' per-client "ReadPWCData" field value as a lock so two users do not import at once, fills the
' folder through RobocopyTransfer, and calls PWC_TagesberichteSchreiben once a file name has been
' split. Day-report rows carry the tag "PWC_" plus the current user ID in InternBemerk.
' PWC_TagesberichteSchreiben uses that tag to delete leftover rows at its start and to set
' Zuschlagsstunden at its end. Every connection and filter comes from the module's strAct/lngAct
' globals.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports cyneren.base
Imports cyneren.base.Functions
Imports cyneren.base.GetValues
Imports cyneren.base.SQL

Module Mod_PWC
    ''' <summary>
    ''' Runs robocopy hidden and waits for it; the result is True for exit codes 0 and 1. A path
    ''' ending in a backslash gets a second one, because a single trailing backslash before the
    ''' closing quote would escape that quote on the command line and merge the two paths.
    ''' </summary>
    Private Function RobocopyTransfer(sourcePath As String, destinationPath As String, options As String) As Boolean
        ' options werden als String geliefert
        Dim arguments As String = $"""{If(sourcePath.EndsWith("\"), sourcePath & "\", sourcePath)}"" ""{If(destinationPath.EndsWith("\"), destinationPath & "\", destinationPath)}"" {options}"

        Using proc As Process = Process.Start(New ProcessStartInfo() With {.FileName = "robocopy.exe",
                                                                             .Arguments = arguments,
                                                                             .CreateNoWindow = True,
                                                                             .UseShellExecute = False,
                                                                             .RedirectStandardOutput = True,
                                                                             .RedirectStandardError = True})
            ' Ausgabe lesen (optional)
            Dim output = proc.StandardOutput.ReadToEnd()
            ' Both redirected streams are read to the end before WaitForExit, so robocopy cannot
            ' block on a full output pipe.
            Dim errorOutput = proc.StandardError.ReadToEnd()

            proc.WaitForExit()

            ' Exit-Codes: 0 = Keine Dateien kopiert, 1 = Erfolgreich mit Kopien
            Return proc.ExitCode <= 1
        End Using

    End Function

    ''' <summary>
    ''' The boolStartup flag chooses the full loading overlay (startup) or the mini overlay. The
    ''' routine exits early, without taking the lock, when the download path is missing or not
    ''' found, or when another user holds the lock.
    ''' </summary>
    Public Async Sub ReadPWCData(boolStartup As Boolean)
        Dim strZeiteinheit As String = Nothing
        Dim strTrans As String = Nothing
        Dim strIP As String = Nothing
        Dim strDatei As String = Nothing
        Dim arrSplit() As String = Nothing

        Dim strOrt As String = Nothing
        Dim strPersonenKennung As String = Nothing
        Dim strProbNr As String = Nothing
        Dim strDownloadPfad As String = Nothing
        Dim strArchivTarget As String = Nothing
        Dim strArchivDatei As String = Nothing

        Dim dtDatum As Date
        Dim dtUhrzeitVon As Date

        Dim strExe As String = ""

        ' The PWC folder is always a subfolder of the backend path and is created on demand. Files
        ' are processed from here, not from the download folder.
        strActPWCPath = strActBackendPath & "\PWC"
        If strActPWCPath.Length = 1 Then Exit Sub

        If Not System.IO.Directory.Exists(strActPWCPath) Then System.IO.Directory.CreateDirectory(strActPWCPath)

        Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            ' Only the first stored value is used as the download path.
            Dim strPWCDownloadPath As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_PWCDownloadPath", "", "", tmpCon)
            If strPWCDownloadPath.Count = 0 Then
                Await ShowMessageBox(CurrentWindow, "PWC-Downloadpfad fehlt", "Der PWC-Downloadpfad wurde nicht gefunden." & vbNewLine & "Dieser kann über Einstellungen -> Administration hinterlegt werden.")
                Exit Sub
            Else
                strDownloadPfad = strPWCDownloadPath(0)
                If Not IO.Directory.Exists(strDownloadPfad) Then
                    Await ShowMessageBox(CurrentWindow, "PWC-Downloadpfad nicht gefunden", "Der PWC-Downloadpfad (" & strDownloadPfad & ") wurde nicht gefunden." & vbNewLine & "Dieser kann über Einstellungen -> Administration hinterlegt werden.")
                    Exit Sub
                End If
            End If

            ' The "ReadPWCData" field value is a cross-user lock for this client. If it already
            ' exists, an admin silently clears it and continues. Anyone else gets a notice and
            ' stops, so imports are not run twice.
            Dim strRead As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, "", "", "ReadPWCData", "", "", tmpCon)
            If strRead.Count > 0 Then
                If boolAdminMode = True Then
                    Functions.DeleteFieldValue(0, "", "", lngActClientID, "", "", "ReadPWCData", "", "", tmpCon)
                Else
                    Await ShowMessageBox(CurrentWindow, "Hinweis", "Ein anderer Benutzer liest aktuell bereits diese Daten ein.")
                    Exit Sub
                End If
            End If
            ' The lock is set here and only removed at the end of the routine, after the day
            ' reports.
            Functions.SetFieldValue("", "Reading...", lngActClientID, "", "", "ReadPWCData", "", "", tmpCon)
        End Using


        ' The options /MOV and /XO move *.pwc files out of the download folder, skipping files
        ' older than existing copies, and /E includes subfolders. Only the top level of the PWC
        ' folder is read afterwards.
        RobocopyTransfer(strDownloadPfad, strActPWCPath, " *.pwc /E /XO /MOV")

        Dim arrFiles() As String = System.IO.Directory.GetFiles(strActPWCPath, "*.pwc", System.IO.SearchOption.TopDirectoryOnly)

        ' The loading overlay is shown only when there is something to read.
        If arrFiles.Length > 0 Then
            If boolStartup = True Then
                SetLoadingMainWindow(True, "PWC-Daten einlesen...", 30, False)
            Else
                SetLoadingMainWindowMini(True, "PWC-Daten einlesen...", 30, True)
            End If
        End If

        ' Each file name has to follow DATE_TIME_ORT_PERSON_PROBNR_NR.ext. For example,
        ' "2023-03-10_055755_AB12_4711_77_1.pwc" gives 10.03.2023 05:57:55, Ort "AB12", person
        ' "0000000004711" and ProbNr "77".
        For Each strDateipfad In arrFiles
            strDatei = System.IO.Path.GetFileName(strDateipfad)

            If String.IsNullOrWhiteSpace(strDatei) Then
                Continue For
            End If

            arrSplit = Split(Trim(Mid(strDatei, 1, strDatei.Length)), "_")
            ' Names with fewer than six underscore parts are skipped and stay in the PWC folder,
            ' so they are found again on every run.
            If arrSplit.Length < 6 Then
                Continue For
            End If

            Dim boolUngueltig As Boolean = False
            ' Each part is interpreted by its position. Parts beyond index 5 are ignored.
            For i As Integer = 0 To UBound(arrSplit)

                Select Case i
                    Case 0
                        '1.)
                        ' Jahr  Monat  Tag
                        ' 2023  03    10
                        Dim strDatumZiffern As String = arrSplit(i).Replace("-", "")
                        ' After the dashes are removed, the date must read yyyyMMdd: four digits
                        ' of year, then month at positions 5–6, then the last two characters as
                        ' day.
                        Dim strDatumJahr As String = Left(strDatumZiffern, 4)
                        Dim strDatumMonat As String = Mid(strDatumZiffern, 5, 2)
                        Dim strDatumTag As String = Right(strDatumZiffern, 2)

                        ' An unparseable date or time marks the file invalid. It is then neither
                        ' written nor archived.
                        If Not Date.TryParseExact($"{strDatumTag}.{strDatumMonat}.{strDatumJahr}", "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, dtDatum) Then boolUngueltig = True

                    Case 1
                        '2.)
                        ' Stunden  Minuten  Sekunden
                        ' 05       57       55
                        Dim strUhrzeitStd As String = Left(arrSplit(i), 2)
                        ' The time part is HHmmss. Everything from character 5 on is taken as
                        ' seconds, so extra characters make the parse fail.
                        Dim strUhrzeitMin As String = Mid(arrSplit(i), 3, 2)
                        Dim strUhrzeitSek As String = Mid(arrSplit(i), 5)

                        If Not Date.TryParseExact($"{strUhrzeitStd}:{strUhrzeitMin}:{strUhrzeitSek}", "HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, dtUhrzeitVon) Then boolUngueltig = True

                    Case 2
                        ' 3.)
                        strOrt = arrSplit(i)

                    Case 3
                        '4.) 
                        strPersonenKennung = Right("0000000000000" & arrSplit(i), 13)

                    Case 4
                        '5.) 
                        strProbNr = arrSplit(i)

                    Case 5
                        ' The last part is converted only when it contains a dot. CLng throws if
                        ' the name without extension is not numeric, and the exception leaves
                        ' ReadPWCData.
                        If InStr(1, arrSplit(i), ".") > 0 Then
                            Dim lngDateiNr As Long = CLng(System.IO.Path.GetFileNameWithoutExtension(arrSplit(i)))
                        End If
                End Select

            Next i

            If boolUngueltig Then
                Continue For
            End If

            ' Werte in DB speichern...
            Dim lngOrtNr As Long
            ' The entry kind comes from the last two characters of Ort. "AB12" gives 12 > 10, so
            ' "G". "AB07" gives 7, so "K". A non-numeric ending also gives "K".
            If Long.TryParse(Right(strOrt, 2), lngOrtNr) Then
                strZeiteinheit = If(lngOrtNr > 10, "G", "K")
            Else
                strZeiteinheit = "K"
            End If

            ' The date comes from the date part and the clock time from the time part. They are
            ' sent as invariant text "dd.MM.yyyy HH:mm:ss", which the server converts.
            strTrans = (New DateTime(dtDatum.Year, dtDatum.Month, dtDatum.Day, dtUhrzeitVon.Hour, dtUhrzeitVon.Minute, dtUhrzeitVon.Second)).ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
            ' Ort and ProbNr are stored together in the IP column, separated by "|".
            strIP = $"{strOrt}|{strProbNr}"

            strExe = "INSERT INTO tblPZE_Zeiten ( Transponder, Date_Time, Kennung, IP ) SELECT @Transponder, @DateTime, @Kennung, @IP"

            ' Each file gets its own connection and insert. An exception here ends the loop, and
            ' the current file stays unarchived.
            Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using cmd As New SqlCommand(strExe, tmpCon)
                    cmd.Parameters.AddWithValue("@Transponder", strPersonenKennung)
                    cmd.Parameters.AddWithValue("@DateTime", strTrans)
                    cmd.Parameters.AddWithValue("@Kennung", strZeiteinheit)
                    cmd.Parameters.AddWithValue("@IP", strIP)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Archive path: PWC\Archive\<year>\<month name in the current culture>\<ProbNr>.
            strArchivTarget = System.IO.Path.Combine({strActPWCPath, "Archive", dtDatum.Year.ToString(CultureInfo.GetCultureInfo("de-DE")), MonthName(dtDatum.Month), strProbNr})

            If Not System.IO.Directory.Exists(strArchivTarget) Then
                System.IO.Directory.CreateDirectory(strArchivTarget)
            End If

            strArchivDatei = System.IO.Path.Combine(strArchivTarget, strDatei)

            ' The file is moved by copying, then deleting the source only when the archive copy
            ' exists. An existing archive file of the same name is overwritten.
            System.IO.File.Copy(strDateipfad, strArchivDatei, True)

            If System.IO.File.Exists(strArchivDatei) Then
                System.IO.File.Delete(strDateipfad)
            End If
        Next

        ' arrSplit is set once any file name reached the split. Without files, no day reports are
        ' written.
        If Not IsNothing(arrSplit) Then

            MainWindow_Global.Cursor = Cursors.Wait

            ' PWC_TagesberichteSchreiben is an Async Sub called without awaiting. Its code runs
            ' synchronously up to its only Await, the final message box, so the cursor resets
            ' after almost all its work.
            PWC_TagesberichteSchreiben(boolStartup)

            MainWindow_Global.Cursor = Cursors.Arrow
        End If

        ' The lock is released, so later imports by any user can proceed.
        Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            DeleteFieldValue(0, "", "", lngActClientID, "", "", "ReadPWCData", "", "", tmpCon)
        End Using
    End Sub

    ''' <summary>
    ''' Turns vw_PZEZeiten rows dated before today with TB_Bezug = 0 into day reports. Each report
    ''' is a tblKalkulation row, then TB_Insert_Pers_PWC for its person booking, then TB_Save, or
    ''' TB_Delete when no personnel booking exists. Problems are collected in lstRows and shown
    ''' together at the end.
    ''' </summary>
    Public Async Sub PWC_TagesberichteSchreiben(boolStartup As Boolean)
        Dim lngNKAbschnittsID As Long, lngLBID As Long, intKalkID As Integer

        'Check On Insert Rows (TB_Delete)
        Dim cmdDelRows As String = "PWC_" & lngActUserID
        Dim lstRows As New List(Of String)
        Dim strSQL As String = $"SELECT [KalkID]
        FROM [dbo].[tblKalkulation]
        WHERE [InternBemerk] = '{cmdDelRows}'
        AND [ClientID] = {lngActClientID};"
        Dim strCmd As String
        Using tCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim tblDel As DataTable = SQL.GetValuesFromSQLDT(strSQL, tCon)
            If Not IsNothing(tblDel) Then
                strCmd = ""
                For Each drDel As DataRow In tblDel.Rows
                    ' All tagged rows are deleted in one batch of TB_Delete calls. A failing batch
                    ' only shows a message box.
                    strCmd &= "EXECUTE [dbo].[TB_Delete] @KalkID = " & drDel("KalkID") & ";"
                Next
                If Not strCmd = "" Then
                    Try
                        SQL.ExecuteSQLString(strCmd, tCon)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
        End Using

        ' WPC-Importberichte (blaue Punkte) schreiben
        Dim intRowCount As Integer = 0
        ' The count uses the same join and filter as the main query. It is only the denominator
        ' for the progress percentage.
        strSQL = $"SELECT COUNT(*) AS [RowCount]
        FROM [dbo].[vw_PZEZeiten]
        INNER JOIN [dbo].[tbl NK Abschnitte] ON [tbl NK Abschnitte].[STRABS_NR] = [vw_PZEZeiten].[PWC_Ort]
        WHERE CAST([vw_PZEZeiten].[PZEDatum] AS DATE) < CAST(GETDATE() AS DATE) AND [vw_PZEZeiten].[TB_Bezug] = 0"

        Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlClient.SqlCommand(strSQL, tmpCon)
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        intRowCount = dr("RowCount")
                    End If
                End Using
            End Using
        End Using

        Dim intEntryCounter As Integer = 0
        Dim intTBCounter As Integer = 0
        Dim intPercent As Integer
        strSQL = "SELECT [vw_PZEZeiten].[Pers Nr],[vw_PZEZeiten].[ID],[vw_PZEZeiten].[PZEDatum],[vw_PZEZeiten].[PZE_K],[vw_PZEZeiten].[PZE_G],[vw_PZEZeiten].[BruttoStd],[vw_PZEZeiten].[PWC_Ort],[vw_PZEZeiten].[PWC_ArbNr],[tbl NK Abschnitte].[ClientID]" & vbNewLine &
    "        FROM [dbo].[vw_PZEZeiten] INNER JOIN [dbo].[tbl NK Abschnitte] ON [tbl NK Abschnitte].[STRABS_NR] = [vw_PZEZeiten].[PWC_Ort]" & vbNewLine &
    "        WHERE CAST([vw_PZEZeiten].[PZEDatum] AS DATE) < CAST(GETDATE() AS DATE) AND [vw_PZEZeiten].[TB_Bezug] = 0" & vbNewLine &
    "        ORDER BY [vw_PZEZeiten].[PZEDatum] DESC"

        Try
            Dim dtPWC As New DataTable
            Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                Using cmd As New SqlCommand(strSQL, tmpCon)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dtPWC)
                    End Using
                End Using
            End Using

            Dim lngEntityID As Long
            Dim lngCouplePersID As Long
            Dim strBemerkung As String
            Dim dblMinutesBreak As Double

            For Each drPWC As DataRow In dtPWC.Rows

                ' Kreisdiagramm anzeigen
                If intRowCount > 0 Then
                    ' The percentage comes from the rows handled before this one. For example, 3
                    ' of 12 rows gives 3 / 12 * 100 = 25.
                    intPercent = ((intEntryCounter / intRowCount) * 100)
                Else
                    intPercent = 0
                End If

                ' tblPZE_Zeiten
                lngEntityID = drPWC("ClientID")
                ' Set when any lookup fails. The row is then counted for progress but skipped.
                Dim boolOhneBem As Boolean = False

                ' Sicherstellen, dass die Variablen initialisiert werden
                Dim strPers_NR As String = If(IsDBNull(drPWC("Pers Nr")), String.Empty, drPWC("Pers Nr").ToString())
                ' Null fallbacks: a missing date becomes Date.MinValue, a missing start time
                ' becomes the date, and a missing end becomes the start.
                Dim dtPZ_Datum As Date = If(IsDBNull(drPWC("PZEDatum")), Date.MinValue, CDate(drPWC("PZEDatum")))
                Dim dtPZk As Date = If(IsDBNull(drPWC("PZE_K")), dtPZ_Datum, CDate(drPWC("PZE_K")))
                Dim dtPZg As Date = If(IsDBNull(drPWC("PZE_G")), dtPZk, CDate(drPWC("PZE_G")))
                Dim strPWC_Ort As String = If(IsDBNull(drPWC("PWC_Ort")), String.Empty, drPWC("PWC_Ort").ToString())
                Dim strPWC_ArbNr As String = If(IsDBNull(drPWC("PWC_ArbNr")), String.Empty, drPWC("PWC_ArbNr").ToString())

                Dim strEinleseVorgangTB As String = String.Empty
                If Not IsDBNull(drPWC("ID")) Then
                    strEinleseVorgangTB = drPWC("ID").ToString()
                End If

                ' Person, NK section and LB are resolved per row through the row's own ClientID
                ' and the current year. A result of 0 means not found.
                Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    lngCouplePersID = GetPersIDFromPersNr(strPers_NR, lngEntityID, lngActYear, tmpCon)
                    lngNKAbschnittsID = GetNKAbschnittsIDByStrabsNr(strPWC_Ort, lngEntityID, tmpCon)
                    lngLBID = GetLBIDByProbNr(strPWC_ArbNr, lngEntityID, lngActYear, tmpCon)

                    If lngCouplePersID = 0 Then
                        lstRows.Add("PersID bei PersNr " & strPers_NR & " nicht gefunden")
                        boolOhneBem = True
                    End If

                    If lngNKAbschnittsID = 0 Then
                        lstRows.Add("NKAbschnittID bei Ort " & strPWC_Ort & " nicht gefunden")
                        boolOhneBem = True
                    End If

                    If lngLBID = 0 Then
                        lstRows.Add("LBID bei ProbNr " & strPWC_ArbNr & " nicht gefunden")
                        boolOhneBem = True
                    End If
                    If boolOhneBem Then
                        intEntryCounter += 1
                        Continue For
                    End If

                    Dim strUmEinleseVorgang As String = String.Empty
                    ' The start defaults to the day's date when unstamped. For any ArbNr except
                    ' "1004", this is noted in the remark.
                    If IsDBNull(drPWC("PZE_K")) Then
                        If strPWC_ArbNr = "1004" Then
                            dtPZk = dtPZ_Datum
                        Else
                            dtPZk = dtPZ_Datum
                            strUmEinleseVorgang = "von >> nicht gestempelt <<"
                        End If
                    Else
                        dtPZk = drPWC("PZE_K")
                        strUmEinleseVorgang = "von " & dtPZk.ToString("HH:mm:ss")
                    End If

                    ' A missing end, or an end earlier than the start, becomes the start for ArbNr
                    ' "1004" (zero length). For any other ArbNr it becomes 23:59:59 of the day.
                    ' For example, start 05:57:55 with no end gives the remark "von 05:57:55 bis
                    ' >> nicht gestempelt << PWC".
                    If IsDBNull(drPWC("PZE_G")) Then
                        If strPWC_ArbNr = "1004" Then
                            dtPZg = dtPZk
                        Else
                            dtPZg = dtPZ_Datum.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
                            strUmEinleseVorgang &= " bis >> nicht gestempelt << PWC"
                        End If
                    Else
                        dtPZg = drPWC("PZE_G")
                        If dtPZg < dtPZk Then
                            If strPWC_ArbNr = "1004" Then
                                dtPZg = dtPZk
                            Else
                                dtPZg = dtPZ_Datum.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
                                strUmEinleseVorgang &= " bis >> nicht gestempelt << PWC"
                            End If
                        Else
                            strUmEinleseVorgang &= " bis " & dtPZg.ToString("HH:mm:ss") & " PWC"
                        End If
                    End If

                    ' The overlay text is refreshed with the current percentage before each
                    ' insert.
                    If boolStartup = True Then
                        SetLoadingMainWindow(True, "PWC-Daten einlesen (" & intPercent & "%)", 30, False)
                    Else
                        SetLoadingMainWindowMini(True, "PWC-Daten einlesen (" & intPercent & "%)", 30, True)
                    End If

                    dblMinutesBreak = 0

                    strBemerkung = "PWC_" & lngActUserID

                    ' The values are SQL literal text. Strings and dates are wrapped in single
                    ' quotes here, and numbers are converted to strings by the dictionary.
                    Dim dicFields As New Dictionary(Of String, String)
                    dicFields.Add("TimeStamp", "'" & Now.Date & "'")
                    dicFields.Add("BestPflID", 0)
                    dicFields.Add("Bemerk", "'" & strUmEinleseVorgang & "'")
                    dicFields.Add("LBID", lngLBID)
                    dicFields.Add("KalkArtID", 99)
                    dicFields.Add("VerwKostID", 0)
                    dicFields.Add("KalkStatus", 0)
                    dicFields.Add("AuftrErinnID", 0)
                    dicFields.Add("VerantwID", lngCouplePersID)
                    dicFields.Add("Datum", "'" & dtPZ_Datum.ToString & "'")
                    dicFields.Add("VerwKTRID", 0)
                    dicFields.Add("NKAbschnittID", lngNKAbschnittsID)
                    dicFields.Add("ClientID", lngEntityID)
                    dicFields.Add("Leistung", 0)
                    dicFields.Add("UserID", lngActUserID)
                    dicFields.Add("Year", lngActYear)
                    dicFields.Add("QuelleDBObjectID", lngActDBObjectID)
                    dicFields.Add("EinleseVorgang", "'" & strEinleseVorgangTB & "'")
                    dicFields.Add("InternBemerk", "'" & strBemerkung & "'")

                    ' The returned value is used as the KalkID for the person booking below.
                    intKalkID = InsertIntoWithResult("tblKalkulation", dicFields, tmpCon)

                    ' Books the person on the new report, from the start to the end time with a
                    ' break of 0 minutes.
                    Using cmdPerson As New SqlCommand("
                    EXECUTE [dbo].[TB_Insert_Pers_PWC] 
                    @KalkID = @pKalkID,
                    @PersID = @pPersID,
                    @dtVon = @pVon,
                    @dtBis = @pBis,
                    @Pause = @pPause", tmpCon)
                        cmdPerson.Parameters.AddWithValue("@pKalkID", intKalkID)
                        cmdPerson.Parameters.AddWithValue("@pPersID", lngCouplePersID)
                        cmdPerson.Parameters.AddWithValue("@pVon", FormatDateToSQLDateTime(dtPZk))
                        cmdPerson.Parameters.AddWithValue("@pBis", FormatDateToSQLDateTime(dtPZg))
                        cmdPerson.Parameters.AddWithValue("@pPause", dblMinutesBreak)
                        cmdPerson.ExecuteNonQuery()
                    End Using

                    ' This selects every KalkArtID 99 row of this user and DB object, not only the
                    ' one just inserted. Each of them is saved or deleted below.
                    strSQL = "SELECT [KalkID] FROM [dbo].[tblKalkulation] 
                    WHERE [UserID] = " & lngActUserID & " 
                    AND [QuelleDBObjectID] = " & lngActDBObjectID & " 
                    AND [KalkArtID] = 99"

                    Dim dr As IEnumerable = SQL.GetValuesFromSQL(strSQL, tmpCon)
                    If dr Is Nothing Then
                        lstRows.Add("Aus dieser Datei konnte kein Tagesbericht übernommen werden")
                    Else
                        For Each objKalk In dr
                            intKalkID = objKalk.ItemArray(0)
                            strSQL = "SELECT TOP (1) [KalkPersID] FROM [dbo].[tblKalkPersonal] WHERE [KalkID] = " & intKalkID
                            ' A nonzero result means the report has a personnel booking. It is
                            ' then saved through TB_Save, and counted only when its client is the
                            ' current client.
                            If SQL.GetSingleIntFromSQL(strSQL, tmpCon) Then
                                Using cmdSave As New SqlCommand("EXECUTE [dbo].[TB_Save] @KalkID = @KalkID", tmpCon)
                                    cmdSave.Parameters.AddWithValue("@KalkID", intKalkID)
                                    cmdSave.ExecuteNonQuery()
                                End Using
                                If lngActClientID = lngEntityID Then
                                    intTBCounter += 1
                                End If
                            Else
                                If lngActClientID = lngEntityID Then
                                    lstRows.Add("Datensatz existiert bereits oder es wurden keine Personalbuchungen gefunden. KalkID:" & intKalkID)
                                End If
                                ' Reports without personnel bookings are deleted. The message is
                                ' added only for the current client.
                                Using cmdDel As New SqlCommand("EXECUTE [dbo].[TB_Delete] @KalkID = @KalkID", tmpCon)
                                    cmdDel.Parameters.AddWithValue("@KalkID", intKalkID)
                                    cmdDel.ExecuteNonQuery()
                                End Using
                            End If
                        Next
                    End If
                End Using

                intEntryCounter += 1
            Next

            ' Any collected problem is shown together with the number of written reports. Without
            ' problems, a green status appears only if reports were written.
            If lstRows.Count > 0 Then
                Dim Message As String = ""
                For i As Integer = 0 To lstRows.Count - 1
                    Message &= lstRows(i) & vbNewLine
                Next
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es wurden " & intTBCounter & " Tagesberichte geschrieben und nachfolgende Fehler gefunden:" & vbNewLine & Message)
            Else
                If intTBCounter > 0 Then
                    ShowStatusInfo("Es wurden " & intTBCounter & " Tagesberichte eingelesen", "Green")
                End If
            End If

        Catch ex As Exception
            ' Any exception ends the row loop, and the Finally block still runs.
            MsgBox("Fehler in PWC_TagesberichteSchreiben: " & ex.Message)
        Finally
            ' This runs after every pass, even one that failed. Zuschlagsstunden is set to 1 only
            ' on the personnel rows of day reports written from this user's PWC reports.
            strSQL = "UPDATE [tbl Nachk Personal]
            SET [tbl Nachk Personal].[Zuschlagsstunden] = 1
            FROM [dbo].[tbl Nachkalkulation] INNER JOIN [dbo].[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
            WHERE [tbl Nachkalkulation].[KalkID] IN (SELECT [KalkID] FROM [dbo].[tblKalkulation] WHERE [InternBemerk] = @InternBemerk)"

            Using tmpCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using cmd As New SqlCommand(strSQL, tmpCon)
                    cmd.Parameters.AddWithValue("@InternBemerk", cmdDelRows)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Try
    End Sub


End Module
