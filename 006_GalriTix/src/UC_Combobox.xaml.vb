' Adds input checks to the combobox in this user control. Typing a special character, or leaving
' the box with text that matches no list entry, turns it light red and shows a small red badge
' above its top-right corner. Key, mouse and focus handlers run these checks and pass the box on
' to the imported CBO_ helpers for their list handling. Both badge methods share one current
' badge, a list of shown badges and one timer, so a new message replaces the old badge and
' restarts a two-second countdown, after which the badge fades out.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base.Controls.Combobox

''' <summary>
''' Interaction logic for UC_Combobox.xaml
''' </summary>
Partial Public Class UC_Combobox
    Inherits System.Windows.Controls.UserControl

#Region "Fields"

    ''' <summary>
    ''' The badge now on screen; each new badge first removes this one from the grid and the list.
    ''' </summary>
    Private brdToolTip As Border
    ''' <summary>
    ''' Counts two seconds until the badges fade; it is replaced, not reused, each time a badge is
    ''' shown.
    ''' </summary>
    Private TimerToolTip As Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Badges to fade on the next tick; because the old badge is removed before a new one is added,
    ''' it holds at most one.
    ''' </summary>
    Private ReadOnly lstBrdToolTips As New List(Of Border)
    ''' <summary>
    ''' The editable inner TextBox that last got keyboard focus; the key-up handler moves its caret,
    ''' so it must be set before keys are handled.
    ''' </summary>
    Dim strActFocusTextBox As TextBox

#End Region ' Fields
    ''' <summary>
    ''' Only checked for Nothing: any non-null value turns on the not-in-list check when focus
    ''' leaves.
    ''' </summary>
    Public Property UC_boolAbortLostFocus As String

    Public Property UC_Watermark As String

    Public Property UC_CheckChanges As Boolean = True

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Lets the XAML bind straight to this control's own properties, such as the watermark.
        Me.DataContext = Me

        ' Fügen Sie nach dem Aufruf von InitializeComponent() alle Initialisierungen hinzu.

    End Sub

#Region "Methods"

    ''' <summary>
    ''' Occurs when combobox gets focus.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
    Private Sub ComboBox_GotFocus(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Occurs when the combobox got keyboard focus
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="KeyboardFocusChangedEventArgs"/> instance containing the event data.</param>
    Private Sub ComboBox_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        DirectCast(sender, ComboBox).Background = CType(FindResource("Textblock_GotFocus"), Brush)
        ' The type name must be exactly "TextBox", so subclasses of TextBox are not stored.
        If e.NewFocus.GetType.Name = "TextBox" Then strActFocusTextBox = DirectCast(e.NewFocus, TextBox)

        ' The list helper runs only when the box has a list bound.
        If Not IsNothing(sender.ItemsSource) Then CBO_GotFocus(sender)
    End Sub

    Private Sub ComboBox_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Shift and the four arrow keys skip all checks, so moving through the text or the list
        ' raises no warning.
        If Not (e.Key = Key.LeftShift Or
           e.Key = Key.RightShift Or
           e.Key = Key.Down Or
           e.Key = Key.Up) AndAlso
            Not (e.Key = Key.Left Or
            e.Key = Key.Right) Then

            ' A disallowed character gives a red background, a red focus border and the badge, and
            ' the list helper is not called.
            If FindSonderzeichen(sender) Then
                sender.Background = FindResource("Default_Red_Light1")
                sender.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, FindResource("Default_Red"))
                CreateSonderzeichenLabel()
            Else
                sender.background = FindResource("White")
                sender.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, FindResource("Default_Blue"))

                ' The text is kept before the helper runs so that it can be put back if the helper
                ' clears it.
                Dim s As String = sender.text
                CBO_PreviewKeyDown(sender, e)
                ' And binds tighter than Or, so the text is restored when the helper emptied
                ' non-empty text, or whenever the text is one character long; the caret then goes
                ' just past the selection.
                If Len(s & "") > 0 And Len(sender.text & "") = 0 Or Len(sender.text & "") = 1 Then
                    sender.text = s
                    strActFocusTextBox.CaretIndex = strActFocusTextBox.SelectionLength + 1
                End If
            End If
        End If
    End Sub


    Private Sub ComboBox_KeyUp(ByVal sender As Object, e As KeyEventArgs)

        If Not IsNothing(sender.ItemsSource) Then
            Dim s As String = sender.text
            CBO_KeyUp(sender, e)
        End If

    End Sub

    Private Sub ComboBox_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)

        CBO_PreviewMouseUp(sender)

    End Sub


    ''' <summary>
    ''' Occurs when the combobox lost focus.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
    Private Sub ComboBox_LostFocus(sender As Object, e As RoutedEventArgs)

        sender.background = FindResource("White")

        ' A list with a single entry selects it when focus leaves, so that entry never counts as
        ' "not in list".
        If sender.Items.Count = 1 Then sender.SelectedIndex = 0

        If Not IsNothing(UC_boolAbortLostFocus) Then
            With DirectCast(sender, ComboBox)
                ' Typed text with no selected entry means the text matches no list item; Return
                ' keeps the red state and skips the empty-list branch.
                If .SelectedIndex = -1 And Len(.Text & "") > 0 Then
                    sender.Background = FindResource("Default_Red_Light1")
                    CreateNotInListLabel()
                    Return
                ElseIf sender.Items.Count = 0 Then
                    sender.Background = FindResource("Default_Red_Light1")
                    CreateNotInListLabel()
                End If

            End With
        End If
    End Sub

    Private Sub ComboBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Dim c As Object = e.OldFocus
        ' Checks the element that lost focus, so an inner TextBox with a bad last character takes
        ' focus back and the user cannot leave it.
        If FindSonderzeichen(c) Then
            If c.GetType.Name = "TextBox" Then c.Focus()
            sender.background = FindResource("Default_Red_Light1")
            CreateSonderzeichenLabel()
        End If
    End Sub

    ''' <summary>
    ''' Creates the not in list label.
    ''' </summary>
    Private Sub CreateNotInListLabel()
        ' Removing the old badge first keeps at most one badge in the grid and the list.
        If Not IsNothing(brdToolTip) Then GrCombobox.Children.Remove(brdToolTip) : lstBrdToolTips.Remove(brdToolTip)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel("Kein Listeneintrag!")

        GrCombobox.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        ' The old timer is stopped so that its pending tick cannot fade the new badge early.
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()

        TimerToolTip = New Windows.Threading.DispatcherTimer()
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        ' Only the new timer gets the handler; it first fires two seconds after Start.
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    ''' <summary>
    ''' Creates the Sonderzeichen label.
    ''' </summary>
    Private Sub CreateSonderzeichenLabel()
        ' Same order of steps as the not-in-list badge, with only the message changed.
        If Not IsNothing(brdToolTip) Then GrCombobox.Children.Remove(brdToolTip) : lstBrdToolTips.Remove(brdToolTip)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel("keine Sonderzeichen erlaubt!")

        GrCombobox.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()

        TimerToolTip = New Windows.Threading.DispatcherTimer()
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    ''' <summary>
    ''' Finds the Sonderzeicchen.
    ''' </summary>
    ''' <param name="ctl">The CTL.</param>
    ''' <returns>True if Sonderzeichen is present, false otherwise</returns>
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        Dim sonderzeichenVorhanden = False

        If ctl.GetType.Name <> "PopupRoot" Then
            ' Split on "|" gives the allowed characters; "<" and ">=" are joined into one entry.
            Dim sonderzeichen = Split(",|.|?|!|-| |²|³|\|/|(|)|<|>=|+", "|")

            If ctl.GetType.Name = "ComboBox" Then
                Try
                    Dim s As String
                    ' Removing every word character (letters, digits, underscore) leaves only the
                    ' other characters; only the last is tested. Example: "Müller!" leaves "!",
                    ' which is allowed, so False; "A#" leaves "#", which is not listed, so True.
                    s = System.Text.RegularExpressions.Regex.Replace(ctl.text, "\w", "")

                    s = Right(s, 1)

                    ' Trim turns a trailing space into an empty string, so spaces never trigger
                    ' the warning.
                    If Len(Trim(s) & "") > 0 Then If sonderzeichen.Contains(Trim(s)) = False Then sonderzeichenVorhanden = True
                Catch

                End Try
            End If
        End If
        ' Any exception in the check is swallowed and leaves the result False.
        Return sonderzeichenVorhanden
    End Function

    ''' <summary>
    ''' Fires when timer ticks.
    ''' </summary>
    Private Sub TimerToolTip_Tick()
        ' Stopping at once makes each timer tick only one time.
        TimerToolTip.Stop()

        ' Fades every badge still in the list; badges already at opacity 0 simply stay hidden.
        If Not IsNothing(brdToolTip) Then
            For anz = 0 To (lstBrdToolTips.Count - 1)
                Dim brdSingleToolTip = lstBrdToolTips(anz)

                Dim opacityAnimation = New Windows.Media.Animation.DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                brdSingleToolTip.BeginAnimation(OpacityProperty, opacityAnimation)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates the new tool tip border.
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateNewToolTipBorder() As Border
        ' The negative top and right margins lift the badge above the box and push it past its
        ' right edge; it starts hidden at opacity 0.
        Dim brdNew = New Border() With {.Background = CType(FindResource("Default_Red"), Brush), .CornerRadius = New CornerRadius(5), .Margin = New Thickness(0, (-35), (-5), 0), .Height = 20, .HorizontalAlignment = HorizontalAlignment.Right, .Opacity = 0}
        Dim opacityAnimation = New Windows.Media.Animation.DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        ' Fades the badge in over 0.2 seconds, the reverse of the fade-out on the timer tick.
        brdNew.BeginAnimation(OpacityProperty, opacityAnimation)
        CreateNewToolTipBorder = brdNew
    End Function

    ''' <summary>
    ''' Creates a new tooltip label.
    ''' </summary>
    ''' <returns>ToolTipLabel as Label.</returns>
    Private Function CreateNewToolTipLabel(Optional strTitle As String = "keine Sonderzeichen erlaubt!") As Label
        ' Only the text changes between the two messages; the style is the same for both.
        Return New Label() With {.Content = strTitle, .Foreground = CType(FindResource("Default_WhiteSmoke"), Brush), .HorizontalContentAlignment = HorizontalAlignment.Center, .FontSize = 10, .Padding = New Thickness(5, 0, 5, 0)}
    End Function

#End Region ' Methods

End Class
