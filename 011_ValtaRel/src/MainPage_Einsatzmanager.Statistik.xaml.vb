' Builds the usage statistics, map legend and point-by-point track playback for the selected
' operations. SetStatistik sums GPS distance and duration per operation type for the rows selected
' in the Flexi grid, fills two pie charts, and adds one legend entry per type whose checkbox hides
' or shows the matching map markers. SetPOISelection is the shared step for selecting a track
' point: the arrow buttons, the playback timer and the slider timer all end there. It keeps
' lngActTeleGPSID, lstMappoints_Drive, the selected graphic and Slider_Drive in step, then adds
' the time label after a short timer delay.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports LiveCharts
Imports LiveCharts.Defaults
Imports LiveCharts.Wpf

Imports cyneren.base

Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Offline
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls

Imports System.ComponentModel
Imports DotSpatial.Projections
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports DotSpatial.Data
Imports Esri.ArcGISRuntime.Mapping

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

#Region "LED STATISTIK"

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' The grid is rebuilt before FillSchadenInfo runs, so the damage info is filled after the
        ' grid has been rebuilt.
        UC_Flexi.BuildGrid(strActModul, MainPagePropertys.lngSourceID, lngActDBObjectID, True, MainPagePropertys.lngActID, -1, 0, True)
        FillSchadenInfo()
    End Sub

    Public Function GetDGFlexi() As System.Windows.Controls.DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function
#End Region

#Region "Statistik"
    ''' <summary>
    ''' The loading border brdLoadStatistik is hidden on every exit path: no selection, success or
    ''' exception.
    ''' </summary>
    Private Sub SetStatistik()
        Try
            ' Container leeren
            SP_Statistik.Children.Clear()
            Chart_Statistik_KM.Series.Clear()
            Chart_Statistik_Std.Series.Clear()

            ' Ausgewählte TeleEinsatzIDs aus der Flexi-Grid holen
            Dim selectedIds As New List(Of Integer)()
            ' Each selected row is read late-bound through its row property, using the column
            ' named by strTableIDField.
            For Each rowObj In MainPagePropertys.DGFlexi.SelectedItems
                selectedIds.Add(CInt(rowObj.row(MainPagePropertys.strTableIDField)))
            Next

            If selectedIds.Count = 0 Then
                brdLoadStatistik.Visibility = Visibility.Collapsed
                Exit Sub
            End If

            ' Daten sammeln
            Dim aggregated As New List(Of StatistikItem)()
            Using conection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Parameterliste für SQL bauen
                Dim paramNames As New List(Of String)()
                Dim command As New SqlCommand()
                command.Connection = conection
                ' One parameter is made per ID (@id0, @id1, ...) so the IN list is built from
                ' parameter names and never from the ID values themselves.
                For i As Integer = 0 To selectedIds.Count - 1
                    Dim p = "@id" & i
                    paramNames.Add(p)
                    command.Parameters.AddWithValue(p, selectedIds(i))
                Next
                ' Distance sums are divided by 1000 and duration sums by 3600, each rounded to two
                ' places; e.g. Distanz 2500 and Dauer 5400 for one type give Km 2.5 and Std 1.5.
                ' Results are grouped per type and ordered by the type's numeric key.
                command.CommandText =
                    "SELECT s.EinsatzTyp, ROUND(SUM(CONVERT(float, g.Distanz)) / 1000, 2) AS Km, ROUND(SUM(CONVERT(float, g.Dauer)) / 3600, 2) AS Std " &
                    "FROM dbo.tblTeleGPS g INNER JOIN dbo.tblTeleEinsatzTypStatic s ON g.TeleEinsatzTypID = s.TeleEinsatzTyp " &
                    "INNER JOIN dbo.tblTeleEinsatz e ON g.TeleEinsatzID = e.TeleEinsatzID WHERE e.TeleEinsatzID IN (" + String.Join(",", paramNames) + ") " &
                    "GROUP BY s.EinsatzTyp, s.TeleEinsatzTyp ORDER BY s.TeleEinsatzTyp"

                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        aggregated.Add(New StatistikItem() With {
                            .EinsatzTyp = reader("EinsatzTyp").ToString(),
                            .Km = CDbl(reader("Km")),
                            .Std = CDbl(reader("Std"))
                        })
                    End While
                End Using

            End Using

            ' The legend panel stays collapsed while its entries are added and is shown again once
            ' the loop is done.
            SP_Statistik.Visibility = Visibility.Collapsed

            For Each row In aggregated
                ' Diagramm befüllen
                Dim valuesStd As New ChartValues(Of Double)()
                valuesStd.Add(row.Std)
                ' The hours and kilometre charts get one slice per type with the same colour from
                ' DicTeleEinsatzTypColors. If a type name has no colour entry, the lookup throws
                ' and the catch block shows the message.
                Chart_Statistik_Std.Series.Add(New PieSeries() With {
                .Title = row.EinsatzTyp,
                .Values = valuesStd,
                .DataLabels = False,
                .Fill = DicTeleEinsatzTypColors(row.EinsatzTyp)
            })

                Dim valuesKM As New ChartValues(Of Double)()
                valuesKM.Add(row.Km)
                Chart_Statistik_KM.Series.Add(New PieSeries() With {
                .Title = row.EinsatzTyp,
                .Values = valuesKM,
                .DataLabels = False,
                .Fill = DicTeleEinsatzTypColors(row.EinsatzTyp)
            })

                ' Legende (UC_ElementAssigned) befüllen
                Dim ucLbl As New UC_ElementAssigned With {
                    .UC_Title = row.EinsatzTyp,
                    .IsEnabled = False,
                    .Opacity = 0.75
                }
                ' Both branches set the same colour, checkbox and margin. They differ only in the
                ' right-hand subtitle text.
                With ucLbl
                    ' With boolRalritec only hours are shown, otherwise kilometres and hours.
                    If boolRalritec Then
                        .UC_SubTitleRight = Math.Round(row.Std, 2, MidpointRounding.AwayFromZero) & " Std."
                        .UC_ElementBackground = DicTeleEinsatzTypColors(row.EinsatzTyp)
                        .UC_IsCheckBoxVisibility = Visibility.Visible
                        .Margin = New Thickness(0, 0, 0, 5)

                    Else
                        .UC_SubTitleRight = Math.Round(row.Km, 2, MidpointRounding.AwayFromZero) & " km / " & Math.Round(row.Std, 2, MidpointRounding.AwayFromZero) & " Std."
                        .UC_ElementBackground = DicTeleEinsatzTypColors(row.EinsatzTyp)
                        .UC_IsCheckBoxVisibility = Visibility.Visible
                        .Margin = New Thickness(0, 0, 0, 5)
                    End If
                End With

                ' The title is renamed only after the colour lookups, which still use the original
                ' type name.
                If ucLbl.UC_Title = "Dokumentation" Then ucLbl.UC_Title = "Schaddokumentation"

                SP_Statistik.Children.Add(ucLbl)

                ' The checkbox is reached through a fixed path in the control's visual tree: the
                ' second child of the first child panel. If that layout changes, this cast fails.
                Dim cbo As CheckBox = ucLbl.Content.child.children(0).children(1)
                ' The tag holds the colour text without "#" and in lower case, the form
                ' SetOpacityLegende compares against each marker symbol's colour name.
                cbo.Tag = Replace(DicTeleEinsatzTypColors(row.EinsatzTyp).ToString(), "#", "").ToLower()

                AddHandler cbo.Click, AddressOf SetOpacityLegende
            Next

            SP_Statistik.Visibility = Visibility.Visible
            brdLoadStatistik.Visibility = Visibility.Collapsed

        Catch ex As Exception
            SP_Statistik.Visibility = Visibility.Visible
            brdLoadStatistik.Visibility = Visibility.Collapsed
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only overlays whose Id starts with "Karteninfo_" are searched. Each graphic whose marker
    ''' colour name equals the checkbox tag has its visibility flipped, not set, so clicking again
    ''' restores it.
    ''' </summary>
    Private Sub SetOpacityLegende(sender As Object, e As RoutedEventArgs)
        For i As Integer = 0 To UC_Map.myMapView.GraphicsOverlays.Count - 1
            If Left(UC_Map.myMapView.GraphicsOverlays(i).Id, 11) = "Karteninfo_" Then
                For j As Integer = 0 To UC_Map.myMapView.GraphicsOverlays(i).Graphics.Count - 1
                    If CType(UC_Map.myMapView.GraphicsOverlays(i).Graphics(j).Symbol, Esri.ArcGISRuntime.Symbology.SimpleMarkerSymbol).Color.Name.ToString().ToLower() = sender.tag.ToString() Then
                        UC_Map.myMapView.GraphicsOverlays(i).Graphics(j).IsVisible = Not UC_Map.myMapView.GraphicsOverlays(i).Graphics(j).IsVisible
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same colour match as SetOpacityLegende, but sets the marker size to 10 plus the
    ''' sender's value; a value of 4 gives size 14.
    ''' </summary>
    Private Sub SetSizeLegende(sender As Object, e As RoutedEventArgs)
        For i As Integer = 0 To UC_Map.myMapView.GraphicsOverlays.Count - 1
            If Left(UC_Map.myMapView.GraphicsOverlays(i).Id, 11) = "Karteninfo_" Then
                For j As Integer = 0 To UC_Map.myMapView.GraphicsOverlays(i).Graphics.Count - 1
                    If CType(UC_Map.myMapView.GraphicsOverlays(i).Graphics(j).Symbol, Esri.ArcGISRuntime.Symbology.SimpleMarkerSymbol).Color.Name.ToString().ToLower() = sender.tag.ToString() Then
                        CType(UC_Map.myMapView.GraphicsOverlays(i).Graphics(j).Symbol, Esri.ArcGISRuntime.Symbology.SimpleMarkerSymbol).Size = 10 + sender.value
                    End If
                Next
            End If
        Next
    End Sub
#End Region

#Region "PAUSEN"
    ''' <summary>
    ''' DT_LastSensorik is sorted by TeleGPSID descending, so the first row at or below the given ID
    ''' is the nearest sensor point at or before it. With rows 90, 70 and 40, an ID of 75 returns
    ''' 70. If no row qualifies, the function falls through and returns 0.
    ''' </summary>
    Private Function GetLastSensorikTeleGPSID(lngEinsatzID As Long, lngTeleGPSID As Long, Conn As SqlConnection) As Long
        For i As Integer = 0 To DT_LastSensorik.Rows.Count - 1
            If DT_LastSensorik.Rows(i).Item("TeleGPSID") <= lngTeleGPSID Then
                Return DT_LastSensorik.Rows(i).Item("TeleGPSID")
            End If

        Next
    End Function

    Private Sub FillDT_LastSensorik(lngEinsatzID As Long)
        Dim strSql As String
        ' Selects the GPS points of the operation with type 2 or 3 that have a sensor value other
        ' than sensor 171. The joins can list a point more than once, and newest points come
        ' first.
        strSql = "SELECT tblTeleGPS.TeleGPSID
        FROM tblTeleGPS INNER JOIN tblTeleGPSGeraet ON tblTeleGPS.TeleGPSID = tblTeleGPSGeraet.TeleGPSID INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID
        WHERE (tblTeleGPS.TeleEinsatzID = @EinsatzID) AND (tblTeleGPS.TeleEinsatzTypID IN (2, 3)) and tblTeleSensorWert.TeleSensorID <> 171
        ORDER BY tblTeleGPS.TeleGPSID DESC"

        Using conection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlCmd As New SqlCommand(strSql, conection)
                sqlCmd.Parameters.AddWithValue("@EinsatzID", lngEinsatzID)
                Using reader As SqlDataReader = sqlCmd.ExecuteReader()


                    ' A new table replaces the old one on each call, so stale points from an
                    ' earlier operation are not kept.
                    DT_LastSensorik = New DataTable With {
                        .TableName = "DT_EinsatzPunktdaten"
                    }
                    DT_LastSensorik.BeginLoadData()
                    DT_LastSensorik.Load(reader)
                    DT_LastSensorik.EndLoadData()

                End Using
            End Using
        End Using

    End Sub
#End Region

#Region "DRIVE"

    ''' <summary>
    ''' Finds the current point by comparing the first attribute key of each graphic with
    ''' lngActTeleGPSID, then moves intStep positions from it.
    ''' </summary>
    Private Sub MarkNextMarker(Optional intStep As Integer = 1)
        If lstMappoints_Drive.Count = 0 Then Exit Sub
        ' If the current point is not found, i stays -1, so a forward step lands on the first
        ' point.
        Dim i As Long = -1
        For g As Integer = 0 To lstMappoints_Drive.Count - 1
            If CDbl(lstMappoints_Drive(g).Attributes.Keys(0)) = lngActTeleGPSID Then
                i = g
                Exit For
            End If
        Next

        Dim GraphicNext As Esri.ArcGISRuntime.UI.Graphic

        Try
            ' An index outside the list raises an exception, which is used to clamp the step.
            ' Stepping before the start selects the first point, and stepping past the end selects
            ' the last.
            GraphicNext = lstMappoints_Drive(i + intStep)
        Catch ex As Exception
            If intStep < 0 Then
                GraphicNext = lstMappoints_Drive(0)
            Else
                GraphicNext = lstMappoints_Drive(lstMappoints_Drive.Count - 1)
            End If
        End Try

        lngActTeleGPSID = CLng(GraphicNext.Attributes.Keys(0))
        SetPOISelection(lngActTeleGPSID, False)
    End Sub

    Private Sub Drive_Left_Click(sender As Object, e As RoutedEventArgs)
        MarkNextMarker(-1)
    End Sub

    Private Sub Drive_Right_Click(sender As Object, e As RoutedEventArgs)
        MarkNextMarker(1)
    End Sub

    Private Sub Drive_Start_Click(sender As Object, e As RoutedEventArgs)
        If Not TimerDrive Is Nothing Then
            TimerDrive.Stop()
        End If
        ' Any running playback timer is stopped first. A new 150 ms timer replaces it, so repeated
        ' clicks do not speed up playback.
        TimerDrive = New DispatcherTimer() With {
             .Interval = New TimeSpan(0, 0, 0, 0, 150)
                    }
        With TimerDrive
            .Start()
        End With

        AddHandler TimerDrive.Tick, AddressOf Drive_Tick
    End Sub

    Private Sub Drive_Tick(sender As Object, e As System.EventArgs)
        ' Each tick moves the slider one point forward.
        Slider_Drive.Value += 1
    End Sub


    Private Sub Drive_Stop_Click(sender As Object, e As RoutedEventArgs)
        ' Stops playback but keeps the slider where it is.
        If Not IsNothing(TimerDrive) Then
            TimerDrive.Stop()
        End If
    End Sub

#End Region

#Region "SLIDER"
    ''' <summary>
    ''' While the mouse button is down the timer is not stopped, so it keeps checking until release
    ''' and only then selects a point.
    ''' </summary>
    Private Sub TimerStartSlider_Tick(sender As Object, e As System.EventArgs)
        'Weil nicht bei jeder Bewegung angezeigt werden soll
        If MainWindow_IsMouseDown Then Exit Sub

        sender.stop()

        Dim lngSliderIndex As Long = Slider_Drive.Value

        ' A slider value equal to the row count is pulled back by one so the row index stays in
        ' range.
        If DT_EinsatzPunktdaten.Rows.Count <= lngSliderIndex Then
            lngSliderIndex -= 1
        End If

        Dim lngTeleGPS As Long = DT_EinsatzPunktdaten.Rows(lngSliderIndex)("TeleGPSID")

        SetPOISelection(lngTeleGPS, True)
    End Sub

    Public Sub SetPOISelection(TeleGPS As Long, Optional boolEventFromSlider As Boolean = False)
        ' TeleGPSID 0 means no point: only the time label is removed and the selection is left as
        ' it is.
        If TeleGPS = 0 Then
            RemoveTimeLabel()
            Exit Sub
        End If

        lngActTeleGPSID = TeleGPS
        TeBoAdminTeleEinsatzID.Text = lngActTeleGPSID

        Dim lngSliderValue As Long

        '"Ausradieren" aller Selektierungen
        For i As Integer = 0 To lstMappoints_Drive.Count - 1
            Dim g As Esri.ArcGISRuntime.UI.Graphic = lstMappoints_Drive(i)
            If CDbl(g.Attributes.Keys(0)) = lngActTeleGPSID Then
                lngSliderValue = i
            End If
            If g.IsSelected = True Then
                g.IsSelected = False
            End If
        Next

        Dim ActGraphic As Esri.ArcGISRuntime.UI.Graphic = Nothing

        ' Errors while selecting and centering are swallowed, so point info, slider and label are
        ' still updated.
        Try
            ActGraphic = lstMappoints_Drive(lngSliderValue)

            ActGraphic.IsSelected = True

            ActGeometry = ActGraphic.Geometry
            UC_Map.myMapView.SetViewpointCenterAsync(ActGeometry)
        Catch ex As Exception
        End Try

        SetPunktInfos(lngActTeleGPSID)

        ' The slider is moved only when the call did not come from the slider.
        ' boolChangeSliderValue is True only for the length of this assignment.
        If boolEventFromSlider = False Then
            boolChangeSliderValue = True
            Slider_Drive.Value = lngSliderValue
            boolChangeSliderValue = False
        End If

        RemoveTimeLabel()

        ' The previous label timer is stopped and replaced, so only the latest selection shows its
        ' time label, 250 ms later.
        If Not TimerShowTimestampLabel Is Nothing Then TimerShowTimestampLabel.Stop()
        TimerShowTimestampLabel = New DispatcherTimer() With {
             .Interval = New TimeSpan(0, 0, 0, 0, 250)
                    }

        With TimerShowTimestampLabel
            .Start()
        End With

        AddHandler TimerShowTimestampLabel.Tick, AddressOf TimerShowTimestampLabel_Tick


        If boolRalritec Then
            SearchUCSchaden(lngActTeleGPSID)
        End If

    End Sub

    ''' <summary>
    ''' When set, the legend shows hours only and each point selection also highlights the matching
    ''' damage entry.
    ''' </summary>
    Public boolRalritec As Boolean
    Private Sub SearchUCSchaden(MarkedTeleGPSID As Long)
        ' Entries are matched by their Tag against the TeleGPSID. The matching entry gets the blue
        ' border and is remembered in ActSelectedSchadenBorder; all others get the light gray
        ' border.
        For Each row As UC_ElementAssigned In SP_Schaeden.Children
            If row.Tag = MarkedTeleGPSID Then
                row.UC_BorderBrush = clsThememanager.Default_Blue
                ActSelectedSchadenBorder = row
            Else
                row.UC_BorderBrush = clsThememanager.BorderLine_GrayLight
            End If
        Next
    End Sub

#End Region

#Region "PunktBeschriftung"
    ''' <summary>
    ''' Any earlier label is removed first, and nothing is drawn when boolTerminal is set. The label
    ''' shows strActSelectedTime, centered 20 pixels above the point.
    ''' </summary>
    Private Sub ShowTimeLabel(Geo As Esri.ArcGISRuntime.Geometry.Geometry)

        Try
            RemoveTimeLabel()

            If boolTerminal = True Then Exit Sub

            Dim Symbol As Esri.ArcGISRuntime.Symbology.TextSymbol = New Esri.ArcGISRuntime.Symbology.TextSymbol(strActSelectedTime, System.Drawing.Color.Black, 9, Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Center, Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom)

            Symbol.BackgroundColor = System.Drawing.Color.White
            Symbol.OffsetY = 20


            Dim g As Graphic = New Graphic(Geo, Symbol)

            ' The fixed overlay Id "OL_TimeSpan" is the key RemoveTimeLabel uses to find and
            ' delete this label.
            Dim GraphicOverlay = New GraphicsOverlay() With {
                 .Id = "OL_TimeSpan"
            }
            GraphicOverlay.Graphics.Add(g)

            Dim ActGeoView As Object
            ' The label goes to the scene view in 3D mode and to the map view otherwise.
            ' RemoveTimeLabel makes the same choice, so it always searches the view that holds the
            ' label.
            If UC_Map.bool3D Then
                ActGeoView = UC_Map.MySceneView
            Else
                ActGeoView = UC_Map.myMapView
            End If

            'Sorgt dafür dass die Zeitbeschriftung beim Zoomen immer im Abstand x pixel bliebt
            GraphicOverlay.RenderingMode = GraphicsRenderingMode.Dynamic

            ActGeoView.GraphicsOverlays.Add(GraphicOverlay)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub RemoveTimeLabel()
        Dim AllItems As New List(Of Object)

        Dim ActGeoView As Object
        If UC_Map.bool3D Then
            ActGeoView = UC_Map.MySceneView
        Else
            ActGeoView = UC_Map.myMapView
        End If

        ' The loop runs backwards so RemoveAt does not shift overlays that are still to be
        ' checked.
        For i As Integer = ActGeoView.GraphicsOverlays.Count - 1 To 0 Step -1
            If ActGeoView.GraphicsOverlays(i).Id = "OL_TimeSpan" Then
                ActGeoView.GraphicsOverlays.RemoveAt(i)
            End If

        Next

    End Sub

    Private Sub TimerShowTimestampLabel_Tick(sender As Object, e As System.EventArgs)
        ' The timer fires once: it stops itself and then draws the label at the geometry stored by
        ' the last SetPOISelection.
        sender.stop()
        ShowTimeLabel(ActGeometry)
    End Sub
#End Region

#Region "Höhengrafik, SchadenListe"
    Private Sub MI_ChangeProfil(sender As Object, e As RoutedEventArgs)
        ' The clicked menu item's Name becomes the profile key, and the line chart is redrawn for
        ' the current record.
        strActChartProfil = sender.name
        SetLineChart(MainPagePropertys.lngActID)
    End Sub
#End Region


End Class
