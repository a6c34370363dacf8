' Hosts a number text box that flags non-numeric content as the user types and again when focus
' leaves. TextChanged and LostKeyboardFocus call FindZeichen. A hit tints the box red, and
' CreateSonderzeichenLabel adds a red badge to GrTextboxNumbers, recorded in lstBrdToolTips. One
' DispatcherTimer, replaced with each badge, fades all recorded badges two seconds after the
' latest one; TextBox_LostFocus removes them from the grid and empties the list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_TextboxNumbers
    Dim brdToolTip As Border
    Dim TimerToolTip As Threading.DispatcherTimer
    ''' <summary>
    ''' ReadOnly fixes only the list instance; badges are still added to it and cleared from it.
    ''' </summary>
    ReadOnly lstBrdToolTips As New List(Of Border)
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' Bindings on the control resolve against its own properties such as UC_Watermark.
        Me.DataContext = Me

    End Sub
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim ctl As Object = sender
        Dim objSonderzeichen As Boolean = FindZeichen(ctl)

        ' Each text change re-evaluates the whole text, so correcting it restores the white fill
        ' and blue focus border at once.
        If objSonderzeichen = True Then
            ctl.Background = Me.FindResource("Default_Red_Light1")
            ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Red"))
            CreateSonderzeichenLabel()

        Else
            ctl.background = Me.FindResource("White")
            ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))
        End If
    End Sub
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' neu holds the element losing focus; if its content is rejected, Focus() pulls focus back
        ' to it.
        Dim neu As Object = e.OldFocus
        Dim objSonderzeichen As Boolean = FindZeichen(neu)

        If objSonderzeichen = True Then
            neu.Focus()
            neu.background = Me.FindResource("Default_Red_Light1")
            CreateSonderzeichenLabel()
        End If

    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")
    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim ctl As Object = sender

        ctl.background = Me.FindResource("White")
        ctl.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Me.FindResource("Default_Blue"))

        ' brdToolTip is set only after the first badge, so until then the list is empty.
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                GrTextboxNumbers.Children.Remove(lstBrdToolTips(i))
            Next
            lstBrdToolTips.Clear()
        End If
    End Sub

    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()

        If Not IsNothing(brdToolTip) Then
            GrTextboxNumbers.Children.Remove(brdToolTip)
        End If

        GrTextboxNumbers.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        ' Replacing the timer rather than reusing it means only the newest two-second countdown
        ' fades the badges.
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
    ''' Returns True for non-empty text that IsNumeric rejects, except a lone '-', which is let
    ''' through so a negative number can be typed. For example, '12a' gives True, while '-' and ''
    ''' give False, and '-5' passes IsNumeric.
    ''' </summary>
    Private Function FindZeichen(ctl As Object) As Boolean
        Dim objReadSonderzeichen As Boolean = False

        ' Appending Nothing makes a Nothing text count as empty.
        If Len(ctl.text & Nothing) > 0 Then
            If Not IsNumeric(ctl.text) Then
                If Not (ctl.text = "-" And Len(ctl.text & Nothing) = 1) Then
                    objReadSonderzeichen = True
                End If
            End If
        End If

        Return objReadSonderzeichen
    End Function

    Private Sub TimerToolTip_Tick()
        ' Stopping makes the tick run once; the fade takes opacity to 0 in 0.2 seconds but leaves
        ' the badges in the grid.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                Dim bobjBorder As Border = lstBrdToolTips.Item(i)

                Dim bobjDoubleAnimation As New System.Windows.Media.Animation.DoubleAnimation
                bobjDoubleAnimation.To = 0
                bobjDoubleAnimation.Duration = TimeSpan.FromSeconds(0.2)
                bobjBorder.BeginAnimation(OpacityProperty, bobjDoubleAnimation)

            Next
        End If
    End Sub
    ''' <summary>
    ''' The badge starts at opacity 0 and fades to 1 over 0.2 seconds; the negative margins shift it
    ''' up and past the right edge of the box.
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

        Dim bobjDoubleAnimation As New System.Windows.Media.Animation.DoubleAnimation
        bobjDoubleAnimation.To = 1
        bobjDoubleAnimation.Duration = TimeSpan.FromSeconds(0.2)
        border.BeginAnimation(OpacityProperty, bobjDoubleAnimation)

        Return border
    End Function
    ''' <summary>
    ''' The badge text reads 'no letters allowed'.
    ''' </summary>
    Private Function CreateNewToolTipLabel() As Label
        Dim lbl As New Label With {
                    .Content = "keine Buchstaben erlaubt!",
                    .Foreground = Me.FindResource("Default_WhiteSmoke"),
                    .HorizontalContentAlignment = HorizontalAlignment.Center,
                    .FontSize = 10,
                    .Padding = New Thickness(5, 0, 5, 0)
                }
        Return lbl
    End Function

End Class
