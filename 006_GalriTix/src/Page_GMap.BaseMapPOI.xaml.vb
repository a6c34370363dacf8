' Handles the map page's basemap switching, screenshot export, WMS service toggling and the saving
' and deleting of points of interest, reading from and writing to the SQL tables behind them.
' ChangeBaseMap checks the GIS level, saves the current viewpoint, lets SearchMap and ReadXML
' rebuild the map, restores the view, and then starts TimerLoadMap so TimerTick in the other part
' of the class can hide the loading overlay. The POI handlers identify each selected graphic by
' its first attribute key. They branch on btnDeletePOI.Tag ("TelePOI" or not), run SQL commands on
' the shared conn_SQL, and then remove the affected overlays and reload the data so the map shows
' the database state again.
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Ogc
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.UI
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports cyneren.base.Functions

Partial Public Class Page_GMap
    ''' <summary>
    ''' Exports the current 2D or 3D view to a file named after the optional ID, e.g. ID "17" gives
    ''' "GalriTix_(17)_Y-M-D H_M_S.jpg" with parts not zero-padded; returns without writing anything
    ''' if the save dialog is cancelled.
    ''' </summary>
    Public Async Function TakePhotoFromMap(Optional strIDAllgemein As String = "") As Task(Of Boolean)
        ' Shows the tracking overlay and dims the map before the export so the user sees work in
        ' progress; both are undone on every exit path below.
        Member_MainWindows.TeBloLoadTracking.Text = "Screenshot erstellen..."
        Member_MainWindows.brdLoadTracking.Visibility = Visibility.Visible
        Member_Page_Gmap.myMapView.Opacity = 0.5
        ' Four short message pumps let WPF render the overlay text and the opacity change before
        ' the thread blocks in the wait loop below.
        For i As Integer = 0 To 3
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
        Dim intWaitCount As Integer = 0
        Try
            ' Sleeps until the 2D view reports it is no longer drawing, giving up after 500 polls
            ' of 100 ms (about 50 seconds) so a view that never finishes cannot hang the export
            ' forever.
            Do While Member_Page_Gmap.myMapView.DrawStatus.ToString = "InProgress"
                System.Threading.Thread.Sleep(100)
                intWaitCount += 1
                If intWaitCount > 500 Then
                    Exit Do
                End If
            Loop

            Dim Result As RuntimeImage
            ' The export source follows bool3D, so a scene export is taken in 3D mode even though
            ' the wait above polled the 2D view.
            If bool3D Then
                Result = Await Member_Page_Gmap.MySceneView.ExportImageAsync
            Else
                Result = Await Member_Page_Gmap.myMapView.ExportImageAsync
            End If
            Dim imgExport As System.Windows.Media.ImageSource = Await Result.ToImageSourceAsync
            ' The cast assumes ToImageSourceAsync hands back a WriteableBitmap; any other type
            ' throws and ends in the catch below.
            Dim wBmp As System.Windows.Media.Imaging.WriteableBitmap = CType(imgExport, System.Windows.Media.Imaging.WriteableBitmap)


            Dim filename As String
            If Len(strIDAllgemein) > 0 Then
                filename = "GalriTix_(" & strIDAllgemein & ")_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
            Else
                filename = "GalriTix_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
            End If
            ' Auto-screenshot mode skips the dialog and always writes to strScreenshotSavePath, so
            ' the generated file name is used only as the dialog's suggestion.
            If Not boolAutoGenerateScreenshot Then
                Dim form As New System.Windows.Forms.SaveFileDialog()
                form.Filter = "Bilddatei (*.jpg)|*.jpg"
                form.FileName = filename

                ' Cancel restores overlay and opacity itself because Exit Function skips the reset
                ' at the end of the method.
                If form.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                    Member_MainWindows.brdLoadTracking.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Opacity = 1

                    Exit Function
                End If
                filename = form.FileName
            Else
                filename = strScreenshotSavePath
            End If

            ' The bitmap is written first and ShrinkPic then works on the same path with 95, so
            ' both calls must receive the final file name.
            CreateThumbnail(filename, wBmp)

            ShrinkPic(filename, 95)

        Catch ex As Exception
            ' Any failure in waiting, exporting or writing is shown as a message box, and
            ' execution still falls through to the reset below.
            MessageBox.Show(ex.ToString, "Error")
        End Try

        Member_MainWindows.brdLoadTracking.Visibility = Visibility.Collapsed
        Member_Page_Gmap.myMapView.Opacity = 1
    End Function

    ''' <summary>
    ''' Replaces the basemap by name while keeping the user's place: it saves the 2D and 3D
    ''' viewpoints, lets SearchMap load the new map, waits for the POI timer to finish, restores the
    ''' view and starts the load-status timer.
    ''' </summary>
    Public Async Sub ChangeBaseMap(MapName As String)
        ' boolAbortMsgBox is a one-shot suppressor: when set, exactly one call is swallowed and
        ' the flag is cleared for the next.
        If boolAbortMsgBox = True Then
            boolAbortMsgBox = False
            Exit Sub
        End If

        ' Level 2 from CheckGIS is required for any basemap change; names starting with "3d_" must
        ' also pass level 3, and package files (.vtpk, .tpk) repeat the level 2 check.
        If Await CheckGIS(lngActGISVersion, 2) = True Then
            If Strings.Left(MapName.ToLower, 3) = "3d_" Then
                If Await CheckGIS(lngActGISVersion, 3) = True Then
                Else
                    Exit Sub
                End If
            End If
            'Hier mus unterschieden werden, ob es sich um eine Package-Version handelt oder nicht
            If Strings.Right(MapName.ToLower, 5) = ".vtpk" Or Strings.Right(MapName.ToLower, 4) = ".tpk" Then
                If Await CheckGIS(lngActGISVersion, 2) = True Then
                Else
                    Exit Sub
                End If
            End If
        Else
            Exit Sub
        End If

        ' Display a blocker screen
        brdLoadingMap.Visibility = Visibility.Visible
        ' Pumps messages so brdLoadingMap is drawn before the blocking work that follows.
        For i As Integer = 0 To 3
            System.Threading.Thread.Sleep(5)
            System.Windows.Forms.Application.DoEvents()
        Next


        If InStr(MapName.ToLower, "\Maps\") > 0 Then
            strActBasemap = MapName.ToLower
        Else
            ' Removes the "online_" marker from the lowercased name, e.g. "Online_Topo" becomes
            ' "topo", before it is stored as strActBasemap.
            strActBasemap = Replace(MapName.ToLower, "online_", "")
        End If

        ' bool3D is copied before SearchMap runs because the restore step below must know whether
        ' the view was 3D before the switch.
        Dim tmp3D As Boolean = bool3D
        ' The 2D centre and scale are read before the map is replaced, since the new map starts at
        ' its own viewpoint.
        Dim doubScale As Double = myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetScale
        Dim PointCenter As Geometry = myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetGeometry


        Dim doubScale3D As Double
        Dim PointCenter3D As Geometry = Nothing
        ' The scene view may have no viewpoint yet; then PointCenter3D stays Nothing and
        ' doubScale3D stays 0.
        If Not IsNothing(MySceneView.GetCurrentViewpoint(ViewpointType.CenterAndScale)) Then
            doubScale3D = MySceneView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetScale
            PointCenter3D = MySceneView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetGeometry
        End If

        SearchMap(strActBasemap)

        ' Waits until TimerLoadPOIs is Nothing: the inner loop pumps messages while the timer is
        ' enabled, and the outer loop keeps pumping while a disabled timer still exists.
        ' Exceptions from the timer disappearing mid-check are ignored.
        While Not IsNothing(TimerLoadPOIs)
            Try
                If Not IsNothing(TimerLoadPOIs) Then
                    Do While TimerLoadPOIs.IsEnabled
                        System.Threading.Thread.Sleep(10)
                        System.Windows.Forms.Application.DoEvents()

                        ' Other code can clear TimerLoadPOIs during DoEvents, so the reference is
                        ' rechecked inside the loop.
                        If IsNothing(TimerLoadPOIs) Then
                            Exit Do
                        End If
                    Loop
                End If
            Catch
            End Try

            System.Windows.Forms.Application.DoEvents()
        End While

        ' OpenStreetMap, or a view that was 3D before, gets the 2D viewpoint restored directly,
        ' using the saved 3D centre and scale when the old view was 3D.
        If strActBasemap.ToLower = "openstreetmap" Or tmp3D = True Then
            If tmp3D Then
                myMapView.SetViewpoint(New Viewpoint(DirectCast(PointCenter3D, MapPoint), doubScale3D))
            Else
                myMapView.SetViewpoint(New Viewpoint(DirectCast(PointCenter, MapPoint), doubScale))
            End If
        Else
            If bool3D Then
                Dim dbl_Counter As Long = 0
                ' When the new view is 3D, waits up to 100 polls of 50 ms (about 5 seconds) for
                ' the scene to finish drawing before moving its camera.
                Do While Member_Page_Gmap.MySceneView.DrawStatus = DrawStatus.InProgress
                    dbl_Counter += 1

                    System.Threading.Thread.Sleep(50)
                    If dbl_Counter > 100 Then Exit Do
                Loop

                ' Coming from 2D, the camera looks straight down (heading, pitch and roll 0) at
                ' the old centre from a distance of a third of the old scale, e.g. scale 30000
                ' gives 10000, and flies there over 400 ms.
                If tmp3D = False Then
                    Dim span As TimeSpan = New TimeSpan(0, 0, 0, 0, 400)

                    ' Set the rotation angle of the camera
                    Dim cameraTarget As Camera = New Camera(PointCenter, doubScale / 3, 0, 0, 0)
                    Member_Page_Gmap.MySceneView.SetViewpointCameraAsync(cameraTarget, span)
                End If
            Else
                myMapView.SetViewpoint(New Viewpoint(DirectCast(PointCenter, MapPoint), doubScale))
            End If
        End If

        ' ReadXML(True) runs after the viewpoint is restored and before the load timer starts.
        ReadXML(True)


        ' A fresh DispatcherTimer is created on each call and wired to TimerTick, which hides
        ' brdLoadingMap once the map reports Loaded.
        TimerLoadMap = New System.Windows.Threading.DispatcherTimer
        TimerLoadMap.IsEnabled = True

        AddHandler TimerLoadMap.Tick, AddressOf TimerTick
    End Sub


    ''' <summary>
    ''' Opens the WMS editing page only when CheckGIS grants level 3, and closes both menus so they
    ''' do not stay open over the lock screen.
    ''' </summary>
    Private Async Sub btnEditWMS_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = True Then
            ' WMSSender keeps the clicked button, whose Tag carries the same
            ' "name|url|user|password|identity" string as its checkbox, for use by the WMS page.
            WMSSender = sender
            Member_MainWindows.MI_WMS.IsSubmenuOpen = False
            Member_MainWindows.MI_Grundkarten.IsSubmenuOpen = False
            SwitchLockScreen("WMS", "/GalriTix;component/Page_WMS.xaml", True)
        End If
    End Sub
    ''' <summary>
    ''' Adds or removes a WMS service's layers when its checkbox is toggled; the Tag built in
    ''' LoadMap holds name, URL, user, password and identity separated by "|", so field 1 is the URL
    ''' and fields 2 and 3 are the credentials.
    ''' </summary>
    Private Async Sub CBChecked(sender As Object, e As RoutedEventArgs)
        Dim myService As WmsService

        If DirectCast(sender, CheckBox).IsChecked Then
            Dim MyUri As Uri
            Try
                ' A malformed URL reports the error and returns without adding layers, and the
                ' checkbox stays checked.
                MyUri = New Uri(Split(sender.tag, "|")(1))
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try

            ' A credential is registered with the runtime's AuthenticationManager for this URI
            ' only when both user name and password are non-empty; otherwise the service is
            ' requested without one.
            If Len(Split(sender.tag, "|")(2)) > 0 And Len(Split(sender.tag, "|")(3)) > 0 Then
                Dim authManager As Esri.ArcGISRuntime.Security.AuthenticationManager = Esri.ArcGISRuntime.Security.AuthenticationManager.Current
                Dim credential As New ArcGISNetworkCredential
                credential.ServiceUri = MyUri

                credential.Credentials = New NetworkCredential(
                    Split(sender.tag, "|")(2),
                    Split(sender.tag, "|")(3))

                authManager.AddCredential(credential)
            End If

            myService = New WmsService(MyUri)
            Try
                ' LoadAsync fetches the service's capabilities; if that fails no layers are added.
                Await (myService.LoadAsync())
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try

            Dim mySer As WmsServiceInfo = myService.ServiceInfo
            ' Each top-level layer entry becomes one WmsLayer built from its child layer list and
            ' goes into the scene or map that is currently active.
            For Each layerInfo As WmsLayerInfo In mySer.LayerInfos
                Dim myLayer As WmsLayer = New WmsLayer(layerInfo.LayerInfos)


                If bool3D Then
                    Member_Page_Gmap.MySceneView.Scene.OperationalLayers.Add(myLayer)
                Else
                    Member_Page_Gmap.myMapView.Map.OperationalLayers.Add(myLayer)
                End If
            Next
        Else
            ' Deaktiviert
            If bool3D Then
                ' On uncheck, every operational layer tested must be a WmsLayer, or the DirectCast
                ' throws. A layer matches when its source URI equals the Tag URL.
                For i As Integer = 0 To MySceneView.Scene.OperationalLayers.Count - 1
                    If DirectCast(MySceneView.Scene.OperationalLayers(i), WmsLayer).Source.AbsoluteUri = Split(sender.tag, "|")(1) Then
                        ' Exit For right after the removal keeps the index loop from reading past
                        ' the shortened collection.
                        MySceneView.Scene.OperationalLayers.Remove(MySceneView.Scene.OperationalLayers(i))
                        Exit For
                    End If
                Next
            Else
                For i As Integer = 0 To myMapView.Map.OperationalLayers.Count - 1
                    If DirectCast(myMapView.Map.OperationalLayers(i), WmsLayer).Source.AbsoluteUri = Split(sender.tag, "|")(1) Then
                        myMapView.Map.OperationalLayers.Remove(myMapView.Map.OperationalLayers(i))
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected POIs after a Yes/No dialog whose focus starts on "Nein". Any result
    ''' other than Negative proceeds.
    ''' </summary>
    Private Async Sub btnDeletePOI_Click(sender As Object, e As RoutedEventArgs)

        Dim strSelect As String
        Dim Dialogsettings As New MetroDialogSettings With {
            .AffirmativeButtonText = "Ja",
            .NegativeButtonText = "Nein",
            .DefaultButtonFocus = MessageDialogResult.Negative,
            .AnimateHide = False,
            .AnimateShow = False
        }

        Dim Result = Await DialogManager.ShowMessageAsync(System.Windows.Application.Current.MainWindow, "Objekte löschen", "Möchten Sie die selektierten Objekte wirklich löschen?", MessageDialogStyle.AffirmativeAndNegative, Dialogsettings)

        If Result <> MessageDialogResult.Negative Then
            boolEditPOI = False
            ' Collects the overlays that held selected graphics; an overlay is added once per
            ' selected graphic, so it can appear more than once.
            Dim List_TemoGrapichOverLayCreateAbschnitt As New List(Of GraphicsOverlay)
            Dim selectedID As Long = 0
            Dim selectedTYpe As String = ""
            For Each overlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                For i As Integer = 0 To overlay.SelectedGraphics.Count - 1
                    Dim selectedGraphic As Graphic = overlay.SelectedGraphics.ElementAtOrDefault(i)
                    ' The POI's database ID is the first attribute key of the graphic, converted
                    ' with CLng, so it must be numeric text.
                    selectedID = CLng(selectedGraphic.Attributes.Keys.ElementAtOrDefault(0))

                    List_TemoGrapichOverLayCreateAbschnitt.Add(overlay)

                    ' In TelePOI mode the same ID removes rows from three tables: map infos by
                    ' ForeignKey, the TelePOI by TelePOIID, and the section by SchnittID.
                    If sender.tag = "TelePOI" Then
                        selectedTYpe = Member_Page_Gmap.UC_Title.Content.children(0).Text
                        strSelect = "DELETE FROM tblGISKarteninfos
                    WHERE ForeignKey = " & selectedID & ""
                        Dim comDelete As New SqlCommand(strSelect, conn_SQL)
                        comDelete.ExecuteNonQuery()

                        strSelect = "DELETE FROM tblTelePOI
                    WHERE TelePOIID = " & selectedID & ""
                        Dim comDelete1 As New SqlCommand(strSelect, conn_SQL)
                        comDelete1.ExecuteNonQuery()

                        strSelect = "DELETE FROM [tbl NK Abschnitte]
                    WHERE SchnittID = " & selectedID & ""
                        Dim comDelete2 As New SqlCommand(strSelect, conn_SQL)
                        comDelete2.ExecuteNonQuery()

                        ' The checked-list update depends on the title text box: if that title is
                        ' not in lstCheckedKarteninfos, "TelePOI" is removed and the start
                        ' parameters are refilled; otherwise only that title is removed.
                        If Not lstCheckedKarteninfos.Contains(selectedTYpe) Then
                            lstCheckedKarteninfos.Remove("TelePOI")
                            Thread_FillStartParameter()
                        Else
                            lstCheckedKarteninfos.Remove(selectedTYpe)
                        End If
                    Else
                        ' For ordinary POIs the type is the second "|" field of the graphic's
                        ' first attribute value, and the row is deleted by KartInfoID.
                        selectedTYpe = Split(selectedGraphic.Attributes.Values(0), "|")(1)

                        strSelect = "DELETE FROM tblGISKarteninfos
                    WHERE KartInfoID = " & selectedID & ""
                        Dim comDelete1 As New SqlCommand(strSelect, conn_SQL)
                        comDelete1.ExecuteNonQuery()

                        lstCheckedKarteninfos.Remove(selectedTYpe)
                    End If
                Next

            Next

            For Each overlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If overlay.SelectedGraphics.Count > 0 Then
                    ' Only the first selected graphic in each overlay is deselected here.
                    overlay.SelectedGraphics.FirstOrDefault.IsSelected = False
                End If
            Next


            ' Removing the overlays and then calling LoadKarteninfos redraws the map from the
            ' database, so deleted POIs do not stay visible.
            For i = 0 To List_TemoGrapichOverLayCreateAbschnitt.Count - 1
                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(List_TemoGrapichOverLayCreateAbschnitt(i))
            Next
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
            ActSelectedID = 0
            LoadKarteninfos()
            ShowEditPanel(False, False, True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Saves a POI. It inserts a new row when the panel label reads "Speichern"; otherwise it
    ''' updates every selected POI, and in TelePOI mode also its section, class, buffer and type.
    ''' Title and tip text must both be filled in, or only a dialog is shown.
    ''' </summary>
    Private Async Sub btnSavePOI_Click(sender As Object, e As RoutedEventArgs)

        If Len(UC_Title.Content.children(0).Text) > 0 And Len(UC_TipText.Content.children(0).Text) > 0 Then
            Dim strSelect As String
            Dim MarkerInfos As String = UC_Beschreibung.Content.children(0).Text
            Dim strActcolor As String = brdColor.Background.ToString

            ' htDistance is never changed, so inserted POIs always get ForeignKey 0.
            Dim htDistance As Long = 0
            Dim ptX As Double = 0
            Dim ptY As Double = 0
            Dim lngMarkerSize As Long = SliderStroke.Value
            Dim strTipText As String = UC_TipText.Content.children(0).Text
            Dim lngMarkerArt As Long = 0
            Dim strGPSStringRetro As String = UC_Title.Content.children(0).Text
            Dim strModuleString As String = "Eigene POIs"
            Dim strGPSStringPointsMultipolygon As String = ""

            Dim doubOpacity As Long = SliderOpacity.Value
            Dim strClass2 As String = ""

            Dim boolCopyAll As Boolean = RB_SaveAllObjects.IsChecked

            ' A description of exactly "00:00:00" is treated as empty.
            If MarkerInfos = "00:00:00" Then MarkerInfos = ""

            ' The State column takes "private" or "own" from the radio buttons, and "public" when
            ' neither is checked.
            If RB_private.IsChecked Then
                strClass2 = "private"
            ElseIf RB_own.IsChecked Then
                strClass2 = "own"
            Else
                strClass2 = "public"
            End If

            If Not IsNothing(myMapView.SketchEditor.Geometry) Then
                Select Case byte_AddMarkerArt
                    Case 1
                        lngMarkerArt = byte_AddMarkerArt

                        ' A single point is projected to WGS84 and stored as latitude and
                        ' longitude; a multipoint is stored instead as "x,y " pairs in GPSString.
                        If myMapView.SketchEditor.Geometry.GetType().Name = "MapPoint" Then
                            Dim ptWgs84 As MapPoint = GeometryEngine.Project(myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84)
                            ptY = ptWgs84.Y
                            ptX = ptWgs84.X
                        Else
                            For i = 0 To DirectCast(myMapView.SketchEditor.Geometry, Multipoint).Points.Count - 1
                                Dim ptWgs84 As MapPoint = GeometryEngine.Project(DirectCast(GeometryEngine.Project(myMapView.SketchEditor.Geometry, SpatialReferences.Wgs84), Multipoint).Points(i), SpatialReferences.Wgs84)
                                ' Commas are replaced with dots because the numbers are formatted
                                ' with the current culture, e.g. 8,5 and 47,3 become "8.5,47.3 ".
                                strGPSStringPointsMultipolygon += Replace(ptWgs84.X, ",", ".") & "," & Replace(ptWgs84.Y, ",", ".") & " "
                            Next
                        End If
                    Case 2, 3
                        lngMarkerArt = byte_AddMarkerArt

                        ' Lines and polygons (MarkerArt 2 and 3) store only the vertices of the
                        ' first part, each projected to WGS84.
                        For i = 0 To DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).PointCount - 1
                            Dim ptWgs84 As MapPoint = GeometryEngine.Project(DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points(i), SpatialReferences.Wgs84)
                            strGPSStringPointsMultipolygon += Replace(ptWgs84.X, ",", ".") & "," & Replace(ptWgs84.Y, ",", ".") & " "
                        Next

                End Select

            End If

            Dim list_TemoGrapichOverLayCreateAbschnitt As New List(Of GraphicsOverlay)

            ' The edit panel's label decides the mode: "Speichern" inserts, any other label
            ' updates the selected graphics.
            If Member_Page_Gmap.TeBlo_Bezeichnung.Text = "Speichern" Then
                strSelect = "INSERT INTO tblGISKarteninfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, Laengengrad, MarkerArt, Title, Modul, opacity, [User], [Timestamp], [State] )
                SELECT  @MarkerInfos, '" & strActcolor & "', '" & strGPSStringPointsMultipolygon & "', " & htDistance & ", " & lngActClientID & ", " & Replace(ptY, ",", ".") & ", " & lngMarkerSize & ", @TipText, " & Replace(ptX, ",", ".") & ", " & lngMarkerArt & ", @Title, '" & strModuleString & "', " & doubOpacity & ", @User, '" & FormatDateToSQLDateTime(Now) & "', '" & strClass2 & "'"

                Dim comBasic As New SqlClient.SqlCommand(strSelect, conn_SQL)
                comBasic.Parameters.AddWithValue("@MarkerInfos", MarkerInfos & "")
                comBasic.Parameters.AddWithValue("@TipText", strTipText & "")
                comBasic.Parameters.AddWithValue("@Title", strGPSStringRetro & "")
                comBasic.Parameters.AddWithValue("@User", System.Environment.UserName & "")
                comBasic.ExecuteNonQuery()
            Else
                Dim datareader As SqlClient.SqlDataReader = Nothing
                Dim strBeschreibung As String = ""
                Dim lngGIsID As Long = 0
                Dim selectedID As Long = 0

                ' RemoveTelePOIArea runs once before the loop, only in TelePOI mode.
                If btnDeletePOI.Tag = "TelePOI" Then
                    RemoveTelePOIArea()
                End If

                For Each overlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    For i As Integer = 0 To overlay.SelectedGraphics.Count - 1
                        ' The selected graphic's first attribute key is the ID; in TelePOI mode it
                        ' is matched against ForeignKey, otherwise against KartInfoID.
                        selectedID = CLng(overlay.SelectedGraphics.ElementAtOrDefault(i).Attributes.Keys.ElementAtOrDefault(0))

                        If btnDeletePOI.Tag = "TelePOI" Then
                            strSelect = "SELECT MarkerInfos, TipText, Title, opacity
                            FROM tblGISKarteninfos WHERE (ForeignKey = " & selectedID & ")"
                        Else
                            strSelect = "SELECT MarkerInfos, TipText, Title, opacity
                            FROM tblGISKarteninfos WHERE (KartInfoID = " & selectedID & ")"
                        End If
                        Dim comselect99 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                        datareader = comselect99.ExecuteReader()

                        If datareader.HasRows = True Then
                            ' Column 2 (Title) becomes the old title and column 3 (opacity) is
                            ' kept for comparison; with several rows the last one read wins.
                            While datareader.Read()
                                strBeschreibung = datareader.GetValue(2)
                                lngGIsID = datareader.GetValue(3)
                            End While
                        End If

                        datareader.Close()

                        If btnDeletePOI.Tag = "TelePOI" Then
                            Dim strClass1neu As String = Member_Page_Gmap.txtKlasse.Text
                            Dim strClass2neu As String = Member_Page_Gmap.txtZwischen.Text
                            Dim strClass3neu As String = Member_Page_Gmap.txtNKAbschnitt.Text
                            ' Builds the section label from class, intermediate text and section,
                            ' e.g. "A", "B", "C" gives "A B  C" with two spaces before the third
                            ' part.
                            Dim strAbschnittteil As String = strClass1neu & " " & strClass2neu & "  " & strClass3neu

                            Dim lngKundeNeu As Long = Member_Page_Gmap.cboKunde.SelectedValue
                            Dim lngReferenzOrt As Long = Member_Page_Gmap.cboReferenzort.SelectedValue

                            Dim doHeight As String = Member_Page_Gmap.txtPufferMeter.Text
                            Dim strPoiTypID As String = Member_Page_Gmap.txtPoiTypID.Text

                            strGPSStringRetro = strAbschnittteil
                            ' A stored title starting with "TelePOI" is kept; otherwise the new
                            ' section label becomes the title.
                            If Left(strBeschreibung, 7) = "TelePOI" Then
                                strGPSStringRetro = strBeschreibung
                            End If

                            ' The required-field check runs inside the loop, so graphics handled
                            ' in earlier passes are already saved when it exits.
                            If Len(Member_Page_Gmap.txtKlasse.Text & "") = 0 Or Len(Member_Page_Gmap.txtZwischen.Text & "") = 0 Or Len(Member_Page_Gmap.txtNKAbschnitt.Text & "") = 0 Or Len(Member_Page_Gmap.txtPufferMeter.Text & "") = 0 Then
                                MsgBox("Bitte füllen Sie alle Pflichtfelder aus!")
                                Exit Sub
                            End If

                            strSelect = "SELECT * FROM Klasse"
                            strSelect = strSelect & " WHERE [Klasse]= @Klasse"

                            Dim comselect5 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                            comselect5.Parameters.AddWithValue("@Klasse", strClass1neu & "")
                            datareader = comselect5.ExecuteReader()

                            ' A class that does not exist yet is inserted, with the same text as
                            ' Kunde, sort order 0 and the current year.
                            If datareader.HasRows = False Then
                                strSelect = "INSERT INTO Klasse ( Klasse, " &
                            "Kunde, Sortierung, ClientID, Year)
                                SELECT @Klasse, " &
                            "@Klasse, " &
                            "0, " & lngActClientID & ", " &
                            "" & Now.Year & ""


                                Dim comclass As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                comclass.Parameters.AddWithValue("@Klasse", strClass1neu & "")
                                comclass.ExecuteNonQuery()
                            End If
                            datareader.Close()

                            ' Errors from the section update are swallowed, so the POI updates
                            ' below still run.
                            Try
                                strSelect = "UPDATE [tbl NK Abschnitte]
                                SET Klasse = @Klasse, Straße = @Klasse, Zwischen = @Zwischen, [NK-Abschnitt] = @NKAbschnitt, Abschnitt = @Abschnitt, Kunde = " & lngKundeNeu & ", RefNKAbschnID = " & lngReferenzOrt & "
                                WHERE (SchnittID = " & selectedID & ") AND (ClientID = " & lngActClientID & ")"
                                Dim comNewTelePOI11 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                comNewTelePOI11.Parameters.AddWithValue("@Klasse", strClass1neu & "")
                                comNewTelePOI11.Parameters.AddWithValue("@Zwischen", strClass2neu & "")
                                comNewTelePOI11.Parameters.AddWithValue("@NKAbschnitt", strClass3neu & "")
                                comNewTelePOI11.Parameters.AddWithValue("@Abschnitt", strAbschnittteil & "")
                                comNewTelePOI11.ExecuteNonQuery()
                            Catch
                            End Try


                            ' The buffer is applied only when the text is numeric. PufferMeter
                            ' must be written first because the second statement reads that column
                            ' to rebuild POIGeographyArea with tolerance 0.5 as an absolute value.
                            If Len(doHeight & "") > 0 Then
                                If IsNumeric(doHeight) Then
                                    strSelect = "UPDATE tblTelePOI
                                    SET PufferMeter = " & doHeight & "
                                    WHERE (TelePOIID = " & selectedID & ")"
                                    Dim comNewTelePOI1 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                    comNewTelePOI1.ExecuteNonQuery()


                                    strSelect = "UPDATE tblTelePOI"
                                    strSelect = strSelect & " SET POIGeographyArea = POIGeography.BufferWithTolerance(PufferMeter, 0.5,0)"
                                    strSelect = strSelect & " FROM tblTelePOI"
                                    strSelect = strSelect & " WHERE tblTelePOI.TelePOIID = " & selectedID & ""
                                    Dim comNewTelePOI14 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                    comNewTelePOI14.ExecuteNonQuery()


                                End If
                            End If

                            If Len(strPoiTypID & "") > 0 Then
                                If IsNumeric(strPoiTypID) Then
                                    strSelect = "UPDATE tblTelePOI
                                    SET POITypID = " & strPoiTypID & "
                                    WHERE (TelePOIID = " & selectedID & ")"
                                    Dim comNewTelePOI12 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                    comNewTelePOI12.ExecuteNonQuery()
                                End If
                            End If

                        End If
                        ' The old title leaves the checked list here, and the new title is added
                        ' after the loop so the edited POI stays shown.
                        lstCheckedKarteninfos.Remove(strBeschreibung)

                        list_TemoGrapichOverLayCreateAbschnitt.Add(overlay)

                        ' With "save all objects" selected, every row of this client with the same
                        ' old title gets the new style, text and opacity.
                        If boolCopyAll Then
                            strSelect = "UPDATE tblGISKarteninfos
                            SET Markerinfos = @MarkerInfos, MarkerColor = '" & strActcolor & "', MarkerSize = " & lngMarkerSize & ", TipText = @TipText, Title = @Title, [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now) & "', [State] = '" & strClass2 & "', opacity = " & doubOpacity & "
                            WHERE tblGISKarteninfos.Title = @OldTitle AND ClientID = " & lngActClientID & ""
                        Else
                            ' A changed opacity is applied to all rows that share the old title;
                            ' the remaining fields go only to the row of the selected graphic.
                            If lngGIsID <> doubOpacity Then
                                strSelect = "UPDATE tblGISKarteninfos
                                SET opacity = " & doubOpacity & "
                                WHERE tblGISKarteninfos.Title = @OldTitle AND tblGisKartenInfos.ClientID = " & lngActClientID & ""

                                Dim comsavetp As New SqlClient.SqlCommand(strSelect, conn_SQL)
                                comsavetp.Parameters.AddWithValue("@OldTitle", strBeschreibung & "")
                                comsavetp.ExecuteNonQuery()
                            End If

                            If btnDeletePOI.Tag = "TelePOI" Then
                                strSelect = "UPDATE tblGISKarteninfos
                                SET Markerinfos = @MarkerInfos, MarkerColor = '" & strActcolor & "', MarkerSize = " & lngMarkerSize & ", TipText = @TipText, Title = @Title, [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now) & "', [State] = '" & strClass2 & "'
                                WHERE tblGISKarteninfos.ForeignKey = " & selectedID & ""
                            Else
                                strSelect = "UPDATE tblGISKarteninfos
                                SET Markerinfos = @MarkerInfos, MarkerColor = '" & strActcolor & "', MarkerSize = " & lngMarkerSize & ", TipText = @TipText, Title = @Title, [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now) & "', [State] = '" & strClass2 & "'
                                WHERE tblGISKarteninfos.KartInfoID = " & selectedID & ""
                            End If
                        End If
                        ' All parameters are added every time even if the chosen statement does
                        ' not use some of them, so one command works for every branch.
                        Dim comsavetp1 As New SqlClient.SqlCommand(strSelect, conn_SQL)
                        comsavetp1.Parameters.AddWithValue("@MarkerInfos", MarkerInfos & "")
                        comsavetp1.Parameters.AddWithValue("@TipText", strTipText & "")
                        comsavetp1.Parameters.AddWithValue("@Title", strGPSStringRetro & "")
                        comsavetp1.Parameters.AddWithValue("@User", System.Environment.UserName & "")
                        comsavetp1.Parameters.AddWithValue("@OldTitle", strBeschreibung & "")
                        comsavetp1.ExecuteNonQuery()
                    Next
                Next

            End If

            For i = 0 To list_TemoGrapichOverLayCreateAbschnitt.Count - 1
                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(list_TemoGrapichOverLayCreateAbschnitt(i))
            Next

            ' Tables are cleared before reloading so the new rows replace the cached ones rather
            ' than adding to them.
            If btnDeletePOI.Tag = "TelePOI" Then
                DataTable_TelePOI.Clear()
                LoadTelePOI()
            End If

            DataTable_GISKarteninfos.Clear()
            LoadGISKarteninfos()

            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
            lstCheckedKarteninfos.Add(strGPSStringRetro)
            LoadKarteninfos()
            bool_AddPOI = False
            ShowEditPanel(False, False, True, False, False)
        Else
            Dim Dialogsettings As New MetroDialogSettings With {
                    .AffirmativeButtonText = "Ok",
                    .DefaultButtonFocus = MessageDialogResult.Affirmative,
                    .AnimateHide = False,
                    .AnimateShow = False
                }

            Await DialogManager.ShowMessageAsync(System.Windows.Application.Current.MainWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", MessageDialogStyle.Affirmative, Dialogsettings)
        End If
    End Sub
End Class
