' Draws the rows selected in a DataGrid as graphics on the map control. The branch is chosen by
' the active module name, taken as the part of strActModul before the first hyphen. Each branch
' gets coordinates, track strings or geography for the selected IDs from in-memory dictionaries or
' from SQL Server queries, and hands each object to CreateMarker, which fills a GraphicsOverlay.
' Most queries join tmptblFlexiFilterIDUser after WriteInFlexiFilterIDUser has written the
' selection into it; others build an inline ID list. Afterwards the filled overlays are attached
' to the scene view when bool3D is set, or to the map view otherwise, the area box is updated and
' the view is zoomed.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ValtaRel.Mod_Funktionen
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports cyneren.base.Kataster
Imports cyneren.base.Colors
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.ArcGISServices
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Ogc
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Portal
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports Esri.ArcGISRuntime.Message
Imports NetTopologySuite.Triangulate.Polygon
Imports System.Collections.Concurrent
Imports System.Threading.Timer
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class UC_Map
    Inherits UserControl

    ''' <summary>
    ''' FlexiColumn_ID names the column in each selected row that holds the object ID; OverlayID
    ''' becomes the Id of the main overlay, and the Telematik branch appends an operation ID to it.
    ''' Shared flags (boolDontMakeView, boolShowAllObjects, boolLoadDynamic, boolShowLabels, bool3D)
    ''' and DicMainPages(lngActDBObjectID) must already be set, because every branch reads them and
    ''' some branches change them for later calls.
    ''' </summary>
    Public Async Sub ShowGeodatenWithFlexi(FlexiColumn_ID As String, DG As DataGrid, Optional OverlayID As String = "Karteninfo_")
        ' With no active module, or with the map disallowed, nothing is cleared or drawn. `Or`
        ' evaluates both operands, which is harmless here because both are plain reads.
        If Len(strActModul) = 0 Or boolAllowUC_Map = False Then
            Exit Sub
        End If
        ' Only the Kataster branch sets this, from the row's ExternObjectID. It reaches
        ' CreateMarker in the same argument position where other branches pass 0 or the object ID.
        Dim lngJahr As Long

        ' Main target overlay. It is created once here, but the Telematik branch swaps in a new
        ' instance for each operation ID, so whatever instance is current at the end is the one
        ' added to the view.
        Dim GraphicsOverlay As New Esri.ArcGISRuntime.UI.GraphicsOverlay
        ' Stays Nothing unless a branch creates it. The check near the end skips it when it is
        ' Nothing or empty, so only branches that actually draw into it add a second overlay.
        Dim GraphicsPolyOverlay As Esri.ArcGISRuntime.UI.GraphicsOverlay

        ' These working values live outside the row loop. A row that does not overwrite them
        ' inherits the previous row's picture, colour, coordinates or track string. The defaults
        ' (picture 1, colour 5, empty strings) apply only to the first row handled.
        Dim bytPictureID As Byte = 1
        Dim bytColor As Byte = 5
        Dim strObjektArt As String = ""
        Dim strLaenge As String = ""
        Dim strBreite As String = ""
        Dim strGPSString As String = ""
        Dim lstDetails As New List(Of String)
        Dim boolDetails As Boolean = False
        Try
            ' Selections are cleared in both the scene view and the map view, whichever is
            ' visible, so no highlight from the previous drawing survives. Failures are only shown
            ' in a message box, and the method then carries on.
            If boolDontMakeView = False Then
                For Each Overlay In MySceneView.GraphicsOverlays
                    Overlay.ClearSelection()
                Next
                For Each Overlay In myMapView.GraphicsOverlays
                    Overlay.ClearSelection()
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Try
            ' Unless the caller asked to keep the view or to show all objects, every overlay
            ' except the one with Id "OwnPOI" is removed. Overlays are collected first and removed
            ' afterwards, because removing inside the index loop would shift the remaining indices
            ' and skip entries.
            If boolDontMakeView = False AndAlso boolShowAllObjects = False Then
                Dim lstRemove As New List(Of Esri.ArcGISRuntime.UI.GraphicsOverlay)
                For i = 0 To MySceneView.GraphicsOverlays.Count - 1
                    If MySceneView.GraphicsOverlays(i).Id <> "OwnPOI" Then
                        lstRemove.Add(MySceneView.GraphicsOverlays(i))
                    End If
                Next
                For i = 0 To lstRemove.Count - 1
                    MySceneView.GraphicsOverlays.Remove(lstRemove(i))
                Next
                For i = 0 To myMapView.GraphicsOverlays.Count - 1
                    If myMapView.GraphicsOverlays(i).Id <> "OwnPOI" Then
                        lstRemove.Add(myMapView.GraphicsOverlays(i))
                    End If
                Next
                For i = 0 To lstRemove.Count - 1
                    myMapView.GraphicsOverlays.Remove(lstRemove(i))
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Telematik and Streckenkontrolle rebuild the main page's drive map points, so the list
        ' from an earlier call is emptied before new data arrives.
        If strActModul = "Telematik" Or strActModul = "Streckenkontrolle" Then
            Try
                DicMainPages(lngActDBObjectID).lstMappoints_Drive.clear
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

        ' The rendering mode is set on the main overlay before any graphics are added. Overlays
        ' created later, such as the per-operation ones in the Telematik branch and the path
        ' overlay, keep the library default instead.
        If boolLoadDynamic Then
            GraphicsOverlay.RenderingMode = Esri.ArcGISRuntime.UI.GraphicsRenderingMode.Dynamic
        Else
            GraphicsOverlay.RenderingMode = Esri.ArcGISRuntime.UI.GraphicsRenderingMode.Static
        End If


        ' Without a grid the loading indicator is hidden and the method leaves before any overlay
        ' is added or the view is zoomed.
        If IsNothing(DG) = False Then
            Dim lngFlexiColumn As Long
            Dim lngLastEinsatzID As Long
            Dim lngActEinsatzID As Long
            ' Only the Kataster branch handles one selected row per pass. The other branches read
            ' the whole selection themselves and leave through Exit For after the first pass, so
            ' the loop runs just once for them.
            For i = 0 To DG.SelectedItems.Count - 1
                Try
                    ' If the cell cannot be converted, the error is swallowed and lngFlexiColumn
                    ' keeps the previous row's ID (0 on the first row).
                    lngFlexiColumn = CType(DG.SelectedItems(i)(FlexiColumn_ID), Long)
                Catch ex As Exception
                End Try
                ' Module names such as "Kataster-Baeume" are matched by their prefix only, here
                ' "Kataster"; modules without a hyphen are matched whole.
                Select Case Split(strActModul, "-")(0)
                    Case "Kataster"
                        ' The loading indicator is raised only once, on the first pass, and only
                        ' for selections above 1000 rows.
                        If i = 0 AndAlso DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        'Lade Kataster Dictionary nach

                        Thread_LoadKatasterDictionary()
                        If DG.SelectedItems.Count > 20 Then
                            Do Until ThreadFillKatasterGeodaten.ThreadState = System.Threading.ThreadState.Stopped
                                System.Windows.Forms.Application.DoEvents()
                                Thread.Sleep(500)
                            Loop
                        End If

                        ' If this row's ExternObjectID cannot be converted, the first selected
                        ' row's value is used and the loop ends at once. This row and all later
                        ' rows then get no marker, because CreateMarker comes after this point.
                        Try
                            lngJahr = CType(DG.SelectedItems(i)("ExternObjectID"), Long)
                        Catch ex As Exception
                            lngJahr = CType(DG.SelectedItems(0)("ExternObjectID"), Long)
                            Exit For
                        End Try

                        ' The object kind is the second pipe-separated field of the dictionary
                        ' entry. Without an entry, the previous row's kind is kept.
                        If DicKatasterObjektArten.ContainsKey(lngFlexiColumn) Then
                            strObjektArt = Split(DicKatasterObjektArten(lngFlexiColumn), "|")(1)
                        End If
                        ' Large selections read the cached pipe-separated entry: field 0 is
                        ' Laenge, 1 is Breite, 4 is the track string and 5 the picture ID.
                        ' Example: "8.1|49.2|a|b|0|1" gives Laenge "8.1", Breite "49.2", a track
                        ' "0" that is cleared to empty, and picture 1.
                        If DG.SelectedItems.Count > 20 Then
                            Try
                                Dim strValues() As String = Nothing
                                If DicKatasterGeoDaten.ContainsKey(lngFlexiColumn) Then
                                    strValues = DicKatasterGeoDaten(lngFlexiColumn).Split("|"c)
                                    strLaenge = strValues(0)
                                    strBreite = strValues(1)
                                    strGPSString = strValues(4)
                                    If Trim(strGPSString) = "0" Then
                                        strGPSString = ""
                                    End If
                                    ' A sixth field that is not a byte value throws. The catch
                                    ' below then restarts the geodata fill thread, and the marker
                                    ' is still drawn with whatever values were set before the
                                    ' failure.
                                    bytPictureID = CType(strValues(5), Byte)
                                Else
                                    strLaenge = ""
                                    strBreite = ""
                                    strGPSString = ""
                                End If
                                ' Set even when the ID has no cache entry, so CreateMarker is
                                ' always asked to show details on this path.
                                boolDetails = True
                                ' An object whose Laenge and Breite are both zero but which has a
                                ' track string is drawn as a line. A cached picture ID of 1 is
                                ' raised to 2 in that case; for example, entry "0|0|a|b|8.1,49.2
                                ' 8.2,49.3|1" ends with picture 2 and colour 5.
                                If Nz(strLaenge, 0) = 0 And Nz(strBreite, 0) = 0 And Len(strGPSString) > 0 Then

                                    If DicKatasterGeoDaten.ContainsKey(lngFlexiColumn) AndAlso CType(strValues(5), Double) = 1 AndAlso bytPictureID = 1 Then
                                        bytPictureID = 2
                                    End If

                                    bytColor = 5 ' Polylinie
                                ElseIf Len(strGPSString) = 0 Then
                                    bytPictureID = 1
                                    bytColor = 15
                                End If
                            Catch ex As Exception
                                Thread_FillKatasterGeodaten()
                            End Try
                        Else
                            'Es geht um 1-20 Objekte der Select Methode über die Dictionary zu gehen
                            If DG.SelectedItems.Count = 1 Then
                                lstDetails = DicMainPages(lngActDBObjectID).lstKatasterValues

                            Else
                                ' The module name is passed without its "Kataster-" prefix; for
                                ' example, "Kataster-Baeume" becomes "Baeume".
                                lstDetails = GetSingleKatasterValues_ActGeneration(Replace(strActModul, "Kataster-", ""), lngActClientID, lngFlexiColumn, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
                            End If

                            ' Each entry is a "key|value" string, and only four keys are used. The
                            ' MarkerArt decision uses only the Laenge, Breite and GPSString values
                            ' read before it, so a MarkerArt entry listed ahead of them decides on
                            ' stale or empty values.
                            If IsNothing(lstDetails) = False Then
                                For e = 0 To lstDetails.Count - 1
                                    Dim lstDetailArray() As String = lstDetails(e).Split("|"c)
                                    If lstDetailArray(0) = "Laenge" Then
                                        strLaenge = lstDetailArray(1)
                                    End If
                                    If lstDetailArray(0) = "Breite" Then
                                        strBreite = lstDetailArray(1)
                                    End If
                                    If lstDetailArray(0) = "GPSString" Then
                                        strGPSString = lstDetailArray(1)
                                    End If

                                    If lstDetailArray(0) = "MarkerArt" Then
                                        ' Example: Laenge "0", Breite "0" and a non-empty track
                                        ' give the line case, with picture from MarkerArt or 2 and
                                        ' colour 5. Any point coordinates give picture from
                                        ' MarkerArt or 1, and colour 5 only when that picture is
                                        ' 2, else 15.
                                        If Nz(strLaenge, 0) = 0 And Nz(strBreite, 0) = 0 And Len(strGPSString) > 0 Then
                                            bytPictureID = Nz(lstDetailArray(1), 2)
                                            bytColor = 5 ' Polylinie
                                        Else
                                            bytPictureID = Nz(lstDetailArray(1), 1)

                                            If bytPictureID = 2 Then
                                                bytColor = 5
                                            Else
                                                bytColor = 15
                                            End If
                                        End If
                                    End If
                                Next
                                boolDetails = True
                            End If
                        End If
                        ' All Kataster rows are drawn into the same overlay, one marker per
                        ' selected row. The overlay Id is reassigned on every pass with the same
                        ' value.
                        CreateMarker(lngFlexiColumn, strLaenge, strBreite, strGPSString, Nothing, bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, boolDetails, boolShowLabels, "", lngJahr, "", 1)
                        GraphicsOverlay.Id = OverlayID
                    ' All selected operations are loaded in one query, drawn as one grey track
                    ' plus one overlay of coloured points per operation ID. The branch then leaves
                    ' the row loop.
                    Case "Telematik", "Streckenkontrolle"
                        Try
                            SetUCMap_Loading(True)
                            Dim DT As DataTable

                            Using MyConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                                ' Writes the selected primary keys into tmptblFlexiFilterIDUser
                                ' under the current user and module name. The query below joins
                                ' that table, so this call must come first on the same connection.
                                WriteInFlexiFilterIDUser(DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField, DG, MyConnection, True)
                                ' In Stramot mode the tele info is loaded into DicTeleInfo_Neu
                                ' before the points are read, because the colouring loop below
                                ' looks up each point's ID there.
                                If DicMainPages(lngActDBObjectID).boolStramot Then
                                    DicMainPages(lngActDBObjectID).LoadTeleInfo(MyConnection, lngActUserID, strActModul, DicMainPages(lngActDBObjectID).DicTeleInfo_Neu)
                                End If
                                ' Ordering by operation ID and then timestamp is required. The
                                ' colouring loop starts a new overlay each time the operation ID
                                ' changes, so unordered rows would split one operation over
                                ' several overlays and scramble the track order.
                                Dim strSQL As String = "SELECT d.TeleEinsatzID,p.TeleGPSID,p.X, p.Y,d.Datum, d.Von, d.Bis, d.Standz,d.Dist, d.GesamtDauer,d.Sole, d.SolemengeInLiter, d.Salz, d.Güte, d.Geraete,d.SonstGeometrien, d.Strassen, d.Subunternehmer, d.Personal,d.Kennzeichen, d.Fahrzeugbeschreibung, d.FzMedesNr,d.InternStatus, d.Dateiname, d.DauArchiveFile, d.DauCreated, d.DauExported, d.DauReasonNotExported,d.TeleEinsatzTypID, d.ClientDescription, d.StellenNr, d.Baulast, d.TeleVersionID, d.SNMobilteil,d.ExportStatus, d.CalcDist, d.FUGID,p.Zeitstempel, p.EinsatzTyp, p.Abschnitt, p.KMh, p.[HöheNN]
                                FROM vw_TeleEinsatzDaten AS d
                                INNER JOIN tmptblFlexiFilterIDUser AS f ON d.TeleEinsatzID = f.FlexiFilterPK INNER JOIN vw_TeleEinsatzPunktDaten AS p ON d.TeleEinsatzID = p.TeleEinsatzID
                                WHERE f.UserID = @UserID AND f.FlexiFilterModul = @Modul
                                ORDER BY d.TeleEinsatzID, p.Zeitstempel;"

                                Using MyCommand = New SqlCommand(strSQL, MyConnection)
                                    With MyCommand
                                        .CommandType = CommandType.Text
                                        .Parameters.Add("@UserID", SqlDbType.Int).Value = lngActUserID
                                        .Parameters.Add("@Modul", SqlDbType.NVarChar, 50).Value = strActModul
                                        Using MyReader = .ExecuteReader(CommandBehavior.SingleResult)
                                            DT = New DataTable With {
                                                .TableName = "DT_EinsatzPunktdaten"
                                            }
                                            DT.BeginLoadData()
                                            DT.Load(MyReader)
                                            DT.EndLoadData()

                                            ' The point table is kept on the main page, so the
                                            ' loaded point data is available there after this
                                            ' method returns.
                                            DicMainPages(lngActDBObjectID).DT_EinsatzPunktdaten = DT
                                        End Using
                                    End With
                                End Using
                            End Using

                            ' The main page's multi-operation list is emptied before
                            ' AddMultiEinsatz registers each operation ID found below.
                            DicMainPages(lngActDBObjectID).ClearMultiEinsatz

                            MP_Richtungspfeile.Clear()

                            FirstAndSecondPoint.Clear()
                            strGPSString = ""
                            ' One space-separated "y,x" string covers every point of every
                            ' selected operation, formatted with a period decimal separator. For
                            ' example, Y 51000000 and X 300000000 become "8.5,50".
                            Dim sbGeom As New Text.StringBuilder
                            For m = 0 To DT.Rows.Count - 1
                                Dim y As Double = Convert.ToDouble(DT.Rows(m).Item("Y")) / 6000000
                                Dim x As Double = Convert.ToDouble(DT.Rows(m).Item("X")) / 6000000
                                sbGeom.AppendFormat("{0},{1} ", y.ToString("0.#############", Globalization.CultureInfo.InvariantCulture), x.ToString("0.#############", Globalization.CultureInfo.InvariantCulture))
                            Next
                            strGPSString = sbGeom.ToString.TrimEnd

                            ' The path overlay is hidden at map scales smaller than 1:10000, so
                            ' the grey line appears only when zoomed in that far. It is added only
                            ' if CreateMarker produced graphics.
                            Dim grPath As New Esri.ArcGISRuntime.UI.GraphicsOverlay With {
                                .MinScale = 10000
                            }
                            ' The path uses ID 0, picture 2, the grey "#737373", colour 3, no
                            ' labels and opacity 0.75.
                            CreateMarker(0, strLaenge, strBreite, strGPSString, Nothing, 2, "#737373", 3, False, grPath, boolDetails, boolShowLabels, "", lngJahr, "", 0.75)
                            If grPath.Graphics.Count > 0 Then
                                If bool3D Then
                                    MySceneView.GraphicsOverlays.Add(grPath)
                                Else
                                    myMapView.GraphicsOverlays.Add(grPath)
                                End If
                            End If

                            'Farben
                            Dim MainPage As Object = DicMainPages(lngActDBObjectID)
                            ' MainPage is typed as Object, so boolStramot, DicTeleInfo_Neu and
                            ' AddMultiEinsatz are resolved at run time.
                            Dim boolStramot As Boolean = MainPage.boolStramot
                            Dim dv As DataView = DT.DefaultView

                            ' Point coordinates for the markers are formatted with German culture,
                            ' so 8.5 becomes "8,5". The track string above uses a period instead.
                            Dim ciDE As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
                            ' Fallback grey for operation types that have no entry in
                            ' DicTeleEinsatzTypColors.
                            Dim brush As SolidColorBrush = New BrushConverter().ConvertFrom("#737373")
                            strObjektArt = "gray"
                            bytPictureID = 1
                            For m = 0 To dv.Count - 1
                                Dim drv As DataRowView = dv(m)
                                Dim MarkerID As Long = CType(drv("TeleGPSID"), Long)
                                lngActEinsatzID = CType(drv("TeleEinsatzID"), Long)

                                Dim Y As Double = Convert.ToDouble(drv("Y")) / 6000000
                                strLaenge = Y.ToString("0.#############", ciDE)
                                Dim X As Double = Convert.ToDouble(drv("X")) / 6000000
                                strBreite = X.ToString("0.#############", ciDE)
                                ' Every point starts at colour 10. Only Stramot documentation
                                ' points with info text change it.
                                bytColor = 10
                                Dim strType As String = CType(drv("EinsatzTyp"), String)
                                'Hier geht dann die sich immer ändernde Bytecolor/Farbe los
                                If boolStramot AndAlso strType = "Dokumentation" Then    'Wenn Stramot true ist
                                    If MainPage.DicTeleInfo_Neu.ContainsKey(MarkerID) Then                 'Und es eine Telek-Info beim jeweiligen StreckenabschnittID besteht
                                        Dim strinfo As String = MainPage.DicTeleInfo_Neu(MarkerID)(13)
                                        If String.IsNullOrEmpty(strinfo) = False Then
                                            bytColor = 30  'hellgrün
                                        Else
                                            strType = "Kontrollfahrt/Leerfahrt"
                                        End If
                                    End If
                                End If
                                Dim ColorEP As SolidColorBrush = Nothing
                                ' Unknown types get the grey brush, which is also stored in the
                                ' shared dictionary, so later points and later calls reuse grey
                                ' for that type.
                                If DicTeleEinsatzTypColors.TryGetValue(strType, ColorEP) = False Then
                                    'Farbe die gesetzt wird wenn nicht gefunden
                                    ColorEP = brush     'Steht im Format "#FFFFFFFF"
                                    DicTeleEinsatzTypColors.Add(strType, ColorEP)
                                End If
                                ' The first row only initialises the tracker, so no empty overlay
                                ' is flushed before any point has been drawn.
                                If lngLastEinsatzID = 0 Then
                                    lngLastEinsatzID = lngActEinsatzID
                                End If
                                ' On a change of operation ID, the finished overlay is named and
                                ' registered, then a fresh one is started. Example: rows for
                                ' operations 7, 7, 9 with the default OverlayID add "Karteninfo_7"
                                ' when the first row of 9 arrives. The overlay for 9 is added only
                                ' at the end of the method.
                                If lngActEinsatzID <> lngLastEinsatzID Then
                                    MainPage.AddMultiEinsatz(lngLastEinsatzID)
                                    GraphicsOverlay.Id = OverlayID & lngLastEinsatzID
                                    ' Finished operation overlays are added here to the view
                                    ' that is active.
                                    If bool3D Then
                                        MySceneView.GraphicsOverlays.Add(GraphicsOverlay)
                                    Else
                                        myMapView.GraphicsOverlays.Add(GraphicsOverlay)
                                    End If
                                    GraphicsOverlay = New GraphicsOverlay       'Zunächst neues Overlay machen sobald eine neue Einsatz-ID rein kommt
                                End If
                                ' Each point marker gets its type colour as a string and also
                                ' receives the full track string built above.
                                CreateMarker(MarkerID, strLaenge, strBreite, strGPSString, Nothing, bytPictureID, ColorEP.ToString, bytColor, False, GraphicsOverlay, boolDetails, False, "", lngJahr, "", 1)

                                lngLastEinsatzID = lngActEinsatzID

                            Next
                            ' The last operation is registered and named here, and its overlay is
                            ' added by the common code after the loop. With no rows the ID stays
                            ' 0.
                            MainPage.AddMultiEinsatz(lngActEinsatzID)
                            GraphicsOverlay.Id = OverlayID & lngActEinsatzID
                            Exit For
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Case "Schadenmanager"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        ' This changes the shared label flag, not a local copy, so labels stay off
                        ' for later calls until something sets the flag again.
                        boolShowLabels = False  'Es wird keine Labelliste des Typs NoParams bei den Schäden vergeben!

                        Dim objGeography As Object
                        ' Each selected ID is parsed as an integer and written back in invariant
                        ' form, so only plain numbers enter the IN list; null and non-numeric
                        ' cells are skipped.
                        Dim lstSchadenIDs As New List(Of String)(DG.SelectedItems.Count)
                        For Each drv As DataRowView In DG.SelectedItems
                            Dim val = drv(FlexiColumn_ID)
                            If val IsNot Nothing AndAlso val IsNot DBNull.Value Then
                                Dim lngID As Long
                                If Long.TryParse(Convert.ToString(val, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, lngID) Then
                                    lstSchadenIDs.Add(lngID.ToString(CultureInfo.InvariantCulture))
                                End If
                            End If
                        Next
                        Dim SchadenstringIDs As String = String.Join(",", lstSchadenIDs)

                        ' With no valid ID the query is skipped and the overlay stays empty, so
                        ' nothing is added at the end.
                        If Len(SchadenstringIDs) > 0 Then
                            ' Damages are limited to the client and to the current and previous
                            ' year (Year >= @Year - 1).
                            Dim strSQLSchaden = "SELECT tblTeleGPS.X, tblTeleGPS.Y, tblTeleGPS.TeleGPSID, vw_TeleSchaeden.AuftragsErinnID, vw_TeleSchaeden.AuftrStatus, tblAuftragserinnerung.X AS X_Auftr, tblAuftragserinnerung.Y AS Y_Auftr, tblAuftragserinnerung.Geography
                            FROM tblAuftragserinnerung RIGHT JOIN (tblTeleGPS LEFT JOIN vw_TeleSchaeden ON tblTeleGPS.TeleGPSID = vw_TeleSchaeden.TeleGPSID) ON tblAuftragserinnerung.AuftragsErinnID = vw_TeleSchaeden.AuftragsErinnID
                            WHERE (((tblTeleGPS.TeleGPSID) IN (" & SchadenstringIDs & ")) AND ((vw_TeleSchaeden.Year) >= @Year -1) AND ((vw_TeleSchaeden.ClientID) = @ClientID));"
                            Using MyConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                                Using MyCommand = New SqlCommand(strSQLSchaden, MyConnection)
                                    MyCommand.Parameters.AddWithValue("@Year", lngActYear)
                                    MyCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                                    Using MyReader = MyCommand.ExecuteReader
                                        While MyReader.Read
                                            Dim boolOK As Boolean = False
                                            objGeography = Nothing
                                            Dim SchadenID As Long = MyReader("TeleGPSID")
                                            ' Damages linked to an order take the order's
                                            ' coordinates, and, when the order has a status, its
                                            ' status colour instead of red.
                                            Dim strY As String = Nz(MyReader("Y"), 0)
                                            Dim strX As String = Nz(MyReader("X"), 0)
                                            If CLng(Nz(MyReader("AuftragsErinnID"), 0)) > 0 Then
                                                strY = Nz(MyReader("Y_Auftr"), 0)
                                                strX = Nz(MyReader("X_Auftr"), 0)
                                                Dim strStatus As String = Nz(MyReader("AuftrStatus"), Nothing)
                                                If Len(strStatus) > 0 Then
                                                    strObjektArt = GetAuftragsColors(strStatus, 1001001, Nothing).ToString
                                                End If
                                                bytColor = 25      'Blau für Schadengeschieden
                                            Else
                                                bytColor = 15
                                                strObjektArt = "red"
                                            End If

                                            ' Both values must be positive. They are converted
                                            ' after swapping "." for "," and divided by 6000000;
                                            ' for example, Y 300000000 gives 50. Rows that fail
                                            ' this keep the previous row's Laenge and Breite
                                            ' strings.
                                            If CType(strY, Double) > 0 And CType(strX, Double) > 0 Then
                                                strLaenge = CType(Replace(strY, ".", ","), Double) / 6000000
                                                strBreite = CType(Replace(strX, ".", ","), Double) / 6000000
                                                boolOK = True
                                            End If
                                            ' Stored geography marks the row as drawable even
                                            ' without coordinates and switches the colour to 5. It
                                            ' is passed to CreateMarker together with the
                                            ' coordinates.
                                            If Not IsDBNull(MyReader("Geography")) Then
                                                objGeography = MyReader("Geography")
                                                bytColor = 5
                                                boolOK = True
                                            End If


                                            ' Rows with neither positive coordinates nor geography
                                            ' get no marker.
                                            If boolOK = True Then
                                                CreateMarker(SchadenID, strLaenge, strBreite, strGPSString, objGeography, bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, True, False, "", 0, "", 1)
                                            End If
                                        End While
                                    End Using
                                End Using
                            End Using

                        End If

                        GraphicsOverlay.Id = OverlayID

                        Exit For
                    ' Orders are read by column position: 0 X, 1 Y, 2 ID, 3 status text, 4
                    ' Geography. The IN list is built the same way as in the damage branch.
                    Case "Aufträge", "Auftragsmanager"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If

                        Dim objGeography As Object
                        Dim lstAuftraegeIDs As New List(Of String)(DG.SelectedItems.Count)
                        For Each drv As DataRowView In DG.SelectedItems
                            Dim val = drv(FlexiColumn_ID)
                            If val IsNot Nothing AndAlso val IsNot DBNull.Value Then
                                Dim lngID As Long
                                If Long.TryParse(Convert.ToString(val, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, lngID) Then
                                    lstAuftraegeIDs.Add(lngID.ToString(CultureInfo.InvariantCulture))
                                End If
                            End If
                        Next
                        Dim AuftstringIDs As String = String.Join(",", lstAuftraegeIDs)

                        strSQL = "SELECT tblAuftragserinnerung.X, tblAuftragserinnerung.Y, tblAuftragserinnerung.AuftragsErinnID, tblFieldValue.FieldValue AS Status, tblAuftragserinnerung.Geography
                        FROM tblAuftragserinnerung LEFT OUTER JOIN tblFieldValue ON tblAuftragserinnerung.ClientID = tblFieldValue.ClientID AND tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity
                        WHERE (tblAuftragserinnerung.AuftragsErinnID IN (" & AuftstringIDs & ")) AND (tblFieldValue.[Group] = 'Auftragsstatus') AND (tblAuftragserinnerung.ClientID = @ClientID)"

                        Using mycon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            Using mycom = New SqlCommand(strSQL, mycon)
                                mycom.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                                Using myread = mycom.ExecuteReader
                                    While myread.Read
                                        Dim ID As Long = myread.GetValue(2)
                                        Dim boolSet As Boolean = False
                                        objGeography = Nothing
                                        strObjektArt = "red"
                                        ' Coordinates are used only when both are non-null and
                                        ' positive; each is scaled by 6000000 as in the damage
                                        ' branch.
                                        If Not IsDBNull(myread.GetValue(1)) And Not IsDBNull(myread.GetValue(0)) Then
                                            If myread.GetValue(1) > 0 And myread.GetValue(0) > 0 Then
                                                strLaenge = CType(Replace(CType(myread.GetValue(1), String), ".", ","), Double) / 6000000
                                                strBreite = CType(Replace(CType(myread.GetValue(0), String), ".", ","), Double) / 6000000
                                                bytColor = 15
                                                boolSet = True
                                            End If
                                        End If
                                        If Not IsDBNull(myread.GetValue(4)) Then
                                            objGeography = myread.GetValue(4)
                                            bytColor = 5
                                            boolSet = True
                                        End If
                                        ' Appending Nothing lets a null status count as length
                                        ' zero, so only rows with status text replace the default
                                        ' red with the status colour.
                                        If Len(myread.GetValue(3) & Nothing) > 0 Then
                                            strObjektArt = GetAuftragsColors(CType(myread.GetValue(3), String), 1001001, Nothing).ToString
                                        End If

                                        If boolSet = True Then
                                            ' The order ID is also passed in the argument position
                                            ' where the Kataster branch passes the year.
                                            CreateMarker(ID, strLaenge, strBreite, strGPSString, objGeography, bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", myread.GetValue(2), "", 1)
                                        End If

                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID

                        Exit For
                    ' Road sections are drawn from their stored NKGeography alone. The coordinate
                    ' and track arguments are empty, and the section ID is passed twice.
                    Case "Orte"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If

                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            WriteInFlexiFilterIDUser("NKAbschnittID", DG, myCon, True)
                            strSQL = "SELECT [tbl NK Abschnitte].NKAbschnittID, [tbl NK Abschnitte].NKGeography
                            FROM [tbl NK Abschnitte] INNER JOIN tmptblFlexiFilterIDUser ON [tbl NK Abschnitte].NKAbschnittID = tmptblFlexiFilterIDUser.FlexiFilterPK
                            WHERE (tmptblFlexiFilterIDUser.UserID = @UserID AND tmptblFlexiFilterIDUser.FlexiFilterModul = @Modulname)"
                            Using mycom As New SqlCommand(strSQL, myCon)
                                mycom.Parameters.AddWithValue("@UserID", lngActUserID)
                                mycom.Parameters.AddWithValue("@Modulname", strActModul)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    While myread.Read
                                        strObjektArt = "red"
                                        bytColor = 5
                                        CreateMarker(myread.GetValue(0), "", "", "", myread.GetValue(1), bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", myread.GetValue(0), "", 1)
                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID
                        Exit For
                    ' Tour segments are drawn from the section geometry matched by Abschnitt, in
                    ' the colour stored on the tour. A null colour is passed on as whatever Nz(…,
                    ' "") yields.
                    Case "Tourenzuweisung", "Tourenzuweisungen"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            WriteInFlexiFilterIDUser("TStreckID", DG, myCon, True)
                            strSQL = "SELECT tblWDTourenStrecken.TStreckID, [tbl NK Abschnitte].NKGeography, tblWDTouren.Farbe
                            FROM [tbl NK Abschnitte] INNER JOIN tblWDTourenStrecken ON [tbl NK Abschnitte].Abschnitt = tblWDTourenStrecken.Abschnitt INNER JOIN tmptblFlexiFilterIDUser ON tblWDTourenStrecken.TStreckID = tmptblFlexiFilterIDUser.FlexiFilterPK INNER JOIN tblWDTouren ON tblWDTourenStrecken.TourID = tblWDTouren.TourID
                            WHERE (tmptblFlexiFilterIDUser.UserID = @UserID) AND (tmptblFlexiFilterIDUser.FlexiFilterModul = @Modulname)"
                            Using mycom As New SqlCommand(strSQL, myCon)
                                mycom.Parameters.AddWithValue("@UserID", lngActUserID)
                                mycom.Parameters.AddWithValue("@Modulname", strActModul)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    While myread.Read
                                        strObjektArt = Nz(myread.GetValue(2), "")
                                        bytColor = 5
                                        CreateMarker(myread.GetValue(0), "", "", "", myread.GetValue(1), bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", myread.GetValue(0), "", 1)
                                    End While
                                End Using
                            End Using
                        End Using


                        GraphicsOverlay.Id = OverlayID
                        Exit For
                    ' Each row draws its point geography into the main overlay. When the main
                    ' page's buffer flag is set, it also draws the area geography into the
                    ' separate overlay with picture 11 and opacity 0.6.
                    Case "Strassenzuweisung", "Straßenzuweisungen", "Straßenzuweisung"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        GraphicsPolyOverlay = New Esri.ArcGISRuntime.UI.GraphicsOverlay
                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            WriteInFlexiFilterIDUser("SchnittID", DG, myCon, True)

                            strSQL = "SELECT a.NKAbschnittID, p.TelePOIID, p.POIGeography, p.POIGeographyArea, p.geomString
                            FROM [tbl NK Abschnitte] a INNER JOIN tblTelePOI p ON p.TelePOIID = TRY_CONVERT(int, a.SchnittID) INNER JOIN tmptblFlexiFilterIDUser f ON p.TelePOIID = TRY_CONVERT(int, f.FlexiFilterPK)
                            WHERE f.UserID = @UserID AND f.FlexiFilterModul = @Modulname;"

                            Using mycom As New SqlCommand(strSQL, myCon)
                                mycom.Parameters.AddWithValue("@UserID", lngActUserID)
                                mycom.Parameters.AddWithValue("@Modulname", strActModul)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    While myread.Read
                                        strObjektArt = "red"
                                        bytColor = 5
                                        ' The shared dynamic flag is cleared here; it only affects
                                        ' the next call, because this call's rendering mode was
                                        ' already set near the start.
                                        boolLoadDynamic = False

                                        If DicMainPages(lngActDBObjectID).boolShowPuffermeter Then
                                            CreateMarker(myread.GetValue(0), "", "", "", myread.GetValue(3), 11, strObjektArt, bytColor, True, GraphicsPolyOverlay, False, False, "", myread.GetValue(0), "", 0.6)
                                        End If
                                        CreateMarker(myread.GetValue(0), "", "", "", myread.GetValue(2), 1, strObjektArt, bytColor, True, GraphicsOverlay, False, False, "", myread.GetValue(0), "", 0.7)
                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID

                        Exit For
                    ' POIs are drawn from their area geography (column 4). The separate overlay is
                    ' created but stays empty here, so the final check does not add it.
                    Case "POI"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        GraphicsPolyOverlay = New Esri.ArcGISRuntime.UI.GraphicsOverlay
                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            WriteInFlexiFilterIDUser("TelePOIID", DG, myCon, True)
                            strSQL = "SELECT tblTelePOI.TelePOIID, tblTelePOI.POIName, tblTelePOI.POITypID, tblTelePOI.POIGeography, tblTelePOI.POIGeographyArea
                            FROM tblTelePOI INNER JOIN tmptblFlexiFilterIDUser ON tblTelePOI.TelePOIID = tmptblFlexiFilterIDUser.FlexiFilterPK
                            WHERE (tmptblFlexiFilterIDUser.UserID = @UserID AND tmptblFlexiFilterIDUser.FlexiFilterModul = @Modulname)"
                            Using mycom As New SqlCommand(strSQL, myCon)
                                mycom.Parameters.AddWithValue("@UserID", lngActUserID)
                                mycom.Parameters.AddWithValue("@Modulname", strActModul)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    While myread.Read
                                        strObjektArt = "red"
                                        bytColor = 5
                                        boolLoadDynamic = False

                                        CreateMarker(myread.GetValue(0), "", "", "", myread.GetValue(4), 1, strObjektArt, bytColor, True, GraphicsOverlay, False, False, "", myread.GetValue(0), "", 0.7)
                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID

                        Exit For
                    ' Geometries come from the main page's dictionary, looked up by the row's ID
                    ' converted to Long. Any error ends the loop silently and keeps the markers
                    ' drawn so far.
                    Case "Grünflächenmanager"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If

                        Dim DicGrüngeometrien As Dictionary(Of Long, Object) = DicMainPages(lngActDBObjectID).GetDicGrünflächen
                        Try
                            For k = 0 To DG.SelectedItems.Count - 1
                                If DicGrüngeometrien.ContainsKey(CLng(DG.SelectedItems(k)(FlexiColumn_ID))) Then
                                    strObjektArt = "red"
                                    bytPictureID = 1
                                    bytColor = 1
                                    boolShowLabels = False
                                    CreateMarker(DG.SelectedItems(k)(FlexiColumn_ID), strLaenge, strBreite, strGPSString, DicGrüngeometrien(DG.SelectedItems(k)(FlexiColumn_ID)), bytPictureID, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", DG.SelectedItems(k)(FlexiColumn_ID), "", 1)
                                End If
                            Next
                        Catch ex As Exception

                        End Try
                        GraphicsOverlay.Id = OverlayID
                        Exit For
                    ' Customers are drawn from their stored geography. Rows without Anrede get
                    ' light blue and the name as label; rows with Anrede get green and "Anrede
                    ' Name".
                    Case "Kunden"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        GraphicsPolyOverlay = New Esri.ArcGISRuntime.UI.GraphicsOverlay
                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                            Dim lstKundennummern As New List(Of String)(DG.SelectedItems.Count)
                            For Each drv As DataRowView In DG.SelectedItems
                                Dim val = drv(FlexiColumn_ID)
                                If val IsNot Nothing AndAlso val IsNot DBNull.Value Then
                                    Dim lngID As Long
                                    If Long.TryParse(Convert.ToString(val, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, lngID) Then
                                        lstKundennummern.Add(lngID.ToString(CultureInfo.InvariantCulture))
                                    End If
                                End If
                            Next

                            ' Same rule as in the damage branch: only IDs that parse as integers
                            ' reach the IN list.
                            Dim KundennummernList As String = String.Join(",", lstKundennummern)

                            strSQL = "SELECT Kundennummer,[Name],[Geography],Anrede FROM tblKunden WHERE Kundennummer IN (" & KundennummernList & ") AND Geography is not null"
                            Using mycom As New SqlCommand(strSQL, myCon)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    Dim lable As String = ""
                                    While myread.Read
                                        If IsDBNull(myread("Anrede")) Then
                                            strObjektArt = clsThememanager.Default_Blue_Light.ToString
                                            lable = Nz(myread("Name"), Nothing)
                                        Else
                                            strObjektArt = clsThememanager.Default_Green.ToString
                                            lable = Nz(myread("Anrede"), Nothing) & " " & Nz(myread("Name"), Nothing)
                                        End If
                                        bytColor = 5
                                        boolLoadDynamic = False
                                        CreateMarker(myread("Kundennummer"), "", "", "", myread("Geography"), 1, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", 0, lable, 1)
                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID

                        Exit For
                    ' The filter table is written with FlexiColumn_ID as the key column and
                    ' filtered by module ID (lngActDBObjectID) rather than by module name.
                    ' Suppliers without NameVorname are excluded, and the name becomes the label.
                    Case "Lieferanten"
                        If DG.SelectedItems.Count > 1000 Then
                            SetUCMap_Loading(True)
                        End If
                        GraphicsPolyOverlay = New Esri.ArcGISRuntime.UI.GraphicsOverlay
                        Using myCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                            WriteInFlexiFilterIDUser(FlexiColumn_ID, DG, myCon, True)
                            strSQL = "SELECT tblLieferanten.LieferantJD, tblLieferanten.NameVorname, tblLieferanten.Geography
                            FROM tblLieferanten INNER JOIN tmptblFlexiFilterIDUser ON tblLieferanten.LieferantJD = tmptblFlexiFilterIDUser.FlexiFilterPK
                            WHERE (tmptblFlexiFilterIDUser.UserID = @UserID) AND (tmptblFlexiFilterIDUser.FlexiFilterModulID = @ModulID) AND (NOT (tblLieferanten.NameVorname IS NULL))"

                            Using mycom As New SqlCommand(strSQL, myCon)
                                mycom.Parameters.AddWithValue("@UserID", lngActUserID)
                                mycom.Parameters.AddWithValue("@ModulID", lngActDBObjectID)
                                Using myread As SqlDataReader = mycom.ExecuteReader
                                    While myread.Read
                                        strObjektArt = "red"
                                        bytColor = 5
                                        boolLoadDynamic = False
                                        CreateMarker(myread("LieferantJD"), "", "", "", myread("Geography"), 1, strObjektArt, bytColor, True, GraphicsOverlay, True, boolShowLabels, "", 0, myread("NameVorname"), 1)
                                    End While
                                End Using
                            End Using
                        End Using
                        GraphicsOverlay.Id = OverlayID

                        Exit For
                End Select
            Next
        Else
            SetUCMap_Loading(False)
            Exit Sub
        End If
        ' A very large main overlay, more than 50000 graphics, triggers a memory flush before it
        ' is shown.
        If GraphicsOverlay.Graphics.Count > 50000 Then
            Thread_FlushMemory()
        End If
        SetUCMap_Loading(False)

        ' The separate overlay is added before the main overlay, so it sits lower in the
        ' collection and the main graphics are drawn over it.
        If IsNothing(GraphicsPolyOverlay) = False Then
            If GraphicsPolyOverlay.Graphics.Count > 0 Then
                If bool3D Then
                    MySceneView.GraphicsOverlays.Add(GraphicsPolyOverlay)
                Else
                    myMapView.GraphicsOverlays.Add(GraphicsPolyOverlay)
                End If
            End If
        End If


        ' Empty overlays are never added. For Telematik this is the last operation's overlay.
        If GraphicsOverlay.Graphics.Count > 0 Then
            If bool3D Then
                MySceneView.GraphicsOverlays.Add(GraphicsOverlay)
            Else
                myMapView.GraphicsOverlays.Add(GraphicsOverlay)
            End If
        End If

        ' Only an overlay with exactly two graphics shows the area of its first graphic; any other
        ' count, including one, clears the text.
        If GraphicsOverlay.Graphics.Count = 2 Then
            TeBloArea.Text = CalcArea(GraphicsOverlay.Graphics(0))
        Else
            TeBloArea.Text = ""
        End If


        ' Zooming is skipped when the caller kept the view or shows all objects. `And` evaluates
        ' both flags.
        If boolDontMakeView = False And boolShowAllObjects = False Then
            ZoomIntoView()
        End If

    End Sub

End Class
