' Search text box that colours itself by content and warns about forbidden characters (apostrophe,
' acute accent, backtick) unless UC_CheckSonderzeichen is turned off. Text and focus events call
' FindSonderzeichen; on a hit the box turns red and CreateSonderzeichenLabel adds a fading-in
' warning border to the grid, records it in lstBrdToolTips and restarts a two-second timer whose
' tick fades every recorded border out. Losing focus recolours the box and hands the grid and list
' to ResetToolTipError. Backgrounds: red on forbidden text, light green on other non-empty text,
' white when empty.
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading

Public Class UC_TextboxSearchFlexiMini
    ''' <summary>
    ''' Shared set, so each character lookup is constant time; FindSonderzeichen stops at the first
    ''' match.
    ''' </summary>
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}
    Private UC_Text_Value As String = String.Empty
    Private brdToolTip As Windows.Controls.Border
    Private TimerToolTip As DispatcherTimer
    Public ReadOnly lstBrdToolTips As New List(Of Windows.Controls.Border)
    ''' <summary>
    ''' Defaults to True; when False, FindSonderzeichen always reports no forbidden characters, so
    ''' the red state and warnings never appear.
    ''' </summary>
    Private _UC_CheckSonderzeichen As Boolean = True
    Public Property UC_CheckSonderzeichen() As Boolean
        Get
            Return _UC_CheckSonderzeichen
        End Get
        Set(value As Boolean)
            _UC_CheckSonderzeichen = value
        End Set
    End Property
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim tbx As TextBox = TryCast(sender, TextBox)
        If Not tbx Is Nothing Then
            If FindSonderzeichen(tbx) Then
                tbx.Background = clsThememanager.Default_Red_Light1
                tbx.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
                CreateSonderzeichenLabel()
            Else
                If Len(If(tbx.Text, "")) > 0 Then
                    tbx.Background = clsThememanager.Default_Green_Light1
                    tbx.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
                Else
                    tbx.Background = clsThememanager.White
                    tbx.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
                End If
            End If
        End If
    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim sndr = sender
        ' A red background from a forbidden character is left as it is; only clean text is
        ' recoloured, while the focus border goes back to blue in both cases.
        If Not FindSonderzeichen(sndr) Then
            If Len(sndr.text & Nothing) > 0 Then
                sndr.background = clsThememanager.Default_Green_Light1
            Else
                sndr.background = clsThememanager.White
            End If
        End If
        sndr.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim sndr = sender
        sndr.background = Me.FindResource("Textblock_GotFocus")
        ' SelectAll runs only if this box really holds keyboard focus, so logical focus alone does
        ' not select the text.
        If Keyboard.FocusedElement Is sndr Then
            sndr.SelectAll()
        End If
    End Sub
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' The box that lost focus is taken from OldFocus; anything that is not a TextBox gives
        ' Nothing, which FindSonderzeichen treats as clean.
        Dim sndr = TryCast(e.OldFocus, TextBox)
        If FindSonderzeichen(sndr) Then
            sndr.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
        End If
    End Sub
    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()
        ' ResetToolTipError is called before the new border is added to the grid and list, so it
        ' acts on the earlier warnings only.
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)
        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If
        ' The timer and its Tick handler are created once and reused; each new warning stops and
        ' restarts it, so the two seconds count from the latest warning.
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
        If Not _UC_CheckSonderzeichen Then
            Return False
        End If
        Dim txtBox As TextBox = TryCast(ctl, TextBox)
        Dim text As String = txtBox?.Text
        If String.IsNullOrEmpty(text) Then
            Return False
        End If
        For Each c As Char In text
            If VerboteneZeichen.Contains(c) Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            Dim ani_Opacity As Animation.DoubleAnimation
            ' Every border recorded in the list fades to transparent over 0.2 seconds; the tick
            ' does not remove them from the grid or list.
            For intLoop = 0 To lstBrdToolTips.Count - 1
                Dim brdActToolTip As Border = lstBrdToolTips(intLoop)
                ani_Opacity = New Animation.DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                brdActToolTip.BeginAnimation(OpacityProperty, ani_Opacity)
            Next
        End If
    End Sub
    Private Function CreateNewToolTipBorder() As Border
        Dim brdToolTip = CreateToolTipErrorBorder()
        Dim ani_Opacity As Animation.DoubleAnimation
        ' New warning borders animate from whatever opacity CreateToolTipErrorBorder gives them up
        ' to fully opaque in 0.2 seconds.
        ani_Opacity = New Animation.DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        brdToolTip.BeginAnimation(OpacityProperty, ani_Opacity)
        Return brdToolTip
    End Function
    Private Function CreateNewToolTipLabel() As Controls.Label
        Dim lblToolTipText = New Controls.Label With {
            .Content = "keine Sonderzeichen erlaubt!",
            .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)
        }
        Return lblToolTipText
    End Function
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
