' A search text box control that watches its text for apostrophe-like characters and shows a
' short-lived warning when one appears. It also fades the box's opacity on focus and mouse
' changes. TextChanged and LostKeyboardFocus call FindSonderzeichen; on a hit, the box turns red
' and CreateSonderzeichenLabel adds a warning Border to GrTextboxText and lstBrdToolTips. It then
' restarts a two-second DispatcherTimer whose tick fades every listed border out. The control is
' its own DataContext, so XAML bindings read UC_ShowNoResults and UC_ShowFoundResults, which
' notify only on real changes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
''' <summary>
''' Interaktionslogik für UC_TextboxSearchDashboard.xaml
''' </summary>
Public Class UC_TextboxSearchDashboard
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private UC_Text_Value As String = String.Empty
    Private brdToolTip As Border
    ''' <summary>
    ''' Created lazily by the first warning and reused afterwards, so the Tick handler is attached
    ''' only once.
    ''' </summary>
    Private TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' Every warning border is appended here, and the timer tick fades all entries, not just the
    ''' newest.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

    ''' <summary>
    ''' Shared set checked once per character of the text: apostrophe, acute accent and backtick.
    ''' </summary>
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}
    ''' <summary>
    ''' When False, FindSonderzeichen returns False at once, which turns off both the red background
    ''' and the warning.
    ''' </summary>
    Public Property UC_CheckSonderzeichen As Boolean = True

    Private Shadows UC_ShowNoResults_Value As Visibility = Visibility.Collapsed
    Private Shadows UC_ShowFoundResults_Value As Visibility = Visibility.Collapsed

    Public Sub New()
        InitializeComponent()
        ' Makes the XAML bindings resolve against this control's own properties.
        DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub


    Public Shadows Property UC_ShowNoResults As Visibility
        Get
            Return UC_ShowNoResults_Value
        End Get
        Set
            ' Raises PropertyChanged only on an actual change; setting Collapsed twice notifies at
            ' most once.
            If (Value <> UC_ShowNoResults_Value) Then
                UC_ShowNoResults_Value = Value
                NotifyPropertyChanged("UC_ShowNoResults")
            End If
        End Set
    End Property

    Public Shadows Property UC_ShowFoundResults As Visibility
        Get
            Return UC_ShowFoundResults_Value
        End Get
        Set
            If (Value <> UC_ShowFoundResults_Value) Then
                UC_ShowFoundResults_Value = Value
                NotifyPropertyChanged("UC_ShowFoundResults")
            End If
        End Set
    End Property


    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' sender stays Object, so Background is set through late binding and must exist on the
        ' sender at run time.
        Dim ctl = sender
        If FindSonderzeichen(ctl) Then
            ctl.Background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
            ' Returning here skips the white reset, so the red background stays while the text
            ' holds a forbidden character.
            Return
        End If
        ctl.background = clsThememanager.White

    End Sub

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element losing focus; for a non-TextBox, TryCast yields Nothing,
        ' FindSonderzeichen returns False and nothing happens.
        Dim ctl = TryCast(e.OldFocus, TextBox)
        If FindSonderzeichen(ctl) Then
            ctl.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
        End If
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Clean text restores white, and ResetToolTipError is called only after a warning border
        ' has been created at least once.
        If Not FindSonderzeichen(sender) Then
            sender.background = clsThememanager.White
            If Not IsNothing(brdToolTip) Then
                ResetToolTipError(GrTextboxText, lstBrdToolTips)
            End If
        End If

        ' Runs whether or not the text is valid: fades from the current opacity to 0.5 in 0.4 s,
        ' and BackEase overshoots slightly before settling.
        Dim imageAnimation = New System.Windows.Media.Animation.DoubleAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.4)),
            .AutoReverse = False,
            .From = sender.opacity,
            .[To] = 0.5}

        imageAnimation.EasingFunction = New System.Windows.Media.Animation.BackEase With {
                .EasingMode = System.Windows.Media.Animation.EasingMode.EaseOut
        }
        sender.BeginAnimation(OpacityProperty, imageAnimation)
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        ' FindResource throws if no resource with this key is reachable from the control.
        sender.background = FindResource("Textblock_GotFocus")
    End Sub

    Private Sub CreateSonderzeichenLabel()
        ' The new border animates its opacity to 1 over 0.2 s.
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        ' Each new warning restarts the 2 s countdown, so typing several forbidden characters
        ' quickly keeps warnings visible until 2 s after the last one.
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If

        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    Private Function FindSonderzeichen(ctl As Object) As Boolean
        If Not UC_CheckSonderzeichen Then Return False

        Dim textBox = TryCast(ctl, TextBox)
        ' Empty or missing text counts as having no forbidden character.
        If textBox Is Nothing OrElse String.IsNullOrEmpty(textBox.Text) Then Return False
        For Each c As Char In textBox.Text
            If VerboteneZeichen.Contains(c) Then Return True
        Next
        Return False
    End Function

    Private Sub TimerToolTip_Tick()
        ' Stopping first makes each countdown fire only once.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                Dim b = lstBrdToolTips(i)
                ' With no From value, each fade starts at the border's current opacity and reaches
                ' 0 after 0.2 s.
                Dim d = New System.Windows.Media.Animation.DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                b.BeginAnimation(UIElement.OpacityProperty, d)
            Next
        End If
    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim brd = CreateToolTipErrorBorder()
        Dim d = New System.Windows.Media.Animation.DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(UIElement.OpacityProperty, d)
        Return brd
    End Function


    Private Function CreateNewToolTipLabel() As Label
        Dim lbl As New Label With {
            .Content = "keine Sonderzeichen erlaubt!",
            .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)
            }
        Return lbl
    End Function


    Private Sub TextBox_MouseLeave(sender As Object, e As MouseEventArgs)
        ' The fade applies only when the box lacks focus, so a focused box keeps full opacity
        ' after the mouse leaves.
        If sender.isfocused = False Then
            Dim imageAnimation = New System.Windows.Media.Animation.DoubleAnimation With {
                    .Duration = New Duration(TimeSpan.FromSeconds(0.4)),
                    .AutoReverse = False,
                    .From = sender.opacity,
                    .[To] = 0.5}

            imageAnimation.EasingFunction = New System.Windows.Media.Animation.BackEase With {
                                .EasingMode = System.Windows.Media.Animation.EasingMode.EaseOut
                              }
            sender.BeginAnimation(OpacityProperty, imageAnimation)
        End If
    End Sub

    Private Sub TextBox_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Brings the box back to full opacity in 0.2 s, faster than the 0.4 s fade-out.
        Dim imageAnimation = New System.Windows.Media.Animation.DoubleAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.2)),
            .AutoReverse = False,
            .From = sender.opacity,
            .[To] = 1}

        imageAnimation.EasingFunction = New System.Windows.Media.Animation.BackEase With {
            .EasingMode = System.Windows.Media.Animation.EasingMode.EaseIn
        }
        sender.BeginAnimation(OpacityProperty, imageAnimation)
    End Sub

End Class
