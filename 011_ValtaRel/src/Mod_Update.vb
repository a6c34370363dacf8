Imports System.IO
Imports System.IO.Compression
Imports System.Net

''' <summary>
''' Update check of ValtaRel: the package on the update server against the module copy in the
''' backend (Backend\FE\Module\ValtaRel), from which the clients are updated.
''' </summary>
Module Mod_Update

    ''' <summary>
    ''' True when the package at strURL is newer than the newest file below strLocalPath (an empty or
    ''' missing folder counts as older). An unreachable server gives False.
    ''' </summary>
    Public Function CheckTimeStamps(strURL As String, strLocalPath As String) As Boolean
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(strURL), HttpWebRequest)
            request.Method = "HEAD"
            request.Timeout = 10000
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Dim datLocal As Date = Date.MinValue
                If Directory.Exists(strLocalPath) Then
                    For Each strFile In Directory.GetFiles(strLocalPath, "*", SearchOption.AllDirectories)
                        If File.GetLastWriteTime(strFile) > datLocal Then datLocal = File.GetLastWriteTime(strFile)
                    Next
                End If
                Return response.LastModified > datLocal
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When the package at strURL is newer than the files in strTargetPath, it is downloaded and
    ''' unpacked there (existing files are replaced); returns True in that case.
    ''' </summary>
    Public Function DownloadAndExtractZipToDir(strURL As String, strTargetPath As String) As Boolean
        If Not CheckTimeStamps(strURL, strTargetPath) Then Return False
        Dim strZip As String = Path.Combine(Path.GetTempPath(), "ValtaRel_" & Guid.NewGuid.ToString("N") & ".zip")
        Try
            Using client As New WebClient()
                client.DownloadFile(strURL, strZip)
            End Using
            Using archive As ZipArchive = ZipFile.OpenRead(strZip)
                For Each entry As ZipArchiveEntry In archive.Entries
                    Dim strDest As String = Path.Combine(strTargetPath, entry.FullName)
                    If String.IsNullOrEmpty(entry.Name) Then
                        Directory.CreateDirectory(strDest)
                    Else
                        Directory.CreateDirectory(Path.GetDirectoryName(strDest))
                        entry.ExtractToFile(strDest, True)
                    End If
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        Finally
            If File.Exists(strZip) Then File.Delete(strZip)
        End Try
    End Function

End Module
