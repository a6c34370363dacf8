' Turns SQL Server geography values and the rows selected in a module's grid into map markers
' saved as personal POIs. ReadGeoType checks the geography's type and calls one of three private
' helpers. The point helper renders "lat|long"; the line and polygon helpers render
' space-separated "lon,lat" pairs. The result is packed into a clsGeoType. SaveAsOwnPOI reads the
' rows selected in the active page's grid and loads coordinates or geography for each row with a
' query chosen by the current module. It hands each result to SaveOwnPOI, which writes one row to
' tblGISKartenInfos. GetGeometryType classifies a coordinate string as line or polygon by checking
' whether it closes on itself.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO.Compression
Imports System.Windows.Controls
Imports cyneren.base
Imports cyneren.base.ArcGIS
Imports cyneren.base.Console
Imports cyneren.base.Digital
Imports cyneren.base.Dokumentenmanagement
Imports cyneren.base.Functions
Imports cyneren.base.GUI
Imports cyneren.base.Logging
Imports cyneren.base.Vehicle
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports Microsoft.SqlServer.Types
Imports Microsoft.Win32

Module Mod_GIS
    ''' <summary>
    ''' Returns Nothing for a null reference, for a value whose ToString is empty, for any type
    ''' other than SqlGeography, and for any exception during conversion. A DBNull read from a
    ''' reader falls into the empty-text case. Point, LineString and Polygon set Markerart to 1, 2
    ''' and 3. Any other geometry type, such as a MultiPolygon, matches no case and yields a
    ''' clsGeoType with default fields.
    ''' </summary>
    Public Function ReadGeoType(GeoType As Object) As clsGeoType
        Dim GeoTypeReturn As New clsGeoType

        If Not IsNothing(GeoType) Then
            If Len(GeoType.ToString) > 0 Then
                Select Case GeoType.GetType.Name
                    Case "SqlGeography"
                        Try
                            ' GeoType is Object, so this call is late-bound; lowercasing lets
                            ' "Point", "LineString" and "Polygon" match the lowercase cases below.
                            Select Case GeoType.STGeometryType.Value.tolower
                                Case "point"
                                    Dim GeographyString As String
                                    GeographyString = GetGeographyType_Point(GeoType)
                                    GeoTypeReturn.Markerart = "1"
                                    GeoTypeReturn.MarkerSize = 15
                                    ' The helper returns latitude first, so X receives longitude
                                    ' and Y latitude: for "47.5|8.7", X is "8.7" and Y is "47.5".
                                    ' A null point gives an empty string, index 1 then fails, and
                                    ' the Catch turns that into Nothing.
                                    GeoTypeReturn.X = Split(GeographyString, "|")(1)
                                    GeoTypeReturn.Y = Split(GeographyString, "|")(0)

                                Case "linestring"
                                    Dim GeographyString As String
                                    GeographyString = GetGeographyType_Line(GeoType)
                                    GeoTypeReturn.Markerart = "2"
                                    GeoTypeReturn.Geostring = GeographyString
                                Case "polygon"
                                    Dim GeographyString As String
                                    GeographyString = GetGeographyType_Polygon(GeoType)
                                    GeoTypeReturn.Markerart = "3"
                                    GeoTypeReturn.Geostring = GeographyString
                            End Select
                        Catch ex As Exception
                            Return Nothing
                        End Try

                    Case Else
                        Return Nothing
                End Select
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
        Return GeoTypeReturn
    End Function
    ''' <summary>
    ''' Formats the first point as "latitude|longitude" with '.' as the decimal separator, so the
    ''' text does not depend on the culture's separator; a null geography gives an empty string. The
    ''' Select Case has only Case Else, so every geometry type takes the same path.
    ''' </summary>
    Private Function GetGeographyType_Point(Type As Object) As String
        Dim GeoType As SqlGeography

        GeoType = Type
        Select Case GeoType.STGeometryType().Value
            Case Else
                Dim PT As SqlGeography

                If GeoType.IsNull Then
                    Return ""
                End If

                ' STPointN is 1-based, so index 1 is the first point.
                PT = GeoType.STPointN(1)

                Return Replace(PT.Lat, ",", ".") & "|" & Replace(PT.Long, ",", ".")
        End Select
    End Function

    ''' <summary>
    ''' Builds a space-separated list of "longitude,latitude" pairs from every point in order, e.g.
    ''' "8.7,47.5 8.8,47.6"; a null geography gives an empty string.
    ''' </summary>
    Private Function GetGeographyType_Line(Type As Object) As String
        Dim GeographyString As String
        Dim GeoType As SqlGeography

        GeographyString = ""
        GeoType = Type
        Select Case GeoType.STGeometryType().Value
            Case Else
                Dim polylineBuilder As New PolylineBuilder(SpatialReferences.Wgs84)

                If GeoType.IsNull Then
                    Return GeographyString
                Else
                    Dim I As Integer

                    ' STPointN counts from 1 while the loop counts from 0, hence I + 1.
                    For I = 0 To GeoType.STNumPoints().Value - 1
                        Dim ST_Point As SqlGeography = GeoType.STPointN(I + 1)
                        ' Commas inside the numbers become dots, so ',' stays reserved as the
                        ' separator between longitude and latitude and ' ' as the separator
                        ' between pairs.
                        GeographyString = GeographyString & Replace(ST_Point.Long.ToString, ",", ".") & "," & Replace(ST_Point.Lat.ToString, ",", ".") & " "
                    Next
                End If

                If Len(GeographyString & "") > 0 Then
                    ' Drops the single trailing space left after the last pair.
                    GeographyString = Left(GeographyString, Len(GeographyString) - 1)
                End If
        End Select

        Return GeographyString
    End Function

    ''' <summary>
    ''' Uses the same text format as GetGeographyType_Line, taking points in STPointN order. For a
    ''' closed ring the first and last pair are equal, which is what GetGeometryType checks to
    ''' report a polygon.
    ''' </summary>
    Private Function GetGeographyType_Polygon(Type As Object) As String
        Dim GeographyString As String
        Dim GeoType As SqlGeography

        GeographyString = ""
        GeoType = Type
        Select Case GeoType.STGeometryType().Value
            Case Else
                Dim polylineBuilder As New PolylineBuilder(SpatialReferences.Wgs84)

                If GeoType.IsNull Then
                    Return GeographyString
                Else
                    Dim I As Integer

                    For I = 0 To GeoType.STNumPoints().Value - 1
                        Dim ST_Point As SqlGeography = GeoType.STPointN(I + 1)
                        GeographyString = GeographyString & Replace(ST_Point.Long.ToString, ",", ".") & "," & Replace(ST_Point.Lat.ToString, ",", ".") & " "
                    Next
                End If

                If Len(GeographyString & "") > 0 Then
                    GeographyString = Left(GeographyString, Len(GeographyString) - 1)
                End If
        End Select

        Return GeographyString
    End Function

    ''' <summary>
    ''' Expects lstReturnedValues in the order title, tip text, description, marker size, geostring,
    ''' color. The marker size must convert to a Byte (0 to 255), or the assignment throws before
    ''' anything is saved. Each selected grid row is looked up with the current module's query, and
    ''' one POI is saved per reader row. A module matching no case saves nothing.
    ''' </summary>
    Public Sub SaveAsOwnPOI(lstReturnedValues As List(Of String))
        Dim strTitle As String
        Dim strTiptext As String
        Dim strDescription As String
        Dim bytMarkerSize As Byte
        Dim strColor As String
        Dim strGeostring As String

        strTitle = lstReturnedValues(0)
        strTiptext = lstReturnedValues(1)
        strDescription = lstReturnedValues(2)
        bytMarkerSize = lstReturnedValues(3)
        strGeostring = lstReturnedValues(4)
        strColor = lstReturnedValues(5)

        Dim DGMain As DataGrid
        ' The grid comes from the page registered under lngActDBObjectID, so the selection saved
        ' is the one on the active page.
        DGMain = CType(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi).GetDGMain()

        Using Conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strModul As String = strActModul
            ' Every module name starting with "Kataster-" is handled by the single Kataster case
            ' below.
            If strModul.StartsWith("Kataster-", StringComparison.OrdinalIgnoreCase) Then
                strModul = "Kataster"
            End If
            Select Case strModul
                Case "Telematik", "Streckenkontrolle"
                    ' Sensor definitions are loaded once before the loop and reused for each GPS
                    ' row's description.
                    Dim objDT_Sensorik As DataTable = Telematik.LoadSensorik_NEW("DT_EinsatzSensorik_NEW", lngActUserID, Conn_SQL)
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim strGeography As String

                        Dim lngTeleEinsatzID As Long = DGMain.SelectedItems(I)("TeleEinsatzID")

                        strSQL = "SELECT * FROM vw_TeleEinsatzPunktDaten
                        WHERE TeleEinsatzID=@TeleEinsatzID"
                        Using Command_Daten As New SqlCommand(strSQL, Conn_SQL)
                            Command_Daten.Parameters.AddWithValue("@TeleEinsatzID", lngTeleEinsatzID)

                            Using Reader_Daten As SqlDataReader = Command_Daten.ExecuteReader
                                While Reader_Daten.Read
                                    ' Stored coordinates are integers scaled by 6,000,000; e.g. X
                                    ' = 52,200,000 gives 8.7 degrees.
                                    Dim dblLongitude As Double = Functions.Nz(Reader_Daten("X"), 0) / 6000000 'Longitude
                                    Dim dblLatitude As Double = Functions.Nz(Reader_Daten("Y"), 0) / 6000000 'Latitude
                                    Dim strPath As String = ""
                                    Dim bytMarkerArt As Byte = 1
                                    ' The marker text is the row's timestamp, a line break and the
                                    ' sensor text for its TeleGPSID, with '▪' characters then
                                    ' removed.
                                    strGeography = Reader_Daten("Zeitstempel").ToString & vbNewLine & Telematik.GetSensorik_NEW(objDT_Sensorik, Reader_Daten("TeleGPSID"), "", "")
                                    strGeography = strGeography.Replace("▪", "")
                                    SaveOwnPOI(strTitle, strTiptext, strGeography, strColor, strPath, dblLongitude, dblLatitude, bytMarkerSize, bytMarkerArt, Conn_SQL)
                                End While
                            End Using
                        End Using
                    Next
                Case "Strassenzuweisung"
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim strGeographyString As String
                        Dim lngKatObjID As Long = DGMain.SelectedItems(I)("NKAbschnittID")

                        ' The geography comes from the POI joined through SchnittID. When the
                        ' section points to a different section through RefNKAbschnID, that
                        ' section's name is returned as Abschnitt; otherwise the section's own
                        ' name is.
                        strSQL = "SELECT tblTelePOI.POIGeography,
                        CASE 
                            WHEN nk.RefNKAbschnID IS NOT NULL AND nk.RefNKAbschnID <> nk.NKAbschnittID
                            THEN nk_ref.Abschnitt
                            ELSE nk.Abschnitt
                        END AS Abschnitt
                        FROM [tbl NK Abschnitte] nk INNER JOIN tblTelePOI ON nk.SchnittID = tblTelePOI.TelePOIID LEFT JOIN [tbl NK Abschnitte] nk_ref ON nk.RefNKAbschnID = nk_ref.NKAbschnittID
                        WHERE nk.NKAbschnittID = @NKAbschnittID;"
                        Using Command_Daten As New SqlCommand(strSQL, Conn_SQL)
                            Command_Daten.Parameters.AddWithValue("@NKAbschnittID", lngKatObjID)
                            Using Reader_Daten As SqlDataReader = Command_Daten.ExecuteReader
                                While Reader_Daten.Read
                                    ' A null POIGeography arrives as DBNull, which ReadGeoType
                                    ' turns into Nothing, so the check below skips such rows.
                                    Dim GeoType As Object = Reader_Daten("POIGeography")
                                    If Not IsNothing(GeoType) Then
                                        Dim ObjGeoType As clsGeoType = Mod_GIS.ReadGeoType(GeoType)
                                        If Not IsNothing(ObjGeoType) Then
                                            Dim bytPOIArt As Byte = ObjGeoType.Markerart
                                            Dim dblLatitude As String = ObjGeoType.Y
                                            Dim dblLongitude As String = ObjGeoType.X
                                            Dim strPOIGeostring As String = ObjGeoType.Geostring
                                            ' In this module the section name, not the description
                                            ' from lstReturnedValues, becomes the marker text.
                                            strGeographyString = Nz(Reader_Daten("Abschnitt"), Nothing)

                                            SaveOwnPOI(strTitle, strTiptext, strGeographyString, strColor, strPOIGeostring, dblLatitude, dblLongitude, bytMarkerSize, bytPOIArt, Conn_SQL)
                                        End If
                                    End If
                                End While
                            End Using
                        End Using
                    Next
                Case "Schadenmanager"
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim strGeography As String
                        Dim lngSchadenPeriodeID As Long = DGMain.SelectedItems(I)("TeleGPSID")

                        strSQL = "SELECT * FROM tblTeleGPS WHERE TeleGPSID=@TeleGPSID"
                        Using Command_Daten As New SqlCommand(strSQL, Conn_SQL)
                            Command_Daten.Parameters.AddWithValue("@TeleGPSID", lngSchadenPeriodeID)

                            Using Reader_Daten As SqlDataReader = Command_Daten.ExecuteReader
                                While Reader_Daten.Read
                                    Dim dblLongitude As Double = Nz(Reader_Daten("X"), 0) / 6000000 'Longitude
                                    Dim dblLatitude As Double = Nz(Reader_Daten("Y"), 0) / 6000000 'Latitude
                                    Dim strPath As String = ""
                                    Dim bytMarkerArt As Byte = 1
                                    strGeography = ""
                                    ' strGeography is emptied just before, so the marker text is
                                    ' only the timestamp followed by a line break.
                                    strGeography = Reader_Daten("Zeitstempel") & vbNewLine & strGeography
                                    SaveOwnPOI(strTitle, strTiptext, strGeography, strColor, strPath, dblLongitude, dblLatitude, bytMarkerSize, bytMarkerArt, Conn_SQL)

                                End While
                            End Using
                        End Using
                    Next
                Case "Kataster"
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim lngKatObjID As Long = DGMain.SelectedItems(I)("ObjectID")

                        strSQL = "SELECT tblObject.Laenge, tblObject.Breite, tblObject.GPSString
                        FROM tblObject
                        WHERE tblObject.ObjectID = @ObjectID"

                        Using Command As New SqlCommand(strSQL, Conn_SQL)
                            Command.Parameters.AddWithValue("@ObjectID", lngKatObjID)

                            Using Reader As SqlDataReader = Command.ExecuteReader
                                While Reader.Read
                                    ' Breite and Laenge are used as stored, without the 6,000,000
                                    ' scaling applied in the other modules.
                                    Dim dblAchse As Double = Nz(Reader("Breite"), 0)
                                    Dim dblLaenge As Double = Nz(Reader("Laenge"), 0)
                                    Dim strGPSString As String = Nz(Reader("GPSString"), "")
                                    Dim bytMarkerArt As Byte = 1

                                    ' An object with a GPS path gets its marker type from
                                    ' Kataster.GetMarkerArt; without one it stays a point (1).
                                    If Len(strGPSString) > 0 Then
                                        bytMarkerArt = Kataster.GetMarkerArt(lngKatObjID, Conn_SQL)
                                    End If

                                    Dim strPath As String
                                    strPath = strGPSString
                                    SaveOwnPOI(strTitle, strTiptext, strDescription, strColor, strPath, dblAchse, dblLaenge, bytMarkerSize, bytMarkerArt, Conn_SQL)
                                End While
                            End Using
                        End Using
                    Next
                Case "Orte"
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim lngKatObjID As Long = DGMain.SelectedItems(I)("NKAbschnittID")

                        strSQL = "SELECT NKGeography FROM [tbl NK Abschnitte] WHERE NKAbschnittID=@NKAbschnittID"
                        Using Command_Daten As New SqlCommand(strSQL, Conn_SQL)
                            Command_Daten.Parameters.AddWithValue("@NKAbschnittID", lngKatObjID)
                            Using Reader_Daten As SqlDataReader = Command_Daten.ExecuteReader
                                While Reader_Daten.Read
                                    Dim GeoType As Object = Reader_Daten("NKGeography")

                                    If Not IsNothing(GeoType) Then
                                        Dim ObjGeoType As clsGeoType = Mod_GIS.ReadGeoType(GeoType)
                                        ' A geography that ReadGeoType cannot convert skips
                                        ' only this row.
                                        If IsNothing(ObjGeoType) Then Continue While
                                        Dim bytPOIArt As Byte = ObjGeoType.Markerart
                                        Dim dblLatitude As String = ObjGeoType.Y
                                        Dim dblLongitude As String = ObjGeoType.X
                                        Dim strPOIGeostring As String = ObjGeoType.Geostring

                                        SaveOwnPOI(strTitle, strTiptext, strDescription, strColor, strPOIGeostring, dblLatitude, dblLongitude, bytMarkerSize, bytPOIArt, Conn_SQL)
                                    End If
                                End While
                            End Using
                        End Using
                    Next
                Case "Aufträge"
                    For I = 0 To DGMain.SelectedItems.Count - 1
                        Dim lngAuftragsID As Long = DGMain.SelectedItems(I)("AuftragsErinnID")

                        ' The Geography column takes precedence; the scaled X/Y point is used only
                        ' when Geography cannot be converted.
                        strSQL = "SELECT X,Y,Geography FROM tblAuftragserinnerung WHERE AuftragsErinnID=@AuftragsErinnID"
                        Using Command_Daten As New SqlCommand(strSQL, Conn_SQL)
                            Command_Daten.Parameters.AddWithValue("@AuftragsErinnID", lngAuftragsID)
                            Using Reader_Daten As SqlDataReader = Command_Daten.ExecuteReader
                                While Reader_Daten.Read
                                    Dim dblLongitude As Double = Nz(Reader_Daten("X"), 0) / 6000000 'Longitude
                                    Dim dblLatitude As Double = Nz(Reader_Daten("Y"), 0) / 6000000 'Latitude
                                    Dim strPath As String = ""
                                    Dim bytMarkerArt As Byte = 1
                                    Dim strGeography As String = strDescription

                                    Dim GeoType As Object = Reader_Daten("Geography")

                                    If Not IsNothing(GeoType) Then
                                        Dim ObjGeoType As clsGeoType = Mod_GIS.ReadGeoType(GeoType)
                                        If Not IsNothing(ObjGeoType) Then
                                            ' ObjGeoType.Y (latitude) is stored in dblLongitude,
                                            ' which is passed as the Breitengrad argument.
                                            ' ObjGeoType.X (longitude) goes through dblLatitude
                                            ' into Laengengrad.
                                            bytMarkerArt = ObjGeoType.Markerart
                                            dblLongitude = ObjGeoType.Y
                                            dblLatitude = ObjGeoType.X
                                            strPath = ObjGeoType.Geostring

                                            SaveOwnPOI(strTitle, strTiptext, strGeography, strColor, strPath, dblLongitude, dblLatitude, bytMarkerSize, bytMarkerArt, Conn_SQL)
                                        Else
                                            ' Reached when Geography is DBNull or of a type
                                            ' ReadGeoType rejects. The X/Y fallback is saved only
                                            ' when neither scaled coordinate is 0, so rows without
                                            ' a position produce no marker.
                                            If dblLongitude <> "0" And dblLatitude <> "0" Then
                                                SaveOwnPOI(strTitle, strTiptext, strGeography, strColor, strPath, dblLongitude, dblLatitude, bytMarkerSize, bytMarkerArt, Conn_SQL)
                                            End If

                                        End If
                                    Else

                                        If dblLongitude <> "0" And dblLatitude <> "0" Then
                                            SaveOwnPOI(strTitle, strTiptext, strGeography, strColor, strPath, dblLongitude, dblLatitude, bytMarkerSize, bytMarkerArt, Conn_SQL)
                                        End If
                                    End If

                                End While
                            End Using
                        End Using
                    Next
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Holds ReadGeoType's result. Markerart is 1 for a point, 2 for a line and 3 for a polygon. X
    ''' (longitude), Y (latitude) and MarkerSize (15) are set only for points; Geostring only for
    ''' lines and polygons.
    ''' </summary>
    Public Class clsGeoType
        Public Markerart As Byte
        Public MarkerSize As Integer
        Public X As String
        Public Y As String
        Public Geostring As String
    End Class

    ''' <summary>
    ''' Writes one marker to tblGISKartenInfos through SQL.InsertInto, passing a dictionary that
    ''' maps column names to ready-made SQL literals. Text values are wrapped in single quotes with
    ''' embedded quotes doubled; numbers go in unquoted. State, opacity, ForeignKey and Modul are
    ''' fixed, while user, client and timestamp come from the current session.
    ''' </summary>
    Public Sub SaveOwnPOI(Title As String, TipText As String, Beschreibung As String, ColorString As String, GPSString As String, Breitengrad As String, Laengengrad As String, MarkerSize As Byte, MarkerArt As Byte, SQLConn As SqlConnection)
        Try
            Dim DicSave As New Dictionary(Of String, String)
            DicSave.Add("State", "'public'")
            DicSave.Add("Markerinfos", "'" & Replace(Beschreibung, "'", "''") & "'")
            DicSave.Add("MarkerColor", "'" & Replace(ColorString, "'", "''") & "'")
            DicSave.Add("GPSString", "'" & Replace(GPSString, "'", "''") & "'")
            DicSave.Add("ForeignKey", 0)
            ' Coordinates only have ',' replaced by '.', so a culture-formatted value such as
            ' "47,5" is stored as "47.5".
            DicSave.Add("Breitengrad", "'" & Replace(Breitengrad, ",", ".") & "'")
            DicSave.Add("MarkerSize", MarkerSize)
            DicSave.Add("TipText", "'" & Replace(TipText, "'", "''") & "'")
            DicSave.Add("opacity", 1)
            DicSave.Add("Laengengrad", "'" & Replace(Laengengrad, ",", ".") & "'")
            DicSave.Add("MarkerArt", MarkerArt)
            DicSave.Add("Title", "'" & Replace(Title, "'", "''") & "'")
            DicSave.Add("Modul", "'Eigene POIs'")
            DicSave.Add("User", "'" & Replace(strActUsername, "'", "''") & "'")
            DicSave.Add("ClientID", lngActClientID)
            DicSave.Add("Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'")

            SQL.InsertInto("tblGISKartenInfos", DicSave, SQLConn)
        Catch ex As Exception
            ' Errors are shown and swallowed, so a failing insert does not stop SaveAsOwnPOI's
            ' loops from saving the remaining rows.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Classifies a "lon,lat lon,lat ..." string by whether its first and last pairs match within
    ''' 0.00001 on both axes. It returns "3" for a closed ring (polygon) and "2" otherwise, matching
    ''' ReadGeoType's Markerart codes; fewer than two pairs give "Unbekannt". E.g. "8.1,47.2
    ''' 8.2,47.3 8.1,47.2" gives "3". The Integer results become strings through the declared return
    ''' type.
    ''' </summary>
    Public Function GetGeometryType(coords As String) As String
        Dim parts = coords.Trim().Split(" "c)
        If parts.Length < 2 Then Return "Unbekannt"

        Dim first = parts.First().Split(","c)
        Dim last = parts.Last().Split(","c)

        ' Parsing uses the invariant culture, so values need '.' decimals, as the Geostring
        ' helpers produce; a pair without a comma throws on the index 1 lookup.
        Dim x1 = Double.Parse(first(0), System.Globalization.CultureInfo.InvariantCulture)
        Dim y1 = Double.Parse(first(1), System.Globalization.CultureInfo.InvariantCulture)
        Dim x2 = Double.Parse(last(0), System.Globalization.CultureInfo.InvariantCulture)
        Dim y2 = Double.Parse(last(1), System.Globalization.CultureInfo.InvariantCulture)

        Dim tolerance = 0.00001

        If Math.Abs(x1 - x2) < tolerance AndAlso Math.Abs(y1 - y2) < tolerance Then
            Return 3
        Else
            Return 2
        End If
    End Function

End Module
