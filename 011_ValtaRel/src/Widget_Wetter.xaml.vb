' Shows a three-day weather forecast for a configurable region from weatherapi.com inside a
' dashboard widget. On first load the region is read from a per-client, per-user field value,
' which is seeded and saved when absent. LoadWeatherAsync then builds the request URL through
' SetLocation, downloads and deserializes the forecast, and fills three day columns. The parsed
' data and its fetch time sit in LastSync_StrWeatherData and LastSync_DatWeatherData, so reloads
' reuse them until an hour boundary passes or the region changes. A request counter lets a newer
' load discard the results of an older one that is still awaiting network or parsing.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime.Geometry
Imports cyneren.base
Imports MahApps.Metro.Controls.Dialogs
Imports Newtonsoft.Json

Public Class Widget_Wetter
    ''' <summary>
    ''' One client shared by all widget instances and reused for every forecast request.
    ''' </summary>
    Private Shared ReadOnly WeatherHttpClient As New HttpClient()
    ''' <summary>
    ''' Maps a condition code to its image; only successful lookups are stored, so a code with no
    ''' database row is queried again on each use.
    ''' </summary>
    Private Shared ReadOnly WeatherIconCache As New Dictionary(Of Long, BitmapImage)
    ''' <summary>
    ''' Keyed by icon file name with case-insensitive comparison, so names differing only in letter
    ''' case share one loaded bitmap.
    ''' </summary>
    Private Shared ReadOnly WeatherIconPaths As New Dictionary(Of String, BitmapImage)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Passed to DeleteWidget when the close button is clicked.
    ''' </summary>
    Private Const lngWidgetID As Long = 37

    ''' <summary>
    ''' Set by SetLocation and read by LoadWeatherAsync; it keeps its previous value when
    ''' SetLocation returns False.
    ''' </summary>
    Private FetchTodayString As String
    ''' <summary>
    ''' Fallback region, used when neither a stored field value nor the client business term
    ''' supplies one.
    ''' </summary>
    Private strRegion As String = "Frankfurt"
    ReadOnly GermanCulture As New CultureInfo("de-DE")
    ''' <summary>
    ''' Raised on every LoadWeatherAsync call; a load that finds a different value after an await
    ''' abandons its results.
    ''' </summary>
    Private _loadRequestId As Integer
    ''' <summary>
    ''' Loaded can fire again when the control re-enters the visual tree, so this flag limits the
    ''' initial region and weather load to once per instance.
    ''' </summary>
    Private _hasLoaded As Boolean

    ''' <summary>
    ''' Removes this widget, identified by lngWidgetID.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As Windows.RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)
    End Sub

    ''' <summary>
    ''' Projects a Web Mercator point to WGS84 and returns "latitude,longitude", latitude first;
    ''' commas are swapped for dots because ToString follows the current culture, so "50,11" becomes
    ''' "50.11".
    ''' </summary>
    Private Function WebToWgsString(X As Double, Y As Double) As String
        Dim Point_Web As New Esri.ArcGISRuntime.Geometry.MapPoint(X, Y, Esri.ArcGISRuntime.Geometry.SpatialReferences.WebMercator)
        Dim Point_WGS As Esri.ArcGISRuntime.Geometry.MapPoint = Esri.ArcGISRuntime.Geometry.GeometryEngine.Project(Point_Web, Esri.ArcGISRuntime.Geometry.SpatialReferences.Wgs84)

        Return Point_WGS.Y.ToString.Replace(",", ".") & "," & Point_WGS.X.ToString.Replace(",", ".")
    End Function

    ''' <summary>
    ''' Coordinates win only when both are positive, otherwise a non-empty region is used; with X=0
    ''' and region "Frankfurt" the region query is built, and with neither the method returns False.
    ''' </summary>
    Function SetLocation(Optional X As Double = 0, Optional Y As Double = 0, Optional region As String = "") As Boolean
        If X > 0 And Y > 0 Then
            FetchTodayString = $"https://api.weatherapi.com/v1/forecast.json?key=YOUR_WEATHERAPI_KEY&q={WebToWgsString(X, Y)}&days=3&aqi=no&alerts=no&lang=de"
        ElseIf Len(region) > 0 Then
            ' The region is lowercased and percent-escaped, so "60311 Frankfurt" becomes
            ' "60311%20frankfurt" in the query.
            FetchTodayString = $"https://api.weatherapi.com/v1/forecast.json?key=YOUR_WEATHERAPI_KEY&q={Uri.EscapeDataString(region.ToLower)}&days=3&aqi=no&alerts=no&lang=de"
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resolves a condition code through the code cache, otherwise through tblDBWeatherIcons; if
    ''' several rows match, the last row read wins, and the result is Nothing when none match.
    ''' </summary>
    Private Function GetWeatherIcon(Code As Long) As BitmapImage
        Dim cachedIcon As BitmapImage = Nothing
        If WeatherIconCache.TryGetValue(Code, cachedIcon) Then Return cachedIcon

        Dim icon As BitmapImage = Nothing
        Using conValtaRel As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
            Using cmdValtaRel As New SQLiteCommand("SELECT IconPath FROM tblDBWeatherIcons WHERE Code=@Code", conValtaRel)
                cmdValtaRel.Parameters.AddWithValue("@Code", Code)
                Using rdr As SQLiteDataReader = cmdValtaRel.ExecuteReader
                    While rdr.Read
                        Dim IconPath As String = rdr.Item("IconPath")
                        icon = GetCachedWeatherIcon(IconPath)
                    End While
                End Using
            End Using
        End Using

        ' Only a found icon is cached, so a missing code never stores Nothing.
        If Not IsNothing(icon) Then WeatherIconCache(Code) = icon
        Return icon
    End Function

    ''' <summary>
    ''' An icon and its value are grouped horizontally under one tooltip; since a WPF element can
    ''' have only one parent, callers pass freshly created controls each time.
    ''' </summary>
    Private Sub AddWeatherInfo(target As StackPanel, icon As Image, value As TextBlock, tooltip As String)
        Dim panel As New StackPanel With {
            .Orientation = Orientation.Horizontal,
            .ToolTip = tooltip
        }
        panel.Children.Add(icon)
        panel.Children.Add(value)
        target.Children.Add(panel)
    End Sub

    Private Function GetCachedWeatherIcon(iconPath As String) As BitmapImage
        Dim icon As BitmapImage = Nothing
        If WeatherIconPaths.TryGetValue(iconPath, icon) Then Return icon

        ' Loads from the ValtaRel assembly's Medien/Icons resources; freezing makes the bitmap
        ' immutable, so one cached instance can back many Image controls.
        Dim loadedIcon As New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/" & iconPath))
        If loadedIcon.CanFreeze Then loadedIcon.Freeze()
        WeatherIconPaths(iconPath) = loadedIcon
        Return loadedIcon
    End Function

    Private Sub Button_Click_1(sender As Object, e As Windows.RoutedEventArgs)
        ' Opens the location editing page through the lock-screen switch of the active module.
        Call SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditLocation.xaml")
    End Sub

    ''' <summary>
    ''' The region must be resolved before the weather load because SetLocation reads strRegion.
    ''' </summary>
    Private Async Sub Page_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        If _hasLoaded Then Exit Sub
        _hasLoaded = True

        strRegion = Await LoadRegionAsync()
        Await LoadWeatherAsync()
    End Sub

    ''' <summary>
    ''' Globals and the current region are copied to locals first, so the background thread uses the
    ''' values captured at call time.
    ''' </summary>
    Private Async Function LoadRegionAsync() As Task(Of String)
        Dim lngActClientIDCopy As Long = lngActClientID
        Dim lngActUserIDCopy As Long = lngActUserID
        Dim strRegionCopy As String = Me.strRegion

        Return Await Task.Run(Function()
                                  Using conValtaRel As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                                      Dim values As List(Of String) = Functions.GetFieldValue("", "", lngActClientIDCopy, lngActUserIDCopy, "", "ValtaRel_WeatherRegion", "", "", conValtaRel)
                                      ' When the field already has values, the first one is
                                      ' returned and nothing is written.
                                      If values.Count > 0 Then Return Convert.ToString(values(0))

                                      ' With no stored value, the "BT-37" business term of the
                                      ' client is tried, then the current strRegion; the chosen
                                      ' value is saved so the next load finds it in the field.
                                      Dim defaultValue As String = clsEinvoice.GetCynerenKundeBusinessTermValue("BT-37", lngActClientIDCopy, Now, conValtaRel)
                                      If String.IsNullOrWhiteSpace(defaultValue) Then defaultValue = strRegionCopy
                                      Functions.SetFieldValue("", defaultValue, lngActClientIDCopy, lngActUserIDCopy, "", "ValtaRel_WeatherRegion", "", "", conValtaRel)
                                      Return defaultValue
                                  End Using
                              End Function)
    End Function

    ''' <summary>
    ''' Opens an input dialog prefilled with the current region; a null or blank result leaves the
    ''' region, stored field and display unchanged.
    ''' </summary>
    Private Async Sub TeBloTitle_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim settings As New LoginDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = strRegion,
            .NegativeButtonVisibility = Visibility.Visible
        }

        Dim strInputRegion As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Wetter-Region eintragen", "Tragen Sie hier den Ort oder die Postleitzahl und Ort ein, von dem die Wetterinformationen ermittelt werden sollen." & vbCrLf & "Beispiel: 60311 Frankfurt" & vbCrLf, settings)

        If Not String.IsNullOrWhiteSpace(strInputRegion) Then
            strRegion = strInputRegion

            Dim lngActClientIDCopy As Long = lngActClientID
            Dim lngActUserIDCopy As Long = lngActUserID

            Await Task.Run(Sub()
                               Using conValtaRel As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                                   ' The typed region is persisted in the same field that
                                   ' LoadRegionAsync reads.
                                   Functions.UpdateFieldValue(0, "", "", lngActClientIDCopy, lngActUserIDCopy, "", "ValtaRel_WeatherRegion", "", "", "FieldValue", strInputRegion, False, conValtaRel)
                               End Using
                           End Sub)

            ' Resetting the timestamp to MinValue makes the one-hour check in LoadWeatherAsync
            ' fetch again for the new region.
            LastSync_DatWeatherData = DateTime.MinValue
            Await LoadWeatherAsync()
        End If
    End Sub

    ''' <summary>
    ''' Clears the columns, fetches or reuses forecast data, then fills up to three columns; every
    ''' failure ends with the no-data panel instead of an exception.
    ''' </summary>
    Private Async Function LoadWeatherAsync() As Task
        _loadRequestId += 1
        Dim requestId As Integer = _loadRequestId
        brdLoading.Visibility = Visibility.Visible
        brdNoData.Visibility = Visibility.Collapsed

        ' Old children are removed before any await, so stale values never show beside a new
        ' result.
        SP_Title_0.Children.Clear()
        SP_Title_1.Children.Clear()
        SP_Title_2.Children.Clear()

        SP_0.Children.Clear()
        SP_1.Children.Clear()
        SP_2.Children.Clear()

        Try
            ' With only a region given, SetLocation fails only when the region is empty.
            If Not SetLocation(region:=strRegion) Then
                brdNoData.Visibility = Visibility.Visible
                Exit Function
            End If
            TeBloTitle.Text = "Wetter für " & strRegion

            ' Cached data for a different place, compared by name without case, is invalidated by
            ' zeroing its timestamp.
            If Not IsNothing(LastSync_StrWeatherData) AndAlso Not IsNothing(LastSync_StrWeatherData.location) AndAlso Not strRegion.ToLower = LastSync_StrWeatherData.location.name.ToLower Then LastSync_DatWeatherData = DateTime.MinValue
            ' DateDiff with "h" counts hour boundaries crossed, not sixty elapsed minutes: a fetch
            ' at 10:59 is already one hour old at 11:00.
            If IsNothing(LastSync_StrWeatherData) OrElse DateDiff("h", LastSync_DatWeatherData, Now) >= 1 Then

                Using httpresponse As HttpResponseMessage = Await WeatherHttpClient.GetAsync(FetchTodayString)
                    ' A non-success status throws, which the Catch turns into the no-data panel.
                    httpresponse.EnsureSuccessStatusCode()
                    Dim StrReadResult As String = Await httpresponse.Content.ReadAsStringAsync

                    ' Another load began while this response was read, so its data must not
                    ' overwrite the newer one.
                    If requestId <> _loadRequestId Then Exit Function

                    ' Single quotes are turned into double quotes before deserializing on the
                    ' thread pool, keeping the UI thread free.
                    Dim objWeatherData As WeatherData = Await Task.Run(Function() JsonConvert.DeserializeObject(Of WeatherData)(StrReadResult.Replace("'", """")))
                    If requestId <> _loadRequestId Then Exit Function

                    LastSync_StrWeatherData = objWeatherData
                    LastSync_DatWeatherData = Now
                End Using

            End If

            ' Checked again for the cached path, which skips the earlier checks.
            If requestId <> _loadRequestId Then Exit Function
            If IsNothing(LastSync_StrWeatherData) OrElse IsNothing(LastSync_StrWeatherData.forecast) OrElse IsNothing(LastSync_StrWeatherData.forecast.forecastday) Then brdNoData.Visibility = Visibility.Visible : Exit Function

            ' At most three days are shown; if fewer arrive, the remaining columns stay empty
            ' after the earlier clearing.
            Dim intDaysToShowCount As Integer = Math.Min(LastSync_StrWeatherData.forecast.forecastday.Count, 3)
            TeBloTitle.Text = "Wetter für " & LastSync_StrWeatherData.location.name & " (" & LastSync_StrWeatherData.location.region & ")"

            For d As Integer = 0 To intDaysToShowCount - 1
                Dim objForecastday As Forecastday = LastSync_StrWeatherData.forecast.forecastday.Item(d)

                ' German weekday name such as "Montag"; columns 0 and 1 later replace it with
                ' "Heute" and "Morgen".
                Dim strDayName As String = CDate(objForecastday.date).ToString("dddd", GermanCulture)

                Dim objDay As Day = objForecastday.day

                Dim TeBlo_DayName As New TextBlock With {.Text = strDayName, .TextAlignment = TextAlignment.Center, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black, .FontSize = 13}
                Dim TeBlo_Date As New TextBlock With {.Text = CDate(objForecastday.date).ToShortDateString, .TextAlignment = TextAlignment.Center, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black, .FontSize = 11}

                Dim TeBlo_PrecipChange As New TextBlock With {.Text = objDay.daily_chance_of_rain & " %", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Blue, .TextAlignment = TextAlignment.Center}
                Dim TeBlo_PrecipQuantitiy As New TextBlock With {.Text = objDay.totalprecip_in & " l/m³", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Blue, .TextAlignment = TextAlignment.Center}
                ' CLng rounds halves to even, so a maximum of 18.5 and minimum of 9.5 give
                ' "18°/10°".
                Dim strWheaherTempString As String = CLng(objDay.maxtemp_c) & "°/" & CLng(objDay.mintemp_c) & "°"
                Dim TeBlo_Wind As New TextBlock With {.Text = CLng(objDay.maxwind_kph) & " km/h", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Blue, .TextAlignment = TextAlignment.Center}
                Dim TeBlo_Humidity As New TextBlock With {.Text = CLng(objDay.avghumidity) & " %", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Blue, .TextAlignment = TextAlignment.Center}

                ' New Image controls are needed on every pass because AddWeatherInfo parents each
                ' of them to a single panel.
                Dim Img_Vsible As New Image With {.Height = 16, .Width = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Source = GetCachedWeatherIcon("WeatherIcons-Umbrella_32px.png")}
                Dim Img_Visible2 As New Image With {.Height = 16, .Width = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Source = GetCachedWeatherIcon("WeatherIcons-Raindrops_32px.png")}
                Dim Img_WindSpeed As New Image With {.Height = 16, .Width = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Source = GetCachedWeatherIcon("WeatherIcons-StrongWind_32px.png")}
                Dim Img_Humidity As New Image With {.Height = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Width = 16, .Source = GetCachedWeatherIcon("WeatherIcons-Humidity_32px.png")}

                Dim Img_Snowflake As New Image With {.Height = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Width = 16, .Source = GetCachedWeatherIcon("WeatherIcons-SnowflakeOutline_32px.png")}
                Dim Img_Snowflake2 As New Image With {.Height = 16, .Margin = New Thickness(0, 2.5, 5, 2.5), .Width = 16, .Source = GetCachedWeatherIcon("WeatherIcons-SnowflakeCold_32px.png")}

                ' May be Nothing when the code has no icon row, leaving the day image empty.
                Dim ICO_BitmapImage As BitmapImage = GetWeatherIcon(objForecastday.day.condition.code)

                Select Case d
                    Case 0
                        Img_0.ToolTip = objForecastday.day.condition.text

                        TeBlo_DayName.Text = "Heute"

                        SP_Title_0.Children.Add(TeBlo_DayName)
                        SP_Title_0.Children.Add(TeBlo_Date)

                        TeBlo_Grad_0.Text = strWheaherTempString

                        Img_0.Source = ICO_BitmapImage

                        TeBlo_Sunrise_0.Text = CDate(objForecastday.astro.sunrise).ToShortTimeString
                        TeBlo_Sunset_0.Text = CDate(objForecastday.astro.sunset).ToShortTimeString

                        AddWeatherInfo(SP_0, Img_Vsible, TeBlo_PrecipChange, "Niederschlagswahrscheinlichkeit")
                        AddWeatherInfo(SP_0, Img_Visible2, TeBlo_PrecipQuantitiy, "Niederschlagsmenge")
                        AddWeatherInfo(SP_0, Img_WindSpeed, TeBlo_Wind, "Windgeschwindigkeit")
                        AddWeatherInfo(SP_0, Img_Humidity, TeBlo_Humidity, "Luftfeuchtigkeit")

                        ' The swap works after the images were added because the panel holds these
                        ' same Image instances, so snow days show snowflakes in place of umbrella
                        ' and raindrops.
                        If objDay.daily_will_it_snow <> 0 Then Img_Vsible.Source = Img_Snowflake.Source : Img_Visible2.Source = Img_Snowflake2.Source

                    Case 1
                        Img_1.ToolTip = objForecastday.day.condition.text

                        TeBlo_DayName.Text = "Morgen"

                        SP_Title_1.Children.Add(TeBlo_DayName)
                        SP_Title_1.Children.Add(TeBlo_Date)

                        TeBlo_Grad_1.Text = strWheaherTempString

                        Img_1.Source = ICO_BitmapImage

                        TeBlo_Sunrise_1.Text = CDate(objForecastday.astro.sunrise).ToShortTimeString
                        TeBlo_Sunset_1.Text = CDate(objForecastday.astro.sunset).ToShortTimeString

                        AddWeatherInfo(SP_1, Img_Vsible, TeBlo_PrecipChange, "Niederschlagswahrscheinlichkeit")
                        AddWeatherInfo(SP_1, Img_Visible2, TeBlo_PrecipQuantitiy, "Niederschlagsmenge")
                        AddWeatherInfo(SP_1, Img_WindSpeed, TeBlo_Wind, "Windgeschwindigkeit")
                        AddWeatherInfo(SP_1, Img_Humidity, TeBlo_Humidity, "Luftfeuchtigkeit")

                        If objDay.daily_will_it_snow <> 0 Then Img_Vsible.Source = Img_Snowflake.Source : Img_Visible2.Source = Img_Snowflake2.Source

                    Case 2
                        Img_2.ToolTip = objForecastday.day.condition.text

                        SP_Title_2.Children.Add(TeBlo_DayName)
                        SP_Title_2.Children.Add(TeBlo_Date)

                        TeBlo_Grad_2.Text = strWheaherTempString

                        Img_2.Source = ICO_BitmapImage

                        TeBlo_Sunrise_2.Text = CDate(objForecastday.astro.sunrise).ToShortTimeString
                        TeBlo_Sunset_2.Text = CDate(objForecastday.astro.sunset).ToShortTimeString

                        AddWeatherInfo(SP_2, Img_Vsible, TeBlo_PrecipChange, "Niederschlagswahrscheinlichkeit")
                        AddWeatherInfo(SP_2, Img_Visible2, TeBlo_PrecipQuantitiy, "Niederschlagsmenge")
                        AddWeatherInfo(SP_2, Img_WindSpeed, TeBlo_Wind, "Windgeschwindigkeit")
                        AddWeatherInfo(SP_2, Img_Humidity, TeBlo_Humidity, "Luftfeuchtigkeit")

                        If objDay.daily_will_it_snow <> 0 Then Img_Vsible.Source = Img_Snowflake.Source : Img_Visible2.Source = Img_Snowflake2.Source

                End Select
            Next
        Catch
            ' Network, HTTP, JSON and date conversion errors all end here; columns filled before
            ' the error stay visible.
            brdNoData.Visibility = Visibility.Visible
        Finally
            ' Only the newest request hides the spinner, so a superseded load cannot hide it while
            ' a newer one is still running.
            If requestId = _loadRequestId Then brdLoading.Visibility = Visibility.Collapsed
        End Try
    End Function

End Class
