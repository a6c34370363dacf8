' Wraps a WPF ComboBox (TeBo) in a user control whose bindings point at the control itself,
' exposing change-notifying UC_ properties for colour, popup width, editability and validation.
' Key and focus handlers check the typed text in two ways: for characters outside a small allowed
' set, and on focus loss for text that matches no list item. Either failure tints the box red and
' adds a hint border to GrCombobox, which is recorded in lstBrdToolTips. A shared two-second
' DispatcherTimer fades these hints out. Filtering, selection and popup behaviour are passed on to
' the external CBO_ helpers, which receive the sender.
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Text.RegularExpressions
Imports MahApps.Metro.Controls

Public Class UC_Combobox
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The most recently created hint; TimerToolTip_Tick only checks that it is not Nothing before
    ''' fading every border in lstBrdToolTips.
    ''' </summary>
    Dim brdToolTip As Border
    ''' <summary>
    ''' Replaced on each new hint; the previous timer is stopped first so only the latest one fires.
    ''' </summary>
    Dim TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' Hints currently added to GrCombobox; while it holds any entry, ComboBox_LostFocus exits
    ''' before validating.
    ''' </summary>
    Public ReadOnly lstBrdToolTips As New List(Of Border)
    ''' <summary>
    ''' Last TextBox that received keyboard focus (the editable combobox's text part), used to put
    ''' the caret at the end after text is restored.
    ''' </summary>
    Private strActFocusTextBox As TextBox



    Private UC_Text_Value As String = String.Empty
    Public Property UC_boolAbortLostFocus As Boolean = True
    Public Property UC_Watermark As String
    ''' <summary>
    ''' NaN leaves the popup width to WPF auto-sizing, and PositiveInfinity imposes no maximum until
    ''' a value is set.
    ''' </summary>
    Private UC_PopUpWidth_Value As Double = Double.NaN
    Private UC_PopUpMaxWidth_Value As Double = Double.PositiveInfinity
    Public Property UC_CheckChanges As Boolean = True
    Public Property UC_OnlyListValues_Value As Boolean = True
    Private Property UC_Background_Value As SolidColorBrush = clsThememanager.White
    Public Property UC_AllowAllValue As Boolean = False
    Private UC_ShowClearElement_Value As Boolean = False
    Private UC_IsEditable_Value As Boolean = True
    Private UC_GUIItemID_Value As Long

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Pointing DataContext at the control lets XAML bindings read the UC_ properties, which
        ' refresh through PropertyChanged.
        Me.DataContext = Me
        ' Fügen Sie nach dem Aufruf von InitializeComponent() ggf. zusätzliche Initialisierungen hinzu.
    End Sub

    ''' <summary>
    ''' Setters pass literal names, which must match the property names exactly or bound elements
    ''' will not update.
    ''' </summary>
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public ReadOnly Property TextBoxControl As ComboBox
        Get
            Return TeBo
        End Get
    End Property

    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            ' As in the other setters, the event is raised only on a real change, so equal
            ' assignments cause no binding refresh.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    Public Property UC_Background As SolidColorBrush

        Get
            Return UC_Background_Value
        End Get
        Set(value As SolidColorBrush)
            ' Compares by colour string, so a different brush of the same colour is ignored; a
            ' Nothing value is also ignored, and a new brush is built from the string rather than
            ' storing the one passed in.
            If Not IsNothing(value) AndAlso value.ToString <> UC_Background_Value.ToString Then
                UC_Background_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_Background")
            End If
        End Set
    End Property

    Public Property UC_ShowClearElement As Boolean
        Get
            Return UC_ShowClearElement_Value
        End Get
        Set(value As Boolean)
            If value <> UC_ShowClearElement_Value Then
                UC_ShowClearElement_Value = value
                NotifyPropertyChanged("UC_ShowClearElement")
            End If
        End Set
    End Property

    Public Property UC_IsEditable As Boolean
        Get
            Return UC_IsEditable_Value
        End Get
        Set(value As Boolean)
            If value <> UC_IsEditable_Value Then
                UC_IsEditable_Value = value
                NotifyPropertyChanged("UC_IsEditable")
            End If
        End Set
    End Property

    Public Property UC_OnlyListValues As Boolean
        Get
            Return UC_OnlyListValues_Value
        End Get
        Set(value As Boolean)
            If value <> UC_OnlyListValues_Value Then
                UC_OnlyListValues_Value = value
                NotifyPropertyChanged("UC_OnlyListValues")
            End If
        End Set
    End Property

#Region "PopUp"
    Public Property UC_PopUpWidth As Double
        Get
            Return UC_PopUpWidth_Value
        End Get
        Set(value As Double)
            ' NaN is unequal to every value, including itself, so assigning NaN again still raises
            ' the notification.
            If value <> UC_PopUpWidth_Value Then
                UC_PopUpWidth_Value = value
                NotifyPropertyChanged("UC_PopUpWidth")
            End If
        End Set
    End Property

    Public Property UC_PopUpMaxWidth As Double
        Get
            Return UC_PopUpMaxWidth_Value
        End Get
        Set(value As Double)
            If value <> UC_PopUpMaxWidth_Value Then
                UC_PopUpMaxWidth_Value = value
                NotifyPropertyChanged("UC_PopUpMaxWidth")
            End If
        End Set
    End Property
#End Region

    Private Sub ComboBox_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        CType(sender, ComboBox).Background = FindResource("Textblock_GotFocus")
        ' Matches by exact type name, so a TextBox subclass would not be remembered.
        If e.NewFocus.GetType.Name = "TextBox" Then strActFocusTextBox = e.NewFocus

        ' Helper focus logic runs only when an ItemsSource is bound.
        If Not IsNothing(sender.ItemsSource) Then cyneren.base.Controls.Combobox.CBO_GotFocus(sender)
    End Sub

    ''' <summary>
    ''' Runs on key release in the preview phase; if a disallowed character is found, the box turns
    ''' red and the helper is not called for that key.
    ''' </summary>
    Private Sub ComboBox_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If AbortWhenSpecialKeys(e) = False Then
            Dim con = sender

            If FindSonderzeichen(con) = True Then
                con.Background = clsThememanager.Default_Red_Light1
                con.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
                CreateSonderzeichenLabel()
                Exit Sub
            Else
                con.background = UC_Background_Value
            End If

            con.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
            Dim strOldValue As String = con.text
            cyneren.base.Controls.Combobox.CBO_PreviewKeyDown(sender, e)

            ' Der eingegebene Wert wird als einziger Eintrag angezeigt. Da dieser Eintrag garantiert unterstrichen wird, wird nacher die Auswahl so gesetzt, dass der Wert wieder angezeigt wird.
            If Len(strOldValue) > 0 And Len(con.text & "") = 0 Or Len(con.text & "") = 1 Then
                con.text = strOldValue
                If Not IsNothing(strActFocusTextBox) Then strActFocusTextBox.CaretIndex = strActFocusTextBox.Text.Length
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shift, Up/Down, Left/Right, LeftCtrl, System (Alt combinations) or a held Ctrl return True,
    ''' so navigation and shortcuts skip validation and filtering.
    ''' </summary>
    Private Function AbortWhenSpecialKeys(e As KeyEventArgs) As Boolean
        Dim result As Boolean = False
        If e.Key = Key.LeftShift Or e.Key = Key.RightShift Or e.Key = Key.Down Or e.Key = Key.Up Or e.Key = Key.LeftCtrl Or e.Key = Key.System Then result = True
        If e.Key = Key.Left Or e.Key = Key.Right Then result = True
        If Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl) Then result = True
        Return result
    End Function

    Private Sub ComboBox_KeyUp(sender As Object, e As KeyEventArgs)
        If AbortWhenSpecialKeys(e) = True Then Exit Sub
        If Not IsNothing(sender.ItemsSource) Then
            Dim CurText As String = sender.text
            cyneren.base.Controls.Combobox.CBO_KeyUp(sender, e)
        End If

    End Sub

    Private Sub ComboBox_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Clicks whose original source is a Button bypass CBO_PreviewMouseUp.
        If Not e.OriginalSource.GetType.Name = "Button" Then cyneren.base.Controls.Combobox.CBO_PreviewMouseUp(sender)
    End Sub

    Private Sub ComboBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' While hints are pending, the red error state is left as it is.
        If lstBrdToolTips.Count > 0 Then Exit Sub
        sender.Background = UC_Background_Value
        ' For example, when filtering has narrowed the list to one row and text is present, that
        ' row is selected.
        If sender.Items.Count = 1 AndAlso Len(sender.Text) > 0 Then sender.SelectedIndex = 0
        If UC_boolAbortLostFocus = True And UC_AllowAllValue = False Then
            ResetToolTipError(GrCombobox, Nothing)
            Dim mycb As ComboBox = sender

            ' SelectedIndex -1 with non-empty text means the text matches no item; the red hint
            ' appears only if UC_OnlyListValues is set and strActModul does not contain
            ' "Kataster-".
            If mycb.SelectedIndex = -1 And Len(mycb.Text & "") > 0 Then

                If InStr(strActModul, "Kataster-") = 0 Then
                    If UC_OnlyListValues = True Then
                        sender.Background = clsThememanager.Default_Red_Light1
                        CreateNotInListLabel()
                    End If

                End If

            ElseIf sender.Items.Count = 0 Then
            End If
        End If

        ' The ItemsSource is treated as a DataView, and clearing its RowFilter brings back the
        ' full list for the next use.
        If Not IsNothing(sender.ItemsSource) AndAlso Len(CType(sender.ItemsSource, DataView).RowFilter) > 0 Then CType(sender.ItemsSource, DataView).RowFilter = ""
    End Sub

    Private Sub ComboBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element losing focus, which may be the inner TextBox rather than the
        ' ComboBox.
        Dim con As Object = e.OldFocus
        ' Hints from an earlier focus loss are removed, so they no longer hold up LostFocus.
        ResetToolTipError(GrCombobox, lstBrdToolTips)
        ' FindSonderzeichen only checks ComboBox instances and returns False for other element
        ' types.
        If FindSonderzeichen(con) = True Then
            If con.GetType.Name = "TextBox" Then con.Focus()
            sender.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
        End If

        If UC_boolAbortLostFocus = True And UC_AllowAllValue = False Then
            ResetToolTipError(GrCombobox, lstBrdToolTips)
        End If
    End Sub


    ''' <summary>
    ''' Earlier hints are passed to ResetToolTipError before the new border is added and tracked.
    ''' </summary>
    Private Sub CreateNotInListLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel("Kein Listeneintrag!")
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrCombobox, lstBrdToolTips)
        GrCombobox.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        TimerToolTip = New DispatcherTimer
        With TimerToolTip
            ' TimeSpan(days, hours, minutes, seconds), so two seconds.
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        ' The handler is attached after Start; this works because the tick is dispatched later on
        ' the UI thread.
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrCombobox, lstBrdToolTips)
        GrCombobox.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)
        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        TimerToolTip = New DispatcherTimer
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
    End Sub

    ''' <summary>
    ''' Returns True when the text contains a non-word, non-space character that is not one of the
    ''' split tokens; a PopupRoot, other types or an exception (e.g. Nothing text) give False.
    ''' </summary>
    Private Function FindSonderzeichen(ctl As Object) As Boolean
        FindSonderzeichen = False
        If ctl.GetType.Name = "PopupRoot" Then Exit Function
        ' Splitting on "|" yields single-character tokens plus ">=" as one token, so a lone ">" or
        ' "=" counts as disallowed, e.g. "x>1" is flagged.
        Dim strToSplit As String = ",|.|?|!|-| |²|³|\|/|(|)|<|>=|+"
        Dim strEncoding As String = "|"
        Dim strSplitType() As String = Split(strToSplit, strEncoding)
        If ctl.GetType.Name = "ComboBox" Then

            Try
                ' Every non-word character is checked, since \w strips letters, digits and
                ' underscores. For example, "A#-B" leaves "#-", and "#" is flagged.
                For Each chLetter As Char In Regex.Replace(ctl.text, "\w", "")
                    ' Trim turns whitespace characters into "", so spaces are never flagged.
                    Dim strLetter As String = Trim(chLetter)
                    If Len(strLetter) > 0 Then
                        If Not strSplitType.Contains(strLetter) Then
                            Return True
                        End If
                    End If
                Next
            Catch
            End Try
        End If
    End Function

    ''' <summary>
    ''' Fades every tracked hint to zero opacity over 0.2 s; the borders stay in the grid and in
    ''' lstBrdToolTips until ResetToolTipError is called with the list.
    ''' </summary>
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For intCount As Integer = 0 To lstBrdToolTips.Count - 1
                Dim brdToolTip As Border = lstBrdToolTips.Item(intCount)
                Dim DoubleAnimation As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                brdToolTip.BeginAnimation(OpacityProperty, DoubleAnimation)
            Next
        End If
    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim brd As Border = CreateToolTipErrorBorder()

        ' Each hint fades in to full opacity over 0.2 s as soon as it is created.
        Dim DoubleAnimation As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(OpacityProperty, DoubleAnimation)
        Return brd
    End Function


    ''' <summary>
    ''' The default text serves the special-character hint; CreateNotInListLabel passes its own
    ''' text.
    ''' </summary>
    Private Function CreateNewToolTipLabel(Optional strTitle As String = "keine Sonderzeichen erlaubt!") As Label
        Return New Label With {
            .Content = strTitle,
           .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)
        }
    End Function
End Class
