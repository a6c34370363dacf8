' Three admin actions, each started from the UI, each opening its own SQL connection through
' MakeNewSQLConnection and prompting through MahApps dialogs. The first stores a per-client
' download folder as a field value, but only after checking that the folder exists. The second
' asks for a cutoff date and runs a stored procedure that deletes older telematics or route-check
' data. The third reads files the user selects and marks matching control records. A cancelled or
' invalid input returns before anything is written, and a success message is shown only at the
' end.
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports NetTopologySuite
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Location
Imports System.Data.SqlTypes
Imports System.Windows.Threading
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports ClosedXML.Excel

Partial Public Class clsDynamicAdminFunctions

    Public Async Sub UpdateTisowareDownloadPath()
        Dim strKeyList As List(Of String)
        ' The list read here decides the write path further down. If it holds entries, the first
        ' one is the stored path and gets overwritten; if it is empty, a new field value is
        ' created. The connection stays open while the dialog waits for the user.
        Using Sqlconn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 100, True, True, Nothing, -1)
            strKeyList = GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_TisowareDownloadPath", "", "", Sqlconn)
            Dim currentDLPath As String = ""
            If strKeyList.Count > 0 Then
                currentDLPath = strKeyList.Item(0)
            End If
            Dim mySettings = New LoginDialogSettings With {
                    .AffirmativeButtonText = "Speichern",
                    .NegativeButtonText = "Abbrechen",
                    .AnimateHide = False,
                    .AnimateShow = False,
                    .DefaultText = currentDLPath,
                    .NegativeButtonVisibility = Windows.Visibility.Visible
                }
            Dim result = Await dialogManager.ShowInputAsync(MainWindow_Global, "Tisoware-Downloadpfad hinterlegen", "Tragen Sie hier den Tisoware-Downloadpfad ein, von dem die Daten in das Backend kopiert werden sollen.", settings:=mySettings)
            ' In VB, comparing a string to Nothing with = also matches an empty string, so an
            ' empty input is treated as a cancel.
            If result = Nothing Then
                Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub
            End If
            ' The path is checked on the machine running this code, so a folder visible only to
            ' another host is rejected here.
            If Directory.Exists(result) = False Then
                Await ShowMessageBox(CurrentWindow, "Abbruch", " Pfad nicht gefunden.", "Ok", "", "", "", 0)
                Exit Sub
            End If
            If strKeyList.Count > 0 Then
                ' Exisitierenden Eintrag aktualisieren 
                UpdateFieldValue(0, "", "", lngActClientID, "", "", "ValtaRel_TisowareDownloadPath", "", "", "FieldValue", result, False, Sqlconn)
            Else
                SetFieldValue("", result, lngActClientID, "", "", "ValtaRel_TisowareDownloadPath", "", "", Sqlconn)
            End If
        End Using
        Await ShowMessageBox(CurrentWindow, "Funktion ausgeführt", "Die Funktion wurde erfolgreich ausgeführt", "Ok", "", "", "", 0)
    End Sub

    '-----------------------------------------
    ' Löschen von Tele-Daten
    '-----------------------------------------
    Public Async Sub DeleteTeleData(boolSK As String)

        ' boolSK is a string. "1" switches the dialog title to route-check wording, and the same
        ' value goes to the procedure through CInt. CInt throws on a value that is not numeric.
        Dim strText As String
        strText = "Daten löschen (Telematik)"
        If boolSK = "1" Then strText = "Daten löschen (Streckenkontrolle)"
        Dim lastdate As String
        ' The Date is converted to text in the current culture, so the input box opens prefilled
        ' with today's date.
        Dim mySettings = New LoginDialogSettings With {
            .AffirmativeButtonText = "Löschen",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = Now.Date,
            .NegativeButtonVisibility = Windows.Visibility.Visible
        }
        Dim result = Await dialogManager.ShowInputAsync(MainWindow_Global, strText, "Tragen Sie das Enddatum ein, bis wann die Daten gelöscht werden sollen.", settings:=mySettings)
        If result = Nothing Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        Else
            lastdate = result
        End If

        ' IsDate and the later CDate both parse with the current culture, so any text accepted
        ' here converts without error below.
        If IsDate(lastdate) = False Then
            Await ShowMessageBox(CurrentWindow, "Datum nicht korrekt", "Das Datum ist nicht korrekt." & vbNewLine &
                                "Vorgang wird abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Await ShowMessageBox(CurrentWindow, "Daten löschen",
                                "Sollen die Daten wirlich bis zum " & lastdate & " gelöscht werden?" & vbNewLine &
                                "Der Löschvorgang kann sehr lange dauern.", "Ja", "Nein", "", "", 0) = False Then
            Exit Sub
        End If

        Dim dtdate As Date = CDate(lastdate)
        Dim sql As String = " EXECUTE [dbo].[Tele_Delete_OldData] @DeleteDateTo =@Date, @withSK = @WithSK"
        Using Netconn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(sql, Netconn)
                ' A timeout of 0 lets the command wait without limit, which matches the warning
                ' that the deletion can run very long.
                cmd.CommandTimeout = 0
                cmd.Parameters.AddWithValue("@Date", FormatDateToSQLDate(dtdate))
                cmd.Parameters.AddWithValue("@WithSK", CInt(boolSK))
                cmd.ExecuteNonQuery()
            End Using

        End Using
        Await ShowMessageBox(CurrentWindow, "Funktion ausgeführt", "Die Funktion wurde erfolgreich ausgeführt", "Ok", "", "", "", 0)

    End Sub

    ''' <summary>
    ''' Only files whose path contains "YESCHANGES" are processed. Each one's first line supplies
    ''' PersNr, Generation, KontrollArtID and the control date from pipe-separated positions 1 to 4.
    ''' Every line containing "CreateAuftrag=True" then sets AuftragsErinnID to -1 for the object
    ''' named in the file name.
    ''' </summary>
    Public Async Sub RefreshKatasterAufträge()
        Dim intPersNrIndex As Integer
        Dim lngGeneration As Long
        Dim lngKontrollArtID As Long
        Dim datKontrollDatum As Date
        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = False Then
            Exit Sub
        End If
        Dim openFile As New Microsoft.Win32.OpenFileDialog() With {.Multiselect = True}
        If openFile.ShowDialog() = True Then
            Using Netconn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Try
                    For Each theFile As String In openFile.FileNames
                        If InStr(theFile, "YESCHANGES") = 0 Then
                            Continue For
                        End If
                        Dim strPersNr As String = ""
                        intPersNrIndex = 0
                        For Each line As String In File.ReadLines(theFile)
                            ' Only the first line is parsed. The values stay in force for every
                            ' later line of the same file. A short line or a value that will not
                            ' convert raises an exception, which the Catch below handles.
                            If intPersNrIndex = 0 Then
                                strPersNr = Split(line.ToString, "|")(1)
                                lngGeneration = Split(line.ToString, "|")(2)
                                lngKontrollArtID = Split(line.ToString, "|")(3)
                                datKontrollDatum = Split(line.ToString, "|")(4)
                            End If
                            If InStr(line.ToString, "CreateAuftrag=True") > 0 Then
                                ' Suche die objektID anhand des DateiNamens des Kreuzes
                                Dim lngObjektID As Long = CLng(Replace(Split(Split(theFile, "\")(Split(theFile, "\").Count - 1), "-")(Split(Split(theFile, "\")(Split(theFile, "\").Count - 1), "-").Count - 1), ".MKi", ""))
                                ' Only rows still at AuftragsErinnID 0 change, so running the same
                                ' file again leaves already marked rows alone. The numbers and the
                                ' date are placed into the SQL text, while PersNr is passed as a
                                ' parameter.
                                Dim SQL As String = "UPDATE tblObjectKontrolle SET AuftragsErinnID = -1 
                                WHERE Generation = " & lngGeneration & " AND ObjectKontrollArtID =" & lngKontrollArtID & " AND Kontrolldatum = '" & FormatDateToSQLDate(datKontrollDatum) &
                                "' AND ObjectID=" & lngObjektID & " AND PersNr=@PersNr AND AuftragsErinnID=0"
                                Using command As SqlCommand = New SqlCommand(SQL, Netconn)
                                    command.Parameters.AddWithValue("@PersNr", strPersNr)
                                    command.ExecuteNonQuery()
                                End Using
                            End If
                            intPersNrIndex += 1
                        Next
                    Next
                Catch ex As Exception
                    ' The first error stops all remaining files. Updates already executed are not
                    ' rolled back here, and the completion message is skipped.
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End Using
            ' This is reached only when files were chosen and no exception occurred, even if no
            ' file contained the marker.
            Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)
        End If
    End Sub

End Class
