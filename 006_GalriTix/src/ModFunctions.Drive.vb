' Plays back a recorded GPS track on the map and fills some of the map page's controls. Drive
' copies the point graphics from the first found overlay, counts the track rows for the ID in the
' sender's tag, sizes Slider_Drive and opens its flyout. TimerDrive_Tick then moves one point per
' tick, and ShowTimeSpan keeps a single time label graphic on the current point. They share
' module-level state: lstMappoints_Drive holds the graphics being played, Counter_Drive runs one
' ahead of the slider, and GraphicTimeSpan_Drive with its overlay is created once and then moved.
' The remaining routines bind cboKunde and cboReferenzort from SQL Server and switch the POI edit
' panels.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Media.Animation
Imports GalriTix.InteractionDetection
Imports DotSpatial.Data
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports MahApps.Metro.Controls
Imports System.ComponentModel

Partial Module ModFunctions

    ''' <summary>
    ''' Draws or moves the time label on the point at the slider position, but only while
    ''' UpdateTimeSpan is set. On the first call it builds the graphic and its "OL_TimeSpan"
    ''' overlay; on later calls it reuses them.
    ''' </summary>
    Public Sub ShowTimeSpan()
        If UpdateTimeSpan Then
            ' With the default argument, an overlay is only removed when more than one
            ' "OL_TimeSpan" overlay exists, so the current label stays.
            RemoveTimeSpanSymbols()
            If IsNothing(GraphicTimeSpan_Drive) Then
                Dim txt As New Esri.ArcGISRuntime.Symbology.TextSymbol(Split(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Attributes.Values(0), "|")(7), System.Drawing.Color.Black, 9, HorizontalAlignment.Left, VerticalAlignment.Bottom)
                txt.BackgroundColor = System.Drawing.Color.White
                txt.OffsetY = 20

                Dim gr As New Esri.ArcGISRuntime.UI.Graphic(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Geometry, txt)


                Dim GO As New Esri.ArcGISRuntime.UI.GraphicsOverlay
                GO.Id = "OL_TimeSpan"
                GO.Graphics.Add(gr)
                ' The overlay goes into the 3D scene view or the 2D map view, depending on the
                ' mode at creation time.
                If bool3D Then
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Add(GO)
                Else
                    Member_Page_Gmap.myMapView.GraphicsOverlays.Add(GO)
                End If

                GraphicTimeSpanOverlay_Drive = GO
                GraphicTimeSpan_Drive = gr

            Else
                ' If no found overlay is active, the last one is restored and the drive is
                ' restarted, so the ActFoundOverlay(0) access below has an item.
                If ActFoundOverlay.count = 0 Then
                    ActFoundOverlay = LastFoundOverlay
                    Member_MainWindows.Start_Drive_Click(Nothing, Nothing)
                End If
                ActFoundOverlay(0).GraphicsOverlay.ClearSelection()

                ' The existing label graphic is moved instead of recreated, so there is still only
                ' one label on the map.
                GraphicTimeSpan_Drive.Geometry = lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Geometry

                lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).IsSelected = True

                ' The symbol is rebuilt on each call because its text changes with the point.
                Dim txt As New Esri.ArcGISRuntime.Symbology.TextSymbol(Split(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Attributes.Values(0), "|")(7), System.Drawing.Color.Black, 9, HorizontalAlignment.Left, VerticalAlignment.Bottom)
                txt.BackgroundColor = System.Drawing.Color.White
                txt.OffsetY = 20
                GraphicTimeSpan_Drive.Symbol = txt

                If Member_MainWindows.FlyoutPoiInfo.IsOpen Then
                    LoadTelePoiInfo(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Attributes.Keys(0), False)
                End If

                ' Following only re-centers the 2D map view, even in 3D mode.
                If boolFollow = True Then
                    Member_Page_Gmap.myMapView.SetViewpointCenterAsync(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Geometry)
                End If
            End If
            Member_MainWindows.TeBlo_Akt.Text = CDate(Split(lstMappoints_Drive(Member_MainWindows.Slider_Drive.Value).Attributes.Values(0), "|")(7)).ToLongTimeString.ToString
        End If
    End Sub

    ''' <summary>
    ''' For the scene view and then the map view, collects the overlays with Id "OL_TimeSpan" and
    ''' removes at most the first one. With RemoveAll it removes one if any exist. Without it, one
    ''' is removed only when two or more exist, so two leave one and three leave two.
    ''' </summary>
    Public Sub RemoveTimeSpanSymbols(Optional RemoveAll As Boolean = False)

        '3D
        Dim lst2DRemove As New List(Of GraphicsOverlay)
        For Each X In Member_Page_Gmap.MySceneView.GraphicsOverlays
            If X.Id = "OL_TimeSpan" Then lst2DRemove.Add(X)
        Next

        If RemoveAll Then
            If lst2DRemove.Count >= 1 Then
                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(lst2DRemove(0))
            End If
        Else
            If lst2DRemove.Count > 1 Then
                Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(lst2DRemove(0))
            End If
        End If

        '2D
        lst2DRemove.Clear()
        For Each X In Member_Page_Gmap.myMapView.GraphicsOverlays
            If X.Id = "OL_TimeSpan" Then lst2DRemove.Add(X)
        Next

        If RemoveAll Then
            If lst2DRemove.Count >= 1 Then
                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(lst2DRemove(0))
            End If
        Else
            If lst2DRemove.Count > 1 Then
                Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(lst2DRemove(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a drive from the clicked item. It resets the counters, queries the item's track rows
    ''' in time order, shows the first and last timestamps, and puts the slider on the clicked
    ''' point.
    ''' </summary>
    Public Sub Drive(sender As Object, e As RoutedEventArgs)
        RemoveTimeSpanSymbols()

        Counter_Drive = 0
        Counter_DriveGegenstueck = 0
        Counter_AllPoi = 0

        ' Tag fields used: 0 is compared with TeleGPSID, 1 is the ID used in the query, and 7 is a
        ' date.
        Dim strSplit As String() = Split(sender.tag, "|")

        Dim lngTeleEinsatzID As Long = CLng(strSplit(1))

        Dim strTitle As String = "Einsatz " & strSplit(1) & " vom " & CDate(strSplit(7)).ToShortDateString
        lstMappoints_Drive = New List(Of Esri.ArcGISRuntime.UI.Graphic)

        ' Slider positions index into this copy of the first found overlay's graphics.
        lstMappoints_Drive.AddRange(ActFoundOverlay(0).GraphicsOverlay.Graphics)

        Dim lstTeleTimes As New List(Of String)

        Dim strSQLString As String = "SELECT tblTeleGPS.TeleGPSID, tblTeleGPS.X, tblTeleGPS.Y, tblTeleGPS.Zeitstempel
        FROM tblTeleGPS
        WHERE (((tblTeleGPS.TeleEinsatzID)=" & CStr(lngTeleEinsatzID) & "))
        ORDER BY tblTeleGPS.Zeitstempel"
        Dim CMD As New SqlCommand(strSQLString, conn_SQL)
        Dim RD As SqlDataReader = CMD.ExecuteReader
        Do While RD.Read
            ' Counter_Drive counts the rows whose TeleGPSID is not above the tag's field 0. For
            ' example, with five rows and a clicked ID equal to the third row's ID, it ends at 3
            ' and the slider at 2.
            If Split(sender.tag, "|")(0) >= RD.GetValue(0) Then Counter_Drive += 1
            lstTeleTimes.Add(RD.GetValue(3))
            Counter_AllPoi += 1
        Loop
        RD.Close()
        If lstTeleTimes.Count > 0 Then
            Member_MainWindows.TeBlo_Von.Text = CDate(lstTeleTimes(0)).ToLongTimeString
            Member_MainWindows.TeBlo_Bis.Text = CDate(lstTeleTimes(lstTeleTimes.Count - 1)).ToLongTimeString
        Else
            Member_MainWindows.TeBlo_Von.Text = "-"
            Member_MainWindows.TeBlo_Bis.Text = "-"
        End If

        ' Maximum is set before Value, so the new position is not clamped by an older, smaller
        ' Maximum.
        Member_MainWindows.Slider_Drive.Maximum = Counter_AllPoi - 1
        Member_MainWindows.Slider_Drive.Value = Counter_Drive - 1
        Member_MainWindows.Slider_Drive.Minimum = 0
        Member_MainWindows.FlyoutDrive.IsOpen = True

    End Sub

    ''' <summary>
    ''' Counter_Drive runs one ahead of the slider. At 0 or less there is no point to show, so the
    ''' timer stops.
    ''' </summary>
    Public Sub TimerDrive_Tick(Sender As Object, e As System.EventArgs)
        Dim boolEnd As Boolean = False

        If Counter_Drive <= 0 Then
            Sender.stop()
            Exit Sub
        End If

        ' The end test uses the counter from the previous tick, before it is synced with the
        ' slider.
        If lstMappoints_Drive.Count - 1 <= Counter_Drive Then
            boolEnd = True
        End If

        Counter_DriveGegenstueck += 1
        ' Re-syncing with the slider lets a slider the user dragged set the next point.
        If Not Counter_Drive = Member_MainWindows.Slider_Drive.Value + 1 Then
            Counter_Drive = Member_MainWindows.Slider_Drive.Value + 1
        End If
        ' Clamps the counter to the last index of lstMappoints_Drive.
        If lstMappoints_Drive.Count <= Counter_Drive Then
            Counter_Drive -= 1
        End If
        Dim Actgraphic As Graphic = lstMappoints_Drive(Counter_Drive)

        Actgraphic.IsSelected = True
        ' Example: with the slider at 2, the counter becomes 3, point 3 is selected, the slider
        ' moves to 3 and the counter then becomes 4.
        Member_MainWindows.Slider_Drive.Value = Counter_Drive

        ' Only marker-symbol graphics are followed, and only in the 2D view.
        If Actgraphic.Symbol.GetType.Name = "SimpleMarkerSymbol" Then
            If boolFollow = True Then
                If bool3D = False Then
                    Member_Page_Gmap.myMapView.SetViewpointCenterAsync(Actgraphic.Geometry)
                End If
            End If
        End If


        Counter_Drive += 1

        If boolEnd = True Then
            Sender.stop()
            ' Keeps the counter positive, so a restarted timer passes the first guard. The real
            ' position comes from the slider on the next tick.
            Counter_Drive = 2
            ' Restores the overlay's rendering mode from the boolLoadDynamicGraphics setting, then
            ' resets the button to the play image.
            If boolLoadDynamicGraphics Then
                ActFoundOverlay(0).GraphicsOverlay.RenderingMode = GraphicsRenderingMode.Dynamic
            Else
                ActFoundOverlay(0).GraphicsOverlay.RenderingMode = GraphicsRenderingMode.Static
            End If
            Dim img As New System.Windows.Media.ImageBrush
            img.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("pack://application:,,,/GalriTix;component/Images/Drive_Play (4).png"))
            Member_MainWindows.Start_Drive.Background = img
        End If
    End Sub


    Public Sub TimerTrackingDrive_Tick(Sender As Object, e As System.EventArgs)
        ' Each tick advances the tracking slider by one whole step, since CLng rounds any
        ' fractional value first.
        Member_MainWindows.Slider_TrackingDrive.Value = CLng(Member_MainWindows.Slider_TrackingDrive.Value) + 1
        Dim boolEnd As Boolean = False
        ' Playback stops once the slider reaches its Maximum.
        If Member_MainWindows.Slider_TrackingDrive.Value >= Member_MainWindows.Slider_TrackingDrive.Maximum Then
            boolEnd = True
        End If

        If boolEnd = True Then
            Sender.stop()
            Dim img As New System.Windows.Media.ImageBrush
            img.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New System.Uri("pack://application:,,,/GalriTix;component/Images/Drive_Play (4).png"))
            Member_MainWindows.Start_TrackingDrive.Background = img
        End If
    End Sub

    Public Sub SetKundeAndReferenzOrt()
        Dim SQL As String

        Dim READER As SqlDataReader = Nothing

        Dim Data As DataTable

        ' A local connection, opened and closed here, shadows the conn_SQL that Drive uses.
        Dim conn_SQL = cyneren.base.SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True, Nothing, -1)

        conn_SQL.Open()
        Try

        ' Loads the non-deleted customers of the active client, sorted by name, and binds them
        ' with Name shown and Kundennummer as the value.
        SQL = "Select tblKunden.Kundennummer, tblKunden.Name
		FROM tblKunden
		WHERE tblKunden.ClientID=" & lngActClientID & " and IsDeleted=0
		ORDER BY [tblKunden].[Name]"
        Dim CMD As New SqlCommand(SQL, conn_SQL)
        READER = CMD.ExecuteReader
        Data = New DataTable()
        Data.Load(READER)
        READER.Close()

        Member_Page_Gmap.cboKunde.ItemsSource = Data.DefaultView



        Member_Page_Gmap.cboKunde.DisplayMemberPath = "Name"

        Member_Page_Gmap.cboKunde.SelectedValuePath = "Kundennummer"


        ' Kundenspezifische Referenzorte


        SQL = "SELECT [tbl NK Abschnitte].Abschnitt, [tbl NK Abschnitte].RefNKAbschnID
        FROM Klasse INNER JOIN [tbl NK Abschnitte] ON Klasse.Klasse = [tbl NK Abschnitte].Klasse AND Klasse.ClientID = [tbl NK Abschnitte].ClientID
        WHERE ([tbl NK Abschnitte].SchnittID IS NULL) AND ([tbl NK Abschnitte].IsDeleted = 0) AND (Klasse.ClientID = " & lngActClientID & ") AND (Klasse.Year = " & Now.Year & ")
        ORDER BY [tbl NK Abschnitte].Abschnitt"
        ' The second query keeps rows with a null SchnittID that are not deleted, for the active
        ' client and the current year.
        Dim cmd1 As New SqlCommand(SQL, conn_SQL)
        READER = cmd1.ExecuteReader
        Data = New DataTable()
        Data.Load(READER)
        Finally
            ' The reader and connection are closed even when a query throws. The exception still
            ' propagates, so the binding below is skipped.
            If READER IsNot Nothing Then READER.Close()
            conn_SQL.Close()
        End Try
        ' Bound after the Finally block, using the DataTable from the second query.
        Member_Page_Gmap.cboReferenzort.ItemsSource = Data.DefaultView
        Member_Page_Gmap.cboReferenzort.DisplayMemberPath = "Abschnitt"
        Member_Page_Gmap.cboReferenzort.SelectedValuePath = "RefNKAbschnID"
    End Sub

    ''' <summary>
    ''' Shows the TelePOI edit panel and hides the normal edit panel and the opacity slider, or the
    ''' reverse when the argument is False.
    ''' </summary>
    Public Sub SetTelePOIPanel(boolTelePOI As Boolean)
        If boolTelePOI = True Then
            Member_Page_Gmap.sp_EditPOI_TelePOI.Visibility = Visibility.Visible
            Member_Page_Gmap.sp_EditPOI_normal.Visibility = Visibility.Collapsed
            Member_Page_Gmap.SP_SliderOpacity.Visibility = Visibility.Collapsed
        Else
            Member_Page_Gmap.sp_EditPOI_TelePOI.Visibility = Visibility.Collapsed
            Member_Page_Gmap.sp_EditPOI_normal.Visibility = Visibility.Visible
            Member_Page_Gmap.SP_SliderOpacity.Visibility = Visibility.Visible
        End If
    End Sub





End Module
