' Provides a WPF user control for entering a time of day in its inner text box TeBo, and its XAML
' binds to the control's own properties because the DataContext is set to the control itself. Each
' text change runs the special-character, time-format and length checks, recolours the box and may
' call CreateWarningLabel. Losing keyboard focus first turns four digits into HH:MM and then
' rechecks the text. Warnings are borders added to the GrTextboxText grid and to lstBrdToolTips,
' and one shared DispatcherTimer fades all of them out two seconds after the latest warning.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_TextboxTime
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Most recent warning border, used as a flag that a warning has been shown. Nothing in this
    ''' class sets it back to Nothing, so after the first warning the checks on it always pass.
    ''' </summary>
    Dim brdToolTip As Border
    Dim TimerToolTip As Windows.Threading.DispatcherTimer

    ''' <summary>
    ''' Every border created by CreateWarningLabel is appended here. TextBox_LostFocus keeps the
    ''' error colours while the list holds any entry.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

    Dim UC_Text_Value As String = String.Empty

    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    Public Property UC_CheckSonderzeichen As Boolean = True

    Dim UC_ShowZeichenlaenge_Value As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' Kept in "0/limit" form, and the checks read the part after the slash as the limit. Until the
    ''' property is set, the limit is 255.
    ''' </summary>
    Dim UC_IntZeichenlaenge_Value As String = "0/255"

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.DataContext = Me
    End Sub

#Region "Properties"

    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
    Dim UC_GUIItemID_Value As Long
    ''' <summary>
    ''' PropertyChanged is raised only when the value actually differs, so re-assigning the same ID
    ''' does not refresh bindings.
    ''' </summary>
    Public Property UC_GUIItemID() As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(ByVal value As Long)
            If value = UC_GUIItemID_Value Then Return
            UC_GUIItemID_Value = value
            NotifyPropertyChanged("UC_GUIItemID")
        End Set
    End Property
    Public ReadOnly Property TextBoxControl As TextBox
        Get
            Return TeBo
        End Get
    End Property
    ''' <summary>
    ''' Legt die intern maximal möglichen Zeichen fest
    ''' </summary>
    Public Property UC_IntZeichenlaenge() As String
        Get
            Return UC_IntZeichenlaenge_Value
        End Get
        Set(ByVal value As String)
            If Not value = UC_IntZeichenlaenge_Value Then
                ' The "0/" prefix is added on store, so assigning "8" makes the getter return
                ' "0/8". TextBox_TextChanged then reads 8 as the maximum length.
                UC_IntZeichenlaenge_Value = "0/" + value
                NotifyPropertyChanged("UC_IntZeichenlaenge")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Zeigt das Label an die angab wieviele Zeichen der Text hat
    ''' </summary>
    Public Property UC_ShowZeichenlaenge() As Visibility
        Get
            Return UC_ShowZeichenlaenge_Value
        End Get
        Set(ByVal value As Visibility)
            If value = UC_ShowZeichenlaenge_Value Then Return
            UC_ShowZeichenlaenge_Value = value
            NotifyPropertyChanged("UC_ShowZeichenlaenge")
        End Set
    End Property
#End Region

#Region "Events"

    Private Sub TextBox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        ' Clears earlier warnings before the new text is checked, but only once at least one
        ' warning has been created.
        If Not IsNothing(brdToolTip) Then
            Call ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If

        With sender
            ' A special-character hit only recolours the box and warns. The format and length
            ' checks below still run.
            If FindSonderzeichen(sender) Then
                .Background = clsThememanager.Default_Red_Light1
                .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
                Call CreateWarningLabel("Keine Sonderzeichen erlaubt!")
            Else
                .background = clsThememanager.White
                .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
            End If
            ' The format is checked only from five characters on, so partial input such as "12:3"
            ' or "1230" is not flagged while typing. Four digits are converted on focus loss
            ' instead.
            If Len(.text) > 4 Then
                If FindWrongTimeFormat(sender) Then
                    .Focus()
                    .background = clsThememanager.Default_Red_Light1
                    Call CreateWarningLabel("Falsches Format!")
                    ' Leaving here skips the length check and the character counter, so the
                    ' counter is not updated while the format is wrong.
                    Exit Sub
                End If

            End If

            ' The string after the slash is converted to a number for the comparison. With the
            ' default "0/255", a 256-character text triggers the warning.
            If Len(.text) > Split(UC_IntZeichenlaenge, "/")(1) Then
                .Background = clsThememanager.Default_Red_Light1
                .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
                Call CreateWarningLabel("Zeichenlänge überschritten! (" + CStr(Len(.text)) + " / " _
                                        + Split(UC_IntZeichenlaenge, "/")(1) + ")")
            End If

            If UC_ShowZeichenlaenge_Value = Visibility.Visible Then
                lblZeichenlaenge.Content = CStr(Len(.text)) + "/" _
                    + Split(UC_IntZeichenlaenge, "/")(1)
            End If

        End With
    End Sub
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' The element that lost keyboard focus is read late-bound through its text and background
        ' members.
        Dim TB As Object = e.OldFocus
        If Len(TB.text & Nothing) = 4 Then
            ' For example, "0930" becomes "09:30", which then passes FindWrongTimeFormat. Setting
            ' the text also raises TextBox_TextChanged again.
            If IsNumeric(TB.text) Then TB.text = Left(TB.text, 2) + ":" + Right(TB.text, 2)
        End If

        If FindSonderzeichen(TB) Then
            TB.background = clsThememanager.Default_Red_Light1
            Call CreateWarningLabel("Keine Sonderzeichen erlaubt!")
            Exit Sub
        End If

        If FindWrongTimeFormat(TB) Then
            TB.background = clsThememanager.Default_Red_Light1
            Call CreateWarningLabel("Falsches Format!")
            Exit Sub
        End If

    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' While any warning border is listed, the red colours are left in place so the error stays
        ' visible after leaving the box.
        If lstBrdToolTips.Count > 0 Then Exit Sub
        With sender
            .background = clsThememanager.White
            .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
        End With
        If Not IsNothing(brdToolTip) Then
            Call ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If

    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")
        ' The whole text is selected only when TeBo itself holds keyboard focus, so typing
        ' replaces the old time.
        If Keyboard.FocusedElement Is TeBo Then
            TeBo.SelectAll()
        End If


    End Sub


#End Region

#Region "Methods"


    Private Sub CreateWarningLabel(Warningtext As String)
        ' The new border is built first, but the reset runs before it is added to the grid and
        ' list. As a result, the reset cannot touch the new warning.
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel(Warningtext)

        If Not IsNothing(brdToolTip) Then
            Call ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
        GrTextboxText.Children.Add(brdToolTip)

        lstBrdToolTips.Add(brdToolTip)

        ' The timer is created once with its Tick handler attached once. Each warning restarts it,
        ' so the fade happens two seconds after the last warning, not the first.
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New System.Windows.Threading.DispatcherTimer()
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()

        End If
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2) 'Timers Intervall setzen
            .Start() 'Timer starten
        End With

    End Sub
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        FindSonderzeichen = False
        If UC_CheckSonderzeichen Then
            ' Splitting ":" on "|" yields the single-element array {":"}, so the colon is the only
            ' allowed non-word character.
            Dim arrString As String() = Split(":", "|")
            ' Word characters are stripped, and only the last remaining character is examined. For
            ' example, "12.30" leaves "." and is flagged, while "12:30" leaves ":" and passes.
            Dim sChar As String = Microsoft.VisualBasic.Right(System.Text.RegularExpressions.Regex.Replace(ctl.text, "\w", ""), 1)

            ' Trimming makes a trailing space count as empty, so spaces never trigger the warning,
            ' and a carriage return is accepted explicitly.
            If Len(Trim(sChar) & Nothing) > 0 AndAlso Not arrString.Contains(Trim(sChar)) AndAlso sChar <> vbCr Then
                FindSonderzeichen = True
            End If
        End If
    End Function
    Private Function FindWrongTimeFormat(ctl As Object) As Boolean
        FindWrongTimeFormat = False
        ' Empty text is never a format error.
        If Len(ctl.text) > 0 Then
            If Not IsDate(ctl.text) Then
                FindWrongTimeFormat = True
                Exit Function
            End If

            ' Only a time of day is allowed, so any text that carries a calendar date is rejected.
            If CDate(ctl.text).Date <> Date.MinValue Then
                FindWrongTimeFormat = True
                Exit Function
            End If

            ' For example, "9:30" parses as a time but has only four characters, so it is
            ' rejected, while "09:30" passes.
            If Len(ctl.text) < 5 Then
                FindWrongTimeFormat = True
                Exit Function
            End If
        End If

    End Function

    Private Sub TimerToolTip_Tick()
        ' Stopping first makes the timer fire once per warning burst.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i = 0 To lstBrdToolTips.Count - 1
                '------------ ToolTip ausblenden ---------------------------------------
                Dim sB = lstBrdToolTips(i)

                ' The animation runs from each border's current opacity to 0. The borders stay in
                ' the grid and list and are only made invisible.
                Dim FadeOut = New Animation.DoubleAnimation(0, TimeSpan.FromSeconds(0.2)) 'Erstllt einen DoubleAnimation von 1 nach 0 für den Opacity Effekt 
                sB.BeginAnimation(Border.OpacityProperty, FadeOut) 'Starte die AusblendAnimation
            Next
        End If
    End Sub
    Private Function CreateNewToolTipBorder() As Windows.Controls.Border

        Dim newBorder = CreateToolTipErrorBorder()

        ' Fades the new border in to full opacity over 0.2 seconds.
        Dim FadeIn = New Animation.DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        newBorder.BeginAnimation(Border.OpacityProperty, FadeIn)

        Return newBorder
    End Function
    Private Function CreateNewToolTipLabel(ByVal Text As String) As System.Windows.Controls.Label
        Dim newLbl As New Label With {
            .Content = Text,
            .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)
        }
        Return newLbl
    End Function
    Private Sub TextBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
    End Sub

#End Region

End Class
