' Drives the statistics chart pane and two map helpers for the main window. Chart_Statistik sets
' the back and next buttons from the tab index, then fills a pie chart of summed Std or km per
' EinsatzTyp for the current lngActTeleEinsatzID, lazily creating the page and caching the loaded
' ID in the chart's Tag. SetOpacityLegende toggles a legend category on or off and reapplies
' visibility to map graphics, calling CloseFlyouts first. MultiSelectPOIsAsync gathers graphics
' that intersect a drawn area and hands them to SelectPOIsAsync_Auswahl.
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Module ModFunctions

    ''' <summary>
    ''' lngIndex is the tab position in TabControl_Statistik: both buttons are enabled first and
    ''' then dimmed at the ends, so with two tabs index 0 disables back and index 1 (1 &gt;= 2 - 1)
    ''' disables next.
    ''' </summary>
    Public Sub Chart_Statistik(lngIndex As Long)
        Member_MainWindows.SP_ChartStatistik.Visibility = Visibility.Visible
        Member_MainWindows.btnBack.IsEnabled = True
        Member_MainWindows.btnBack.Opacity = 1
        Member_MainWindows.btnNext.IsEnabled = True
        Member_MainWindows.btnNext.Opacity = 1
        If lngIndex = 0 Then
            Member_MainWindows.btnBack.IsEnabled = False
            Member_MainWindows.btnBack.Opacity = 0.8
        End If
        If lngIndex >= Member_MainWindows.TabControl_Statistik.Items.Count - 1 Then
            Member_MainWindows.btnNext.IsEnabled = False
            Member_MainWindows.btnNext.Opacity = 0.8
        End If

        ' With no current ID the pane is hidden and no page is created or queried.
        If lngActTeleEinsatzID = 0 Then
            Member_MainWindows.SP_ChartStatistik.Visibility = Visibility.Collapsed
            Exit Sub
        End If

        Dim Sql As String
        Dim sda As SqlDataReader = Nothing
        Dim lngVersion As Long
        Select Case lngIndex
            Case 0
                If IsNothing(Member_Page_TelematikStatistik_Stunden) Then Member_Page_TelematikStatistik_Stunden = New Page_TelematikStatistik_Stunden
                ' Tag holds the last ID this chart was built for, so a repeated call for the same
                ' ID returns here without touching the database.
                If lngActTeleEinsatzID = Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Tag Then Exit Sub
                Sql = "SELECT TeleVersionID
                FROM tblTeleEinsatz
                WHERE (TeleEinsatzID = @TeleEinsatzID)"
                Dim sqlc As New SqlCommand(Sql, conn_SQL)
                sqlc.Parameters.AddWithValue("@TeleEinsatzID", lngActTeleEinsatzID)
                sda = sqlc.ExecuteReader
                ' Only the last row's value survives; if no row matches, lngVersion stays 0 and
                ' the chart is built.
                While sda.Read()
                    lngVersion = sda.GetValue(0)
                End While
                sda.Close()
                ' Version 1 has no chart: the pane is hidden and the ID is still stored in Tag so
                ' the version query is not repeated for it.
                If lngVersion = 1 Then
                    Member_MainWindows.SP_ChartStatistik.Visibility = Visibility.Collapsed
                    Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Tag = lngActTeleEinsatzID
                    Exit Sub
                End If

                ' Old slices are removed before the new query so slices from the previous ID do
                ' not remain.
                Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Series.Clear()
                ' Grouping by ID and EinsatzTyp, then filtering the ID in HAVING, yields one row
                ' per EinsatzTyp with its summed hours.
                Sql = "SELECT vw_TeleStatistik.EinsatzTyp, Sum(vw_TeleStatistik.Std) AS SummevonStd
                FROM vw_TeleStatistik
                GROUP BY vw_TeleStatistik.TeleEinsatzID, vw_TeleStatistik.EinsatzTyp
                HAVING (((vw_TeleStatistik.TeleEinsatzID) = (@TeleEinsatzID)))"
                Dim sqlc2 As New SqlCommand(Sql, conn_SQL)
                sqlc2.Parameters.AddWithValue("@TeleEinsatzID", lngActTeleEinsatzID)
                sda = sqlc2.ExecuteReader
                Try
                    While sda.Read()
                        ' Each row becomes its own single-value pie slice. Fill is looked up by
                        ' the slice title, so an EinsatzTyp missing from DicTeleEinsatzTypColors
                        ' throws here, and the Finally block still closes the reader. Tag is set
                        ' only inside the loop, so with no rows the next call queries again.
                        Dim DoubleValues As New ChartValues(Of Double)
                        DoubleValues.Add(sda.GetValue(1))
                        Dim psTemp As New PieSeries
                        psTemp.Title = sda.GetValue(0)
                        psTemp.Values = DoubleValues
                        psTemp.DataLabels = True
                        psTemp.Fill = DicTeleEinsatzTypColors.Item(psTemp.Title)
                        Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Series.Add(psTemp)
                        Member_Page_TelematikStatistik_Stunden.Chart_Statistik.Tag = lngActTeleEinsatzID
                    End While
                Finally
                    sda.Close()
                End Try

            ' Same flow as case 0, but summing km into the kilometre page's chart; other index
            ' values only update the buttons.
            Case 1
                If IsNothing(Member_Page_TelematikStatistik_Kilometer) Then Member_Page_TelematikStatistik_Kilometer = New Page_TelematikStatistik_Kilometer
                If lngActTeleEinsatzID = Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Tag Then Exit Sub

                Sql = "SELECT TeleVersionID
                FROM tblTeleEinsatz
                WHERE (TeleEinsatzID = @TeleEinsatzID)"
                Dim sqlc As New SqlCommand(Sql, conn_SQL)
                sqlc.Parameters.AddWithValue("@TeleEinsatzID", lngActTeleEinsatzID)
                sda = sqlc.ExecuteReader
                While sda.Read()
                    lngVersion = sda.GetValue(0)
                End While
                sda.Close()
                If lngVersion = 1 Then
                    Member_MainWindows.SP_ChartStatistik.Visibility = Visibility.Collapsed
                    Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Tag = lngActTeleEinsatzID
                    Exit Sub
                End If

                Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Series.Clear()
                Sql = "SELECT vw_TeleStatistik.EinsatzTyp, Sum(vw_TeleStatistik.km) AS Summevonkm
                FROM vw_TeleStatistik
                GROUP BY vw_TeleStatistik.TeleEinsatzID, vw_TeleStatistik.EinsatzTyp
                HAVING (((vw_TeleStatistik.TeleEinsatzID) = (@TeleEinsatzID)))"
                Dim sqlc2 As New SqlCommand(Sql, conn_SQL)
                sqlc2.Parameters.AddWithValue("@TeleEinsatzID", lngActTeleEinsatzID)
                sda = sqlc2.ExecuteReader
                Try
                    While sda.Read()
                        Dim DoubleValues As New ChartValues(Of Double)
                        DoubleValues.Add(sda.GetValue(1))
                        Dim psTemp As New PieSeries
                        psTemp.Title = sda.GetValue(0)
                        psTemp.Values = DoubleValues
                        psTemp.DataLabels = True
                        psTemp.Fill = DicTeleEinsatzTypColors.Item(psTemp.Title)
                        Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Series.Add(psTemp)
                        Member_Page_TelematikStatistik_Kilometer.Chart_Statistik.Tag = lngActTeleEinsatzID
                    End While
                Finally
                    sda.Close()
                End Try

        End Select

    End Sub
    ''' <summary>
    ''' Click handler for a legend button whose Tag names a category. It first closes flyouts, stops
    ''' the drive timer and clears time-span symbols, then flips the button's eye icon and the
    ''' category's hidden state.
    ''' </summary>
    Private Sub SetOpacityLegende(sender As Object, e As RoutedEventArgs)
        Dim btn As Button = sender
        Dim ImageBrushNew As New ImageBrush

        CloseFlyouts()
        If Member_MainWindows.FlyoutPoiInfo.IsOpen = True Then
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
        End If
        If Member_MainWindows.FlyoutDrive.IsOpen = True Then
            Member_MainWindows.FlyoutDrive.IsOpen = False
        End If
        If Not IsNothing(TimerDrive) Then
            If TimerDrive.IsEnabled = True Then TimerDrive.Stop()
        End If

        RemoveTimeSpanSymbols(False)
        ' The current icon is identified by its pack URI text: eye (2) switches to eye (1), and
        ' any other image switches to eye (2).
        If CType(btn.Background, ImageBrush).ImageSource.ToString = "pack://application:,,,/GalriTix;component/Images/eye (2).png" Then
            ImageBrushNew.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/eye (1).png"))
        Else
            ImageBrushNew.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/eye (2).png"))
        End If
        btn.Background = ImageBrushNew

        ' Tag is toggled in lstLegendeInvisibleObjects, so clicking twice restores the category.
        If lstLegendeInvisibleObjects.Contains(btn.Tag) = False Then
            lstLegendeInvisibleObjects.Add(btn.Tag)
        Else
            lstLegendeInvisibleObjects.Remove(btn.Tag)
        End If

        ' Graphics in the OL_TimeSpan overlay are left alone. For the rest, the first attribute
        ' key is looked up in DicTeleInfo, and the second "|"-separated field of its value is the
        ' category; for a value "a|B|c" the category is "B". Graphics whose key is not in
        ' DicTeleInfo keep their current visibility.
        For Each go As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
            If go.Id <> "OL_TimeSpan" Then
                For Each goe As Graphic In go.Graphics
                    If DicTeleInfo.ContainsKey(goe.Attributes.Keys(0)) = True Then
                        If lstLegendeInvisibleObjects.Contains(Split(DicTeleInfo.Item(goe.Attributes.Keys(0)), "|")(1)) = True Then
                            ' A hidden graphic is also deselected so no selection stays on
                            ' something invisible.
                            goe.IsVisible = False
                            goe.IsSelected = False
                        Else
                            goe.IsVisible = True
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing while POI adding, measurement, flight mode or tracking is active, or while
    ''' TimerDrive is running. Otherwise each GridMain child whose type name is "Flyout" is visited
    ''' late-bound: FlyoutMenuLeftMini is opened, FlyoutPoiInfo, FlyoutDrive and FlyoutLegende are
    ''' left as they are, and every other flyout is closed.
    ''' </summary>
    Public Sub CloseFlyouts()
        If bool_AddPOI = True Or bool_Measurement = True Or boolFlightMode = True Or boolTracking = True Then
        Else
            If IsNothing(TimerDrive) = False Then
                If TimerDrive.IsEnabled = True Then
                    Exit Sub
                End If
            End If
            For Each Flyoutstuff In Member_MainWindows.GridMain.Children
                If Flyoutstuff.GetType.Name = "Flyout" Then
                    If Flyoutstuff.name = "FlyoutMenuLeftMini" Then
                        Flyoutstuff.isopen = True
                    Else
                        If Not (Flyoutstuff.name = "FlyoutPoiInfo" Or Flyoutstuff.name = "FlyoutDrive" Or Flyoutstuff.name = "FlyoutLegende") Then
                            If Flyoutstuff.isopen Then Flyoutstuff.isopen = False
                        End If
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Open Multiselect Window
    ''' </summary>
    ''' <param name="area"></param>
    ''' <remarks></remarks>
    Public Sub MultiSelectPOIsAsync(ByVal area As Esri.ArcGISRuntime.Geometry.Geometry)
        ' Both flags are cleared before each search, whether or not anything is found.
        boolFoundPOI = False
        boolShowTimeline = False
        'Projection
        Dim listEvnIDsPOIs As New List(Of Graphic)
        ' The area is projected to WGS84 once, before all intersection tests.
        area = GeometryEngine.Project(area, SpatialReferences.Wgs84)
        'Run
        For ol As Integer = 0 To Member_Page_Gmap.myMapView.GraphicsOverlays.Count - 1
            ' The Try wraps a whole overlay, so an exception on one graphic skips the rest of that
            ' overlay and is swallowed, while later overlays are still searched.
            Try
                For pt As Integer = 0 To Member_Page_Gmap.myMapView.GraphicsOverlays(ol).Graphics.Count - 1
                    Dim poiGraphic As Graphic = Member_Page_Gmap.myMapView.GraphicsOverlays(ol).Graphics(pt)
                    ' The graphic whose geometry equals the area itself, such as the drawn
                    ' selection shape, is skipped, and text labels are never collected.
                    If poiGraphic.Geometry.Equals(area) = False Then
                        If poiGraphic.Symbol.GetType().Name <> "TextSymbol" Then
                            If GeometryEngine.Intersects(area, poiGraphic.Geometry) Then
                                listEvnIDsPOIs.Add(poiGraphic)
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        Next

        ' The selection step runs only when at least one graphic intersects; an empty hit list
        ' leaves only the cleared flags.
        If listEvnIDsPOIs.Count > 0 Then
            SelectPOIsAsync_Auswahl(listEvnIDsPOIs)
        End If
    End Sub

End Module
