' Checks a search text box as the user types. When checking is enabled and the text contains an
' apostrophe, an acute accent or a backtick, the box turns red and an error border with a label
' fades into the grid GrTextboxText. Each border is recorded in lstBrdToolTips, and one reused
' two-second DispatcherTimer fades all recorded borders out after the latest error. Two Visibility
' properties raise PropertyChanged so that XAML bound to the control can show or hide result
' indicators.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Public Class UC_TextboxSearch
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Dim UC_Text_Value As String = String.Empty

    Dim brdToolTip As Border
    Dim TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' This list is public so it can be passed to ResetToolTipError together with the grid.
    ''' CreateSonderzeichenLabel adds borders to it, and TimerToolTip_Tick fades them as a group.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

    ''' <summary>
    ''' When this is False, FindSonderzeichen returns False, so the box is never marked red and no
    ''' error border appears.
    ''' </summary>
    Public Property UC_CheckSonderzeichen As Boolean = True


    Public Sub New()
        InitializeComponent()
        ' Bindings in the control's XAML resolve against this instance, which is why the
        ' properties below raise change notifications.
        DataContext = Me
    End Sub


    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_ShowNoResults_Value As Visibility = Visibility.Collapsed
    Public Property UC_ShowNoResults() As Visibility
        Get
            Return UC_ShowNoResults_Value
        End Get
        Set(ByVal value As Visibility)
            ' Equal values are skipped so that no redundant PropertyChanged event is raised.
            If value <> UC_ShowNoResults_Value Then
                UC_ShowNoResults_Value = value
                NotifyPropertyChanged("UC_ShowNoResults")
            End If
        End Set
    End Property

    Private UC_ShowFoundResults_Value As Visibility = Visibility.Collapsed
    Public Property UC_ShowFoundResults() As Visibility
        Get
            Return UC_ShowFoundResults_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_ShowFoundResults_Value Then
                UC_ShowFoundResults_Value = value
                NotifyPropertyChanged("UC_ShowFoundResults")
            End If
        End Set
    End Property


#Region "Textblock"
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim ctl = sender

        ' This runs on every keystroke, so each further forbidden character creates another error
        ' border and restarts the fade-out timer.
        If FindSonderzeichen(ctl) = True Then
            ctl.Background = Default_Red_Light1
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
            CreateSonderzeichenLabel()
        Else
            ctl.background = White
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)
        End If

    End Sub

    ''' <summary> Verbotene Zeichen </summary>
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element that lost keyboard focus, and that element is the one checked
        ' and tinted here.
        Dim ctl As Object = e.OldFocus

        If FindSonderzeichen(ctl) = True Then
            ctl.background = Default_Red_Light1
            CreateSonderzeichenLabel()
        Else
        End If

    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim ctl = sender
        ' While forbidden characters remain in the text, the red marking set by
        ' TextBox_LostKeyboardFocus is kept.
        If FindSonderzeichen(ctl) Then Exit Sub
        ctl.background = White
        ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

        If IsNothing(brdToolTip) = False = True Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = FindResource("Textblock_GotFocus")

        ' Text is selected only when keyboard focus, not just logical focus, is on this box.
        If Keyboard.FocusedElement Is sender Then
            sender.SelectAll()
        End If
    End Sub

#End Region


    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()
        ' The reset runs before the new border is added, so it sees only the earlier borders.
        If IsNothing(brdToolTip) = False Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        ' The timer and its Tick handler are created only once, so a single handler stays
        ' attached. Restarting the timer moves the fade to two seconds after the latest error.
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer()
            AddHandler TimerToolTip.Tick, Sub() TimerToolTip_Tick()
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub
    ''' <summary>
    ''' The scan returns at the first forbidden character. For example, "O'Brien" returns True at
    ''' index 1, while "OBrien", empty text or a non-TextBox returns False.
    ''' </summary>
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        If Not UC_CheckSonderzeichen Then Return False

        Dim tb = TryCast(ctl, TextBox)
        If tb Is Nothing OrElse String.IsNullOrEmpty(tb.Text) Then Return False

        Dim sText As String = tb.Text

        For Each c As Char In sText
            If VerboteneZeichen.Contains(c) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()

        If IsNothing(brdToolTip) = False Then
            ' Borders are faded to opacity 0 over 0.2 s but stay in lstBrdToolTips and in the
            ' grid.
            For i As Integer = 0 To (lstBrdToolTips.Count - 1)
                Dim anim As New DoubleAnimation(0.0, TimeSpan.FromSeconds(0.2))
                lstBrdToolTips.Item(i).BeginAnimation(OpacityProperty, anim)
            Next
        End If

    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim bdr = CreateToolTipErrorBorder()
        ' With only a target value given, the animation runs from the border's current opacity up
        ' to 1.
        Dim anim As New DoubleAnimation(1.0, TimeSpan.FromSeconds(0.2))
        bdr.BeginAnimation(OpacityProperty, anim)
        Return bdr
    End Function

    Private Function CreateNewToolTipLabel() As Label
        Dim lbl As New Label With {
            .Content = "keine Sonderzeichen erlaubt!",
            .Foreground = Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)
            }
        Return lbl
    End Function

End Class
