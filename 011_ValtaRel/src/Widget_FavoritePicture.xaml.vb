' Shows a rotating slideshow of the user's favorite pictures and slides to the next one every 17
' seconds. LoadFavoritePictures drives each load: it resets the view, queries the media list in
' the background, keeps image entries only, and shows the first picture that decodes. The timer
' then calls SlideToNextPictureAsync, which loads the next picture into the hidden border,
' animates both borders sideways and swaps their roles. Every load and unload increments
' _loadRequestId, and each async step compares its captured id against it, so work that finishes
' after a newer load or an unload drops its result. Decoded bitmaps are kept in a small cache
' bounded at five entries that evicts in insertion order.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports cyneren.base

''' <summary>
''' Two borders alternate. _borderCurrent holds the visible picture and _borderNext receives the
''' incoming one, and they swap after each slide.
''' </summary>
Public Class Widget_FavoritePicture

    ''' <summary>
    ''' Passed to TimeSpan.FromSeconds, so each slide happens 17 seconds after the previous tick.
    ''' </summary>
    Private Const TimerInterval As Double = 17
    Private Const lngWidgetID As Long = 19
    Private Const lngAreaID As Long = 20
    Private Const PortalAnimationWaitMilliseconds As Integer = 420
    Private Const DecodePixelWidth As Integer = 1200
    Private Const MaxCachedImages As Integer = 5

    Private _favoritePictures As New List(Of String)
    ''' <summary>
    ''' The cache is keyed by file path, ignoring case, so paths that differ only in case share one
    ''' entry.
    ''' </summary>
    Private ReadOnly _imageCache As New Dictionary(Of String, BitmapImage)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Keeps keys in insertion order for eviction. Cache hits do not reorder it, so the oldest
    ''' inserted image goes first, not the least recently used.
    ''' </summary>
    Private ReadOnly _imageCacheOrder As New Queue(Of String)

    Private _currentIndex As Integer = -1
    Private _wechselTimer As DispatcherTimer
    Private _isAnimating As Boolean = False
    Private _initialLoadCompleted As Boolean
    ''' <summary>
    ''' A generation counter. Async work captures it at start and abandons its result once it no
    ''' longer matches.
    ''' </summary>
    Private _loadRequestId As Integer
    ''' <summary>
    ''' Set by Unloaded so that the next Loaded event restarts the widget. The first Loaded after
    ''' Initialized is skipped.
    ''' </summary>
    Private _wasUnloaded As Boolean

    Private _borderCurrent As Border
    Private _borderNext As Border

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Registers this instance as the global widget only if none is registered yet. Unloaded
        ' clears the registration only when it points at this instance.
        If IsNothing(MainPage_Global_FavoritePictures) Then MainPage_Global_FavoritePictures = Me

        LoadFavoritePictures()

    End Sub

    Private Sub Page_Unloaded(sender As Object, e As Windows.RoutedEventArgs)

        ' Bumping the id makes pending loads, decodes and animation completions ignore their
        ' results after the page leaves.
        _loadRequestId += 1
        _wasUnloaded = True

        ResetWechselTimer()

        If ReferenceEquals(MainPage_Global_FavoritePictures, Me) Then MainPage_Global_FavoritePictures = Nothing

    End Sub

    Private Sub Page_Reloaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        ' Initialized does not fire again when the page is put back, so the registration, the
        ' load and the timer that Unloaded dropped are started again here.
        If Not _wasUnloaded Then Return
        _wasUnloaded = False
        Page_Initialized(sender, e)

    End Sub

    Private Sub ResetFavoritePictureView()

        _currentIndex = -1
        _isAnimating = False

        If _borderCurrent IsNot Nothing Then

            _borderCurrent.Background = Nothing
            _borderCurrent.Tag = Nothing
            _borderCurrent.Visibility = Windows.Visibility.Collapsed
            _borderCurrent.Opacity = 0
            _borderCurrent.RenderTransform = Nothing

        End If

        If _borderNext IsNot Nothing Then

            _borderNext.Background = Nothing
            _borderNext.Tag = Nothing
            _borderNext.Visibility = Windows.Visibility.Collapsed
            _borderNext.Opacity = 0
            _borderNext.RenderTransform = Nothing

        End If

        brdEmpty.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Stops the timer and detaches its handler before dropping it, so a discarded timer cannot
    ''' tick into this page again.
    ''' </summary>
    Sub ResetWechselTimer()

        If _wechselTimer IsNot Nothing Then

            _wechselTimer.Stop()
            RemoveHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick
            _wechselTimer = Nothing

        End If

    End Sub

    ''' <summary>
    ''' When no timer exists, a new one is always started, even for zero or one picture. In that
    ''' case the tick handler's own count check keeps it from sliding.
    ''' </summary>
    Private Sub EnsureTimerState()

        If _wechselTimer Is Nothing Then

            StartWechselTimer()
            Return

        End If

        If _favoritePictures Is Nothing OrElse _favoritePictures.Count <= 1 Then

            _wechselTimer.Stop()
            Return

        End If

        If Not _wechselTimer.IsEnabled Then

            _wechselTimer.Start()

        End If

    End Sub

    ''' <summary>
    ''' Touches both borders without null checks, so it relies on LoadFavoritePictures having
    ''' assigned them first.
    ''' </summary>
    Private Sub ShowEmptyState()

        _currentIndex = -1
        _isAnimating = False

            ' Beide Borders auf null setzen, sodass keinerlei Bildanzeige vorhanden ist
        _borderCurrent.Background = Nothing
            _borderCurrent.Tag = Nothing
            _borderCurrent.Visibility = Windows.Visibility.Collapsed
            _borderCurrent.Opacity = 0
            _borderCurrent.RenderTransform = Nothing

        _borderNext.Background = Nothing
            _borderNext.Tag = Nothing
            _borderNext.Visibility = Windows.Visibility.Collapsed
            _borderNext.Opacity = 0
            _borderNext.RenderTransform = Nothing

        brdEmpty.Visibility = Windows.Visibility.Visible

    End Sub

    Private Sub StartWechselTimer()

        If _wechselTimer IsNot Nothing Then

            _wechselTimer.Stop()
            RemoveHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick

        End If

        _wechselTimer = New DispatcherTimer()
        _wechselTimer.Interval = TimeSpan.FromSeconds(TimerInterval)
        AddHandler _wechselTimer.Tick, AddressOf WechselTimer_Tick
        _wechselTimer.Start()

    End Sub

    ''' <summary>
    ''' Wraps around the list. With 4 pictures, index 3 gives 0, and the initial -1 also gives 0.
    ''' </summary>
    Private Function GetNextIndex() As Integer

        If _favoritePictures.Count = 0 Then Return -1

        Return (_currentIndex + 1) Mod _favoritePictures.Count

    End Function

    Private Function GetPreviousIndex() As Integer

        If _favoritePictures.Count = 0 Then Return -1

        Dim prevIndex = _currentIndex - 1

        ' With 4 pictures, index 0 wraps back to 3.
        If prevIndex < 0 Then prevIndex = _favoritePictures.Count - 1

        Return prevIndex

    End Function

    ''' <summary>
    ''' Any failure while opening or decoding yields Nothing, so callers treat unreadable files as
    ''' pictures to skip.
    ''' </summary>
    Private Function SafeImageFromFile(FilePath As String) As BitmapImage

        Try

            Using bmpStream As New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                Dim imageLoader As New BitmapImage()
                imageLoader.BeginInit()
                imageLoader.StreamSource = bmpStream
                ' OnLoad reads the whole stream during EndInit. This lets the Using block close
                ' the file right after without breaking the bitmap.
                imageLoader.CacheOption = BitmapCacheOption.OnLoad
                ' Decoding at a width of 1200 limits memory. With only the width set, WPF scales
                ' the height to keep the aspect ratio.
                imageLoader.DecodePixelWidth = DecodePixelWidth
                imageLoader.EndInit()
                ' The bitmap is decoded on a thread-pool thread, so it has to be frozen before the
                ' UI thread can use it.
                imageLoader.Freeze()

                Return imageLoader

            End Using

        Catch

            Return Nothing

        End Try

    End Function

    Private Sub Button_Click(sender As Object, e As Windows.RoutedEventArgs)

        ' Stops the timer before the widget is removed so no tick fires during removal.
        If _wechselTimer IsNot Nothing Then _wechselTimer.Stop()

        DeleteWidget(lngWidgetID)

    End Sub

    Private Sub brdImageFavMenü_MouseLeftButtonDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)

        ' Only a double click opens the edit page, so a single click on the picture does nothing.
        If e.ClickCount = 2 Then

            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFavoritePicture.xaml", True)

        End If

    End Sub

    Private Sub brdEmpty_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If e.ChangedButton = Windows.Input.MouseButton.Left Then

            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFavoritePicture.xaml", True)

        End If
    End Sub

    Private Sub EditFavPics_Click(sender As Object, e As Windows.RoutedEventArgs)

        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFavoritePicture.xaml", True)

    End Sub

    Public Async Sub LoadFavoritePictures()

        ' Starts a new generation. Any earlier load still awaiting sees a mismatch and stops.
        _loadRequestId += 1

        Dim activeTimerRequestId As Integer = _loadRequestId

        ResetWechselTimer()

        ' The border fields are assigned here because later reset and slide code uses them. A
        ' previous slide may have left them swapped.
        _borderCurrent = brdImageCurrent
        _borderNext = brdImageNext

        ResetFavoritePictureView()
        ' The cache is emptied on every load, so an edited picture list never reuses bitmaps from
        ' the previous list.
        _imageCache.Clear()
        _imageCacheOrder.Clear()

        Dim shouldAwaitPortalAnimation As Boolean = Not _initialLoadCompleted

        ' The query starts before the delay, so on the first load the two run concurrently. The
        ' first picture then appears after whichever of the two takes longer, never before 420 ms.
        Dim loadTask = LoadFavoritePictureMediaAsync()

        If shouldAwaitPortalAnimation Then

            Await Task.Delay(PortalAnimationWaitMilliseconds)

        End If

        Dim favoritePictures As List(Of String)

        Try

            favoritePictures = Await loadTask

        Catch

            ' A failed query shows the empty state only if this load is still current and the page
            ' is still loaded.
            If activeTimerRequestId <> _loadRequestId OrElse Not IsLoaded Then Return

            ShowEmptyState()
            Return

        End Try

        If activeTimerRequestId <> _loadRequestId OrElse Not IsLoaded Then Return

        _favoritePictures = favoritePictures
        _initialLoadCompleted = True
        ' Keeps entries with at least five pipe-separated fields whose fifth field is JPG, JPEG or
        ' PNG in any case. For example, "C:\p\a.png|x|y|z|png" is kept. Its first field, the path,
        ' is what ShowPictureAsync loads.
        _favoritePictures = _favoritePictures.
                    Where(Function(x) _
                        Not String.IsNullOrWhiteSpace(x)).
                    Where(Function(x)
                              Dim Entry = Split(x, "|")
                              If Entry.Length < 5 Then
                                  Return False
                              Else
                                  Select Case Entry(4).ToUpper()
                                      Case "JPG", "JPEG", "PNG"
                                          Return True
                                      Case Else
                                          Return False
                                  End Select
                              End If
                          End Function).
                    ToList()

        If _favoritePictures.Count = 0 Then

            ShowEmptyState()
            Return

        End If

        ' Tries entries from index 0 forward until one decodes. With three entries where the first
        ' two fail, the third is shown and _currentIndex becomes 2. The loop stops after one
        ' attempt per entry.
        _currentIndex = 0

        Dim candidateIndex As Integer
        Dim attempts As Integer

        Dim succeeded As Boolean = False

        Do

            succeeded = Await ShowPictureAsync(_borderCurrent, _favoritePictures(candidateIndex), activeTimerRequestId)

            ' A newer load or an unload took over while the image was decoding, so this load stops
            ' without touching the view.
            If activeTimerRequestId <> _loadRequestId Then Exit Sub

            If succeeded Then

                _currentIndex = candidateIndex
                Exit Do

            End If

            candidateIndex = (candidateIndex + 1) Mod _favoritePictures.Count
            attempts += 1

        Loop While attempts < _favoritePictures.Count

        If Not succeeded Then

            ShowEmptyState()
            EnsureTimerState()
            Return

        End If

        ' Forces a clean start state: the current border is fully shown and untransformed, while
        ' the next border is hidden until a slide uses it.
        _borderCurrent.Visibility = Windows.Visibility.Visible
        _borderCurrent.Opacity = 1
        _borderCurrent.RenderTransform = Nothing
        _borderNext.Visibility = Windows.Visibility.Collapsed
        _borderNext.Opacity = 0
        _borderNext.RenderTransform = Nothing
        brdEmpty.Visibility = Windows.Visibility.Collapsed

        EnsureTimerState()

    End Sub

    Private Async Function LoadFavoritePictureMediaAsync() As Task(Of List(Of String))

        Dim userId = lngActUserID
        Dim clientId = lngActClientID
        Dim backendPath = strActBackendPath

        ' Reads the user, client and backend globals on the UI thread before Task.Run, so the
        ' background query uses the values from the moment the load began.
        Return Await Task.Run(Function()

                                  Dim hasEntries As Boolean

                                  Using Connection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                                      Using Command As New SqlClient.SqlCommand(
                                          "SELECT TOP (1) 1
                FROM tblDragAndDrop
                WHERE ID=@UserID AND AreaID=@AreaID",
                                          Connection
                                          )

                                          Command.Parameters.Add("@UserID", SqlDbType.BigInt).Value = userId
                                          Command.Parameters.Add("@AreaID", SqlDbType.Int).Value = lngAreaID

                                          ' ExecuteScalar returns Nothing when no row matches, so
                                          ' this only tests whether the user has any entry for
                                          ' this area.
                                          hasEntries = (Command.ExecuteScalar() IsNot Nothing)

                                      End Using
                                  End Using

                                  ' When nothing exists, the second connection and the media
                                  ' lookup are skipped and an empty list comes back, which leads
                                  ' to the empty state.
                                  If Not hasEntries Then Return New List(Of String)

                                  Using Connection_Art18_Pictures = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)

                                      Return DragAndDrop.GetMedia(lngAreaID, userId, Nothing, backendPath, clientId, Connection_Art18_Pictures, -1, False)

                                  End Using

                              End Function)

    End Function

    Private Async Sub WechselTimer_Tick(sender As Object, e As EventArgs)

        ' Ticks are ignored while a slide is running or when there is nothing to alternate
        ' between.
        If _isAnimating OrElse _favoritePictures.Count <= 1 Then Return

        Dim expectedRequestId = _loadRequestId

        Await SlideToNextPictureAsync(expectedRequestId)

    End Sub

    Private Async Function ShowPictureAsync(targetBorder As Border, mediaInfo As String, requestId As Integer) As Task(Of Boolean)

        ' Any invalid input or stale request returns False, so the calling loops simply move on to
        ' the next candidate.
        If targetBorder Is Nothing Then Return False
        If String.IsNullOrWhiteSpace(mediaInfo) Then Return False
        If requestId <> _loadRequestId Then Return False

        Dim parts = Split(mediaInfo, "|")

        If parts.Length = 0 Then Return False

        Dim filePath = parts(0)

        If String.IsNullOrWhiteSpace(filePath) Then Return False

        Dim bmp = Await LoadImageAsync(filePath, requestId)

        ' IsLoaded is checked after the decode because the page may have left the tree while the
        ' file was being read.
        If bmp Is Nothing OrElse Not IsLoaded OrElse requestId <> _loadRequestId Then Return False

        Dim brush As New ImageBrush() With {
            .ImageSource = bmp,
            .Stretch = Stretch.UniformToFill
        }

        targetBorder.Background = brush
        ' The Tag stores the raw entry, and the reset methods clear it along with the background.
        targetBorder.Tag = mediaInfo
        targetBorder.BorderThickness = New Thickness(0.5)
        targetBorder.Visibility = Windows.Visibility.Visible

        Return True

    End Function

    Private Async Function LoadImageAsync(FilePath As String, requestId As Integer) As Task(Of BitmapImage)

        Dim cachedImage As BitmapImage = Nothing

        ' A cache hit returns without awaiting anything, so repeated slides through up to five
        ' pictures do not touch the disk.
        If _imageCache.TryGetValue(FilePath, cachedImage) Then Return cachedImage

        Dim decodedImage = Await Task.Run(Function() SafeImageFromFile(FilePath))

        ' A decode that finishes after a newer load is not cached, so the cache that load cleared
        ' stays clean.
        If decodedImage Is Nothing OrElse requestId <> _loadRequestId Then Return Nothing

        ' When five images are cached, the oldest inserted one is removed before adding. A sixth
        ' distinct path evicts the first.
        If _imageCache.Count >= MaxCachedImages Then

            Dim removedKey = _imageCacheOrder.Dequeue()

            _imageCache.Remove(removedKey)

        End If

        _imageCache(FilePath) = decodedImage
        _imageCacheOrder.Enqueue(FilePath)

        Return decodedImage

    End Function

    Private Async Function SlideToNextPictureAsync(requestId As Integer) As Task

            If _favoritePictures.Count = 0 OrElse _isAnimating OrElse requestId <> _loadRequestId Then Return

        Dim nextIndex As Integer = GetNextIndex()

        Await SlideToPictureAsync(nextIndex, True, requestId)

    End Function

    ''' <summary>
    ''' Loads the picture into _borderNext, walking backwards from prevIndex and wrapping past 0 to
    ''' the last entry, until one decodes or every entry has been tried.
    ''' </summary>
    Private Async Function SlideToPreviousPictureAsync(prevIndex As Integer, requestId As Integer) As Task

        Dim candidateIndex = prevIndex
        Dim succeeded As Boolean = False
        Dim attempts As Integer = 0

        Do

            succeeded = Await ShowPictureAsync(_borderNext, _favoritePictures(candidateIndex), requestId)

            If requestId <> _loadRequestId Then Return

            If succeeded Then

                prevIndex = candidateIndex
                Exit Do

            End If

            candidateIndex -= 1

            If candidateIndex < 0 Then candidateIndex = _favoritePictures.Count - 1

            attempts += 1

        Loop While attempts < _favoritePictures.Count

        If Not succeeded Then

            ShowEmptyState()
            _isAnimating = False
            EnsureTimerState()

        End If

    End Function

    Private Async Function SlideToPictureAsync(targetIndex As Integer, slideFromRight As Boolean, requestId As Integer) As Task

        If targetIndex < 0 OrElse targetIndex >= _favoritePictures.Count OrElse requestId <> _loadRequestId Then Return

        ' Set before the first await, so timer ticks during decoding skip instead of starting a
        ' second slide. A new load resets it through ResetFavoritePictureView.
        _isAnimating = True

        Dim candidateIndex = targetIndex
        Dim succeeded As Boolean = False
        Dim attempts As Integer = 0

        While attempts < _favoritePictures.Count

            succeeded = Await ShowPictureAsync(_borderNext, _favoritePictures(candidateIndex), requestId)

            If requestId <> _loadRequestId Then Return

            If succeeded Then

                targetIndex = candidateIndex
                Exit While

            End If

            ' Failed pictures are skipped forward with wrap-around. If the target is 2 of 3 and
            ' fails, index 0 is tried next.
            candidateIndex = (candidateIndex + 1) Mod _favoritePictures.Count
            attempts += 1

        End While

        If Not succeeded Then

            ShowEmptyState()
            _isAnimating = False
            EnsureTimerState()
            Return

        End If

            Dim panelWidth As Double = GRD_Content.ActualWidth

            ' Before layout, ActualWidth is 0, which would give a slide of zero distance, so 300
            ' is used instead.
            If panelWidth <= 0.0 Then panelWidth = 300.0

            Dim startX As Double = 0.0
            Dim endX As Double = 0.0
            Dim nextStartX As Double

            ' Sliding from the right moves the current picture from 0 to -width while the next one
            ' enters from +width to 0. The other direction mirrors this.
            If slideFromRight Then

                endX = -panelWidth
                nextStartX = panelWidth

            Else

                endX = panelWidth
                nextStartX = -panelWidth

            End If

        Dim currentTransform As New TranslateTransform(startX, 0)
        Dim nextTransform As New TranslateTransform(nextStartX, 0)

            _borderCurrent.RenderTransform = currentTransform
            _borderNext.RenderTransform = nextTransform

            _borderCurrent.Visibility = Windows.Visibility.Visible
            _borderNext.Visibility = Windows.Visibility.Visible

            _borderCurrent.Opacity = 1
            _borderNext.Opacity = 1

            ' Both animations share the duration and easing, so the two borders move in lockstep
            ' with their edges touching.
            Dim duration As TimeSpan = TimeSpan.FromMilliseconds(500)
        Dim easing As New CubicEase With {.EasingMode = EasingMode.EaseInOut}

        Dim animationCurrent As New DoubleAnimation With {
            .From = startX,
            .To = endX,
            .Duration = duration,
            .EasingFunction = easing
        }

        Dim animationNext As New DoubleAnimation With {
            .From = nextStartX,
            .To = 0,
            .Duration = duration,
            .EasingFunction = easing
        }

        ' Only the incoming animation's completion finalises the slide. It hides the old border,
        ' commits the index and swaps the border references so that _borderCurrent again names the
        ' visible picture.
        AddHandler animationNext.Completed, Sub(sender As Object, e As EventArgs)

                                                ' A completion from an older generation must not
                                                ' swap borders that a newer load has already reset.
                                                If requestId <> _loadRequestId Then Exit Sub

                                                _borderCurrent.RenderTransform = Nothing
                                                _borderCurrent.Opacity = 0
                                                _borderCurrent.Visibility = Windows.Visibility.Collapsed

                                                _borderNext.RenderTransform = Nothing
                                                _borderNext.Opacity = 1
                                                _borderNext.Visibility = Windows.Visibility.Visible

                                                _currentIndex = targetIndex

                                                Dim temp = _borderCurrent
                                                _borderCurrent = _borderNext
                                                _borderNext = temp

                                                _isAnimating = False
                                            End Sub

        currentTransform.BeginAnimation(TranslateTransform.XProperty, animationCurrent)
        nextTransform.BeginAnimation(TranslateTransform.XProperty, animationNext)

    End Function

End Class
