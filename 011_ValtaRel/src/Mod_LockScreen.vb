' Drives a modal overlay over the main window, made of a blurred background, a dimming border and
' a centred frame that hosts subpages. SwitchLockScreen keeps lstSubPages as a stack of open page
' URIs and shows or hides the overlay through SetEffectsAndVisibility. It then navigates the frame
' after a short timer, and the frame's LoadCompleted handler fades the new content in once layout
' has run. Every open and close increments lockScreenAnimationGeneration, and each deferred
' callback, timer tick and animation completion quits when its captured generation is no longer
' current. LoadInputWindow wraps the same overlay around a modal window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Module Mod_LockScreen
    ''' <summary>
    ''' Stack of subpage URIs in open order, stored without a leading slash; its last entry is the
    ''' page shown after a subpage closes, and the overlay is hidden only when the stack is empty.
    ''' </summary>
    Public lstSubPages As New List(Of String)
    ''' <summary>
    ''' Incremented on every open or close of the overlay; deferred work captures it and does
    ''' nothing once it has changed.
    ''' </summary>
    Private lockScreenAnimationGeneration As Integer
    ''' <summary>
    ''' Last non-zero opacity of the content border, used as the end value of fades that start from
    ''' 0; a 0 is never stored here.
    ''' </summary>
    Private lockScreenContentTargetOpacity As Double = 1
    ''' <summary>
    ''' The single pending deferred navigation: its timer, its URI and the generation current when
    ''' it was scheduled; a new schedule replaces all three.
    ''' </summary>
    Private pendingLockNavigationTimer As DispatcherTimer
    Private pendingLockNavigationUri As String
    Private pendingLockNavigationGeneration As Integer

    ''' <summary>
    ''' New Uri throws on a malformed string; when called from the timer tick, that exception is
    ''' caught there.
    ''' </summary>
    Public Sub NavigateFrameSmallCenter(ByVal strUri As String)

        Dim lockFrame As Frame = GetActiveLockFrame()

        If lockFrame Is Nothing Then Exit Sub

        lockFrame.Navigate(New Uri(strUri, UriKind.RelativeOrAbsolute))


    End Sub

    ''' <summary>
    ''' Prefers the frame at index 2 of the DicLockObjects entry for lngActDBObjectID; a non-Frame
    ''' value there yields Nothing, and with no entry ActFrameSmallCenter is used.
    ''' </summary>
    Private Function GetActiveLockFrame() As Frame

        If Not IsNothing(DicLockObjects) AndAlso DicLockObjects.ContainsKey(lngActDBObjectID) Then
            Return TryCast(DicLockObjects(lngActDBObjectID)(2), Frame)
        End If

        Return ActFrameSmallCenter

    End Function

    ' Opens or closes the lock screen.

    Public Sub SwitchLockScreen(ByVal ModulName As String, ByVal strUri As String, Optional ByVal OpenPage As Boolean? = Nothing)
        ' strOldUri keeps the URI as passed, while the stacked form loses one leading slash:
        ' "/Sub/Page" is stored as "Sub/Page".
        strOldUri = strUri
        If Left(strUri, 1) = "/" Then strUri = Right(strUri, Len(strUri) - 1)
        ' Without OpenPage the call switches: a page already on the stack closes, any other opens.
        If OpenPage Is Nothing Then OpenPage = Not lstSubPages.Contains(strUri)

        If OpenPage = True Then
            If lstSubPages.Contains(strUri) = False Then
                lstSubPages.Add(strUri)
            End If
        Else
            If lstSubPages.Contains(strUri) Then
                lstSubPages.Remove(strUri)
            End If

            ' Closing returns to the previous subpage: with [A, B] stacked, closing B leaves [A]
            ' and strUri becomes A, so the overlay stays and the frame goes back to A; closing A
            ' empties the stack, strUri becomes empty and no navigation follows.
            If lstSubPages.Count = 0 Then
                strUri = ""
            Else
                strUri = lstSubPages(lstSubPages.Count - 1)
            End If
        End If

        ' The notification flyout is closed on every call, whether opening or closing.
        MainWindow_Global.FlyoutNotificationCenter.IsOpen = False

        ' Each branch opens the overlay without the immediate content animation when it is hidden
        ' and closes it only when the stack is empty, so opening a further subpage while visible
        ' only navigates. The branches differ in which border decides visibility: index 0 of the
        ' DicLockObjects entry when a module name is given and an entry exists, otherwise
        ' ActBorderLock.
        If IsNothing(DicLockObjects) Then
            If ActBorderLock.Visibility = Visibility.Collapsed Then
                SetEffectsAndVisibility(True, False)
            ElseIf lstSubPages.Count = 0 Then
                SetEffectsAndVisibility(False, True)
            End If
        Else
            If IsNothing(ModulName) Then
                If ActBorderLock.Visibility = Visibility.Collapsed Then
                    SetEffectsAndVisibility(True, False)
                ElseIf lstSubPages.Count = 0 Then
                    SetEffectsAndVisibility(False, True)
                End If
            Else
                If DicLockObjects.ContainsKey(lngActDBObjectID) Then
                    Dim LockObjects = DicLockObjects(lngActDBObjectID)
                    Dim brd As Border = LockObjects(0)
                    Dim brdSmall As Border = LockObjects(1)

                    If brd.Visibility = Visibility.Collapsed Then
                        SetEffectsAndVisibility(True, False)
                    ElseIf lstSubPages.Count = 0 Then
                        SetEffectsAndVisibility(False, True)
                    End If
                Else
                    If ActBorderLock.Visibility = Visibility.Collapsed Then
                        SetEffectsAndVisibility(True, False)
                    Else
                        ' As in the other branches, the overlay is hidden only after the last
                        ' subpage has closed.
                        If lstSubPages.Count = 0 Then
                            SetEffectsAndVisibility(False, True)
                        End If
                    End If
                End If

            End If
        End If

        ' Navigation follows only when there is a page to show; after the last subpage closes, the
        ' close animation runs alone. The delayed navigation is dropped if another open or close
        ' changes the generation first.
        If Len(strUri & "") > 0 Then
            PrepareLockScreenNavigation()
            ScheduleLockScreenNavigation(strUri, 25)
        End If

    End Sub

    ''' <summary>
    ''' Readies the content border for a fade-in: attaches the one-shot LoadCompleted handler, then
    ''' hides the content and blocks its input until the new page has loaded.
    ''' </summary>
    Private Sub PrepareLockScreenNavigation()

        Dim lockFrame As Frame = GetActiveLockFrame()

        If lockFrame Is Nothing Then Exit Sub

        ' Removing before adding keeps exactly one subscription even when this runs twice before a
        ' load completes; removing a handler that is not attached does nothing.
        RemoveHandler lockFrame.LoadCompleted, AddressOf LockFrame_LoadCompleted
        AddHandler lockFrame.LoadCompleted, AddressOf LockFrame_LoadCompleted

        ' A running opacity animation overrides local values in WPF, so it is cleared first, or
        ' setting Opacity to 0 would have no visible effect.
        ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, Nothing)
        ' Only a non-zero opacity is remembered, so a second call while the content is still at 0
        ' keeps the earlier target.
        If ActBorderSmallCenter.Opacity > 0 Then lockScreenContentTargetOpacity = ActBorderSmallCenter.Opacity
        ActBorderSmallCenter.Opacity = 0
        ActBorderSmallCenter.Visibility = Visibility.Visible
        ActBorderSmallCenter.IsHitTestVisible = False

    End Sub

    Private Sub LockFrame_LoadCompleted(sender As Object, e As Navigation.NavigationEventArgs)

        Dim lockFrame As Frame = TryCast(sender, Frame)
        ' The handler detaches itself, so each PrepareLockScreenNavigation yields at most one
        ' fade-in.
        If lockFrame IsNot Nothing Then RemoveHandler lockFrame.LoadCompleted, AddressOf LockFrame_LoadCompleted

        ' Captured now, so a close or reopen between the load and the Loaded-priority callback
        ' cancels the fade-in.
        Dim animationGeneration As Integer = lockScreenAnimationGeneration

        ' The new page content usually appears somewhat slowly. Show the
        ' pre-existing empty container first and animate the content after
        ' the page layout has been completed.

        ActBorderSmallCenter.Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(Sub()
                                                                                              If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub

                                                                                              AnimateLockScreenContentOpen(animationGeneration, lockScreenContentTargetOpacity)
                                                                                          End Sub))

    End Sub

    ''' <summary>
    ''' Only the latest request survives: an earlier timer is stopped and unhooked, so two calls
    ''' within 25 ms navigate once, to the second URI.
    ''' </summary>
    Private Sub ScheduleLockScreenNavigation(ByVal strUri As String, ByVal delayMilliseconds As Integer)

        If pendingLockNavigationTimer IsNot Nothing Then
            pendingLockNavigationTimer.Stop()
            RemoveHandler pendingLockNavigationTimer.Tick, AddressOf PendingLockNavigationTimer_Tick
        End If

        pendingLockNavigationUri = strUri
        ' Recording the generation lets the tick skip navigation if the overlay was opened or
        ' closed again in the meantime.
        pendingLockNavigationGeneration = lockScreenAnimationGeneration
        pendingLockNavigationTimer = New DispatcherTimer() With {
            .Interval = TimeSpan.FromMilliseconds(delayMilliseconds)
        }

        AddHandler pendingLockNavigationTimer.Tick, AddressOf PendingLockNavigationTimer_Tick
        pendingLockNavigationTimer.Start()

    End Sub

    Private Sub PendingLockNavigationTimer_Tick(sender As Object, e As EventArgs)

        Dim timer As DispatcherTimer = CType(sender, DispatcherTimer)
        timer.Stop()
        RemoveHandler timer.Tick, AddressOf PendingLockNavigationTimer_Tick

        ' The shared reference is cleared only if it still points to this timer and not to a newer
        ' one.
        If timer Is pendingLockNavigationTimer Then pendingLockNavigationTimer = Nothing
        If pendingLockNavigationGeneration <> lockScreenAnimationGeneration Then Exit Sub
        If String.IsNullOrWhiteSpace(pendingLockNavigationUri) Then Exit Sub

        ' If navigation throws, LoadCompleted never fires, so the content is restored to its
        ' remembered opacity and made clickable here rather than staying invisible.
        Try
            NavigateFrameSmallCenter(pendingLockNavigationUri)
        Catch
            ActBorderSmallCenter.Opacity = lockScreenContentTargetOpacity
            ActBorderSmallCenter.IsHitTestVisible = True
        End Try

    End Sub

    ' Applies the lock screen background effect and triggers the
    ' animated state change with this animation-first behavior.

    Public Sub SetEffectsAndVisibility(ByVal ShowChildWindow As Boolean, Optional ByVal ShowContentImmediately As Boolean = True)

        ' Exceptions are swallowed, so a failing step leaves the overlay in whatever partial state
        ' it had reached.
        Try
            If ShowChildWindow = True Then
                ' Opening bumps the generation so that pending close completions stop, then
                ' snapshots the resting opacities after clearing animations, so the snapshots are
                ' real values rather than mid-animation ones.
                lockScreenAnimationGeneration += 1
                Dim animationGeneration As Integer = lockScreenAnimationGeneration

                Dim blurEffectOpen As New BlurEffect()
                blurEffectOpen.Radius = 20

                ActBorderLock.BeginAnimation(UIElement.OpacityProperty, Nothing)
                ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, Nothing)
                Dim lockBorderOpacity As Double = ActBorderLock.Opacity
                Dim lockContentOpacity As Double = ActBorderSmallCenter.Opacity
                If lockContentOpacity > 0 Then lockScreenContentTargetOpacity = lockContentOpacity
                ' With ShowContentImmediately the border starts at 0 and fades back to its
                ' snapshot; otherwise it keeps its opacity and the content waits at 0 for the
                ' fade-in after navigation.
                If ShowContentImmediately Then
                    ActBorderLock.Opacity = 0
                Else
                    ActBorderLock.Opacity = lockBorderOpacity
                End If
                ActBorderSmallCenter.Opacity = 0
                ActBorderLock.Visibility = Visibility.Visible
                ActBorderSmallCenter.Visibility = Visibility.Visible
                ' One BlurEffect instance is shared by all blurred elements, and
                ' AnimateLockScreenClose animates the radius of the instance found on brdMain, so
                ' elements sharing it unblur together, from 20 to 0 over 172 ms.
                MainWindow_Global.brdMain.Effect = blurEffectOpen
                MainWindow_Global.MenuMain.Effect = blurEffectOpen
                MainWindow_Global.brdMainBackground.Effect = blurEffectOpen
                MainWindow_Global.SP_InfoMain.Effect = blurEffectOpen
                MainWindow_Global.SP_UpdateVersion.Effect = blurEffectOpen
                MainWindow_Global.btnHome.Effect = blurEffectOpen
                MainWindow_Global.TeBloLogo.Effect = blurEffectOpen
                MainWindow_Global.UC_Search.Effect = blurEffectOpen

                If ShowContentImmediately Then
                    ' Always show the background immediately. Collapsing it only
                    ' around the navigation exposes the main view briefly and
                    ' makes the lock screen reveal animation stutter.
                    ActBorderSmallCenter.Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(Sub()
                                                                                                          If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub

                                                                                                          AnimateLockScreenOpen(animationGeneration, lockBorderOpacity, lockContentOpacity)
                                                                                                      End Sub))
                Else
                    ' Without the immediate animation, input stays blocked until
                    ' AnimateLockScreenContentOpen re-enables it after the page loads.
                    ActBorderSmallCenter.IsHitTestVisible = False
                End If

                ' While the overlay is up the window cannot be resized and shows no close button;
                ' CompleteLockScreenClose restores both.
                MainWindow_Global.ResizeMode = ResizeMode.NoResize
                MainWindow_Global.ShowCloseButton = False
            Else
                ' Closing also bumps the generation, which cancels pending open callbacks, a
                ' scheduled navigation tick and earlier close completions.
                lockScreenAnimationGeneration += 1
                AnimateLockScreenClose(lockScreenAnimationGeneration)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub AnimateLockScreenOpen(ByVal animationGeneration As Integer, ByVal lockTargetOpacity As Double, ByVal contentTargetOpacity As Double)

        If ActBorderLock Is Nothing OrElse ActBorderSmallCenter Is Nothing Then Exit Sub

        Dim duration As TimeSpan = TimeSpan.FromMilliseconds(172)
        Dim easing As New CubicEase() With {.EasingMode = EasingMode.EaseOut}
        ' The local value is set to the target before the animation starts, so when the animation
        ' is cleared on completion the property holds the target instead of an older value.
        ActBorderLock.Opacity = lockTargetOpacity

        Dim lockSmoothToLayer As New DoubleAnimation(0, lockTargetOpacity, duration)
        lockSmoothToLayer.EasingFunction = easing

        AddHandler lockSmoothToLayer.Completed, Sub()
                                                    ' A newer open or close now owns the border, so a
                                                    ' stale completion leaves it alone.
                                                    If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub
                                                    ActBorderLock.BeginAnimation(UIElement.OpacityProperty, Nothing)
                                                    ActBorderLock.Opacity = lockTargetOpacity
                                                End Sub

        ActBorderLock.BeginAnimation(UIElement.OpacityProperty, lockSmoothToLayer)
        AnimateLockScreenContentOpen(animationGeneration, contentTargetOpacity)

    End Sub

    Private Sub AnimateLockScreenContentOpen(ByVal animationGeneration As Integer, ByVal contentTargetOpacity As Double)

        If ActBorderSmallCenter Is Nothing Then Exit Sub

        Dim duration As TimeSpan = TimeSpan.FromMilliseconds(172)
        Dim easing As New CubicEase() With {.EasingMode = EasingMode.EaseOut}
        ' Content fades from 0 to its target and grows from 98.5% to full size around its centre,
        ' over 172 ms with an ease-out curve.
        Dim contentScale As New ScaleTransform(0.985, 0.985)
        Dim previousRenderTransform As Transform = ActBorderSmallCenter.RenderTransform
        Dim previousRenderTransformOrigin As Point = ActBorderSmallCenter.RenderTransformOrigin
        ' The existing render transform is wrapped together with the scale rather than replaced,
        ' and restored on completion, so a transform set elsewhere survives the animation.
        Dim transformGroup As New TransformGroup()
        transformGroup.Children.Add(previousRenderTransform)
        transformGroup.Children.Add(contentScale)

        ActBorderSmallCenter.Opacity = contentTargetOpacity
        ActBorderSmallCenter.RenderTransformOrigin = New Point(0.5, 0.5)
        ActBorderSmallCenter.RenderTransform = transformGroup
        ' Input stays off until the fade completes, and only a completion from the current
        ' generation turns it back on.
        ActBorderSmallCenter.IsHitTestVisible = False

        Dim contentFade As New DoubleAnimation(0, contentTargetOpacity, duration)
        contentFade.EasingFunction = easing

        Dim contentScaleUp As New DoubleAnimation(0.985, 1, duration)
        contentScaleUp.EasingFunction = easing

        AddHandler contentFade.Completed, Sub()
                                              If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub
                                              ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, Nothing)
                                              ActBorderSmallCenter.Opacity = contentTargetOpacity
                                              contentScale.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
                                              contentScale.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)
                                              ActBorderSmallCenter.RenderTransform = previousRenderTransform
                                              ActBorderSmallCenter.RenderTransformOrigin = previousRenderTransformOrigin
                                              ActBorderSmallCenter.IsHitTestVisible = True
                                          End Sub

        ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, contentFade)
        contentScale.BeginAnimation(ScaleTransform.ScaleXProperty, contentScaleUp)
        contentScale.BeginAnimation(ScaleTransform.ScaleYProperty, contentScaleUp)

    End Sub

    Private Sub AnimateLockScreenClose(ByVal animationGeneration As Integer)

        ' With no visible content there is nothing to fade, so the close completes at once; the
        ' generation check inside still applies.
        If ActBorderLock Is Nothing OrElse ActBorderSmallCenter Is Nothing OrElse ActBorderSmallCenter.Visibility <> Visibility.Visible Then

            CompleteLockScreenClose(animationGeneration)
            Exit Sub
        End If

        Dim duration As TimeSpan = TimeSpan.FromMilliseconds(172)
        Dim easing As New CubicEase() With {.EasingMode = EasingMode.EaseInOut}

        ' Resting opacities are captured so the completion can restore them after fading to 0; the
        ' next open reads them as its fade targets.
        Dim lockBorderOpacity As Double = ActBorderLock.Opacity
        Dim lockContentOpacity As Double = ActBorderSmallCenter.Opacity
        Dim previousRenderTransform As Transform = ActBorderSmallCenter.RenderTransform
        Dim previousRenderTransformOrigin As Point = ActBorderSmallCenter.RenderTransformOrigin
        Dim contentScale As New ScaleTransform(1, 1)
        Dim transformGroup As New TransformGroup()
        transformGroup.Children.Add(previousRenderTransform)
        transformGroup.Children.Add(contentScale)
        ActBorderSmallCenter.RenderTransformOrigin = New Point(0.5, 0.5)
        ActBorderSmallCenter.RenderTransform = transformGroup
        ActBorderSmallCenter.IsHitTestVisible = False

        Dim lockFadeOut As New DoubleAnimation(lockBorderOpacity, 0, duration)
        lockFadeOut.EasingFunction = easing

        Dim contentFadeOut As New DoubleAnimation(lockContentOpacity, 0, duration)
        contentFadeOut.EasingFunction = easing

        Dim contentScaleDown As New DoubleAnimation(1, 0.985, duration)
        contentScaleDown.EasingFunction = easing

        Dim blurEffectClose As BlurEffect = TryCast(MainWindow_Global.brdMain.Effect, BlurEffect)

        If blurEffectClose IsNot Nothing Then
            Dim blurRadiusClose As New DoubleAnimation(blurEffectClose.Radius, 0, duration)
            blurRadiusClose.EasingFunction = easing
            blurEffectClose.BeginAnimation(BlurEffect.RadiusProperty, blurRadiusClose)
        End If

        ' Only the content fade has a completion handler; the border fade and the scale share its
        ' 172 ms duration, so they end together.
        AddHandler contentFadeOut.Completed, Sub()
                                                 If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub
                                                 ActBorderLock.BeginAnimation(UIElement.OpacityProperty, Nothing)
                                                 ActBorderLock.Opacity = lockBorderOpacity
                                                 ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, Nothing)
                                                 ActBorderSmallCenter.Opacity = lockContentOpacity
                                                 contentScale.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
                                                 contentScale.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)
                                                 ActBorderSmallCenter.RenderTransform = previousRenderTransform
                                                 ActBorderSmallCenter.RenderTransformOrigin = previousRenderTransformOrigin
                                                 CompleteLockScreenClose(animationGeneration)

                                             End Sub

        ActBorderLock.BeginAnimation(UIElement.OpacityProperty, lockFadeOut)
        ActBorderSmallCenter.BeginAnimation(UIElement.OpacityProperty, contentFadeOut)
        contentScale.BeginAnimation(ScaleTransform.ScaleXProperty, contentScaleDown)
        contentScale.BeginAnimation(ScaleTransform.ScaleYProperty, contentScaleDown)

    End Sub

    Private Sub CompleteLockScreenClose(ByVal animationGeneration As Integer)

        ' Keeps a close from collapsing an overlay that was reopened during the fade-out.
        If animationGeneration <> lockScreenAnimationGeneration Then Exit Sub

        Try
            ' A navigation still waiting on its timer is cancelled so it cannot load a page into
            ' the closed overlay.
            If pendingLockNavigationTimer IsNot Nothing Then
                pendingLockNavigationTimer.Stop()
                RemoveHandler pendingLockNavigationTimer.Tick, AddressOf PendingLockNavigationTimer_Tick
                pendingLockNavigationTimer = Nothing
            End If

            Dim lockFrame As Frame = GetActiveLockFrame()
            ' Clearing Source drops the shown page, so the next open starts from an empty frame.
            If lockFrame IsNot Nothing Then lockFrame.Source = Nothing
            ActBorderLock.Visibility = Visibility.Collapsed
            ActBorderSmallCenter.Visibility = Visibility.Collapsed
            ActBorderSmallCenter.IsHitTestVisible = True
            MainWindow_Global.MenuMain.Effect = Nothing
            MainWindow_Global.brdMainBackground.Effect = Nothing
            MainWindow_Global.SP_InfoMain.Effect = Nothing
            MainWindow_Global.brdMain.Effect = Nothing
            ' brdMain gets a drop shadow instead of the blur, coloured from the application
            ' resource Color_Default_Gray; FindResource throws if that resource is absent, and the
            ' empty catch then skips every reset after this line.
            MainWindow_Global.brdMain.Effect = New DropShadowEffect() With {.BlurRadius = 10, .ShadowDepth = 0, .Color = CType(Application.Current.FindResource("Color_Default_Gray"), Color)}
            MainWindow_Global.SP_UpdateVersion.Effect = Nothing
            MainWindow_Global.btnHome.Effect = Nothing
            MainWindow_Global.TeBloLogo.Effect = Nothing
            MainWindow_Global.UC_Search.Effect = Nothing

            MainWindow_Global.ResizeMode = ResizeMode.CanResize
            MainWindow_Global.ShowCloseButton = True
        Catch ex As Exception

        End Try

    End Sub



    ''' <summary>
    ''' Shows myPage in a modal MetroWindow that is centred on screen and sized to its content, with
    ''' the main window blurred behind it.
    ''' </summary>
    Public Function LoadInputWindow(ByVal myPage As Object, Optional ByVal ShowCloseButton As Boolean = False) As List(Of String)
        MainSubWindow_Global = New MahApps.Metro.Controls.MetroWindow
        With MainSubWindow_Global
            .ResizeMode = ResizeMode.NoResize
            .Topmost = True
            .ShowInTaskbar = True
            .BorderThickness = New Thickness(1)
            .BorderBrush = clsThememanager.BorderLine_Gray
            .NonActiveBorderBrush = clsThememanager.BorderLine_Gray
            .WindowTransitionsEnabled = False
            .WindowStyle = WindowStyle.SingleBorderWindow
            .SizeToContent = SizeToContent.WidthAndHeight
            .WindowStartupLocation = WindowStartupLocation.CenterScreen
            .Content = myPage

            .WindowTitleBrush = clsThememanager.Default_Blue
            .NonActiveWindowTitleBrush = clsThememanager.Default_Blue

            ' The close button is hidden only when ShowCloseButton is False; otherwise the
            ' window's own default applies.
            If ShowCloseButton = False Then .ShowCloseButton = False
            .Title = ""

        End With

        SetEffectsAndVisibility(True)
        ' ShowDialog blocks until the window closes, so the overlay opens before the dialog and
        ' closes right after it.
        MainSubWindow_Global.ShowDialog()
        SetEffectsAndVisibility(False)

        Dim returnList As List(Of String)

        Try
            ' myPage is typed Object, so ReturnedValue is resolved at run time; if the page lacks
            ' that member or it throws, returnList stays Nothing and Nothing is returned.
            returnList = myPage.ReturnedValue
        Catch

        End Try

        ' The shared MainSubWindow_Global reference is cleared once the dialog is over.
        MainSubWindow_Global = Nothing
        Return returnList

    End Function

End Module
