' Drives the map page: Page_Loaded registers the page globally and LoadMap builds an OpenStreetMap
' map, fills the offline-map and WMS menus, and switches on WMS services marked active by calling
' CBChecked from the other part of the class. Mouse handlers zoom, pan, rotate and toggle location
' display, POI adding and a flight mode. Measurement, screenshots and colour picking are also
' handled here. Many of them share global flags such as bool_AddPOI, boolDoMeasure and
' boolFlightMode with code elsewhere, and TimerTick closes the loop that ChangeBaseMap starts by
' hiding the loading overlay once the map has loaded.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI

Public Class Page_GMap
    ''' <summary>
    ''' Polled by TimerTick; ChangeBaseMap replaces it with a new timer on each basemap change.
    ''' </summary>
    Private TimerLoadMap As New System.Windows.Threading.DispatcherTimer
    Private ListProvider As New List(Of String)
    ''' <summary>
    ''' One-shot flag: when set, the next ChangeBaseMap call only clears it and returns.
    ''' </summary>
    Private boolAbortMsgBox As Boolean

    ''' <summary>
    ''' Member_Page_Gmap must point to this instance before LoadMap, because methods in the other
    ''' part of the class reach the views through it.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        Member_Page_Gmap = Me

        ' The license is set before LoadMap creates the first map.
        ArcGISRuntimeEnvironment.SetLicense("ARCGIS_RUNTIME_LICENSE_KEY")
        LoadMap()
    End Sub
    Private Sub BrdRotate_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)

        ' Rotation steps through 0, 270, 180 and 90 and back to 0; any other angle, e.g. 45 after
        ' a gesture, matches no case and nothing happens.
        Select Case myMapView.MapRotation
            Case 0
                myMapView.SetViewpointRotationAsync(270)
            Case 270
                myMapView.SetViewpointRotationAsync(180)
            Case 180
                myMapView.SetViewpointRotationAsync(90)
            Case 90
                myMapView.SetViewpointRotationAsync(0)
        End Select
    End Sub
    Public Sub LoadMap()

        ' Nothing is built while the database connection is closed, because the WMS menu is read
        ' from the database.
        If conn_SQL.State.ToString <> "Closed" Then

            Dim Maps As New Esri.ArcGISRuntime.Mapping.Map(Basemap.CreateOpenStreetMap())
            myMapView.Map = Maps

            ' The home view is centred on this point at a scale of about 1:7.8 million.
            Dim Home As New Esri.ArcGISRuntime.Geometry.MapPoint(1041616.96085587, 6678853.73554067)
            myMapView.SetViewpoint(New Viewpoint(Home, 7844585.592301898))
            ScaleLine.MapView = myMapView

            'Lese Offline Karten einlesen
            If Directory.Exists(strActApplicationPath & "Maps") Then
                Member_MainWindows.MI_Offline.Items.Clear()
                ' Each file in the Maps folder becomes a menu entry showing the name without
                ' extension, with the full path in Tag for later basemap selection.
                For Each filename As String In My.Computer.FileSystem.GetFiles(strActApplicationPath & "Maps")
                    Dim tmp As New IO.FileInfo(filename)
                    Dim MI_Subtemp As New MenuItem With {
                        .Header = Replace(tmp.Name, tmp.Extension, ""),
                        .Tag = filename
                    }

                    MI_Subtemp.Template = Member_MainWindows.FindResource("Temp_MenuSubNoIcon")

                    Member_MainWindows.MI_Offline.Items.Add(MI_Subtemp)
                Next
            End If

            Dim lstRemove As New List(Of Object)
            ' Removes every entry except the "Hinzufügen" item, so repeated LoadMap calls do not
            ' duplicate the WMS entries.
            For i = 0 To Member_MainWindows.MI_WMS.Items.Count - 1
                If Member_MainWindows.MI_WMS.Items(i).GetType().Name = "StackPanel" Then
                    lstRemove.Add(Member_MainWindows.MI_WMS.Items(i))
                ElseIf Member_MainWindows.MI_WMS.Items(i).header <> "Hinzufügen" Then
                    lstRemove.Add(Member_MainWindows.MI_WMS.Items(i))
                End If
            Next

            For i = 0 To lstRemove.Count - 1
                Member_MainWindows.MI_WMS.Items.Remove(lstRemove(i))
            Next
            'Lese WMS Dienste
            Dim strSelect As String = "SELECT secondFieldValue, FieldValue, thirdFieldValue, fourthFieldValue, FieldIdentity
        FROM tblFieldValue
        WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server')
        ORDER BY secondFieldValue"

            ' The column order matters: name, URL, user, password and identity become Tag fields 0
            ' to 4, which CBChecked and the edit button read by position.
            Dim comselect As New SqlClient.SqlCommand(strSelect, conn_SQL)
            Using datareader As SqlClient.SqlDataReader = comselect.ExecuteReader()

            If datareader.HasRows = True Then
                While datareader.Read()
                    Dim SP_WMSName As New StackPanel With {
                        .Orientation = Orientation.Horizontal,
                        .HorizontalAlignment = HorizontalAlignment.Left
                    }
                    Dim MI_WMSName As New CheckBox With {
                        .Content = datareader.GetValue(0),
                        .Foreground = cyneren.base.Colors.Default_Black,
                        .Background = Nothing,
                        .Margin = New Thickness(5, 5, 5, 5),
                        .FontSize = 13
                    }
                    MI_WMSName.Tag = datareader.GetValue(0) & "|" & datareader.GetValue(1) & "|" & datareader.GetValue(2) & "|" & datareader.GetValue(3) & "|" & datareader.GetValue(4)
                    AddHandler MI_WMSName.Click, AddressOf CBChecked

                    ' An identity of -1 marks an inactive service; any other value is checked and
                    ' loaded at once through CBChecked.
                    If datareader.GetValue(4) = -1 Then
                        MI_WMSName.IsChecked = False
                    Else
                        MI_WMSName.IsChecked = True
                        CBChecked(MI_WMSName, Nothing)
                    End If

                    SP_WMSName.Children.Add(MI_WMSName)

                    ' The edit button carries the same Tag as its checkbox, so btnEditWMS_Click
                    ' knows which service to edit.
                    Dim Btn_EditWMS As New Button With {
                        .Content = "N",
                        .Tag = MI_WMSName.Tag,
                        .FontSize = 13,
                        .ToolTip = "Bearbeiten",
                        .FontFamily = New FontFamily("Webdings"),
                        .VerticalAlignment = VerticalAlignment.Bottom,
                        .FontWeight = FontWeights.Thin,
                        .Foreground = cyneren.base.Colors.Default_Gray
                    }

                    AddHandler Btn_EditWMS.Click, AddressOf btnEditWMS_Click

                    Dim styleHeader As Style = CType(Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header"), Style)
                    Btn_EditWMS.Style = styleHeader

                    SP_WMSName.Children.Add(Btn_EditWMS)
                    Member_MainWindows.MI_WMS.Items.Add(SP_WMSName)
                End While
            End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' One handler for all zoom and pan borders, chosen by the sender's Tag.
    ''' </summary>
    Private Sub BrdPlus_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles brdMinus.MouseDown, brdTop.MouseDown, brdLeft.MouseDown, brdRight.MouseDown, brdBottom.MouseDown

        Dim doubScale As Double = myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetScale
        Dim ptCenter As MapPoint = myMapView.GetCurrentViewpoint(ViewpointType.CenterAndScale).TargetGeometry

        Dim ViewAngle As Double = doubScale

        Select Case sender.tag
            Case "+"
                Dim NewScale As Double
                ' Zooming changes the scale by 30 percent, e.g. 10000 becomes 7000 for "+" and
                ' 13000 for "-".
                NewScale = doubScale - (((ViewAngle / 100) * 30))

                myMapView.SetViewpointScaleAsync(NewScale)
            Case "-"
                Dim NewScale As Double
                NewScale = doubScale + (((ViewAngle / 100) * 30))

                myMapView.SetViewpointScaleAsync(NewScale)
            Case "Left"
                Dim addCenter As Double
                ' Panning moves the centre by a tenth of the scale in map units, e.g. 1000 units
                ' at scale 10000, so steps grow as the view zooms out.
                addCenter = doubScale / 10

                Dim TimesCenter As MapPoint = New MapPoint(ptCenter.X - addCenter, ptCenter.Y)
                myMapView.SetViewpointCenterAsync(TimesCenter)
            Case "Right"
                Dim addCenter As Double
                addCenter = doubScale / 10

                Dim TimesCenter As MapPoint = New MapPoint(ptCenter.X + addCenter, ptCenter.Y)
                myMapView.SetViewpointCenterAsync(TimesCenter)

            Case "Top"
                Dim addCenter As Double
                addCenter = doubScale / 10

                Dim TimesCenter As MapPoint = New MapPoint(ptCenter.X, ptCenter.Y + addCenter)
                myMapView.SetViewpointCenterAsync(TimesCenter)
            Case "Bottom"
                Dim addCenter As Double
                addCenter = doubScale / 10

                Dim TimesCenter As MapPoint = New MapPoint(ptCenter.X, ptCenter.Y - addCenter)
                myMapView.SetViewpointCenterAsync(TimesCenter)
        End Select
    End Sub

    Private Sub BrdLocation_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)


        ' The Tag holds the on/off state; the border's background and icon are swapped to match
        ' it.
        If sender.tag = "on" Then
            sender.tag = "off"
            myMapView.LocationDisplay.AutoPanMode = LocationDisplayAutoPanMode.Off
            myMapView.LocationDisplay.ShowLocation = False
            myMapView.LocationDisplay.IsEnabled = False

            sender.background = brdLeft.Background
            Dim Img_Location As New Image
            Img_Location.Source = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/navi (1).png"))
            Img_Location.Margin = New Thickness(9)

            sender.child = Img_Location
        Else
            sender.tag = "on"

            ' AutoPanMode stays Off when turned on, so the location is shown without moving the
            ' map.
            myMapView.LocationDisplay.AutoPanMode = LocationDisplayAutoPanMode.Off
            myMapView.LocationDisplay.ShowLocation = True
            myMapView.LocationDisplay.IsEnabled = True

            sender.background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 122, 194))
            Dim Img_Location As New Image
            Img_Location.Source = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/navi (2).png"))
            Img_Location.Margin = New Thickness(9)

            sender.child = Img_Location
        End If
    End Sub

    Private Sub Border_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' Toggles POI adding; the flag is read by code outside this file.
        bool_AddPOI = Not bool_AddPOI
    End Sub
    Private Sub MyMapView_GeoViewTapped(sender As Object, e As Esri.ArcGISRuntime.UI.Controls.GeoViewInputEventArgs) Handles MySceneView.GeoViewTapped
        ' Taps on the scene view are passed to SelectPOIsAsync.
        SelectPOIsAsync(e)
    End Sub
    Private Sub BtnAbortAdd_Click(sender As Object, e As RoutedEventArgs)
        bool_AddPOI = False

        boolCreateAbschnitt = False

        ShowEditPanel(False, False, True, False, False)
    End Sub

    Private Sub BtnSaveAdd_Click(sender As Object, e As RoutedEventArgs)

        ' While a section is being created the CreateAbschnitt page opens; otherwise the edit
        ' panel opens only when the sketch holds a geometry.
        If boolCreateAbschnitt = True Then
            SwitchLockScreen("CreateAbschnitt", "/GalriTix;component/Page_CreateAbschnitt.xaml", True)
        Else
            If Not IsNothing(myMapView.SketchEditor.Geometry) Then
                ShowEditPanel(True, False, False, False, False)
            End If
        End If
    End Sub
    Private Sub BrdColor_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        Dim selectColor As New System.Windows.Forms.ColorDialog
        Dim openDialog As System.Nullable(Of Boolean) = selectColor.ShowDialog()
        If openDialog = True Then
            ' A colour named "Black" is ignored, so the previous background stays.
            If selectColor.Color.Name <> "Black" Then
                brdColor.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(selectColor.Color.R, selectColor.Color.G, selectColor.Color.B))
            End If
        End If

    End Sub

    Private Sub BtnClose_SVSave_Click(sender As Object, e As RoutedEventArgs)
        bool_AddPOI = False

        ShowEditPanel(False, False, True, False, False)
    End Sub

    Private Sub MyMapView_MouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        ' Runs once per mouse-up while boolDoMeasure is set, and needs a multipart sketch with at
        ' least two vertices.
        If boolDoMeasure = True Then
            If DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).PointCount > 1 Then


                Dim Result As Double = 0
                brd_Measurement.Visibility = Visibility.Visible
                Select Case Member_Page_Gmap.myMapView.SketchEditor.Geometry.GeometryType
                    Case GeometryType.Polyline
                        ' Total geodetic length is shown in metres, or in kilometres rounded to
                        ' two places from 1000 m on, e.g. 1534.2 m gives 1.53 km.
                        Result = GeometryEngine.LengthGeodetic(Member_Page_Gmap.myMapView.SketchEditor.Geometry)

                        ' The loop body runs once: with four vertices, i is 4 and the distance
                        ' between vertices 2 and 3 (the last two) is appended, and then Exit For
                        ' leaves.
                        For i = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).PointCount To 0 Step -1

                            Dim P1_temp As Esri.ArcGISRuntime.Geometry.Envelope
                            Dim P2_temp As Esri.ArcGISRuntime.Geometry.Envelope
                            P1_temp = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points(i - 2).Extent
                            P2_temp = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points(i - 1).Extent

                            ' The segment length is the planar distance between the two vertex
                            ' extents in map units, unlike the geodetic total.
                            Dim DistanceBetweenPoints As Double = GeometryEngine.Distance(P1_temp, P2_temp)
                            lstSegments.Add(DistanceBetweenPoints)
                            Exit For
                        Next

                        TeBlo_Measure_UE.Text = "Streckenmessung"
                        TeBlo_Measure.Foreground = cyneren.base.Colors.Default_Black
                        TeBlo_Measure.FontSize = 14

                        If Result >= 1000 Then
                            Result = Math.Round(Result / 1000, 2)
                            TeBlo_Measure.Text = Result.ToString("N") & " km"
                            TeBlo_Measure.Text = TeBlo_Measure.Text.ToString

                        Else
                            TeBlo_Measure.Text = Math.Round(Result, 2) & " m"
                        End If

                    Case GeometryType.Polygon
                        ' Area is shown in m² in "N" format, without switching to larger units.
                        Result = GeometryEngine.AreaGeodetic(Member_Page_Gmap.myMapView.SketchEditor.Geometry)
                        For i = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).PointCount To 0 Step -1

                            Dim P1_temp As Esri.ArcGISRuntime.Geometry.Envelope
                            Dim P2_temp As Esri.ArcGISRuntime.Geometry.Envelope
                            P1_temp = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points(i - 2).Extent
                            P2_temp = DirectCast(myMapView.SketchEditor.Geometry, Multipart).Parts(0).Points(i - 1).Extent

                            Dim DistanceBetweenPoints As Double = GeometryEngine.Distance(P1_temp, P2_temp)
                            lstSegments.Add(DistanceBetweenPoints)
                            Exit For
                        Next

                        TeBlo_Measure_UE.Text = "Flächenmessung"
                        TeBlo_Measure.Foreground = cyneren.base.Colors.Default_Black
                        TeBlo_Measure.FontSize = 14
                        TeBlo_Measure.Text = Result.ToString("N") & " m²"
                End Select

                ' The segment panel is rebuilt from the whole lstSegments list, so earlier
                ' segments remain listed.
                SP_Measurement.Children.Clear()

                For i = 0 To lstSegments.Count - 1
                    Dim SP_Temp As New StackPanel With {
                        .Margin = New Thickness(0, 1, 0, 1),
                        .Orientation = Orientation.Horizontal
                    }
                    Dim TB_T1 As New TextBlock With {
                        .Foreground = cyneren.base.Colors.Default_Black,
                        .Text = "Segment (" & (i + 1) & "): "
                    }
                    SP_Temp.Children.Add(TB_T1)
                    Dim TB_T2 As New TextBlock With {
                        .Foreground = cyneren.base.Colors.Default_Black,
                        .FontWeight = FontWeights.SemiBold
                    }
                    If lstSegments(i) >= 1000 Then
                        Result = Math.Round(lstSegments(i) / 1000, 2)
                        TB_T2.Text = Result.ToString("N") & " km"
                    Else
                        TB_T2.Text = Math.Round(lstSegments(i), 2) & " m"
                    End If

                    SP_Temp.Children.Add(TB_T2)

                    SP_Measurement.Children.Add(SP_Temp)
                Next

                SV_Segmente.ScrollToBottom()
            End If

            ' Cleared after each measurement, so the next mouse-up measures only if the flag is
            ' set again.
            boolDoMeasure = False
        End If


    End Sub

    Private Sub BrdFlight_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        CloseFlyouts()
        Member_MainWindows.FlyoutPoiInfo.IsOpen = False
        Member_MainWindows.FlyoutDrive.IsOpen = False
        Member_MainWindows.FlyoutMenuLeftMini.IsOpen = False
        Member_MainWindows.FlyoutFlightMode.IsOpen = True

        Dim Img_Location As New Image
        Img_Location.Source = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/flight (1).png"))
        Img_Location.Margin = New Thickness(8)

        sender.child = Img_Location

        brdFlight.Background = cyneren.base.Colors.Default_Blue

        ' The first click starts the loop below. A second click, handled inside DoEvents, sets the
        ' flag to False, so the outer loop ends and the UI is restored.
        boolFlightMode = Not boolFlightMode

        While boolFlightMode = True
            Dim doubSpeed As Long = lngFlightSpeed
            Dim myCamera As Mapping.Camera = Member_Page_Gmap.MySceneView.Camera

            Dim objCamera As Object = Nothing
            objCamera = myCamera
            ' Each step moves the camera forward by (speed + pitch) / 1000, e.g. speed 500 and
            ' pitch 60 give 0.56; speed 0 stops all movement.
            Dim doubMove As Long = doubSpeed + objCamera.pitch
            If doubSpeed = 0 Then
                doubMove = 0
            End If
            objCamera = myCamera.MoveForward(doubMove / 1000)

            If Not IsNothing(objCamera) = True Then
                Member_Page_Gmap.MySceneView.SetViewpointCamera(objCamera)
            End If
            ' Sleeping and pumping messages every 10 ms keeps the window responsive while the loop
            ' runs on the UI thread.
            System.Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()

        End While
        boolFlightMode = False

        Img_Location = New Image
        Img_Location.Source = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/flight (2).png"))
        Img_Location.Margin = New Thickness(9)

        sender.child = Img_Location

        brdFlight.Background = cyneren.base.Colors.Default_Blue

        brdFlight.Background = brdLeft.Background
        Member_MainWindows.FlyoutFlightMode.IsOpen = False
        Member_MainWindows.FlyoutMenuLeftMini.IsOpen = True
    End Sub


    Private Sub brdPhoto_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)


        Try
            ' The first checked checkbox provides the screenshot ID, with "Einsatz " removed from
            ' its Tag.
            For i = 0 To lstCheckboxes.Count - 1
                If lstCheckboxes(i).IsChecked Then
                    Dim tempsender As CheckBox = lstCheckboxes(i)
                    TakePhotoFromMap(Replace(tempsender.Tag, "Einsatz ", ""))
                    Exit Sub
                End If
            Next
        Catch
        End Try

        ' Reached when no checkbox is checked or the search throws; the screenshot is then taken
        ' without an ID.
        TakePhotoFromMap("")
    End Sub
    ''' <summary>
    ''' Writes the bitmap as PNG to the given path, overwriting any existing file; an empty path
    ''' writes nothing.
    ''' </summary>
    Private Sub CreateThumbnail(ByVal filename As String, ByVal bmpImage As BitmapSource)


        If Not filename = String.Empty Then
            Using stream As New IO.FileStream(filename, IO.FileMode.Create)
                Dim encoder As BitmapEncoder = New PngBitmapEncoder()
                encoder.Frames.Add(BitmapFrame.Create(bmpImage))
                encoder.Save(stream)
            End Using
        End If
    End Sub
    Private Sub TimerTick()
        ' Stopped first and started again while the map is still loading. The loading overlay is
        ' hidden only after the map reports Loaded.
        TimerLoadMap.Stop()
        ' If loading failed the timer is not restarted, so brdLoadingMap stays visible.
        If myMapView.Map.LoadStatus <> LoadStatus.Loaded Then
            If myMapView.Map.LoadStatus <> LoadStatus.FailedToLoad Then TimerLoadMap.Start()
            Exit Sub
        End If
        brdLoadingMap.Visibility = Visibility.Collapsed

    End Sub
End Class
