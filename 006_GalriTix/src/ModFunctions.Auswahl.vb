' Selecting map graphics and gating features by license level. Both selection routines reset the
' found and timeline flags, strip time-span symbols and clear every overlay's selection in the
' active 2D or 3D view. They then mark a graphic, record its first attribute key and a marker-type
' code, and pass the graphic to LoadPoiInfo. Afterwards boolFoundPOI and boolShowTimeline decide
' whether the POI and drive flyouts open, and an enabled TimerDrive keeps the panels and the drive
' highlight when nothing is found. CheckGIS compares the level found with the level required and
' shows an awaited message dialog before refusing.
Imports Esri.ArcGISRuntime.Geometry
Imports MahApps.Metro.Controls.Dialogs
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime.Data
Imports DotSpatial.Topology
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Tasks
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Threading.Tasks
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Partial Module ModFunctions

#Region "POI Select"
    ''' <summary>
    ''' Selektieren von Punkt-Layern erfolgt Async!
    ''' </summary>
    ''' <param name="POI"></param>
    Public Async Sub SelectPOIsAsync_Auswahl(POI As List(Of Graphic))

        ' Both flags start False on every call, so the panel logic after the selection block opens
        ' flyouts only if a call in between raises them.
        boolFoundPOI = False
        boolShowTimeline = False '<-- wird nach finden eines Drive Layers auf True gesetzt

        Dim OverlayList As New ArrayList

        'Remove not needed(cause not visibible) PoI overlays from  Selection 
        If bool_AddPOI = True Or boolFlightMode = True Then
        Else
            ' Unlike SelectPOIsAsync, measurement mode does not return here. The loop below still
            ' runs, skips the selection block, and still closes panels for each graphic.
            If bool_Measurement Then boolDoMeasure = True

            'Give me a list of overlay wehich i ma do the selection on!)
            Dim myOverlayList As List(Of GraphicsOverlay) = New List(Of GraphicsOverlay)
            ' SelectPOIsAsync sets ActFoundOverlay to identify results; this path does no
            ' identify, so it is cleared.
            ActFoundOverlay = Nothing

            ' bool3D picks the scene view or the map view; both branches do the same steps on the
            ' view they pick.
            If bool3D = True Then
                RemoveTimeSpanSymbols(True)
                For Each overlay As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                    overlay.ClearSelection()
                Next

                If Not IsNothing(TimerDrive) Then
                    If TimerDrive.IsEnabled = False Then
                        For Movingcount As Integer = 0 To myOverlayList.Count - 1
                            Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(myOverlayList(Movingcount))
                        Next
                    End If
                Else
                    For Movingcount As Integer = 0 To myOverlayList.Count - 1
                        Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(myOverlayList(Movingcount))
                    Next

                End If
            Else '2D

                RemoveTimeSpanSymbols(True)

                'Clear Selection in all overlays!
                For Each overlay As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                    overlay.ClearSelection()
                Next
                If Not IsNothing(TimerDrive) Then
                    If TimerDrive.IsEnabled = False Then
                        For Movingcount As Integer = 0 To myOverlayList.Count - 1
                            Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(myOverlayList(Movingcount))
                        Next
                    End If
                Else
                    For Movingcount As Integer = 0 To myOverlayList.Count - 1
                        Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(myOverlayList(Movingcount))
                    Next

                End If

            End If


            ' Graphics are handled in list order. The flags are not reset between items, so once
            ' boolFoundPOI turns True it stays True for the rest of the list.
            For Each mGRaphic In POI


                ' The outer check already excludes bool_AddPOI, so here only measurement mode
                ' skips the selection block.
                If bool_Measurement = False And bool_AddPOI = False Then

                    If bool3D Then
                        ' In 3D this message box appears once for each graphic in the list.
                        MessageBox.Show("3D Multiauswahl nicht getestet!")
                        Dim myGraphic = mGRaphic
                        ' A text symbol is taken as the drive label. Hitting one closes both
                        ' panels, removes the drive highlight and ends the whole call, so graphics
                        ' after it in the list are never processed.
                        If myGraphic.Symbol.GetType().Name = "TextSymbol" Then
                            'One for the Drive Textlabel 
                            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                            Member_MainWindows.FlyoutDrive.IsOpen = False

                            'clear heighlights Drive
                            Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                            'Flyout schliessen!
                            CloseFlyouts()
                            Exit Sub
                        Else
                            'selektierte Grafik markieren (cachen!)
                            If myGraphic.IsSelected Then
                                ' Selections were cleared above, so a graphic is already selected
                                ' only if it occurs earlier in the same list. For example, a
                                ' graphic listed twice is selected on the first pass and
                                ' deselected on the second. LoadPoiInfo below still runs after a
                                ' deselect.
                                myGraphic.IsSelected = False
                            Else
                                ' The resource's string form is parsed as an HTML colour into the
                                ' System.Drawing.Color that SelectionColor takes. The colour is
                                ' set on the graphic's own overlay.
                                myGraphic.GraphicsOverlay.SelectionColor = System.Drawing.ColorTranslator.FromHtml(Member_MainWindows.FindResource("Color_Map_SelectedPOI").ToString)
                                myGraphic.IsSelected = True
                                ' Stores the name of the first attribute key, not its value.
                                ActSelectedID = myGraphic.Attributes.Keys(0)
                                ' Marker codes are 1 for a point, 2 for a polyline and 3 for a
                                ' polygon. Any other symbol type leaves byte_AddMarkerArt at its
                                ' previous value.
                                If myGraphic.Symbol.GetType().Name = "SimpleMarkerSymbol" Then
                                    'Draw Point
                                    byte_AddMarkerArt = 1
                                ElseIf myGraphic.Symbol.GetType().Name = "SimpleFillSymbol" Then
                                    'Draw Polygon
                                    byte_AddMarkerArt = 3
                                ElseIf myGraphic.Symbol.GetType().Name = "SimpleLineSymbol" Then
                                    'Draw Pliine
                                    byte_AddMarkerArt = 2
                                End If
                            End If


                            'Click mit Identify bestimmen und angezeigt Grafiken merken und Werte an Flyout-Panel übergeben!
                            LoadPoiInfo(myGraphic)


                        End If
                    Else
                        ' This is the same sequence as the 3D branch, without the warning, and it
                        ' works on the map view.
                        Dim myGraphic = mGRaphic
                        'Lösche drivename 
                        If mGRaphic.Symbol.GetType().Name = "TextSymbol" Then
                            'One for the Drive Textlabel 
                            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                            Member_MainWindows.FlyoutDrive.IsOpen = False

                            'clear heighlights Drive

                            Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                            'Flyout schliessen!
                            CloseFlyouts()
                            Exit Sub
                        Else
                            'selektierte Grafik markieren (cachen!)
                            If mGRaphic.IsSelected Then
                                mGRaphic.IsSelected = False
                            Else
                                mGRaphic.GraphicsOverlay.SelectionColor = System.Drawing.ColorTranslator.FromHtml(Member_MainWindows.FindResource("Color_Map_SelectedPOI").ToString)
                                mGRaphic.IsSelected = True
                                ' myGraphic and mGRaphic are the same object, so the ID belongs to
                                ' the graphic just selected.
                                ActSelectedID = myGraphic.Attributes.Keys(0)
                                If mGRaphic.Symbol.GetType().Name = "SimpleMarkerSymbol" Then
                                    'Draw Point
                                    byte_AddMarkerArt = 1
                                ElseIf mGRaphic.Symbol.GetType().Name = "SimpleFillSymbol" Then
                                    'Draw Polygon
                                    byte_AddMarkerArt = 3
                                ElseIf mGRaphic.Symbol.GetType().Name = "SimpleLineSymbol" Then
                                    'Draw Pliine
                                    byte_AddMarkerArt = 2
                                End If
                            End If

                            'Click mit Identify bestimmen und angezeigt Grafiken merken und Werte an Flyout-Panel übergeben!
                            LoadPoiInfo(myGraphic)

                        End If
                    End If

                End If

                ' The statistics chart is collapsed on every pass, whether or not anything was
                ' found.
                If Member_MainWindows.SP_ChartStatistik.Visibility <> Visibility.Collapsed Then Member_MainWindows.SP_ChartStatistik.Visibility = Visibility.Collapsed

                ' This check runs after each graphic, so panels can open and close several times
                ' while the list is walked. Their final state follows the last item processed.
                If boolFoundPOI = True Then
                    Member_MainWindows.FlyoutPoiInfo.IsOpen = True
                    If boolShowTimeline = True Then

                        If Not Member_MainWindows.FlyoutDrive.IsOpen Then Member_MainWindows.FlyoutDrive.IsOpen = True
                    End If
                Else
                    ' With no TimerDrive, or a stopped one, an empty result closes both panels and
                    ' removes the drive highlight from the active view. An enabled timer leaves
                    ' them as they are.
                    If Not IsNothing(TimerDrive) Then
                        If TimerDrive.IsEnabled = False Then
                            '***********************
                            'clear heighlights Drive
                            '***********************

                            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                            Member_MainWindows.FlyoutDrive.IsOpen = False

                            If bool3D Then
                                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                            Else
                                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)

                            End If

                        End If
                    Else
                        ' The outcome matches the stopped-timer case; the IsOpen checks only skip
                        ' setting panels that are already closed.
                        If Member_MainWindows.FlyoutPoiInfo.IsOpen Then Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                        If Member_MainWindows.FlyoutDrive.IsOpen Then Member_MainWindows.FlyoutDrive.IsOpen = False
                        If bool3D Then
                            Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                        Else
                            Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)

                        End If
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Tap on the map (2D or 3D view): identifies the graphics under the tapped point in the view
    ''' that is shown, keeps the hit overlays in ActFoundOverlay (the last non-empty result also in
    ''' LastFoundOverlay, which the drive replay falls back on), marks the topmost graphic and loads
    ''' its infos into the POI panel. A tap on nothing closes the panels unless a drive replay runs.
    ''' </summary>
    Public Async Sub SelectPOIsAsync(e As GeoViewInputEventArgs)

        ' Resetting before the identify keeps a True left over from an earlier tap from reopening
        ' the panels.
        boolFoundPOI = False
        boolShowTimeline = False

        ' Adding POIs and flight mode ignore taps entirely.
        If bool_AddPOI = True Or boolFlightMode = True Then Exit Sub
        ' In measurement mode a tap only arms the measurement.
        If bool_Measurement Then
            boolDoMeasure = True
            Exit Sub
        End If

        ' GeoView is the common base of MapView and SceneView, so the rest of the method runs
        ' unchanged for both views.
        Dim myView As GeoView
        If bool3D = True Then
            myView = Member_Page_Gmap.MySceneView
        Else
            myView = Member_Page_Gmap.myMapView
        End If

        RemoveTimeSpanSymbols(True)
        For Each overlay As GraphicsOverlay In myView.GraphicsOverlays
            overlay.ClearSelection()
        Next

        ' The identify uses a tolerance of 10 around the tap, requests no popups and returns at
        ' most one graphic per overlay. results(0).Graphics(0) is therefore the single hit of the
        ' first overlay in the result list.
        Dim results As IReadOnlyList(Of IdentifyGraphicsOverlayResult) = Await myView.IdentifyGraphicsOverlaysAsync(e.Position, 10, False, 1)
        ActFoundOverlay = results
        If results.Count > 0 Then LastFoundOverlay = results

        ' Both counts are checked before indexing, covering an empty result list and an overlay
        ' result without graphics.
        If results.Count > 0 AndAlso results(0).Graphics.Count > 0 Then
            Dim myGraphic As Graphic = results(0).Graphics(0)
            ' A text symbol is the drive label: it closes both panels and the drive highlight.
            If myGraphic.Symbol.GetType().Name = "TextSymbol" Then
                Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                Member_MainWindows.FlyoutDrive.IsOpen = False
                myView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                CloseFlyouts()
                Exit Sub
            End If

            ' There is no toggle here. All selections were cleared above, so the hit graphic is
            ' always selected.
            myGraphic.GraphicsOverlay.SelectionColor = System.Drawing.ColorTranslator.FromHtml(Member_MainWindows.FindResource("Color_Map_SelectedPOI").ToString)
            myGraphic.IsSelected = True
            ActSelectedID = myGraphic.Attributes.Keys(0)
            ' Marker codes as in SelectPOIsAsync_Auswahl: 1 point, 2 polyline, 3 polygon.
            If myGraphic.Symbol.GetType().Name = "SimpleMarkerSymbol" Then
                byte_AddMarkerArt = 1
            ElseIf myGraphic.Symbol.GetType().Name = "SimpleFillSymbol" Then
                byte_AddMarkerArt = 3
            ElseIf myGraphic.Symbol.GetType().Name = "SimpleLineSymbol" Then
                byte_AddMarkerArt = 2
            End If

            LoadPoiInfo(myGraphic)
        End If

        ' boolFoundPOI was reset at the start, so it is True only if a call after the reset raised
        ' it. A tap on nothing never reaches LoadPoiInfo, and a tap on a text label returns before
        ' it.
        If boolFoundPOI = True Then
            Member_MainWindows.FlyoutPoiInfo.IsOpen = True
            ' The drive panel opens only when the timeline flag was raised as well.
            If boolShowTimeline = True AndAlso Not Member_MainWindows.FlyoutDrive.IsOpen Then Member_MainWindows.FlyoutDrive.IsOpen = True
        ElseIf IsNothing(TimerDrive) OrElse TimerDrive.IsEnabled = False Then
            ' While a drive replay runs, the open panels and the drive highlight are kept.
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
            Member_MainWindows.FlyoutDrive.IsOpen = False
            myView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
        End If

    End Sub
#End Region


    ''' <summary>
    ''' Returns True when the found level is at least the required one, or when admin mode is on.
    ''' Otherwise it shows a dialog, waits for OK and returns False. Levels 1, 2 and 3 map to tier
    ''' labels, and 0 means no license.
    ''' </summary>
    Public Async Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        Dim CheckString1 As String
        Dim CheckString2 As String

        ' For example, found 1 and required 3 with admin mode off enters this block. Found 3 and
        ' required 2 goes straight to Return True.
        If FindVersion < RequiredVersion And boolAdminMode = False Then

            ' The Long is matched against string cases through implicit conversion. This gives the
            ' label of the required tier.
            Select Case RequiredVersion
                Case "1"
                    CheckString1 = "GalriTix|Lite"
                Case "2"
                    CheckString1 = "GalriTix|Basic"
                Case "3"
                    CheckString1 = "GalriTix|Pro"
            End Select


            ' This gives the label of the found tier, which only the upgrade message uses.
            Select Case FindVersion
                Case "1"
                    CheckString2 = "GalriTix|Lite"
                Case "2"
                    CheckString2 = "GalriTix|Basic"
                Case "3"
                    CheckString2 = "GalriTix|Pro"
            End Select

            Dim mySettings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings
            mySettings.AffirmativeButtonText = "Ok"
            ' With both animations off, the dialog appears and closes at once.
            mySettings.AnimateHide = False
            mySettings.AnimateShow = False

            ' DialogManager shows the dialog inside this window, so the main window has to be a
            ' MetroWindow.
            Dim myWin As MetroWindow = Application.Current.MainWindow
            ' Level 0 gets a message asking for a license of the required tier. Any other lower
            ' level gets an upgrade message naming both tiers; found 1 and required 3 names the
            ' Lite and Pro labels.
            If FindVersion = "0" Then ' No GalriTix Version
                Await DialogManager.ShowMessageAsync(myWin,
                            "Funktion nicht freigeschaltet",
                            "Diese Funktionalität steht Ihnen leider nicht zur Verfügung!" +
                            vbNewLine + "Sie benötigen eine GalriTix-Lizenz " + CheckString1 + " um diese und weitere praktische Funktionen im vollen Umfang nutzen zu können.", MessageDialogStyle.Affirmative, mySettings)
                Return False
            Else
                Await DialogManager.ShowMessageAsync(myWin,
                            "Funktion nicht freigeschaltet",
                            "Diese Funktionalität steht Ihnen mit Ihrer Version (" + CheckString2 + ") leider nicht zur Verfügung!" +
                            vbNewLine + "Aktualisieren Sie Ihre Version auf " + CheckString1 + " um diese und weitere praktische Funktionen im vollen Umfang nutzen zu können.", MessageDialogStyle.Affirmative, mySettings)

                Return False

            End If

        End If

        ' This is reached when the level suffices or admin mode is on.
        Return True
    End Function


End Module
