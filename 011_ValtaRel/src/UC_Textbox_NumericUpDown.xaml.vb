' Provides a WPF user control that pairs a text field with a MahApps numeric up/down, uses itself
' as its data context, and flags any period typed into either field as a disallowed character.
' Focus, key and value-change handlers all call FindSonderzeichen, which checks the pressed key
' and the text of the sender and of the event's original source. On a hit, the handler paints the
' field red and calls CreateWarningLabel. That adds a fading message border to GrTextboxText and
' restarts a two-second timer whose tick fades every tracked border out. Otherwise the field
' returns to a white background with a blue focus border.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MahApps.Metro.Controls
Imports System.Windows.Threading
Imports System.Windows.Media.Animation

Public Class UC_TextboxNumericUpDown
    Inherits clsGUIItem
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Most recently created warning border; it stays Nothing until the first warning, and
    ''' LostFocus and the timer tick test it before touching the tooltip list.
    ''' </summary>
    Private brdToolTip As Border
    ''' <summary>
    ''' Created on the first warning and reused afterwards, so its Tick handler is attached exactly
    ''' once.
    ''' </summary>
    Private TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' Every warning border added to GrTextboxText; the timer tick fades all of them, not just the
    ''' latest.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)
    Private UC_Text_Value As String = String.Empty


    ''' <summary>
    ''' Range and step defaults; no setter here clamps UC_Value against them, so setting UC_Value to
    ''' 150 with the maximum at 100 stores 150.
    ''' </summary>
    Private UC_ValueMaximum_Value As Double = 100
    Private UC_ValueMinimum_Value As Double = 0
    Private UC_Value_Value As Double = 0
    Private UC_Interval_Value As Double = 1
    Private _UC_Watermark As String
    Private _UC_CheckChanges As Boolean = True
    Private _UC_CheckSonderzeichen As Boolean = True
    Private UC_ShowZeichenlaenge_Value As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' The setter of UC_IntZeichenlaenge prefixes whatever it receives with "0/".
    ''' </summary>
    Private UC_IntZeichenlaenge_Value As String = "0/255"


    ''' <summary>
    ''' Unlike the numeric properties, these three setters raise no PropertyChanged, so a bound
    ''' element is not told when they change after binding.
    ''' </summary>
    Public Property UC_Watermark As String
        Get
            Return _UC_Watermark
        End Get
        Set(value As String)
            _UC_Watermark = value
        End Set
    End Property

    Public Property UC_CheckChanges As Boolean
        Get
            Return _UC_CheckChanges
        End Get
        Set(value As Boolean)
            _UC_CheckChanges = value
        End Set
    End Property

    ''' <summary>
    ''' When False, FindSonderzeichen always returns False and every handler takes its white and
    ''' blue path.
    ''' </summary>
    Public Property UC_CheckSonderzeichen As Boolean
        Get
            Return _UC_CheckSonderzeichen
        End Get
        Set(value As Boolean)
            _UC_CheckSonderzeichen = value
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.DataContext = Me
    End Sub


    ' Diese Prozedur wird aufgerufen, wenn die Eigenschaft geändert wird,
    ' um das PropertyChanged-Ereignis auszulösen.
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    Private UC_GUIItemID_Value As Long
    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(ByVal value As Long)
            ' Raising only on a real change avoids redundant binding updates when the same value
            ' is assigned again.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    Public Property UC_ValueMaximum As Double
        Get
            Return UC_ValueMaximum_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_ValueMaximum_Value Then
                UC_ValueMaximum_Value = value
                NotifyPropertyChanged("UC_ValueMaximum")
            End If
        End Set
    End Property
    Public Property UC_ValueMinimum As Double
        Get
            Return UC_ValueMinimum_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_ValueMinimum_Value Then
                UC_ValueMinimum_Value = value
                NotifyPropertyChanged("UC_ValueMinimum")
            End If
        End Set
    End Property
    Public Property UC_Value As Double
        Get
            Return UC_Value_Value
        End Get
        Set(ByVal value As Double)
            ' A Double NaN never equals itself, so assigning NaN raises the event on every
            ' assignment.
            If value <> UC_Value_Value Then
                UC_Value_Value = value
                NotifyPropertyChanged("UC_Value")
            End If
        End Set
    End Property
    Public Property UC_Interval As Double
        Get
            Return UC_Interval_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_Interval_Value Then
                UC_Interval_Value = value
                NotifyPropertyChanged("UC_Interval")
            End If
        End Set
    End Property
    Public Property UC_IntZeichenlaenge As String
        Get
            Return UC_IntZeichenlaenge_Value
        End Get
        Set(ByVal value As String)
            ' The incoming value is compared with the stored, already prefixed text: with "0/255"
            ' stored, setting "255" still differs, so "0/255" is stored again and the event fires;
            ' setting "20" stores "0/20".
            If value <> UC_IntZeichenlaenge_Value Then
                UC_IntZeichenlaenge_Value = "0/" & value
                NotifyPropertyChanged("UC_IntZeichenlaenge")
            End If
        End Set
    End Property
    Public Property UC_ShowZeichenlaenge As Visibility
        Get
            Return UC_ShowZeichenlaenge_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_ShowZeichenlaenge_Value Then
                UC_ShowZeichenlaenge_Value = value
                NotifyPropertyChanged("UC_ShowZeichenlaenge")
            End If
        End Set
    End Property

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Dim ob As Object = e.OldFocus

        ' e.OldFocus is the element that just lost keyboard focus, which is the one checked and
        ' recoloured here rather than the sender.
        If FindSonderzeichen(ob) Then
            ' Only the background turns red here; the focus border brush is left unchanged, unlike
            ' in the numeric handlers, which also set it red.
            ob.background = clsThememanager.Default_Red_Light1
            CreateWarningLabel("Keine Sonderzeichen erlaubt!")
            Exit Sub
        End If

        ob.background = clsThememanager.White
        ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' While the input still contains special characters, focus loss keeps the red state
        ' instead of resetting it to white.
        If FindSonderzeichen(sender, , e.OriginalSource) Then Exit Sub
        Dim ob As Object = sender
        ob.background = clsThememanager.White
        ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
        ' ResetToolTipError runs only once a warning has been created at least once, meaning
        ' brdToolTip has been set.
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        ' FindResource throws if no resource with this key is in scope, so the key must exist in
        ' the control's or application's resources.
        sender.background = FindResource("Textblock_GotFocus")
        ' Selecting everything lets the next keystroke replace the whole entry.
        sender.SelectAll()
    End Sub

    Private Sub CreateWarningLabel(ByVal Warningtext As String)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel(Warningtext)
        ' brdToolTip has just been dereferenced, so on reaching this line it is set, and the
        ' tracked borders are passed to ResetToolTipError before the new one is added.
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        ' Stopping before re-arming restarts the countdown: with two warnings one second apart,
        ' all borders fade two seconds after the second warning.
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()

        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If

        With TimerToolTip
            ' The four-argument TimeSpan is days, hours, minutes and seconds, so this gives two
            ' seconds.
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when UC_CheckSonderzeichen is on and the key is OemPeriod, or the text of
    ''' the original source or of ctl contains "."; the type test matches only the exact name
    ''' "TextBox", and ctl and the source are late-bound, so .text is resolved at run time.
    ''' </summary>
    Private Function FindSonderzeichen(ctl As Object, Optional key As KeyEventArgs = Nothing, Optional Originalsource As Object = Nothing) As Boolean
        Dim SonderzeichenGefunden As Boolean = False

        If UC_CheckSonderzeichen Then
            If Not IsNothing(key) Then
                ' KeyDown fires before the character reaches the text, so this key test catches
                ' the period at the moment it is typed.
                If key.Key.ToString = "OemPeriod" Then SonderzeichenGefunden = True
            End If

            If Not IsNothing(Originalsource) Then
                If Originalsource.GetType.Name = "TextBox" Then
                    If InStr(Originalsource.text, ".") > 0 Then
                        SonderzeichenGefunden = True
                    End If
                End If
            End If

            If ctl.GetType.Name = "TextBox" Then
                If InStr(ctl.text, ".") > 0 Then
                    SonderzeichenGefunden = True
                End If
            End If
        End If

        Return SonderzeichenGefunden
    End Function
    Private Sub TimerToolTip_Tick()
        ' Stopping makes the tick fire once per warning; the next CreateWarningLabel starts it
        ' again.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            ' Each border fades to opacity 0 over 0.2 seconds but stays in GrTextboxText and in
            ' the list.
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                With lstBrdToolTips(i)
                    Dim FadeOutBorderAnimation = New Animation.DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                    .BeginAnimation(OpacityProperty, FadeOutBorderAnimation)
                End With
            Next
        End If

    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim NewToolTipErrorBorder = CreateToolTipErrorBorder()
        ' Only a target of 1 is given, so the fade-in starts from whatever opacity the new border
        ' already has.
        Dim FadeInBorderAnimation = New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        NewToolTipErrorBorder.BeginAnimation(OpacityProperty, FadeInBorderAnimation)
        Return NewToolTipErrorBorder
    End Function
    Private Function CreateNewToolTipLabel(ByVal Text As String) As Label
        Dim newLabel As New Label() With {.Content = Text, .Foreground = clsThememanager.Default_WhiteSmoke, .HorizontalContentAlignment = HorizontalAlignment.Center, .FontSize = 10, .Padding = New Thickness(5, 0, 5, 0)}
        Return newLabel
    End Function

    Private Sub TextBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
    End Sub


    Private Sub NumericUpDown_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double?))
        Dim ob As Object = sender
        ' Without key arguments, only text in the numeric control or its inner source element that
        ' contains a period counts as a hit.
        If FindSonderzeichen(ob, , e.OriginalSource) Then
            ob.Background = clsThememanager.Default_Red_Light1
            ' Unlike the text-box path, the focus border also turns red, and it goes back to blue
            ' below once the text has no period.
            ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
            CreateWarningLabel("Keine Sonderzeichen erlaubt!")
            Exit Sub
        End If
        ob.background = clsThememanager.White
        ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
    End Sub

    Private Sub NumericUpDown_KeyDown(sender As Object, e As KeyEventArgs)
        Dim ob As Object = sender

        ' The key is passed here too, so a typed period is flagged before it appears in the text.
        If FindSonderzeichen(ob, e, e.OriginalSource) Then
            ob.Background = clsThememanager.Default_Red_Light1
            ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
            CreateWarningLabel("Keine Sonderzeichen erlaubt!")
            Exit Sub
        End If
        ' Any clean key press clears the red state, so after the period is deleted the next key
        ' restores white and blue.
        ob.background = clsThememanager.White
        ob.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
    End Sub
End Class
