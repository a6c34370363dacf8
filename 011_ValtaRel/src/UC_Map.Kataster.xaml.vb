' The map control's database and sketch side converts ArcGIS geometries into SQL Server geography
' constructor text in WGS84, loads cadastre object coordinates and object types from SQL tables
' into dictionaries keyed by ObjectID, saves bitmaps as PNG and switches the map into and out of
' sketch mode. The sketch button handlers only set strCreationMode, and ShowBorderSketch then
' reads it to choose the creation mode and symbol, so the mode must be assigned before that call.
' boolUseSketchEditor, boolDrawOwnPois and the page entry DicMainPages(lngActDBObjectID) are
' shared across these members. Both database readers open the connection only when it is not
' already open, and dispose it only in that case.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.WebRequestMethods
Imports System.Reflection.Emit
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Microsoft.Win32
Imports MahApps.Metro.Behaviors
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Syncfusion.UI.Xaml.TreeGrid
Imports ClosedXML
Imports System
Imports Syncfusion.Data
Imports cyneren.base.Functions
Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Builds text such as "geography::STPointFromText ('POINT(8.5 47.1)', 4326)" for a point, or a
    ''' LINESTRING or POLYGON from the first part of a multipart geometry. It returns an empty
    ''' string for Nothing, for an empty result or on any exception.
    ''' </summary>
    Public Function CreateGeoType(Geo As Esri.ArcGISRuntime.Geometry.Geometry) As String
        If IsNothing(Geo) Then Return ""
        Dim Geography As New Microsoft.SqlServer.Types.SqlGeography
        Dim StrErg As String = ""
        Dim PolyEnd As String = ""
        Dim StrGeoText As String
        ' The runtime type name picks the branch. A Multipoint is not a Multipart, so it fails the
        ' cast in Case Else, and the Catch returns "".
        Dim strGeoType As String = Geo.GetType.Name.ToLower
        Try
            Select Case strGeoType
                Case "mappoint"
                    ' ist MappPoint
                    Dim MP As Esri.ArcGISRuntime.Geometry.MapPoint = CType(Esri.ArcGISRuntime.Geometry.GeometryEngine.Project(CType(Geo, Esri.ArcGISRuntime.Geometry.MapPoint), Esri.ArcGISRuntime.Geometry.SpatialReferences.Wgs84), Esri.ArcGISRuntime.Geometry.MapPoint)
                    ' Replace turns a comma decimal separator into a dot so the WKT parses
                    ' regardless of culture, e.g. 8,5 becomes 8.5. Each value ends with "|", so
                    ' the string is a flat list of alternating X and Y.
                    StrErg &= Replace(MP.X, ",", ".") & "|" & Replace(MP.Y, ",", ".") & "|"
                Case Else
                    ' Vertices are read from last to first, which reverses the ring order. SQL
                    ' Server geography uses ring orientation to decide which side of a polygon is
                    ' the interior.
                    For intGeo As Integer = CType(Geo, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).PointCount - 1 To 0 Step -1
                        Dim MP As Esri.ArcGISRuntime.Geometry.MapPoint = CType(Esri.ArcGISRuntime.Geometry.GeometryEngine.Project(CType(CType(Geo, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).Points.Item(intGeo), Esri.ArcGISRuntime.Geometry.Geometry), Esri.ArcGISRuntime.Geometry.SpatialReferences.Wgs84), Esri.ArcGISRuntime.Geometry.MapPoint)
                        StrErg &= Replace(MP.X, ",", ".") & "|" & Replace(MP.Y, ",", ".") & "|"
                        ' The first iteration handles the original last vertex, so PolyEnd holds
                        ' the point the reversed ring started with. Appending it later closes the
                        ' polygon ring.
                        If Geo.GetType.Name.ToLower = "polygon" And intGeo = CType(Geo, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).PointCount - 1 Then
                            PolyEnd = Replace(MP.X, ",", ".") & "|" & Replace(MP.Y, ",", ".")
                        End If
                    Next
            End Select
            If Len(StrErg) = 0 Then Return ""
            Select Case strGeoType
                Case "mappoint"
                    StrGeoText = "geography::STPointFromText ('POINT("
                Case "polygon"
                    StrGeoText = "geography::STPolyFromText ('POLYGON(("
                    ' Closing the ring by repeating the start point, e.g.
                    ' "x3|y3|x2|y2|x1|y1|x3|y3|".
                    StrErg &= PolyEnd & "|"
                Case "polyline"
                    StrGeoText = "geography::STLineFromText ('LINESTRING("
            End Select

            ' The trailing "|" leaves one empty element at the end of the array, which the loop
            ' below still visits.
            Dim Links() As String = StrErg.Split("|"c)
            Links(0) = Strings.Right(Links(0), Len(Links(0)))

            ' Even indexes are X values followed by a space, and odd indexes are Y values followed
            ' by a comma. This yields "x y,x y,". The final empty element then adds a lone space.
            For intGeo As Integer = 0 To Links.Length - 1
                If intGeo Mod 2 = 0 Then
                    StrGeoText &= Links(intGeo) & " "
                Else
                    StrGeoText &= Links(intGeo) & ","
                End If
            Next
            ' Trims the last two characters. For a point, "POINT(8.5 47.1, " becomes "POINT(8.5
            ' 47.1", so both the trailing comma and the extra space go.
            StrGeoText = Left(StrGeoText, Len(StrGeoText) - 2)
            ' The double parenthesis only appears in the POLYGON prefix, so it decides between two
            ' closing brackets and one. Every result ends with SRID 4326, which is WGS84.
            If InStr(StrGeoText, "((") > 0 Then
                'Polygon
                StrGeoText &= "))', 4326)"
            ElseIf InStr(StrGeoText, "(") > 0 Then
                StrGeoText &= ")', 4326)"
            Else
                StrGeoText = "Error"
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return StrGeoText
    End Function
    ''' <summary>
    ''' Returns ObjectID mapped to "Laenge|Breite|Rechts|Hoch|GPSString|MarkerArt" for every object
    ''' of the active page's cadastre. It returns an empty dictionary when the map is disabled or
    ''' the connection cannot be opened.
    ''' </summary>
    Private Function GetKatasterGeoDaten(conn_SQL As SqlConnection) As Dictionary(Of Long, String)
        Dim Dic As New Dictionary(Of Long, String)
        If Mod_Funktionen.boolAllowUC_Map = False Then Return Dic
        Dim boolEigeneConn As Boolean = False
        ' Remembers whether this method opened the connection, so that the Finally block disposes
        ' only a connection it owns and leaves a caller's open connection alone.
        If conn_SQL.State.ToString <> "Open" Then
            Try
                conn_SQL.Open()
                boolEigeneConn = True
            Catch
                Return Dic
            End Try
        End If
        Dim lngObjektKat As Object = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).ActObjectKatasterID
        Dim strSQL = "SELECT ObjectID, Laenge, Breite, Rechts, Hoch, GPSString, MarkerArt, ObjectKatasterID
        FROM tblObject
        WHERE ObjectKatasterID=@ObjectKatasterID"
        Try
            Using sqlCom_GetPath As New SqlCommand(strSQL, conn_SQL)
                ' A missing cadastre ID is sent as DBNull. With standard SQL null comparison, "=
                ' NULL" matches no rows, so the result is empty.
                sqlCom_GetPath.Parameters.AddWithValue("@ObjectKatasterID", If(lngObjektKat, DBNull.Value))
                Using sqlRead_CL As SqlDataReader = sqlCom_GetPath.ExecuteReader
                    While sqlRead_CL.Read = True
                        ' Columns pass through Nz with 0 as the fallback, except MarkerArt, which
                        ' falls back to 1. ObjectKatasterID is selected but not placed in the
                        ' string. A duplicate ObjectID makes Add throw, the empty Catch ends
                        ' reading, and the rows read so far are returned.
                        Dic.Add(CType(sqlRead_CL.GetValue(0), Long), Nz(sqlRead_CL.GetValue(1), 0) & "|" & Nz(sqlRead_CL.GetValue(2), 0) & "|" & Nz(sqlRead_CL.GetValue(3), 0) & "|" & Nz(sqlRead_CL.GetValue(4), 0) & "|" & Nz(sqlRead_CL.GetValue(5), 0) & "|" & Nz(sqlRead_CL.GetValue(6), 1))
                    End While
                End Using
            End Using
        Catch ex As Exception
        Finally
            If boolEigeneConn Then conn_SQL.Dispose()
        End Try
        Return Dic
    End Function
    ''' <summary>
    ''' Maps each ObjectID to "FieldValue|secondFieldValue" for the object type entries in the
    ''' active cadastre's field group. If opening the connection fails, it exits before the
    ''' dictionary is created and returns Nothing, so callers must handle Nothing as well as an
    ''' empty dictionary.
    ''' </summary>
    Public Function GetKatasterObjektArten(conn_SQL As SqlConnection) As Dictionary(Of Long, String)
        Dim boolEigeneConn As Boolean = False
        If conn_SQL.State.ToString <> "Open" Then
            Try
                conn_SQL.Open()
                boolEigeneConn = True
            Catch
                Exit Function
            End Try
        End If
        GetKatasterObjektArten = New Dictionary(Of Long, String)
        Dim strSQL As String = "SELECT tblObject.ObjectID, tblFieldValue.FieldValue, tblFieldValue.secondFieldValue
        FROM tblObject INNER JOIN tblFieldValue ON tblObject.ObjectArtID = tblFieldValue.FieldIdentity
        WHERE (((tblFieldValue.[Group])=@Group) AND ((tblFieldValue.ClientID)=@ClientID))"
        ' The field group key combines the cadastre's short name with a fixed suffix, e.g. "<short
        ' name>|ObjectArt". Only rows for the current client match.
        Dim strGroup As String = CStr(Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).strActKatasterShortName & "|ObjectArt")

        Try
            Using sqlCom_Objekte As New SqlCommand(strSQL, conn_SQL)
                sqlCom_Objekte.Parameters.AddWithValue("@Group", strGroup)
                sqlCom_Objekte.Parameters.AddWithValue("@ClientID", Mod_Funktionen.lngActClientID)
                Using sqlRead_Obj As SqlDataReader = sqlCom_Objekte.ExecuteReader
                    While sqlRead_Obj.Read
                        ' Query errors and duplicate keys are swallowed by the empty Catch,
                        ' leaving whatever rows were already added.
                        GetKatasterObjektArten.Add(CType(sqlRead_Obj.GetValue(0), Long), sqlRead_Obj.GetValue(1) & "|" & sqlRead_Obj.GetValue(2))
                    End While
                End Using
            End Using
        Catch
        Finally
            If boolEigeneConn Then conn_SQL.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Writes the bitmap as a single-frame PNG. An empty file name skips writing, and
    ''' FileMode.Create overwrites an existing file.
    ''' </summary>
    Public Sub CreateThumbnail(filename As String, image As System.Windows.Media.Imaging.BitmapSource)
        If filename <> String.Empty Then
            Using fs As FileStream = New FileStream(filename, FileMode.Create)
                Dim img As PngBitmapEncoder = New PngBitmapEncoder()
                img.Frames.Add(BitmapFrame.Create(image))
                img.Save(fs)
            End Using
        End If
    End Sub

    Public Sub ClearOverlays()
        myMapView.GraphicsOverlays.Clear()
    End Sub
    Private Sub BtnSketch_AddPoint_Click(sender As Object, e As RoutedEventArgs)
        strCreationMode = "Point"
        ShowBorderSketch(True)
    End Sub
    Private Sub btnSketch_AddMultiPoint_Click(sender As Object, e As RoutedEventArgs)
        strCreationMode = "MultiPoint"
        ShowBorderSketch(True)
    End Sub
    Private Sub BtnSketch_AddLine_Click(sender As Object, e As RoutedEventArgs)
        strCreationMode = "Line"
        ShowBorderSketch(True)
    End Sub
    Private Sub BtnSketch_AddPolygon_Click(sender As Object, e As RoutedEventArgs)
        strCreationMode = "Polygon"
        ShowBorderSketch(True)
    End Sub
    ''' <summary>
    ''' ShowBorderSketch(False) skips stopping the editor while boolDrawOwnPois is set, so the
    ''' editor is stopped explicitly here before that flag is cleared.
    ''' </summary>
    Private Sub BtnSketch_Abort_Click(sender As Object, e As RoutedEventArgs) Handles btnSketchSave_Abort.Click
        ShowBorderSketch(False)
        myMapView.SketchEditor.Stop()
        ShowPageSaveButton(False, DicMainPages(Mod_Funktionen.lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        boolDrawOwnPois = False
    End Sub
    ''' <summary>
    ''' Enters or leaves sketch mode depending on boolShow. On entry it reads strCreationMode, so
    ''' the caller must set that field first. It returns at once when no map view exists.
    ''' </summary>
    Public Sub ShowBorderSketch(boolShow As Boolean)
        If IsNothing(Me.myMapView) Then Exit Sub

        ' The slow mode flag is passed as the second StartAsync argument. The measure and cut
        ' modes turn it off.
        Dim boolUseSlowMode As Boolean = True
        Dim ucFlexi As UC_Flexi = DicMainPages(Mod_Funktionen.lngActDBObjectID).getUC_Flexi
        If boolShow Then
            Dim sktCreationMode As Esri.ArcGISRuntime.UI.SketchCreationMode = Nothing
            boolUseSketchEditor = True
            Select Case strCreationMode
                Case "Point"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Point
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Dot, Drawing.Color.Red, 3)
                Case "MultiPoint"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Multipoint
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Dot, Drawing.Color.Red, 3)
                Case "Line"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polyline
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, Drawing.Color.Red, 3)
                Case "Polygon"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polygon
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Dash, Drawing.Color.Red, 3)
                Case "Measure_Line"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polyline
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.DashDot, Drawing.Color.Red, 3)
                    boolUseSlowMode = False
                    ' Measuring produces nothing to store, so the Save button is hidden. The leave
                    ' branch makes it visible again.
                    btnSketchSave_Save.Visibility = Visibility.Collapsed
                Case "Measure_Area"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polygon
                    Me.myMapView.SketchEditor.Style.FillSymbol = New SimpleFillSymbol(SimpleFillSymbolStyle.DiagonalCross, Drawing.Color.Red, New SimpleLineSymbol(SimpleLineSymbolStyle.DashDot, Drawing.Color.Red, 3))
                    boolUseSlowMode = False
                    btnSketchSave_Save.Visibility = Visibility.Collapsed
                Case "Cut_Line"
                    sktCreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polyline
                    Me.myMapView.SketchEditor.Style.LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.ShortDash, Drawing.Color.Black, 3)
                    boolUseSlowMode = False
            End Select
            Me.myMapView.Effect = Nothing
            TeBloArea.Visibility = Visibility.Collapsed
            brdMap.BorderThickness = New System.Windows.Thickness(10)
            Me.myMapView.SketchEditor.StartAsync(sktCreationMode, boolUseSlowMode)
            brdSketch.Visibility = Visibility.Collapsed
            brdMapSettings.Visibility = Visibility.Collapsed
            ' The save panel appears for any module not prefixed "Kataster-", and for cadastre
            ' modules only while own POIs are being drawn.
            If Left(strActModul, 9) <> "Kataster-" Or boolDrawOwnPois Then brd_SketchSave.Visibility = Visibility.Visible
            ' The grid control is disabled while sketching and is not re-enabled in the leave
            ' branch.
            If IsNothing(ucFlexi) = False Then ucFlexi.IsEnabled = False
        Else
            ' While own POIs are being drawn, the editor is left running when the UI is hidden.
            If boolDrawOwnPois = False Then Me.myMapView.SketchEditor.Stop()
            brdMap.BorderThickness = New System.Windows.Thickness(0)
            brdSketch.Visibility = Visibility.Collapsed
            brd_SketchSave.Visibility = Visibility.Collapsed
            btnSketchSave_Save.Visibility = Visibility.Visible


            brd_Measurement.Visibility = Visibility.Collapsed

            myMapView.Effect = Nothing
            TeBloArea.Visibility = Visibility.Visible
            If Mod_Funktionen.boolAllowUC_Map Then brdMapSettings.Visibility = Visibility.Visible

        End If
        ' The shared flag mirrors the requested state at the end of both branches, overriding the
        ' earlier assignment.
        boolUseSketchEditor = boolShow
    End Sub

    ''' <summary>
    ''' Zeichnet einen Richtungspfeil in der Mitte zwischen zwei Punkten
    ''' </summary>
    Public Function PaintDreieck(Point As Esri.ArcGISRuntime.Geometry.MapPoint,
                                 Point2 As Esri.ArcGISRuntime.Geometry.MapPoint,
                                 Optional Size As Double = 20,
                                 Optional test As Object = Nothing) As Graphic

        ' Returns a picture marker graphic at the midpoint of the two points, or Nothing if either
        ' point is missing.
        If IsNothing(Point) = True OrElse IsNothing(Point2) = True Then Return Nothing
        ' The midpoint is a plain average of the coordinates and is labelled WGS84, so the inputs
        ' are expected in WGS84 longitude and latitude.
        Dim mpMittel As New Esri.ArcGISRuntime.Geometry.MapPoint((Point.X + Point2.X) / 2, (Point.Y + Point2.Y) / 2, Esri.ArcGISRuntime.Geometry.SpatialReferences.Wgs84)
        Dim uri As New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/richtungspfeil_24px.png")
        Dim pictureMarkerSymbol As PictureMarkerSymbol = New PictureMarkerSymbol(uri) With {
            .Width = Size,
            .Height = Size,
            .Opacity = 1}

        ' The rotation is the geodesic azimuth in degrees from Point towards Point2, so the icon
        ' turns to follow the direction of travel.
        pictureMarkerSymbol.Angle = Esri.ArcGISRuntime.Geometry.GeometryEngine.DistanceGeodetic(Point, Point2, Esri.ArcGISRuntime.Geometry.LinearUnits.Meters, Esri.ArcGISRuntime.Geometry.AngularUnits.Degrees, Esri.ArcGISRuntime.Geometry.GeodeticCurveType.Geodesic).Azimuth1


        pictureMarkerSymbol.OffsetY = 7.5

        Return New Graphic(mpMittel, pictureMarkerSymbol)
    End Function
    ''' <summary>
    ''' For every segment of every part, it computes a triangle at the segment midpoint. The two
    ''' base points sit half of arrowWidth to each side, perpendicular to the segment, and the tip
    ''' lies arrowLength ahead along it.
    ''' </summary>
    Private Shared Sub AddArrowsToPolyline(ByVal polyline As Polyline)
        ' Abstände zwischen den Endpunkten der Pfeile
        Dim arrowLength As Double = 320 / 2400000
        Dim arrowWidth As Double = 640 / 2400000
        For Each part In polyline.Parts
            ' Iteriere durch jede Linie
            For i As Integer = 0 To part.PointCount - 2
                Dim p1 As MapPoint = part.Points(i)
                Dim p2 As MapPoint = part.Points(i + 1)
                ' The midpoint is built without a spatial reference. The triangle's point
                ' collection below is labelled WGS84.
                Dim mid As New MapPoint((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)

                ' Winkel des Pfeils berechnen
                Dim angle As Double = Math.Atan2(p2.Y - p1.Y, p2.X - p1.X)

                ' Punkte des Pfeils berechnen
                Dim arrowPoint1 As New MapPoint(mid.X - arrowWidth / 2 * Math.Cos(angle + Math.PI / 2), mid.Y - arrowWidth / 2 * Math.Sin(angle + Math.PI / 2))
                Dim arrowPoint2 As New MapPoint(mid.X + arrowWidth / 2 * Math.Cos(angle + Math.PI / 2), mid.Y + arrowWidth / 2 * Math.Sin(angle + Math.PI / 2))
                Dim arrowPoint3 As New MapPoint(mid.X + arrowLength * Math.Cos(angle), mid.Y + arrowLength * Math.Sin(angle))

                ' Pfeil zeichnen
                Dim arrow As New Polygon(New PointCollection(SpatialReferences.Wgs84) From {arrowPoint1, arrowPoint2, arrowPoint3, arrowPoint1})
                Dim arrowSymbol As New SimpleFillSymbol(SimpleFillSymbolStyle.Solid, Drawing.Color.Red, Nothing)
                Dim arrowGraphic As New Graphic(arrow, arrowSymbol)

            Next
        Next
    End Sub
    Private Sub MI_OpenSettings_Click(sender As Object, e As RoutedEventArgs)
        brdWebBrowser.Visibility = Visibility.Collapsed
        SwitchLockScreen(Mod_Funktionen.strActModul, "/ValtaRel;component/Main/Pages/Page_MapSettings.xaml", True)
    End Sub

    Private Sub MI_MakePhoto_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The active page's grid supplies the context. With exactly one selected row, its
            ' first element is passed on. Otherwise, and on any exception, an empty string is
            ' passed.
            Dim dg As DataGrid = CType(DicMainPages(Mod_Funktionen.lngActDBObjectID).getUC_Flexi, UC_Flexi).GetDGMain()
            If IsNothing(dg) = False Then
                If dg.SelectedItems.Count = 1 Then
                    TakePhotoFromMap(0, 0, dg.SelectedItem(0))
                Else
                    TakePhotoFromMap(0, 0, "")
                End If
            End If
        Catch
            TakePhotoFromMap(0, 0, "")
        End Try
    End Sub
    ''' <summary>
    ''' Removes the first graphics overlay whose Id equals strID and returns 1, or returns 0 when
    ''' none matches. Matches are collected first and removed afterwards, so the collection is not
    ''' changed while it is being indexed.
    ''' </summary>
    Private Function DeleteOverlay(strID As String) As Long
        Dim list_ovs As New List(Of GraphicsOverlay)
        For i As Integer = 0 To myMapView.GraphicsOverlays.Count - 1
            If myMapView.GraphicsOverlays(i).Id = strID Then
                list_ovs.Add(myMapView.GraphicsOverlays(i))
                Exit For
            End If
        Next

        For i = 0 To list_ovs.Count - 1
            myMapView.GraphicsOverlays.Remove(list_ovs(i))
        Next

        If list_ovs.Count > 0 Then Return 1

        Return 0
    End Function

End Class
