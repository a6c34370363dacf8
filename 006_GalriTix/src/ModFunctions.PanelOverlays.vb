' Shows and hides the map page's edit, measure and media panels, and reloads or removes the map's
' graphics overlays. Each routine works on the scene view when bool3D is set and on the map view
' otherwise. LoadPOIs removes any old overlay for a tag, then starts a background worker and
' records it in lstActiveThreads. It also starts one shared DispatcherTimer. TimerTick polls those
' workers and moves the overlays queued in lstActOverlay into the view. When the last worker is
' done, it stops the timer, re-enables the layer checkboxes, refreshes the legend, and may zoom to
' the new overlay.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Drawing.Imaging
Imports LiveCharts.Wpf
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Text.Encoding
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Security
Imports Microsoft.SqlServer

Partial Module ModFunctions



    ''' <summary>
    ''' Only the first flag that is True is handled, checked in the order NewPOI, EditPOI,
    ''' ClosePanel, FocusBorder, ShowMedia, because the branches form one ElseIf chain. With no flag
    ''' set, the only effect is enabling btnSaveAdd.
    ''' </summary>
    Public Sub ShowEditPanel(Optional NewPOI As Boolean = False, Optional EditPOI As Boolean = False, Optional ClosePanel As Boolean = False, Optional FocusBorder As Boolean = False, Optional ShowMedia As Boolean = False)



        ' Enabled on every call, so the FocusBorder branch has to disable it again while
        ' measuring.
        Member_Page_Gmap.btnSaveAdd.IsEnabled = True

        If NewPOI = True Then
            ' In selection mode the "new" action does not open a form. It ends the multi-select
            ' with the sketched geometry and closes the panel through a recursive ClosePanel call.
            If bool_Auswahl = True Then
                bool_Auswahl = False
                bool_AddPOI = False
                ' The sketch geometry is read and passed before the ClosePanel call on the next
                ' line stops the SketchEditor.
                MultiSelectPOIsAsync(Member_Page_Gmap.myMapView.SketchEditor.Geometry)
                ShowEditPanel(ClosePanel:=True)
            Else

                Dim ImageSource As New BitmapImage
                Member_Page_Gmap.TeBlo_Bezeichnung.Text = "Speichern"
                Member_Page_Gmap.spAuswahl_Messen.Visibility = Visibility.Collapsed
                Member_Page_Gmap.brd_Save.Visibility = Visibility.Visible
                Member_Page_Gmap.SP_SaveAllObjects.Visibility = Visibility.Collapsed


                ' Each user control's first content child is reached late-bound through its Text
                ' property, which empties the title, tip and description fields for a new object.
                Member_Page_Gmap.UC_Title.Content.children(0).Text = ""
                Member_Page_Gmap.UC_TipText.Content.children(0).Text = ""
                Member_Page_Gmap.UC_Beschreibung.Content.children(0).Text = ""

                Member_Page_Gmap.SliderOpacity.Value = 100

                ' The marker type sets the stroke slider. Type 1 gets range 100 with default 20.
                ' Any other value gets range 50 with default 3.
                If byte_AddMarkerArt = 1 Then
                    Member_Page_Gmap.SliderStroke.Maximum = 100
                    Member_Page_Gmap.SliderStroke.Value = 20
                ElseIf byte_AddMarkerArt = 2 Then
                    Member_Page_Gmap.SliderStroke.Maximum = 50
                    Member_Page_Gmap.SliderStroke.Value = 3
                Else
                    Member_Page_Gmap.SliderStroke.Maximum = 50
                    Member_Page_Gmap.SliderStroke.Value = 3
                End If


                ' New objects start with private visibility.
                Member_Page_Gmap.RB_private.IsChecked = True


                ' A new object has nothing to delete yet, so the delete button stays hidden.
                Member_Page_Gmap.btnDeletePOI.Visibility = Visibility.Collapsed

                SetTelePOIPanel(False)

            End If

        ElseIf EditPOI = True Then


            ' The panel becomes modal here. The map, flyouts, orientation bar and main menu are
            ' disabled and dimmed to 0.7. ClosePanel later restores them to enabled and opacity 1.
            Dim ImageSource As New BitmapImage
            Member_Page_Gmap.TeBlo_Bezeichnung.Text = "Bearbeiten"
            Member_Page_Gmap.brd_Save.Visibility = Visibility.Visible
            Member_Page_Gmap.btnSaveAdd.IsEnabled = True

            Member_Page_Gmap.btnDeletePOI.Visibility = Visibility.Visible
            Member_Page_Gmap.SP_SaveAllObjects.Visibility = Visibility.Visible
            Member_Page_Gmap.myMapView.IsEnabled = False
            Member_MainWindows.FlyoutMenuLeftMini.IsEnabled = False
            Member_MainWindows.FlyoutPoiInfo.IsEnabled = False
            Member_Page_Gmap.SPOrientation.IsEnabled = False
            Member_MainWindows.MenuMain.IsEnabled = False
            CloseFlyouts()

            Member_MainWindows.FlyoutMenuLeftMini.Opacity = 0.7
            Member_Page_Gmap.myMapView.Opacity = 0.7
            Member_MainWindows.FlyoutPoiInfo.Opacity = 0.7
            Member_Page_Gmap.SPOrientation.Opacity = 0.7
            Member_MainWindows.FlyoutLegende.Opacity = 0.7


            ' The delete button's Tag picks the panel variant. The text "TelePOI" shows the
            ' tele-POI fields, and any other tag shows the normal ones.
            If Member_Page_Gmap.btnDeletePOI.Tag = "TelePOI" Then
                SetTelePOIPanel(True)

            Else
                SetTelePOIPanel(False)

            End If

        ElseIf ClosePanel = True Then


            ' ClosePanel also restores FlyoutDrive, which the ShowMedia branch disables, so both
            ' modal branches are undone here.
            Member_Page_Gmap.myMapView.IsEnabled = True
            Member_MainWindows.FlyoutMenuLeftMini.IsEnabled = True
            Member_MainWindows.FlyoutPoiInfo.IsEnabled = True
            Member_Page_Gmap.SPOrientation.IsEnabled = True
            Member_MainWindows.FlyoutDrive.IsEnabled = True
            Member_MainWindows.MenuMain.IsEnabled = True
            Member_MainWindows.FlyoutMenuLeftMini.Opacity = 1
            Member_Page_Gmap.myMapView.Opacity = 1
            Member_MainWindows.FlyoutPoiInfo.Opacity = 1
            Member_Page_Gmap.SPOrientation.Opacity = 1
            Member_MainWindows.FlyoutLegende.Opacity = 1
            Member_MainWindows.FlyoutDrive.Opacity = 1

            ' Measurement state and its segments are cleared so the next measurement starts empty.
            bool_Measurement = False


            lstSegments.Clear()
            Member_Page_Gmap.brd_Measurement.Visibility = Visibility.Collapsed
            Member_Page_Gmap.brd_Save.Visibility = Visibility.Collapsed

            Member_Page_Gmap.brdAuswahl_Messen1.Visibility = Visibility.Collapsed
            Member_Page_Gmap.brdAuswahl_Messen2.Visibility = Visibility.Collapsed
            Member_Page_Gmap.brdAuswahl_Messen3.Visibility = Visibility.Collapsed
            Member_Page_Gmap.brdAuswahl_Messen4.Visibility = Visibility.Collapsed
            Member_Page_Gmap.spAuswahl_Messen.Visibility = Visibility.Collapsed

            Member_MainWindows.brdShowMedia.Visibility = Visibility.Collapsed

            Member_Page_Gmap.SPOrientation.Visibility = Visibility.Visible
            Member_Page_Gmap.brdLocation.Visibility = Visibility.Visible


            ' Stopping the SketchEditor ends any drawing that is still in progress before the
            ' flyouts close.
            Member_Page_Gmap.myMapView.SketchEditor.Stop()
            CloseFlyouts()

            ' The legend flyout reopens only while at least one map info layer is checked.
            If lstCheckedKarteninfos.Count >= 1 Then
                Member_MainWindows.FlyoutLegende.IsOpen = True
            Else
                Member_MainWindows.FlyoutLegende.IsOpen = False
            End If

        ElseIf FocusBorder = True Then


            ' The selection and measure borders are shown and the orientation and location
            ' controls hidden, in both sub-branches.
            If bool_AddPOI = True Then

                Member_Page_Gmap.brdAuswahl_Messen1.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen2.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen3.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen4.Visibility = Visibility.Visible
                Member_Page_Gmap.spAuswahl_Messen.Visibility = Visibility.Visible

                ' CloseFlyouts runs with bool_AddPOI cleared. The flag is then set back to True so
                ' add mode is still active afterwards.
                bool_AddPOI = False
                CloseFlyouts()
                Member_MainWindows.FlyoutLegende.IsOpen = False
                bool_AddPOI = True

                Member_MainWindows.FlyoutMenuLeftMini.IsOpen = False

                Member_Page_Gmap.SPOrientation.Visibility = Visibility.Collapsed
                Member_Page_Gmap.brdLocation.Visibility = Visibility.Collapsed


            Else


                Member_Page_Gmap.brdAuswahl_Messen1.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen2.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen3.Visibility = Visibility.Visible
                Member_Page_Gmap.brdAuswahl_Messen4.Visibility = Visibility.Visible
                Member_Page_Gmap.spAuswahl_Messen.Visibility = Visibility.Visible


                CloseFlyouts()
                Member_MainWindows.FlyoutMenuLeftMini.IsOpen = False
                Member_MainWindows.FlyoutLegende.IsOpen = False

                Member_Page_Gmap.SPOrientation.Visibility = Visibility.Collapsed
                Member_Page_Gmap.brdLocation.Visibility = Visibility.Collapsed

                ' While measuring, the save button stays disabled; otherwise it is enabled.
                If bool_Measurement = True Then

                    Member_Page_Gmap.btnSaveAdd.IsEnabled = False

                Else

                    Member_Page_Gmap.btnSaveAdd.IsEnabled = True

                End If

            End If
        ElseIf ShowMedia = True Then

            ' Shows the media border and applies the same modal dimming as EditPOI, adding
            ' FlyoutDrive to it.
            Member_MainWindows.brdShowMedia.Visibility = Visibility.Visible


            Member_Page_Gmap.myMapView.IsEnabled = False
            Member_MainWindows.FlyoutMenuLeftMini.IsEnabled = False
            Member_MainWindows.FlyoutPoiInfo.IsEnabled = False
            Member_Page_Gmap.SPOrientation.IsEnabled = False
            Member_MainWindows.FlyoutDrive.IsEnabled = False
            Member_MainWindows.MenuMain.IsEnabled = False
            CloseFlyouts()

            Member_MainWindows.FlyoutMenuLeftMini.Opacity = 0.7
            Member_Page_Gmap.myMapView.Opacity = 0.7
            Member_MainWindows.FlyoutPoiInfo.Opacity = 0.7
            Member_Page_Gmap.SPOrientation.Opacity = 0.7
            Member_MainWindows.FlyoutLegende.Opacity = 0.7
            Member_MainWindows.FlyoutDrive.Opacity = 0.7

        End If
    End Sub




    ''' <summary>
    ''' The overlay for a tag always has the Id "Karteninfo_" plus the tag, for example
    ''' "Karteninfo_12" for tag "12". Any existing one is removed first so a reload cannot duplicate
    ''' it. Exit For right after Remove stops the For Each from continuing over a collection it has
    ''' just changed.
    ''' </summary>
    Public Sub LoadPOIs(Tag As String)

        If bool3D = True Then
            For Each item As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                If item.Id = "Karteninfo_" & Tag Then
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(item)
                    Exit For
                End If
            Next
        Else
            For Each item As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If item.Id = "Karteninfo_" & Tag Then
                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(item)
                    Exit For
                End If
            Next
        End If

        ' The checkbox is read here, on the UI thread, before the worker starts, because WPF
        ' controls can only be accessed from the thread that owns them.
        boolTeleReport_Altitude = Member_Page_Gmap.chkAltitude.IsChecked.Value


        ' The worker is listed in lstActiveThreads, which TimerTick polls to detect completion. As
        ' a background thread it does not keep the process alive on exit.
        ThreadLoadPOIs = New System.Threading.Thread(Sub() Thread_LoadPOIs(Tag))
        ThreadLoadPOIs.Priority = System.Threading.ThreadPriority.Highest
        ThreadLoadPOIs.IsBackground = True
        lstActiveThreads.Add(ThreadLoadPOIs)
        ThreadLoadPOIs.Start()



        ' Only one timer runs at a time. Later calls during a load just add their workers to
        ' lstActiveThreads. TimerTick sets TimerLoadPOIs to Nothing when it finishes, so the next
        ' load creates a fresh timer. A zero interval makes it tick as often as the dispatcher
        ' allows.
        If IsNothing(TimerLoadPOIs) = True Then
            TimerLoadPOIs = New System.Windows.Threading.DispatcherTimer
            AddHandler TimerLoadPOIs.Tick, AddressOf TimerTick
            TimerLoadPOIs.Interval = New System.TimeSpan(0, 0, 0, 0)
            TimerLoadPOIs.Dispatcher.Thread.Priority = System.Threading.ThreadPriority.Highest
            TimerLoadPOIs.Start()
        End If
    End Sub

    ''' <summary>
    ''' Every tick, each finished worker causes all overlays currently queued in lstActOverlay to
    ''' move into the view, whichever worker produced them. Live workers only set boolThreadRun.
    ''' </summary>
    Private Sub TimerTick(Sender As Object, e As EventArgs)

        Dim boolThreadRun As Boolean = False
        Dim ZoomOverlayExtended As New GraphicsOverlay
        Dim bool_ZoomToOverlay As Boolean = False
        ' Lets pending window messages, such as redraws and clicks, be processed during the tick.
        System.Windows.Forms.Application.DoEvents()
        ' The count is taken before the loop so the finish check can tell whether a new worker was
        ' added during this tick.
        Dim intThreadCount As Integer = lstActiveThreads.Count


        For t As Integer = 0 To lstActiveThreads.Count - 1

            If lstActiveThreads(t).IsAlive = True Then

                boolThreadRun = True
            Else

                ' Zooming is chosen only when exactly one overlay is queued as a worker finishes.
                ' For example, one layer loading alone zooms, but two queued together do not.
                If lstActOverlay.Count = 1 Then bool_ZoomToOverlay = True


                ' Moved overlays are collected first and taken out of lstActOverlay afterwards, so
                ' the indexed loop over lstActOverlay is not shifted while it runs.
                Dim tmp As New List(Of GraphicsOverlay)

                For aol As Integer = 0 To lstActOverlay.Count - 1


                    If bool3D = True Then

                        Member_Page_Gmap.MySceneView.GraphicsOverlays.Add(lstActOverlay(aol))
                    Else
                        'Wait until Map is loaded; otherwise it does not work, that the view zooms to searchresults
                        Do While Member_Page_Gmap.myMapView.Map.LoadStatus = LoadStatus.Loading

                        Loop
                        Member_Page_Gmap.myMapView.GraphicsOverlays.Add(lstActOverlay(aol))

                    End If


                    tmp.Add(lstActOverlay(aol))

                Next

                For i As Integer = 0 To tmp.Count - 1

                    lstActOverlay.Remove(tmp(i))

                    ' After the loop this holds the last overlay moved in this tick, which is the
                    ' zoom target used below.
                    ZoomOverlayExtended = tmp(i)


                    Dim tmpCHKBOX As New List(Of System.Windows.Controls.CheckBox)
                    ' A checkbox matches when its Tag equals the overlay Id without its prefix;
                    ' for example, Tag "12" matches "Karteninfo_12". Matched boxes are re-enabled
                    ' and have their content cleared.
                    For c As Integer = 0 To lstCboPois.Count - 1
                        If lstCboPois(c).Tag = Replace(tmp(i).Id, "Karteninfo_", "") Then
                            lstCboPois(c).IsEnabled = True
                            lstCboPois(c).Content = ""
                            tmpCHKBOX.Add(lstCboPois(c))
                        End If
                    Next

                    ' Matched checkboxes are removed only after the scan so the index loop above
                    ' stays valid. They are then not touched again.
                    For y = 0 To tmpCHKBOX.Count - 1
                        lstCboPois.Remove(tmpCHKBOX(y))
                    Next
                Next

            End If
        Next


        System.Windows.Forms.Application.DoEvents()

        ' Finishing runs only once no tracked worker is alive and none was added during this tick.
        If boolThreadRun = False AndAlso lstActiveThreads.Count = intThreadCount Then
            ' Sender is the DispatcherTimer; Stop is called late-bound on it.
            Sender.stop()
            lstActiveThreads.Clear()


            If boolOpen Then
                Member_MainWindows.ProgressbarLoading.Value = 100
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Checkboxes whose overlay never arrived are re-enabled as well before the list is
            ' emptied.
            For i As Integer = 0 To lstCboPois.Count - 1
                lstCboPois(i).Content = ""
                lstCboPois(i).IsEnabled = True
            Next


            lstCboPois.Clear()
            UpdateLegende()


            ' Clearing the reference lets the next LoadPOIs create a new timer. The stopped timer
            ' is not started again.
            TimerLoadPOIs = Nothing



            ' Selection is cleared on every overlay of the active view, not only the newly loaded
            ' ones.
            If bool3D = True Then
                For Each item As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                    item.ClearSelection()
                Next
            Else
                For Each item As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    item.ClearSelection()
                Next
            End If

            If bool_ZoomToOverlay = True Then
                If boolOpen = True Then
                    If bool_ZoomToOverlay = False Then
                        boolUpdateParameter = True
                    End If
                End If
            End If

            ' The zoom needs three things: an extent on the last moved overlay,
            ' boolUpdateParameter set, and the single-overlay case. An empty extent has XMax NaN,
            ' and the text check skips it. Both view branches call ZoomIntoView with the bare tag.
            If IsNothing(ZoomOverlayExtended.Extent) = False Then
                If boolUpdateParameter = True Then
                    If bool_ZoomToOverlay = True Then
                        If bool3D = True Then

                            If ZoomOverlayExtended.Extent.XMax.ToString <> "NaN" Then
                                ZoomIntoView(Replace(ZoomOverlayExtended.Id, "Karteninfo_", ""))
                            End If

                        Else

                            If ZoomOverlayExtended.Extent.XMax.ToString <> "NaN" Then
                                ZoomIntoView(Replace(ZoomOverlayExtended.Id, "Karteninfo_", ""))
                            End If

                        End If
                    End If

                End If
            End If

            ' Reset so a later load only zooms if boolUpdateParameter is set again.
            boolUpdateParameter = False


            ' boolOpen marks the load at startup. Its end hides the loading grid, while every
            ' later load instead starts a background memory flush.
            If boolOpen = True Then
                boolOpen = False
                Member_MainWindows.Grid_Loading.Visibility = Visibility.Collapsed
            Else

                Dim FlushMemory As New System.Threading.Thread(Sub() Thread_FlushMemory())
                FlushMemory.IsBackground = True
                FlushMemory.Start()

            End If

        End If
    End Sub

    Sub ExportKMZ()


    End Sub

    ''' <summary>
    ''' Counters are zeroed, the two tracking lists are replaced with new instances and the two
    ''' dictionaries are emptied. Then every overlay whose Id starts with "Tracking", which is 8
    ''' characters, is removed from the active view. Matches are collected first because removing
    ''' during the For Each would invalidate its enumerator.
    ''' </summary>
    Sub ClearAllTracking()

        Counter_TrackingAllPoi = 0
        Counter_TrackingFahrzeuge = 0
        Counter_TrackingMaxTogether = 0

        lstMappoints_TrackingDrive = New List(Of Graphic)
        DicMappoints_TrackingDrive.Clear()
        lstMappoints_TrackingSymbols = New List(Of Graphic)
        DicMappoints_TrackingSymbols.Clear()



        Dim tmpOverlay As New List(Of GraphicsOverlay)

        If bool3D = True Then

            For Each item As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays


                If Left(item.Id, 8) = "Tracking" Then
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(tmpOverlay(i))
            Next

        Else
            For Each item As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays


                If Left(item.Id, 8) = "Tracking" Then
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(tmpOverlay(i))
            Next
        End If

    End Sub


    ''' <summary>
    ''' Reloads every map info overlay in the active view; "Karteninfo_" is 11 characters. Each tag
    ''' is removed from lstCheckedKarteninfos during the scan and appended again at removal, so
    ''' reloaded tags move to the end of that list.
    ''' </summary>
    Sub ReloadOverlays()

        Dim tmpOverlay As New List(Of GraphicsOverlay)

        If bool3D = True Then

            For Each item As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays


                If Left(item.Id, 11) = "Karteninfo_" Then
                    lstCheckedKarteninfos.Remove(Replace(item.Id, "Karteninfo_", ""))
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(tmpOverlay(i))
                lstCheckedKarteninfos.Add(Replace(tmpOverlay(i).Id, "Karteninfo_", ""))
                ' The overlay is already gone from the view, so LoadPOIs finds nothing to remove.
                ' It starts one worker per tag and all of them share one timer.
                LoadPOIs(Replace(tmpOverlay(i).Id, "Karteninfo_", ""))
            Next

        Else
            For Each item As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays


                If Left(item.Id, 11) = "Karteninfo_" Then
                    lstCheckedKarteninfos.Remove(Replace(item.Id, "Karteninfo_", ""))
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(tmpOverlay(i))
                lstCheckedKarteninfos.Add(Replace(tmpOverlay(i).Id, "Karteninfo_", ""))
                LoadPOIs(Replace(tmpOverlay(i).Id, "Karteninfo_", ""))

            Next
        End If


    End Sub

    ''' <summary>
    ''' Removes every overlay whose Id is exactly "TelePOI_Area", not only the first. Matches are
    ''' collected before removal, for the same enumeration reason as above.
    ''' </summary>
    Sub RemoveTelePOIArea()

        Dim tmpOverlay As New List(Of GraphicsOverlay)

        If bool3D = True Then

            For Each item As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays


                If item.Id = "TelePOI_Area" Then
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(tmpOverlay(i))
            Next

        Else
            For Each item As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays


                If item.Id = "TelePOI_Area" Then
                    tmpOverlay.Add(item)
                End If

            Next

            For i As Integer = 0 To tmpOverlay.Count - 1

                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(tmpOverlay(i))

            Next
        End If


    End Sub


End Module
