' Shows the GPS tracks of a client's vehicles for one chosen day on an ArcGIS map and lets the
' user replay them with a slider. Choosing a date, pressing refresh or a timer tick runs
' RefreshTracking. It clears the previous overlays, reads each vehicle's first and last timestamp
' and all of the day's points from vw_TeleTracking, and builds one point overlay and one label
' overlay per vehicle. The per-vehicle graphic lists, stored under a 0-based vehicle index, are
' the shared state that ShowTimeSpanTracking walks whenever the slider moves. LoadPoiInfo, given
' one point graphic, splits the pipe-joined attribute string written during loading and fills the
' sensor panel. Per-vehicle check boxes and hidden toggle switches control overlay visibility and
' carry the hidden state across refreshes.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports cyneren.base
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports DbType = System.Data.DbType
Imports HorizontalAlignment = System.Windows.HorizontalAlignment
Imports ToolTip = System.Windows.Controls.ToolTip
Imports VerticalAlignment = System.Windows.VerticalAlignment


Partial Public Class MainPage_Fahrzeugortung

    ''' <summary>
    ''' Shared page descriptor handed to PageLoadStartParameter and PageVisibleChange_ToVisible;
    ''' ObjPage points back at this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(65) With {.lngSourceID = 12, .lngAreaID = Nothing, .strTableIDField = "", .ObjPage = Me}
    ''' <summary>
    ''' Fixed 30-second reload timer, started and stopped only in chkAutoRefresh_Click; its Tick
    ''' handler is attached once in Page_Initialized.
    ''' </summary>
    Private TimerRefreshTracking As New Threading.DispatcherTimer() 'Timer für Zeitintervall

    Public boolAllowChanges As Boolean
    Public boolDontAllowSelectionChange As Boolean
    Public lngActTeleGPSID As Long
    Public DGFlexi As DataGrid
    ''' <summary>
    ''' Replay timer; Drive_Start_Click replaces it with a new instance on each start, so the field
    ''' always refers to the timer that Drive_Stop_Click has to stop.
    ''' </summary>
    Private TimerDrive As New Threading.DispatcherTimer() 'Timer für Zeitintervall
    Private TimerShowTimestampLabel As New Threading.DispatcherTimer() 'Timer für Zeitintervall

    Public boolChangeSliderValue As Boolean

    Private boolStart As Boolean
    Private DataAdapter_Tracking As SqlDataAdapter
    Private DataTable_Tracking As DataTable


    'Tracking
    Private TimerTrackingAutoload As Threading.DispatcherTimer 'Timer für Zeitintervall  Autoload
    Private TimerTrackingDrive As Threading.DispatcherTimer 'Timer für Zeitintervall  Abspielen
    ''' <summary>
    ''' Maps the 0-based vehicle index (the same number used in overlay Ids and control Tags) to
    ''' that vehicle's point graphics in time order. ShowTimeSpanTracking looks keys up as
    ''' 0..Count-1, which holds because ClearAllTracking resets the counter and RefreshTracking adds
    ''' one key per vehicle.
    ''' </summary>
    Private DicMappoints_TrackingDrive As New Dictionary(Of Long, List(Of Graphic)) 'Dic verwaltet die Points der PoligonLinie
    ''' <summary>
    ''' Scratch list for the vehicle being built; RefreshTracking copies it into the dictionary and
    ''' then replaces it.
    ''' </summary>
    Private lstMappoints_TrackingDrive As List(Of Graphic) 'Sammelt die Points der PoligonLinie
    ''' <summary>
    ''' Label graphics per vehicle index, parallel to DicMappoints_TrackingDrive: entry c of both
    ''' lists sits on the same map point, so their visibility is switched pairwise.
    ''' </summary>
    Private DicMappoints_TrackingSymbols As New Dictionary(Of Long, List(Of Graphic)) 'Dic verwaltet die Points der PoligonLinie
    Private lstMappoints_TrackingSymbols As List(Of Graphic) 'Sammelt die Points der PoligonLinie
    ''' <summary>
    ''' Next vehicle index; it is also written into overlay Ids and into the Tag of each vehicle's
    ''' check box and switch, so ShowTrackingKFZ can match them.
    ''' </summary>
    Private Counter_TrackingFahrzeuge As Long
    Private Counter_TrackingAllPoi As Long
    ''' <summary>
    ''' Point count of the longest single vehicle track; the slider maximum is this value minus one.
    ''' </summary>
    Private Counter_TrackingMaxTogether As Long
    Private DicTrackingInfo As New Dictionary(Of Long, String)
    Private DicTracking_Fahrzeuge As New Dictionary(Of Date, List(Of String))
    Private boolTracking As Boolean
    Private boolAutoloadTracking As Boolean
    Private cboDatum As ComboBox
    Private DriveTime_First As Date
    Private DriveTime_Second As Date
    ''' <summary>
    ''' Latest status text (Aktiv, Inaktiv, Offline) keyed by a point's TeleTrackingID, which is the
    ''' graphic's attribute key; LoadPoiInfo shows it only for points that were highlighted on the
    ''' slider.
    ''' </summary>
    Private DicTrackingPoints_Status As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Flipped by chkShowHistoryPoints_Click; when set, points before the current one stay visible
    ''' as small dots.
    ''' </summary>
    Private boolShowHistoryPoints As Boolean = False

#Region "Seiten Kopfdaten"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)


        'Seiteneinstellung laden
        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)


        ' cboDatum is assigned only in SetComboboxen, so that has to have run before this wiring
        ' attaches to it.
        Call SetHandler()

        ' Tick is attached once here; chkAutoRefresh_Click only starts and stops the timer, so
        ' handlers do not pile up.
        AddHandler TimerRefreshTracking.Tick, AddressOf TimerRefreshTracking_Tick

        boolStart = True

        'MainWindow Fortschritt ausblenden
        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub
    ''' <summary>
    ''' Fills the date combo box with every distinct tracking date of the current client in the
    ''' current or previous year, newest first. It keeps the box in cboDatum for the handlers.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)

        'ComboBoxen
        strSQL = "SELECT vw_TeleTracking.Datum AS Datum
        FROM vw_TeleTracking
        GROUP BY vw_TeleTracking.Datum, vw_TeleTracking.ClientID, vw_TeleTracking.Year
        HAVING (((vw_TeleTracking.ClientID) = " & lngActClientID & ") AND ((vw_TeleTracking.Year) = " & lngActYear & " OR (vw_TeleTracking.Year) = " & lngActYear - 1 & "))
        ORDER BY CAST(vw_TeleTracking.Datum AS Date) DESC;"

        'ComboBox finden
        cboDatum = UC_Datum.Content.children(0)

        'Combobox setzen
        Call SetValues.SetComboSource(cboDatum, strSQL, "Datum|Text", "Datum", "Datum", SQLConn)
        cboDatum.HorizontalContentAlignment = HorizontalAlignment.Center

    End Sub
    'Handler
    Private Sub SetHandler()
        AddHandler cboDatum.SelectionChanged, AddressOf cboDatum_SelectionChanged

    End Sub
    ''' <summary>
    ''' Reloads for a newly chosen date with boolSetMaximumSlider False, so the map zooms to the
    ''' data, the legend is rebuilt and the slider starts at its minimum.
    ''' </summary>
    Public Async Sub cboDatum_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Yields once to the dispatcher before SelectedValue is read.
        Await Task.Delay(1)

        ' A selection that is not a date, such as an empty one, loads nothing.
        If IsDate(cboDatum.SelectedValue) = True Then
            Call RefreshTracking(Nothing, False, CDate(cboDatum.SelectedValue))
        End If

        UC_Datum.UC_Background = clsThememanager.White
    End Sub
#End Region
#Region "Kopfdaten"
#End Region
#Region "Daten_KFZ"
    ''' <summary>
    ''' Hides each no-data placeholder once its panel has content; it never shows them again, which
    ''' is left to ClearAllTracking.
    ''' </summary>
    Private Sub CheckNoDataLabels()
        If SP_Tracking.Children.Count > 0 Then
            UC_NoData_KFZ.Visibility = Visibility.Collapsed
        End If
        If SP_Sensorik.Children.Count > 0 Then
            UC_NoData_Sensor.Visibility = Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Shows or hides one vehicle's point and label overlays. The state comes from IsChecked for a
    ''' check box and from IsOn for a toggle switch. The sender's Tag holds the vehicle index and is
    ''' compared with the number after the underscore in Ids such as TrackingPoints_3 and
    ''' TrackingSymbols_3, so both overlays of that vehicle switch together. e is unused, so callers
    ''' pass Nothing.
    ''' </summary>
    Public Sub ShowTrackingKFZ(ByVal sender As Object, e As RoutedEventArgs)

        Dim boolAction As Boolean = If(TypeOf sender Is CheckBox, CType(sender, CheckBox).IsChecked.Value, CType(sender, MahApps.Metro.Controls.ToggleSwitch).IsOn)
        For Each GrpOverlay As Esri.ArcGISRuntime.UI.GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
            If Left(GrpOverlay.Id, 8) = "Tracking" Then
                Dim lngFahrzeug As Long = Split(GrpOverlay.Id, "_")(1)
                ' Ist Identifizierungsnummer des UC_ToggleSwitch gleich der ID des ausgewählten Fahrzeuges
                If sender.tag = lngFahrzeug Then
                    GrpOverlay.IsVisible = boolAction
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Redraws the map for the new slider position, then moves the timestamp popup so it sits
    ''' centred over the thumb.
    ''' </summary>
    Private Sub Slider_TrackingDrive_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ShowTimeSpanTracking()

        Dim slider As Slider = TryCast(sender, Slider)
        If slider Is Nothing Then Return

        Dim sliderTrack As Primitives.Track = TryCast(slider.Template.FindName("PART_Track", slider), Primitives.Track)
        If sliderTrack Is Nothing OrElse sliderTrack.Thumb Is Nothing Then Return

        ' Berechnung des Prozentanteils des aktuellen Werts
        Dim range As Double = slider.Maximum - slider.Minimum
        If range <= 0 Then Return

        ' Example: Minimum 1, Maximum 101 and Value 51 give 0.5.
        Dim normalizedValue As Double = (slider.Value - slider.Minimum) / range

        ' Breite des Thumb und Track für die genauen Positionierungen
        Dim thumbWidth As Double = sliderTrack.Thumb.ActualWidth
        Dim trackWidth As Double = sliderTrack.ActualWidth
        ' Before layout the widths are 0, so positioning is skipped.
        If trackWidth <= 0 OrElse thumbWidth <= 0 Then Return

        ' Berechnung der aktuellen Position des Handles entlang der vollen Länge des Sliders
        Dim valuePosition As Double = normalizedValue * (trackWidth - thumbWidth) + thumbWidth / 2

        ' Da die Popup-Position relativ zum Parent-Control des Sliders ist, ermittle die Position
        Dim parent As UIElement = TryCast(Slider_TrackingDrive.Parent, UIElement)
        If parent Is Nothing Then Return

        ' Berechnung der Position relativ zum übergeordneten Element
        Dim relativePosition As Point = sliderTrack.TranslatePoint(New Point(0, 0), parent)

        ' Korrektur der X-Position des Popups, sodass es genau über dem Handle liegt
        Dim offsetX As Double = relativePosition.X + valuePosition - (PopupBorder.Width / 2)

        ' Setzen der RenderTransformOrigin-Eigenschaft des Popup auf den Slider
        Dim translate As TranslateTransform = TryCast(PopupBorder.RenderTransform, TranslateTransform)
        ' The popup only moves if its RenderTransform is a TranslateTransform. Example: with track
        ' width 300, thumb width 20 and a normalized value of 0.5, the thumb centre is 0.5*280+10
        ' = 150 px from the track start, and a 120 px wide popup is shifted to the track's X plus
        ' 90.
        If translate IsNot Nothing Then
            translate.X = offsetX
        End If
    End Sub
    ''' <summary>
    ''' Redraws every vehicle for the slider value and sets the popup's time text. A vehicle with
    ''' more points than the slider value gets point Value enlarged to 30 with a label and is marked
    ''' Aktiv. A vehicle whose points have run out shows its last point instead, coloured by how
    ''' long before the day's last timestamp it reported. Only the first kind sets CurrentTime, so
    ''' the popup is hidden when every vehicle has run out.
    ''' </summary>
    Private Sub ShowTimeSpanTracking()
        Dim CurrentCount As Long = Slider_TrackingDrive.Value
        Dim CurrentTime As Date = Nothing
        Dim BackgroudnOpacityVisible As Color = clsThememanager.Color_White
        Dim StatusBackVisible As System.Drawing.Color
        Dim StatusOnline As String = "unbekannt"

        ' Keys are read as 0..Count-1, matching the indices RefreshTracking assigned; both
        ' dictionaries share keys and list lengths.
        For i As Integer = 0 To DicMappoints_TrackingDrive.Count - 1
            Dim lstmappoints = DicMappoints_TrackingDrive(i)
            Dim lstmapp_symbols = DicMappoints_TrackingSymbols(i)

            ' A vehicle without rows has an empty list and is skipped.
            If lstmappoints.Count = 0 Then Continue For
            ' The slider index is past this vehicle's last point. Example: with 40 points and
            ' Value 55, every point is reset to a small hidden marker and point 39 becomes the
            ' highlighted one.
            If CurrentCount >= lstmappoints.Count Then
                'MaxCount erreicht
                For c As Integer = 0 To lstmappoints.Count - 1
                    lstmappoints(c).IsVisible = False
                    lstmapp_symbols(c).IsVisible = False

                    CType(lstmappoints(c).Symbol, SimpleMarkerSymbol).Size = 10
                    CType(CType(lstmappoints(c).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 0
                Next

                Dim untilCount As Integer = lstmappoints.Count - 1
                ' With history on, all earlier points are shown as dots without labels.
                If boolShowHistoryPoints = True Then
                    For c As Integer = 0 To untilCount - 1
                        lstmappoints(c).IsVisible = True
                        lstmapp_symbols(c).IsVisible = False
                    Next
                End If

                CType(CType(lstmappoints(untilCount).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 2
                CType(lstmappoints(untilCount).Symbol, SimpleMarkerSymbol).Size = 30
                lstmappoints(untilCount).IsVisible = True
                lstmapp_symbols(untilCount).IsVisible = True

                ' If a time fails to parse, this label's background and the status entry stay as
                ' they were.
                Try
                    ' Field 1 of the attribute string is the point time. The slider Tag holds the
                    ' day's first and last time, so its field 1 is DriveTime_Second.
                    Dim arrcurrenttime() As String = Split(CStr((CType(lstmappoints(untilCount), Graphic)).Attributes.Values(0)), "|")
                    Dim CurrTime As String = arrcurrenttime(1)
                    Dim Arrcurrentvaluetime() As String = Split(CStr(Slider_TrackingDrive.Tag), "|")
                    Dim CurrValue As String = Arrcurrentvaluetime(1)
                    ' Minutes from this vehicle's last point to the day's last timestamp. Example:
                    ' a last point at 09:40 and a day end of 10:15 give 35, rated Offline; 10:00
                    ' gives 15, still Aktiv because both tests are strictly greater.
                    Dim DiffVal15Min As Long = DateDiff("n", CDate(CurrTime), CDate(CurrValue))

                    If DiffVal15Min > 30 Then
                        BackgroudnOpacityVisible = clsThememanager.Color_Default_Red_Light1
                        StatusOnline = "Offline"
                    ElseIf DiffVal15Min > 15 Then
                        BackgroudnOpacityVisible = clsThememanager.Color_Default_Yellow_Light
                        StatusOnline = "Inaktiv"
                    Else
                        BackgroudnOpacityVisible = clsThememanager.Color_Default_Green_Light2
                        StatusOnline = "Aktiv"
                    End If

                    ' TextSymbol takes a System.Drawing colour, so the WPF colour is copied
                    ' channel by channel, alpha included.
                    StatusBackVisible = System.Drawing.Color.FromArgb(BackgroudnOpacityVisible.A, BackgroudnOpacityVisible.R, BackgroudnOpacityVisible.G, BackgroudnOpacityVisible.B)

                    CType(lstmapp_symbols(untilCount).Symbol, TextSymbol).BackgroundColor = StatusBackVisible

                    'Online Status setzen
                    Dim ID_FAHRZEUG As Long = CType(lstmappoints(untilCount), Graphic).Attributes.Keys(0)
                    ' The key is the point's TeleTrackingID, the single attribute key, which is
                    ' what LoadPoiInfo looks up.
                    If Not DicTrackingPoints_Status.ContainsKey(ID_FAHRZEUG) Then
                        DicTrackingPoints_Status.Add(ID_FAHRZEUG, StatusOnline)
                    Else
                        DicTrackingPoints_Status(ID_FAHRZEUG) = StatusOnline
                    End If

                Catch ex As Exception


                End Try

            Else
                ' Every point is hidden first; those at or before the slider index are shrunk to
                ' plain dots and shown again when history is on.
                For c As Integer = 0 To lstmappoints.Count - 1
                    lstmappoints(c).IsVisible = False
                    lstmapp_symbols(c).IsVisible = False

                    If c <= CurrentCount Then
                        CType(lstmappoints(c).Symbol, SimpleMarkerSymbol).Size = 10
                        CType(CType(lstmappoints(c).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 0
                        If boolShowHistoryPoints = True Then
                            lstmappoints(c).IsVisible = True

                        End If

                    End If
                Next

                ' Point Value is enlarged (size 30, outline 2) and labelled. Example: Value 12
                ' highlights the 13th point of each vehicle that has more than 12 points.
                CType(CType(lstmappoints(CurrentCount).Symbol, SimpleMarkerSymbol).Outline, SimpleLineSymbol).Width = 2
                CType(lstmappoints(CurrentCount).Symbol, SimpleMarkerSymbol).Size = 30
                lstmappoints(CurrentCount).IsVisible = True
                lstmapp_symbols(CurrentCount).IsVisible = True
                ' A vehicle still within its points is always marked Aktiv and given the green
                ' label.
                BackgroudnOpacityVisible = clsThememanager.Color_Default_Green_Light2
                StatusBackVisible = System.Drawing.Color.FromArgb(BackgroudnOpacityVisible.A, BackgroudnOpacityVisible.R, BackgroudnOpacityVisible.G, BackgroudnOpacityVisible.B)

                CType(lstmapp_symbols(CurrentCount).Symbol, TextSymbol).BackgroundColor = StatusBackVisible

                'Online Status setzen
                CurrentTime = Split(CStr((CType(lstmappoints(CurrentCount), Graphic)).Attributes.Values(0)), "|")(1)
                Dim ID_FAHRZEUG As Long = (CType(lstmappoints(CurrentCount), Graphic)).Attributes.Keys(0)
                If Not DicTrackingPoints_Status.ContainsKey(ID_FAHRZEUG) Then
                    DicTrackingPoints_Status.Add(ID_FAHRZEUG, "Aktiv")
                Else
                    DicTrackingPoints_Status(ID_FAHRZEUG) = "Aktiv"
                End If

            End If

        Next

        ' CurrentTime is still Nothing (Date.MinValue) when no vehicle took the highlighting
        ' branch, for example with no data or with the slider past every vehicle's end.
        If CurrentTime = Nothing Then
            PopupBorder.Visibility = Visibility.Collapsed
            Return
        End If
        ' CurrentTime holds the time of the last vehicle, in index order, that still had a point
        ' at this position.
        TeBloSlider.Text = CStr(CurrentTime) & " Uhr"
        ' At the ends, the overall first and last times of the day replace that vehicle's time.
        If Slider_TrackingDrive.Value = Slider_TrackingDrive.Minimum Then
            TeBloSlider.Text = CStr(DriveTime_First) & " Uhr"
        End If
        If Slider_TrackingDrive.Value = Slider_TrackingDrive.Maximum Then
            TeBloSlider.Text = CStr(DriveTime_Second) & " Uhr"
        End If

        PopupBorder.Visibility = Visibility.Visible
    End Sub
#End Region
#Region "Einstellungen und Hilfemenue"
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
#End Region
#Region "Tracking"
    ''' <summary>
    ''' Rebuilds all tracking for one day. boolSetMaximumSlider True is the refresh path used by the
    ''' button and the timers: the slider jumps to the last position, hidden vehicles are hidden
    ''' again, and the method ends before zooming and rebuilding the legend. False is the
    ''' date-change path: the slider goes to its minimum, the map zooms to the first vehicle's
    ''' points and the legend is rebuilt. sender is unused.
    ''' </summary>
    Private Async Sub RefreshTracking(sender As Object, Optional boolSetMaximumSlider As Boolean = False, Optional Zeitstempel As Date = Nothing)
        Call SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        Dim strSQL As String
        Dim ErsteZeit As Date = Date.MinValue
        Dim LetzteZeit As Date = Date.MinValue
        Dim lngFugID As Long
        Dim lstOverlays As New List(Of GraphicsOverlay)
        Dim OverlayPoints As New GraphicsOverlay
        Dim OverlaySymbols As New GraphicsOverlay
        Dim lstEinsatzArten As New List(Of String)

        ' Removes the old overlays and resets counters and dictionaries, so vehicle indices start
        ' again at 0.
        Call ClearAllTracking()
        ' MinValue marks "not yet set" for the min/max search below.
        DriveTime_First = Date.MinValue
        DriveTime_Second = Date.MinValue
        Call CheckNoDataLabels()

        Dim lstToggleOff As New List(Of MahApps.Metro.Controls.ToggleSwitch)
        Dim lstHidden As New List(Of String)

        'Ausgeblendete Fahrzeuge merken
        For x As Integer = 0 To SP_Tracking.Children.Count - 1
            Dim elem As Object = SP_Tracking.Children(x)
            ' Only switches that are off are read. Their Content is the FuGID, so hidden vehicles
            ' are remembered by FuGID across the rebuild.
            If elem.GetType().Name = "ToggleSwitch" AndAlso elem.IsOn = False Then
                lstHidden.Add(CStr(CType(elem, ContentControl).Content))
            End If
        Next
        ' Controls are rebuilt from scratch; lstHidden is the only control state carried over.
        SP_Tracking.Children.Clear()

        Dim dicFahrzeuge As New Dictionary(Of Long, String)
        Dim dicZeiten As New Dictionary(Of Long, Tuple(Of Date, Date))
        Dim dtTracking As New DataTable

        ' Both readers finish inside this block, and the connection is closed before any graphics
        ' are built.
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Fahrzeuge mit erstem und letztem Zeitstempel
            strSQL = "SELECT Kennzeichen, FuGID, MIN(Zeit) AS ErsteZeit, MAX(Zeit) AS LetzteZeit
                  FROM vw_TeleTracking
                  WHERE ClientID = @ClientID AND Datum = @Datum
                  GROUP BY Kennzeichen, FuGID
                  ORDER BY Kennzeichen"
            ' If one FuGID has two plates on the day, the grouping returns two rows for it; only
            ' the first row per FuGID in plate order is kept.
            Using cmdFahrzeuge As New SqlCommand(strSQL, SQLConn)
                cmdFahrzeuge.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                cmdFahrzeuge.Parameters.Add("@Datum", SqlDbType.Date).Value = Zeitstempel.Date
                Using reader As SqlDataReader = cmdFahrzeuge.ExecuteReader()
                    While reader.Read()
                        Dim lngID As Long = CLng(reader("FuGID"))
                        Dim strKennzeichen As String = CStr(reader("Kennzeichen"))
                        ' NULL times become Date.MinValue, which the later code treats as unknown.
                        Dim dtErste As Date = If(IsDBNull(reader("ErsteZeit")), Date.MinValue, CDate(reader("ErsteZeit")))
                        Dim dtLetzte As Date = If(IsDBNull(reader("LetzteZeit")), Date.MinValue, CDate(reader("LetzteZeit")))
                        If Not dicFahrzeuge.ContainsKey(lngID) Then
                            dicFahrzeuge.Add(lngID, strKennzeichen)
                        End If
                        If Not dicZeiten.ContainsKey(lngID) Then
                            dicZeiten.Add(lngID, Tuple.Create(dtErste, dtLetzte))
                        End If
                    End While
                End Using
            End Using

            'Alle Trackingpunkte des Tages
            strSQL = "SELECT TeleTrackingID, Zeit, x, y, KMh, Höhe, Kennzeichen, FuGID, TeleEinsatzTypID, [NK-Abschnitt], Zusatzinfo, Einsatztyp
            FROM vw_TeleTracking
            WHERE Datum >= @Datum AND Datum < @DatumBis AND ClientID = @ClientID
            ORDER BY FuGID, Zeit"
            Using cmdTracking As New SqlCommand(strSQL, SQLConn)
                cmdTracking.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                ' A half-open range covering the whole chosen day, from 00:00 up to but not
                ' including 00:00 of the next day.
                cmdTracking.Parameters.Add("@Datum", SqlDbType.DateTime).Value = Zeitstempel.Date
                cmdTracking.Parameters.Add("@DatumBis", SqlDbType.DateTime).Value = Zeitstempel.Date.AddDays(1)
                Using readerTracking As SqlDataReader = cmdTracking.ExecuteReader()
                    dtTracking.Load(readerTracking)
                End Using
            End Using
        End Using

        ' Vehicles are processed in dictionary insertion order, which is plate order. om equals
        ' Counter_TrackingFahrzeuge here, since both start at 0 and grow by one per vehicle.
        For om As Integer = 0 To dicFahrzeuge.Count - 1
            lngFugID = dicFahrzeuge.Keys(om)
            ErsteZeit = Date.MinValue
            LetzteZeit = Date.MinValue
            If dicZeiten.ContainsKey(lngFugID) Then
                ErsteZeit = dicZeiten(lngFugID).Item1
                LetzteZeit = dicZeiten(lngFugID).Item2
            End If

            ' DriveTime_First and DriveTime_Second become the earliest start and latest end over
            ' all vehicles, ignoring MinValue. Example: 06:10–14:00 and 05:50–12:30 give 05:50 and
            ' 14:00.
            If ErsteZeit <> Date.MinValue Then
                If DriveTime_First = Date.MinValue Then
                    DriveTime_First = ErsteZeit
                ElseIf ErsteZeit < DriveTime_First Then
                    DriveTime_First = ErsteZeit
                End If
            End If
            If LetzteZeit <> Date.MinValue Then
                If DriveTime_Second = Date.MinValue Then
                    DriveTime_Second = LetzteZeit
                ElseIf LetzteZeit > DriveTime_Second Then
                    DriveTime_Second = LetzteZeit
                End If
            End If

            ' Invisible switch holding the vehicle's on/off state. Its Content is the FuGID, so
            ' the next refresh can find it in lstHidden.
            Dim tsFahrzeug As New MahApps.Metro.Controls.ToggleSwitch With {
                .IsOn = True,
                .Margin = New Thickness(0),
                .Content = dicFahrzeuge.Keys(om),
                .Foreground = clsThememanager.Default_SlateGray,
                .FontWeight = FontWeights.SemiBold,
                .Tag = Counter_TrackingFahrzeuge,
                .Visibility = Visibility.Collapsed
            }
            ' Switches of vehicles hidden before the rebuild are collected here and turned off
            ' only after the overlays exist.
            If lstHidden.Contains(CStr(dicFahrzeuge.Keys(om))) Then
                lstToggleOff.Add(tsFahrzeug)
            End If
            AddHandler tsFahrzeug.Toggled, AddressOf ShowTrackingKFZ
            SP_Tracking.Children.Add(tsFahrzeug)

            ' The subtitle stays empty unless both times are known.
            Dim strZeitraum As String = ""
            If ErsteZeit <> Date.MinValue AndAlso LetzteZeit <> Date.MinValue Then
                strZeitraum = ErsteZeit.ToShortTimeString() & " - " & LetzteZeit.ToShortTimeString() & " Uhr"
            End If

            Dim uc_Fahrzeug As New UC_ElementAssigned With {
                .UC_Title = dicFahrzeuge.Values(om),
                .UC_SubTitle = strZeitraum,
                .UC_IsCheckBoxVisibility = Visibility.Visible,
                .Margin = New Thickness(0, 0, 0, 5),
                .UC_IsBorderVisibility = Visibility.Collapsed
            }
            SP_Tracking.Children.Add(uc_Fahrzeug)

            ' Reaches into UC_ElementAssigned's layout: the check box is expected to be the second
            ' child of the first panel inside its content.
            Dim chkFahrzeug As CheckBox = uc_Fahrzeug.Content.child.children(0).children(1)
            chkFahrzeug.Tag = Counter_TrackingFahrzeuge
            AddHandler chkFahrzeug.Click, AddressOf ShowTrackingKFZ
            ' The hidden switch keeps the vehicle's state for the next reload, in step with the check box.
            AddHandler chkFahrzeug.Click, Sub() tsFahrzeug.IsOn = chkFahrzeug.IsChecked.Value
            AddHandler tsFahrzeug.Toggled, Sub() uc_Fahrzeug.UC_IsChecked = tsFahrzeug.IsOn

            Dim plBuilder As New PolylineBuilder(SpatialReferences.Wgs84)
            Dim boolVisible As Boolean = True
            ' Grey fallback for Einsatztyp values without a stored colour. It is written into
            ' DicTeleEinsatzTypColors, so the legend and LoadPoiInfo find every type seen here.
            Dim DefaultBrush As SolidColorBrush = New BrushConverter().ConvertFrom("#737373")

            ' DataTable.Select filters the day's rows to this vehicle and orders them by time, so
            ' the position in the list equals the replay step.
            For Each row As DataRow In dtTracking.Select("FuGID = " & lngFugID, "Zeit ASC")
                Dim strEinsatztyp As String = CStr(row("Einsatztyp"))
                If Not DicTeleEinsatzTypColors.ContainsKey(strEinsatztyp) Then
                    DicTeleEinsatzTypColors.Add(strEinsatztyp, DefaultBrush)
                End If
                Dim EinsatzBrush As SolidColorBrush = DicTeleEinsatzTypColors(strEinsatztyp)
                ' Only RGB is copied, so point fills are always opaque.
                Dim EinsatzColor As System.Drawing.Color = System.Drawing.Color.FromArgb(EinsatzBrush.Color.R, EinsatzBrush.Color.G, EinsatzBrush.Color.B)
                If Not lstEinsatzArten.Contains(strEinsatztyp) Then
                    lstEinsatzArten.Add(strEinsatztyp)
                End If

                ' Stored coordinates are divided by 6,000,000; for example, 51,000,000 becomes
                ' 8.5. The y column is passed as MapPoint's first (x) argument and x as the
                ' second.
                Dim dblY As Double = Convert.ToDouble(row("y")) / 6000000
                Dim dblX As Double = Convert.ToDouble(row("x")) / 6000000
                Dim mpPoint As New MapPoint(dblY, dblX, SpatialReferences.Wgs84)
                plBuilder.AddPoint(mpPoint)

                Dim PointSymbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, EinsatzColor, 30) With {
                    .Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(FindResource("Default_SlateGray").color.ToString()), 2)
                }
                Dim PointGraphic As New Graphic(mpPoint, PointSymbol) With {.IsVisible = boolVisible}
                OverlayPoints.Id = "TrackingPoints_" & Counter_TrackingFahrzeuge
                ' The attribute key is the TeleTrackingID. The value is a pipe-joined record whose
                ' field positions LoadPoiInfo and ShowTimeSpanTracking read: 0 ID, 1 time, 2 the
                ' literal 2, 5 speed, 6 the word Tracking, 7 height, 8 plate, 12 extra info, 13
                ' Einsatztyp.
                PointGraphic.Attributes.Add(CStr(row("TeleTrackingID")), row("TeleTrackingID") & "|" & row("Zeit") & "|" & "2" & "|" & row("x") & "|" & row("y") & "|" & row("KMh") & "|Tracking|" & row("Höhe") & "|" & row("Kennzeichen") & "|" & row("FuGID") & "|" & row("TeleEinsatzTypID") & "|" & row("NK-Abschnitt") & "|" & row("Zusatzinfo") & "|" & row("Einsatztyp"))
                OverlayPoints.Graphics.Add(PointGraphic)

                ' The label sits 16 units above the point on a white background, which
                ' ShowTimeSpanTracking recolours by status.
                Dim LabelSymbol As New TextSymbol(CStr(row("Kennzeichen")), System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Center, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom) With {
                    .BackgroundColor = System.Drawing.Color.White,
                    .OffsetY = 16
                }
                Dim LabelGraphic As New Graphic(mpPoint, LabelSymbol) With {.IsVisible = boolVisible}
                OverlaySymbols.Id = "TrackingSymbols_" & Counter_TrackingFahrzeuge
                OverlaySymbols.Graphics.Add(LabelGraphic)

                ' Only each vehicle's first point and label start visible; the slider logic takes
                ' over afterwards.
                boolVisible = False
                Counter_TrackingAllPoi += 1
            Next

            lstOverlays.Add(OverlayPoints)
            lstOverlays.Add(OverlaySymbols)

            lstMappoints_TrackingDrive.AddRange(OverlayPoints.Graphics)
            ' The dictionary gets a copy, and the scratch lists are replaced below, so each
            ' vehicle's entry stays independent.
            DicMappoints_TrackingDrive.Add(Counter_TrackingFahrzeuge, New List(Of Graphic)(lstMappoints_TrackingDrive))
            lstMappoints_TrackingSymbols.AddRange(OverlaySymbols.Graphics)
            DicMappoints_TrackingSymbols.Add(Counter_TrackingFahrzeuge, New List(Of Graphic)(lstMappoints_TrackingSymbols))

            ' Example: tracks of 120 and 85 points give 120, and so a slider maximum of 119.
            If Counter_TrackingMaxTogether <= lstMappoints_TrackingDrive.Count Then
                Counter_TrackingMaxTogether = lstMappoints_TrackingDrive.Count
            End If

            lstMappoints_TrackingDrive = New List(Of Graphic)
            lstMappoints_TrackingSymbols = New List(Of Graphic)
            OverlayPoints = New GraphicsOverlay
            OverlaySymbols = New GraphicsOverlay
            Counter_TrackingFahrzeuge += 1
        Next

        'Erst die Punkte, dann die Beschriftungen auf die Karte legen
        For c As Integer = 0 To lstOverlays.Count - 1
            ' All point overlays are added before all label overlays, so every label is drawn
            ' above every vehicle's points.
            If Left(lstOverlays(c).Id, 16) <> "TrackingSymbols_" Then
                UC_Map.myMapView.GraphicsOverlays.Add(lstOverlays(c))
            End If
        Next
        For c As Integer = 0 To lstOverlays.Count - 1
            If Left(lstOverlays(c).Id, 16) = "TrackingSymbols_" Then
                UC_Map.myMapView.GraphicsOverlays.Add(lstOverlays(c))
            End If
        Next

        TeBlo_TrackingVon.Text = DriveTime_First.ToLongTimeString()
        TeBlo_TrackingBis.Text = DriveTime_Second.ToLongTimeString()
        ' With Minimum 1, stepping the slider starts at index 1; point 0 is highlighted only by
        ' its initial visibility.
        Slider_TrackingDrive.Maximum = Counter_TrackingMaxTogether - 1
        Slider_TrackingDrive.Minimum = 1
        ' ShowTimeSpanTracking reads the second part of this Tag as the day's last time for the
        ' status rating.
        Slider_TrackingDrive.Tag = CStr(DriveTime_First) & "|" & CStr(DriveTime_Second)

        ' Setting 0 first, which is coerced to Minimum, makes the next assignment an actual
        ' change. ValueChanged then fires and the map is redrawn even when the slider was already
        ' at the end.
        If boolSetMaximumSlider = True Then
            Slider_TrackingDrive.Value = 0
            Slider_TrackingDrive.Value = Counter_TrackingMaxTogether - 1
        Else
            ' 0 is coerced to Minimum 1. If the slider already stood there, no ValueChanged fires
            ' and each vehicle keeps showing only its first point.
            Slider_TrackingDrive.Value = 0
        End If

        If SP_Tracking.Children.Count > 0 Then
            chkAutoRefresh.IsChecked = boolAutoloadTracking
            ' Autoload starts only from a date-change load with autoload on and no timer running.
            ' Interval 0 makes it tick at once, and the Tick handler then sets 30 seconds and
            ' refreshes.
            If boolAutoloadTracking AndAlso (IsNothing(TimerTrackingAutoload) And Not boolSetMaximumSlider) Then
                TimerTrackingAutoload = New Threading.DispatcherTimer()
                AddHandler TimerTrackingAutoload.Tick, AddressOf TimerTrackingAutoload_Tick
                TimerTrackingAutoload.Interval = New TimeSpan(0, 0, 0, 0)
                TimerTrackingAutoload.Start()
            End If
            boolTracking = True
        End If

        ' Refresh path: the collected switches are turned off, which through Toggled also unticks
        ' the row's check box, and ShowTrackingKFZ hides their overlays.
        If boolSetMaximumSlider = True Then
            For c As Integer = 0 To lstToggleOff.Count - 1
                lstToggleOff(c).IsOn = False
                ShowTrackingKFZ(lstToggleOff(c), Nothing)
            Next
            Call CheckNoDataLabels()
            Call SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            Exit Sub
        End If

        'Karte auf die Punkte zoomen
        Try
            ' Only the first vehicle's points decide the zoom; all other overlays have their
            ' selection cleared.
            For Each GrpOverlay As GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
                If GrpOverlay.Id = "TrackingPoints_0" Then
                    ' An empty overlay has a NaN extent and is skipped.
                    If GrpOverlay.Extent.XMax.ToString() = "NaN" Then Continue For

                    ' Pumps messages until the map has finished loading, so the viewpoint is set
                    ' on the loaded map.
                    Do While UC_Map.myMapView.Map.LoadStatus = LoadStatus.Loading
                        System.Windows.Forms.Application.DoEvents()
                    Loop

                    ' 100 is the padding around the extent.
                    Await UC_Map.myMapView.SetViewpointGeometryAsync(GrpOverlay.Extent, 100)

                    ' For a zero-height extent, such as a single point, a fixed scale of 5000 is
                    ' set.
                    If GrpOverlay.Extent.Height = 0 Then
                        UC_Map.myMapView.SetViewpointScaleAsync(5000)
                    End If
                Else
                    GrpOverlay.ClearSelection()
                End If
            Next
        Catch ex As Exception

        End Try

        For c As Integer = 0 To lstToggleOff.Count - 1
            ShowTrackingKFZ(lstToggleOff(c), Nothing)
        Next

        ' The legend is rebuilt only on this path; after a refresh it keeps the types from the
        ' last date load.
        Call UpdateTrackingLegende(lstEinsatzArten)
        Call CheckNoDataLabels()
        Call SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub
    ''' <summary>
    ''' Rebuilds the legend with one coloured dot and name per Einsatztyp, in the order the types
    ''' first appeared during loading. Each name must already have a colour in
    ''' DicTeleEinsatzTypColors, which RefreshTracking ensures.
    ''' </summary>
    Private Sub UpdateTrackingLegende(ByVal lstEinsatzArten As List(Of String))
        'Gespeicherte EinsatzTypen stammen aus der Tracking Logik
        SP_TrackingLegende.Children.Clear()
        Dim infbrush As New SolidColorBrush
        Dim lstRemove As New List(Of Long)
        For i = 0 To lstEinsatzArten.Count - 1
            'StackPanel
            Dim sp As New StackPanel With {
                 .Orientation = Orientation.Horizontal,
                .VerticalAlignment = VerticalAlignment.Center
                    }

            'Color
            Dim b_Status As New Border With {
                .Height = 11,
                .Width = 11,
                .CornerRadius = New CornerRadius(11),
                .BorderThickness = New Thickness(1),
                .BorderBrush = clsThememanager.Default_SlateGray,
                 .VerticalAlignment = VerticalAlignment.Center,
            .Margin = New Thickness(0, 0, 2.5, 0),
                .HorizontalAlignment = HorizontalAlignment.Left,
                 .Background = DicTeleEinsatzTypColors(lstEinsatzArten(i))
                    }

            sp.Children.Add(b_Status)

            'Text
            Dim t_Status As New TextBlock With {
                 .Text = lstEinsatzArten(i),
                 .FontSize = 11,
                .FontWeight = FontWeights.SemiBold,
                .Foreground = clsThememanager.Default_SlateGray,
            .Margin = New Thickness(0, 0, 10, 0)
            }
            sp.Children.Add(t_Status)

            SP_TrackingLegende.Children.Add(sp)

        Next

    End Sub
    ''' <summary>
    ''' The first tick fires immediately because the interval is 0. From then on it ticks every 30
    ''' seconds and reloads through the refresh path.
    ''' </summary>
    Private Sub TimerTrackingAutoload_Tick(Sender As Object, e As EventArgs)
        TimerTrackingAutoload.Interval = New TimeSpan(0, 0, 0, 30)
        Call btnRefresh_Click(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Resets all replay state and removes every map overlay whose Id starts with Tracking, then
    ''' shows both no-data placeholders until content arrives. SP_Tracking is left for
    ''' RefreshTracking to clear.
    ''' </summary>
    Public Sub ClearAllTracking()
        Counter_TrackingAllPoi = 0
        Counter_TrackingFahrzeuge = 0
        Counter_TrackingMaxTogether = 0

        lstMappoints_TrackingDrive = New List(Of Graphic)
        DicMappoints_TrackingDrive.Clear()
        lstMappoints_TrackingSymbols = New List(Of Graphic)
        DicMappoints_TrackingSymbols.Clear()
        DicTrackingPoints_Status.Clear()

        'TrackingLayer löschen
        Dim lstGraphicsoverlays As New List(Of Esri.ArcGISRuntime.UI.GraphicsOverlay)
        For Each GrpOverlay As Esri.ArcGISRuntime.UI.GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
            If Left(GrpOverlay.Id, 8) = "Tracking" Then
                lstGraphicsoverlays.Add(GrpOverlay)
            End If
        Next

        ' Overlays are collected first and removed here, because the collection cannot be changed
        ' while it is being enumerated.
        For c = 0 To lstGraphicsoverlays.Count - 1
            UC_Map.myMapView.GraphicsOverlays.Remove(lstGraphicsoverlays(c))
        Next

        SP_Sensorik.Children.Clear()
        UC_NoData_KFZ.Visibility = Visibility.Visible
        UC_NoData_Sensor.Visibility = Visibility.Visible

    End Sub
    ''' <summary>
    ''' Fills the sensor panel for one point graphic from the pipe-joined attribute written in
    ''' RefreshTracking. It adds a status row when ShowTimeSpanTracking has rated this point.
    ''' </summary>
    Public Sub LoadPoiInfo(ByVal idGraphic As Graphic)
        '----------------------------------------------------------------------
        '   Graphic daten gelistet
        '----------------------------------------------------------------------
        Dim arr() As String = Split(CStr((idGraphic).Attributes.Values(0)), "|")

        ' This local has the same name as the field; Me. below refers to the field, which is only
        ' reset to 0.
        Dim lngActTeleGPSID As Long = arr(0)
        Dim strTrackingArt As String = arr(6)
        Dim CurrentPositionStatus As Byte = arr(2)
        Dim lstStatusHistory = New List(Of String)
        Dim strBackVisible As String

        strBackVisible = "Unbekannt"
        Dim bordcolor As System.Windows.Media.SolidColorBrush = clsThememanager.BorderLine_GrayLight
        Dim Statustext As String = ""

        Me.lngActTeleGPSID = 0
        SP_Sensorik.Children.Clear()
        SP_Sensorik.VerticalAlignment = VerticalAlignment.Top
        SP_Sensorik.HorizontalAlignment = HorizontalAlignment.Stretch
        ' Only points that were highlighted on the slider have an entry, so other points show no
        ' status row.
        If DicTrackingPoints_Status.ContainsKey(lngActTeleGPSID) Then
            strBackVisible = DicTrackingPoints_Status(lngActTeleGPSID)
            Select Case strBackVisible
                Case "Aktiv"
                    bordcolor = clsThememanager.Default_Green_Light2
                Case "Inaktiv"
                    bordcolor = clsThememanager.Default_Yellow_Light
                    Statustext = "Seit 15 Minuten keine Aktivität gemeldet"
                Case "Offline"
                    bordcolor = clsThememanager.Default_Red_Light1
                    Statustext = "Seit 30 Minuten keine Aktivität gemeldet"
            End Select


        End If


        Dim uc_kfz As New UC_TeleSensordaten With {
            .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Fahrzeug",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_kfz_24px.png",
                .UC_Values = arr(8),
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_kfz)

        Dim uc_time As New UC_TeleSensordaten With {
                .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Zeitstempel",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_time_24px.png",
                .UC_Values = arr(1) & " Uhr",
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_time)

        ' arr(13) is the Einsatztyp, whose colour RefreshTracking stored, so the dictionary lookup
        ' finds it.
        Dim uc_EinsatzTyp As New UC_TeleSensordaten With {
                .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Einsatztyp",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_einsatztyp_24px.png",
                .UC_Values = arr(13),
                .UC_EinsatzTypColor = DicTeleEinsatzTypColors(arr(13)),
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_EinsatzTyp)

        ' The stored speed is divided by 0.036 and rounded to two decimals; for example, 1.8 shows
        ' as 50 km/h.
        Dim uc_speed As New UC_TeleSensordaten With {
            .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Geschwindigkeit",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_kmh_24px.png",
                .UC_Values = CStr(Math.Round(arr(5) / 0.036, 2, MidpointRounding.AwayFromZero)) & " km/h",
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_speed)

        ' The stored height is divided by 10; for example, 4530 shows as 453 m.
        Dim uc_altitude As New UC_TeleSensordaten With {
            .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Höhe",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_altitude_24px.png",
                .UC_Values = CStr(Math.Round(arr(7) / 10, 2, MidpointRounding.AwayFromZero)) & " m",
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_altitude)
        If Not strBackVisible = "Unbekannt" Then
            Dim uc_lastStatus As New UC_TeleSensordaten With {
            .Margin = New Thickness(0, 2.5, 0, 2.5),
                .ToolTip = Statustext,
                .UC_Title = "Status",
                .UC_Media = "/ValtaRel;component/Medien/Icons/pulse_24px.png",
                .UC_Values = strBackVisible,
                .UC_EinsatzTypColor = bordcolor,
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
            SP_Sensorik.Children.Add(uc_lastStatus)
        End If


        ' Extra info uses -- as a separator, and each part goes on its own line; for example, A--B
        ' gives A and B on two lines.
        Dim arrStatus() As String = Split(CStr(arr(12)), "--")
        Dim strStatus As String
        For i = 0 To arrStatus.Length - 1
            ' strStatus starts as Nothing, which string concatenation treats as empty.
            strStatus += arrStatus(i)
            If arrStatus.Length - 1 > i Then strStatus += vbCrLf
        Next
        Dim uc_status As New UC_TeleSensordaten With {
            .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_Title = "Sensorik",
                .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_sensor_24px.png",
                .UC_Values = strStatus,
                .HorizontalAlignment = HorizontalAlignment.Stretch
            }
        SP_Sensorik.Children.Add(uc_status)

        If SP_Sensorik.Children.Count > 0 Then
            UC_NoData_Sensor.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region


#Region "TabPages im More Control"

#End Region

#Region "PageSettings"
    Public Sub SetPageSettings()
        'Pageeinstellungen
        Call Mod_PageSettings.LoadPageSettings(strActModul)
    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible triggers the shared page refresh.
        If CBool(e.NewValue) = True Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub
#End Region

#Region "Pagefunktionen"

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call SetMTCForecolor(sender, Nothing)
    End Sub
    'Buttons
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
    ''' <summary>
    ''' Refresh path: keeps the slider at the last position and restores hidden vehicles.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        If IsDate(cboDatum.SelectedValue) = True Then
            Call RefreshTracking(Nothing, True, CDate(cboDatum.SelectedValue))
        End If

    End Sub

#End Region

#Region "Public Funktionen"
    Public Function GetUC_Flexi() As UC_Flexi

    End Function
    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function
    ''' <summary>
    ''' Slider coercion keeps the value between Minimum and Maximum, so stepping past either end has
    ''' no effect.
    ''' </summary>
    Private Sub MarkNextMarker(Optional intStep As Integer = 1)
        ' Ändere den Wert des Sliders basierend auf der Schrittgröße
        Slider_TrackingDrive.Value += intStep

    End Sub
    Private Sub Drive_Left_Click(sender As Object, e As RoutedEventArgs)
        MarkNextMarker(-1)


    End Sub
    Private Sub Drive_Right_Click(sender As Object, e As RoutedEventArgs)
        MarkNextMarker()
    End Sub
    ''' <summary>
    ''' Any running replay is stopped and replaced, so repeated starts do not speed it up. Each tick
    ''' advances one point every 150 ms, so 100 steps take 15 seconds.
    ''' </summary>
    Private Sub Drive_Start_Click(sender As Object, e As RoutedEventArgs)
        If TimerDrive IsNot Nothing Then
            TimerDrive.Stop()
        End If

        TimerDrive = New Threading.DispatcherTimer()
        With TimerDrive
            .Interval = New TimeSpan(0, 0, 0, 0, 150)
            .Start()
        End With
        AddHandler TimerDrive.Tick, AddressOf Drive_Tick


    End Sub
    ''' <summary>
    ''' At the maximum the slider coerces the value back, so the timer keeps ticking without effect
    ''' until it is stopped.
    ''' </summary>
    Private Sub Drive_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Slider_TrackingDrive.Value += 1


    End Sub
    Private Sub Drive_Stop_Click(sender As Object, e As RoutedEventArgs)
        If IsNothing(TimerDrive) = False Then
            TimerDrive.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Reads the combo box's text rather than SelectedValue and reloads through the refresh path.
    ''' </summary>
    Private Sub TimerRefreshTracking_Tick(sender As Object, e As EventArgs)
        'Reload Daten nach Intervall
        If IsDate(UC_Datum.Content.children(0).text) = True Then
            Call RefreshTracking(Nothing, True, CDate(UC_Datum.Content.children(0).text))
        End If

    End Sub

    ''' <summary>
    ''' Turning on sets the flag that RefreshTracking reads and starts the 30-second timer. Turning
    ''' off stops both timers and drops the autoload timer, so a later date load can create a new
    ''' one.
    ''' </summary>
    Private Sub chkAutoRefresh_Click(sender As Object, e As RoutedEventArgs)
        If chkAutoRefresh.IsChecked = True Then
            boolAutoloadTracking = True
            TimerRefreshTracking.Interval = New TimeSpan(0, 0, 30)
            TimerRefreshTracking.Start()
        Else
            boolAutoloadTracking = False
            TimerRefreshTracking.Stop()
            If TimerTrackingAutoload IsNot Nothing Then
                TimerTrackingAutoload.Stop()
                TimerTrackingAutoload = Nothing
            End If
        End If


    End Sub

    Private Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call SetMTCForecolor(sender, e)

    End Sub

    ''' <summary>
    ''' Flips the flag and redraws at the current slider value.
    ''' </summary>
    Private Sub chkShowHistoryPoints_Click(sender As Object, e As RoutedEventArgs)
        boolShowHistoryPoints = Not boolShowHistoryPoints
        Call ShowTimeSpanTracking()
    End Sub

#End Region
End Class
