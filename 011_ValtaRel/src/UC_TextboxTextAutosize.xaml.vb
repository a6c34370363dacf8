Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports ValtaRel.clsThememanager
Imports MahApps.Metro.Controls.ControlsHelper

Public Class UC_TextboxTextAutosize
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    ' Implementierung von INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Texteigenschaft der Textbox
    Private UC_Text_Value As String = String.Empty

    ' Speichert das letzte angezeigte Error Label
    Private brdToolTip As Border
    Private TimerToolTip As DispatcherTimer

    ' Speichert die letzten Error Labels
    Public lstBrdToolTips As New List(Of Border)

    ' Diese Eigenschaft für die Watermark speichern wir hier ab
    Public Property UC_Watermark As String

    ' Bestimmt, ob bei einer TextChanged-Aktion Fehler geprüft werden sollen
    Public Property UC_CheckChanges As Boolean = True

    ' Bestimmt, ob auf verbotene Sonderzeichen geprüft werden soll
    Public Property UC_CheckSonderzeichen As Boolean = True

    ' Bestimmt, ob die aktuelle Zeichenlänge (x/xxxx) angezeigt werden soll
    Private UC_ShowZeichenlaenge_Value As Visibility = Visibility.Collapsed

    ' Bestimmt, wie viele Zeichen eingegeben werden dürfen
    Private UC_IntZeichenlaenge_Value As String = "0/5000"
    Private _maxLen As Integer = 5000

    ' Bestimmt, ob die Zeichenlänge überprüft werden soll
    Public Property UC_CheckZeichenlaenge As Boolean = False

    ' Bestimmt, ob das Memo mit Doppelklick geöffnet werden soll
    Public Property UC_OpenMemoDoubleClick As Boolean = False

    ' Enthält alle verbotenen Zeichen
    Private Shared VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}

    Public Sub New()
        InitializeComponent()
        ' The control is its own DataContext, so bindings without an explicit source use its
        ' properties.
        DataContext = Me
    End Sub

    ' Methode zum Benachrichtigen über eine Eigenschaftsänderung
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    ' Die Eigenschaft UC_GUIItemID, die mit Benachrichtigung versehen wird
    Private UC_GUIItemID_Value As Int64

    Public Property UC_GUIItemID As Int64
        Get
            Return UC_GUIItemID_Value
        End Get
        Set
            ' PropertyChanged is only raised on a real change.
            If Value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = Value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    ' Funktion um diverses am Name zu ändern
    Public ReadOnly Property TextBoxControl As TextBox
        Get
            Return TeBo
        End Get
    End Property

    Public Property UC_Background As System.Windows.Media.Brush
        Get
            Return GetValue(UC_BackgroundProperty)
        End Get
        Set(ByVal Value As System.Windows.Media.Brush)
            SetValue(UC_BackgroundProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' The default background is white. AffectsRender redraws the control when the value changes.
    ''' </summary>
    Public Shared ReadOnly UC_BackgroundProperty As DependencyProperty = DependencyProperty.Register("UC_Background", GetType(System.Windows.Media.Brush), GetType(UC_TextboxTextAutosize), New FrameworkPropertyMetadata(System.Windows.Media.Brushes.White, FrameworkPropertyMetadataOptions.AffectsRender))


    ' Eigenschaft zur Festlegung der Zeichenlänge im Format x/xxxx
    Public Property UC_IntZeichenlaenge As String
        Get
            Return UC_IntZeichenlaenge_Value
        End Get
        Set(ByVal value As String)
            ' A value without "/" is treated as the limit alone. For example, "300" becomes
            ' "0/300", so the maximum is 300. Only the part after the first "/" sets the maximum.
            Dim cleaned = If(value.Contains("/"), value, "0/" & value)
            If cleaned <> UC_IntZeichenlaenge_Value Then

                UC_IntZeichenlaenge_Value = cleaned
                Dim parts = cleaned.Split("/"c)
                Dim maxLen As Integer

                ' If the part after "/" is not a whole number (for example "0/abc"), the maximum
                ' falls back to 5000, but the text is still stored as given.
                If parts.Length > 1 AndAlso Integer.TryParse(parts(1), maxLen) Then
                    _maxLen = maxLen
                Else
                    _maxLen = 5000
                End If
                NotifyPropertyChanged("UC_IntZeichenlaenge")
            End If
        End Set
    End Property

    ' Eigenschaft zur Festlegung, ob die Zeichenlänge angezeigt werden soll
    Public Property UC_ShowZeichenlaenge As Visibility
        Get
            Return UC_ShowZeichenlaenge_Value
        End Get
        Set(ByVal Value As Visibility)
            If Value <> UC_ShowZeichenlaenge_Value Then
                UC_ShowZeichenlaenge_Value = Value
                NotifyPropertyChanged("UC_ShowZeichenlaenge")
            End If
        End Set
    End Property


    ' Wird benötigt damit beim überschreiben des Textes der Error Handler abgebrochen wird | Siehe: TextBox_LostFocus
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Warnings from earlier edits are cleared first, so only warnings for the current text are
        ' shown.
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxTextAutosize, lstBrdToolTips)
        End If

        ' sender is handled late-bound as an Object; the members used here are those of the
        ' TextBox that raised the event.
        With sender
            If FindSonderzeichen(sender) Then
                .Background = Default_Red_Light1
                .SetValue(FocusBorderBrushProperty, Default_Red)
                CreateWarningLabel("Keine Sonderzeichen erlaubt!", sender)
            Else
                .background = UC_Background
                .SetValue(FocusBorderBrushProperty, Default_Blue)
            End If
        End With

        ' Überprüfung der Zeichenlänge und Anzeige der aktuellen Zeichenlänge
        With TryCast(sender, TextBox)
            If TypeOf sender Is TextBox Then
                Dim len As Integer = CType(.Text.Length, Integer)
                ' This runs after the special character check, so both warnings can appear for the
                ' same edit. Here the length colouring is applied last.
                If CheckZeichenlaenge(sender) Then
                    .Background = Default_Red_Light1
                    .SetValue(FocusBorderBrushProperty, Default_Red)
                    CreateWarningLabel("Zeichenlänge überschritten! (" & len & " / " & _maxLen & ")", sender)
                End If

                ' The counter is only updated while it is visible.
                If UC_ShowZeichenlaenge_Value = Visibility.Visible Then
                    lblZeichenlaenge.Content = len & "/" & _maxLen
                End If
            End If
        End With
    End Sub

    ' Funktion speziell für das ändern des Backgrounds beim Got- und Lost-Focus
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        With sender
            .background = FindResource("Textblock_GotFocus")

            ' SelectAll für Maus und ohne Selection via Tastatur, bei akzeptieren der gewählten Funktion ("rechteck") | Siehe: UC_ListBoxItemContextDragDrop
            If Keyboard.FocusedElement Is TeBo Then
                TeBo.SelectAll()
            End If
        End With
    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Background and border colour are only reset when no warning border is listed, so red
        ' marking stays while warnings exist.
        If lstBrdToolTips.Count <= 0 Then
            With sender
                .background = UC_Background
                .SetValue(FocusBorderBrushProperty, Default_Blue)
            End With

            ' Wird beim Lost-Focus immer ausgeführt um diverse Error Handler zu entfernen
            If Not IsNothing(brdToolTip) Then
                ResetToolTipError(GrTextboxTextAutosize, lstBrdToolTips)
            End If
        End If
    End Sub


    ' Wird beim Verlassen der Textbox ausgelöst (Änderung erst beim Klick außerhalb)
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        Dim textBox As TextBox = TryCast(sender, TextBox)

        ' Überprüfung ob Sonderzeichen existieren und Ausgabe in einem Label
        If Not IsNothing(textBox) Then
            ' On leaving, the length warning only appears when no special characters were found,
            ' and only one warning is shown.
            If FindSonderzeichen(textBox) Then
                textBox.Background = Default_Red_Light1
                CreateWarningLabel("Keine Sonderzeichen erlaubt!", textBox)
            ElseIf CheckZeichenlaenge(textBox) Then
                textBox.Background = Default_Red_Light1
                CreateWarningLabel("Zeichenlänge überschritten! (" & textBox.Text.Length & " / " & _maxLen & ")", textBox)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each call adds a new warning border to the grid and the list, then starts the timer again.
    ''' The fade-out therefore begins 2 seconds after the last warning.
    ''' </summary>
    Private Sub CreateWarningLabel(Warningtext As String, ctl As Object)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel(Warningtext)

        If Not IsNothing(brdToolTip) Then
            GrTextboxTextAutosize.Children.Remove(brdToolTip)
        End If

        GrTextboxTextAutosize.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If

        ' The timer is created once and its Tick handler attached once. Later calls only restart
        ' it, so Tick never has more than one handler.
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer()
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If

        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    ' Geht durch den aktuellen Textinhalt und schaut nach verbotenen Sonderzeichen
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        ' A disabled check counts as no error.
        If Not UC_CheckSonderzeichen Then Return False

        Dim textBox As TextBox = TryCast(ctl, TextBox)

        ' Empty text never counts as an error.
        If textBox Is Nothing OrElse String.IsNullOrEmpty(textBox.Text) Then Return False

        ' Only the characters in VerboteneZeichen are rejected; all other characters pass.
        For Each c As Char In textBox.Text
            If VerboteneZeichen.Contains(c) Then
                Return True
            End If
        Next

        Return False
    End Function

    ' Geht durch den aktuellen Textinhalt und schaut nach, ob die Zeichenlänge überschritten wurde
    Private Function CheckZeichenlaenge(ctl As Object) As Boolean
        If Not UC_CheckZeichenlaenge Then Return False

        Dim textBox As TextBox = TryCast(ctl, TextBox)
        If textBox Is Nothing Then Return False

        ' Exactly reaching the limit is allowed. With a maximum of 5000, 5000 characters pass and
        ' 5001 trigger the warning.
        Return textBox.Text.Length > _maxLen
    End Function

    ''' <summary>
    ''' All listed warning borders fade to opacity 0 within 0.2 seconds. They stay in the grid and
    ''' in the list; this method does not remove them.
    ''' </summary>
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()

        ' Durchläuft alle Fehlertooltips und blendet diese aus
        If Not IsNothing(brdToolTip) Then
            For i = 0 To lstBrdToolTips.Count - 1
                Dim DoubleAnimation As New DoubleAnimation(0.0, Duration:=TimeSpan.FromSeconds(0.2))
                lstBrdToolTips.Item(i).BeginAnimation(OpacityProperty, DoubleAnimation)
            Next
        End If
    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim brd As Border = CreateToolTipErrorBorder()
        ' The fade-in runs from the current opacity to 1.0 over 0.2 seconds.
        Dim DoubleAnimation As New DoubleAnimation(1.0, Duration:=TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(OpacityProperty, DoubleAnimation)

        Return brd
    End Function

    Private Function CreateNewToolTipLabel(Text As String) As Label
        Return New Label With {.Content = Text,
                               .Foreground = Default_WhiteSmoke,
                               .HorizontalContentAlignment = HorizontalAlignment.Center,
                               .FontSize = 10,
                               .Padding = New Thickness(5, 0, 5, 0)}
    End Function

    Private Sub TextBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If UC_OpenMemoDoubleClick Then
            ' objMemo gets the TextBox before the memo page is opened.
            objMemo = sender
            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Memo.xaml", True)
        End If
    End Sub

End Class
