' Hosts a mail text box that checks its content as the user types and again when focus leaves.
' TextChanged and LostKeyboardFocus both call FindSonderzeichen. A hit tints the box red, and
' CreateSonderzeichenLabel adds a red badge to GrTextboxMail. LostKeyboardFocus also runs a rough
' address check that adds a second kind of badge. Each badge is recorded in lstBrdToolTips and
' shares one DispatcherTimer whose tick fades all recorded badges out; they stay in the grid,
' invisible, until TextBox_LostFocus removes them and clears the list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_TextboxMail
    ''' <summary>
    ''' Most recently created badge; once it is set, TextBox_LostFocus and TimerToolTip_Tick act on
    ''' lstBrdToolTips.
    ''' </summary>
    Dim brdToolTip As Border
    Dim TimerToolTip As Threading.DispatcherTimer
    ''' <summary>
    ''' Every badge added since the last LostFocus; the timer fades these and LostFocus removes them
    ''' from the grid.
    ''' </summary>
    Dim lstBrdToolTips As New List(Of Border)
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' Pointing DataContext at the control itself lets bindings on it resolve against its own
        ' properties such as UC_Watermark and UC_CheckChanges.
        Me.DataContext = Me
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' sender is typed Object, so Background and SetValue are resolved late, at run time, on
        ' whatever box raised the event.
        Dim ctl As Object = sender
        Dim objSonderzeichen As Boolean = FindSonderzeichen(ctl)

        ' A hit gives a red fill, a red focus border and a fresh badge on each text change that
        ' still ends in a disallowed character; otherwise the white fill and blue focus border
        ' come back.
        If objSonderzeichen = True Then
            ctl.Background = Me.FindResource("Default_Red_Light1")
            ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Red"))
            CreateSonderzeichenLabel()

        Else
            ctl.background = Me.FindResource("White")
            ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))
        End If
    End Sub
    Private Sub TxtMail_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")
    End Sub
    Private Sub TxtMail_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element giving up focus; the checks run on it, and Focus() pulls focus
        ' back to it when its content is rejected.
        Dim objOldFocus As Object = e.OldFocus
        Dim objSonderzeichen As Boolean = FindSonderzeichen(objOldFocus)

        If objSonderzeichen = True Then
            objOldFocus.Focus()
            objOldFocus.background = Me.FindResource("Default_Red_Light1")
            CreateSonderzeichenLabel()
        End If

        If Len(sender.text & Nothing) > 0 Then
            If InStr(sender.text, "@") = 0 Or InStr(sender.text, ".") = 0 Then
                objOldFocus.Focus()
                objOldFocus.background = Me.FindResource("Default_Red_Light1")
                CreateSonderzeichenLabelMail()
            End If
        End If
    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim ctl As Object = sender

        ' Leaving the box restores the neutral look even if a badge was showing.
        ctl.background = Me.FindResource("White")
        ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))

        ' brdToolTip is set only once a badge has been created, so before that the list holds
        ' nothing to remove.
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                GrTextboxMail.Children.Remove(lstBrdToolTips(i))
            Next
            lstBrdToolTips.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Builds a 'no special characters' badge, places it in GrTextboxMail and restarts the
    ''' two-second fade timer.
    ''' </summary>
    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()

        If Not IsNothing(brdToolTip) Then
            GrTextboxMail.Children.Remove(brdToolTip)
        End If

        GrTextboxMail.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        ' Stopping the earlier timer before replacing it means only the newest timer fades the
        ' badges, two seconds after the latest error rather than the first.
        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If
        TimerToolTip = New Threading.DispatcherTimer
        With TimerToolTip
            ' TimeSpan(days, hours, minutes, seconds), so two seconds.
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub
    ''' <summary>
    ''' Same sequence as CreateSonderzeichenLabel but with the wrong-address text; both kinds of
    ''' badge share lstBrdToolTips and the one timer.
    ''' </summary>
    Private Sub CreateSonderzeichenLabelMail()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabelMail()

        If Not IsNothing(brdToolTip) Then
            GrTextboxMail.Children.Remove(brdToolTip)
        End If

        GrTextboxMail.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If
        TimerToolTip = New Threading.DispatcherTimer
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    ''' <summary>
    ''' Returns True when the last character of the text that is not a letter, digit or underscore
    ''' is missing from arrAllowedChars.
    ''' </summary>
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        Dim objReadSonderzeichen As Boolean = False
        ' These are the characters that are permitted.
        Dim arrAllowedChars() As String = Split(",|.|?|!|-| |²|³|@", "|")
        ' The \w pattern strips word characters, leaving only punctuation, spaces and symbols, and
        ' Right takes the last of those. For 'ab#c' that leaves '#', which is not allowed, so the
        ' result is True; for 'a#b.' it leaves '#.', and '.' is allowed, so the result is False.
        Dim lastchar As String = Right(System.Text.RegularExpressions.Regex.Replace(ctl.text, "\w", ""), 1)

        ' Trimming turns a trailing space into an empty string, so text whose last leftover
        ' character is a space counts as clean.
        If Len(Trim(lastchar) & Nothing) > 0 Then
            If Not arrAllowedChars.Contains(Trim(lastchar)) Then
                objReadSonderzeichen = True
            End If
        End If
        Return objReadSonderzeichen
    End Function
    Private Sub ResetFocus()
        txtMail.Focus()
    End Sub
    Private Sub TimerToolTip_Tick()
        ' Stopping here makes the timer fire once per burst of badges.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                Dim bobjBorder As Border = lstBrdToolTips.Item(i)

                ' Fades each badge from its current opacity to 0 over 0.2 seconds; the badge stays
                ' in the grid until LostFocus removes it.
                Dim bobjDoubleAnimation As New System.Windows.Media.Animation.DoubleAnimation
                bobjDoubleAnimation.To = 0
                bobjDoubleAnimation.Duration = TimeSpan.FromSeconds(0.2)
                bobjBorder.BeginAnimation(OpacityProperty, bobjDoubleAnimation)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates a red rounded badge that starts invisible and fades in over 0.2 seconds; the
    ''' negative top and right margins shift it up and slightly past the right edge of the box.
    ''' </summary>
    Private Function CreateNewToolTipBorder() As Border
        Dim border As New Border With {
                    .Background = Me.FindResource("Default_Red"),
                    .CornerRadius = New CornerRadius(5),
                    .Margin = New Thickness(0, -35, -5, 0),
                    .Height = 20,
                    .HorizontalAlignment = HorizontalAlignment.Right,
                     .Opacity = 0
                }

        Dim DoubleAnimation As New System.Windows.Media.Animation.DoubleAnimation
        DoubleAnimation.To = 1
        DoubleAnimation.Duration = TimeSpan.FromSeconds(0.2)
        border.BeginAnimation(OpacityProperty, DoubleAnimation)

        Return border
    End Function
    ''' <summary>
    ''' The badge text reads 'no special characters allowed'.
    ''' </summary>
    Private Function CreateNewToolTipLabel() As Label
        Dim lbl As New Label With {
                    .Content = "keine Sonderzeichen erlaubt!",
                    .Foreground = Me.FindResource("Default_WhiteSmoke"),
                    .HorizontalContentAlignment = HorizontalAlignment.Center,
                    .FontSize = 10,
                    .Padding = New Thickness(5, 0, 5, 0)
                }
        Return lbl
    End Function
    Private Function CreateNewToolTipLabelMail() As Label
        Dim lbl As New Label With {
                    .Content = "falsches E-Mail Format!",
                    .Foreground = Me.FindResource("Default_WhiteSmoke"),
                    .HorizontalContentAlignment = HorizontalAlignment.Center,
                    .FontSize = 10,
                    .Padding = New Thickness(5, 0, 5, 0)
                }
        Return lbl
    End Function
End Class
