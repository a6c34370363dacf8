Imports System.IO
Imports System.Net
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Threading
Imports System.IO.Compression
Imports System.Security.Policy
Imports System.Net.Http

''' <summary>
''' Acts as a launcher and updater for an application in its own directory, driven by Window_Loaded,
''' which calls StartAsync. StartAsync reads an ini file found in or above that directory and takes
''' the backend path from it. If the target process is not running and the backend answers within
''' five seconds, it refreshes add-on modules. Under one user domain it may also download a zip into
''' the backend module folder and unpack it there. It then copies that folder into the application
''' directory when the backend's Liesmich.txt is newer, launches the executable and shuts down. The
''' path fields are set in StartAsync before CopyFolder and Download_Initialized read them.
''' </summary>
Public Class MainWindow

    Private ReadOnly strCacheFTPPath As String = "ftp://<FTP_USER>@files.example/httpdocs/images/stories/Kunden_Dateien/ValtaRel/"
    Public ReadOnly strFTPUser As String = "<FTP_USER>"
    Public ReadOnly strFTPPassword As String = "<FTP_PASSWORD>"
    ''' <summary>
    ''' One URL serves two purposes: CheckTimeStamps reads its Last-Modified header, and
    ''' Download_Initialized downloads its body.
    ''' </summary>
    Private strDownloadFile As String = "https://updates.example/downloads/ValtaRel/ValtaRel.zip"

    ''' <summary>
    ''' Before each download, StartAsync sets this to a new GUID-named zip in the application
    ''' directory; Download_Initialized writes the file and deletes it in its Finally block.
    ''' </summary>
    Private strActDownloadDestFile As String
    ''' <summary>
    ''' Extraction target for Download_Initialized, which empties it first; it is only assigned in
    ''' the domain-specific branch of StartAsync.
    ''' </summary>
    Private strDestPath As String
    ''' <summary>
    ''' Comes from the ini key backendpfad and passes through AddBackslash, so suffixes such as
    ''' "FE\Module\ValtaRel" can be appended directly.
    ''' </summary>
    Private strBackendPath As String
    ''' <summary>
    ''' AppDomain base directory, which ends in a backslash, so file names are appended without a
    ''' separator.
    ''' </summary>
    Private strActApplicationPath As String
    Private lngActClientID As Long

    Private boolUpdate As Boolean
    ''' <summary>
    ''' True only when FileExistsWithTimeOut saw the backend directory within its timeout; it gates
    ''' the module update, the download and copy steps, and the short delay before launch.
    ''' </summary>
    Private boolCheckBackendPath As Boolean

    Private ReadOnly TimerLoading As New DispatcherTimer()


    ''' <summary>
    ''' Setzt die Loading-Anzeige
    ''' </summary>
    ''' <param name="Content"></param>
    ''' <remarks></remarks>
    Private Sub SetLoading(Content As String)

        lblLoading.Content = Content
        ' Forces a layout pass so the label's size follows the new text before the caller goes on
        ' to synchronous work.
        lblLoading.UpdateLayout()

    End Sub

    ''' <summary>
    ''' Update der MK.ini
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateINI()

        ' Merges MK.ini files: the backend copy fixes which keys exist and their order, and the
        ' local copy supplies values. For example, backend "Port=1" with local "Port=5" gives
        ' "Port=5"; a key missing locally keeps the backend value; keys found only locally are
        ' dropped.
        If File.Exists(strBackendPath & "MK_Update\MK.ini") Then

            Dim lstOldLines As New List(Of String)
            Dim strFields() As String
            Dim strNewFields() As String

            Dim sw As StreamWriter

            Dim boolFound As Boolean = False

            ' A leftover temp file from an earlier run is removed before a new one is written.
            If File.Exists(strActApplicationPath & "newini.ini") Then
                File.Delete(strActApplicationPath & "newini.ini")
            End If

            ' Prüfung ob alte Felder nicht mehr in der neuen Datei vorhanden sind
            ' Erst in lstOldLines einlesen, damit ich Dateien nicht wechseln muss

            For Each strRow In IO.File.ReadAllLines(strActApplicationPath & "MK.ini")
                lstOldLines.Add(strRow)
            Next

            sw = My.Computer.FileSystem.OpenTextFileWriter(strActApplicationPath & "newini.ini", append:=False)

            ' Jetzt die bestehenden Werte auch in die neue MK.ini Datei übernehmen

            For Each strRow In IO.File.ReadAllLines(strBackendPath & "MK_Update\MK.ini")

                ' Lines without "=", such as section headers or comments, are written through
                ' unchanged.
                If strRow.Contains("=") Then

                    boolFound = False

                    ' Splitting on every "=" means a value that itself contains "=" gives more
                    ' than two fields, so "Conn=a=b" is written as "Conn=" by the Else branches
                    ' below.
                    strNewFields = strRow.Split("="c)

                    For Each strAlt In lstOldLines

                        strFields = strAlt.Split("="c)

                        ' The match is exact and case-sensitive, so "Port =1" and "Port=1" are
                        ' treated as different keys.
                        If strNewFields(0) = strFields(0) Then
                            If strFields.Count = 2 Then
                                sw.WriteLine(strNewFields(0) & "=" & strFields(1))
                            Else
                                sw.WriteLine(strNewFields(0) & "=")
                            End If
                            boolFound = True
                            ' When the local file repeats a key, only its first occurrence
                            ' supplies the value.
                            Exit For
                        End If

                    Next

                    If Not boolFound Then
                        If strNewFields.Count = 2 Then
                            sw.WriteLine(strNewFields(0) & "=" & strNewFields(1))
                        Else
                            sw.WriteLine(strNewFields(0) & "=")
                        End If
                    End If

                Else

                    sw.WriteLine(strRow)

                End If

            Next

            ' Closing flushes the writer, which must happen before the temp file replaces MK.ini.
            sw.Close()

            If File.Exists(strActApplicationPath & "newini.ini") Then

                ' The old file is deleted first because File.Move fails when the destination
                ' already exists.
                File.Delete(strActApplicationPath & "MK.ini")
                File.Move(strActApplicationPath & "newini.ini", strActApplicationPath & "MK.ini")

            End If

        End If

    End Sub


    ''' <summary>
    ''' Kopiert den Inhalt von einem Zielordner in einen neuen Unterordner
    ''' </summary>
    ''' <param name="sSrcPath">Ausgangsordner</param>
    ''' <param name="sDestPath">Zielpfad</param>
    ''' <param name="bSubFolder">Unterordner mit kopieren (ja/nein)</param>
    ''' <param name="bOverWrite">Überschreibt vorhande Dateien mit gleichem Namen (ja/nein)</param>
    ''' <returns></returns>
    ''' <remarks>Kein Download, da alles nur im Netzwerk abläuft</remarks>
    Public Function CopyFolder(sSrcPath As String, sDestPath As String, Optional bSubFolder As Boolean = True, Optional bOverWrite As Boolean = True) As Boolean

        ' Copies the top-level files, then each subfolder, updating the progress bar and labels
        ' along the way. Any exception stops the copy and returns False; files already copied stay
        ' in place.
        Dim sArrFiles As String()
        Dim sFile As String
        Dim bIsRun As Boolean = True

        ' GetFiles is not recursive; subfolders are handled by the second loop.
        sArrFiles = System.IO.Directory.GetFiles(sSrcPath)

        PGLoading.Value = 0
        SP_Update.Visibility = System.Windows.Visibility.Visible
        PGLoading.Visibility = System.Windows.Visibility.Visible

        Thread.Sleep(250)

        Try

            For i As Integer = 0 To sArrFiles.Length - 1 Step 1
                sFile = sArrFiles(i).Substring(sArrFiles(i).LastIndexOf("\") + 1)

                ' The named ini file is never copied, so the local configuration survives the
                ' update.
                If sFile.ToLower <> "cyneren.ini" Then ' Nicht ersetzen

                    ' With bOverWrite False, files already present in the destination are skipped.
                    If bOverWrite Or Not System.IO.File.Exists(sDestPath & "\" & sFile) Then
                        If sFile.ToLower <> "evtalor.exe" Then
                            IO.File.Copy(sArrFiles(i), sDestPath & sFile, True)
                        Else
                            ' The file evtalor.exe is not replaced in place; it is written under
                            ' the name "EvtaLor.exe_Update" instead.
                            IO.File.Copy(sArrFiles(i), sDestPath & Replace(sFile.ToLower, "evtalor.exe", "EvtaLor.exe_Update"), True)
                        End If

                        lblLoading_Process.Content = "Dateien aktualisieren (" & sFile & ")"
                        PGLoading.Value = i * 100 / sArrFiles.Length
                        ' DoEvents pumps the message queue so the label and progress bar repaint
                        ' while this loop holds the UI thread.
                        System.Windows.Forms.Application.DoEvents()
                        Thread.Sleep(10)
                    End If

                End If
            Next

            PGLoading.Value = 100

            If bSubFolder = True Then

                Dim sArrFolders As String() = System.IO.Directory.GetDirectories(sSrcPath)

                For i As Integer = 0 To sArrFolders.Length - 1 Step 1

                    ' A source subfolder equal to the destination is skipped, so a destination
                    ' inside the source is not copied into itself.
                    If sArrFolders(i) <> sDestPath Then

                        Dim folderName = sArrFolders(i).Substring(sArrFolders(i).LastIndexOf("\") + 1)

                        ' The dll folder is mirrored with robocopy /MIR, which also removes
                        ' destination files that are absent from the source (/R:1 /W:5 means one
                        ' retry after five seconds). Other folders are merged with overwrite.
                        If folderName.ToLower = "dll" Then

                            ' Both paths are quoted so that spaces in them survive argument
                            ' parsing.
                            Dim robocopyCommand As String = String.Format("""{0}"" ""{1}"" /MIR /R:1 /W:5", sArrFolders(i), sDestPath & "\" & folderName)

                            StartRobocopy(robocopyCommand)
                            lblLoading_Process.Content = "DLL-Dateien aktualisieren (" & folderName & ")"

                        Else
                            My.Computer.FileSystem.CopyDirectory(sArrFolders(i), sDestPath & folderName, True)
                            lblLoading_Process.Content = "Dateien aktualisieren (" & folderName & ")"
                        End If

                        System.Windows.Forms.Application.DoEvents()
                        Thread.Sleep(10)
                    End If
                Next

            End If

        Catch ex As Exception
            bIsRun = False
        End Try

        lblLoading_Process.Content = ""

        Return bIsRun

    End Function

    ''' <summary>
    ''' Führt den Robocopy-Befehl aus und wartet auf dessen Ende.
    ''' </summary>
    ''' <param name="robocopyArgs">Robocopy Kommandozeilenargumente</param>
    ''' <remarks>
    ''' Zum Beispiel: StartRobocopy("C:\Quelle C:\Ziel /MIR /R:1 /W:5")
    ''' </remarks>
    Public Sub StartRobocopy(robocopyArgs As String)

        ' Runs robocopy without a window and blocks the caller until it exits. If it cannot start,
        ' the message is written to the console and swallowed, so CopyFolder still counts the step
        ' as done; the robocopy exit code does not affect any result.
        Using proc As New Process()
            Try
                proc.StartInfo.FileName = "robocopy"
                proc.StartInfo.Arguments = robocopyArgs
                proc.StartInfo.UseShellExecute = False
                proc.StartInfo.CreateNoWindow = True

                proc.Start()
                proc.WaitForExit()

                ' Falls gewünscht: ExitCode prüfen
                Dim exitCode As Integer = proc.ExitCode
            Catch ex As Exception
                Console.WriteLine($"Fehler: {ex.Message}")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Cleans old runtime files out of the application directory. It removes folders with the
    ''' "ArcGISRuntime100." prefix, then "RuntimeCoreNet100_" dlls, then any RuntimeCoreNet*.dll not
    ''' starting with "RuntimeCoreNet200_". For example, RuntimeCoreNet150_x.dll is deleted and
    ''' RuntimeCoreNet200_x.dll is kept. Each delete swallows its own error, so one locked item does
    ''' not stop the rest.
    ''' </summary>
    Private Sub DeleteOldDLLs()

        Dim targetFolder = strActApplicationPath

        Dim directories = Directory.GetDirectories(targetFolder)
        For Each dirPath In directories
            Dim folderName = Path.GetFileName(dirPath)
            If folderName.StartsWith("ArcGISRuntime100.") Then
                Try
                    Directory.Delete(dirPath, True)
                Catch ex As Exception
                    ' Nichts machen
                End Try
            End If
        Next

        Dim dllFiles = Directory.GetFiles(targetFolder, "*.dll")
        For Each dllFile In dllFiles
            Dim filename = Path.GetFileName(dllFile)
            If filename.StartsWith("RuntimeCoreNet100_") Then
                Try
                    File.Delete(dllFile)
                Catch ex As Exception
                    ' Nichts machen
                End Try
            End If
        Next

        Dim dllFiles2 = Directory.GetFiles(targetFolder, "RuntimeCoreNet*.dll")
        For Each dllFile In dllFiles2
            Dim filename = Path.GetFileName(dllFile)
            If Not filename.StartsWith("RuntimeCoreNet200_") Then
                Try
                    File.Delete(dllFile)
                Catch ex As Exception
                    ' Nichts machen
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empties a folder tree but keeps every FAQ.zip, so any folder that still holds one, and all
    ''' its parents, survive. A failure at any depth is wrapped in an IOException and re-wrapped at
    ''' each level up; Download_Initialized catches it and aborts before extraction.
    ''' </summary>
    Private Sub DeleteAllFilesAndFolders(DeleteFolder As String)

        If Directory.Exists(DeleteFolder) Then
            Try
                ' Erst alle Dateien löschen
                For Each datei As String In Directory.GetFiles(DeleteFolder)
                    ' FAQ.zip NICHT löschen (zum Schluss im FAQ Ordner enthalten)
                    If Not String.Equals(IO.Path.GetFileName(datei), "FAQ.zip", StringComparison.OrdinalIgnoreCase) Then
                        File.Delete(datei)
                    End If
                Next

                ' Dann Unterverzeichnisse rekursiv bearbeiten
                For Each subDir As String In Directory.GetDirectories(DeleteFolder)
                    DeleteAllFilesAndFolders(subDir)
                Next

                ' Falls der Ordner danach leer ist, ihn ebenfalls löschen
                If Not Directory.EnumerateFileSystemEntries(DeleteFolder).Any() Then
                    ' Without the recursive flag, Directory.Delete only removes a folder that is
                    ' already empty, which the check above ensures.
                    Directory.Delete(DeleteFolder)
                End If
            Catch ex As Exception
                Throw New IOException($"Der Updateordner '{DeleteFolder}' konnte nicht bereinigt werden.", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks one ini file: Config.ini in the base directory, or else each fallback name in turn
    ''' (then tb.ini, mk.ini, sk.ini). Each name is tried one, two and three GetParent steps up.
    ''' Because the base directory ends in a backslash, the first GetParent returns the directory
    ''' itself. For "C:\A\B\" the candidates are "C:\A\B", "C:\A" and "C:\".
    ''' </summary>
    Public Function ReadIni(ByVal strBaseDirectory As String) As Dictionary(Of String, String)

        Dim Result As New Dictionary(Of String, String)
        Dim strIniFile As String

        If File.Exists(strBaseDirectory & "\Config.ini") Then
            strIniFile = strBaseDirectory & "\Config.ini"
        Else

            If File.Exists(IO.Directory.GetParent(strBaseDirectory).ToString & "\cyneren.ini") Then
                strIniFile = IO.Directory.GetParent(strBaseDirectory).ToString & "\cyneren.ini"
            ElseIf File.Exists(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\cyneren.ini") Then
                strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\cyneren.ini"
            Else
                strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\cyneren.ini"
                ' An empty string marks "not found" and lets the next file name be tried.
                If Not File.Exists(strIniFile) Then strIniFile = ""
            End If

            If Len(strIniFile) = 0 Then
                If File.Exists(IO.Directory.GetParent(strBaseDirectory).ToString & "\tb.ini") Then
                    strIniFile = IO.Directory.GetParent(strBaseDirectory).ToString & "\tb.ini"
                ElseIf File.Exists(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\tb.ini") Then
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\tb.ini"
                Else
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\tb.ini"
                    If Not File.Exists(strIniFile) Then strIniFile = ""
                End If
            End If

            If Len(strIniFile) = 0 Then
                If File.Exists(IO.Directory.GetParent(strBaseDirectory).ToString & "\mk.ini") Then
                    strIniFile = IO.Directory.GetParent(strBaseDirectory).ToString & "\mk.ini"
                ElseIf File.Exists(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\mk.ini") Then
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\mk.ini"
                Else
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\mk.ini"
                    If Not File.Exists(strIniFile) Then strIniFile = ""
                End If
            End If

            If Len(strIniFile) = 0 Then
                If File.Exists(IO.Directory.GetParent(strBaseDirectory).ToString & "\sk.ini") Then
                    strIniFile = IO.Directory.GetParent(strBaseDirectory).ToString & "\sk.ini"
                ElseIf File.Exists(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\sk.ini") Then
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString & "\sk.ini"
                Else
                    strIniFile = IO.Directory.GetParent(IO.Directory.GetParent(IO.Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\sk.ini"
                    If Not File.Exists(strIniFile) Then strIniFile = ""
                End If
            End If

        End If

        ' If no file was found, an empty dictionary is returned; StartAsync treats that like a
        ' missing configuration.
        If Len(strIniFile) > 0 Then

            Try
                For Each strRow In System.IO.File.ReadAllLines(strIniFile)

                    Dim strLine As String
                    ' The whole line is lowercased, so values such as paths and server names come
                    ' back in lower case. One space on each side of "=" is removed; "key  =v"
                    ' still keeps a space and matches no key.
                    strLine = Replace(Replace(strRow.ToLower, " =", "="), "= ", "=")

                    ' Hyphenated key spellings are normalized, so both spellings land under the
                    ' same key.
                    strLine = Replace(strLine, "backend-pfad", "backendpfad")
                    strLine = Replace(strLine, "frontend-pfad", "frontendpfad")

                    ' Dictionary.Add throws on a repeated key. Only FileNotFoundException is
                    ' caught here, so a duplicate reaches Window_Loaded, which then shuts down.
                    If Strings.Left(strLine, 7) = "server=" Then
                        Result.Add("server", strLine.Substring(7))
                    End If

                    If Strings.Left(strLine, 9) = "database=" Then
                        Result.Add("database", strLine.Substring(9))
                    End If

                    If Strings.Left(strLine, 12) = "backendpfad=" Then
                        Dim varResult = strLine.Substring(12)
                        varResult = AddBackslash(varResult)
                        Result.Add("backendpfad", varResult)
                    End If

                    If Strings.Left(strLine, 13) = "frontendpfad=" Then
                        Dim varResult = strLine.Substring(13)
                        ' Frontend paths expand %VARIABLES% before the trailing backslash is
                        ' added; backendpfad does not.
                        varResult = Environment.ExpandEnvironmentVariables(varResult)
                        varResult = AddBackslash(varResult)
                        Result.Add("frontendpfad", varResult)
                    End If

                    If Strings.Left(strLine, 18) = "frontendbasispfad=" Then
                        Dim varResult = strLine.Substring(18)
                        varResult = Environment.ExpandEnvironmentVariables(varResult)
                        varResult = AddBackslash(varResult)
                        Result.Add("frontendbasispfad", varResult)
                    End If

                    If Strings.Left(strLine, 9) = "clientid=" Then
                        Dim varResult = strLine.Substring(9)
                        varResult = Environment.ExpandEnvironmentVariables(varResult)
                        Result.Add("clientid", varResult)
                    End If

                    If Strings.Left(strLine, 9) = "istablet=" Then
                        Dim varResult = strLine.Substring(9)
                        varResult = Environment.ExpandEnvironmentVariables(varResult)
                        Result.Add("istablet", varResult)
                    End If

                    If Strings.Left(strLine, 10) = "touchmode=" Then
                        Dim varResult = strLine.Substring(10)
                        varResult = Environment.ExpandEnvironmentVariables(varResult)
                        Result.Add("touchmode", varResult)
                    End If

                Next

                ' The template path is the ini file path with the fallback ini name removed, plus
                ' ExcelReports. For example, "C:\A\" plus that file name gives
                ' "C:\A\ExcelReports\".
                Result.Add("templatepath", Replace(strIniFile, "cyneren.ini", "") & "ExcelReports\")

            Catch ex As FileNotFoundException
                ' A file that vanishes between the existence check and the read gives Nothing;
                ' StartAsync handles Nothing like an empty result.
                Return Nothing
            End Try
        End If

        Return Result
    End Function

    'True = Datei existiert
    Public Function FileExistsWithTimeOut(ByVal strfile As String, strDirectory As String, ByVal timeOut As Integer) As Boolean
        ' Checks for the file, or the directory when strfile is empty, on a background thread, so
        ' an unreachable network path blocks for at most timeOut ms. Both arguments shorter than
        ' two characters give False. StartAsync passes "", the backend path and 5000.
        If Len(strfile & vbNullString) <= 1 And Len(strDirectory & vbNullString) <= 1 Then Return False
        Try
            Dim result = False
            Dim checkthread As Thread
            If Len(strfile & vbNullString) > 0 Then
                checkthread = New Thread(Sub() result = File.Exists(strfile))
            Else
                checkthread = New Thread(Sub() result = Directory.Exists(strDirectory))
            End If
            checkthread.IsBackground = True
            checkthread.Start()

            ' Join returns False when the probe is still running after the timeout; the result is
            ' then False, and the background thread is left to finish without keeping the process
            ' alive.
            If Not checkthread.Join(timeOut) Then Return False
            Return result

        Catch ex2 As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ergänz den Pfad um einen Backslash falls das Zeichen fehlt.
    ''' </summary>
    ''' <param name="strpath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddBackslash(ByVal strpath As String) As String

        ' Nothing or an empty string comes back unchanged; "C:\x" becomes "C:\x\", and "C:\x\"
        ' stays as it is.
        If Len(strpath & vbNullString) > 0 Then
            If strpath.Substring(strpath.Length - 1, 1) = "\" Then
                Return strpath
            Else
                Return strpath & "\"
            End If
        Else
            Return strpath
        End If

    End Function

    ''' <summary>
    ''' Prüft der Download Zeitstempel des Elements vom Server und vergleicht diesen mit dem vorhandenen
    ''' Download nur wenn remote neuer ist, als lokal
    ''' </summary>
    ''' <param name="strDownloadFile">URL für Remote-Download</param>
    ''' <param name="strDestPath">Lokales Zielverzeichnis zur Prüfung</param>
    ''' <returns>True wenn urpsrüngliche location neuer ist.  Dann ist ein Download notwendig. False, wenn Downloadversion nicht neuer ist.  Grund für False: Bestehende Version aktueller oder Download zur ursprünglichen Datei rückdatieren</returns>
    ''' <remarks></remarks>
    Public Async Function CheckTimeStamps(strDownloadFile As String, strDestPath As String) As Task(Of Boolean)
        ' Only the response headers are needed, so the stream is opened and closed at once. The
        ' remote Last-Modified, read as UTC, is compared with the destination directory's last
        ' write time in UTC, which changes when entries are added or removed there, for example
        ' after extraction. A missing header, a parse failure or any error gives False, so no
        ' download happens.
        Try
            Using webClient As New WebClient()
                webClient.Credentials = New NetworkCredential(strFTPUser, strFTPPassword)

                Dim remoteTimestampStr As String
                Dim remoteTimestamp As DateTimeOffset
                Dim localTimestamp As DateTime

                Using fileStream = Await webClient.OpenReadTaskAsync(New Uri(strDownloadFile))
                End Using

                remoteTimestampStr = webClient.ResponseHeaders?("Last-Modified")
                If String.IsNullOrWhiteSpace(remoteTimestampStr) OrElse Not DateTimeOffset.TryParse(remoteTimestampStr, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, remoteTimestamp) Then
                    Return False
                End If

                localTimestamp = Directory.GetLastWriteTimeUtc(strDestPath)

                Return remoteTimestamp.UtcDateTime > localTimestamp
            End Using

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Streams the update zip to strActDownloadDestFile in 8 KB blocks while showing progress. It
    ''' checks that the zip has entries, empties strDestPath and extracts into it. Any failure shows
    ''' its message in lblLoading and returns False, and the temp zip is removed on every path.
    ''' </summary>
    Private Async Function Download_Initialized() As Task(Of Boolean)
        Me.lblLoading.Content = "Update wird heruntergeladen..."
        Me.lblLoading_Process.Content = "Download initialisieren..."

        PGLoading.Value = 0
        SP_Update.Visibility = Windows.Visibility.Visible

        Try
            Dim handler = New HttpClientHandler() With {
            .Credentials = New NetworkCredential(strFTPUser, strFTPPassword)
        }

            Using httpClient As New HttpClient(handler)
                Dim contentLength As Long = 0
                Dim totalPastBytes As Long = 0
                Dim valueHTTP As HttpResponseMessage
                Dim stream As Stream

                ' ResponseHeadersRead returns once the headers arrive, so the body is streamed
                ' rather than buffered in memory.
                valueHTTP = Await httpClient.GetAsync(strDownloadFile, HttpCompletionOption.ResponseHeadersRead)

                Using valueHTTP
                    valueHTTP.EnsureSuccessStatusCode()
                    ' Without a Content-Length header the length stays 0 and the percentage
                    ' updates are skipped.
                    contentLength = If(valueHTTP.Content.Headers.ContentLength, 0)

                    stream = Await valueHTTP.Content.ReadAsStreamAsync()

                    Using stream
                        Using fs As FileStream = File.Create(strActDownloadDestFile)
                            Dim buffer As Byte() = New Byte(8191) {}
                            Dim bytesRead As Integer
                            Do
                                bytesRead = Await stream.ReadAsync(buffer, 0, buffer.Length)
                                If bytesRead = 0 Then Exit Do

                                Await fs.WriteAsync(buffer, 0, bytesRead)
                                totalPastBytes += bytesRead

                                If contentLength > 0 Then
                                    ' For example, 4,096,000 of 8,192,000 bytes gives 50.
                                    Dim percentage As Integer = CInt(totalPastBytes * 100 / contentLength)
                                    PGLoading.Value = percentage
                                    lblLoading_Process.Content = $"{percentage}%"
                                End If
                            Loop
                        End Using
                    End Using
                End Using
            End Using

            ' Prüfe, ob ZIP gültig ist
            Using archive As ZipArchive = ZipFile.OpenRead(strActDownloadDestFile)
                ' OpenRead throws for data that is not a zip, and an empty archive is rejected
                ' here; both happen before anything in strDestPath is deleted.
                If archive.Entries.Count = 0 Then
                    Throw New InvalidDataException("Die heruntergeladene Update-Datei ist leer.")
                End If
            End Using

            ' Entpackung mit Ladeanzeige
            Me.lblLoading.Content = "Update wird entpackt..."
            Await Task.Delay(300) ' Zeit zum Anzeigen

            ' The folder is cleared first because this ExtractToDirectory overload throws when a
            ' target file already exists.
            DeleteAllFilesAndFolders(strDestPath)
            Await Task.Delay(500)

            ZipFile.ExtractToDirectory(strActDownloadDestFile, strDestPath)

            ' The panel is hidden only on success; on failure the error text stays visible.
            SP_Update.Visibility = Windows.Visibility.Hidden
            Return True

        Catch ex As Exception
            Me.lblLoading.Content = $"Fehler: {ex.Message}"
            Return False
        Finally
            Try
                If File.Exists(strActDownloadDestFile) Then
                    File.Delete(strActDownloadDestFile)
                End If
            Catch ignore As Exception
                ' Ignorieren
            End Try
        End Try
    End Function

    Private Async Function Download_Initialized2() As Task(Of Boolean)

        ' Returns the same result as Download_Initialized and adds nothing of its own.
        Return Await Download_Initialized()

    End Function

    Private Async Function ShowLoadingMessageAsync(message As String, Optional durationMilliseconds As Integer = 2000) As Task
        ' Shows the message in red for the given time and then restores the original brush; the
        ' text itself stays on the label.
        Dim originalColor = lblLoading.Foreground
        lblLoading.Foreground = Brushes.IndianRed
        lblLoading.Content = message
        lblLoading.UpdateLayout()

        Await Task.Delay(durationMilliseconds)

        lblLoading.Foreground = originalColor
    End Function

    ''' <summary>
    ''' As an Async Sub event handler it catches every exception from StartAsync itself, shows a
    ''' notice for three seconds and exits. On success StartAsync shuts the application down itself.
    ''' </summary>
    Private Async Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        SP_Update.Visibility = Windows.Visibility.Hidden
        lblLoading.Content = Application.Current.Resources().Item("ApplicationTitle") & " auf Updates prüfen..."

        ' Sicherheitshalber, gegen 'Flackern'
        Await Task.Delay(1)

        Dim startException As Exception = Nothing

        Try
            Await StartAsync()
        Catch ex As Exception
            startException = ex
        End Try

        If startException IsNot Nothing Then
            Await ShowLoadingMessageAsync("ValtaRel konnte nicht gestartet werden.", 3000)
            Application.Current.Shutdown()
        End If

    End Sub

    ''' <summary>
    ''' Copies strFolder into the application directory using CopyFolder's defaults (subfolders
    ''' included, files overwritten). A failure only shows a notice; the caller goes on to launch
    ''' either way.
    ''' </summary>
    Private Async Function UpdateAsync(strFolder As String) As Task
        Me.boolUpdate = True

        If boolUpdate Then
            SetLoading("Update wird eingespielt...")
            If CopyFolder(strFolder, strActApplicationPath) = False Then
                Await ShowLoadingMessageAsync("Update konnte nicht vollständig eingespielt werden.", 2000)
                Return
            End If
        End If
    End Function

    Private Async Function StartAsync() As Task
        ' The base directory ends in a backslash, which the string concatenations below rely on.
        strActApplicationPath = AppDomain.CurrentDomain.BaseDirectory
        Dim boolRunning As Boolean = False

        ' Prüfen ob ValtaRel bereits läuft
        If (System.Diagnostics.Process.GetProcessesByName("ValtaRel").Length > 0) Then
            boolRunning = True
        End If

        Dim strBackUpTimestamp As String = Nothing
        Dim strActTimestamp As String = Nothing

        'Alte DLLs löschen
        DeleteOldDLLs()

        ' DeleteOldDLLs has already run at this point, so the runtime cleanup happens even when no
        ' configuration is found.
        Dim dictIniData = ReadIni(AppDomain.CurrentDomain.BaseDirectory)  'Lesen der ini-Datei

        ' Without configuration the launcher stops here and never starts the executable.
        If dictIniData Is Nothing OrElse dictIniData.Count = 0 Then
            Await ShowLoadingMessageAsync("Keine Konfigurationsdatei gefunden.", 3000)
            Application.Current.Shutdown()
            Exit Function
        End If

        ' If the key is missing, strBackendPath stays Nothing, FileExistsWithTimeOut returns False
        ' and every backend step is skipped.
        If dictIniData.ContainsKey("backendpfad") Then
            strBackendPath = dictIniData.Item("backendpfad")
        End If

        Try
            ' An unreachable share costs at most five seconds here and is then treated as
            ' unavailable.
            If FileExistsWithTimeOut("", strBackendPath, 5000) Then
                boolCheckBackendPath = True

                'Existiert der Ordner für die Installation im Backend
                If Not Directory.Exists(strBackendPath & "FE\Module\ValtaRel") Then
                    ' Nein, dann anlegen
                    Directory.CreateDirectory(strBackendPath & "FE\Module\ValtaRel")
                End If
            Else
                boolCheckBackendPath = False
            End If
        Catch ex As Exception

        End Try

        ' 📌 Jetzt Modul-Update starten
        If Not boolRunning AndAlso boolCheckBackendPath Then
            ' CopyUpdateModule runs on a worker thread so the UI stays responsive; it gets the
            ' backend path and the application directory's grandparent. A False result only shows
            ' a notice.
            Dim updater As New clsModuleUpdater()
            Dim currentDir As String = strActApplicationPath.TrimEnd("\"c)
            ' For "C:\A\B\App\": trimmed to "C:\A\B\App", then the parent is "C:\A\B" and the
            ' grandparent "C:\A".
            Dim parentDir As String = IO.Directory.GetParent(IO.Directory.GetParent(currentDir).FullName).FullName

            Dim success As Boolean = Await Task.Run(Function() updater.CopyUpdateModule(strBackendPath, parentDir))
            If Not success Then
                ' Meldung anzeigen
                Await ShowLoadingMessageAsync("Zusatzmodule nicht vollständig aktualisiert – vorhandener Stand wird verwendet.", 2000)
            End If

            ' The download path runs only when the Windows user domain name, compared
            ' case-insensitively, equals this value.
            If Environment.UserDomainName.ToLower = "cyneren" Then
                strDestPath = strBackendPath & "FE\Module\ValtaRel"

                ' Wenn kein Ordner vorhanden ist, direkt laden
                If Directory.GetFiles(strDestPath).Length = 0 Then

                    ' A GUID in "N" format gives a unique 32-hex-digit name, so the download never
                    ' collides with a leftover zip.
                    strActDownloadDestFile = IO.Path.Combine(strActApplicationPath, $"ValtaRel_{Guid.NewGuid():N}.zip")

                    Dim result As Boolean = Await Download_Initialized2()
                    If result = False Then
                        Await ShowLoadingMessageAsync("Update fehlgeschlagen – lokale Version wird gestartet.", 2000)
                    End If

                Else
                    'Dann Zeitstempel checken
                    Dim result As Boolean
                    ' An existing module folder is only replaced when the server copy is newer;
                    ' any check error counts as "not newer".
                    result = Await CheckTimeStamps(strDownloadFile, strDestPath)

                    If result Then

                        strActDownloadDestFile = IO.Path.Combine(strActApplicationPath, $"ValtaRel_{Guid.NewGuid():N}.zip")

                        Dim downloadResult As Boolean
                        downloadResult = Await Download_Initialized()

                        If downloadResult = False Then
                            Await ShowLoadingMessageAsync("Update fehlgeschlagen – lokale Version wird gestartet.", 2000)
                        End If
                    End If
                End If

            End If

            'Gibt es die Datei in beiden Verzeichnissen?
            If File.Exists(strBackendPath & "FE\Module\ValtaRel\Liesmich.txt") Then
                ' Liesmich.txt serves as the version marker; its timestamp is stored as a string
                ' in the current culture's format.
                Dim dtInfo As New FileInfo(strBackendPath & "FE\Module\ValtaRel\Liesmich.txt")
                strBackUpTimestamp = dtInfo.LastWriteTime
            End If

            If File.Exists(strActApplicationPath & "Liesmich.txt") Then
                Dim dtInfo As New FileInfo(strActApplicationPath & "Liesmich.txt")
                strActTimestamp = dtInfo.LastWriteTime
            End If

            'Update kopieren
            If Not IsNothing(strBackUpTimestamp) Then
                If IsNothing(strActTimestamp) Then
                    ' A missing local marker is given a fixed old date so that any backend marker
                    ' counts as newer and the copy runs.
                    strActTimestamp = "01.01.1900"
                End If

                If Not IsNothing(strActTimestamp) Then
                    ' CDate parses both strings back with the same culture that produced them, so
                    ' the dates compare correctly.
                    If CDate(strBackUpTimestamp) > CDate(strActTimestamp) Then
                        Await UpdateAsync(strBackendPath & "FE\Module\ValtaRel")
                    End If
                End If
            End If

        End If

        SetLoading(Application.Current.Resources().Item("ApplicationTitle") & " wird gestartet...")

        ' The short pause runs only when backend work may have happened.
        If boolCheckBackendPath Then Await System.Threading.Tasks.Task.Delay(100)

        If File.Exists(strActApplicationPath & "ValtaRel.exe") Then
            Dim strArgument As String = ""
            ' Only the first real command-line argument is forwarded, since index 0 is the
            ' launcher's own path. It is split on "|" and joined again, with the trailing "|"
            ' removed, so "a|b" is passed on as "a|b".
            If Environment.GetCommandLineArgs().Length > 1 Then
                If Len(Environment.GetCommandLineArgs()(1) & vbNullString) > 0 Then
                    Dim strArg() As String = Split(Environment.GetCommandLineArgs()(1), "|")
                    For i As Integer = 0 To (strArg.Count - 1)
                        strArgument = strArgument & strArg(i) & "|"
                    Next
                    If Len(strArgument) > 0 Then
                        strArgument = Strings.Left(strArgument, Len(strArgument) - 1)
                    End If
                End If
            End If
            Process.Start(strActApplicationPath & "ValtaRel.exe", strArgument)
        Else
            Await ShowLoadingMessageAsync("ValtaRel.exe wurde nicht gefunden.", 3000)
        End If

        ' The launcher exits whether or not the executable was found.
        Application.Current.Shutdown()

    End Function
End Class
