' A WPF user control wraps the inner TextBox TeBo and checks its text as it is typed. It flags the
' quote and accent characters in VerboteneZeichen and, when enabled, any text longer than a limit
' parsed from the UC_IntZeichenlaenge string. When a check fails, the box turns red and a warning
' border is added to GrTextboxText and recorded in lstBrdToolTips. A DispatcherTimer fades all
' recorded borders 1.5 seconds after the latest warning. The control is its own DataContext, and
' its plain properties raise PropertyChanged only when the value really changes.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Input.Keyboard
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

''' <summary>
''' Interaktionslogik für UC_TextboxText.xaml
''' </summary>
Public Class UC_TextboxText
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    ' ===== Events/Fields =====
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Holds the most recent warning border. Once a warning has been shown it is never Nothing
    ''' again in this class, so it acts as the flag for calling ResetToolTipError.
    ''' </summary>
    Private brdToolTip As Border = Nothing
    ''' <summary>
    ''' Created lazily on the first warning and then reused. Each new warning stops and restarts it,
    ''' so the 1.5 second countdown always measures from the latest warning.
    ''' </summary>
    Private TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' Keeps every warning border added to GrTextboxText. The fade loop animates each entry, and
    ''' TextBox_LostFocus keeps the red colours while the list has any entries.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

    ' ===== Verbotene Zeichen (optimiert) =====
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char)(New Char() {"'"c, "´"c, "`"c})

    ' ===== Dependency Properties =====
    Public Shared ReadOnly UC_IntZeichenlaengeProperty As DependencyProperty = DependencyProperty.Register(
        "UC_IntZeichenlaenge",
        GetType(String),
        GetType(UC_TextboxText),
        New FrameworkPropertyMetadata("0/255", FrameworkPropertyMetadataOptions.AffectsRender, AddressOf OnUC_IntZeichenlaengeChanged)
    )

    ''' <summary>
    ''' Normal background of the box, restored when the text is valid and on focus loss; the default
    ''' is white.
    ''' </summary>
    Public Shared ReadOnly UC_BackgroundProperty As DependencyProperty = DependencyProperty.Register(
        "UC_Background",
        GetType(Brush),
        GetType(UC_TextboxText),
        New FrameworkPropertyMetadata(Brushes.White, FrameworkPropertyMetadataOptions.AffectsRender)
    )

    ''' <summary>
    ''' TextBox_TextChanged refreshes lblZeichenlaenge only while this is Visible, so with the
    ''' Collapsed default the counter is not updated.
    ''' </summary>
    Public Shared ReadOnly UC_ShowZeichenlaengeProperty As DependencyProperty = DependencyProperty.Register(
        "UC_ShowZeichenlaenge",
        GetType(Visibility),
        GetType(UC_TextboxText),
        New FrameworkPropertyMetadata(Visibility.Collapsed)
    )

    ' ===== Public Properties =====
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    ''' <summary>
    ''' Besides gating the check in TextBox_TextChanged, FindSonderzeichen reads this flag itself,
    ''' so TextBox_LostKeyboardFocus honours it too.
    ''' </summary>
    Public Property UC_CheckSonderzeichen As Boolean = True
    ''' <summary>
    ''' Off by default, so text length is not checked unless this is enabled.
    ''' </summary>
    Public Property UC_CheckZeichenlaenge As Boolean = False
    ''' <summary>
    ''' The effective length limit, set by OnUC_IntZeichenlaengeChanged. The 255 start value matches
    ''' the "0/255" default, for which no change callback runs.
    ''' </summary>
    Private _maxLen As Integer = 255
    Public Property UC_ShowToolTip As Boolean = False
    Private UC_ShowClearElement_Value As Boolean = False
    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Private UC_ImageHeight_Value As Double = 14
    Public Property UC_OpenMemoDoubleClick As Boolean = False

    Private UC_GUIItemID_Value As Long


    ' ===== Konstruktor & Lifecycle =====
    Public Sub New()
        ' The bindings in the XAML resolve against this control's own properties because
        ' DataContext is set to Me. Replacing the DataContext from outside would detach them.
        Me.InitializeComponent()
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public ReadOnly Property TextBoxControl As TextBox
        Get
            Return Me.TeBo
        End Get
    End Property


    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            ' The value is compared before it is stored, so bindings get a notification only on a
            ' real change; the other hand-written setters follow the same pattern.
            If Not value = UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                Call NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    Public Property UC_ShowClearElement As Boolean
        Get
            Return UC_ShowClearElement_Value
        End Get
        Set(value As Boolean)
            If Not value = UC_ShowClearElement_Value Then
                UC_ShowClearElement_Value = value
                Call NotifyPropertyChanged("UC_ShowClearElement")
            End If
        End Set
    End Property

    Public Property UC_Background As Brush
        Get
            Return CType(GetValue(UC_BackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_BackgroundProperty, value)
        End Set
    End Property

    Public Property UC_IntZeichenlaenge As String
        Get
            Return CType(GetValue(UC_IntZeichenlaengeProperty), String)
        End Get
        Set(value As String)
            SetValue(UC_IntZeichenlaengeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only the part after the first slash sets the limit. For example, "12/80" gives 80, and a
    ''' bare "80" becomes "0/80" and also gives 80. Non-numeric input such as "x/abc", as well as
    ''' null or blank text, falls back to 255.
    ''' </summary>
    Private Shared Sub OnUC_IntZeichenlaengeChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ctl = TryCast(d, UC_TextboxText)
        If ctl Is Nothing Then Exit Sub
        Dim txt As String = TryCast(e.NewValue, String)
        If String.IsNullOrWhiteSpace(txt) Then
            ctl._maxLen = 255
            Exit Sub
        End If
        Dim parts() As String
        If txt.Contains("/") Then
            parts = txt.Split("/"c)
        Else
            parts = ("0/" & txt).Split("/"c)
        End If
        Dim ival As Integer
        If parts.Length > 1 AndAlso Int32.TryParse(parts(1), ival) Then
            ctl._maxLen = ival
        Else
            ctl._maxLen = 255
        End If
    End Sub

    Public Property UC_ShowZeichenlaenge As Visibility
        Get
            Return CType(GetValue(UC_ShowZeichenlaengeProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(UC_ShowZeichenlaengeProperty, value)
        End Set
    End Property

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim txtBox = TryCast(sender, TextBox)
        If txtBox Is Nothing Then Exit Sub

        ' ResetToolTipError runs on the grid and the warning list before revalidating, but only
        ' after at least one warning has existed.
        If Not brdToolTip Is Nothing Then Call ResetToolTipError(GrTextboxText, lstBrdToolTips)

        Dim currentLen As Integer = txtBox.Text.Length
        ' The limit is exclusive: with _maxLen at 10, ten characters pass and eleven set the flag.
        Dim zeichenlaengeExceeded As Boolean = UC_CheckZeichenlaenge AndAlso currentLen > _maxLen
        Dim sonderzeichenFound As Boolean = UC_CheckSonderzeichen AndAlso FindSonderzeichen(txtBox)

        ' Either failure colours the background and the focus border red, and one combined message
        ' is built.
        If sonderzeichenFound OrElse zeichenlaengeExceeded Then
            txtBox.Background = clsThememanager.Default_Red_Light1
            txtBox.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)

            ' Fehlermeldung zusammenstellen
            Dim sb As New StringBuilder
            If sonderzeichenFound Then sb.AppendLine("Keine Sonderzeichen erlaubt!")

            If zeichenlaengeExceeded Then
                ' Each part ends with a line break, for example "Zeichenlänge überschritten! (12 /
                ' 10)". The TrimEnd below removes the final break so the label has no empty
                ' trailing line.
                sb.AppendFormat("Zeichenlänge überschritten! ({0} / {1})", currentLen, _maxLen).AppendLine()
            End If

            If sb.Length > 0 Then
                CreateWarningLabel(sb.ToString.TrimEnd)
            End If
        Else
            ' On valid text, the background returns to UC_Background and the focus border to the
            ' theme blue.
            txtBox.Background = UC_Background
            txtBox.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
        End If

        ' Zeichenlänge-Anzeige aktualisieren
        If UC_ShowZeichenlaenge = Visibility.Visible Then
            ' Shows "current/limit", for example "7/255". When the property is set, _maxLen is
            ' taken from this format.
            lblZeichenlaenge.Content = $"{currentLen}/{_maxLen}"
        End If

        ' Tooltip neu setzen (nur wenn sich der Text geändert hat)
        If UC_ShowToolTip Then
            ' Nur aktualisieren, wenn der Text sich geändert hat
            If Not Object.Equals(txtBox.ToolTip, txtBox.Text) Then
                ' The tooltip mirrors the full text, and the comparison avoids reassigning an
                ' identical value on every keystroke.
                txtBox.ToolTip = txtBox.Text
            End If
        Else
            ' Tooltip nur entfernen, wenn er vorhanden ist
            If Not txtBox.ToolTip Is Nothing Then
                txtBox.ClearValue(FrameworkElement.ToolTipProperty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On focus loss, only one message is shown because the special-character check is evaluated
    ''' first. Each helper applies its own Check flag, and the focus border brush is left unchanged.
    ''' </summary>
    Private Sub TextBox_LostKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs)
        Dim txtBox = TryCast(sender, TextBox)
        If txtBox Is Nothing Then Exit Sub

        If FindSonderzeichen(txtBox) Then
            txtBox.Background = clsThememanager.Default_Red_Light1
            CreateWarningLabel("Keine Sonderzeichen erlaubt!")
        ElseIf CheckZeichenlaenge(txtBox) Then
            txtBox.Background = clsThememanager.Default_Red_Light1
            CreateWarningLabel("Zeichenlänge überschritten! (" & txtBox.Text.Length & " / " & _maxLen & ")")
        End If
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' While lstBrdToolTips holds any border, the warning colours stay and nothing below runs.
        If Me.lstBrdToolTips.Count > 0 Then Exit Sub

        ' sender is an Object, so Background is set late-bound on whatever element raised the
        ' event.
        sender.background = UC_Background

        ' Standardfarbe wiederherstellen
        sender.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        If Not IsNothing(brdToolTip) Then
            Call ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, ByVal e As RoutedEventArgs)
        ' FindResource throws if "Textblock_GotFocus" is not found. SelectAll runs only when the
        ' keyboard focus (Keyboard.FocusedElement through the Imports) is TeBo itself.
        sender.background = FindResource("Textblock_GotFocus")
        If FocusedElement Is TeBo Then TeBo.SelectAll()
    End Sub

    ''' <summary>
    ''' The order of steps matters here. The new border is built first, then ResetToolTipError runs
    ''' before that border has been added to the grid or the list, then the border is added to both
    ''' and the timer restarts.
    ''' </summary>
    Private Sub CreateWarningLabel(ByVal Warningtext As String)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel(Warningtext)
        If Not IsNothing(brdToolTip) Then
            Call ResetToolTipError(GrTextboxText, lstBrdToolTips)
        End If
        GrTextboxText.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            .Interval = TimeSpan.FromSeconds(1.5)
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Returns True at the first forbidden character. A non-TextBox argument, empty text or a
    ''' disabled check gives False.
    ''' </summary>
    Private Function FindSonderzeichen(ByVal ctl As Object) As Boolean
        If Not UC_CheckSonderzeichen Then Return False
        Dim txtBox = TryCast(ctl, TextBox)
        If txtBox Is Nothing OrElse String.IsNullOrEmpty(txtBox.Text) Then Return False
        Dim Text = txtBox.Text
        For Each ch In Text
            If VerboteneZeichen.Contains(ch) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same exclusive limit as TextBox_TextChanged, so text exactly _maxLen long passes.
    ''' </summary>
    Private Function CheckZeichenlaenge(ByVal ctl As Object) As Boolean
        If Not UC_CheckZeichenlaenge Then Return False
        Dim txtBox = TryCast(ctl, TextBox)
        If txtBox Is Nothing Then Return False
        Return txtBox.Text.Length > _maxLen
    End Function

    ''' <summary>
    ''' Runs once per warning because it stops the timer first. It fades every border in
    ''' lstBrdToolTips to opacity 0 over 0.2 seconds, but the borders stay in both the grid and the
    ''' list.
    ''' </summary>
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1 Step 1
                Dim brdTooltipReduceOpacity As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                With lstBrdToolTips(i)
                    .BeginAnimation(OpacityProperty, brdTooltipReduceOpacity)
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' The border comes from CreateToolTipErrorBorder and fades in to full opacity over 0.2
    ''' seconds, mirroring the fade-out in TimerToolTip_Tick.
    ''' </summary>
    Private Function CreateNewToolTipBorder() As Border
        Dim brd As Border = CreateToolTipErrorBorder()
        Dim brdTooltipIncreaseOpacity As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(OpacityProperty, brdTooltipIncreaseOpacity)
        Return brd
    End Function

    Private Function CreateNewToolTipLabel(ByVal Text As String) As Controls.Label
        'Erstellt neues Label als Fehlermeldung für das Tooltip
        Dim lbl As New Controls.Label() With {
            .Content = Text,
            .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = Windows.HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)}
        ' White-smoke text at font size 10, centred, with 5 units of side padding, so the message
        ' fits inside the warning border.
        Return lbl
    End Function

    ''' <summary>
    ''' Only when UC_OpenMemoDoubleClick is set, the clicked TextBox is stored in objMemo before
    ''' SwitchLockScreen is called with strActModul and the memo page URI.
    ''' </summary>
    Private Sub TextBox_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If UC_OpenMemoDoubleClick Then
            objMemo = sender
            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Memo.xaml", True)
        End If
    End Sub


    Public Property UC_ImageSource As String
        Get
            Return UC_ImageSource_Value
        End Get
        Set(value As String)
            If Not value = UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                Call NotifyPropertyChanged("UC_ImageSource")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter always sets TeBo's left padding, to 25 when the value is Visible and 5 otherwise,
    ''' even when the value is unchanged; only the notification is skipped when nothing changed.
    ''' </summary>
    Public Property UC_IsImageVisibility As Visibility
        Get
            Return UC_IsImageVisibility_Value
        End Get
        Set(value As Visibility)
            If value = Visibility.Visible Then
                TeBo.Padding = New Thickness(25, 0, 0, 0)
            Else
                TeBo.Padding = New Thickness(5, 0, 0, 0)
            End If
            If Not value = UC_IsImageVisibility_Value Then
                UC_IsImageVisibility_Value = value
                Call NotifyPropertyChanged("UC_IsImageVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Image height defaults to 14 and, like the other plain properties, notifies only on a real
    ''' change.
    ''' </summary>
    Public Property UC_ImageHeight As Double
        Get
            Return UC_ImageHeight_Value
        End Get
        Set(value As Double)
            If Not value = UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                Call NotifyPropertyChanged("UC_ImageHeight")
            End If
        End Set
    End Property

End Class
