' Imports Tisoware files and then runs the two database procedures that process them. The download
' folder comes from the ValtaRel_TisowareDownloadPath field value. Every file there with the
' extension strActFormat is handed to SaveSchnittstelle under the current interface ID, and the
' procedures run afterwards.
Imports System.IO
Imports System.Data.SqlClient

Module ModTisoware
    Sub Tisoware_Import()
        SetSchnittstelle()

        Dim strPath As String = ""
        'DownloadPfad abrufen
        Using SQLconn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Dim lst As List(Of String) = cyneren.base.Functions.GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_TisowareDownloadPath", "", "", SQLconn)
            If lst.Count > 0 Then
                strPath = lst.Item(0)
            End If
        End Using

        ' Without a configured path, the process ends with code 0, and neither files nor
        ' procedures are handled.
        If Len(strPath) = 0 Then
            Environment.Exit(0)
        End If

        'schreiben der Dateien
        If Directory.Exists(strPath) Then
            For Each File As String In Directory.GetFiles(strPath)
                If File.EndsWith("." & strActFormat) Then
                    SaveSchnittstelle(File, lngActSchnittstellenID)
                End If
            Next File
        End If

        'ausführen der SPs
        Using SQLconn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' Both procedures run after all files are saved and in this order. Errors are
            ' written to tblCynerenErrorLog (as the procedures' warnings) and set a failing exit code; the
            ' second one runs even if the first fails.
            Try
                Using MySQLCmd As New SqlCommand("EXECUTE [dbo].[Schnittstelle_Tisoware_PZE]", SQLconn)
                    MySQLCmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                cyneren.base.Log.WriteIntoCynerenErrorLog("Fehler Schnittstelle_Tisoware_PZE: " & ex.Message, "", lngActUserID, "ZalneLix", 0, "Tisoware", SQLconn)
                Environment.ExitCode = 1
            End Try

            Try
                Using MySQLCmd As New SqlCommand("EXECUTE [dbo].[Schnittstelle_Tisoware_Fehlz_Warn]", SQLconn)
                    MySQLCmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                cyneren.base.Log.WriteIntoCynerenErrorLog("Fehler Schnittstelle_Tisoware_Fehlz_Warn: " & ex.Message, "", lngActUserID, "ZalneLix", 0, "Tisoware", SQLconn)
                Environment.ExitCode = 1
            End Try
        End Using

        ' The exit code stays 0 unless a failed procedure call set it to 1.
        Environment.Exit(Environment.ExitCode)
    End Sub
End Module
