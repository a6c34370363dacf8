' Saves a geometry drawn in the map's sketch editor along one of three paths. In Cut_Line mode the
' drawn line cuts the last graphic of the last graphics overlay, and each resulting piece is
' written as a new POI. When own POIs are being drawn, the geometry is handed on to a separate
' page. Otherwise the active module decides which table and column receive it. Module cases store
' the expression from CreateGeoType, while the POI paths build a pipe-separated coordinate string
' and a padded bounding box scaled by 6,000,000. Successful saves finish by calling
' BtnSketch_Abort_Click.
Imports System.ComponentModel
Imports System.Diagnostics.Eventing
Imports System.Drawing.Drawing2D
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Mapping.Popups
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.UI.Editing
Imports Esri.ArcGISRuntime.UI.Symbols
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows.Media
Imports System.Windows.Resources
Imports System.Windows.Threading
Imports cyneren.base
Imports System.Net.Http.Headers
Imports Esri.ArcGISRuntime.Security
Imports System.Net.Http
Imports System.ComponentModel.Design
Imports Esri.ArcGISRuntime.GeoAnalysis
Imports Esri.ArcGISRuntime.Location
Imports Newtonsoft
Imports Newtonsoft.Json.Serialization
Imports OsmSharp.Complete
Imports System.Windows.Controls.Primitives
Imports System.Data.SQLite
Imports DotSpatial.Projections.Transforms
Imports System.Globalization.CultureInfo
Imports ClosedXML.Excel
Imports DotSpatial.Projections

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged, IComponentConnector


    'saves the newly acquired geometry of a Sketch or Selection
    Private Async Sub btnSketchSave_Save_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim strGeoType As String = CreateGeoType(myMapView.SketchEditor.Geometry)
            ' An empty result from CreateGeoType ends the save through the abort handler before
            ' any mode is looked at, so nothing is written.
            If Len(strGeoType) = 0 Then
                BtnSketch_Abort_Click(Nothing, Nothing)
                Exit Sub
            End If
            If strCreationMode = "Cut_Line" Then

                Dim LineString As Esri.ArcGISRuntime.Geometry.Geometry = GeometryEngine.Project(myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84)
                ' A cut line needs at least two vertices in its first part. With fewer, the
                ' handler returns before the loading indicator is set and without calling the
                ' abort handler.
                If CType(LineString, Multipart).Parts.Item(0).PointCount < 2 Then Exit Sub
                SetUCMap_Loading(True)
                ' The cut target is always the last graphic of the last overlay. If the overlay
                ' collection or its graphics are empty, Last throws and the outer Catch reports
                ' it.
                Dim cutParts As Esri.ArcGISRuntime.Geometry.Geometry() = GeometryEngine.Cut(myMapView.GraphicsOverlays.Last.Graphics.Last.Geometry, CType(LineString, Polyline))
                Dim SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                Using SQLConn
                    Dim ucFlexi As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi
                    Dim DGFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
                    Dim AbschnittID As Long = DGFlexi.SelectedItem("SchnittID")
                    ' Zwischen and Klasse of the selected grid row are copied onto every POI
                    ' created from the cut. If no row is selected, these lookups fail into the
                    ' outer Catch.
                    Dim Zwischeninfo As String = DGFlexi.SelectedItem("Zwischen")
                    Dim Klasse As String = DGFlexi.SelectedItem("Klasse")
                    Dim lngActMapID As Long
                    For step1 = 0 To cutParts.Count - 1
                        With cutParts(step1)
                            ' Each bound is padded by 0.0003 and scaled by 6,000,000 into a Long.
                            ' For example, an XMin of 8.5 gives (8.5 - 0.0003) * 6000000 =
                            ' 50998200.
                            Dim xmin As Long = (.Extent.XMin - 300 / 1000000) * 6000000
                            Dim xmax As Long = (.Extent.XMax + 300 / 1000000) * 6000000
                            Dim ymin As Long = (.Extent.YMin - 300 / 1000000) * 6000000
                            Dim ymax As Long = (.Extent.YMax + 300 / 1000000) * 6000000
                            Dim geostring As String = ""
                            ' Only the first part of each cut piece is encoded. Any further parts
                            ' of a multipart piece are not written.
                            Dim cutPart As ReadOnlyPart = CType(cutParts(step1), Multipart).Parts.Item(0)
                            For step2 = 0 To cutPart.Points.Count - 1
                                Dim projMapPoint As MapPoint = cutPart.Points(step2)
                                If step2 = 0 Then geostring = "3;0;"
                                ' Coordinates are turned into text with the current culture, so a
                                ' decimal comma is replaced by a dot and the text is cut to 9
                                ' characters. For example, 8,123456789 becomes "8.1234567",
                                ' followed by a pipe.
                                geostring += Left(Replace(projMapPoint.X, ",", "."), 9) & "|" & Left(Replace(projMapPoint.Y, ",", "."), 9) & "|"
                            Next


                            ' lngActMapID is overwritten on each pass, so only the ID of the last
                            ' written piece is focused afterwards. If Cut returns no pieces, it
                            ' stays 0.
                            lngActMapID = Telematik.WritePOI(Zwischeninfo, 1, geostring, xmin, xmax, ymin, ymax, Klasse, 1, Now.Date, 0, lngActClientID, SQLConn)
                        End With
                    Next
                    ' The grid is refreshed after the sketch is ended and before focusing, so the
                    ' newly written rows are present when SetFocusonID looks for the last ID.
                    BtnSketch_Abort_Click(Nothing, Nothing)
                    RefreshUCFlexi(Nothing, Nothing)
                    ucFlexi.SetFocusonID(lngActMapID)
                    SetUCMap_Loading(False)
                End Using





            ElseIf boolDrawOwnPois Then
                ' The sketch geometry is copied into ActSketchGeo before the abort handler runs,
                ' so the own-POI page still has it to work with.
                ActSketchGeo = myMapView.SketchEditor.Geometry
                BtnSketch_Abort_Click(Nothing, Nothing)
                SwitchLockScreen("OwnPOI", "/ValtaRel;component/Main/Pages/Page_MapOwnPOI.xaml")

            Else

                ' actID identifies the record of the active main page whose geometry is replaced
                ' in the module cases below.
                Dim actID As Long = DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid

                Select Case strActModul
                    Case "Orte"
                        ' The appended text calls SQL Server geography methods on the expression
                        ' from CreateGeoType, so the value is stored after validation and
                        ' reorientation.
                        strGeoType += ".MakeValid().ReorientObject()"
                        Dim Val As New Dictionary(Of String, String) From {{"NKGeography", strGeoType}}
                        Dim SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                        Using SQLConn
                            Try
                                ' This inner Catch only shows the error, so the abort handler at
                                ' the end of the Else branch still runs.
                                cyneren.base.SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", actID, "", Val, SQLConn)
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End Using
                    Case "Aufträge", "Auftragsmanager"
                        Dim boolGeoErr As Boolean = False
                        Select Case myMapView.SketchEditor.Geometry.GeometryType.ToString
                            Case "Point"
                                Dim Punkt = CType(GeometryEngine.Project(myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84), MapPoint)
                                ' The longitude (X) is scaled into column Y and the latitude (Y)
                                ' into column X, as the code stands. For example, X = 8.5 becomes
                                ' 51000000.
                                Dim Val As New Dictionary(Of String, String) From {{"Y", CType(Punkt.X * 6000000, Long)}, {"X", CType(Punkt.Y * 6000000, Long)}}
                                Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                                    cyneren.base.SQL.UpdateTable("tblAuftragsErinnerung", "AuftragserinnID", actID, "", Val, SQLConn)
                                End Using
                            Case Else
                                Using tsqlConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                                    Dim Question As String = "SELECT TeleEinsatzID FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID=" & actID
                                    ' A non-zero TeleEinsatzID marks an order that may only hold a
                                    ' point. Setting boolGeoErr skips the geography write below.
                                    If cyneren.base.SQL.GetSingleLongFromSQL(Question, tsqlConn) <> 0 Then
                                        boolGeoErr = True
                                        Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Dieser Auftrag darf nur aus dem Geotyp 'Punkt' bestehen!", "Ok")
                                    End If
                                End Using
                        End Select
                        ' Point sketches also reach this write, so a point updates both the X/Y
                        ' columns and the Geography column.
                        If Not boolGeoErr Then
                            strGeoType += ".MakeValid().ReorientObject()"
                            Dim Val As New Dictionary(Of String, String) From {{"Geography", strGeoType}}
                            Dim SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                            Using SQLConn
                                Try
                                    cyneren.base.SQL.UpdateTable("tblAuftragsErinnerung", "AuftragserinnID", actID, "", Val, SQLConn)

                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                End Try
                            End Using
                        End If
                    Case "Strassenzuweisung", "Straßenzuweisungen", "Straßenzuweisung"
                        If boolCreateNewMap Then
                            ' The flag is cleared before the question is asked, so the next save
                            ' uses the normal path whether or not the user confirms.
                            boolCreateNewMap = False
                            If Await ShowMessageBox(CurrentWindow, "Neue Karte schneiden", "Möchten Sie wirklich eine neue Karte schneiden?", "Ja", "Nein") Then
                                DicMainPages(lngActDBObjectID).ReadAndWriteNewMap(myMapView, Me)
                            End If
                        Else
                            Select Case myMapView.SketchEditor.Geometry.GeometryType.ToString
                                Case "Polyline"
                                    SetUCMap_Loading(True)
                                    Dim ucFlexi As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi
                                    Dim DGFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
                                    Dim PoiID As Long = DGFlexi.SelectedItem("SchnittID")
                                    ' A selected row without a positive SchnittID writes nothing,
                                    ' and no message is shown.
                                    If PoiID > 0 Then
                                        Dim LineString As Esri.ArcGISRuntime.Geometry.Geometry = GeometryEngine.Project(myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84)
                                        Dim xmin As Long = (LineString.Extent.XMin - 300 / 1000000) * 6000000
                                        Dim xmax As Long = (LineString.Extent.XMax + 300 / 1000000) * 6000000
                                        Dim ymin As Long = (LineString.Extent.YMin - 300 / 1000000) * 6000000
                                        Dim ymax As Long = (LineString.Extent.YMax + 300 / 1000000) * 6000000
                                        Dim geostring As String = ""
                                        Dim linePart As ReadOnlyPart = CType(LineString, Multipart).Parts.Item(0)
                                        For step2 = 0 To linePart.Points.Count - 1
                                            Dim projMapPoint As MapPoint = linePart.Points(step2)
                                            If step2 = 0 Then geostring = "3;0;"
                                            geostring += Left(Replace(projMapPoint.X, ",", "."), 9) & "|" & Left(Replace(projMapPoint.Y, ",", "."), 9) & "|"
                                        Next
                                        ' geomString carries its own quotes, while the bounds go
                                        ' in as bare 9-character numbers. Both geography columns
                                        ' are set to the quoted text 'Null'.
                                        Dim Val As New Dictionary(Of String, String) From {{"geomString", "'" & geostring & "'"}, {"LatitudeMax", Left((ymax), 9)}, {"LatitudeMin", Left((ymin), 9)}, {"LongitudeMin", Left((xmin), 9)}, {"LongitudeMax", Left((xmax), 9)}, {"POIGeography", "'Null'"}, {"POIGeographyArea", "'Null'"}}
                                        Dim tsqlConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                                        Using tsqlConn
                                            cyneren.base.SQL.UpdateTable("tblTelePOI", "TelePOIID", PoiID, "", Val, tsqlConn)
                                            ' fillGeography is executed only after the row update,
                                            ' on the same connection.
                                            cyneren.base.Sql.ExecuteSQLString("EXECUTE [fillGeography]", tsqlConn)
                                        End Using

                                    End If
                                Case Else
                                    ' Any non-polyline sketch is refused with a message. The
                                    ' loading indicator is still cleared after the inner Select.
                                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "In diesem Modul sind nur Linien erlaubt!", "Ok")
                            End Select
                        End If
                        ' This runs after all three street-assignment outcomes: the new-map
                        ' question, the polyline write and the refused geometry.
                        SetUCMap_Loading(False)
                    Case "Kunden"
                        strGeoType += ".MakeValid().ReorientObject()"
                        Dim Val As New Dictionary(Of String, String) From {{"Geography", strGeoType}}
                        Dim SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                        Using SQLConn
                            Try
                                ' Customers are matched on Kundennummer against the active
                                ' record's ID.
                                cyneren.base.SQL.UpdateTable("tblKunden", "Kundennummer", actID, "", Val, SQLConn)
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End Using

                    Case "Lieferanten"
                        strGeoType += ".MakeValid().ReorientObject()"
                        Dim Val As New Dictionary(Of String, String) From {{"Geography", strGeoType}}
                        Dim SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                        Using SQLConn
                            Try
                                ' Suppliers are matched on the column LieferantJD, as named here.
                                cyneren.base.SQL.UpdateTable("tblLieferanten", "LieferantJD", actID, "", Val, SQLConn)
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                        End Using

                End Select

                ' The sketch is ended here even for modules that match no case, and also when a
                ' geometry error or a SQL error occurred above.
                BtnSketch_Abort_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Any unhandled failure, including one in the cut path, switches the loading indicator
            ' off before the message, so the map does not stay blocked.
            SetUCMap_Loading(False)
            MsgBox(ex.Message)
        End Try


    End Sub


End Class
