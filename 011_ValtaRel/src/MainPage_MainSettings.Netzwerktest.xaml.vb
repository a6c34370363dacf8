Imports System.Data.SqlClient
Imports ValtaRel.ModImages
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Class MainPage_MainSettings
    Inherits Page

    Private Async Sub MI_DeletePic_Click(sender As Object, e As RoutedEventArgs)
        ' The picture is deleted only after the user confirms with "Ja". Both the main window's
        ' image and this page's image are then refreshed.
        If Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Bild entfernen", "Möchten Sie das Bild wirklich entfernen?", "Ja", "Nein", "", "", 0) = True Then
            ModImages.DeleteImage(26, lngActUserID)
            ModImages.SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)
            ModImages.SetImage(brdUserImage, 26, lngActUserID, strActUsername, Nothing)
        End If
    End Sub

    Private Async Sub btnNetworkPerformane_Click(sender As Object, e As RoutedEventArgs)

        Me.Dispatcher.InvokeAsync(Sub() TestPingLatency())

    End Sub

    ''' <summary>
    ''' Misst vereinfacht die Download-Geschwindigkeit, indem eine Datei von der angegebenen URL
    ''' schrittweise eingelesen wird. Die Implementierung orientiert sich an Mikrotiks bwtest.js:
    ''' - Es wird eine Chunk-Größe (z. B. 1 MB) festgelegt.
    ''' - In einer Schleife werden jeweils asynchron Daten gelesen.
    ''' - Die Gesamtsumme der übertragenen Bytes wird mit dem verstrichenen Zeitraum (in Sekunden) verrechnet.
    ''' - Am Ende wird die Geschwindigkeit in Mbit/s zurückgegeben.
    ''' </summary>
    ''' <param name="url">Die Test-URL (z. B. 'http://ipv4.download.thinkbroadband.com/20MB.zip')</param>
    ''' <returns>Download-Geschwindigkeit in Mbit/s</returns>
    Public Async Function TestNetworkSpeedAsync(ByVal url As String) As Task(Of Double)
        Try
            Using client As New HttpClient()
            ' Chunk-Größe, abgestimmt etwa auf 1 MB
            Dim chunkSize As Integer = 1048576
            Dim buffer As Byte()
            Dim totalBytesRead As Long = 0
            Dim sw As Stopwatch

            ' Starte die asynchrone Anfrage, ohne zunächst den gesamten Content zu puffern
            Using response As HttpResponseMessage = Await client.GetAsync(url, HttpCompletionOption.ResponseHeadersRead)
                response.EnsureSuccessStatusCode()
                ' Den Content als Stream holen
                Using stream = Await response.Content.ReadAsStreamAsync()
                    buffer = New Byte(chunkSize - 1) {}
                    ' Timing starts only after the headers have arrived and the stream is open, so
                    ' connection setup and server wait are not counted.
                    sw = Stopwatch.StartNew()
                    Dim bytesRead As Integer
                    Do
                        ' A read may return fewer bytes than the buffer holds. Only a return of 0
                        ' marks the end of the stream, and it adds nothing to the total.
                        bytesRead = Await stream.ReadAsync(buffer, 0, buffer.Length)
                        totalBytesRead += bytesRead
                    Loop While bytesRead > 0
                    sw.Stop()

                    Dim elapsedSeconds As Double = sw.Elapsed.TotalSeconds
                    ' Umrechnung: Bytes durch die verstrichene Zeit, dann in Bits und Megabits
                    Dim speedMbps As Double = totalBytesRead / elapsedSeconds * 8.0 / (1024 * 1024)
                    Return speedMbps
                End Using
            End Using
            End Using
        Catch ex As Exception
            ' Any failure yields 0.0, and the message goes only to the console.
            Console.WriteLine("Error: " & ex.Message)
            Return 0.0
        End Try

    End Function

    Public Async Function GetFolderStats(ByVal SearchPath As String,
                                         Optional ByVal includeSubdirs As Boolean = True,
                                         Optional ByVal sizeExtensions As IEnumerable(Of String) = Nothing) _
    As Task(Of List(Of String))

        Dim result As New List(Of String)

        ' Grundprüfung
        If Not Directory.Exists(SearchPath) Then
            result.Add("?")
            result.Add("?")
            result.Add("?")
            result.Add("?")
            result.Add("?")
            result.Add("?")
            result.Add("?")
            result.Add("?")
            Return result
        End If

        ' Interne Zähler und Variablen
        Dim totalDirs As Long = 0
        Dim totalFiles As Long = 0
        Dim currententrys As Long = 0
        Dim totalbytes As Long = 0
        Dim largestFileSize As Long = 0
        Dim largestFileName As String = "?"
        ' Allgemeine Endungsstatistik
        Dim extAllCount As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        ' Anzahl der Dateien je Ordner
        Dim folderFileCounts As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        ' Vorbereitung der Endungsfilter (wenn angegeben)
        Dim filterExt As HashSet(Of String) = Nothing
        Dim extSizes As Dictionary(Of String, Long) = Nothing
        ' Normalisation example: "pdf", " .PDF" and ".pdf" all become ".pdf". Blank entries are
        ' dropped and duplicates merge. A non-null but empty list produces no size section.
        If sizeExtensions IsNot Nothing Then
            filterExt = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each ext In sizeExtensions
                If Not String.IsNullOrWhiteSpace(ext) Then
                    Dim cleanExt As String = ext.Trim()
                    If Not cleanExt.StartsWith(".") Then
                        cleanExt = "." & cleanExt
                    End If
                    filterExt.Add(cleanExt.ToLowerInvariant())
                End If
            Next
            ' Every requested extension starts at 0. It is listed even when no file matches, and
            ' the += below needs no key check.
            extSizes = New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
            For Each fe In filterExt
                extSizes(fe) = 0
            Next
        End If

        ' Stack für einen Iterative Ordnertrawler
        Dim dirStack As New Stack(Of String)()
        dirStack.Push(SearchPath)

        ' Depth-first with an explicit stack instead of recursion, so deep trees cannot overflow
        ' the call stack. Visiting order does not affect the totals.
        While dirStack.Count > 0
            Dim currentDir As String = dirStack.Pop()
            ' The start folder itself is never counted as a folder.
            If Not String.Equals(currentDir, SearchPath, StringComparison.OrdinalIgnoreCase) Then
                totalDirs += 1
            End If
            ' Per-folder file count, reset for each popped folder.
            currententrys = 0

            ' Subdirectories verarbeiten
            If includeSubdirs Then
                Try
                    For Each subDir In Directory.EnumerateDirectories(currentDir)
                        Try
                            ' Prüfen, ob das Verzeichnis ein ReparsePoint (Junction, Symlink …) ist
                            Dim attrSub As FileAttributes = File.GetAttributes(subDir)
                            ' Junctions and symbolic links are not followed, so cycles and double
                            ' counting of their targets are avoided. A folder whose attributes
                            ' cannot be read is not entered.
                            If (attrSub And FileAttributes.ReparsePoint) = 0 Then
                                dirStack.Push(subDir)
                            End If
                        Catch
                            ' Falls bei der Prüfung ein Fehler auftritt, nicht weiter hinabsteigen
                        End Try
                    Next
                Catch
                    ' Unzugängliche Subverzeichnisse überspringen
                End Try
            End If

            ' Dateien im aktuellen Ordner verarbeiten.
            Try
                ' If enumeration fails partway, the files already counted stay in the totals.
                For Each filePath In Directory.EnumerateFiles(currentDir)
                    Try
                        Dim fi As New IO.FileInfo(filePath)
                        ' Both counts are raised before Length is read. A file whose size cannot
                        ' be read is still counted but adds no bytes.
                        totalFiles += 1
                        currententrys += 1
                        totalbytes += fi.Length
                        ' Strict comparison, so among equal sizes the first file seen wins. With
                        ' no file larger than 0 bytes the name stays "?".
                        If fi.Length > largestFileSize Then
                            largestFileSize = fi.Length
                            largestFileName = fi.FullName
                        End If

                        ' Ermittle die Endung (inkl. Punkt) aus dem Dateipfad
                        Dim ext As String = IO.Path.GetExtension(filePath)
                        If String.IsNullOrEmpty(ext) Then
                            ' Files without an extension are grouped under this label.
                            ext = "(ohne Erweiterung)"
                        End If
                        ext = ext.ToLowerInvariant()
                        ' Allgemeine Endungsstatistik erhöhen:
                        If extAllCount.ContainsKey(ext) Then
                            extAllCount(ext) += 1
                        Else
                            extAllCount(ext) = 1
                        End If

                        ' Falls Größenfilter aktiv: wenn die Endung in den gewünschten Größen liegt, aggregiere die Dateigröße.
                        If filterExt IsNot Nothing AndAlso filterExt.Contains(ext) Then
                            extSizes(ext) += fi.Length
                        End If
                    Catch
                        ' Bei Problemen mit einer Datei (z. B. Zugriffsrechte) überspringen.
                    End Try
                Next
            Catch
                ' Falls der Ordner nicht vollständig zugänglich ist, einfach überspringen.
            End Try

            ' Speichern der Anzahl der Dateien im aktuellen Ordner für Ordner-Statistik
            If currententrys > 0 Then
                If folderFileCounts.ContainsKey(currentDir) Then
                    folderFileCounts(currentDir) += currententrys
                Else
                    folderFileCounts(currentDir) = currententrys
                End If
            End If
        End While

        ' Umrechnung der Gesamtgröße in GB
        Dim totalSizeGB = totalbytes / 1024 / 1024 / 1024
        result.Add($"Pfad: {SearchPath}")
        result.Add($"Dateien: {totalFiles:N0}")
        result.Add($"Ordner: {totalDirs:N0}")
        result.Add($"Gesamtgröße: {totalSizeGB:N2} GB")
        result.Add($"Größtes File: {largestFileName}")

        ' Ordner mit den meisten Dateien:
        If folderFileCounts.Count > 0 Then
            Dim maxEntry = folderFileCounts.Aggregate(
            Function(a, b) If(a.Value >= b.Value, a, b))
            result.Add($"Ordner mit den meisten Dateien: {maxEntry.Key} ({maxEntry.Value:N0} Dateien)")
        Else
            result.Add("Ordner mit den meisten Dateien: ?")
        End If

        If extAllCount.Count > 0 Then
            result.Add("Dateitypen (Anzahl, absteigend):")
            ' Ties in count are ordered by extension so the list order is repeatable.
            For Each entry In extAllCount.OrderByDescending(Function(p) p.Value).ThenBy(Function(p) p.Key)
                result.Add($"  {entry.Key}: {entry.Value:N0}")
            Next
        Else
            result.Add("Dateitypen: ?")
        End If


        ' Falls der Größenfilter aktiv ist, aggregierte Größen anhängen
        If extSizes IsNot Nothing AndAlso extSizes.Count > 0 Then
            result.Add("Gesamtgröße ausgewählter Endungen:")
            For Each feKv In extSizes
                Dim sizeGB = feKv.Value / 1024 / 1024 / 1024
                result.Add($"  {feKv.Key}: {sizeGB:N2} GB")
            Next
        End If

        Return result
    End Function

End Class
