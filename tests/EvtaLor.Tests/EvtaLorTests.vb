Imports System.Reflection

' 009's start job without WPF: the update decision of StartAsync (backend Liesmich.txt newer than the program folder's) and
' CopyFolder, on temp folders. The program folder is this test's output folder (StartAsync takes the running BaseDirectory).
Public Class EvtaLorTests
    Private ReadOnly strDir As String = AppDomain.CurrentDomain.BaseDirectory

    Private Shared Function StartAsync(win As MainWindow) As Task
        Application.Current = New Application
        Return GetType(MainWindow).GetMethod("StartAsync", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(win, Nothing)
    End Function

    <Theory>
    <InlineData(2024, 2020, True)>
    <InlineData(2020, 2024, False)>
    <InlineData(2020, 0, True)>
    Public Async Function StartAsync_spielt_das_Update_nur_bei_neuerer_Liesmich_im_Backend_ein(intBackend As Integer, intLokal As Integer, boolUpdate As Boolean) As Task
        Dim strBackend = Path.Combine(Path.GetTempPath(), "evtalor_" & Guid.NewGuid.ToString("N"))
        Dim strModul = strBackend & "\FE\Module\ValtaRel\"
        Directory.CreateDirectory(strModul)
        File.WriteAllText(strModul & "Liesmich.txt", "neu")
        File.SetLastWriteTime(strModul & "Liesmich.txt", New Date(intBackend, 1, 1))
        If intLokal > 0 Then
            File.WriteAllText(strDir & "Liesmich.txt", "alt")
            File.SetLastWriteTime(strDir & "Liesmich.txt", New Date(intLokal, 1, 1))
        End If
        File.WriteAllText(strDir & "Config.ini", "Backendpfad=" & strBackend)
        Try
            Dim win As New MainWindow
            Await StartAsync(win)
            Assert.Equal(boolUpdate, win.lblLoading.Inhalte.Contains("Update wird eingespielt..."))
            ' ValtaRel is then started (here absent: told so) and the launcher ends.
            Assert.Contains("DINOB wird gestartet...", win.lblLoading.Inhalte)
            Assert.Equal("ValtaRel.exe wurde nicht gefunden.", win.lblLoading.Content)
            Assert.True(Application.Current.Beendet)
        Finally
            File.Delete(strDir & "Config.ini")
            File.Delete(strDir & "Liesmich.txt")
            Directory.Delete(strBackend, True)
        End Try
    End Function

    <Fact>
    Public Async Function StartAsync_ohne_Konfigurationsdatei_endet_ohne_Update() As Task
        Dim win As New MainWindow
        Await StartAsync(win)
        Assert.Equal("Keine Konfigurationsdatei gefunden.", win.lblLoading.Content)
        Assert.DoesNotContain("Update wird eingespielt...", win.lblLoading.Inhalte)
        Assert.True(Application.Current.Beendet)
    End Function

    <Fact>
    Public Sub CopyFolder_kopiert_Dateien_und_Unterordner_und_meldet_Fehler()
        ' The code cuts file names after the last "\"; Mono joins GetFiles' results with "/", so a source ending in "\"
        ' gives "/name", which still lands in the destination folder.
        Dim strQuelle = Path.Combine(Path.GetTempPath(), "evtalor_" & Guid.NewGuid.ToString("N"))
        Dim strZiel = strQuelle & "_ziel/"
        Directory.CreateDirectory(strQuelle & "/Hilfe")
        Directory.CreateDirectory(strZiel)
        File.WriteAllText(strQuelle & "/Liesmich.txt", "neu")
        File.WriteAllText(strQuelle & "/Hilfe/FAQ.txt", "faq")
        File.WriteAllText(strZiel & "Liesmich.txt", "alt")
        Try
            Dim win As New MainWindow
            Assert.True(win.CopyFolder(strQuelle & "\", strZiel))
            Assert.Equal("neu", File.ReadAllText(strZiel & "Liesmich.txt"))
            Assert.Equal("faq", File.ReadAllText(strZiel & "Hilfe/FAQ.txt"))
            Assert.Equal(100, win.PGLoading.Value)
            ' A program folder that cannot be written: the update is reported as incomplete.
            Assert.False(win.CopyFolder(strQuelle & "\", strQuelle & "_fehlt/"))
        Finally
            Directory.Delete(strQuelle, True)
            Directory.Delete(strZiel, True)
        End Try
    End Sub
End Class
