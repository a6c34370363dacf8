' Exports the map info rows for the current client's checked titles into the pipe-separated text
' file ShapeExport in the application folder, then runs MakeShape.exe and opens the folder it
' produced. ExportShape builds a parameterized IN list from lstCheckboxes and reads
' tblGISKartenInfos. For each row it takes coordinates by the type in column 16: directly from the
' row, from every tblTeleGPS point, or from a tblTelePOI geometry string. A record is appended
' only when its X is above zero or its sixth field has text, and strPOIHeader being Nothing
' afterwards shows that at least one record was written. The loading overlay and dimmed map stay
' up for the whole run and are restored on both normal exits after the GIS check.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports MahApps.Metro.Controls.Dialogs

Partial Module ModFunctions

    ''' <summary>
    ''' Works only when CheckGIS passes for lngActGISVersion with 2; otherwise it returns without
    ''' touching the UI or the file. Being an Async Sub, callers cannot await it, so the dialogs
    ''' near the end are awaited inside it.
    ''' </summary>
    Public Async Sub ExportShape()
        If Await CheckGIS(lngActGISVersion, 2) Then
            Dim cmd_sql As New SqlCommand
            Dim dr_Sql As SqlDataReader = Nothing

            Dim strShapes As String = strActApplicationPath & "ShapeExport"
            ' Shows the overlay and dims the map, then pumps pending messages four times with
            ' short pauses, so both can be drawn before the synchronous reads below hold the
            ' thread.
            Member_MainWindows.TeBloLoadTracking.Text = "Shapes generieren..."
            Member_MainWindows.brdLoadTracking.Visibility = Visibility.Visible
            Member_Page_Gmap.myMapView.Opacity = 0.5
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Next

            If File.Exists(strShapes) Then File.Delete(strShapes)
            Dim sw_Shapes As FileStream = File.Create(strShapes)
            Dim strPOIHeader As String = "lngObjectID|lngExternObjectID|strObjectArt|dblX|dblY|GPSString|strKatastername|lngClientID|strClient"
            ' GetBytes does not include the encoding's preamble, so no byte-order mark is written
            ' even though one is enabled.
            Dim cdata As [Byte]() = New UTF8Encoding(True).GetBytes(strPOIHeader)
            sw_Shapes.Write(cdata, 0, cdata.Length)

            Dim iChecked As Integer
            Dim lngInfoID As Long
            Dim strKat As String = ""
            Dim strTitle As String = ""
            Dim strObjectArt As String = ""
            Dim sngClient As String = ""
            Dim sTelef As String = ""
            Dim strX As Double
            Dim strY As Double
            Dim sngClientID As Long

            Dim strSQL As String
            Dim strSQLWhere As String = Nothing
            Dim lstTitles As New List(Of String)

            For iChecked = 0 To lstCheckboxes.Count - 1
                If lstCheckboxes(iChecked).IsChecked Then
                    ' Placeholders are numbered by lstTitles.Count before the add, so names and
                    ' values stay in step: two checked boxes give "@Title0,@Title1," and Tag
                    ' values at list indexes 0 and 1. Appending "" turns a Nothing tag into an
                    ' empty string.
                    strSQLWhere = strSQLWhere & "@Title" & lstTitles.Count & ","
                    lstTitles.Add(CStr(lstCheckboxes(iChecked).Tag & ""))
                End If
            Next
            ' With no box checked the list stays Nothing; the file is closed holding only the
            ' header line.
            If IsNothing(strSQLWhere) Then
                MsgBox("Es stehen keine POI's zur Ausgabe zur Verfügung!")
                Member_MainWindows.brdLoadTracking.Visibility = Visibility.Collapsed
                Member_Page_Gmap.myMapView.Opacity = 1
                sw_Shapes.Close()
                Exit Sub
            End If
            ' Drops the trailing comma, turning "@Title0,@Title1," into "@Title0,@Title1".
            strSQLWhere = Left(strSQLWhere, Len(strSQLWhere) - 1)

            strSQL = "SELECT * FROM tblGISKartenInfos
        WHERE tblGISKartenInfos.Title In (" & strSQLWhere & ") AND tblGISKartenInfos.ClientID=@ClientID"

            cmd_sql = New SqlCommand(strSQL, conn_SQL)
            For iParam As Integer = 0 To lstTitles.Count - 1
                cmd_sql.Parameters.AddWithValue("@Title" & iParam, lstTitles(iParam))
            Next
            cmd_sql.Parameters.AddWithValue("@ClientID", lngActClientID)
            dr_Sql = cmd_sql.ExecuteReader
            While dr_Sql.Read()
                ' Reset per row, so a Telematik or TelePOI row without points or geometry writes nothing.
                strX = Nothing
                sTelef = ""

                ' SELECT * is read by ordinal, so columns 16 (type), 5 (id), 15 (title), 7 (X), 12
                ' (Y) and 4 (sixth field) depend on the table's column order.
                Select Case dr_Sql.GetValue(16)
                    Case "Kataster"
                        lngInfoID = Nz(dr_Sql.GetValue(5), 0)
                        strKat = Nz(dr_Sql.GetValue(5), 0)

                        strTitle = dr_Sql.GetValue(15)
                        ' Empty coordinate text yields 0. Dots become commas before the text is
                        ' converted to Double under the current culture.
                        If Len(dr_Sql.GetValue(7) & vbNullString) > 0 Then strX = Replace(dr_Sql.GetValue(7), ".", ",") Else strX = 0
                        If Len(dr_Sql.GetValue(12) & vbNullString) > 0 Then strY = Replace(dr_Sql.GetValue(12), ".", ",") Else strY = 0
                        strObjectArt = "GalriTix"
                        sngClientID = lngActClientID
                        sngClient = strActClient
                        sTelef = Nz(dr_Sql.GetValue(4), Nothing)

                    Case "Telematik"
                        ' Fetches every GPS point of the operation in column 5, newest first; each
                        ' point becomes its own record.
                        strSQL = "SELECT tblTeleGPS.X, tblTeleGPS.Y, tblTeleEinsatz.TeleEinsatzID
                    FROM tblTeleGPS INNER JOIN tblTeleEinsatz ON tblTeleGPS.TeleEinsatzID = tblTeleEinsatz.TeleEinsatzID
                    WHERE (((tblTeleEinsatz.TeleEinsatzID)=@TeleEinsatzID))
                    ORDER BY tblTeleGPS.Zeitstempel DESC"
                        cmd_sql = New SqlCommand(strSQL, conn_SQL)
                        cmd_sql.Parameters.AddWithValue("@TeleEinsatzID", dr_Sql.GetValue(5))
                        ' This second reader is opened while dr_Sql is still open on the same
                        ' connection, which needs the connection to allow multiple active result
                        ' sets.
                        Dim dr_Tele As SqlDataReader = cmd_sql.ExecuteReader
                        While dr_Tele.Read()
                            lngInfoID = dr_Sql.GetValue(5)
                            strKat = Nz(dr_Sql.GetValue(5), 0)
                            strTitle = dr_Sql.GetValue(15)
                            ' Raw GPS values are divided by 6000000 before the same dot-to-comma
                            ' conversion.
                            strX = Replace(dr_Tele.GetValue(0) / 6000000, ".", ",")
                            strY = Replace(dr_Tele.GetValue(1) / 6000000, ".", ",")
                            strObjectArt = "GalriTix"
                            sngClientID = lngActClientID
                            sngClient = strActClient
                            Dim lst As New ArrayList
                            sTelef = Nothing

                            ' sTelef was just set to Nothing, so here only a positive X decides
                            ' whether the point is written.
                            If strX > 0 Or Len(sTelef & vbNullString) > 0 Then
                                strPOIHeader = vbCrLf & "[DATA]" & vbCrLf & lngInfoID & "|" & strKat & "|" & strTitle & "|" & strX & "|" & strY & "|" & sTelef & "|" & strObjectArt & "|" & sngClientID & "|" & sngClient
                                cdata = New UTF8Encoding(True).GetBytes(strPOIHeader)
                                sw_Shapes.Write(cdata, 0, cdata.Length)
                                strPOIHeader = Nothing
                            End If
                            ' Resetting after each point leaves X at 0 and sTelef empty, so the
                            ' shared write after End Select skips this row instead of writing the
                            ' last point a second time.
                            strX = Nothing
                            sTelef = ""
                        End While
                        dr_Tele.Close()
                    Case "Aufträge"
                        lngInfoID = Nz(dr_Sql.GetValue(5), 0)
                        strKat = Nz(dr_Sql.GetValue(5), 0)
                        strTitle = dr_Sql.GetValue(15)
                        ' Unlike the Kataster case, empty X or Y text is not mapped to 0 here.
                        strX = Replace(dr_Sql.GetValue(7), ".", ",")
                        strY = Replace(dr_Sql.GetValue(12), ".", ",")
                        strObjectArt = "GalriTix"
                        sngClientID = lngActClientID
                        sngClient = strActClient
                        Dim lst As New ArrayList
                        sTelef = Nz(dr_Sql.GetValue(4), Nothing)
                    Case "TelePOI"
                        strSQL = "SELECT tblTelePOI.geomString
                    FROM tblTelePOI
                    WHERE (((tblTelePOI.TelePOIID)=@TelePOIID))"

                        cmd_sql = New SqlCommand(strSQL, conn_SQL)
                        cmd_sql.Parameters.AddWithValue("@TelePOIID", dr_Sql.GetValue(5))
                        Dim dr_TelePOI As SqlDataReader = cmd_sql.ExecuteReader
                        While dr_TelePOI.Read()
                            lngInfoID = dr_Sql.GetValue(5)
                            strKat = Nz(dr_Sql.GetValue(5), 0)
                            strTitle = dr_Sql.GetValue(15)
                            strX = 0
                            strY = 0
                            strObjectArt = "GalriTix"
                            sngClientID = lngActClientID
                            sngClient = strActClient
                            Dim lst As New ArrayList

                            ' Strips "3;0;" and splits on "|", then pairs consecutive items as
                            ' "x,y " with spaces between pairs: "3;0;1|2|3|4" becomes "1,2 3,4 ".
                            ' Empty items are skipped one at a time; for a filled one, lCtr is
                            ' increased inside the loop so its partner is not used again.
                            Dim strCoord() As String = Split(Replace(dr_TelePOI.GetValue(0), "3;0;", ""), "|")
                            sTelef = ""
                            For lCtr As Integer = 0 To strCoord.Count - 1
                                If Len(strCoord(lCtr) & vbNullString) > 0 Then
                                    sTelef = sTelef & strCoord(lCtr) & "," & strCoord(lCtr + 1) & " "
                                    lCtr = lCtr + 1
                                End If
                            Next
                            ' X and Y are always 0 here, so a geometry record is written only when
                            ' the pair string has text.
                            If strX > 0 Or Len(sTelef & vbNullString) > 0 Then
                                strPOIHeader = vbCrLf & "[DATA]" & vbCrLf & lngInfoID & "|" & strKat & "|" & strTitle & "|" & strX & "|" & strY & "|" & sTelef & "|" & strObjectArt & "|" & sngClientID & "|" & sngClient
                                cdata = New UTF8Encoding(True).GetBytes(strPOIHeader)
                                sw_Shapes.Write(cdata, 0, cdata.Length)
                                strPOIHeader = Nothing
                            End If
                            strX = Nothing
                            sTelef = ""
                        End While
                        dr_TelePOI.Close()
                    Case Else
                        ' Only this default case takes the id from column 1 instead of column 5.
                        lngInfoID = dr_Sql.GetValue(1)
                        strKat = Nz(dr_Sql.GetValue(5), 0)
                        strTitle = dr_Sql.GetValue(15)
                        strX = Replace(dr_Sql.GetValue(7), ".", ",")
                        strY = Replace(dr_Sql.GetValue(12), ".", ",")
                        strObjectArt = "GalriTix"
                        sngClientID = lngActClientID
                        sngClient = strActClient
                        Dim lst As New ArrayList
                        sTelef = Nz(dr_Sql.GetValue(4), Nothing)
                End Select

                ' Shared write for the Kataster, Aufträge and default cases. A row with X 0 but
                ' text in the sixth field is still written; X 0 with an empty sixth field is
                ' dropped.
                If strX > 0 Or Len(sTelef & vbNullString) > 0 Then
                    strPOIHeader = vbCrLf & "[DATA]" & vbCrLf & lngInfoID & "|" & strKat & "|" & strTitle & "|" & strX & "|" & strY & "|" & sTelef & "|" & strObjectArt & "|" & sngClientID & "|" & sngClient
                    cdata = New UTF8Encoding(True).GetBytes(strPOIHeader)
                    sw_Shapes.Write(cdata, 0, cdata.Length)
                    strPOIHeader = Nothing
                End If
            End While
            ' Both the reader and the file are closed before MakeShape.exe starts, so the file is
            ' complete on disk when it runs.
            dr_Sql.Close()
            sw_Shapes.Close()

            ' Each written row leaves strPOIHeader at Nothing; it still holds the header when no row was written.
            If IsNothing(strPOIHeader) Then
                If System.IO.File.Exists(strActApplicationPath & "MakeShape.exe") Then
                    ' The output folder is looked for once the converter has ended.
                    Process.Start(strActApplicationPath & "MakeShape.exe").WaitForExit()
                    Dim found As Boolean = False

                    ' strObjectArt holds the last processed row's value, "GalriTix" in every case.
                    ' The application path is checked first, then the backend path, and Explorer
                    ' opens the first folder found.
                    If System.IO.Directory.Exists(strActApplicationPath & "Shapes\" & strActClient & "\" & lngActClientID & "\" & strObjectArt & "\") Then
                        Process.Start("explorer.exe", strActApplicationPath & "Shapes\" & strActClient & "\" & lngActClientID & "\" & strObjectArt & "\")
                        found = True
                    End If
                    If Not found Then
                        If System.IO.Directory.Exists(strActBackendPath & "Shapes\" & strActClient & "\" & lngActClientID & "\" & strObjectArt & "\") Then
                            Process.Start("explorer.exe", strActBackendPath & "Shapes\" & strActClient & "\" & lngActClientID & "\" & strObjectArt & "\")
                            found = True
                        End If
                    End If
                    ' Reached when the converter ran but neither folder exists.
                    If Not found Then MsgBox("erstellte Shape-Dateien wurden nicht gefunden.")
                Else
                    ' The dialog uses a single OK button with no animation and is awaited, so the
                    ' overlay is restored only after the user closes it.
                    Dim Settings As New MetroDialogSettings
                    With Settings
                        .AffirmativeButtonText = "Ok"
                        .DefaultButtonFocus = MessageDialogResult.Affirmative
                        .AnimateHide = False
                        .AnimateShow = False
                    End With
                    Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "MakeShape.exe nicht gefunden", "Die Datei 'MakeShape.exe' konnte im Programmverzeichnis nicht gefunden werden.", MessageDialogStyle.Affirmative, Settings)
                End If
            Else
                ' Reached when no record passed the X or sixth-field test, leaving strPOIHeader
                ' still holding the header; MakeShape.exe is not started.
                Dim Settings As New MetroDialogSettings
                With Settings
                    .AffirmativeButtonText = "Ok"
                    .DefaultButtonFocus = MessageDialogResult.Affirmative
                    .AnimateHide = False
                    .AnimateShow = False
                End With
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Keine GPS-Daten", "Zu Ihrer Auswahl wurden leider keine GPS-Daten gefunden!" & vbCrLf & "Die Verarbeitung wird abgebrochen.", MessageDialogStyle.Affirmative, Settings)
            End If
            ' Runs after either dialog branch; the early exit for no checked titles restores the
            ' same two settings itself.
            Member_MainWindows.brdLoadTracking.Visibility = Visibility.Collapsed
            Member_Page_Gmap.myMapView.Opacity = 1
        End If
    End Sub

End Module
