' Builds the own-POI filter lists for the map control, moves the map into a floating window and
' back, and collects record IDs whose coordinates fall inside a map rectangle. LoadOwnPois reads
' grouped POI titles from tblGISKartenInfos and creates one checkbox with a coloured marker per
' title in the menu, and for one object ID a second copy in a panel over the map. Both copies
' share one click handler and take their checked state from lstCheckedOwnPois. UndockMapWithMenu
' and DockMapWithMenu move brdMap and brdMapSettings between GridMap and a window held in
' _floatingWin and _floatingRoot, and that window's Closed event leads back into docking. The
' FillList methods take an envelope and append unique IDs to the caller's list, each for a
' different storage form: numeric X/Y columns, a point string, or a SQL Server geography column.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base
Imports Esri.ArcGISRuntime.Geometry

Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged

    ' 1. Variable für das Pop-out-Fenster

    Public Sub LoadOwnPois()
        ' Both lists are rebuilt from scratch on each call, so calling again does not duplicate
        ' entries; the checked state survives only through lstCheckedOwnPois.
        MI_OwnPOI.Items.Clear()
        SP_OwnPOIs.Children.Clear()

        Dim bolMap As Boolean = False
        ' The second checkbox copy for SP_OwnPOIs is built only when the active object ID is 159;
        ' otherwise only the menu is filled and brd_OwnPOIs is not touched anywhere in this
        ' method.
        If lngActDBObjectID = 159 Then
            bolMap = True
            brd_OwnPOIs.Visibility = Visibility.Visible
        End If

        ' Holds the titles already shown. The query groups by MarkerArt, Title and Modul, so a
        ' title with two marker kinds returns two rows, and only the first of them in module order
        ' gets a checkbox.
        Dim lstTitles As New List(Of String)
        Dim btColor As Byte
        Dim spIcon As StackPanel, chkOwnPOI As CheckBox
        Dim strActModul As String = ""
        ' Matches own POIs that are public, or private to the current user, plus every ShapeImport
        ' row of the client whatever its state. Ordering by Modul keeps each module's titles
        ' together, so a separator is needed only at a module change. The columns are read by
        ' index below: 0 colour, 1 marker kind, 2 title, 4 module.
        Dim strSQL As String = "SELECT Max(tblGISKartenInfos.MarkerColor) AS Color, tblGISKartenInfos.MarkerArt, tblGISKartenInfos.Title, Count(tblGISKartenInfos.KartInfoID) AS Anzahl, tblGISKartenInfos.Modul
        FROM tblGISKartenInfos 
        WHERE (((State=@State_Public) OR ((State=@State_Private) AND (User=@Username))) AND (ClientID=@ClientID) AND (Modul=@Modul_OwnPOI)) OR ((Modul=@Modul_ShapeImport) AND (ClientID=@ClientID))
        GROUP BY tblGISKartenInfos.MarkerArt, tblGISKartenInfos.Title, tblGISKartenInfos.Modul
        ORDER BY tblGISKartenInfos.Modul"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLComm.Parameters.AddWithValue("@State_Public", "public")
                SQLComm.Parameters.AddWithValue("@State_Private", "private")
                SQLComm.Parameters.AddWithValue("@Username", strActUsername)
                SQLComm.Parameters.AddWithValue("@Modul_OwnPOI", "Eigene POIs")
                SQLComm.Parameters.AddWithValue("@Modul_ShapeImport", "ShapeImport")
                ' This reader stays open while GetTitleAnzahl runs a second command on SQLConn, so
                ' the connection has to allow multiple active result sets.
                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    While SQLReader.Read
                        If lstTitles.Contains(CStr(SQLReader.Item("Title"))) = False Then
                            lstTitles.Add(CStr(SQLReader.Item("Title")))

                            ' strActModul starts empty, so the first row only records its module.
                            ' A separator is added there only if the menu already holds items.
                            If Len(strActModul) = 0 Then
                                If MI_OwnPOI.Items.Count > 0 Then MI_OwnPOI.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})
                                strActModul = CStr(SQLReader.GetValue(4))
                            ElseIf strActModul <> SQLReader.GetValue(4) Then
                                ' A module change, e.g. from "Eigene POIs" to "ShapeImport", puts
                                ' a themed separator between the two groups.
                                MI_OwnPOI.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})
                                strActModul = CStr(SQLReader.GetValue(4))
                            End If

                            ' Column 1 is MarkerArt, not a colour; it selects the marker shape
                            ' compared below with "1" and "2".
                            btColor = SQLReader.GetValue(1)

                            spIcon = New StackPanel With {.Orientation = Orientation.Horizontal}
                            ' The title in Tag is the key that is matched against
                            ' lstCheckedOwnPois below.
                            chkOwnPOI = New CheckBox With {.Tag = SQLReader.GetValue(2), .Margin = New Thickness(0, 0, 5, 0), .VerticalAlignment = VerticalAlignment.Center}
                            ' The menu and map checkboxes use the same handler.
                            AddHandler chkOwnPOI.Click, AddressOf chkOwnPOI_Click

                            Dim spIconMap As StackPanel, chkOwnPOI_Map As CheckBox
                            If bolMap = True Then
                                spIconMap = New StackPanel With {.Orientation = Orientation.Horizontal}
                                chkOwnPOI_Map = New CheckBox With {.Tag = SQLReader.GetValue(2), .Margin = New Thickness(0, 0, 5, 0), .VerticalAlignment = VerticalAlignment.Center}
                                AddHandler chkOwnPOI_Map.Click, AddressOf chkOwnPOI_Click
                            End If

                            ' A title is shown checked when any remembered checkbox has the same
                            ' Tag. This restores the selection after the lists are rebuilt.
                            For i As Integer = 0 To lstCheckedOwnPois.Count - 1
                                If lstCheckedOwnPois.Item(i).Tag = chkOwnPOI.Tag Then
                                    chkOwnPOI.IsChecked = True
                                    If bolMap = True Then chkOwnPOI_Map.IsChecked = True
                                End If
                            Next

                            ' The colour is Max(MarkerColor) per group. A NULL or empty value
                            ' falls back to grey #808080, so FromHtml always gets a value.
                            Dim strColor As String = If(SQLReader.IsDBNull(0), "", CStr(SQLReader.GetValue(0)))
                            If Len(strColor) = 0 Then strColor = "#808080"

                            Dim brdAssetMarker As New Border, brdAssetMarker_Map As New Border
                            ' Kind 1 is a 15×15 circle, with the corner radius equal to its
                            ' height. Kind 2 is a filled 8×15 bar. Every other kind is an unfilled
                            ' 8×15 frame whose 2-pixel border carries the colour. The map copy
                            ' repeats the same settings.
                            If btColor = "1" Then
                                brdAssetMarker.Height = 15
                                brdAssetMarker.Width = brdAssetMarker.Height
                                brdAssetMarker.CornerRadius = New System.Windows.CornerRadius(brdAssetMarker.Height)
                                ' FromHtml yields a System.Drawing colour, and only R, G and B are
                                ' copied into the WPF colour, so FromRgb makes the brush fully
                                ' opaque.
                                brdAssetMarker.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                brdAssetMarker.BorderThickness = New Thickness(1)
                                brdAssetMarker.BorderBrush = clsThememanager.Default_SlateGray
                                If bolMap = True Then
                                    brdAssetMarker_Map.Height = 15
                                    brdAssetMarker_Map.Width = brdAssetMarker.Height
                                    brdAssetMarker_Map.CornerRadius = New System.Windows.CornerRadius(brdAssetMarker.Height)
                                    brdAssetMarker_Map.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                    brdAssetMarker_Map.BorderThickness = New Thickness(1)
                                    brdAssetMarker_Map.BorderBrush = clsThememanager.Default_SlateGray
                                End If
                            ElseIf btColor = "2" Then
                                brdAssetMarker.Height = 8
                                brdAssetMarker.Width = 15
                                brdAssetMarker.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                brdAssetMarker.BorderThickness = New Thickness(1)
                                brdAssetMarker.BorderBrush = clsThememanager.Default_SlateGray
                                If bolMap = True Then
                                    brdAssetMarker_Map.Height = 8
                                    brdAssetMarker_Map.Width = 15
                                    brdAssetMarker_Map.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                    brdAssetMarker_Map.BorderThickness = New Thickness(1)
                                    brdAssetMarker_Map.BorderBrush = clsThememanager.Default_SlateGray
                                End If
                            Else
                                brdAssetMarker.Height = 8
                                brdAssetMarker.Width = 15
                                brdAssetMarker.Background = Nothing
                                brdAssetMarker.BorderThickness = New Thickness(2)
                                brdAssetMarker.BorderBrush = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                brdAssetMarker.VerticalAlignment = VerticalAlignment.Center
                                If bolMap = True Then
                                    brdAssetMarker_Map.Height = 8
                                    brdAssetMarker_Map.Width = 15
                                    brdAssetMarker_Map.Background = Nothing
                                    brdAssetMarker_Map.BorderThickness = New Thickness(2)
                                    brdAssetMarker_Map.BorderBrush = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(strColor).R, System.Drawing.ColorTranslator.FromHtml(strColor).G, System.Drawing.ColorTranslator.FromHtml(strColor).B))
                                    brdAssetMarker_Map.VerticalAlignment = VerticalAlignment.Center
                                End If
                            End If

                            brdAssetMarker.Margin = New Thickness(10, 0, 0, 0)


                            ' This replaces the margin given when the checkbox was created and
                            ' shifts it 15 pixels left, against the marker's 10-pixel left margin.
                            chkOwnPOI.Margin = New Thickness(-15, 0, 0, 0)


                            spIcon.Children.Add(brdAssetMarker)

                            If bolMap = True Then
                                brdAssetMarker_Map.Margin = New Thickness(10, 0, 0, 0)
                                chkOwnPOI_Map.Margin = New Thickness(-15, 0, 0, 0)
                                spIconMap.Children.Add(brdAssetMarker_Map)
                            End If

                            ' The label is the title followed by the count from GetTitleAnzahl in
                            ' N0 format. For example, a title "Brunnen" with 1234 rows shows
                            ' "Brunnen (1,234)" in an English culture. That count covers all rows
                            ' of the client with the title, so it can exceed what the grouped
                            ' query matched.
                            Dim txtInfo As New TextBlock With {.Text = SQLReader.GetValue(2) & " (" & GetTitleAnzahl(CStr(SQLReader.Item("Title")), SQLConn).ToString("N0") & ")", .FontSize = 13, .Margin = New Thickness(5), .VerticalAlignment = VerticalAlignment.Center, .FontWeight = FontWeights.SemiBold, .TextAlignment = TextAlignment.Left, .Foreground = clsThememanager.Default_SlateGray}
                            spIcon.Children.Add(txtInfo)

                            chkOwnPOI.Content = spIcon
                            MI_OwnPOI.Items.Add(chkOwnPOI)

                            If bolMap = True Then
                                ' The map label queries the count a second time instead of reusing
                                ' the menu label's value.
                                Dim txtInfo_Map As New TextBlock With {.Text = SQLReader.GetValue(2) & " (" & GetTitleAnzahl(CStr(SQLReader.Item("Title")), SQLConn).ToString("N0") & ")", .FontSize = 13, .Margin = New Thickness(5), .VerticalAlignment = VerticalAlignment.Center, .FontWeight = FontWeights.SemiBold, .TextAlignment = TextAlignment.Left, .Foreground = clsThememanager.Default_SlateGray}
                                spIconMap.Children.Add(txtInfo_Map)

                                chkOwnPOI_Map.Content = spIconMap
                                SP_OwnPOIs.Children.Add(chkOwnPOI_Map)
                            End If
                        End If
                    End While
                End Using
            End Using
        End Using

        ' An empty result disables and dims the menu and hides the map panel. Otherwise both are
        ' enabled again, since an earlier call may have disabled them.
        If MI_OwnPOI.Items.Count = 0 Then
            MI_OwnPOI.IsEnabled = False
            MI_OwnPOI.Opacity = 0.6

            If bolMap = True Then
                brd_OwnPOIs.Visibility = Visibility.Collapsed
            End If
        Else
            MI_OwnPOI.IsEnabled = True
            MI_OwnPOI.Opacity = 1

            If bolMap = True Then
                brd_OwnPOIs.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts all rows of the active client with exactly this title, with no filter on module,
    ''' state or user. It reuses the caller's open connection instead of opening its own.
    ''' </summary>
    Private Function GetTitleAnzahl(Title As String, SQLConn As SqlConnection) As Integer
        Dim strSQL As String = "SELECT Count(tblGISKartenInfos.Title) AS Anzahl
        FROM tblGISKartenInfos
        WHERE (((tblGISKartenInfos.ClientID) = @ClientID) AND ((tblGISKartenInfos.Title) = @Title))"

        Using SQLComm As New SqlCommand(strSQL, SQLConn)
            SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLComm.Parameters.AddWithValue("@Title", Title)
            Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                ' Count without GROUP BY always returns one row, so Read succeeds even when no
                ' title matches, and the result is then 0.
                If SQLReader.Read Then
                    Return CInt(SQLReader.Item("Anzahl"))
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Hands a web address to Process.Start, so the shell opens it with the default handler.
    ''' </summary>
    Private Sub btnMore_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://www.gis-vendor.example/videos/")
    End Sub

    ''' <summary>
    ''' Hovering raises the panel to full opacity; leaving it returns the panel to 0.5.
    ''' </summary>
    Private Sub brd_OwnPOIs_MouseEnter(sender As Object, e As MouseEventArgs)
        brd_OwnPOIs.Opacity = 1
    End Sub

    Private Sub brd_OwnPOIs_MouseLeave(sender As Object, e As MouseEventArgs)
        brd_OwnPOIs.Opacity = 0.5
    End Sub

    Private Sub UndockMapWithMenu()
        If _floatingWin IsNot Nothing Then Exit Sub  ' bereits ausgeklinkt

        ' 4. Neues Root-Grid mit transparentem Hintergrund (für Overlay/Rahmen)
        _floatingRoot = New Grid With {.Background = Brushes.Transparent}

        ' 5. Beide Controls aus dem alten Grid lösen und ins Floating-Grid legen
        If GridMap.Children.Contains(brdMap) Then
            ' The element is removed before it is added, because a WPF element can have only one
            ' logical parent, and adding it while still attached throws.
            GridMap.Children.Remove(brdMap)
            _floatingRoot.Children.Add(brdMap)
        End If
        If GridMap.Children.Contains(brdMapSettings) Then
            GridMap.Children.Remove(brdMapSettings)
            _floatingRoot.Children.Add(brdMapSettings)
        End If

        ' The menu item now toggles the other way, the import, separator and settings entries are
        ' hidden, and UC_Ausgeklinkt takes the map's place in the main window.
        MI_Ausklinken.Header = "Karte einklinken"
        MI_Import.Visibility = Visibility.Collapsed
        MI_Separator.Visibility = Visibility.Collapsed
        MI_OpenSettings.Visibility = Visibility.Collapsed
        UC_Ausgeklinkt.Visibility = Visibility.Visible

        ' 6. Neues Fenster erzeugen
        _floatingWin = New MahApps.Metro.Controls.MetroWindow With
        {
            .Title = strActApplicationTitle & " | Karte {strActModul}",
            .MinWidth = MainWindow_Global.MinWidth,
            .MinHeight = MainWindow_Global.MinHeight,
            .Width = MainWindow_Global.Width,
            .Height = MainWindow_Global.Height,
            .WindowStartupLocation = WindowStartupLocation.CenterOwner,
            .Owner = MainWin,
            .WindowTitleBrush = MainWindow_Global.WindowTitleBrush,
            .NonActiveWindowTitleBrush = MainWindow_Global.NonActiveWindowTitleBrush,
            .BorderBrush = MainWindow_Global.BorderBrush,
            .TitleForeground = MainWindow_Global.TitleForeground,
            .OverrideDefaultWindowCommandsBrush = MainWindow_Global.OverrideDefaultWindowCommandsBrush,
            .Foreground = MainWindow_Global.Foreground,
            .ShowInTaskbar = False
        }

        ' Closing the window through its own title bar runs FloatingWin_Closed, which docks the
        ' map back.
        AddHandler _floatingWin.Closed, AddressOf FloatingWin_Closed
        _floatingWin.Content = _floatingRoot
        ' Show, not ShowDialog, keeps the main window usable. The Owner set above keeps the
        ' floating window in front of the main window.
        _floatingWin.Show()
    End Sub

    Private Sub DockMapWithMenu()
        ' Does nothing unless a floating window exists, so repeated calls have no effect.
        If _floatingWin Is Nothing Then Exit Sub

        If _floatingRoot IsNot Nothing Then
            If _floatingRoot.Children.Contains(brdMap) Then
                _floatingRoot.Children.Remove(brdMap)
                ' Re-added children go to the end of GridMap's collection, map first and settings
                ' second, so the settings border lies above the map in drawing order.
                GridMap.Children.Add(brdMap)
            End If
            If _floatingRoot.Children.Contains(brdMapSettings) Then
                _floatingRoot.Children.Remove(brdMapSettings)
                GridMap.Children.Add(brdMapSettings)
            End If
        End If

        ' Content is cleared before Close, so the closing window no longer holds _floatingRoot.
        _floatingWin.Content = Nothing
        ' The handler is removed first. Otherwise Close would raise Closed, and FloatingWin_Closed
        ' would re-enter this method while _floatingWin is still set.
        RemoveHandler _floatingWin.Closed, AddressOf FloatingWin_Closed
        _floatingWin.Close()

        ' Clearing both fields lets UndockMapWithMenu run again, because its guard checks
        ' _floatingWin.
        _floatingWin = Nothing
        _floatingRoot = Nothing

        MI_Ausklinken.Header = "Karte ausklinken"
        MI_Import.Visibility = Visibility.Visible
        MI_Separator.Visibility = Visibility.Visible
        MI_OpenSettings.Visibility = Visibility.Visible
        UC_Ausgeklinkt.Visibility = Visibility.Collapsed
        UC_Ausgeklinkt.Visibility = Visibility.Collapsed
    End Sub

    Private Sub FloatingWin_Closed(sender As Object, e As EventArgs)
        ' The check skips docking when _floatingWin is already cleared.
        If _floatingWin IsNot Nothing Then
            DockMapWithMenu()
        End If
    End Sub

    ''' <summary>
    ''' Projects the bounding extent of any geometry to WGS84, so a polygon becomes its enclosing
    ''' rectangle in longitude and latitude degrees. This is the form BuildRectPolygonWktGeogCCW
    ''' needs, since it writes SRID 4326.
    ''' </summary>
    Public Function GetRectEnvelopeWgs84(rect As Esri.ArcGISRuntime.Geometry.Geometry) As Envelope
        Return GeometryEngine.Project(rect.Extent, SpatialReferences.Wgs84)
    End Function

    ''' <summary>
    ''' Appends IDs of rows whose coordinate columns fall inside env. Table and column names from
    ''' clsInfos go into the SQL text in brackets, while the bounds go in as parameters. The query
    ''' text is stored in the shared strSQL field, not a local. Any exception ends the method
    ''' without a message and leaves IDList with the IDs added so far.
    ''' </summary>
    Public Sub FillList_XY(clsInfos As SearchPOIInformations, IDList As List(Of Long), env As Envelope)
        Try
            If clsInfos.MustXYUmrechnen Then
                ' TRY_CONVERT gives NULL for text that is not a number, and NULL never satisfies
                ' BETWEEN, so such rows are skipped instead of failing the query.
                strSQL = "SELECT [" & clsInfos.strMainIDField & "] FROM [" & clsInfos.strMainTable & "] WHERE TRY_CONVERT(float, " &
                    clsInfos.strTableField_Y & ") / 6000000.0 BETWEEN @xmin AND @xmax AND TRY_CONVERT(float, " &
                    clsInfos.strTableField_X & ") / 6000000.0 BETWEEN @ymin AND @ymax"

                ' For object 169 with Flexi content, rows are further limited to a Zeitstempel
                ' after the first of January of the year before lngActYear, written as a
                ' day.month.year text literal.
                If lngActDBObjectID = 169 Then
                    If DicMainPages.Item(lngActDBObjectID).getUC_Flexi.strActDDBContent = "Flexi" Then
                        strSQL &= " AND Zeitstempel > '01." & "01." & (lngActYear - 1) & "'"
                    End If
                End If
            Else
                ' Without conversion, decimal commas are replaced by points first, so a stored
                ' "8,123" is compared as 8.123.
                strSQL = "SELECT [" & clsInfos.strMainIDField & "] FROM [" & clsInfos.strMainTable & "] WHERE TRY_CONVERT(float, REPLACE(" &
                    clsInfos.strTableField_Y & ", ',', '.')) BETWEEN @xmin AND @xmax " &
                    " AND TRY_CONVERT(float, REPLACE(" & clsInfos.strTableField_X & ", ',', '.')) BETWEEN @ymin AND @ymax"
            End If

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
                    SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.AddWithValue("@xmin", env.XMin)
                SQLComm.Parameters.AddWithValue("@xmax", env.XMax)
                SQLComm.Parameters.AddWithValue("@ymin", env.YMin)
                SQLComm.Parameters.AddWithValue("@ymax", env.YMax)

                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    While SQLReader.Read
                        ' Contains keeps the IDs unique, including IDs added earlier by other
                        ' FillList calls, at the cost of a linear scan per row.
                        If IDList.Contains(CLng(SQLReader.Item(clsInfos.strMainIDField))) = False Then IDList.Add(CLng(SQLReader.Item(clsInfos.strMainIDField)))
                    End While
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads every row of the table with no SQL filter and tests each geostring in .NET with
    ''' GeoStringIntersectsRect. Exceptions end the method silently, as in FillList_XY.
    ''' </summary>
    Public Sub FillList_Geostring(clsInfos As SearchPOIInformations, lstIDs As List(Of Long), env As Envelope)
        Try
            strSQL = "SELECT [" & clsInfos.strMainIDField & "],[" & clsInfos.strTableField_Geostring & "] FROM [" & clsInfos.strMainTable & "]"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
                    SQLComm As New SqlCommand(strSQL, SQLConn)

                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    While SQLReader.Read
                        ' ToString turns DBNull into an empty string, which
                        ' GeoStringIntersectsRect rejects.
                        Dim strGeo As String = SQLReader.Item(clsInfos.strTableField_Geostring).ToString()

                        If GeoStringIntersectsRect(strGeo, env.XMin, env.XMax, env.YMin, env.YMax) Then
                            If lstIDs.Contains(CLng(SQLReader.Item(clsInfos.strMainIDField))) = False Then
                                lstIDs.Add(CLng(SQLReader.Item(clsInfos.strMainIDField)))
                            End If
                        End If
                    End While
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Expects points separated by spaces, each written "x,y" with a point as the decimal mark.
    ''' Bounds are inclusive. Only vertices are tested, so a line that crosses the rectangle without
    ''' a vertex inside returns False.
    ''' </summary>
    Public Function GeoStringIntersectsRect(geoStr As String, xmin As Double, xmax As Double, ymin As Double, ymax As Double) As Boolean
        If String.IsNullOrWhiteSpace(geoStr) Then Return False

        ' A double space produces an empty part, which has no comma and is skipped by the length
        ' check.
        Dim pkts = geoStr.Split(" "c)

        For Each pktStr In pkts
            Dim xy = pktStr.Split(","c)
            ' Parts without a comma or with a third value such as "x,y,z" are ignored, as are
            ' values that do not parse.
            If xy.Length = 2 Then
                Dim x, y As Double
                If Double.TryParse(xy(0), Globalization.NumberStyles.Float, CultureInfo.InvariantCulture, x) AndAlso
           Double.TryParse(xy(1), Globalization.NumberStyles.Float, CultureInfo.InvariantCulture, y) Then
                    ' For example, "7.1,50.2 7.3,50.4" against x 7.2–7.4 and y 50.3–50.5: the
                    ' first point fails on x, the second lies inside, so the result is True.
                    If x >= xmin AndAlso x <= xmax AndAlso y >= ymin AndAlso y <= ymax Then
                        Return True   ' Sobald mindestens ein Punkt drin ist
                    End If
                End If
            End If
        Next

        Return False  ' kein Punkt im Bereich
    End Function

    ''' <summary>
    ''' Lets SQL Server test intersection on a geography column. env must be in degrees, because the
    ''' rectangle is built with SRID 4326. Exceptions end the method silently.
    ''' </summary>
    Public Sub FillList_GeoType(clsInfos As SearchPOIInformations, lstIDs As List(Of Long), env As Envelope)
        Try
            Dim wktPolygon As String = BuildRectPolygonWktGeogCCW(env)
            Dim has_ClientID As Boolean = False

            ' Checks whether the dbo table has a ClientID column. If it does, results are limited
            ' to the active client; otherwise all rows are searched. HasRows suffices, since only
            ' existence matters.
            Dim strSQL As String = "  SELECT 1
            FROM INFORMATION_SCHEMA.COLUMNS
            WHERE TABLE_SCHEMA = 'dbo'
            AND TABLE_NAME = @Tablename AND COLUMN_NAME = 'ClientID'"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLComm As New SqlCommand(strSQL, SQLConn)
                    SQLComm.Parameters.AddWithValue("@Tablename", clsInfos.strMainTable)
                    Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                        If SQLReader.HasRows Then has_ClientID = True
                    End Using
                End Using

                If has_ClientID = True Then
                    ' STArea on geography returns square metres, so shapes of 10^12 m² or more are
                    ' left out even when they intersect the rectangle.
                    strSQL = "DECLARE @rect geography = geography::STPolyFromText(@wkt, 4326);
                    SELECT " & clsInfos.strMainIDField & " 
                    FROM [" & clsInfos.strMainTable & "] 
                    WHERE ClientID = @ClientID 
                    AND [" & clsInfos.strTableField_GeoType & "] IS NOT NULL AND [" & clsInfos.strTableField_GeoType & "].STIntersects(@rect) = 1 AND [" & clsInfos.strTableField_GeoType & "].STArea() < 1000000000000 ;"
                Else
                    strSQL = "DECLARE @rect geography = geography::STPolyFromText(@wkt, 4326);
                    SELECT " & clsInfos.strMainIDField & " 
                    FROM [" & clsInfos.strMainTable & "] 
                    WHERE [" & clsInfos.strTableField_GeoType & "] IS NOT NULL AND [" & clsInfos.strTableField_GeoType & "].STIntersects(@rect) = 1 AND [" & clsInfos.strTableField_GeoType & "].STArea() < 1000000000000 ;"
                End If

                Using SQLComm As New SqlCommand(strSQL, SQLConn)
                    ' The WKT is passed as a parameter and parsed on the server. Both queries run
                    ' on the same connection as the column check.
                    SQLComm.Parameters.AddWithValue("@wkt", wktPolygon)
                    If has_ClientID = True Then SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                        While SQLReader.Read
                            If lstIDs.Contains(CLng(SQLReader.Item(clsInfos.strMainIDField))) = False Then
                                lstIDs.Add(CLng(SQLReader.Item(clsInfos.strMainIDField)))
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the envelope as a closed WKT ring in counter-clockwise order, which SQL Server
    ''' geography reads as the area inside the ring; reversed order would not describe the small
    ''' rectangle. The invariant culture keeps decimal points whatever the user's locale. For
    ''' example, X 7 to 8 and Y 50 to 51 give "POLYGON((7 50, 8 50, 8 51, 7 51, 7 50))".
    ''' </summary>
    Private Function BuildRectPolygonWktGeogCCW(env As Envelope) As String
        Dim xMin = env.XMin  '  → West (kleiner Längengrad)
        Dim xMax = env.XMax  '  → East (größerer Längengrad)
        Dim yMin = env.YMin  '  → South
        Dim yMax = env.YMax  '  → North

        ' GEOGRAPHY-Reihenfolge: USW → USO → UNO → UNW → USW
        Return String.Format(CultureInfo.InvariantCulture,
            "POLYGON(({0} {1}, {2} {1}, {2} {3}, {0} {3}, {0} {1}))",
            xMin, yMin, xMax, yMax)
    End Function



End Class
