' Switches the control to a 2D map from an ArcGIS Map or an offline tile package, loads the user's
' own POI markers from SQL Server into graphics overlays, and removes them again by title. It also
' shows a loading indicator, moves the map between a floating window and this control, and routes
' menu clicks into drawing, measuring and cutting modes. The shared flag bool3D picks whether
' overlays go to MySceneView or myMapView; Create2DMap and CreateOfflineMap set it False.
' ShowOwnPOIs and ResetOwnPOIs must agree on the overlay Id "OwnPOI" and on the title being the
' first pipe-separated part of each graphic's first attribute value.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI

Partial Public Class UC_Map
    Inherits Global.System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Looks only in myMapView, never the scene view, and returns the first overlay whose Id equals
    ''' strID, or Nothing when none matches or there are no overlays.
    ''' </summary>
    Private Function FindOverlayByID(strID As String) As GraphicsOverlay


        ' Create a new list to store search Results
        Dim lstOverlays As New List(Of GraphicsOverlay)

        ' Loop through all overlays
        For i As Integer = 0 To myMapView.GraphicsOverlays.Count - 1

            ' Overlay with the matching ID found
            If myMapView.GraphicsOverlays(i).Id = strID Then

                ' Add the matching overlay to the List
                lstOverlays.Add(myMapView.GraphicsOverlays(i))

                ' Stopping at the first match keeps the list at one item at most, so later
                ' overlays with the same Id are ignored.
                Exit For

            End If

        Next

        If lstOverlays.Count > 0 Then
            Return lstOverlays.Item(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Showing the border pumps pending messages four times with 10 ms pauses (about 40 ms) so the
    ''' indicator can be painted before the caller goes on with blocking work on the same thread.
    ''' </summary>
    Public Sub SetUCMap_Loading(Show As Boolean)
        If Show Then
            brdLoading.Visibility = Visibility.Visible
            For zz As Integer = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Next
        Else
            brdLoading.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' When chk is given, it only acts as a switch: every checkbox in lstCheckedOwnPois whose Tag
    ''' equals Title is dropped, not chk itself. An empty Title then removes every "OwnPOI" overlay
    ''' of the active view; otherwise only the overlays holding a graphic for that title are
    ''' removed.
    ''' </summary>
    Public Sub ResetOwnPOIs(Title As String, Optional chk As Global.System.Windows.Controls.CheckBox = Nothing)
        If IsNothing(chk) = False Then
            Dim lstDelete As New List(Of Global.System.Windows.Controls.CheckBox)

            For i As Integer = 0 To lstCheckedOwnPois.Count - 1
                If lstCheckedOwnPois(i).Tag = Title Then
                    lstDelete.Add(lstCheckedOwnPois(i))
                End If
            Next

            ' Checkboxes are collected first and removed afterwards so the index loop above never
            ' runs over a list that is shrinking.
            For i As Integer = 0 To lstDelete.Count - 1
                lstCheckedOwnPois.Remove(lstDelete(i))
            Next

        End If

        Dim lstGraphicsOverlayToRemove As New List(Of Esri.ArcGISRuntime.UI.GraphicsOverlay)
        Dim CurrentView As Object

        If bool3D = True Then
            CurrentView = MySceneView
        Else
            CurrentView = myMapView
        End If

        ' CurrentView is typed Object, so these calls are late-bound and work the same for the
        ' scene view and the map view.
        For n As Object = 0 To CurrentView.GraphicsOverlays.Count - 1

            If CurrentView.GraphicsOverlays(n).Id = "OwnPOI" Then
                If Len(Title) > 0 Then
                    Dim myOverlay As GraphicsOverlay = CurrentView.GraphicsOverlays(n)

                    For i As Integer = 0 To myOverlay.Graphics.Count - 1

                        ' The first attribute holds the "title|tooltip|info" string built in
                        ' ShowOwnPOIs, so for "Wells|Depth 40 m|Checked" the first part "Wells" is
                        ' compared with Title.
                        If Split(myOverlay.Graphics(i).Attributes.Values(0), "|", -1, CompareMethod.Binary)(0) = Title Then

                            lstGraphicsOverlayToRemove.Add(CurrentView.GraphicsOverlays(n))

                        End If
                    Next

                Else
                    lstGraphicsOverlayToRemove.Add(CurrentView.GraphicsOverlays(n))
                End If
            End If

        Next

        ' Overlays are removed only after the scan, so the indexes used while scanning stay valid.
        For i As Integer = 0 To lstGraphicsOverlayToRemove.Count - 1

            CurrentView.GraphicsOverlays.Remove(lstGraphicsOverlayToRemove(i))

        Next
    End Sub


    ''' <summary>
    ''' Each call builds one new "OwnPOI" overlay for the title, fills it with one marker per
    ''' matching row and adds it to the active view. Calling it twice for the same title adds a
    ''' second overlay; ResetOwnPOIs with that title removes both.
    ''' </summary>
    Public Sub ShowOwnPOIs(strTitle As String, ShowLabels As Boolean)

        Dim OwnPaintOverlay As New GraphicsOverlay With {.Id = "OwnPOI"}

        ' AND binds tighter than OR, so public rows are returned for any user while private rows
        ' only for the current user, and only for modules "Eigene POIs" or "ShapeImport".
        Dim strSQL As String = "SELECT KartInfoID, Markerinfos, MarkerColor, GPSString, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Modul
        FROM tblGISKartenInfos
        WHERE ([State] = @State_Public OR [State]=@State_Private AND [User]=@User) AND (ClientID = @ClientID) AND (Title = @Title) AND ((Modul = @Modul1) OR (Modul = @Modul2))"
        ' Server, database and credentials come from the current session values in Mod_Funktionen.
        Using SQLConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5L, True, True, Nothing, -1)

            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.AddWithValue("@State_Public", "public")
                SQLCommand.Parameters.AddWithValue("@State_Private", "private")
                SQLCommand.Parameters.AddWithValue("@User", Mod_Funktionen.strActUsername)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = Mod_Funktionen.lngActClientID
                SQLCommand.Parameters.AddWithValue("@Title", strTitle)
                SQLCommand.Parameters.AddWithValue("@Modul1", "Eigene POIs")
                SQLCommand.Parameters.AddWithValue("@Modul2", "ShapeImport")


                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader

                    While SQLReader.Read
                        ' Ordinals follow the SELECT list. MarkerArt, size, opacity, colour and
                        ' both coordinates are converted directly and need non-null values;
                        ' columns 3, 1 and 6 fall back to an empty string.
                        Dim MarkerArt As Byte = SQLReader.GetValue(9)
                        Dim size As Byte = SQLReader.GetValue(5)
                        Dim Transp As Double = SQLReader.GetValue(7)
                        Dim Farbe As String = SQLReader.GetValue(2)
                        Dim strLaenge As String = SQLReader.GetValue(8)
                        Dim strBreite As String = SQLReader.GetValue(4)
                        Dim strGPSString As String = If(SQLReader.IsDBNull(3) = False, SQLReader.GetString(3), "")
                        Dim strMarkerinfootext As String = If(SQLReader.IsDBNull(1) = False, SQLReader.GetString(1), "")
                        Dim strTooltip As String = If(SQLReader.IsDBNull(6) = False, SQLReader.GetString(6), "")

                        ' ResetOwnPOIs splits this string on "|" and matches its first part, so
                        ' the title must stay first.
                        Dim strAttributeMapping As String = strTitle & "|" & strTooltip & "|" & strMarkerinfootext

                        ' The row's KartInfoID goes in as the first argument, and OwnPaintOverlay
                        ' is the overlay that receives the marker.
                        CreateMarker(SQLReader.GetValue(0), strLaenge, strBreite, strGPSString, Nothing, MarkerArt, Farbe, size,
                True, OwnPaintOverlay, False, ShowLabels, strAttributeMapping, 0L, strTooltip, Transp)

                    End While

                End Using
            End Using

        End Using

        ' The overlay is attached only after the reader is closed, to whichever view bool3D marks
        ' as active, the same choice ResetOwnPOIs makes.
        If bool3D Then
            MySceneView.GraphicsOverlays.Add(OwnPaintOverlay)
        Else
            myMapView.GraphicsOverlays.Add(OwnPaintOverlay)
        End If

        brdAttibutes.Visibility = Visibility.Hidden

    End Sub



    Private Sub btnLayerInfo_Click(sender As Object, e As RoutedEventArgs)
        brdWebBrowser.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' A missing floating window means the map is docked, so the menu item undocks it; otherwise it
    ''' docks it back.
    ''' </summary>
    Private Sub MI_Ausklinken_Click(sender As Object, e As RoutedEventArgs)
        If _floatingWin Is Nothing Then

            UndockMapWithMenu()

        Else
            DockMapWithMenu()
        End If
    End Sub

    Private Sub CloseNotchedWindow()
        'Bei Dem Einklinken muss der User Control aus dem neuen Window wieder zurück ins TabControl,
        'dazu muss verhindert werden, dass das Kindfenster "darauf"freigegeben wird.

        Dim myMetroWindow As MahApps.Metro.Controls.MetroWindow = NotchOutWindow_UCMap
        ' This new control serves only as a temporary holder for the content while it moves out of
        ' the window.
        Dim mymap As New UC_Map
        MI_Ausklinken.Header = "Karte ausklinken"
        MI_Separator.Visibility = Visibility.Visible
        MI_Ausklinken.Visibility = Visibility.Visible
        MI_OpenSettings.Visibility = Visibility.Visible
        MI_Import.Visibility = Visibility.Visible

        mymap.Content = myMetroWindow.Content
        ' The content is detached from the window before it is assigned here, because a WPF
        ' element can have only one logical parent.
        myMetroWindow.Content = Nothing
        Me.Content = Nothing
        Me.Content = mymap.Content
        ' Content is typed Object, so Margin is set late-bound on the returned element.
        Me.Content.margin = New Thickness(0, 5, 0, 0)
        myMetroWindow.Close()

    End Sub

    ''' <summary>
    ''' The layer type follows the file extension, compared in lower case so ".TPK" also works: .tpk
    ''' and .tpkx become a raster tile basemap, .vtpk a vector tile basemap. Any other extension
    ''' still switches to the 2D view but keeps the previous map.
    ''' </summary>
    Public Sub CreateOfflineMap(OfflineMapPath As String, ChangeView As Boolean)

        bool3D = False
        MI_OpenDraw.IsEnabled = True
        MI_OpenDraw.Opacity = 1
        MI_OpenDrawOwnPoi.IsEnabled = True
        MI_OpenDrawOwnPoi.Opacity = 1

        MySceneView.Visibility = Visibility.Hidden
        myMapView.Visibility = Visibility.Visible

        Dim tpkFileinfo As New System.IO.FileInfo(OfflineMapPath)

        If tpkFileinfo.Extension.ToLower = ".tpk" Or tpkFileinfo.Extension.ToLower = ".tpkx" Then
            Dim tileCache As New Esri.ArcGISRuntime.Mapping.TileCache(OfflineMapPath)

            ' Create the corresponding tile layer
            Dim osmLayer As New ArcGISTiledLayer(tileCache)

            ' Display the layer as a basemap in the map
            myMapView.Map = New Map(New Basemap(osmLayer))
        ElseIf tpkFileinfo.Extension.ToLower = ".vtpk" Then
            Dim vtpkCache As New Esri.ArcGISRuntime.Mapping.VectorTileCache(OfflineMapPath)
            Dim osmLayer As New ArcGISVectorTiledLayer(vtpkCache)
            myMapView.Map = New Map(New Basemap(osmLayer))
        End If
    End Sub

    ''' <summary>
    ''' Sets the map and shows the 2D view. When ChangeView is True, the view is centred on the
    ''' client's "UCMap_DefaultRegion" setting, falling back to the Web Mercator centre and scale
    ''' below. Errors are shown in a message box and do not stop the method.
    ''' </summary>
    Public Sub Create2DMap(Map As Esri.ArcGISRuntime.Mapping.Map, ChangeView As Boolean)

        bool3D = False
        MI_OpenDraw.IsEnabled = True
        MI_OpenDraw.Opacity = 1
        MI_OpenDrawOwnPoi.IsEnabled = True
        MI_OpenDrawOwnPoi.Opacity = 1

        myMapView.Map = Map
        MySceneView.Visibility = Visibility.Hidden
        myMapView.Visibility = Visibility.Visible

        Try
            If ChangeView Then
                Using SQLConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5L, True, True, Nothing, -1)
                    Dim Center_X As Double = 1041616.9608558737
                    Dim Center_Y As Double = 6678853.735540668
                    Dim Zoom As Double = 7844585.592301898

                    Try

                        Dim strResult As List(Of String) = cyneren.base.Functions.GetFieldValue("", "", Mod_Funktionen.lngActClientID, "", "", "UCMap_DefaultRegion", "", "False", SQLConnection)

                        If strResult.Count > 0 Then
                            ' Item 7 holds "x|y" and item 5 the scale. For "950000|6000000" with
                            ' "nan", the centre becomes (950000, 6000000) and the default scale is
                            ' kept.
                            Center_X = CDbl(Split(strResult.Item(7), "|")(0))
                            Center_Y = CDbl(Split(strResult.Item(7), "|")(1))
                            If strResult.Item(5).ToLower <> "nan" Then
                                Zoom = CDbl(strResult.Item(5))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    Try
                        Dim defaultVP As New Esri.ArcGISRuntime.Geometry.MapPoint(
                    Center_X,
                    Center_Y,
                    0,
                    Esri.ArcGISRuntime.Geometry.SpatialReferences.WebMercator)
                        Dim currentVP As New Esri.ArcGISRuntime.Mapping.Viewpoint(defaultVP, Zoom)
                        ' The viewpoint change is not awaited, so Create2DMap returns before the
                        ' view has moved.
                        myMapView.SetViewpointAsync(currentVP)

                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End Using
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try



    End Sub

    ''' <summary>
    ''' Each drawing menu item passes its geometry kind to CheckDraw.
    ''' </summary>
    Private Sub MI_DrawPoint_Click(sender As Object, e As RoutedEventArgs)
        CheckDraw("Point")
    End Sub

    Private Sub MI_DrawLine_Click(sender As Object, e As RoutedEventArgs)
        CheckDraw("Line")
    End Sub

    Private Sub MI_DrawPolygon_Click(sender As Object, e As RoutedEventArgs)
        CheckDraw("Polygon")
    End Sub


    ''' <summary>
    ''' Measurement items pass the measuring mode to CheckMeasure.
    ''' </summary>
    Private Sub MI_MeasureLine_Click(sender As Object, e As RoutedEventArgs)
        CheckMeasure("Measure_Line")
    End Sub

    Private Sub MI_MeasureArea_Click(sender As Object, e As RoutedEventArgs)
        CheckMeasure("Measure_Area")
    End Sub


    Private Sub MI_CutterLine_Click(sender As Object, e As RoutedEventArgs)
        Dim myUC_Map As UC_Map = Mod_Funktionen.DicMainPages.Item(Mod_Funktionen.lngActDBObjectID).getUC_Map
        brdAttibutes.Visibility = Visibility.Hidden
        ' The sketch border opened next reads this mode to decide what the sketch does.
        strCreationMode = "Cut_Line"
        ShowBorderSketch(True)

    End Sub

    Private Sub btnClose_SVMeasurement_Click(sender As Object, e As RoutedEventArgs)
        brd_Measurement.Visibility = Visibility.Hidden
        ' Closing the measurement panel also ends any running sketch through the abort handler,
        ' called with no sender or arguments.
        BtnSketch_Abort_Click(Nothing, Nothing)
    End Sub

    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        ' Opening the drop-down reloads the list of own POIs.
        LoadOwnPois()
    End Sub
End Class
