' Loads one day of vehicle tracking for the active client from SQL Server and rebuilds the
' tracking view: a checkbox with a time span for each vehicle, plus two map overlays per vehicle,
' one of coloured circles and one of plate labels. The selected combo text is the day; a first
' query lists the vehicles, then three more queries per vehicle fetch its first timestamp, its
' last timestamp and its ordered points. Graphics per vehicle go into shared dictionaries keyed by
' Counter_TrackingFahrzeuge, and the longest track sets the range of Slider_TrackingDrive. Plates
' that were unchecked stay unchecked after a reload.
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports VB = Microsoft.VisualBasic
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Data
Imports MahApps.Metro
Imports System.Data.SqlClient
Imports dinob.Base
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.UI.Editing
Imports Esri.ArcGISRuntime.Geometry.GeodeticCurveType
Imports Esri.ArcGISRuntime.Tasks
Imports MahApps.Metro.Controls
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Defaults

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' sender must be the day ComboBox, since it is cast with DirectCast below and would throw
    ''' otherwise; boolSetMaximumSlider = True moves the slider to its end and skips zooming, the
    ''' timer setup and the legend update.
    ''' </summary>
    Private Sub RefreshTracking(sender As Object, Optional boolSetMaximumSlider As Boolean = False)
        Dim TmpGraphicOverlay As GraphicsOverlay
        Dim TmpGraphicOverlaySymbol As GraphicsOverlay
        Dim lstOverlays As New List(Of GraphicsOverlay)

        'Fahrzeug-Icons als Point
        TmpGraphicOverlay = New GraphicsOverlay
        'Fahrzeugkennzeichen in blaue Box
        Dim tmpGraphicOverlaySymbolText = New GraphicsOverlay
        'Markersymbol Fahrzeugkennzeichen
        TmpGraphicOverlaySymbol = New GraphicsOverlay

        Dim lstEinsatztypen As New List(Of String)

        ' Reset so that only vehicles loaded by this call can become the one with the most points.
        HighestIndex = 0

        'Flyouts schließen
        If cboTracking.SelectedIndex <> -1 Then
            ' Flyouts are closed only when a day is selected; the tracking flyout itself is
            ' reopened further down.
            Member_MainWindows.FlyoutLegende.IsOpen = False
            Member_MainWindows.FlyoutDrive.IsOpen = False
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
        End If

        ' Removes the previous tracking graphics before new overlays are added, so overlays from
        ' an earlier day do not pile up on the map.
        ClearAllTracking()

        Dim SQL As String
        Dim box As ComboBox = DirectCast(sender, ComboBox)

        'CheckBoxen der nicht angehakten Kennzeichen
        Dim lstCheckedBoxes As New List(Of CheckBox)
        'Nicht angehakte Kennzeichen in Liste aufnehmen
        Dim lstCheckedKennzeichen As New List(Of String)
        ' The unchecked plates are read before the panel is cleared, so the user's choices can be
        ' carried over to the rebuilt checkboxes.
        For Index = 0 To SP_Tracking.Children.Count - 1
            Dim TmpCheckBox As UIElement = SP_Tracking.Children(Index)
            If TmpCheckBox.GetType.Name = "CheckBox" Then
                Dim TmpCheckBoxProperties As CheckBox = TmpCheckBox
                If Not TmpCheckBoxProperties.IsChecked Then
                    lstCheckedKennzeichen.Add(TmpCheckBoxProperties.Content)
                End If
            End If
        Next
        ' Every existing checkbox and time label is removed; the loop below recreates them in the
        ' same order as the vehicle query.
        SP_Tracking.Children.Clear()

        If Not IsNothing(box.SelectedItem) Then

            ' The banner, the dimmed map and the disabled flyout signal that loading is under way,
            ' because the queries below run on the UI thread.
            TeBloLoadTracking.Text = "Trackingdaten werden geladen..."
            brdLoadTracking.Visibility = Visibility.Visible
            Member_Page_Gmap.myMapView.Opacity = 0.5
            FlyoutTrackingDrive.Opacity = 0.5
            FlyoutTrackingDrive.IsEnabled = False
            cboTracking.IsDropDownOpen = False
            'Control-Aktualisierung erzwingen
            For i As Integer = 0 To 3
                ' Pumping the message queue four times with short sleeps lets WPF render the
                ' banner before the blocking queries start.
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Next

            'FahrzeugID auswählen
            SQL = "SELECT tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID
        FROM tblFahrzeugeundGeräte INNER JOIN tblTeleTracking ON tblFahrzeugeundGeräte.FuGID = tblTeleTracking.FuGID
        WHERE (tblTeleTracking.ClientID = " & lngActClientID & ") AND (CONVERT(varchar, tblTeleTracking.Zeitstempel, 104) = @Datum)
        GROUP BY tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID
        ORDER BY tblFahrzeugeundGeräte.Kennzeichen"

            ' The day is compared as text: SQL Server style 104 formats the timestamp as
            ' dd.mm.yyyy, so the combo item must use exactly that format to match.
            Dim cmd As New SqlClient.SqlCommand(SQL, conn_SQL)
            cmd.Parameters.AddWithValue("@Datum", CStr(box.Items(box.SelectedIndex)))
            Dim rd As SqlClient.SqlDataReader
            rd = cmd.ExecuteReader()

            Dim lngFuGID As Long
            Dim StartDate As Date
            Dim EndDate As Date
            Dim dtmStartFirst As New Date
            Dim dtmEndLast As New Date
            Dim pb As PolylineBuilder

            Dim intMaxTrackingPoints As Integer = 0

            'Liste aller tracking-FuGID

            While rd.Read
                ' Column 1 is FuGID and column 0 is the plate, following the SELECT order of the
                ' vehicle query.
                lngFuGID = CLng(rd.GetValue(1))

                'Erster Wert des Tages
                SQL = "SELECT TOP 1(tblTeleTracking.Zeitstempel) AS ErsterWertvonZeitstempel
            FROM tblTeleTracking
            GROUP BY [zeitstempel], tblTeleTracking.FuGID
            HAVING(((Convert(varchar, [zeitstempel], 104)) = @Datum) AND ((tblTeleTracking.FuGID)=" & lngFuGID & "))
            ORDER BY tblTeleTracking.Zeitstempel"

                Dim cmd_StartEnd As New SqlClient.SqlCommand(SQL, conn_SQL)
                cmd_StartEnd.Parameters.AddWithValue("@Datum", CStr(box.Items(box.SelectedIndex)))
                Dim rd_StartEnd As SqlClient.SqlDataReader
                rd_StartEnd = cmd_StartEnd.ExecuteReader()

                While rd_StartEnd.Read
                    ' TOP 1 returns at most one row, so the loop reads a single value; with no
                    ' row, StartDate keeps whatever it already held.
                    StartDate = rd_StartEnd.GetValue(0)
                End While
                rd_StartEnd.Close()

                'Aktuell ältestes Datum
                If dtmStartFirst = Date.MinValue Then
                    dtmStartFirst = StartDate
                ElseIf StartDate < dtmStartFirst Then
                    dtmStartFirst = StartDate
                End If


                'Letzter Wert des Tages
                SQL = "SELECT TOP 1(tblTeleTracking.Zeitstempel) AS ErsterWertvonZeitstempel
            FROM tblTeleTracking
            GROUP BY [zeitstempel], tblTeleTracking.FuGID
            HAVING (((convert(varchar,[zeitstempel],104)) = @Datum) AND ((tblTeleTracking.FuGID)=" & lngFuGID & "))
            ORDER BY tblTeleTracking.Zeitstempel DESC"

                Dim cmd_EndDate As New SqlClient.SqlCommand(SQL, conn_SQL)
                cmd_EndDate.Parameters.AddWithValue("@Datum", CStr(box.Items(box.SelectedIndex)))
                Dim rd_EndDate As SqlClient.SqlDataReader
                rd_EndDate = cmd_EndDate.ExecuteReader()

                While rd_EndDate.Read
                    EndDate = rd_EndDate.GetValue(0)
                End While
                rd_EndDate.Close()

                'Aktuell jüngstes Datum
                If dtmEndLast = Date.MinValue Then
                    dtmEndLast = EndDate
                ElseIf EndDate > dtmEndLast Then
                    dtmEndLast = EndDate
                End If

                'CheckBox für Fahrzeug erzeugen
                Dim TmpCheckBox As New CheckBox

                'Add checked state on opening flyout
                If lstCheckedKennzeichen.Contains(rd.GetValue(0)) Then
                    lstCheckedBoxes.Add(TmpCheckBox)
                End If

                TmpCheckBox.IsChecked = True
                TmpCheckBox.Margin = New Windows.Thickness(15, 0, 0, 0)
                TmpCheckBox.Content = rd.GetValue(0)
                ' The tag ties the checkbox to the same counter that names this vehicle's overlays
                ' and keys its dictionary entries.
                TmpCheckBox.Tag = Counter_TrackingFahrzeuge
                AddHandler TmpCheckBox.Click, AddressOf ShowTrackingKFZ
                SP_Tracking.Children.Add(TmpCheckBox)

                Dim TmpTextBlock As New TextBlock
                ' Shows the vehicle's first and last time of the day under its checkbox, for
                ' example "07:12 - 15:40 Uhr".
                TmpTextBlock.Text = StartDate.ToShortTimeString & " - " & EndDate.ToShortTimeString & " Uhr"
                TmpTextBlock.Foreground = cyneren.base.Colors.Default_Gray
                TmpTextBlock.Margin = New Windows.Thickness(39, 0, 0, 5)
                TmpTextBlock.FontSize = 10
                SP_Tracking.Children.Add(TmpTextBlock)


                'Fahrzeug-Icons als Point
                pb = New PolylineBuilder(SpatialReferences.Wgs84)

                ' Points are ordered by time, so the polyline vertices and the order of graphics
                ' in the overlay follow the vehicle's path.
                SQL = "SELECT tblTeleTracking.TeleTrackingID, tblTeleTracking.Zeitstempel, tblTeleTracking.X, tblTeleTracking.Y, tblTeleTracking.Geschwindigkeit, tblTeleTracking.Hoehe, tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID,
            tblTeleTracking.TeleEinsatzTypID, tblTeleTracking.StrassenID, tblTeleTrackingGeraet.Zusatzinfo, tblTeleEinsatzTypStatic.EinsatzTyp
            FROM tblFahrzeugeundGeräte INNER JOIN tblTeleTracking ON tblFahrzeugeundGeräte.FuGID = tblTeleTracking.FuGID INNER JOIN tblTeleTrackingGeraet ON tblTeleTracking.TeleTrackingID = tblTeleTrackingGeraet.TeleTrackingID INNER JOIN tblTeleEinsatzTypStatic ON tblTeleTracking.TeleEinsatzTypID = tblTeleEinsatzTypStatic.TeleEinsatzTyp
            WHERE (tblTeleTracking.ClientID = " & lngActClientID & ") AND (CONVERT(varchar, tblTeleTracking.Zeitstempel, 104) = @Datum)
            GROUP BY tblTeleTracking.TeleTrackingID, tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID, tblTeleTracking.Zeitstempel, tblTeleTracking.X, tblTeleTracking.Y, tblTeleTracking.Geschwindigkeit, tblTeleTracking.Hoehe, tblTeleTracking.TeleEinsatzTypID, tblTeleTracking.StrassenID, tblTeleTrackingGeraet.Zusatzinfo, tblTeleEinsatzTypStatic.EinsatzTyp
            HAVING (tblTeleTracking.FuGID = " & lngFuGID & ")
            ORDER BY tblTeleTracking.Zeitstempel"
                Dim cmd_Trackings As New SqlClient.SqlCommand(SQL, conn_SQL)
                cmd_Trackings.Parameters.AddWithValue("@Datum", CStr(box.Items(box.SelectedIndex)))
                Dim rd_Trackings As SqlClient.SqlDataReader
                rd_Trackings = cmd_Trackings.ExecuteReader()

                'Only first graphic of each FuG showing on setup
                Dim boolFirstGraphicVisibility As Boolean
                ' Only the first point and its label start visible; every later graphic of this
                ' vehicle is added hidden.
                boolFirstGraphicVisibility = True

                'Necessary for calculating the FuG with the most points
                Dim intCounter_TrackingPointsWithFuG As Integer = 0

                While rd_Trackings.Read

                    'List with all Einsatztypen
                    Dim strEinsatztyp As String = rd_Trackings.GetValue(11)
                    ' An operation type seen for the first time gets grey #737373 and is stored,
                    ' so later rows and vehicles reuse the same brush.
                    If DicTeleEinsatzTypColors.ContainsKey(strEinsatztyp) = False Then
                        DicTeleEinsatzTypColors.Add(strEinsatztyp, New BrushConverter().ConvertFrom("#737373"))
                    End If

                    Dim Hex_Grey As SolidColorBrush = DicTeleEinsatzTypColors(strEinsatztyp)
                    ' Only R, G and B are copied, so the marker colour is always fully opaque,
                    ' whatever alpha the brush has.
                    Dim Transform_Grey As System.Drawing.Color = System.Drawing.Color.FromArgb(Hex_Grey.Color.R, Hex_Grey.Color.G, Hex_Grey.Color.B)


                    ' Collects the distinct operation types in the order they are first seen; this
                    ' list is passed to UpdateTrackingLegende at the end.
                    If Not lstEinsatztypen.Contains(strEinsatztyp) Then
                        lstEinsatztypen.Add(strEinsatztyp)
                    End If

                    'Punkt als Grafik
                    Dim mp As New MapPoint(CDbl(Replace(rd_Trackings.GetValue(3), ".", ",")) / 6000000, CDbl(Replace(rd_Trackings.GetValue(2), ".", ",")) / 6000000, SpatialReferences.Wgs84)
                    pb.AddPoint(mp)

                    Dim picTimePoi As SimpleMarkerSymbol = New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, Transform_Grey, 30)
                    picTimePoi.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(FindResource("Default_Black").color.ToString), 2)

                    'Mappoint zu Graphics hinzufügen       
                    Dim tmpGraphic As New Graphic(mp, picTimePoi)
                    ' The Id is set on every row with the same value; an overlay of a vehicle with
                    ' no rows keeps no Id, and VB.Left of Nothing gives "", so it is treated as a
                    ' point overlay below.
                    TmpGraphicOverlay.Id = "TrackingPoints_" & Counter_TrackingFahrzeuge
                    tmpGraphic.IsVisible = boolFirstGraphicVisibility

                    ' The key is the TeleTrackingID. The value joins the fields with pipes in a
                    ' fixed order: ID, time, literal 2, X, Y, speed, literal Tracking, height,
                    ' plate, FuGID, type ID, street ID, extra info, type name. Code that splits
                    ' this value relies on that order.
                    tmpGraphic.Attributes.Add(rd_Trackings.GetValue(0), rd_Trackings.GetValue(0) & "|" & rd_Trackings.GetValue(1) & "|" & "2" & "|" & rd_Trackings.GetValue(2) & "|" & rd_Trackings.GetValue(3) & "|" & rd_Trackings.GetValue(4) & "|Tracking|" & rd_Trackings.GetValue(5) & "|" & rd_Trackings.GetValue(6) & "|" & rd_Trackings.GetValue(7) & "|" & rd_Trackings.GetValue(8) & "|" & rd_Trackings.GetValue(9) & "|" & rd_Trackings.GetValue(10) & "|" & rd_Trackings.GetValue(11))
                    TmpGraphicOverlay.Graphics.Add(tmpGraphic)

                    'Fahrzeugkennzeichen in klobiger Textsybol zeichnen
                    Dim tmpPictureMarker_KFZ As New TextSymbol(rd_Trackings.GetValue(6), System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Center, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Middle)
                    tmpPictureMarker_KFZ.BackgroundColor = System.Drawing.Color.White
                    ' The label is offset by 16 on Y, so it sits apart from the 30-pixel circle
                    ' drawn at the same point.
                    tmpPictureMarker_KFZ.OffsetY = 16
                    Dim tmpGraphic_TextBox As New Graphic(mp, tmpPictureMarker_KFZ)
                    tmpGraphic_TextBox.IsVisible = boolFirstGraphicVisibility
                    TmpGraphicOverlaySymbol.Id = "TrackingSymbols_" & Counter_TrackingFahrzeuge
                    TmpGraphicOverlaySymbol.Graphics.Add(tmpGraphic_TextBox)

                    'Visibility nur für die ersten Grafiken aktiv:
                    boolFirstGraphicVisibility = False
                    ' Counter_TrackingAllPoi counts points over all vehicles and keeps growing
                    ' across vehicles; the per-vehicle count is kept separately below.
                    Counter_TrackingAllPoi += 1

                    'Temp tracking points to check which FuG has got the most in total
                    intCounter_TrackingPointsWithFuG += 1
                End While
                rd_Trackings.Close()

                'RecordID für Maximum setzen
                If intCounter_TrackingPointsWithFuG > intMaxTrackingPoints Then
                    intMaxTrackingPoints = intCounter_TrackingPointsWithFuG
                    HighestIndex = Counter_TrackingFahrzeuge
                End If

                'GraphicsOverlay zu Auflistung hinzufügen
                lstOverlays.Add(TmpGraphicOverlay)
                lstOverlays.Add(TmpGraphicOverlaySymbol)

                ' A copy of the list is stored in the dictionary, so replacing the list below does
                ' not change the entry. Dictionary.Add throws on a key that already exists, so
                ' each counter value may be used only once.
                lstMappoints_TrackingDrive.AddRange(TmpGraphicOverlay.Graphics)
                'Bereits angezeigte Mappoints zu Dictionary hinzufügen
                DicMappoints_TrackingDrive.Add(Counter_TrackingFahrzeuge, New List(Of Graphic)(lstMappoints_TrackingDrive))

                lstMappoints_TrackingSymbols.AddRange(TmpGraphicOverlaySymbol.Graphics)
                'Bereits angezeigte Mappoints (KFZ-Symbole) zu Dictionary hinzufügen
                DicMappoints_TrackingSymbols.Add(Counter_TrackingFahrzeuge, New List(Of Graphic)(lstMappoints_TrackingSymbols))

                'MaxTogether für Sliderlänge entfernen und auf neuesten Wert updaten
                If Counter_TrackingMaxTogether <= lstMappoints_TrackingDrive.Count Then
                    Counter_TrackingMaxTogether = lstMappoints_TrackingDrive.Count
                End If

                ' New lists and overlays for the next vehicle, so each dictionary entry and each
                ' overlay holds only one vehicle's graphics.
                lstMappoints_TrackingDrive = New List(Of Graphic)
                lstMappoints_TrackingSymbols = New List(Of Graphic)
                TmpGraphicOverlay = New GraphicsOverlay
                TmpGraphicOverlaySymbol = New GraphicsOverlay

                Counter_TrackingFahrzeuge += 1
            End While
            rd.Close()

            'Alle GraphicsOverlay den Karten zuweisen
            For Index = 0 To lstOverlays.Count - 1
                ' Point overlays are added first and label overlays in a second pass, so every
                ' label lies above all the circles and not only above its own vehicle's circles.
                If Not VB.Left(lstOverlays(Index).Id, 16) = "TrackingSymbols_" Then
                    If bool3D Then
                        Member_Page_Gmap.MySceneView.GraphicsOverlays.Add(lstOverlays(Index))
                    Else
                        Member_Page_Gmap.myMapView.GraphicsOverlays.Add(lstOverlays(Index))
                    End If
                End If
            Next
            'Bei Symbolen ZStack beachten
            For Index = 0 To lstOverlays.Count - 1
                If VB.Left(lstOverlays(Index).Id, 16) = "TrackingSymbols_" Then
                    If bool3D Then
                        Member_Page_Gmap.MySceneView.GraphicsOverlays.Add(lstOverlays(Index))
                    Else
                        Member_Page_Gmap.myMapView.GraphicsOverlays.Add(lstOverlays(Index))
                    End If
                End If
            Next


            TeBlo_TrackingVon.Text = dtmStartFirst.ToLongTimeString
            TeBlo_TrackingBis.Text = dtmEndLast.ToLongTimeString
            ' The range runs from 1 to the longest track minus one; the Tag keeps the day's
            ' overall start and end as "start|end".
            Slider_TrackingDrive.Maximum = Counter_TrackingMaxTogether - 1
            Slider_TrackingDrive.Minimum = 1
            Slider_TrackingDrive.Tag = dtmStartFirst & "|" & dtmEndLast

            If boolSetMaximumSlider = True Then
                Slider_TrackingDrive.Value = 0
                ' Adding 0, 1, 2, … grows the value quickly while WPF clamps it to Maximum. With
                ' Maximum 4 it goes 0, 1, 3, then clamps to 4, so it ends at the last step.
                For Add = 0 To Counter_TrackingMaxTogether - 1
                    Slider_TrackingDrive.Value += Add
                Next
            Else
                ' Because Minimum is 1, WPF coerces this 0 up to 1, the first step.
                Slider_TrackingDrive.Value = 0
            End If

            brdLoadTracking.Visibility = Visibility.Collapsed
            Member_Page_Gmap.myMapView.Opacity = 1
            FlyoutTrackingDrive.Opacity = 1
            FlyoutTrackingDrive.IsEnabled = True
            FlyoutTrackingDrive.IsOpen = True

            ' The buttons, the auto-refresh state and the timer apply only when at least one
            ' vehicle has data for the day.
            If SP_Tracking.Children.Count > 0 Then
                SP_TrackingButtons.Visibility = Visibility.Visible

                chkAutoRefresh.IsChecked = boolAutoloadTracking

                'Add timer for tracking autoloading
                If boolAutoloadTracking = True And IsNothing(TimerTrackingAutoload) And boolSetMaximumSlider = False Then
                    TimerTrackingAutoload = New DispatcherTimer()
                    AddHandler TimerTrackingAutoload.Tick, AddressOf TimerTrackingAutoload_Tick
                    ' A zero interval makes the first tick fire as soon as the dispatcher gets to
                    ' it.
                    TimerTrackingAutoload.Interval = (New TimeSpan(0, 0, 0, 0))
                    TimerTrackingAutoload.Start()
                End If

                boolTracking = True ' Workaround because extended scale watcher makes some strange things in tracking view -> should become handles different
            End If


            ' In the maximum-slider refresh, boxes recorded as previously unchecked are unchecked
            ' and passed to ShowTrackingKFZ. The sub then returns without zooming or updating the
            ' legend.
            If boolSetMaximumSlider = True Then
                For Index = 0 To lstCheckedBoxes.Count - 1
                    lstCheckedBoxes(Index).IsChecked = False
                    ShowTrackingKFZ(lstCheckedBoxes(Index), Nothing)
                Next
                Exit Sub

            Else
                If bool3D = True Then
                    For Each lay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                        If lay.Id = "TrackingPoints_0" Then
                            ' An overlay without graphics has a NaN extent, so the camera is moved
                            ' only when the first vehicle's overlay has points.
                            If Not lay.Extent.XMax.ToString = "NaN" Then
                                ' The message queue is pumped until the scene has finished
                                ' drawing, so the camera move is not lost to a draw still running.
                                Do While Member_Page_Gmap.MySceneView.DrawStatus = DrawStatus.InProgress
                                    System.Windows.Forms.Application.DoEvents()
                                Loop

                                Dim animationDuration = New TimeSpan(0, 0, 0, 0, 400)

                                ' The camera looks straight at the centre of the extent from an
                                ' altitude of 5000, with heading, pitch and roll all 0, and moves
                                ' there in 400 ms.
                                Dim camera As New Camera((lay.Extent.YMax + lay.Extent.YMin) / 2, (lay.Extent.XMax + lay.Extent.XMin) / 2, 5000, 0.0, 0.0, 0.0)
                                'drive to the new camera
                                Member_Page_Gmap.MySceneView.SetViewpointCameraAsync(camera, animationDuration)
                            End If

                        Else
                            ' Selection is cleared on every overlay except the first vehicle's
                            ' points overlay.
                            lay.ClearSelection()
                        End If
                    Next

                Else
                    For Each lay In Member_Page_Gmap.myMapView.GraphicsOverlays
                        If lay.Id = "TrackingPoints_0" Then
                            If Not lay.Extent.XMax.ToString = "NaN" Then
                                ' Waits until the map has loaded before setting the viewpoint.
                                Do While Member_Page_Gmap.myMapView.Map.LoadStatus = Esri.ArcGISRuntime.LoadStatus.Loading
                                    System.Windows.Forms.Application.DoEvents()
                                Loop

                                'Set fixed Zoomfactor for bad-zooming legend during tracking -> Only if graphicslayer is a point, a line has a zeromeasurement for width/height (see below)
                                If lay.Extent.Height = 0 Then
                                    Member_Page_Gmap.myMapView.SetViewpointAsync(New Viewpoint(lay.Extent.GetCenter(), 5000))
                                Else
                                    ' Fits the view to the extent of all points, with 200 of
                                    ' padding around it.
                                    Member_Page_Gmap.myMapView.SetViewpointGeometryAsync(lay.Extent, 200)
                                End If
                            End If
                        Else
                            lay.ClearSelection()
                        End If
                    Next
                End If
            End If


            ' In the normal refresh these boxes stay checked while ShowTrackingKFZ runs for each
            ' of them.
            For Index = 0 To lstCheckedBoxes.Count - 1
                ShowTrackingKFZ(lstCheckedBoxes(Index), Nothing)
            Next

            ' Called only in the normal refresh, with the distinct operation types of all loaded
            ' points.
            UpdateTrackingLegende(lstEinsatztypen)
        End If
    End Sub

End Class
