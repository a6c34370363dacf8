' Reads a pipe-delimited export file into module-level arrays and turns its records into WGS84
' point and/or polyline shapefiles with MapWinGIS. ReadAllFromShapeExport must run first. It fills
' strAryHead with the lowercased column names from the first line and strAryData with one row per
' record, and CreateShapes then reads both. CreateShapes scans every record to decide which
' geometry types exist and builds an output folder from the client, client ID and Katastername
' values, which IsInsideFolder checks. It then writes one file per type, and when both types
' occur, the point pass blanks the rows it used so the following polyline pass only sees the rest.
Imports MapWinGIS
Imports System.Windows.Forms

Module modShape
    ''' <summary>
    ''' Lowercased column names from the export's first line. Each record's values are matched to
    ''' these by position after splitting on '|'.
    ''' </summary>
    Public strAryHead() As String
    ''' <summary>
    ''' One row per record: column 0 holds the record's data lines joined, column 1 its media lines
    ''' each followed by '|', and column 2 is only ever cleared. ReadAllFromShapeExport replaces
    ''' this initial size with ReDim.
    ''' </summary>
    Public strAryData(5000, 2) As String
    ''' <summary>
    ''' Creates point and polyline shapefiles from the loaded export data
    ''' </summary>
    Public Function CreateShapes() As Boolean

        Dim objProjection As New GeoProjection
        objProjection.SetWgs84()
        Dim MTShapefile As New Shapefile

        Dim strShapefilePath As String
        Dim strShapefileName As String
        ' Columns named in this list become neither attribute fields nor cell values. The test is
        ' a substring search, so the list must stay lowercase to match the lowercased headers.
        Dim strFieldNames As String = "strKatastername|strClient|lngClientID|dblx|dbly|GPSString|".ToLower
        Dim lngR, lngSF As Integer
        Dim aryHeaderData() As String
        Dim strKatastername As String = ""
        Dim lngClientID As String = ""
        Dim strClient As String = ""
        Dim blnWertpunkt As Boolean = False, blnStreckenklassifizierung As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim blnPointPending As Boolean = False
        Dim strFOK As String = ""
        Dim lngShape As Long, blnFOK As Boolean
        'PolyLineClassification
        Dim blnPolyline As Boolean = False
        Dim lngFieldPos As Integer
        Dim lngFieldIndex As Integer
        Dim lngHeadPos As Integer

        'Daten laden
        aryHeaderData = Split(strAryData(0, 0), "|")

        'Katastername, Client und ClientID finden
        For lngR = 0 To UBound(strAryHead)
            ' Only the first record supplies these three values, and they name the output folder
            ' and file for the whole export.
            Select Case strAryHead(lngR)
                Case "strKatastername".ToLower
                    strKatastername = aryHeaderData(lngR)
                Case "lngClientID".ToLower
                    lngClientID = aryHeaderData(lngR)
                Case "strClient".ToLower
                    strClient = aryHeaderData(lngR)
            End Select
        Next


        aryHeaderData = Nothing
        ' X, Y and the GPS string are found by their header names: GalriTix writes them in columns 3/4/5,
        ' ValtaRel in 0/1/2 (map POIs, Kataster) or after the order columns (Aufträge).
        Dim lngX As Integer = Array.IndexOf(strAryHead, "dblx"), lngY As Integer = Array.IndexOf(strAryHead, "dbly"), lngGPS As Integer = Array.IndexOf(strAryHead, "gpsstring")

        'Wenn zb.2.Koord fehlt kein PUnkt?

        For lngSF = 0 To UBound(strAryData)
            'Daten laden
            aryHeaderData = Split(strAryData(lngSF, 0), "|")
            'Header schreiben
            If Len(aryHeaderData(0)) > 0 Then
                'Feststellen ob Punkte oder Streckendaten aufgenommen wurden
                If Len(aryHeaderData(lngX)) > 1 And Len(aryHeaderData(lngY)) > 1 Then blnWertpunkt = True
                ' Any single record sets a flag for the whole export. A record with a non-empty
                ' column 0 must reach the X, Y and GPS columns.
                If Len(aryHeaderData(lngGPS)) > 1 Then blnStreckenklassifizierung = True
            End If
        Next

        'Ausgehen von Punkten...
        aryHeaderData = Nothing

        'Shapefiles erstellen
        'Pfad erstellen
        If String.IsNullOrEmpty(strBackendPfad) Then strBackendPfad = Application.StartupPath
        ' The folder is built from record values, so the IsInsideFolder check below rejects a
        ' client, ID or Katastername whose '..' segments would leave the Shapes folder. The
        ' function then returns False without writing anything.
        strShapefilePath = strBackendPfad & "\Shapes\" & strClient & "\" & lngClientID & "\" & strKatastername & "\"
        If Not IsInsideFolder(strBackendPfad & "\Shapes\", strShapefilePath) Then Return False
        If Not System.IO.Directory.Exists(strShapefilePath) Then
            System.IO.Directory.CreateDirectory(strShapefilePath)
        End If

        'Dateiname erstellen
        strShapefileName = strKatastername & "_" & Format(Now, "yy_MM_dd") & "_" & Format(Now, "HH_mm_ss")
        ' The file name is checked separately because Katastername appears in it too. The
        ' timestamp has second resolution, so two runs in the same second produce the same name.
        If Not IsInsideFolder(strShapefilePath, strShapefilePath & strShapefileName & ".shp") Then Return False

        ' Points go first when both kinds were found: the name gets '_P' and blnPointPending makes
        ' the loop run a second time for polylines. Clearing blnStreckenklassifizierung keeps the
        ' record loop on the point branch during this first pass.
        If blnStreckenklassifizierung And blnWertpunkt Then
            blnSuccess = MTShapefile.CreateNew(Nothing, ShpfileType.SHP_POINT)
            strShapefileName &= "_P"
            blnStreckenklassifizierung = False
            blnPointPending = True
        ElseIf blnStreckenklassifizierung Then
            blnSuccess = MTShapefile.CreateNew(Nothing, ShpfileType.SHP_POLYLINE)
        ElseIf blnWertpunkt Then
            blnSuccess = MTShapefile.CreateNew(Nothing, ShpfileType.SHP_POINT)
        End If

        'Mit der Schleife starten, wenn ein weiterer Shapefiletyp (Punkt und Streckenklassifizierung) vorhanden ist
        Do
            'FeldDetails definieren 
            lngShape = 0
            ' Set on every pass because the second pass starts with a new Shapefile object.
            MTShapefile.GeoProjection = objProjection
            'Felder
            For lngR = 0 To UBound(strAryHead)
                ' Each remaining header becomes a field named without its three-letter prefix,
                ' e.g. 'strnote' becomes a 255-wide string field 'note'. Headers are lowercased,
                ' so the prefix comparisons use lowercase literals.
                If Not InStr(strFieldNames, strAryHead(lngR), vbBinaryCompare) > 0 Then

                    Dim objField As New Field
                    With objField
                        'Namen bestimmen
                        .Name = Right(strAryHead(lngR), Len(strAryHead(lngR)) - 3)

                        Select Case Left(strAryHead(lngR), 3)
                            Case "str"
                                .Type = FieldType.STRING_FIELD
                                .Width = 255
                            Case "lng"
                                .Type = FieldType.INTEGER_FIELD
                                .Precision = 10
                                .Width = 10
                            Case "int"
                                .Type = FieldType.INTEGER_FIELD
                                .Precision = 10
                                .Width = 10
                            Case "dbl"
                                .Type = FieldType.DOUBLE_FIELD
                                .Precision = 10
                                .Width = 255
                        End Select
                    End With
                    blnSuccess = MTShapefile.EditInsertField(objField, lngR)
                    objField = Nothing
                End If
            Next
            ' After the loop lngR equals the header count, so media fields are appended from that
            ' position onward.
            lngFieldPos = lngR
            blnSuccess = MTShapefile.StartEditingShapes(True)

            'Felder suchen
            For lngSF = 0 To UBound(strAryData)
                'Daten laden
                aryHeaderData = Split(strAryData(lngSF, 0), "|")
                'Header schreiben
                If Len(aryHeaderData(0)) > 0 Then
                    'Punkte in Existierenden Daten am Feldbeginn bestimmen
                    Dim ObjShape As Shape = New Shape
                    ' blnWertpunkt is tested first, so in a combined export the first pass writes
                    ' only points. Records lacking coordinates are skipped and stay in strAryData
                    ' for the polyline pass.
                    If blnWertpunkt Then
                        If Len(aryHeaderData(lngX)) <= 1 Or Len(aryHeaderData(lngY)) <= 1 Then Continue For
                        'PointString Bestimmen "Typ|dblX|dblY"
                        strFOK = Replace(aryHeaderData(lngY) & "|" & aryHeaderData(lngX) & "|", ".", ",")
                        'Punktestring, wenn Punkt, Form oder Linie
                        strFOK = "1;" & strFOK
                        ' The point string lists Y before X and turns decimal points into commas,
                        ' e.g. X '8.5' and Y '47.3' give '1;47,3|8,5|'. Setting blnPolyline marks
                        ' the row for clearing below, whatever the geometry type.
                        blnPolyline = True
                    ElseIf blnStreckenklassifizierung Then
                        If Len(aryHeaderData(lngGPS)) > 1 Then
                            ' Commas and spaces in the GPS string both become '|', e.g. '8.5,47.3
                            ' 8.6,47.4' turns into '3;0;8.5|47.3|8.6|47.4'.
                            strFOK = "3;0;" & aryHeaderData(lngGPS)
                            strFOK = Replace(strFOK, ",", "|")
                            strFOK = Replace(strFOK, " ", "|")
                            blnPolyline = True
                        Else
                            Continue For
                        End If
                    End If
                    blnFOK = ObjShape.CreateFromString(strFOK)
                    ' lngShape counts only inserted shapes, so shape indexes differ from record
                    ' indexes once any record is skipped.
                    blnSuccess = MTShapefile.EditInsertShape(ObjShape, lngShape)
                    ObjShape = Nothing

                    'Bilder eintragen, Feldnamen mit Inhalt suchen.
                    If Len(strAryData(lngSF, 1)) > 0 Then
                        Dim strMediaData() As String
                        'Wenn es Mediadaten gibt Bildername lesen
                        strMediaData = Split(strAryData(lngSF, 1), "|")
                        ' The reader ends every media line with '|', leaving an empty last
                        ' element, hence the upper bound minus one. For example, 'a.jpg|b.jpg|'
                        ' fills Media_0 and Media_1. Fields are created on demand, so the longest
                        ' media list sets how many Media_ columns exist.
                        For lngR = 0 To UBound(strMediaData) - 1
                            'Format String, Media_Nummer
                            lngFieldIndex = MTShapefile.FieldIndexByName("Media_" & lngR)
                            If lngFieldIndex = -1 Then
                                'Neues Feld erstellen wenn: Kein Übereinstimmender Name zu finden ist, der gleich wie der Bildname ist.
                                Dim MediaFeldname As New Field
                                MediaFeldname.Name = "Media_" & lngR
                                MediaFeldname.Type = FieldType.STRING_FIELD
                                MediaFeldname.Width = 255
                                blnSuccess = MTShapefile.EditInsertField(MediaFeldname, lngFieldPos)
                                lngFieldPos += 1
                                blnSuccess = MTShapefile.EditCellValue(MTShapefile.FieldIndexByName("Media_" & lngR), lngShape, strMediaData(lngR))
                            Else
                                blnSuccess = MTShapefile.EditCellValue(MTShapefile.FieldIndexByName("Media_" & lngR), lngShape, strMediaData(lngR))
                            End If
                        Next
                    End If

                    ' Cell values find their field by the prefix-stripped header name, using the
                    ' same exclusion test as field creation, so both loops must stay in step.
                    For lngHeadPos = 0 To UBound(strAryHead)
                        If Not InStr(strFieldNames, strAryHead(lngHeadPos), vbBinaryCompare) > 0 Then
                            strFOK = Right(strAryHead(lngHeadPos), Len(strAryHead(lngHeadPos)) - 3)
                            blnSuccess = MTShapefile.EditCellValue(MTShapefile.FieldIndexByName(strFOK), lngShape, aryHeaderData(lngHeadPos))
                        End If
                    Next
                    lngShape += 1
                End If

                'Verarbeitete Datensätze leeren
                If blnPolyline Then
                    ' Rows are blanked only after a shape was built, and in the combined case this
                    ' keeps the polyline pass from writing point records again. Row 0 may be
                    ' blanked too; its header values were already read at the start.
                    blnPolyline = False
                    strAryData(lngSF, 0) = ""
                    strAryData(lngSF, 1) = ""
                    strAryData(lngSF, 2) = ""
                End If
            Next

            'Datei Speichern
            With MTShapefile
                ' Edits are committed and the file saved before Close, and the spatial index is
                ' then built from the saved file path.
                blnSuccess = .StopEditingShapes(True, True)
                blnSuccess = .SaveAs(strShapefilePath & strShapefileName & ".shp")
                .Close()
                .CreateSpatialIndex(strShapefilePath & strShapefileName & ".shp")
            End With

            'Wenn es eine Punktdatei war und es eine Polylinedatei gibt (Punktaufnahme)
            If blnPointPending Then
                blnStreckenklassifizierung = True
                blnWertpunkt = False
                blnPointPending = False
                ' Dropping the last two characters swaps '_P' for '_L', so both files share the
                ' same timestamped base name. Continue Do reruns field creation on the new
                ' polyline shapefile.
                strShapefileName = strShapefileName.Substring(0, strShapefileName.Length - 2) & "_L"
                'FeldDetails löschen//Neu Bestimmen
                MTShapefile = New Shapefile
                MTShapefile.CreateNew(Nothing, ShpfileType.SHP_POLYLINE)
                Continue Do
            End If
            Exit Do
        Loop

        ' The result reflects only the path checks, and the values the library calls leave in
        ' blnSuccess do not change it.
        Return True
    End Function
    ''' <summary>
    ''' Resolves both paths with GetFullPath so '..' segments are applied before comparing. A
    ''' separator is appended to the base so a sibling such as 'Shapes2' does not count as inside
    ''' 'Shapes'. The prefix comparison ignores case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal strBase As String, ByVal strPath As String) As Boolean
        Dim strFullBase As String = System.IO.Path.GetFullPath(strBase)
        If Not strFullBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            strFullBase &= System.IO.Path.DirectorySeparatorChar
        End If
        Return System.IO.Path.GetFullPath(strPath).StartsWith(strFullBase, System.StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function ReadAllFromShapeExport(ByVal strDateiPfad As String) As Boolean
        '16.03.2016
        Dim blnFlagHead As Boolean
        Dim lngZwisD As Long = 0
        Dim lngR As Long = 0
        Dim strTempHeader As String
        Dim strTempData As String
        Dim blnMedia As Boolean
        'check if file exists
        If Not System.IO.File.Exists(strDateiPfad) Then
            ' Leaving here returns the default False.
            Exit Function
        End If

        ' Appends a closing '[DATA]' line to the file itself so the parse loop below stores the
        ' last record. The file grows by one such line on each call.
        With System.IO.File.AppendText(strDateiPfad)
            .WriteLine(vbCrLf & "[DATA]")
            .Close()
        End With

        'Anzahl Header und Anzahl Daten festlegen
        For Each line In System.IO.File.ReadAllLines(strDateiPfad)
            If Not blnFlagHead Then
                strAryHead = Split(line.ToString.ToLower, "|")
                blnFlagHead = True
            End If

            'If erstes Element
            If Left(line.ToString, 6) = "[DATA]" Then
                lngZwisD += 1
            End If
        Next
        ' ReDim takes the upper bound, so there is one row per '[DATA]' line plus one spare. Rows
        ' past the last record stay empty, and CreateShapes skips them through their empty column
        ' 0.
        ReDim strAryData(lngZwisD, 2)
        '---------------------------------------------
        blnFlagHead = False
        lngZwisD = 0
        strTempHeader = vbNullString
        strTempData = vbNullString

        For Each line In System.IO.File.ReadAllLines(strDateiPfad)
            If Not blnFlagHead Then
                blnFlagHead = True
            Else
                ' A '[DATA]' line stores the record collected so far, and seeds '[DATA]|' only
                ' when nothing is pending. Trace: header, [DATA], 'a|b|', [DATA], 'c|d|', appended
                ' [DATA] stores 'a|b|' in row 0 and 'c|d|' in row 1.
                If Left(line.ToString, 6) = "[DATA]" Then
                    If Len(strTempHeader) > 0 Then
                        strAryData(lngZwisD, 0) = Replace(strTempHeader, "[DATA]|", "")
                        strAryData(lngZwisD, 1) = Replace(strTempData, "[MEDIA]|", "")
                        strTempHeader = vbNullString
                        strTempData = vbNullString
                        lngZwisD += 1
                        blnMedia = False
                    Else
                        strTempHeader = "[DATA]|"
                        blnMedia = False
                    End If
                Else
                    'If MediaInformation
                    If Left(line.ToString, 7) = "[MEDIA]" Then
                        strTempData = "[MEDIA]|"
                        blnMedia = True
                    Else
                        If Not blnMedia Then
                            ' Data lines are joined with no separator, so a line not ending in '|'
                            ' merges its last value with the next line's first.
                            strTempHeader &= line.ToString
                        Else
                            ' Each media line gets a trailing '|', which is why CreateShapes stops
                            ' one element short when reading them.
                            strTempData &= line.ToString & "|"
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function
End Module
