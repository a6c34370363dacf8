' Text box user control with a bindable watermark that flags special characters as they are typed.
' FindSonderzeichen inspects the text, and a hit turns the box red and adds a fading "no special
' characters" badge to GrTextboxText. Each badge is kept in lstBrdToolTips, and a two-second
' DispatcherTimer, restarted per badge, fades all of them out. TextBox_LostFocus removes the
' badges and resets the colours, and leaving the box with a flagged character pulls focus back to
' it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MahApps.Metro
Imports MahApps.Metro.Controls
''' <summary>
''' Interaction logic for TextboxText.xaml
''' </summary>
Public Class UC_TextboxText
    Dim brdToolTip As Border
    Dim TimerToolTip As System.Windows.Threading.DispatcherTimer
    Dim lstBrdToolTips As New List(Of Border)

    Public Property UC_Watermark As String 'used in xaml
    Public Property UC_CheckChanges As Boolean = True

    Public Sub New()
        InitializeComponent()

        ' Bindings in the XAML resolve against this control itself, so properties such as
        ' UC_Watermark work without the parent setting a DataContext.
        DataContext = Me
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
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
        Dim focusedControl As Object = e.OldFocus
        If FindSonderzeichen(focusedControl) = True Then
            ' Focus goes back to the element that just lost it, so the user stays in the box while
            ' the flagged character remains.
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
                GrTextboxText.Children.Remove(lstBrdToolTips(c))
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
            GrTextboxText.Children.Remove(brdToolTip)
        End If

        GrTextboxText.Children.Add(brdToolTip)

        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If

        ' The old timer is stopped before it is replaced, so only the newest badge's two-second
        ' countdown fires the fade.
        TimerToolTip = New System.Windows.Threading.DispatcherTimer
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With


        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    Private Function FindSonderzeichen(ctl) As Boolean
        FindSonderzeichen = False
        ' Lists the non-word characters that are tolerated. "|" is the separator here, so it
        ' cannot be one of them.
        Dim arrAllowedChars() As String = Split(",|.|?|!|-| |²|³|\|/|(|)|<|>|=|+|:|#|}|{", "|")
        ' Strips every regex word character (letters, digits, underscore) and keeps the last one
        ' left. For example, "Preis: 5€" leaves ": €" and yields "€", while "a%b" yields "%" even
        ' though "b" comes last.
        Dim lastchar As String = Strings.Right(System.Text.RegularExpressions.Regex.Replace(ctl.text, "\w", ""), 1)
        ' A space trims to empty, and an empty text gives an empty lastchar, so both return False.
        ' A carriage return passes this length check but is exempted further down.
        If Len(Trim(lastchar) & "") > 0 Then
            'min 1 Zeichen
            If Not arrAllowedChars.Contains(Trim(lastchar)) Then
                'das letzte Zeichen größer 0
                'am Ende des Textes
                If lastchar <> vbCr Then
                    FindSonderzeichen = True
                End If
            End If
        End If
    End Function
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()

        If Not IsNothing(brdToolTip) Then
            For c As Integer = 0 To lstBrdToolTips.Count - 1
                Dim fadeoutAnimation As New System.Windows.Media.Animation.DoubleAnimation(0.0, TimeSpan.FromSeconds(0.2))
                lstBrdToolTips(c).BeginAnimation(ContentControl.OpacityProperty, fadeoutAnimation)
            Next
        End If
    End Sub
    Private Function CreateNewToolTipBorder() As Border
        ' The badge starts at opacity 0 and fades in to 1 over 0.2 s. The -35 top margin shifts it
        ' upward, right-aligned.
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
