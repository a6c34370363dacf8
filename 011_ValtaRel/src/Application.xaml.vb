Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading

#Region " Global Usings "
Imports Syncfusion.Licensing


#End Region


Public Class Application

    Private Sub New()

        ' Registrieren Sie Ihren Lizenzschlüssel

        SyncfusionLicenseProvider.RegisterLicense("YOUR_SYNCFUSION_LICENSE_KEY")


    End Sub

    ''' <summary>
    ''' Delay between the pointer entering a submenu item and its submenu opening.
    ''' </summary>
    Private Const SubmenuHoverDelayMilliseconds As Integer = 120
    ''' <summary>
    ''' Holds at most one pending open timer per menu item; an entry is removed when its timer fires
    ''' or is cancelled.
    ''' </summary>
    Private ReadOnly submenuOpenTimers As New Dictionary(Of MenuItem, DispatcherTimer)

    Protected Overrides Sub OnStartup(e As StartupEventArgs)

        ' Registered for every MenuItem in the application, with handledEventsToo set to True so
        ' the handlers run even when the control has already handled the mouse event.
        EventManager.RegisterClassHandler(GetType(MenuItem), MenuItem.MouseEnterEvent, New MouseEventHandler(AddressOf MenuItem_MouseEnter), True)
        EventManager.RegisterClassHandler(GetType(MenuItem), MenuItem.MouseLeaveEvent, New MouseEventHandler(AddressOf MenuItem_MouseLeave), True)

        Dim strings() As String
        strings = System.Environment.GetCommandLineArgs()
        ' Starts at index 1 to skip the executable path that GetCommandLineArgs returns first.
        For i As Integer = 1 To strings.Length - 1

            Dim subArray() As String
            ' Each argument may pack several values separated by '|', so "3|a|b" adds three
            ' entries.
            subArray = strings(i).Split("|"c)
            ParameterArgs.AddRange(subArray)
        Next


        ' Only a first parameter of "3" or "4" triggers the single-instance check; any other
        ' input, including no arguments, starts normally.
        If ParameterArgs.Count > 0 AndAlso (ParameterArgs(0) = "3" OrElse ParameterArgs(0) = "4") Then
            If InstanceHelper.IsAlreadyRunning Then
                ' The sixth parameter is forwarded to the running instance only when it exists.
                If ParameterArgs.Count > 5 Then InstanceHelper.SendStringToRunningInstance("ValtaRel", ParameterArgs(5))
                InstanceHelper.ActivateRunningInstance("ValtaRel")
                ' Returning before MyBase.OnStartup keeps this second instance from running its
                ' own startup.
                Me.Shutdown()
                Return
            End If
        End If
        MyBase.OnStartup(e)

    End Sub

    ' Ein Timer ist erforderlich, damit die WPF-Menüoption auf den Anwendungsbenutzer reagieren kann.
    Private Sub MenuItem_MouseEnter(sender As Object, e As MouseEventArgs)
        Dim menuItem As MenuItem = TryCast(sender, MenuItem)
        If menuItem IsNot Nothing AndAlso menuItem.HasItems AndAlso menuItem.IsEnabled _
            AndAlso Not menuItem.IsSubmenuOpen AndAlso IsParentMenuOpen(menuItem) Then

            ' Cancels any earlier pending timer so re-entering the item restarts the delay instead
            ' of stacking timers.
            StopSubmenuOpenTimer(menuItem)

            'Start timer for popup delay.
            Dim timer As DispatcherTimer = New DispatcherTimer()
            timer.Interval = TimeSpan.FromMilliseconds(SubmenuHoverDelayMilliseconds)
            ' The tick handler reads the target item back from Tag.
            timer.Tag = menuItem
            AddHandler timer.Tick, New EventHandler(AddressOf SubmenuOpenTimer_Tick)
            submenuOpenTimers(menuItem) = timer
            timer.Start()
        End If
    End Sub

    Private Sub MenuItem_MouseLeave(sender As Object, e As MouseEventArgs)
        Dim menuItem As MenuItem = TryCast(sender, MenuItem)

        If menuItem IsNot Nothing Then
            StopSubmenuOpenTimer(menuItem)
        End If
    End Sub

    Private Sub SubmenuOpenTimer_Tick(sender As Object, e As EventArgs)
        Dim timer As DispatcherTimer = CType(sender, DispatcherTimer)
        Dim menuItem As MenuItem = TryCast(timer.Tag, MenuItem)

        ' Stopped at its first tick, so each timer opens at most one submenu.
        timer.Stop()
        RemoveHandler timer.Tick, AddressOf SubmenuOpenTimer_Tick

        If Not menuItem Is Nothing Then
            Me.submenuOpenTimers.Remove(menuItem)

            ' Conditions are checked again because the pointer or menu state may have changed
            ' during the delay.
            If menuItem.IsMouseOver AndAlso menuItem.HasItems AndAlso menuItem.IsEnabled _
                AndAlso Not menuItem.IsSubmenuOpen AndAlso IsParentMenuOpen(menuItem) Then

                menuItem.IsSubmenuOpen = True
            End If
        End If
    End Sub

    Private Sub StopSubmenuOpenTimer(ByVal menuItem As MenuItem)
        Dim timer As DispatcherTimer = Nothing
        ' Does nothing when no timer is pending for this item.
        If Me.submenuOpenTimers.TryGetValue(menuItem, timer) Then
            timer.Stop()
            RemoveHandler timer.Tick, AddressOf SubmenuOpenTimer_Tick
            Me.submenuOpenTimers.Remove(menuItem)
        End If
    End Sub

    Private Function IsParentMenuOpen(ByVal menuItem As MenuItem) As Boolean
        ' Only items whose container is an open MenuItem or ContextMenu count; items directly in a
        ' Menu bar get False, so they are never delayed-opened here.
        Dim parentObject As ItemsControl = ItemsControl.ItemsControlFromItemContainer(menuItem)
        If TypeOf parentObject Is MenuItem Then
            Return CType(parentObject, MenuItem).IsSubmenuOpen
        ElseIf TypeOf parentObject Is ContextMenu Then
            Return CType(parentObject, ContextMenu).IsOpen
        End If

        Return False
    End Function

End Class
