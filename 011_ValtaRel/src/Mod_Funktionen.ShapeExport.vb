' Writes the grid selection, or the orders listed on the current page, into a pipe-separated
' "ShapeExport" file in the application folder, then runs MakeShape.exe and opens the folder
' holding its output in Explorer. The file starts with one header line of column names, and each
' record then follows as a "[DATA]" marker line and a line of values in the same column order.
' Rows come either from an order query joined with an object view, or from selected grid rows
' combined with geo data held by the page's map control. The file and the shared connection are
' closed before the converter starts, and the converter only runs if at least one record was
' processed.
Imports ValtaRel.MainWindow
Imports System.IO
Imports System.Text
Imports System.Environment
Imports System.Runtime.InteropServices
Imports MahApps.Metro
Imports cyneren.base
Imports Esri.ArcGISRuntime.UI
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Serialization
Imports DotSpatial.Projections

Partial Module Mod_Funktionen

#Region "Externer Prozess starten per Argument"

    ''' <summary>
    ''' Waits for each message box, so the routine returns to its caller before the export has
    ''' finished. If strExportModul is left empty, the module name is taken from strActModul.
    ''' </summary>
    Public Async Sub ExportShape(ByVal DG As DataGrid, Optional ByVal strExportModul As String = "")

        ' Checks for the converter before any file work, so a missing converter leaves the old
        ' output and the old export file as they are.
        If File.Exists(strActApplicationPath & "MakeShape.exe") = False Then
            Await ShowMessageBox(CurrentWindow, "MakeShape nicht gefunden", "Die Datei 'MakeShape.exe' konnte im Programmverzeichnis nicht gefunden werden.", "Ok")
            Exit Sub
        End If

        ' The overlay stays visible until the last line; every path after this point ends by
        ' hiding it, except the early exit above, which never shows it.
        SetLoadingMainWindow(True, "Daten werden geladen...", 30)
        'altes Verzeichnis löschen
        If Directory.Exists(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul) = True Then
            ' Errors while deleting, such as a locked file in the folder, are swallowed, so old
            ' files can remain and be mixed with the new output.
            Try
                Directory.Delete(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul, True)
            Catch ex As Exception

            End Try
        End If

        Dim MyCmd As New SqlClient.SqlCommand
        Dim strFileName As String = strActApplicationPath & "ShapeExport"
        Dim strExportShape As String = ""

        ' The export file is rebuilt from scratch on every call; the converter reads it from this
        ' fixed name.
        If File.Exists(strFileName) Then
            File.Delete(strFileName)
        End If

        ' The stream stays open for the whole routine and is closed explicitly near the end rather
        ' than in a Using block.
        Dim fs As FileStream = File.Create(strFileName)
        Dim info As [Byte]()
        Dim strGPSID As String = ""
        Dim dblX As Double
        Dim dblCounter As Long
        Dim i As Integer

        Dim lstDBFields As New List(Of String)
        Dim lstKatasterFields As New List(Of String)
        Dim lstIgnoreFields As New List(Of String) From {"deleteuserid", "createuser", "markerart", "rechts", "hoch", "laenge", "breite", "createdate", "gpsstring"}
        If DG.SelectedItems.Count > 1 Then
            SetLoadingMainWindow(True, "Daten werden geladen (0%)", 5)
        End If
        ' The map control of the active page supplies the geo entries that are looked up per
        ' object in the Kataster branch.
        Dim Kataster As UC_Map = DicMainPages(lngActDBObjectID).getUC_Map
        Dim cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer,
                                                                       strActDatabase,
                                                                       strActSQLUser,
                                                                       strActSQLPassword)
        ' A call without a module name derives one from the current module. For example, with
        ' strActModul "Kataster-Aufträge-XY" and the short name "XY", the result is
        ' "Kataster-Aufträge". Names that do not contain "Kataster-" are used unchanged.
        If Len(strExportModul) = 0 Then
            If InStr(strActModul, "Kataster-") > 0 Then
                strExportModul = Replace(strActModul, "-" & DicMainPages(lngActDBObjectID).strActKatasterShortName, "")
            Else
                strExportModul = strActModul
            End If

        End If
        ' Orders are exported from the page's order ID list and do not use the grid selection.
        If strExportModul = "Kataster-Aufträge" Then
            Dim blnFirst As Boolean = True

            Dim lstAuftraege As List(Of Long) = DicMainPages(lngActDBObjectID).lstMaßnahmenliste
            Dim strAuftragIDs As String = ""
            For s = 0 To lstAuftraege.Count - 1
                strAuftragIDs = strAuftragIDs & lstAuftraege(s) & ","
            Next
            ' Drops the trailing comma, so IDs 4 and 7 become "4,7" for the IN clause.
            strAuftragIDs = Strings.Left(strAuftragIDs, Len(strAuftragIDs) - 1)
            Dim VW_Kataster As String = "vw_Flexi" & DicMainPages(lngActDBObjectID).strActKatasterShortName & "_" & lngActClientID
            Dim sql As String = "SELECT * FROM tblAuftragserinnerung WHERE AuftragsErinnID in(" & strAuftragIDs & ") "
            Using cnnAuftrag As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer,
                                                                         strActDatabase,
                                                                         strActSQLUser,
                                                                         strActSQLPassword, 5, True)

                Using cmd As New SqlClient.SqlCommand(sql, cnnAuftrag)

                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader

                        While reader.Read = True
                            Dim dic As New Dictionary(Of String, String)
                            dic.Add("strKatastername", strActModul)
                            dic.Add("lngClientID", lngActClientID)
                            dic.Add("strClient", strActClientname)
                            ' The object ID is the second pipe-separated part of KatObjGen, so
                            ' "A|123|B" yields 123.
                            Dim ObjektID As Long = CLng(Split(Nz(reader("KatObjGen")), "|")(1))

                            Dim Maßnahmen As String = Nz(reader("Auftrag"))
                            dic.Add("Auftrag", reader("AuftragsErinnID"))
                            ' The status lookup reuses the order connection while its reader is
                            ' still open; a separate connection is opened for the geo query below.
                            dic.Add("Auftragsstatus", Auftraege.GetAuftragsstatus(reader("AuftragsErinnID"), cnnAuftrag))
                            dic.Add("AuftrStatusID", Nz(reader("Status")))
                            Dim sqlGPS As String = "SELECT * FROM " & VW_Kataster & " WHERE ObjectID=@ObjectID"

                            Using cnnGPS As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer,
                                                                          strActDatabase,
                                                                          strActSQLUser,
                                                                          strActSQLPassword, 5, True)
                                Using cmdGPS As New SqlClient.SqlCommand(sqlGPS, cnnGPS)
                                    cmdGPS.Parameters.AddWithValue("@ObjectID", ObjektID)
                                    Using readerGPS As SqlClient.SqlDataReader = cmdGPS.ExecuteReader
                                        While readerGPS.Read()

                                            ' These keys are added inside the row loop, so
                                            ' Dictionary.Add throws if the view returns a second
                                            ' row for the same ObjectID.
                                            dic.Add("dblX", Nz(readerGPS("Breite")))
                                            dic.Add("dblY", Nz(readerGPS("Laenge")))
                                            dic.Add("GPSString", Nz(readerGPS("GPSString"), "0"))
                                            dic.Add("ObjectID", readerGPS("ObjectID"))
                                            dic.Add("externObjectID", Nz(readerGPS("externObjectID")))
                                            dic.Add("Abschnitt", Nz(readerGPS("Abschnitt")))
                                            dic.Add("Akt_Generation", Nz(readerGPS("Akt_Generation")))
                                            dic.Add("Nächste_Kontrolle", Nz(readerGPS("Nächste_Kontrolle")))
                                            dic.Add("Letzte_Kontrolle", Nz(readerGPS("Letzte_Kontrolle")))
                                            dic.Add("Kontrolleur", Nz(readerGPS("Kontrolleur")))
                                            dic.Add("Objectart", Nz(readerGPS("Objectart")))
                                            dic.Add("KontrollArt", Nz(readerGPS("KontrollArt")))
                                            dic.Add("Kilometer", Nz(readerGPS("Kilometer"), "0"))
                                            ' Removes the object label from the order text. With
                                            ' Objectart "Mast", externObjectID "17" and text "Mast
                                            ' (17) Schnitt", the result is "Schnitt".
                                            Maßnahmen = Trim(Replace(Maßnahmen, Nz(readerGPS("Objectart")) & " (" & Nz(readerGPS("externObjectID")) & ")", ""))
                                        End While
                                    End Using

                                End Using
                            End Using
                            Maßnahmen = RemoveSonderzeichen(Maßnahmen)
                            ' Spreads the text over three fields. Mid is 1-based and returns ""
                            ' past the end, so a 300-character text gives chars 1–255, then chars
                            ' 255–300, then an empty third field.
                            dic.Add("Maßnahme1", Strings.Left(Maßnahmen, 255))
                            dic.Add("Maßnahme2", Mid(Maßnahmen, 255))
                            dic.Add("Maßnahme3", Mid(Maßnahmen, 510))
                            ' The header is built from the first record's keys only. Later records
                            ' must add their keys in the same order for the value columns to line
                            ' up with it.
                            If blnFirst = True Then
                                blnFirst = False
                                Dim strErsteZeile As String = ""
                                For d = 0 To dic.Count - 1
                                    strErsteZeile = strErsteZeile & RemoveSonderzeichen(dic.Keys(d)) & "|"
                                Next
                                strErsteZeile = Strings.Left(strErsteZeile, Len(strErsteZeile) - 1)

                                ' GetBytes does not emit a byte order mark, even with True, so the
                                ' file contains no BOM.
                                info = New UTF8Encoding(True).GetBytes(strErsteZeile)
                                fs.Write(info, 0, info.Length)
                            End If
                            ' The header has no line break, so each record starts with CRLF, then
                            ' the marker, then CRLF, before its values.
                            info = New UTF8Encoding(True).GetBytes(vbCrLf & "[DATA]" & vbCrLf)
                            fs.Write(info, 0, info.Length)
                            Dim strShapeExport As String = ""

                            For k = 0 To dic.Count - 1

                                'Strings -> SHP-Dateien nicht konform!
                                strShapeExport = strShapeExport & dic.Values(k) & "|"

                            Next
                            strShapeExport = Strings.Left(strShapeExport, Len(strShapeExport) - 1)
                            info = New UTF8Encoding(True).GetBytes(strShapeExport)
                            fs.Write(info, 0, info.Length)
                            ' Marks that at least one order was written, so the converter runs
                            ' below; with no matching orders, i stays 0.
                            i = 1
                        End While

                    End Using
                End Using
            End Using
        Else
            Dim intLast As Integer = DG.SelectedItems.Count - 1
            i = 0
            ' i is the index of the selected row and doubles as the "something processed" flag
            ' checked after the loop.
            While i <= intLast

                Select Case strExportModul
                    Case "Kataster"
                        Dim lngObjID As String
                        Dim strDBEntries As String = ""
                        Dim strParentEntries As String = ""
                        Dim strChildEntries As String = ""
                        Dim strKatasterEntries As String = ""
                        ' The column layout is fixed once, from the first row, and then reused for
                        ' all later rows.
                        If i = 0 Then

                            Dim DicKatasterIDFields As Dictionary(Of Long, String) = DicMainPages(lngActDBObjectID).DicKatasterIDFields

                            Dim DicKatasterKopfdatenFields As Dictionary(Of String, String) = DicMainPages(lngActDBObjectID).DicKatasterKopfdatenFields
                            Dim DicTitles As Dictionary(Of String, String) = DicMainPages(lngActDBObjectID).DicKatasterFieldTitles
                            For k = 0 To DicKatasterKopfdatenFields.Count - 1
                                ' Ignore-list entries are lowercase, so Kopfdaten keys are
                                ' lowercased before the check.
                                If lstIgnoreFields.Contains(DicKatasterKopfdatenFields.Keys(k).ToLower) = False Then

                                    lstDBFields.Add(RemoveSonderzeichen(DicKatasterKopfdatenFields.Keys(k)))
                                    strParentEntries = strParentEntries & RemoveSonderzeichen(DicKatasterKopfdatenFields.Keys(k)) & "|"

                                End If
                            Next

                            For k = 0 To DicKatasterIDFields.Count - 1
                                ' Records the ID field names whose values are later looked up in
                                ' each object's value list; a header title is only added when a
                                ' title exists for the ID.
                                If lstIgnoreFields.Contains("ID" & DicKatasterIDFields.Keys(k)) = False Then
                                    lstKatasterFields.Add("ID" & DicKatasterIDFields.Keys(k))
                                    If DicTitles.ContainsKey(DicKatasterIDFields.Keys(k)) Then
                                        strParentEntries = strParentEntries & RemoveSonderzeichen(DicTitles(DicKatasterIDFields.Keys(k))) & "|"
                                    End If
                                End If
                            Next

                        End If
                        lngObjID = GetHeaderData(DG, i, "ObjectID")

                        'DB-Daten ablesen (Kopfdatengröße (flexible Größe)

                        For DB = 0 To lstDBFields.Count - 1
                            ' The same ignore check as on the first row, so a row's value count
                            ' matches the header columns built there.
                            If lstIgnoreFields.Contains(lstDBFields(DB).ToLower) = False Then
                                strDBEntries = strDBEntries & GetHeaderData(DG, i, lstDBFields(DB)) & "|"
                            End If
                        Next
                        strDBEntries = Strings.Left(strDBEntries, Len(strDBEntries) - 1)

                        Dim lstKatasterValues As New List(Of String)
                        'BegehungsArt des GPS-Datensatzes
                        If DG.SelectedItems.Count = 1 Then
                            lstKatasterValues = DicMainPages(lngActDBObjectID).lstKatasterValues
                        Else
                            lstKatasterValues = cyneren.base.Kataster.GetSingleKatasterValues_ActGeneration(Replace(strActModul, "Kataster-", ""), lngActClientID, lngObjID, cnn)
                        End If


                        'es müssen alle Child-Elemente abgefragt werden
                        For kat = 0 To lstKatasterFields.Count - 1

                            For values = 0 To lstKatasterValues.Count - 1
                                ' Entries have the form "field|value"; the first entry whose name
                                ' matches supplies the value, with a leading space and a trailing
                                ' pipe.
                                If Split(lstKatasterValues(values), "|")(0) = lstKatasterFields(kat) Then
                                    strKatasterEntries = strKatasterEntries & " " & Split(lstKatasterValues(values), "|")(1) & "|"
                                    Exit For
                                End If
                            Next

                        Next
                        Dim dblY As Double
                        If Kataster.DicKatasterGeoDaten.ContainsKey(lngObjID) Then
                            ' X comes from the second pipe field, Y from the first, and the GPS ID
                            ' from the fifth. Dots become commas before CDbl parses with the
                            ' current culture, so "8.5|49.1|a|b|G1" gives dblX 49,1, dblY 8,5 and
                            ' "G1".
                            dblX = CDbl(Replace(Split(Kataster.DicKatasterGeoDaten(lngObjID), "|")(1), ".", ","))
                            dblY = CDbl(Replace(Split(Kataster.DicKatasterGeoDaten(lngObjID), "|")(0), ".", ","))
                            strGPSID = Split(Kataster.DicKatasterGeoDaten(lngObjID), "|")(4)
                        Else
                            dblX = 0
                            dblY = 0
                            ' An empty GPS ID with dblX 0 fails the check below, so the row is
                            ' not written.
                            strGPSID = ""
                        End If


                        Dim lngBenutzerID As Long = lngActClientID
                        Dim strClient As String = strActClientname
                        If i = 0 Then
                            ' The header order here must match the value order in the row string
                            ' below; strChildEntries is never filled, so it adds nothing.
                            strExportShape = "dblX|dblY|GPSString|strKatastername|lngClientID|strClient|" & strParentEntries & strChildEntries
                            info = New UTF8Encoding(True).GetBytes(strExportShape)
                            fs.Write(info, 0, info.Length)
                        End If
                        ' Only builds the row; it is written by the check after the Select block.
                        strExportShape = vbCrLf & "[DATA]" & vbCrLf & dblX & "|" & dblY & "|" & strGPSID & "|" & strActModul & "|" & lngBenutzerID & "|" & strClient & "|" & strDBEntries & "|" & strKatasterEntries

                    ' These modules build no row. dblX and strGPSID keep their values from before,
                    ' which stay 0 and "" when no Kataster row has run, so nothing is written,
                    ' although i still counts the rows.
                    Case "Telematik"

                    Case "Aufträge"

                    Case "TelePOI"

                    Case "Straßenzuweisung", "Strassenzuweisung"

                    Case Else


                End Select
                ' Rows without geo data are skipped. A positive X or a non-empty GPS ID is enough
                ' for the row to be written.
                If dblX > 0 Or Len(strGPSID) > 0 Then
                    info = New UTF8Encoding(True).GetBytes(strExportShape)
                    fs.Write(info, 0, info.Length)
                    strExportShape = Nothing
                End If

                If DG.SelectedItems.Count > 1 Then

                    dblCounter += 1
                    ' Round uses banker's rounding, so 1 of 8 rows gives 12.5 and shows 12%.
                    Dim dblProz As Integer = CInt(Math.Round((dblCounter * 100) / DG.SelectedItems.Count))
                    SetLoadingMainWindow(True, "Daten werden geladen (" & dblProz & "%)", 1)

                End If
                i += 1

            End While
        End If


        ' Closing flushes the file so the converter reads complete data; the connection is only
        ' used by the Kataster branch.
        fs.Close()
        fs.Dispose()
        cnn.Close()
        cnn.Dispose()
        ' In the selection path i ends at the number of selected rows, so the converter runs even
        ' if every row was skipped for missing geo data. The message below appears only for an
        ' empty selection or when no orders were found.
        If i > 0 Then

            ' The folder checks below run once the converter has ended.
            Process.Start(strActApplicationPath & "MakeShape.exe").WaitForExit()
            ' Looks for the output under the application folder first, then under the backend
            ' path.
            If Directory.Exists(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul & "\") Then
                Process.Start("explorer.exe", strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul & "\")
            ElseIf Directory.Exists(strActBackendPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul & "\") Then
                Process.Start("explorer.exe", strActBackendPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul & "\")
            Else
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "erstellte Shape-Dateien wurden nicht gefunden." & vbCrLf & "Pfad falsch oder MapWinGis nicht installiert", "Ok")
            End If
        Else
            Await ShowMessageBox(CurrentWindow, "Keine GPS-Daten", "Zu Ihrer Auswahl wurden leider keine GPS-Daten gefunden!" & vbCrLf & "Die Verarbeitung wird abgebrochen.", "Ok")
        End If
        ' Hides the overlay on both paths after the converter and any message box have finished.
        SetLoadingMainWindow(False)

    End Sub

#End Region

#Region "Shape-Export (wird von ButtonClick vorher abgefragt, ob Kataster)"
#End Region

End Module
