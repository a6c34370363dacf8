' Handles the main window's tracking playback, base-map menus and some panel buttons. Each vehicle
' track is a pair of lists held in DicMappoints_TrackingDrive (marker graphics) and
' DicMappoints_TrackingSymbols (text labels), with point i paired to label i. Slider_TrackingDrive
' holds the playback position. Every slider change, whether from dragging or from the step
' buttons, goes through ShowTimeSpanTracking, which redraws all tracks at that position.
' Play/pause toggles TimerTrackingDrive, and the auto-refresh checkbox runs a second timer that
' reloads tracking every 30 seconds; stopping tracking discards both timers.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Data
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects


Partial Public Class MainWindow
    Inherits MetroWindow

#Region "Trackingfahrten"

    ''' <summary>
    ''' Shows or hides one vehicle's tracking overlays. An overlay matches when its Id begins with
    ''' "Tracking" and its second underscore-separated part equals the sender's Tag, e.g. Id
    ''' "Tracking_42" matches a checkbox with Tag 42. Only the active view is searched: the scene
    ''' view in 3D mode, the map view otherwise.
    ''' </summary>
    Public Sub ShowTrackingKFZ(sender As Object, e As RoutedEventArgs) 'nun kommt man aus dem Steuerelement des Kfz
        Dim visBool As Boolean = sender.ischecked
        If bool3D = True Then
            For Each graphicsoverlay_source As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                If Strings.Left(graphicsoverlay_source.Id, 8) = "Tracking" Then
                    ' The Id part after the first underscore must be numeric, or the conversion to
                    ' Long throws.
                    Dim overlayTag As Long = Split(graphicsoverlay_source.Id, "_")(1)
                    If sender.tag = overlayTag Then
                        graphicsoverlay_source.IsVisible = visBool
                    End If
                End If
            Next
        Else
            For Each graphicsoverlay_source As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If Strings.Left(graphicsoverlay_source.Id, 8) = "Tracking" Then
                    Dim overlayTag As Long = Split(graphicsoverlay_source.Id, "_")(1)
                    If sender.tag = overlayTag Then
                        graphicsoverlay_source.IsVisible = visBool
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any change of the playback slider, including values set by the step buttons below, redraws
    ''' every track at the new position.
    ''' </summary>
    Private Sub Slider_TrackingDrive_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ShowTimeSpanTracking()
    End Sub

    Private Sub ShowTimeSpanTracking()

        ' The slider's Double value becomes a whole index into each track's point list; the
        ' implicit conversion rounds to nearest even, so 2.5 becomes 2 and 3.5 becomes 4.
        Dim int_Window_Actual_ValueChanged As Long = Member_MainWindows.Slider_TrackingDrive.Value
        ' Tracks are looked up with keys 0 to Count-1, so both dictionaries must use consecutive
        ' keys from 0 and hold lists of matching length.
        For bb = 0 To DicMappoints_TrackingDrive.Count - 1

            ' The new lists are replaced at once by the stored ones, so the graphics below are
            ' changed in place on the map.
            Dim Tracking_Map_Points As New List(Of Graphic)
            Dim Symbols_Map_Points As New List(Of Graphic)

            Tracking_Map_Points = DicMappoints_TrackingDrive.Item(bb)
            Symbols_Map_Points = DicMappoints_TrackingSymbols.Item(bb)

            ' A position at or past the end of this track shows the whole track and highlights its
            ' last point. Example: a 5-point track with the slider at 7 shows points 0-4, enlarges
            ' point 4 to size 30 and colours its label by age.
            If int_Window_Actual_ValueChanged >= Tracking_Map_Points.Count Then
                ' Resetting every marker to size 10 with no outline first undoes any enlargement
                ' left from an earlier position.
                For aa = 0 To Tracking_Map_Points.Count - 1
                    CType(Tracking_Map_Points.Item(aa).Symbol, SimpleMarkerSymbol).Size = 10
                    CType(CType(Tracking_Map_Points.Item(aa).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 0
                    Tracking_Map_Points.Item(aa).IsVisible = True
                    Symbols_Map_Points.Item(aa).IsVisible = False
                Next
                ' Errors from an empty list, a missing "|" field or an unparsable date are
                ' swallowed, so the remaining tracks still redraw.
                Try
                    CType(CType(Tracking_Map_Points.Item(Tracking_Map_Points.Count - 1).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 2
                    CType(Tracking_Map_Points.Item(Tracking_Map_Points.Count - 1).Symbol, SimpleMarkerSymbol).Size = 30
                    Tracking_Map_Points.Item(Tracking_Map_Points.Count - 1).IsVisible = True
                    Symbols_Map_Points.Item(Tracking_Map_Points.Count - 1).IsVisible = True

                    ' Timestamps are the second "|"-separated field of the point's first attribute
                    ' value and of the slider's Tag. The label colour steps on the minutes between
                    ' them: over 30, over 15, or 15 and under. Example: 10:00 against 10:20 gives
                    ' 20 minutes, which picks the middle colour.
                    Dim timestart As String = Split(CType(CType(Tracking_Map_Points.Item(Tracking_Map_Points.Count - 1), Esri.ArcGISRuntime.Data.GeoElement).Attributes.Values(0), String), "|")(1)
                    Dim timecurrent As String = Split(CType(Member_MainWindows.Slider_TrackingDrive.Tag, String), "|")(1)
                    Dim diffStr As String = Split(CType(CType(Tracking_Map_Points.Item(Symbols_Map_Points.Count - 1), Esri.ArcGISRuntime.Data.GeoElement).Attributes.Values(0), String), "|")(8)

                    If DateDiff("n", timestart, timecurrent) > 30 Then
                        CType(Symbols_Map_Points.Item(Symbols_Map_Points.Count - 1).Symbol, TextSymbol).BackgroundColor = System.Drawing.ColorTranslator.FromHtml("#ff1ed760")
                    ElseIf DateDiff("n", timestart, timecurrent) > 15 Then
                        CType(Symbols_Map_Points.Item(Symbols_Map_Points.Count - 1).Symbol, TextSymbol).BackgroundColor = System.Drawing.ColorTranslator.FromHtml("#fe8282")
                    Else
                        CType(Symbols_Map_Points.Item(Symbols_Map_Points.Count - 1).Symbol, TextSymbol).BackgroundColor = System.Drawing.ColorTranslator.FromHtml("#ecfc50")
                    End If
                Catch ex As Exception

                End Try
            Else


                ' Inside the track, the label at the current index gets a fixed colour; age
                ' colouring applies only to a track's end point.
                CType(Symbols_Map_Points.Item(int_Window_Actual_ValueChanged).Symbol, TextSymbol).BackgroundColor = System.Drawing.ColorTranslator.FromHtml("#99ff99")
                ' Points up to and including the position stay visible at normal size, later ones
                ' are hidden, and every label is hidden. Example: slider 2 on a 5-point track
                ' shows points 0-2 and hides points 3 and 4.
                For aa = 0 To Tracking_Map_Points.Count - 1
                    If aa <= int_Window_Actual_ValueChanged Then
                        CType(Tracking_Map_Points.Item(aa).Symbol, SimpleMarkerSymbol).Size = 10
                        CType(CType(Tracking_Map_Points.Item(aa).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 0
                        Tracking_Map_Points.Item(aa).IsVisible = True
                        Symbols_Map_Points.Item(aa).IsVisible = False
                    Else
                        Tracking_Map_Points.Item(aa).IsVisible = False
                        Symbols_Map_Points.Item(aa).IsVisible = False
                    End If
                Next
                Try
                    ' The current point is then enlarged with an outline and its label shown.
                    CType(CType(Tracking_Map_Points.Item(int_Window_Actual_ValueChanged).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 2
                    CType(Tracking_Map_Points.Item(int_Window_Actual_ValueChanged).Symbol, SimpleMarkerSymbol).Size = 30
                    Tracking_Map_Points.Item(int_Window_Actual_ValueChanged).IsVisible = True
                    Symbols_Map_Points.Item(int_Window_Actual_ValueChanged).IsVisible = True
                Catch ex As Exception
                End Try

            End If
        Next

        ' The time readout uses the track stored under HighestIndex at the slider index. When that
        ' track is shorter than the position, or the field does not parse, the exception is
        ' swallowed and the previous text stays.
        Try
            Dim stringiso As String = CType(CType(DicMappoints_TrackingDrive(HighestIndex)(int_Window_Actual_ValueChanged), GeoElement).Attributes.Values(0), String)
            Dim datumiso As Date = Split(stringiso, "|")(1)
            Member_MainWindows.TeBlo_TrackingAkt.Text = datumiso.ToLongTimeString.ToString
        Catch ex As Exception

        End Try



    End Sub

    ''' <summary>
    ''' Jumps to the slider's start; the resulting ValueChanged redraws the tracks.
    ''' </summary>
    Private Sub LeftEnd_TrackingDrive_Click(sender As Object, e As RoutedEventArgs)
        Member_MainWindows.Slider_TrackingDrive.Value = Member_MainWindows.Slider_TrackingDrive.Minimum
    End Sub

    Private Sub Left_TrackingDrive_Click(sender As Object, e As RoutedEventArgs)
        ' Steps back one. When the step would reach 0 or below, the slider goes to its Minimum
        ' instead, so from 1 it lands on Minimum rather than 0.
        If CLng(Member_MainWindows.Slider_TrackingDrive.Value) - 1 > 0 Then
            Member_MainWindows.Slider_TrackingDrive.Value = CLng(Member_MainWindows.Slider_TrackingDrive.Value) - 1
        Else
            Member_MainWindows.Slider_TrackingDrive.Value = Member_MainWindows.Slider_TrackingDrive.Minimum
        End If
    End Sub

    Private Sub Right_TrackingDrive_Click(sender As Object, e As RoutedEventArgs)
        ' Steps forward one but clamps to Maximum; with Maximum 10, value 9 takes the else branch
        ' and still ends at 10.
        If CLng(Member_MainWindows.Slider_TrackingDrive.Value) + 1 < Member_MainWindows.Slider_TrackingDrive.Maximum Then
            Member_MainWindows.Slider_TrackingDrive.Value = CLng(Member_MainWindows.Slider_TrackingDrive.Value) + 1
        Else
            Member_MainWindows.Slider_TrackingDrive.Value = Member_MainWindows.Slider_TrackingDrive.Maximum
        End If
    End Sub

    Private Sub RightEnd_TrackingDrive_Click(sender As Object, e As RoutedEventArgs)
        Member_MainWindows.Slider_TrackingDrive.Value = Member_MainWindows.Slider_TrackingDrive.Maximum
    End Sub

    ''' <summary>
    ''' Toggles playback: a running timer is stopped and the play icon restored; otherwise a new
    ''' timer is created and the pause icon shown.
    ''' </summary>
    Private Sub Start_TrackingDrive_Click(sender As Object, e As RoutedEventArgs)
        Dim MyImageBrush As New ImageBrush
        If Not IsNothing(TimerTrackingDrive) AndAlso TimerTrackingDrive.IsEnabled = True Then
            TimerTrackingDrive.Stop()
            MyImageBrush.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Play (4).png"))
            Member_MainWindows.Start_TrackingDrive.Background = MyImageBrush

            ' After pausing, the 2D tracking overlays return to the rendering mode chosen by the
            ' dynamic-graphics setting.
            If boolLoadDynamicGraphics = True Then
                For Each graphicsoverlay_source As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    If Strings.Left(graphicsoverlay_source.Id, 8) = "Tracking" Then
                        graphicsoverlay_source.RenderingMode = GraphicsRenderingMode.Dynamic
                    End If
                Next
            Else
                For Each graphicsoverlay_source As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    If Strings.Left(graphicsoverlay_source.Id, 8) = "Tracking" Then
                        graphicsoverlay_source.RenderingMode = GraphicsRenderingMode.Static
                    End If
                Next
            End If
        Else
            MyImageBrush.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Pause.png"))
            Member_MainWindows.Start_TrackingDrive.Background = MyImageBrush

            ' During playback in 2D the tracking overlays are forced to Static rendering; the 3D
            ' scene view is left as it is.
            If bool3D = False Then
                For Each graphicsoverlay_source As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    If Strings.Left(graphicsoverlay_source.Id, 8) = "Tracking" Then
                        graphicsoverlay_source.RenderingMode = GraphicsRenderingMode.Static
                    End If
                Next
            End If

            ' A fresh DispatcherTimer is created on each start. It ticks on the UI thread, every
            ' 100 ms in fast mode and every 200 ms otherwise.
            TimerTrackingDrive = New System.Windows.Threading.DispatcherTimer()
            AddHandler TimerTrackingDrive.Tick, AddressOf TimerTrackingDrive_Tick
            If boolSpeed = True Then
                TimerTrackingDrive.Interval = New TimeSpan(0, 0, 0, 0, 100)
            Else
                TimerTrackingDrive.Interval = New TimeSpan(0, 0, 0, 0, 200)
            End If

            TimerTrackingDrive.Tag = sender.tag
            TimerTrackingDrive.Start()
        End If

    End Sub

    ''' <summary>
    ''' Enlarges the drop-down text while its list is open; closing it restores size 12.
    ''' </summary>
    Private Sub cboTracking_DropDownOpened(sender As Object, e As EventArgs)
        sender.fontsize = 24
    End Sub

    Private Sub cboTracking_DropDownClosed(sender As Object, e As EventArgs)
        sender.fontsize = 12
    End Sub

    ''' <summary>
    ''' Ends tracking mode by clearing the tracking graphics, closing panels and stopping both
    ''' timers.
    ''' </summary>
    Private Sub btnStopTracking_Click(sender As Object, e As RoutedEventArgs)
        UpdateLegende()
        boolTracking = False
        SP_TrackingButtons.Visibility = Visibility.Collapsed
        ClearAllTracking()
        CloseFlyouts()
        ' Setting TimerTrackingDrive to Nothing makes the next play click take the start branch.
        If Not IsNothing(TimerTrackingDrive) Then
            TimerTrackingDrive.Stop()
            TimerTrackingDrive = Nothing
        End If
        If Not IsNothing(TimerTrackingAutoload) Then
            TimerTrackingAutoload.Stop()
            TimerTrackingAutoload = Nothing
        End If

        FlyoutPoiInfo.IsOpen = False

    End Sub

    Private Sub btnMedia_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Settings", "/GalriTix;component/Page_Media.xaml", True)
    End Sub

    Private Sub btnClose_Media_Click(sender As Object, e As RoutedEventArgs)
        ShowEditPanel(False, False, True, False, False)
    End Sub

    Private Sub cboDrawPointOutline_Click(sender As Object, e As RoutedEventArgs)
        CheckDrawPointOutline(sender, e)
    End Sub

    Private Sub cboLoadDynamicGraphics_Click(sender As Object, e As RoutedEventArgs)
        CheckLoadDynamicGraphics(sender, e)
    End Sub

    Private Sub cboCheckDrawTextsymbol_Click(sender As Object, e As RoutedEventArgs)
        CheckDrawTextsymbol(sender, e)
    End Sub

    ''' <summary>
    ''' Moves the statistics tab back one step unless the first tab is already selected.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs)
        If TabControl_Statistik.SelectedIndex - 1 >= 0 Then
            TabControl_Statistik.SelectedIndex = TabControl_Statistik.SelectedIndex - 1
            ' DoEvents pumps pending window messages, so the tab change is handled before both
            ' chart Tags are reset and the chart for the new tab is drawn.
            System.Windows.Forms.Application.DoEvents()
            Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Tag = -1
            Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Tag = -1
            Chart_Statistik(TabControl_Statistik.SelectedIndex)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors btnBack_Click going forward, stopping at the last tab.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs)
        If TabControl_Statistik.SelectedIndex + 1 < TabControl_Statistik.Items.Count Then
            TabControl_Statistik.SelectedIndex = TabControl_Statistik.SelectedIndex + 1
            System.Windows.Forms.Application.DoEvents()
            Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Tag = -1
            Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Tag = -1
            Chart_Statistik(TabControl_Statistik.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Turns the periodic tracking reload on or off; ReadXML(True) runs in both cases.
    ''' </summary>
    Private Sub chkAutoRefresh_Click(sender As Object, e As RoutedEventArgs)

        boolAutoloadTracking = sender.ischecked

        ReadXML(True)

        If sender.ischecked = True Then
            TimerTrackingAutoload = New DispatcherTimer
            AddHandler TimerTrackingAutoload.Tick, AddressOf TimerTrackingAutoload_Tick
            ' A zero interval makes the first tick arrive as soon as the dispatcher reaches it.
            ' That tick then sets the 30-second interval for later reloads.
            TimerTrackingAutoload.Interval = New TimeSpan(0, 0, 0, 0)
            TimerTrackingAutoload.Start()
        Else
            ' Unchecking only stops the timer; it stays referenced until btnStopTracking_Click
            ' clears it.
            If Not IsNothing(TimerTrackingAutoload) Then
                TimerTrackingAutoload.Stop()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each tick reloads the tracking selected in cboTracking.
    ''' </summary>
    Public Sub TimerTrackingAutoload_Tick(ByVal Sender As Object, e As EventArgs)
        TimerTrackingAutoload.Interval = New TimeSpan(0, 0, 0, 30)
        RefreshTracking(cboTracking, True)

    End Sub

#End Region

    Private Sub btnCloseFlyout_Click(sender As Object, e As RoutedEventArgs)
        CloseFlyouts()
    End Sub

    ''' <summary>
    ''' The handler sits on the parent menu, so sender is that menu and e.OriginalSource is the item
    ''' actually clicked; a sender with no items is ignored. The clicked header names the online
    ''' base map, e.g. a header "Topo" requests "Online_Topo".
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        Dim selectedMI As MenuItem = e.OriginalSource
        If sender.Items.Count = 0 Then Exit Sub
        ResetIcons(e.OriginalSource)
        Member_Page_Gmap.ChangeBaseMap("Online_" & selectedMI.Header)
    End Sub

    ''' <summary>
    ''' Works like MenuItem_Click but for 3D base maps, using the prefix "3D_".
    ''' </summary>
    Private Sub MenuItem_Click_1(sender As Object, e As RoutedEventArgs)
        Dim selectedMI As MenuItem = e.OriginalSource
        If sender.Items.Count = 0 Then Exit Sub
        ResetIcons(e.OriginalSource)
        Member_Page_Gmap.ChangeBaseMap("3D_" & selectedMI.Header)
    End Sub

    Public Sub MI_WMS_Click(sender As Object, e As RoutedEventArgs)
        Dim selectedMI As MenuItem = e.OriginalSource
        If sender.Items.Count = 0 Then Exit Sub
        If selectedMI.Header.GetType().Name = "String" Then
            If selectedMI.Header = "Hinzufügen" Then
            End If
        End If

    End Sub

    ''' <summary>
    ''' Offline maps are picked by the item's Tag rather than its header.
    ''' </summary>
    Private Sub MI_Offline_Click(sender As Object, e As RoutedEventArgs)
        Dim selectedMI As MenuItem = e.OriginalSource
        If sender.Items.Count = 0 Then Exit Sub
        ResetIcons(selectedMI)
        Member_Page_Gmap.ChangeBaseMap(selectedMI.Tag)
    End Sub

    ''' <summary>
    ''' Sets every item in the 2D, 3D and offline menus to normal weight, then bolds the given item.
    ''' Among those menus, only the chosen base map ends up marked.
    ''' </summary>
    Private Sub ResetIcons(MI As MenuItem)
        For b2d = 0 To MI_2D.Items.Count - 1
            MI_2D.Items(b2d).FontWeight = FontWeights.Normal
        Next
        For b3d = 0 To MI_3D.Items.Count - 1
            MI_3D.Items(b3d).FontWeight = FontWeights.Normal
        Next
        For bo = 0 To MI_Offline.Items.Count - 1
            MI_Offline.Items(bo).FontWeight = FontWeights.Normal
        Next

        MI.FontWeight = FontWeights.Bold

    End Sub

    Private Sub MI_Systeminfo_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Info", "/GalriTix;component/Page_Info.xaml", True)
    End Sub

    ''' <summary>
    ''' Hover highlight: entering a border sets the ContextMenu_Border resource and leaving restores
    ''' Default_WhiteSmoke. FindResource throws if either key is missing.
    ''' </summary>
    Private Sub Border_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        sender.background = FindResource("Default_WhiteSmoke")
    End Sub

    Private Sub Border_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        sender.background = FindResource("ContextMenu_Border")
    End Sub

End Class
