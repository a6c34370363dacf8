' Password box user control that recolours the box on focus and on each password change, and can
' show a red "no special characters" badge that fades out. The change and keyboard-focus handlers
' ask FindSonderzeichen whether to flag the input. A flag builds a new badge, adds it to
' GrTextboxPassword and lstBrdToolTips, and restarts a two-second DispatcherTimer whose tick fades
' the badges. Only TextBox_LostFocus removes the badges and empties the list. Handlers take sender
' as Object and set Background through late binding.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MahApps.Metro
Imports MahApps.Metro.Controls
''' <summary>
''' Interaction logic for UC_TextboxPassword.xaml
''' </summary>
Public Class UC_TextboxPassword
    ''' <summary>
    ''' Holds the most recently created badge. Its being non-Nothing is what lets LostFocus and the
    ''' tick handler walk lstBrdToolTips.
    ''' </summary>
    Dim brdToolTip As Border
    Dim TimerToolTip As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Keeps every badge added since the last focus loss, so several quick flags are faded and
    ''' removed together.
    ''' </summary>
    Dim lstBrdToolTips As New List(Of Border)

    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
        Dim ctl = sender
        If FindSonderzeichen(ctl) = True Then
            ctl.Background = Me.FindResource("Default_Red_Light1")
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Red"))
            CreateSonderzeichenLabel()
        Else
            ctl.background = Me.FindResource("White")
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))
        End If
    End Sub

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element losing keyboard focus. When it is flagged it is focused again,
        ' so the user stays in the box.
        Dim focusedControl As Object = e.OldFocus
        If FindSonderzeichen(focusedControl) = True Then
            focusedControl.Focus()
            focusedControl.background = Me.FindResource("Default_Red_Light1")
            CreateSonderzeichenLabel()
        End If
    End Sub
    Private Sub TextBox_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim ctl = sender
        ctl.background = Me.FindResource("White")
        ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))
        If Not IsNothing(brdToolTip) Then
            For c As Integer = 0 To lstBrdToolTips.Count - 1
                GrTextboxPassword.Children.Remove(lstBrdToolTips(c))
            Next
            lstBrdToolTips.Clear()
        End If
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")
    End Sub

    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()

        If Not IsNothing(brdToolTip) Then
            GrTextboxPassword.Children.Remove(brdToolTip)
        End If

        GrTextboxPassword.Children.Add(brdToolTip)

        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If

        ' Each flag gets a new timer, and the previous one is stopped first so its Tick cannot
        ' fire again.
        TimerToolTip = New System.Windows.Threading.DispatcherTimer
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With


        ' The first Tick arrives only after the two-second Interval, so attaching the handler
        ' after Start still catches it.
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    ''' <summary>
    ''' Returns False whatever the control holds, so the handlers above always take their
    ''' non-flagged path.
    ''' </summary>
    Private Function FindSonderzeichen(ctl) As Boolean
        Return False
    End Function
    Private Sub TimerToolTip_Tick()
        ' Stopping on the first tick makes the fade run once per flag.
        TimerToolTip.Stop()

        If Not IsNothing(brdToolTip) Then
            For c As Integer = 0 To lstBrdToolTips.Count - 1
                Dim fadeoutAnimation As New System.Windows.Media.Animation.DoubleAnimation(0.0, TimeSpan.FromSeconds(0.2))
                lstBrdToolTips(c).BeginAnimation(ContentControl.OpacityProperty, fadeoutAnimation)
            Next
        End If
    End Sub
    Private Function CreateNewToolTipBorder() As Border
        ' The badge starts fully transparent and right-aligned, with a negative top margin that
        ' shifts it upward. The animation then raises its opacity to 1 over 0.2 s.
        Dim labelBorder As New Border With {.Background = Me.FindResource("Default_Red"), .CornerRadius = New CornerRadius(5), .Margin = New Thickness(0, -35, -5, 0), .Height = 20, .HorizontalAlignment = Windows.HorizontalAlignment.Right, .Opacity = 0}
        Dim fadeAnimation As New System.Windows.Media.Animation.DoubleAnimation(1.0, TimeSpan.FromSeconds(0.2))
        labelBorder.BeginAnimation(ContentControl.OpacityProperty, fadeAnimation)

        Return labelBorder
    End Function

    Private Function CreateNewToolTipLabel() As Label
        Dim label As New Label With {.Content = "keine Sonderzeichen erlaubt!", .Foreground = Me.FindResource("Default_WhiteSmoke"), .HorizontalContentAlignment = Windows.HorizontalAlignment.Center, .FontSize = 10, .Padding = New Thickness(5, 0, 5, 0)}
        Return label
    End Function

End Class
