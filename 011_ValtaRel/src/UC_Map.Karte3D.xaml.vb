' Switches the map control into a 3D scene view, gates the sketch panel for drawing and measuring,
' toggles user-defined POI layers, and geocodes typed place names. Create3DMap either builds a
' fresh scene at a stored default region or swaps the basemap while keeping the current camera.
' CheckDraw and CheckMeasure share the sketch-mode path: each sets strCreationMode and then opens
' the sketch border. The POI handler and the search box both end by moving the map view.
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Tasks
Imports System.Windows.Threading
Imports System.Security.Cryptography
Imports Esri.ArcGISRuntime.Tasks.Networks
Imports Esri.ArcGISRuntime.Internal.Geometry.Curve
Imports cyneren.base
Imports DotSpatial.Projections
Imports DotSpatial.Data
Imports ClosedXML.Excel
Imports System.Globalization.CultureInfo
Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Enable 3D"
    ''' <summary>
    ''' Drawing menu entries are greyed out at the start because sketching works on the 2D map view,
    ''' which this method hides when ChangeScene is True.
    ''' </summary>
    Public Async Sub Create3DMap(basemapStyle As BasemapStyle, ChangeScene As Boolean)
        bool3D = True
        Me.MI_OpenDraw.IsEnabled = False
        Me.MI_OpenDraw.Opacity = 0.5
        Me.MI_OpenDrawOwnPoi.IsEnabled = False
        Me.MI_OpenDrawOwnPoi.Opacity = 0.5
        ' The connection is disposed when the Using block ends. Only the ChangeScene branch uses
        ' it, to read the default region.
        Using newCon As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If ChangeScene = True Then
                Me.myMapView.Visibility = Visibility.Hidden
                Me.MySceneView.Visibility = Visibility.Visible

                Dim x As Double = 10.148692354094
                Dim y As Double = 50.5840955731074
                Dim z As Double = 1800000
                Try
                    Dim defaultRegion = Functions.GetFieldValue("", "", lngActClientID, "", "", "UCMap_DefaultRegion", "", "True", newCon)
                    If defaultRegion.Count > 0 Then
                        ' Field 7 is expected as "x|y". For example, "8.5|47.3" gives x = 8.5 and
                        ' y = 47.3. Each part is converted implicitly to Double under the current
                        ' culture. If any step throws, the remaining coordinates keep their
                        ' defaults, while values already assigned stay changed.
                        x = Split(defaultRegion(7), "|")(0)
                        y = Split(defaultRegion(7), "|")(1)
                        z = defaultRegion(5)
                    End If
                Catch ex As Exception

                End Try

                ' Create a new scene with the given basemap.
                Dim myScene As Scene = New Scene(basemapStyle)
                Me.MySceneView.Scene = Nothing
                Me.MySceneView.Scene = myScene
                Dim targetExtent = New MapPoint(x, y, z, SpatialReferences.Wgs84)
                ' Set the scene view viewpoint.
                Dim newVP = New Viewpoint(targetExtent.Extent)
                Await Me.MySceneView.SetViewpointAsync(newVP)

                ' Create an elevation source from a web service.
                Dim elevationSource = New ArcGISTiledElevationSource(New Uri("https://elevation3d.arcgis.com/arcgis/rest/services/WorldElevation3D/Terrain3D/ImageServer"))

                ' Create a surface and add the elevation source to its collection.
                Dim sceneSurface = New Surface()
                sceneSurface.ElevationSources.Add(elevationSource)

                ' Add the surface to the scene.
                Me.MySceneView.Scene.BaseSurface = sceneSurface
            Else
                ' The camera is captured before the scene is replaced, so the user's position
                ' survives a basemap change.
                Dim objCamera As Camera = Me.MySceneView.Camera

                Dim myScene As Scene = New Scene(basemapStyle)
                Me.MySceneView.Scene = myScene
                Me.MySceneView.SetViewpointCamera(objCamera)
                ' Create an elevation source from a web service.
                Dim elevationSource = New ArcGISTiledElevationSource(New Uri("https://elevation3d.arcgis.com/arcgis/rest/services/WorldElevation3D/Terrain3D/ImageServer"))

                ' Create a surface and add the elevation source to its collection.
                Dim sceneSurface = New Surface()
                sceneSurface.ElevationSources.Add(elevationSource)

                ' Add the surface to the scene.
                Me.MySceneView.Scene.BaseSurface = sceneSurface
            End If
        End Using

        Me.MySceneView.Visibility = Visibility.Visible

    End Sub
#End Region

#Region "Check Draw Or Measure"
    Private Async Sub CheckDraw(DrawCategory As String)
        If boolAllowUC_Map = True Then
            ' Modules whose name starts with "Kataster-" bypass the allow-list check.
            If Left(strActModul, 9) <> "Kataster-" Then
                If lstAllowDrawingModuls.Contains(strActModul) = False Then
                    Dim TMessageBox = Await ShowMessageBox(CurrentWindow, "Zeichnen nicht möglich", "Die Zeichnen-Funktionalität ist in diesem Modul nicht freigeschaltet!", "Ok", "", "", "", 0)
                    Exit Sub
                End If
            End If
            ' Drawing passes 2 to CheckGIS and measuring passes 3. The sketch border only opens
            ' when that check returns True.
            If Await CheckGIS(lngActGISVersion, 2) = True Then
                Dim MainPage As UC_Map = DicMainPages.Item(lngActDBObjectID).getUC_Map
                Me.brdAttibutes.Visibility = Visibility.Collapsed
                ' strCreationMode tells the sketch panel which kind of geometry to create.
                Me.strCreationMode = DrawCategory
                ShowBorderSketch(True)
            End If
        End If
    End Sub
    Private Async Sub CheckMeasure(DrawCategory As String)
        If boolAllowUC_Map = True Then
            If Await CheckGIS(lngActGISVersion, 3) = True Then
                Dim MainPage As UC_Map = DicMainPages.Item(lngActDBObjectID).getUC_Map
                Me.brdAttibutes.Visibility = Visibility.Collapsed
                Me.strCreationMode = DrawCategory
                ShowBorderSketch(True)
            End If
        End If
    End Sub
#End Region

#Region "OwnPOI"
    Public Async Sub chkOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        Dim strFehler As String = ""
        Try
            Dim MainPage As UC_Map = DicMainPages.Item(lngActDBObjectID).getUC_Map
            Dim chk As System.Windows.Controls.CheckBox = sender
            ' IsChecked is a nullable Boolean. An indeterminate state (Nothing) makes the
            ' condition false, so it is handled like a checked box.
            If Not chk.IsChecked Then
                ResetOwnPOIs(chk.Tag, chk)
                LoadOwnPois()
                Await MainPage.ZoomToAllOverlayGraphicsAsync(MainPage.myMapView)
            Else
                ' Checked boxes are remembered in lstCheckedOwnPois before LoadOwnPois runs again.
                Me.lstCheckedOwnPois.Add(chk)
                LoadOwnPois()
                ShowOwnPOIs(chk.Tag, boolShowLabelsByOwnPoi)
                Await MainPage.ZoomToAllOverlayGraphicsAsync(MainPage.myMapView)
            End If

        Catch ex As Exception
            ' Only the message is kept here. The dialog is awaited after the Try block, because
            ' Visual Basic does not allow Await inside a Catch.
            strFehler = ex.Message
        End Try
        If Len(strFehler) > 0 Then
            Dim TMessageBox = Await ShowMessageBox(CurrentWindow, "Eigene POIs", "Eigene POIs konnten nicht geladen oder angezeigt werden: " & strFehler, "Ok", "", "", "", 0)
        End If

    End Sub

#End Region

#Region "Suche Location Mit String"
    Private Async Sub UC_SearchLocation_KeyDown(sender As Object, e As KeyEventArgs)
        ' Only the Enter key starts a geocode; other keys are ignored.
        If e.Key.ToString = "Return" Then
            'Ladeanzeige Einschalten
            SetUCMap_Loading(True)
            Try
                Dim aGeocoder As LocatorTask = New LocatorTask(New Uri("https://geocode-api.arcgis.com/arcgis/rest/services/World/GeocodeServer"))
                aGeocoder.ApiKey = "YOUR_ARCGIS_API_KEY"
                ' The search text is read late-bound from the event's original source. A source
                ' without a Text property throws and is swallowed below.
                Dim reslocation = Await aGeocoder.GeocodeAsync(e.OriginalSource.Text)

                ' Only the first candidate is used, with 10000 as padding around its extent. An
                ' empty result list throws and leaves the view unchanged.
                Dim result2 = Await myMapView.SetViewpointGeometryAsync(reslocation(0).Extent, 10000)
                If Not Mod_Funktionen.MainWindow_Global.brdLoadingStart.Visibility = Visibility.Hidden Then
                End If
            Catch
            End Try
            'Ladeanzeige Ausschalten
            SetUCMap_Loading(False)
        End If
    End Sub
#End Region
End Class
