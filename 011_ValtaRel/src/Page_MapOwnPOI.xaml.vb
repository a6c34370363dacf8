' Lets the user create, edit, delete and export their own map markers (points, lines and areas)
' stored as rows of tblGISKartenInfos, and turn one marker into an order row in
' tblAuftragserinnerung. Each time the page becomes visible it asks the map control UC whether an
' existing marker is being edited. That flag chooses between edit mode, which loads the row by its
' ID, and new mode, which fills the title combo and takes its geometry from the sketch on the map.
' Saving projects the sketched geometry to WGS 84, inserts or updates the row, and has UC reload
' and redraw its overlays before Reset stops the sketch. When opened with the argument
' "boolInputPage", the page acts as a dialog instead: it hands the entered values back through
' ReturnedValue and closes the sub window without writing to the database.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports cyneren.base

Public Class Page_MapOwnPOI
    ''' <summary>
    ''' Map control of the active main page. It is fetched again each time the page becomes visible
    ''' and in each delete handler, and every map update after a save or delete goes through it.
    ''' </summary>
    Private UC As UC_Map
    ''' <summary>
    ''' True when the page was shown for a new marker and False in edit mode; on save it decides
    ''' between INSERT and UPDATE.
    ''' </summary>
    Private boolNew As Boolean
    ''' <summary>
    ''' Set once in Page_Initialized from the open argument. In this mode, save, abort and close end
    ''' by closing the sub window instead of working on the map.
    ''' </summary>
    Private boolInputPage As Boolean = False

    ''' <summary>
    ''' On save in dialog mode this holds title, tip text, description, marker size, opacity and
    ''' color, in that order. Abort and close set it to Nothing, so the caller can tell a cancel
    ''' from a save.
    ''' </summary>
    Public Property ReturnedValue As List(Of String)

    ''' <summary>
    ''' The open argument is a global set by the caller. It is read here once and then cleared.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        If Len(strActOpenArgs) > 0 Then
            If strActOpenArgs = "boolInputPage" Then
                boolInputPage = True
                Me.Height = (415)
            End If
        End If

        ' Cleared whatever it held, so the next page that opens does not see the same argument.
        strActOpenArgs = ""

        ExecStartUpProcedures()

        ' Each wrapper control keeps its editable element at Content.children(0); focus goes to
        ' the text element of the title combo.
        UC_cboTitel.Content.children(0).focus()
    End Sub

    Private Sub ExecStartUpProcedures()
        ' For main page object ID 79, the description panel is disabled and dimmed; every other ID
        ' leaves it enabled.
        Select Case lngActDBObjectID
            Case 79
                SP_Beschreibung.IsEnabled = False
                SP_Beschreibung.Opacity = 0.7
        End Select
    End Sub

    ''' <summary>
    ''' Runs on both show and hide, but only a show (NewValue True) does any work. The page instance
    ''' is reused, so the mode and the state of the controls are set here rather than at
    ''' construction.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue = True Then
            ' UC is refreshed on each show because the active main page may have changed since the
            ' last one.
            UC = DicMainPages(lngActDBObjectID).getUC_Map()
            If UC.boolEditOwnPois = True Then
                ' The edit flag is consumed here. Unless the map sets it again, the next show of
                ' the page starts in new mode.
                UC.boolEditOwnPois = False

                boolNew = False

                'Controls füllen für das Editiren
                DDB.Visibility = 0
                ' Title, title combo and opacity slider are locked in edit mode; the UPDATE on
                ' save does not write the title.
                UC_Titel.IsEnabled = False
                UC_cboTitel.IsEnabled = False
                SL_Transparenz.IsEnabled = False

                ' The reader below reads these columns by index 0 to 4, so their order in the
                ' SELECT must stay as it is.
                Dim strSQL As String = "SELECT TipText, Markerinfos, MarkerColor, MarkerSize, opacity
                FROM tblGISKartenInfos
                WHERE KartInfoID=@KartInfoID"

                Using mySQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    Using mySQLCommand As New SqlCommand(strSQL, mySQLConnection)
                        mySQLCommand.Parameters.AddWithValue("@KartInfoID", UC.lngEditOwnPois_ID)
                        Using myReader As SqlDataReader = mySQLCommand.ExecuteReader()

                            ' KartInfoID picks at most one row. If it matches none, the controls
                            ' keep whatever they showed before.
                            While myReader.Read()
                                ' ID and title come from the map control, not from the row.
                                UC_ID.Content.children(0).text = UC.lngEditOwnPois_ID
                                UC_Titel.Content.children(0).text = UC.strEditOwnPois_Title
                                UC_cboTitel.Content.children(0).text = UC.strEditOwnPois_Title

                                ' Nz turns a NULL column into an empty string, so the text boxes
                                ' never receive DBNull.
                                UC_Tiptext.Content.children(0).text = Nz(myReader.GetValue(0), "")
                                UC_Beschreibung.Content.children(0).text = Nz(myReader.GetValue(1), "")

                                SL_Linienstärke.Value = myReader.GetValue(3)
                                SL_Transparenz.Value = myReader.GetValue(4)

                                ' The stored color is the text that save writes from
                                ' Background.ToString, which for a SolidColorBrush is a hex string
                                ' such as #FF00FF00. BrushConverter turns it back into a brush.
                                btnEditColor.Content.Background = New BrushConverter().ConvertFrom(myReader.GetValue(2).ToString())
                            End While
                        End Using
                    End Using
                End Using
            Else
                boolNew = True

                ' Visibility is set through WPF enum numbers: 0 is Visible and 2 is Collapsed.
                DDB.Visibility = 2
                UC_Titel.IsEnabled = True
                UC_cboTitel.IsEnabled = True
                SL_Transparenz.IsEnabled = True

                Try
                    ' Lines and polygons start with width 8, while points keep the slider's
                    ' current value. The Try absorbs the exception thrown when ActSketchGeo is
                    ' Nothing and GetType cannot be called.
                    If ((UC.ActSketchGeo.GetType.Name = "Polyline" Or UC.ActSketchGeo.GetType.Name = "Polygon")) Then
                        SL_Linienstärke.Value = 8
                    End If
                Catch ex As Exception

                End Try

                ' The apply-to-all option exists only for edits, so it is collapsed for new
                ' markers.
                SP_AdminSaveForAll.Visibility = 2

                ' GROUP BY returns each title of the client once, which gives the list of existing
                ' layer groups to choose from.
                Dim strSQL As String = "SELECT tblGISKartenInfos.Title
                FROM tblGISKartenInfos
                WHERE tblGISKartenInfos.ClientID = " & lngActClientID & "
                GROUP BY tblGISKartenInfos.Title"

                Dim MyCbo As ComboBox

                ' Dialog mode switches to the second combo and hides the plain title, ID and
                ' delete panels, so the combo that gets filled depends on the mode.
                If boolInputPage = True Then
                    SP_UCTitle.Visibility = 2
                    btnDeleteOwnPOI.Visibility = 2
                    SP_ID.Visibility = 2
                    DDB.Visibility = 2

                    SP_UCcboTitle.Visibility = 0

                    MyCbo = UCcbo_Titel.Content.children(0)
                Else
                    MyCbo = UC_cboTitel.Content.children(0)
                End If

                'UC für Titelauswahl befüllen
                Using mySQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    SetValues.SetComboSource(MyCbo, strSQL, "Title|Text", "Title", "Title", mySQLConnection)
                End Using

            End If
        End If
    End Sub

    Private Sub btnAbortOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        Reset()
    End Sub

    ''' <summary>
    ''' In normal mode this returns the page to a blank new-marker state and hands the screen back
    ''' through SwitchLockScreen. In dialog mode it only cancels and closes.
    ''' </summary>
    Private Sub Reset()
        If boolInputPage = True Then
            ReturnedValue = Nothing
            MainSubWindow_Global.Close()
            Exit Sub
        End If

        UC_Titel.Content.children(0).text = ""
        UC_cboTitel.Content.children(0).text = ""
        UC_Tiptext.Content.children(0).text = ""
        UC_Beschreibung.Content.children(0).text = ""

        SL_Linienstärke.Value = 15
        SL_Transparenz.Value = 100

        ' The sketch is stopped and ActSketchGeo cleared, so a later save cannot pick up the old
        ' geometry.
        UC.myMapView.SketchEditor.Stop()
        SwitchLockScreen(strActModul, NavigationService.Source.ToString)
        UC.ActSketchGeo = Nothing
    End Sub

    Private Sub btnEditColor_Click(sender As Object, e As RoutedEventArgs)
        ' Uses the WinForms dialog. Only R, G and B are copied, so the resulting brush is always
        ' opaque, and a choice whose Name is "Black" leaves the current color unchanged.
        Dim colorDialog_origin As New System.Windows.Forms.ColorDialog()
        If colorDialog_origin.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If colorDialog_origin.Color.Name <> "Black" Then
                CType(sender.content, Border).Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(colorDialog_origin.Color.R, colorDialog_origin.Color.G, colorDialog_origin.Color.B))
            End If
        End If
    End Sub

    ''' <summary>
    ''' In normal mode, unlike Reset, closing keeps the field contents and the sketch geometry; it
    ''' only switches the lock screen.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        If boolInputPage = True Then
            ReturnedValue = Nothing
            MainSubWindow_Global.Close()
            Exit Sub
        End If
        SwitchLockScreen(strActModul, NavigationService.Source.ToString)
    End Sub


    Private Sub MI_Export_Click(sender As Object, e As RoutedEventArgs)
        ' The menu item's Tag picks the scope. "1" exports the single row whose ID is shown, and
        ' "2" exports every row with the selected title; any other tag does nothing.
        If sender.tag = "1" Then
            ExportShape(True)
        ElseIf sender.tag = "2" Then
            ExportShape(False)
        End If
    End Sub

    ''' <summary>
    ''' Turns a GPS string of "x,y" pairs, separated by spaces or line breaks, into WKT of the given
    ''' kind: 1 is a point, 2 a line and anything else a polygon. For example, "8.1,47.2 8.3,47.4"
    ''' with Markerart 2 gives LINESTRING(8.1 47.2, 8.3 47.4). An optional point goes first, written
    ''' Y before X.
    ''' </summary>
    Private Function BuildWktFromGeoString(geoString As String, Markerart As Byte, Optional geoPoint As Point? = Nothing) As String
        Dim allCoordinates As New List(Of String)

        ' Geografischer Punkt (optional)
        If geoPoint.HasValue Then
            Dim pt = geoPoint.Value
            ' The invariant culture always gives a dot as the decimal separator, whatever the
            ' user's locale.
            Dim lon = pt.X.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim lat = pt.Y.ToString(System.Globalization.CultureInfo.InvariantCulture)
            allCoordinates.Add($"{lat} {lon}")
        End If

        ' Geometry-Punkte hinzufügen
        If Not String.IsNullOrWhiteSpace(geoString) Then
            Dim separator() As Char = {vbCr, vbLf, " "c}
            ' RemoveEmptyEntries drops the empty piece left by the trailing space that save
            ' appends after each pair.
            Dim vertexPairs = geoString.Split(separator, StringSplitOptions.RemoveEmptyEntries)

            For Each pair In vertexPairs
                Dim coords = pair.Split(","c)
                ' A piece that does not split into exactly two parts is skipped without any error.
                If coords.Length = 2 Then
                    Dim lon = coords(0).Trim()
                    Dim lat = coords(1).Trim()
                    allCoordinates.Add($"{lon} {lat}")
                End If
            Next
        End If

        ' Marker-Art prüfen und WKT erzeugen
        Select Case Markerart
            Case 1 ' Punkt
                ' Only the first coordinate is used. If there are no coordinates at all, the index
                ' access throws.
                Return $"POINT({allCoordinates(0)})"

            Case 2 ' Linie
                Return $"LINESTRING({String.Join(", ", allCoordinates)})"

            Case Else ' Polygon
                ' A polygon ring must end where it starts, so A, B, C becomes A, B, C, A, while an
                ' already closed ring is left alone. The check compares text, so "8.10 47" and
                ' "8.1 47" count as different points.
                If allCoordinates(0) <> allCoordinates(allCoordinates.Count - 1) Then
                    allCoordinates.Add(allCoordinates(0)) ' Polygon schließen
                End If
                Return $"POLYGON(({String.Join(", ", allCoordinates)}))"
        End Select
    End Function

    ''' <summary>
    ''' Returns SQL text, not a value: a geography constructor call that the server evaluates once
    ''' this string is embedded in a statement. SRID 4326 is WGS 84, the same reference used when
    ''' projecting on save.
    ''' </summary>
    Public Function WktToSqlGeographyConstructor(wkt As String) As String
        If String.IsNullOrWhiteSpace(wkt) Then
            Throw New Exception("WKT ist leer.")
        End If

        ' Doubling each apostrophe keeps the WKT inside the single-quoted literal.
        Dim safeWkt = wkt.Trim().Replace("'", "''") ' SQL-Escape für Apostrophe
        Dim wktUpper = safeWkt.ToUpperInvariant()

        ' The prefix test needs the parenthesis right after the keyword. "POINT (8 47)", with a
        ' space, falls through to STGeomFromText, which accepts any geometry type.
        If wktUpper.StartsWith("POINT(") Then
            Return $"geography::STPointFromText('{safeWkt}', 4326)"
        ElseIf wktUpper.StartsWith("LINESTRING(") Then
            Return $"geography::STLineFromText('{safeWkt}', 4326)"
        ElseIf wktUpper.StartsWith("POLYGON(") Then
            Return $"geography::STPolyFromText('{safeWkt}', 4326)"
        Else
            Return $"geography::STGeomFromText('{safeWkt}', 4326)"
        End If
    End Function


    ''' <summary>
    ''' Reads the form into locals. It then either returns them to the caller (dialog mode) or
    ''' writes them to tblGISKartenInfos and refreshes the map control. A non-empty combo text
    ''' overwrites the plain title field, so the combo choice wins.
    ''' </summary>
    Private Async Sub btnSaveOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        If boolInputPage = True Then
            If Len(UCcbo_Titel.Content.children(0).text) > 0 Then
                UC_Titel.Content.children(0).Text = UCcbo_Titel.Content.children(0).text
            End If
        Else
            If Len(UC_cboTitel.Content.children(0).text) > 0 Then
                UC_Titel.Content.children(0).Text = UC_cboTitel.Content.children(0).text
            End If
        End If

        ' The title is the only required field; without it nothing is saved.
        If Len(UC_Titel.Content.children(0).Text) > 0 Then
            Dim strBeschreibung As String = UC_Beschreibung.Content.children(0).Text
            ' Background.ToString yields the hex text that edit mode later passes back into
            ' BrushConverter.
            Dim strMarkerColor As String = btnEditColor.Content.Background.ToString
            ' The sliders hold Double values, which are converted to Long when assigned.
            Dim lngMarkerSize As Long = SL_Linienstärke.Value
            Dim strTipText As String = UC_Tiptext.Content.children(0).Text
            Dim strTitle As String = UC_Titel.Content.children(0).Text
            Dim strModul As String = "Eigene POIs"
            Dim strGPSString As String = ""
            Dim lngOpacity As Long = SL_Transparenz.Value
            Dim strState As String = "public"
            Dim lngKeyIDForeign As Long
            Dim dblLatitude, dblLongitude As Double
            Dim lngMarkerArt As Long

            ' A description of exactly "00:00:00" is saved as empty.
            If strBeschreibung = "00:00:00" Then
                strBeschreibung = ""
            End If

            Dim MarkerArt As Byte = 1 'Punkt

            ' Dialog mode stops here: the values go to the caller, no geometry is read and nothing
            ' is written.
            If boolInputPage = True Then
                Dim list As New List(Of String)
                'UC_Titel
                'UC_Tiptext
                'UC_Beschreibung
                'SL_Linienstärke
                'SL_Transparenz
                'btnEditColor

                list.Add(strTitle)
                list.Add(strTipText)
                list.Add(strBeschreibung)
                ' The numbers are added to the List(Of String) by implicit conversion to text.
                list.Add(lngMarkerSize)
                list.Add(lngOpacity)
                list.Add(strMarkerColor)

                ReturnedValue = list
                MainSubWindow_Global.Close()
                Exit Sub
            End If

            ' Without a sketch geometry, the row is written with lngMarkerArt 0, both coordinates
            ' 0 and an empty GPS string.
            If Not IsNothing(UC.ActSketchGeo) Then
                ' The kind comes from the runtime type name. MapPoint is a point, Polyline is a
                ' line, and every other type, Polygon included, is an area.
                If UC.ActSketchGeo.GetType.Name = "MapPoint" Then
                    MarkerArt = 1 'Punkt
                ElseIf UC.ActSketchGeo.GetType.Name = "Polyline" Then
                    MarkerArt = 2 'Linie
                Else
                    MarkerArt = 3 'Fläche
                End If

                Select Case MarkerArt
                    ' A point keeps its WGS 84 coordinates in the latitude and longitude variables
                    ' and leaves GPSString empty.
                    Case 1 'Punkt
                        lngMarkerArt = MarkerArt
                        Dim WGS84Point As MapPoint

                        If UC.ActSketchGeo.GetType.Name = "MapPoint" Then
                            WGS84Point = GeometryEngine.Project(UC.ActSketchGeo, SpatialReferences.Wgs84)
                            dblLatitude = WGS84Point.Y
                            dblLongitude = WGS84Point.X
                        Else
                            For C = 0 To CType(UC.ActSketchGeo, Multipoint).Points.Count - 1
                                WGS84Point = CType(GeometryEngine.Project(UC.ActSketchGeo, SpatialReferences.Wgs84), Multipoint).Points.Item(C)

                                WGS84Point = GeometryEngine.Project(WGS84Point, SpatialReferences.Wgs84)

                                ' Replace first turns the Double into text under the current
                                ' culture and then forces a dot. For example, 8,25 in a German
                                ' locale becomes "8.25".
                                strGPSString &= Replace(WGS84Point.X, ",", ".") & "," & Replace(WGS84Point.Y, ",", ".") & " "
                            Next
                        End If
                    ' Lines and areas store only the vertices of the first part. Each vertex is
                    ' projected to WGS 84 and appended as "x,y " with a trailing space.
                    Case 2, 3 'Linie, Fläche
                        lngMarkerArt = MarkerArt
                        For C = 0 To CType(UC.ActSketchGeo, Multipart).Parts(0).PointCount - 1
                            Dim WGS84Point As MapPoint = GeometryEngine.Project(CType(UC.ActSketchGeo, Multipart).Parts(0).Points(C), SpatialReferences.Wgs84)

                            strGPSString &= Replace(WGS84Point.X, ",", ".") & "," & Replace(WGS84Point.Y, ",", ".") & " "
                        Next
                End Select
            End If

            Dim lstMapGraphicOverlayItems As New List(Of GraphicsOverlay)
            Dim strSQL As String
            If boolNew = True Then
                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    ' Description, tip text, title and user are passed as parameters; the other
                    ' values are joined into the text. A point fills Breitengrad and Laengengrad
                    ' and leaves GPSString empty, while a line or area fills GPSString and leaves
                    ' both coordinates 0. Every new row gets State 'public' and module 'Eigene
                    ' POIs'.
                    strSQL = "INSERT INTO tblGISKarteninfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, Laengengrad, MarkerArt, Title, Modul, opacity, [User], [Timestamp], [State] )
                    SELECT  @Markerinfos, '" & strMarkerColor & "', '" & strGPSString & "', " & lngKeyIDForeign & ", " & lngActClientID & ", " & Replace(dblLatitude, ",", ".") & ", " & lngMarkerSize & ", @TipText, " & Replace(dblLongitude, ",", ".") & ", " & lngMarkerArt & ", @Title, '" & strModul & "', " & lngOpacity & ", @User, '" & FormatDateToSQLDateTime(Now()) & "', '" & strState & "'"
                    Dim myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                    myCMD.Parameters.AddWithValue("@Markerinfos", If(strBeschreibung, ""))
                    myCMD.Parameters.AddWithValue("@TipText", If(strTipText, ""))
                    myCMD.Parameters.AddWithValue("@Title", strTitle)
                    myCMD.Parameters.AddWithValue("@User", If(strActUsername, ""))
                    myCMD.ExecuteNonQuery()
                End Using

                ' A throwaway CheckBox carries the title in its Tag, so the map control switches
                ' that layer group on. The reload that follows then shows the new marker at once.
                UC.chkOwnPOI_Click(New CheckBox With {.Tag = strTitle, .IsChecked = True}, Nothing)
                UC.LoadOwnPois()
                ShowStatusInfo("Datensatz gespeichert", "Green", 1)
            Else
                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    ' Edit mode updates the row by its ID. Only description, tip text, color,
                    ' size, opacity, user and timestamp change; title, geometry and marker kind
                    ' stay as they are.
                    strSQL = "UPDATE tblGISKarteninfos
                    SET Markerinfos = @Markerinfos, MarkerColor = '" & btnEditColor.Content.Background.ToString & "', MarkerSize = " & CLng(SL_Linienstärke.Value) & ", TipText = @TipText" &
                        ", [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now()) & "', opacity = " & CLng(SL_Transparenz.Value) & "
                    WHERE KartInfoID=@KartInfoID"
                    Dim myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                    myCMD.Parameters.AddWithValue("@Markerinfos", Nz(UC_Beschreibung.Content.children(0).text, ""))
                    myCMD.Parameters.AddWithValue("@TipText", Nz(UC_Tiptext.Content.children(0).text, ""))
                    myCMD.Parameters.AddWithValue("@User", If(strActUsername, ""))
                    myCMD.Parameters.AddWithValue("@KartInfoID", UC.lngEditOwnPois_ID)
                    myCMD.ExecuteNonQuery()

                    ' Only when the admin panel is visible and its box is ticked are color, size
                    ' and opacity copied to every public row of this client that has the same
                    ' title, so the whole layer group looks alike.
                    If SP_AdminSaveForAll.Visibility = 0 Then
                        If CB_SaveForAll.IsChecked = True Then
                            strSQL = "UPDATE tblGISKarteninfos
                            SET MarkerColor = '" & btnEditColor.Content.Background.ToString & "', MarkerSize = " & CLng(SL_Linienstärke.Value) &
                                ", [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now()) & "', opacity = " & CLng(SL_Transparenz.Value) & "
                            WHERE Title=@Title AND ClientID=" & lngActClientID & " AND State='public'"
                            myCMD = New SqlCommand(strSQL, mySQLConnection_write)
                            myCMD.Parameters.AddWithValue("@User", If(strActUsername, ""))
                            myCMD.Parameters.AddWithValue("@Title", strTitle)
                            myCMD.ExecuteNonQuery()
                        End If
                    End If
                End Using
                ' Overlays are cleared under the title that was loaded for editing, and only then
                ' reloaded.
                UC.ResetOwnPOIs(UC.strEditOwnPois_Title)
                UC.LoadOwnPois()
            End If

            ' The redraw runs after both insert and update, and Reset then clears the form and
            ' hands the screen back.
            UC.ShowOwnPOIs(strTitle, UC.boolShowLabels)

            Reset()
        Else
            ' In dialog mode a missing title ends the handler without a message.
            If boolInputPage = True Then Exit Sub
            If Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok") = True Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the whole layer group, meaning every row of this client with the edited title. Each
    ''' delete handler here first awaits CheckGIS with level 3, and a False result ends it without a
    ''' message.
    ''' </summary>
    Private Async Sub btnDeleteOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = True Then
            If Await ShowMessageBox(CurrentWindow, "Layer löschen", "Möchten Sie die ausgewählte Layergruppe (" & UC.strEditOwnPois_Title & ") wirklich löschen?" & vbCrLf & "Vorsicht, es wird die komplette Layergruppe gelöscht!", "Ja", "Nein") = True Then
                ' UC is fetched again after the awaited dialogs, so the following calls use the
                ' current main page's map control.
                UC = DicMainPages(lngActDBObjectID).getUC_Map()

                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    strSQL = "DELETE FROM tblGISKartenInfos
                WHERE Title=@Title AND ClientID=@ClientID"
                    Using myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                        myCMD.Parameters.AddWithValue("@Title", If(UC.strEditOwnPois_Title, ""))
                        myCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        myCMD.ExecuteNonQuery()
                    End Using
                End Using

                ' Here reset and redraw use the button's Tag as the title, not
                ' strEditOwnPois_Title.
                UC.ResetOwnPOIs(sender.tag)
                UC.ShowOwnPOIs(sender.tag, UC.boolShowLabels)

                UC.LoadOwnPois()
                SwitchLockScreen(strActModul, NavigationService.Source.ToString)
                Await UC.ZoomToAllOverlayGraphicsAsync(UC.myMapView)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes only the row whose ID is shown in the ID field.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = True Then
            If Await ShowMessageBox(CurrentWindow, "Layer löschen", "Möchten Sie den ausgewählte Layer wirklich löschen?", "Ja", "Nein") = True Then
                UC = DicMainPages(lngActDBObjectID).getUC_Map()

                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    strSQL = "DELETE FROM tblGISKartenInfos
                WHERE KartInfoID=@KartInfoID"
                    Using myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                        myCMD.Parameters.AddWithValue("@KartInfoID", Nz(UC_ID.Content.children(0).text, ""))
                        myCMD.ExecuteNonQuery()
                    End Using
                End Using

                ' Both title texts are passed in turn, so overlays filed under either name are
                ' cleared before the redraw.
                UC.ResetOwnPOIs(UC_Titel.Content.children(0).text)
                UC.ResetOwnPOIs(UC_cboTitel.Content.children(0).text)
                UC.ShowOwnPOIs(UC_Titel.Content.children(0).text, UC.boolShowLabels)

                UC.LoadOwnPois()
                SwitchLockScreen(strActModul, NavigationService.Source.ToString)
                ' After the reload the map zooms to the extent of all remaining overlay graphics.
                Await UC.ZoomToAllOverlayGraphicsAsync(UC.myMapView)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like btnDeleteOwnPOI_Click, except that the overlays are reset and redrawn under
    ''' strEditOwnPois_Title.
    ''' </summary>
    Private Async Sub MI_DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = True Then
            If Await ShowMessageBox(CurrentWindow, "Layer löschen", "Möchten Sie die ausgewählte Layergruppe (" & UC.strEditOwnPois_Title & ") wirklich löschen?" & vbCrLf & "Vorsicht, es wird die komplette Layergruppe gelöscht!", "Ja", "Nein") = True Then
                UC = DicMainPages(lngActDBObjectID).getUC_Map()

                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    strSQL = "DELETE FROM tblGISKartenInfos
                WHERE Title=@Title AND ClientID=@ClientID"
                    Using myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                        myCMD.Parameters.AddWithValue("@Title", If(UC.strEditOwnPois_Title, ""))
                        myCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        myCMD.ExecuteNonQuery()
                    End Using
                End Using

                UC.ResetOwnPOIs(UC.strEditOwnPois_Title)
                UC.ShowOwnPOIs(UC.strEditOwnPois_Title, UC.boolShowLabels)
                UC.LoadOwnPois()
                SwitchLockScreen(strActModul, NavigationService.Source.ToString)
                Await UC.ZoomToAllOverlayGraphicsAsync(UC.myMapView)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected rows to a pipe-separated file named ShapeExport in the program folder,
    ''' runs MakeShape.exe on it and opens the output folder in Explorer. The export is gated by
    ''' CheckGIS with level 2.
    ''' </summary>
    Public Async Sub ExportShape(boolSingle As Boolean)
        If Await CheckGIS(lngActGISVersion, 2) = True Then
            If File.Exists(strActApplicationPath & "MakeShape.exe") = False Then
                Await ShowMessageBox(CurrentWindow, "MakeShape nicht gefunden", "Die Datei 'MakeShape.exe' konnte im Programmverzeichnis nicht gefunden werden.", "Ok")
                Exit Sub
            End If

            SetLoadingMainWindow(True, "Daten werden geladen...", 30)

            If Directory.Exists(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul) Then
                Try
                    ' The module's previous output folder is removed first. If that fails, for
                    ' example because a file is locked, the export goes on anyway.
                    Directory.Delete(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & strActModul, True)
                Catch e As Exception

                End Try
            End If

            Dim StrFileName As String = strActApplicationPath & "ShapeExport"
            Dim vzname As String = ""
            Dim D As FileStream

            ' The input file is created fresh on every run, so it holds only this export.
            If File.Exists(StrFileName) = True Then File.Delete(StrFileName)
            D = File.Create(StrFileName)
            Dim verzeichnis As String = ""
            Dim strGPSString As String = ""

            SetLoadingMainWindow(True, "Daten werden geladen", 30)

            Dim strGISSQLString = "SELECT * FROM tblGISKartenInfos"

            ' All three parameters are added below in either case; the query only uses the ones
            ' named in its WHERE clause.
            If boolSingle = True Then
                strGISSQLString &= " WHERE KartInfoID=@ID"
            Else
                strGISSQLString &= " WHERE Title=@Title AND ClientID=@ClientID"
            End If

            Dim mybyteInformationen As Byte()
            Dim dblX, dblY As Double
            Dim lngCounter As Integer = 0
            Dim lngClientID As Long
            Dim strClientname As String
            Dim strBeschreibung As String
            Dim strTipText As String
            Dim strListenpreis As String
            Dim strInformationen As String

            Using myFAOConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Using myFAOCommand As New SqlCommand(strGISSQLString, myFAOConnection)

                    myFAOCommand.Parameters.AddWithValue("@ID", UC_ID.Content.children(0).text)
                    myFAOCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' The group export filters on the combo text, not on strEditOwnPois_Title.
                    myFAOCommand.Parameters.AddWithValue("@Title", UC_cboTitel.Content.children(0).text)

                    Using myFAOReader As SqlDataReader = myFAOCommand.ExecuteReader

                        While myFAOReader.Read
                            ' The dot is replaced by a comma before the implicit conversion to
                            ' Double, which parses using the current culture.
                            dblX = Replace(myFAOReader("Breitengrad"), ".", ",")
                            dblY = Replace(myFAOReader("Laengengrad"), ".", ",")
                            ' A NULL GPS string becomes "0", which still passes the length test
                            ' below.
                            strGPSString = Nz(myFAOReader("GPSString"), "0")
                            vzname = myFAOReader("Title")
                            lngClientID = lngActClientID
                            strClientname = strActClientname
                            ' The header labels are fixed words, while the matching data columns
                            ' hold MarkerInfos and TipText.
                            strBeschreibung = "Beschreibung"
                            strTipText = "Tipptext"
                            strListenpreis = Nz(myFAOReader("MarkerInfos"), Nothing)
                            strInformationen = Nz(myFAOReader("TipText"), Nothing)

                            ' The header line is written once, before the first record, and its
                            ' field names are the same for every export.
                            If lngCounter = 0 Then
                                verzeichnis = "dblX|dblY|GPSString|strKatastername|lngClientID|strClient|" & strBeschreibung & "|" & strTipText
                                ' GetBytes does not emit a byte order mark, so the file starts
                                ' directly with the header text.
                                mybyteInformationen = New UTF8Encoding(True).GetBytes(verzeichnis)
                                D.Write(mybyteInformationen, 0, mybyteInformationen.Length)
                            End If

                            ' Each record is a "[DATA]" line followed by eight pipe-separated
                            ' values and a trailing pipe.
                            verzeichnis = vbCrLf & "[DATA]" & vbCrLf & CStr(dblX) & "|" & CStr(dblY) & "|" & strGPSString & "|" & vzname & "|" & lngClientID & "|" & strClientname & "|" & strListenpreis & "|" & strInformationen & "|"
                            ' A record with no positive X and no GPS text is skipped. lngCounter
                            ' still counts it, so the no-data message appears only when the query
                            ' returned no rows.
                            If dblX > 0 Or Len(strGPSString) > 0 Then
                                mybyteInformationen = New UTF8Encoding(True).GetBytes(verzeichnis)
                                D.Write(mybyteInformationen, 0, mybyteInformationen.Length)
                                verzeichnis = Nothing
                            End If

                            lngCounter += 1
                        End While
                    End Using
                End Using
            End Using

            D.Close()
            D.Dispose()

            If lngCounter > 0 Then
                ' The output folder is checked once the tool has ended, blocking the UI thread.
                Process.Start(strActApplicationPath & "MakeShape.exe").WaitForExit()
                ' vzname holds the title of the last row read. The tool's output folder is looked
                ' for under that name, first below the program path and then below the backend
                ' path.
                If Directory.Exists(strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & vzname & "\") Then
                    Process.Start("explorer.exe", strActApplicationPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & vzname & "\")
                ElseIf Directory.Exists(strActBackendPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & vzname & "\") Then
                    Process.Start("explorer.exe", strActBackendPath & "Shapes\" & strActClientname & "\" & lngActClientID & "\" & vzname & "\")
                Else
                    If Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Erstellte Shape-Dateien wurden nicht gefunden", "Ok") = True Then
                    End If
                End If
            Else
                If Await ShowMessageBox(CurrentWindow, "Keine GPS-Daten", "Zu Ihrer Auswahl wurden leider keine GPS-Daten gefunden!" & vbCrLf & "Die Verarbeitung wird abgebrochen.", "Ok", "", "", "", 0) = True Then
                End If
            End If

            ' The loading overlay is cleared on every path that gets here. The early exit for a
            ' missing MakeShape.exe happens before the overlay is shown.
            SetLoadingMainWindow(False, "Daten werden geladen...", 30)

        End If
    End Sub

    ''' <summary>
    ''' Turns the shown marker into an order in tblAuftragserinnerung, with the user's GetPersNr
    ''' value, a description built from the form, the status code for "angefragt" and the marker's
    ''' geography. Any exception is swallowed. The Finally block switches the lock screen on every
    ''' exit, including the early Exit Sub calls.
    ''' </summary>
    Private Async Sub MI_CreateAuftrag_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Auftrag erstellen", "Möchten Sie den ausgewählten Layer wirklich als Auftrag anlegen?", "Ja", "Nein") = True Then
            Try
                Using mySQLConnection_write = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)

                    ' If GetPersNr returns an empty value for the current user, client and year,
                    ' no order is created and the handler stops after the message.
                    Dim strName As String = GetValues.GetPersNr(GetValues.GetPersID(lngActUserID, lngActClientID, lngActYear, mySQLConnection_write), mySQLConnection_write)

                    If Len(strName) = 0 Then
                        Await ShowMessageBox(CurrentWindow, "Benutzer nicht gefunden", "Ihr aktueller Benutzer " & strActUsername & " wurde in den Stammdaten nicht gefunden, bzw. es wurde noch keine Verknüpfung hergestellt.", "Ok")
                        Exit Sub
                    End If

                    Dim strTitel As String = UC_Titel.Content.children(0).text
                    Dim strTipText As String = UC_Tiptext.Content.children(0).text
                    Dim strBeschreibung As String = UC_Beschreibung.Content.children(0).text
                    Dim listDesc As New List(Of String)

                    If String.IsNullOrWhiteSpace(strTitel) = False Then listDesc.Add(strTitel)
                    If String.IsNullOrWhiteSpace(strTipText) = False Then listDesc.Add(strTipText)
                    If String.IsNullOrWhiteSpace(strBeschreibung) = False Then listDesc.Add(strBeschreibung)

                    ' Only non-blank fields are joined. For example, title "Pipe" and description
                    ' "Leak" give "Pipe - Leak".
                    Dim strDescription As String = String.Join(" - ", listDesc)

                    ' The status stays 0 if no status entry is named "angefragt".
                    Dim MarkerArt As Byte = 0

                    Dim lstAuftragsstatien As List(Of String) = Auftraege.GetListAuftragsstatus(lngActClientID, mySQLConnection_write)
                    For Each Auftragsstatus In lstAuftragsstatien
                        ' Status entries are "name|code" texts. The name is compared
                        ' case-insensitively, and the code after the pipe becomes the status.
                        If Split(Auftragsstatus, "|")(0).ToLower = "angefragt" Then
                            MarkerArt = Split(Auftragsstatus, "|")(1)
                            Exit For
                        End If
                    Next

                    Dim strModul As String = "Eigene POIs"


                    Dim strCommand As String = "SELECT KatKontrID FROM tblAuftragserinnerungKategorien WHERE ClientID=" & lngActClientID & " AND Bauwerk='" & strModul & "'"

                    ' The category for this module is created on first use, so the SELECT after it
                    ' can find a row.
                    If SQL.RowsExists(strCommand, mySQLConnection_write) = False Then
                        'Insert-Befehl vorbereiten
                        Dim dictValues As New Dictionary(Of String, String) From {
                                {"Bauwerk", "'" & strModul & "'"},
                                {"ClientID", lngActClientID}
                                }

                        'Insert ausführen
                        SQL.InsertInto("tblAuftragserinnerungKategorien", dictValues, mySQLConnection_write)
                    End If

                    Dim lngKategorieID As Long = SQL.GetSingleLongFromSQL(strCommand, mySQLConnection_write)

                    ' A result of 0 means no category could be read, which leads to the error
                    ' message below.
                    If lngKategorieID <> 0 Then
                        Dim strLat As String = ""
                        Dim strLong As String = ""
                        Dim strGPSString As String = ""
                        Dim dblBreitengrad, dblLaengengrad As Double
                        Dim lngAuftragsErinnerungsX As Long
                        Dim lngAuftragsErinnerungsY As Long
                        Dim bytMarkerArtGeo As Byte
                        ' The ID field text is converted to Long here; a blank field throws, and
                        ' the Catch absorbs the exception.
                        Dim lngKartInfoID As Long = UC_ID.Content.children(0).text
                        'Hole mir aus der Datenbank
                        Dim strSQL As String = "SELECT Breitengrad, Laengengrad, GPSString, MarkerArt FROM tblGISKartenInfos WHERE KartInfoID=@KartInfoID and ClientID=@ClientID"
                        Using myCMD As New SqlCommand(strSQL, mySQLConnection_write)
                            myCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            myCMD.Parameters.AddWithValue("@KartInfoID", lngKartInfoID)
                            Using myReader As SqlDataReader = myCMD.ExecuteReader
                                If myReader.Read = True Then
                                    strLat = Nz(myReader.Item("Laengengrad"), Nothing)
                                    strLong = Nz(myReader.Item("Breitengrad"), Nothing)
                                    strGPSString = Nz(myReader.Item("GPSString"), Nothing)
                                    bytMarkerArtGeo = Nz(myReader.Item("MarkerArt"), Nothing)
                                End If
                            End Using
                        End Using

                        'Nun müssen noch die Geodaten gesetzt werden:
                        'bei MARKERART_Punkt muss der geoPoint geholt werden
                        'bei MARKERART_Linie muss das geoString kreiert werden, der geoPoint wird berechnet
                        'bei MARKERART_polygon muss das geoPoint berechnet werden und das geoString

                        Dim geoWKT As String

                        ' Nz returns Nothing for a NULL or empty column. An empty string, as
                        ' the initial value keeps when no row was read, still takes this branch.
                        If Not IsNothing(strGPSString) Then
                            ' With a GPS string, the geography is built from the stored vertices,
                            ' and MakeValid().ReorientObject() is appended to the constructor call
                            ' so the server applies both to the result.
                            geoWKT = BuildWktFromGeoString(strGPSString, bytMarkerArtGeo)
                            strGPSString = WktToSqlGeographyConstructor(geoWKT)
                            strGPSString &= ".MakeValid().ReorientObject()"

                            If Not IsNothing(strLat) And Not IsNothing(strLong) Then
                                dblBreitengrad = Replace(strLong, ".", ",")
                                dblLaengengrad = Replace(strLat, ".", ",")
                                ' X and Y are the degrees multiplied by 60 and by 100000. For
                                ' example, 47.5 gives 285000000, which fits in a Long.
                                lngAuftragsErinnerungsX = dblBreitengrad * 60 * 100000
                                lngAuftragsErinnerungsY = dblLaengengrad * 60 * 100000
                            End If
                        Else
                            If Not IsNothing(strLat) And Not IsNothing(strLong) Then
                                dblBreitengrad = Replace(strLong, ".", ",")
                                dblLaengengrad = Replace(strLat, ".", ",")
                                lngAuftragsErinnerungsX = dblBreitengrad * 60 * 100000
                                lngAuftragsErinnerungsY = dblLaengengrad * 60 * 100000
                                ' Without a GPS string, the geography is built from the two stored
                                ' coordinates, and no MakeValid suffix is appended.
                                Dim myPoint = New Windows.Point(dblBreitengrad, dblLaengengrad)
                                geoWKT = BuildWktFromGeoString("", bytMarkerArtGeo, myPoint)
                                strGPSString = WktToSqlGeographyConstructor(geoWKT)
                            Else
                                If Await ShowMessageBox(CurrentWindow, "Keine Geodaten", "Es konnten keine Geodaten gefunden werden.", "Ok") = True Then

                                End If
                                Exit Sub
                            End If
                        End If

                        ' The values go in as raw SQL fragments. Text is wrapped in quotes with
                        ' apostrophes doubled, numbers go in as they are, and Geography is the
                        ' constructor expression itself, so the server evaluates it.
                        Dim dictValues As New Dictionary(Of String, String) From {
                            {"Name", "'" & Replace(strName, "'", "''") & "'"},
                            {"Auftrag", "'" & Replace(strDescription, "'", "''") & "'"},
                            {"Status", MarkerArt},
                            {"User", "'" & Replace(strActUsername, "'", "''") & "'"},
                            {"TimeStamp", "'" & FormatDateToSQLDateTime(Now) & "'"},
                            {"ClientID", lngActClientID},
                            {"MerkDatum", "'" & FormatDateToSQLDateTime(Now) & "'"},
                            {"Kategorie", lngKategorieID},
                            {"X", lngAuftragsErinnerungsX},
                            {"Y", lngAuftragsErinnerungsY},
                            {"Geography", strGPSString}
                            }

                        'Insert ausführen
                        SQL.InsertInto("tblAuftragserinnerung", dictValues, mySQLConnection_write)

                        'Hole die letzte ID
                        Dim lngKeyID As Long = SQL.GetMaxID("tblAuftragserinnerung", "AuftragsErinnID", mySQLConnection_write)
                        ' The order number shown here is the highest AuftragsErinnID, read right
                        ' after the insert.
                        If Await ShowMessageBox(CurrentWindow, "Auftrag " & lngKeyID & " erstellt", "Auftrag wurde erfolgreich erstellt.", "Ok") = True Then
                            Exit Sub
                        End If
                    Else
                        If Await ShowMessageBox(CurrentWindow, "Fehler bei Kategorie", "Es konnte keine Kategorie gefunden oder angelegt werden.", "Ok") = True Then
                            Exit Sub
                        End If
                    End If
                End Using

            Catch ex As Exception
            Finally
                ' Runs after success, after a swallowed exception and after every early exit from
                ' the Try.
                SwitchLockScreen(strActModul, NavigationService.Source.ToString)
            End Try
        End If
    End Sub
End Class
