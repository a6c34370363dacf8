' Applies the same forbidden-character check and fading error border as the search box, but has no
' result indicators and its background also shows whether there is input. The background is red
' when an apostrophe, acute accent or backtick is present, light green for other non-empty text,
' and white when the box is empty. Each error adds a border to GrTextboxText and lstBrdToolTips,
' and one reused two-second DispatcherTimer fades them all out after the latest error.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Public Class UC_TextboxSearchFlexi
    Dim UC_Text_Value As String = String.Empty

    Dim brdToolTip As Border
    Dim TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' ReadOnly keeps this one list instance, so every border added is tracked in the same list
    ''' that is passed to ResetToolTipError.
    ''' </summary>
    Public ReadOnly lstBrdToolTips As New List(Of Border)

    Public Property UC_CheckSonderzeichen As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Textblock"
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim ctl = TryCast(sender, TextBox)

        If ctl IsNot Nothing Then
            If FindSonderzeichen(ctl) Then
                ' Verbotene Zeichen gefunden
                ctl.Background = Default_Red_Light1
                ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
                CreateSonderzeichenLabel()

            ElseIf Len(ctl.Text & Nothing) > 0 Then
                ' Kein verbotenes Zeichen
                ctl.Background = Default_Green_Light1
                ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

            Else
                ' Kein verbotener Text
                ctl.Background = White
                ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

            End If

        End If

    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim ctl = sender

        ' A box containing forbidden characters keeps the red background set in
        ' TextBox_LostKeyboardFocus; only the focus border brush below is reset.
        If FindSonderzeichen(ctl) Then
            ' Verbotene Zeichen gefunden
        Else
            If Len(ctl.text & Nothing) > 0 Then
                ' Kein verbotenes Zeichen
                ctl.Background = Default_Green_Light1
            Else
                ctl.background = White
            End If
        End If

        ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

        ' ResetToolTipError is called only once an error border has been created.
        If IsNothing(brdToolTip) = False Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim ctl = sender
        ctl.background = FindResource("Textblock_GotFocus")

        ' Text is selected only when keyboard focus, not just logical focus, is on this box.
        If Keyboard.FocusedElement Is ctl Then ctl.SelectAll()
    End Sub

    ''' <summary> Verbotene Zeichen </summary>
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' The element losing keyboard focus is read from OldFocus and checked again here.
        Dim ctl As Object = e.OldFocus

        If FindSonderzeichen(ctl) Then
            ctl.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()

        End If
    End Sub

#End Region

    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()
        ' The reset runs before the new border is added, so it works only on earlier borders.
        If IsNothing(brdToolTip) = False Then ResetToolTipError(GrTextboxText, lstBrdToolTips)
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        ' The timer is created only once, which keeps a single Tick handler attached. Restarting
        ' it moves the fade to two seconds after the latest error.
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

    Private Function FindSonderzeichen(ctl As Object) As Boolean
        If Not UC_CheckSonderzeichen Then Return False

        Dim tb = TryCast(ctl, TextBox)
        ' Disabled checking, a non-TextBox or empty text all count as having no forbidden
        ' character; otherwise the loop returns at the first match.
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
            ' Each tracked border fades to opacity 0 over 0.2 s without being removed from the
            ' list or the grid.
            For i As Integer = 0 To (lstBrdToolTips.Count - 1)
                Dim anim As New DoubleAnimation(0.0, TimeSpan.FromSeconds(0.2))
                lstBrdToolTips.Item(i).BeginAnimation(OpacityProperty, anim)
            Next
        End If

    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim bdr = CreateToolTipErrorBorder()
        Dim anim As New DoubleAnimation(1.0, TimeSpan.FromSeconds(0.2))
        ' The new border animates from its current opacity to 1 over 0.2 s, so it fades in.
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
