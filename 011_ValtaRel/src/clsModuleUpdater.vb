' Copies module folders from the backend's FE\Module directory into the local frontend's Module
' directory using robocopy. When no local Module folder exists, the whole tree is copied at once
' while a loading indicator is shown. Otherwise each subfolder is copied separately, with some
' mirrored by name and the rest merged.
Imports System.Diagnostics
Imports System.IO

Public Class clsModuleUpdater

    Sub New()
        ' Konstruktor der Klasse
    End Sub

    Public Sub CopyUpdateModule()
        Dim frontendCommonPath As String
        frontendCommonPath = Path.Combine(strActBackendPath, "FE", "Module")

        ' /e copies all subfolders including empty ones, /MT:8 uses eight threads, and /R:2 and
        ' /W:2 allow two retries two seconds apart.
        If Directory.Exists(Path.Combine(strActFrontendPath, "Module")) = False Then
            SetLoadingMainWindowMini(True, "Modul wird aktualisiert...", 30, True)
            RobocopyTransfer(frontendCommonPath, Path.Combine(strActFrontendPath, "Module"), "/e /MT:8 /R:2 /W:2")
        Else
            For Each subModule In Directory.GetDirectories(frontendCommonPath)
                Dim folderInfo As DirectoryInfo = New DirectoryInfo(subModule)
                Dim folderName As String = folderInfo.Name
                ' Wrapping the name in brackets makes the test match whole names only. For
                ' example, "EvtaTix" finds "[EvtaTix]" and is mirrored, while "Tix" finds no
                ' "[Tix]". The test is case-sensitive, and /MIR also deletes local files absent
                ' from the source.
                If "[GalriTix][EvtaTix][ZalneLix]".Contains("[" & folderName & "]") Then
                    RobocopyTransfer(subModule, Path.Combine(strActFrontendPath, "Module", folderName), "/MIR /MT:8 /R:2 /W:2")
                Else
                    RobocopyTransfer(subModule, Path.Combine(strActFrontendPath, "Module", folderName), "/e /MT:8 /R:2 /W:2")
                End If
            Next
        End If
    End Sub
    Private Function RobocopyTransfer(sourcePath As String, destinationPath As String, options As String) As Boolean
        Dim robocopyProcess As New Process()
        Try
            ' Erstellen einer neuen Process-Instanz für Robocopy
            robocopyProcess.StartInfo.FileName = "robocopy"
            robocopyProcess.StartInfo.Arguments = $"""{sourcePath}"" ""{destinationPath}"" {options}"
            robocopyProcess.StartInfo.UseShellExecute = False
            robocopyProcess.StartInfo.CreateNoWindow = True

            ' Robocopy starten
            robocopyProcess.Start()
            ' WaitForExit blocks the caller until robocopy finishes, so each transfer completes
            ' before the next one starts.
            robocopyProcess.WaitForExit()

            ' Überprüfung des Exit-Codes von Robocopy
            Return robocopyProcess.ExitCode < 8 ' Erfolgreiche Übertragungen geben Werte kleiner als 8 zurück
        Catch ex As Exception
            ' Fehlerbehandlung falls Robocopy nicht erfolgreich war
            Return False
        Finally
            robocopyProcess.Dispose()
        End Try
    End Function
    Private Function GetFrontendPathWithoutUsername() As String
        Return "C:\Path\To\Frontend\"
    End Function

    Private Function GetBackendPath() As String
        Return "C:\Path\To\Backend\"
    End Function

End Class
