' Exports the result of a configured query to a delimited text file the user picks, then records
' the export through a journal stored procedure. SetExport drives the whole sequence: an optional
' check query that can stop it early, lookup of a remembered export folder, the save dialog,
' saving that folder, generating the text on the server, writing the file, and writing the
' journal. ShowInfo and SetLoading only change the shared main window's export panel. All inputs
' come from module-level settings such as connection data, user and client IDs, delimiter, header
' flag and encoding.
Imports System.Windows.Media.Imaging

Module ModExport

    Public Sub SetExport()
        Dim strFileName As String = ""
        Dim strTextOut As String = ""
        Dim strExportFilePath As String = ""

        SetLoading(True)
        ' The check query runs only when one is configured, and any returned row stops the method
        ' before the dialog opens.
        If Not IsNothing(strSchnittstellenSource_QueryToCheck) Then
            ' @UserID is replaced as text, and doubled single quotes are collapsed, so with user 7
            ' "WHERE u=@UserID AND s=''x''" becomes "WHERE u=7 AND s='x'".
            Dim strQueryToCheck As String = Replace(Replace(strSchnittstellenSource_QueryToCheck, "@UserID", lngActUserID), "''", "'")

            Using dbConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                Using dbCmd = New SqlClient.SqlCommand(strQueryToCheck, dbConn)
                    Using dbrReaders = dbCmd.ExecuteReader
                        If dbrReaders.HasRows Then
                            SetLoading(False)
                            ShowInfo(2, "Daten wurden bereits exportiert", strFileName)
                            Exit Sub
                        End If
                    End Using
                End Using
            End Using
        End If

        Using dbConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' The folder is stored per client and user; an empty result leaves the path empty, so
            ' the dialog opens in its default folder.
            Dim lstFieldValue = cyneren.base.Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "ZalneLix_ExportPath", "", "", dbConn)
            If lstFieldValue.Count > 0 Then strExportFilePath = lstFieldValue(0)
        End Using

        Dim saveFileDialog1 As New System.Windows.Forms.SaveFileDialog()
        If Len(strExportFilePath) > 0 Then saveFileDialog1.InitialDirectory = strExportFilePath
        saveFileDialog1.Filter = strActFormat & "-Dateien (*." & strActFormat & ")|*." & strActFormat
        ' Dots in the short date and colons in the long time become underscores, so the default
        ' name is the label, date and time joined by underscores.
        saveFileDialog1.FileName = strActBezeichnung & "_" & Replace(Now.ToShortDateString, ".", "_") & "_" & Replace(Now.ToLongTimeString, ":", "_")
        saveFileDialog1.FilterIndex = 0

        ' Cancelling the dialog or confirming an empty name ends the whole process with exit code
        ' 1 instead of returning.
        If saveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Environment.Exit(1)
        End If
        If Len(saveFileDialog1.FileName) = 0 Then
            Environment.Exit(1)
        End If

        strFileName = saveFileDialog1.FileName

        ' After the dialog closes, the window is shown, activated and kept topmost so the loading
        ' overlay stays visible during the export.
        SetLoading(True)
        MainWindow_Global.Visibility = Windows.Visibility.Visible
        MainWindow_Global.Activate()
        MainWindow_Global.Topmost = True

        Using dbConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Try
                ' The first export stores the chosen folder, and later exports update it only when
                ' the user picked a different folder.
                If Len(strExportFilePath) = 0 Then
                    cyneren.base.Functions.SetFieldValue("", IO.Path.GetDirectoryName(saveFileDialog1.FileName), lngActClientID, lngActUserID, "", "ZalneLix_ExportPath", "", "", dbConn)
                ElseIf strExportFilePath <> IO.Path.GetDirectoryName(saveFileDialog1.FileName) Then
                    cyneren.base.Functions.UpdateFieldValue(0, "", "", lngActClientID, lngActUserID, "", "ZalneLix_ExportPath", "", "", "FieldValue", IO.Path.GetDirectoryName(saveFileDialog1.FileName), False, dbConn)
                End If

                Dim dctParameters As New Dictionary(Of String, String)
                dctParameters.Add("@stmtQuery", Replace(Replace(strSchnittstellenSource_QueryToText, "@UserID", lngActUserID), "''", "'"))
                dctParameters.Add("@includeHeader", boolActSpaltentitel)
                dctParameters.Add("@delimiter", strActTrenner)
                dctParameters.Add("@textOut", strTextOut)
                ' The procedure hands back the generated text through the output parameter
                ' @textOut; the empty strTextOut only declares that parameter.
                Dim strReturningText = cyneren.base.SQL.ExecuteStoredProcedure("Cyneren_queryToText", dbConn, dctParameters, 0, "@textOut")
                If Len(strReturningText) = 0 Then
                    ShowInfo(2, "Keine Übergabedaten gefunden", strFileName)
                    SetLoading(False)
                    Exit Sub
                End If

                ' The text is split on LF; with column titles, a single line holds only the
                ' header, so at least two lines are needed to continue.
                Dim strAllLineArray() As String = Split(strReturningText, vbLf)
                If boolActSpaltentitel = True Then
                    If strAllLineArray.Count <= 1 Then
                        ShowInfo(2, "Keine Übergabedaten gefunden", strFileName)
                        SetLoading(False)
                        Exit Sub
                    End If
                Else
                    If strAllLineArray.Count = 0 Then
                        ShowInfo(2, "Keine Übergabedaten gefunden", strFileName)
                        SetLoading(False)
                        Exit Sub
                    End If
                End If

                'Write Data in File
                Dim objWriter As IO.StreamWriter
                ' "ansi" selects code page 1252 and "utf8bom" selects UTF-8 with a byte order
                ' mark; any other value gives UTF-8 without one. The file is overwritten, not
                ' appended.
                Select Case strEncodingType.ToLower
                    Case "ansi"
                        objWriter = New IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding(1252))
                    Case "utf8bom"
                        objWriter = New IO.StreamWriter(strFileName, False, New System.Text.UTF8Encoding(True))
                    Case Else
                        objWriter = New IO.StreamWriter(strFileName, False, New System.Text.UTF8Encoding(False))
                End Select
                ' Each piece is written with WriteLine, so lines end with the writer's newline
                ' instead of the LF used for splitting.
                For i = 0 To strAllLineArray.Count - 1
                    objWriter.WriteLine(strAllLineArray(i))
                Next
                objWriter.Close()
                dctParameters = New Dictionary(Of String, String)
                ' The journal procedure runs only after the file has been written and closed, so a
                ' failure while writing skips the journal entry.
                dctParameters.Add("@stmtQuery", Replace(Replace(strSchnittstellenSource_QueryToSchnittjournal, "@UserID", lngActUserID), "''", "'"))
                cyneren.base.SQL.ExecuteStoredProcedure("Cyneren_wirteQueryToTblSchnittJournal", dbConn, dctParameters, 0, "")

            Catch ex As Exception
                ' An exception from saving the folder, generating the text, writing the file or
                ' writing the journal shows the error state and then the raw message.
                SetLoading(False)
                ShowInfo(3, "Schnittstellendatei konnte nicht erzeugt werden", strFileName)
                MsgBox(ex.Message)
                Exit Sub
            End Try
        End Using

        ShowInfo(1, "Daten erfolgreich exportiert", strFileName)

        SetLoading(False)
    End Sub

    ''' <summary>
    ''' Index 1 shows the green icon and the open-file button, 2 the warning icon, and 3 the error
    ''' icon; any other value keeps the previous icon and leaves the button hidden.
    ''' </summary>
    Private Sub ShowInfo(ShowIndex As Int64, Infotext As String, Filename As String)
        MainWindow_Global.TeBloTitle_Export.Text = Infotext
        MainWindow_Global.TeBlo_Path_Export.Text = Filename
        MainWindow_Global.btnOpenExportFile.Visibility = Windows.Visibility.Collapsed

        Select Case ShowIndex
            Case 1 'Alle Daten gefunden
                MainWindow_Global.img_Export.Source = New BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/check_green_64px.png"))
                MainWindow_Global.btnOpenExportFile.Visibility = Windows.Visibility.Visible
            Case 2 'Keine Daten gefunden
                MainWindow_Global.img_Export.Source = New BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/warning_yellow_64px.png"))
            Case 3 'Datei konnte nicht erzeugt werden
                MainWindow_Global.img_Export.Source = New BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/error_red_64px.png"))
        End Select

    End Sub

    ''' <summary>
    ''' Hiding the overlay also makes the main window visible again. The loop pumps pending messages
    ''' four times with 10 ms pauses, about 40 ms in all, so the change is drawn before the blocking
    ''' work continues.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean)
        If Show Then
            MainWindow_Global.brdLoad_Export.Visibility = Windows.Visibility.Visible
        Else
            MainWindow_Global.brdLoad_Export.Visibility = Windows.Visibility.Collapsed
            MainWindow_Global.Visibility = Windows.Visibility.Visible
        End If

        For I = 0 To 3
            Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
    End Sub

End Module
