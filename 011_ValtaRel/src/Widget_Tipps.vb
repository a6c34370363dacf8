' Shows a rotating carousel of tips read from a SQLite table on a WPF page. On initialization the
' tips load on a background task while a fixed delay runs. The first tip is then rendered into one
' of two stack panels, and when there are at least two tips a 15-second dispatcher timer starts
' advancing them. Each transition fills the hidden panel through ShowTipp, slides both panels
' sideways, and on completion swaps the two panel references so _panelCurrent always names the
' visible one. The _isAnimating flag lets only one slide run at a time across the timer and the
' next/previous buttons.
Imports System.Collections.Concurrent
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports cyneren.base
Imports ControlzEx
Public Class Widget_Tipps

    Inherits System.Windows.Controls.Page
    ''' <summary>
    ''' Identifier passed to DeleteWidget when the close button is clicked.
    ''' </summary>
    Private Const lngWidgetID As Long = 1
    ''' <summary>
    ''' Minimum wait before the first tip appears. The query runs at the same time, so the real
    ''' delay is the longer of this and the query time.
    ''' </summary>
    Private Const PortalAnimationWaitMilliseconds As Integer = 420

    ''' <summary>
    ''' One row of tblDBTipps as rendered by ShowTipp. ShowButton, ButtonLink and DBObjectID decide
    ''' whether a button appears and what clicking it does.
    ''' </summary>
    Private Class TippItem
        Public Property Icon As String
        Public Property Title As String
        Public Property SubTitle As String
        Public Property ShowButton As Boolean
        Public Property DBObjectID As Long
        Public Property ButtonText As String
        Public Property ButtonLink As String
        Public Property Timestamp As Date
    End Class

    ''' <summary>
    ''' Tips in query order, newest first. The list is replaced as a whole in Page_Initialized and
    ''' only read afterwards.
    ''' </summary>
    Private _tipps As New List(Of TippItem)
    ''' <summary>
    ''' Index into _tipps of the tip in _panelCurrent. It is -1 until ShowFirstTipp runs and changes
    ''' only when a slide completes.
    ''' </summary>
    Private _currentIndex As Integer = -1
    Private _wechselTimer As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set when a slide starts and cleared in the animation's Completed handler. The timer and both
    ''' buttons return early while it is set, so the panels are never swapped mid-slide.
    ''' </summary>
    Private _isAnimating As Boolean = False
    ''' <summary>
    ''' _panelCurrent and _panelNext start as SP_Elements_Current and SP_Elements_Next and trade
    ''' places after every slide, so which XAML panel is visible alternates.
    ''' </summary>
    Private _panelCurrent As System.Windows.Controls.StackPanel
    Private _panelNext As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' Shared by all instances of the page. Keys compare case-insensitively, so paths differing
    ''' only in letter case load one bitmap.
    ''' </summary>
    Private Shared ReadOnly IconCache As New Dictionary(Of String, BitmapImage)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Both slide directions use this 500 ms duration and ease curve, so the outgoing and incoming
    ''' panels move in lockstep and stay edge to edge.
    ''' </summary>
    Private Shared ReadOnly SlideDuration As New Duration(TimeSpan.FromMilliseconds(500))
    Private Shared ReadOnly SlideEase As New CubicEase() With {
        .EasingMode = EasingMode.EaseInOut
    }

    ''' <summary>
    ''' Runs on a thread-pool task started by Page_Initialized, so it touches no UI elements. It
    ''' opens its own connection and returns a new list.
    ''' </summary>
    Private Function GetTippItems() As List(Of TippItem)
        Dim result As New List(Of TippItem)

        ' Only rows with Show = 1 are returned. Admin-only and Bayern-only rows appear only when
        ' the matching flag is set, and NULL in those columns means unrestricted. Newest rows come
        ' first, which is also the display order.
        Dim query As String = "SELECT Icon, Title, SubTitle, ShowButton, DBObjectID, ButtonText, ButtonLink, Zeitstempel
                                FROM tblDBTipps
                                WHERE Show = 1
                                  AND (OnlyAdminMode IS NULL OR OnlyAdminMode = 0 OR @AdminMode = 1)
                                  AND (OnlyBayern IS NULL OR OnlyBayern = 0 OR @LandBayern = 1)
                                ORDER BY Zeitstempel DESC"

        Using sqlConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using sqlCommand As New System.Data.SQLite.SQLiteCommand(query, sqlConnection)
                ' The flags are bound as 0/1 integers because the WHERE clause compares them with
                ' = 1.
                sqlCommand.Parameters.Add("@AdminMode", DbType.Int32).Value = If(boolAdminMode, 1, 0)
                sqlCommand.Parameters.Add("@LandBayern", DbType.Int32).Value = If(boolLandBayern, 1, 0)

                Using sqlReader = sqlCommand.ExecuteReader()
                    ' Ordinals are resolved once, before the loop, instead of by name on every
                    ' row.
                    Dim iconOrdinal = sqlReader.GetOrdinal("Icon")
                    Dim titleOrdinal = sqlReader.GetOrdinal("Title")
                    Dim subTitleOrdinal = sqlReader.GetOrdinal("SubTitle")
                    Dim showButtonOrdinal = sqlReader.GetOrdinal("ShowButton")
                    Dim dbObjectIdOrdinal = sqlReader.GetOrdinal("DBObjectID")
                    Dim buttonTextOrdinal = sqlReader.GetOrdinal("ButtonText")
                    Dim buttonLinkOrdinal = sqlReader.GetOrdinal("ButtonLink")
                    Dim timestampOrdinal = sqlReader.GetOrdinal("Zeitstempel")

                    While sqlReader.Read()
                        ' NULL text columns become empty strings through DBNull.ToString. A NULL
                        ' ShowButton gives False and a NULL DBObjectID gives 0, while ButtonLink
                        ' and the timestamp go through Functions.Nz with Nothing as the fallback.
                        Dim tipp As New TippItem With {
                            .Icon = sqlReader(iconOrdinal).ToString,
                            .Title = sqlReader(titleOrdinal).ToString,
                            .SubTitle = sqlReader(subTitleOrdinal).ToString,
                            .ShowButton = (Not sqlReader.IsDBNull(showButtonOrdinal) AndAlso CBool(sqlReader(showButtonOrdinal))),
                            .DBObjectID = If(sqlReader.IsDBNull(dbObjectIdOrdinal), 0, CLng(sqlReader(dbObjectIdOrdinal))),
                            .ButtonText = sqlReader(buttonTextOrdinal).ToString,
                            .ButtonLink = CStr(Functions.Nz(sqlReader(buttonLinkOrdinal), Nothing)),
                            .Timestamp = CDate(Functions.Nz(sqlReader(timestampOrdinal), Nothing))
                        }
                        result.Add(tipp)
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Any existing timer is stopped and its handler detached before a new one is made, so repeated
    ''' calls never leave two timers ticking.
    ''' </summary>
    Private Sub StartWechselTimer()
        If _wechselTimer IsNot Nothing Then
            _wechselTimer.Stop()
            RemoveHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick
        End If
        _wechselTimer = New System.Windows.Threading.DispatcherTimer With {
            .Interval = TimeSpan.FromSeconds(15)
        }
        AddHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick
        _wechselTimer.Start()
    End Sub

    ''' <summary>
    ''' Dropping the timer when the page leaves the visual tree stops ticks while it is unloaded;
    ''' Page_Reloaded creates a new one.
    ''' </summary>
    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If _wechselTimer IsNot Nothing Then
            _wechselTimer.Stop()
            RemoveHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick
            _wechselTimer = Nothing
        End If
    End Sub

    Private Sub Page_Reloaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' If Loaded fires before Page_Initialized has filled _tipps, the count check skips this
        ' and Page_Initialized starts the timer itself. On later loads it restarts rotation.
        If _wechselTimer Is Nothing AndAlso _tipps.Count > 1 Then StartWechselTimer()
    End Sub

    Private Sub WechselTimer_Tick(sender As Object, e As EventArgs)
        ' A tick during a running slide is dropped, not queued, so the next change waits for the
        ' following tick.
        If _isAnimating OrElse _tipps.Count <= 1 Then Exit Sub
        SlideToNextTipp()
    End Sub

    Private Sub ShowFirstTipp()
        If _tipps.Count = 0 Then Exit Sub
        _currentIndex = 0
        ShowTipp(_panelCurrent, _tipps(_currentIndex))
        _panelCurrent.Opacity = 1
        _panelNext.Opacity = 0
        _panelCurrent.RenderTransform = Nothing
        _panelNext.RenderTransform = Nothing
    End Sub

    ''' <summary>
    ''' Wraps around: with 3 tips and _currentIndex 2, nextIndex 3 is not below 3, so 0 is returned.
    ''' </summary>
    Private Function GetNextIndex() As Integer
        If _tipps.Count = 0 Then Return -1
        Dim nextIndex = _currentIndex + 1
        If nextIndex >= _tipps.Count Then nextIndex = 0
        Return nextIndex
    End Function

    Private Sub SlideToNextTipp()
        If _tipps.Count = 0 OrElse _isAnimating Then Exit Sub
        _isAnimating = True
        Dim nextIndex = GetNextIndex()
        ShowTipp(_panelNext, _tipps(nextIndex))
        ' The slide distance is the content grid's width, so the outgoing panel leaves the view
        ' entirely. 300 is used while layout has not yet measured the grid and ActualWidth is 0.
        Dim slideDistance = GRD_Content.ActualWidth
        If slideDistance <= 0 Then slideDistance = 300

        Dim transformCurrent As New TranslateTransform(0, 0)
        ' The incoming panel starts one width to the right, and both panels move left by the same
        ' amount: current from 0 to -w, next from w to 0.
        Dim transformNext As New TranslateTransform(slideDistance, 0)

        _panelCurrent.RenderTransform = transformCurrent
        _panelNext.RenderTransform = transformNext

        ' Both panels are visible during the slide; the Completed handler hides the old one again.
        _panelCurrent.Opacity = 1
        _panelNext.Opacity = 1

        Dim animOut As New DoubleAnimation With {
            .From = 0,
            .To = -slideDistance,
            .Duration = SlideDuration,
            .EasingFunction = SlideEase
        }

        Dim animIn As New DoubleAnimation With {
            .From = slideDistance,
            .To = 0,
            .Duration = SlideDuration,
            .EasingFunction = SlideEase
        }

        ' Only animIn's Completed is handled, because both animations share one duration. The
        ' handler clears the old panel, resets both transforms, commits nextIndex and swaps the
        ' references before releasing _isAnimating.
        AddHandler animIn.Completed, Sub()
                                         _panelCurrent.Children.Clear()
                                         _panelCurrent.RenderTransform = Nothing
                                         _panelCurrent.Opacity = 0
                                         _panelNext.RenderTransform = Nothing
                                         _panelNext.Opacity = 1
                                         _currentIndex = nextIndex
                                         Dim beginingTempPanel = _panelCurrent
                                         _panelCurrent = _panelNext
                                         _panelNext = beginingTempPanel
                                         _isAnimating = False
                                     End Sub

        ' Both animations start only after the Completed handler is attached, so the handler
        ' cannot miss the end of the slide.
        transformCurrent.BeginAnimation(TranslateTransform.XProperty, animOut)
        transformNext.BeginAnimation(TranslateTransform.XProperty, animIn)
    End Sub

    ''' <summary>
    ''' Mirrors SlideToNextTipp in the other direction: the incoming panel enters from the left (-w
    ''' to 0) and the current one leaves to the right (0 to w). ManualPrevious checks _isAnimating
    ''' and the tip count before calling it.
    ''' </summary>
    Private Sub SlideToPreviousTipp(prevIndex As Integer)
        _isAnimating = True
        ShowTipp(_panelNext, _tipps(prevIndex))

        Dim slideDistance = GRD_Content.ActualWidth
        If slideDistance <= 0 Then slideDistance = 300

        Dim transformCurrent As New TranslateTransform(0, 0)
        Dim transformNext As New TranslateTransform(-slideDistance, 0)

        _panelCurrent.RenderTransform = transformCurrent
        _panelNext.RenderTransform = transformNext

        _panelCurrent.Opacity = 1
        _panelNext.Opacity = 1

        Dim animOut As New DoubleAnimation With {
            .From = 0,
            .To = slideDistance,
            .Duration = SlideDuration,
            .EasingFunction = SlideEase
        }

        Dim animIn As New DoubleAnimation With {
            .From = -slideDistance,
            .To = 0,
            .Duration = SlideDuration,
            .EasingFunction = SlideEase
        }

        AddHandler animIn.Completed, Sub()
                                         _panelCurrent.Children.Clear()
                                         _panelCurrent.RenderTransform = Nothing
                                         _panelCurrent.Opacity = 0
                                         _panelNext.RenderTransform = Nothing
                                         _panelNext.Opacity = 1
                                         ' The index is committed only when the animation ends, so
                                         ' _currentIndex never points at a half-shown tip.
                                         _currentIndex = prevIndex
                                         Dim temp = _panelCurrent
                                         _panelCurrent = _panelNext
                                         _panelNext = temp
                                         _isAnimating = False
                                     End Sub

        transformCurrent.BeginAnimation(TranslateTransform.XProperty, animOut)
        transformNext.BeginAnimation(TranslateTransform.XProperty, animIn)
    End Sub

    ''' <summary>
    ''' Rebuilds the panel's children from scratch on every call: an optional "Neu" badge, the icon,
    ''' title, subtitle and an optional button, in that order.
    ''' </summary>
    Private Sub ShowTipp(targetPanel As System.Windows.Controls.StackPanel, item As TippItem)
        targetPanel.Children.Clear()

        ' The negative bottom margin pulls the title 10 units closer to the icon.
        Dim imgIcon As New Image() With {
            .Height = 50,
            .Width = 50,
            .Source = GetCachedIcon(item.Icon),
            .HorizontalAlignment = HorizontalAlignment.Center,
            .Margin = New Thickness(0, 0, 0, -10),
            .Opacity = 0.75
        }
        RenderOptions.SetBitmapScalingMode(imgIcon, BitmapScalingMode.HighQuality)

        Dim txtTitle As New TextBlock() With {
            .Text = item.Title,
            .FontSize = 24,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = clsThememanager.Default_SlateGray,
            .TextAlignment = TextAlignment.Center,
            .TextWrapping = TextWrapping.Wrap,
            .Margin = New Thickness(0, 10, 0, 5)
        }

        Dim txtSubTitle As New TextBlock() With {
            .Text = item.SubTitle,
            .FontSize = 13,
            .FontWeight = FontWeights.Normal,
            .Foreground = clsThememanager.Default_SlateGray_Subtitle,
            .TextAlignment = TextAlignment.Center,
            .TextWrapping = TextWrapping.Wrap,
            .Margin = New Thickness(0, 0, 0, 15)
        }

        ' A tip gets the badge if its timestamp falls within the last calendar month; viewed on 15
        ' May, anything from 15 April on qualifies. The badge's -50 bottom margin lets the icon
        ' rise into the badge's row, so the badge sits at the top right instead of pushing the
        ' content down.
        If item.Timestamp >= Date.Now.AddMonths(-1) Then
            Dim border As New Border With {
                .Background = clsThememanager.Default_Orange_Light1,
                .BorderThickness = New Thickness(1),
                .BorderBrush = clsThememanager.Default_Orange,
                .CornerRadius = New CornerRadius(2.5),
                .HorizontalAlignment = HorizontalAlignment.Right,
                .VerticalAlignment = VerticalAlignment.Top,
                .Margin = New Thickness(0, 0, 0, -50)
            }
            Dim newText As New TextBlock With {
                .Text = "Neu",
                .FontSize = 11,
                .FontWeight = FontWeights.SemiBold,
                .Foreground = clsThememanager.Default_Orange,
                .Padding = New Thickness(10, 2.5, 10, 2.5)
            }
            border.Child = newText
            targetPanel.Children.Add(border)
        End If

        targetPanel.Children.Add(imgIcon)
        targetPanel.Children.Add(txtTitle)
        targetPanel.Children.Add(txtSubTitle)

        If item.ShowButton Then
            Dim btnAction As New Button() With {
                .Content = item.ButtonText,
                .Foreground = clsThememanager.Default_Blue,
                .BorderThickness = New Thickness(1),
                .BorderBrush = clsThememanager.Default_Blue,
                .Background = clsThememanager.Default_Blue_Light3,
                .Margin = New Thickness(0, 10, 0, 10),
                .HorizontalAlignment = HorizontalAlignment.Stretch,
                .Style = CType(FindResource("Style_Button_Custom"), Style)
            }
            ' A non-blank ButtonLink takes priority over DBObjectID; a positive DBObjectID is used
            ' only without a link. With neither, the button is still shown but has no click
            ' handler. Each lambda captures item, so a click acts on the tip it was built for.
            If Not String.IsNullOrWhiteSpace(item.ButtonLink) Then
                ' UseShellExecute = True lets Process.Start open a URL or document with its
                ' associated handler instead of requiring an executable.
                AddHandler btnAction.Click, Sub() Process.Start(New ProcessStartInfo(item.ButtonLink) With {.UseShellExecute = True})
            ElseIf item.DBObjectID > 0 Then
                AddHandler btnAction.Click, Sub() Mod_Funktionen.MakeFunction(item.DBObjectID, "")
            End If
            targetPanel.Children.Add(btnAction)
        End If
    End Sub

    ''' <summary>
    ''' Loads each icon path once and afterwards returns the same cached bitmap.
    ''' </summary>
    Private Function GetCachedIcon(iconPath As String) As BitmapImage
        Dim bmpImage As BitmapImage = Nothing
        If IconCache.TryGetValue(iconPath, bmpImage) Then Return bmpImage

        ' Resolved as a resource of the ValtaRel assembly, relative to its root.
        bmpImage = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/" & iconPath))
        ' A frozen bitmap is immutable and can be shared by every Image that shows it, including
        ' Images on other instances of the page.
        If bmpImage.CanFreeze Then bmpImage.Freeze()
        IconCache(iconPath) = bmpImage
        Return bmpImage
    End Function

    ''' <summary>
    ''' The query task starts before the delay, so both run in parallel. After each Await, execution
    ''' resumes on the UI thread, which makes touching the panels below valid.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        _panelCurrent = SP_Elements_Current
        _panelNext = SP_Elements_Next

        Dim getItemsTask = Task.Run(AddressOf GetTippItems)
        Await Task.Delay(PortalAnimationWaitMilliseconds)

        Dim loadedTipps = Await getItemsTask
        ' If the page was unloaded while waiting, the loaded tips are discarded and no timer
        ' starts.
        If Not IsLoaded Then Exit Sub

        _tipps = loadedTipps
        If _tipps.Count > 0 Then ShowFirstTipp()
        If _tipps.Count > 1 Then StartWechselTimer()
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Rotation is stopped before DeleteWidget removes this widget by its ID.
        If _wechselTimer IsNot Nothing Then _wechselTimer.Stop()
        DeleteWidget(lngWidgetID)
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As RoutedEventArgs)
        ManualNext()
    End Sub

    Private Sub BtnPrev_Click(sender As Object, e As RoutedEventArgs)
        ManualPrevious()
    End Sub

    ''' <summary>
    ''' Stop followed by Start restarts the interval, so after a manual move the next automatic
    ''' change comes a full 15 seconds later. Nothing happens when no timer exists.
    ''' </summary>
    Private Sub ResetTimer()
        If _wechselTimer IsNot Nothing Then
            _wechselTimer.Stop()
            _wechselTimer.Start()
        End If
    End Sub

    Private Sub ManualNext()
        If _isAnimating OrElse _tipps.Count <= 1 Then Exit Sub
        ResetTimer()
        SlideToNextTipp()
    End Sub

    Private Sub ManualPrevious()
        If _isAnimating OrElse _tipps.Count <= 1 Then Exit Sub
        ResetTimer()
        ' Wraps backwards: at index 0 with 4 tips, the previous index is 3.
        Dim prevIndex = _currentIndex - 1
        If prevIndex < 0 Then prevIndex = _tipps.Count - 1
        SlideToPreviousTipp(prevIndex)
    End Sub
End Class
