Imports System.IO

Public Class clsModuleUpdater
    Public Function CopyUpdateModule(Backend As String, Frontend As String) As Boolean
        Dim success As Boolean = True
        Dim folderModulPath As String = Path.Combine(Backend, "FE", "Module")

        For Each folder As String In Directory.GetDirectories(folderModulPath)
            Dim folderName As String = New DirectoryInfo(folder).Name
            If folderName.ToLower = "valtarel" Then
                Continue For ' Diesen Unterordner überspringen
            End If

            If "[EvtaTix][ZalneLix]".Contains("[" & folderName & "]") Then
                If Not RobocopyTransfer(folder, Path.Combine(Frontend, "Module", folderName),
                                 "/MIR /MT:8 /R:2 /W:2") Then success = False
            End If

        Next
        Return success
    End Function
    Private Function RobocopyTransfer(sourcePath As String, destinationPath As String, options As String) As Boolean
        Dim process As New Process()
        Try
            ' Configure the process start info
            process.StartInfo.FileName = "robocopy"
            process.StartInfo.Arguments = $"""{sourcePath}"" ""{destinationPath}"" {options}"
            process.StartInfo.UseShellExecute = False
            process.StartInfo.CreateNoWindow = True

            ' Start the process and wait for exit
            process.Start()
            process.WaitForExit()

            ' Check the exit code for success or errors
            Dim exitCode As Integer = process.ExitCode
            If exitCode >= 8 Then
                ' Log the error code and additional information
                Debug.WriteLine($"Error occurred in RobocopyTransfer. Exit code: {exitCode}")
                Debug.WriteLine($"Command: robocopy ""{sourcePath}"" ""{destinationPath}"" {options}")
            End If

            ' Return True if successful (robocopy codes below 8), False otherwise
            Return exitCode < 8
        Catch ex As Exception
            ' Log any exceptions that occur
            Debug.WriteLine($"Exception in RobocopyTransfer: {ex.Message}")
            Return False
        Finally
            ' Ensure the process is disposed
            process.Dispose()
        End Try
    End Function

End Class
