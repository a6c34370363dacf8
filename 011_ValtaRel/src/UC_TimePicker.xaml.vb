' Wraps a MahApps TimePicker in a user control that checks typed time text and shows a short-lived
' error tooltip. Key and focus handlers pass the control's text to FindZeichen. When the text
' fails, they color the control red and call CreateSonderzeichenLabel, which adds a bordered label
' to GrTimePicker and records it in lstBrdToolTips. It then starts a two-second DispatcherTimer
' whose tick fades out every recorded border. Losing focus restores the colors and passes the grid
' and list to ResetToolTipError.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Partial Public Class UC_TimePicker
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Private brdToolTip As Border
    Private TimerToolTip As DispatcherTimer
    Public lstBrdToolTips As New List(Of Border)

    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    Public Property UC_AllowDifferentYear As Boolean = True
    Public Property UC_AllowMaxDaysFuture As Double = 0


    Public Sub New()
        InitializeComponent()

        ' Binding the control to itself lets XAML bindings reach properties such as
        ' UC_ShowClearElement, whose changes raise PropertyChanged.
        DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private Sub TimePicker_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' Double-click fills in the current time. Because sender is untyped, SelectedDateTime is
        ' resolved at run time and receives the short time string.
        sender.SelectedDateTime = TimeOfDay.ToShortTimeString()

    End Sub

    ''' <summary>
    ''' Exposes the inner TimePicker TeBo so callers can read or set its value directly.
    ''' </summary>
    Public ReadOnly Property TextBoxControl As MahApps.Metro.Controls.TimePicker
        Get
            Return TeBo
        End Get

    End Property

    Private Sub TimePicker_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim datepicker = sender

        ' Restores the same White/Default_Blue pair the key handler uses for valid input.
        datepicker.background = White
        datepicker.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

        'in VB keine triggers möglich
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTimePicker, lstBrdToolTips)
        End If

    End Sub
    Private Sub TimePicker_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        Dim timepicker = sender

        ' PreviewKeyDown fires before the key's character reaches the text, so the check sees the
        ' text as it was before this key.
        If FindZeichen(timepicker) = True Then

            timepicker.Background = Default_Red_Light1
            timepicker.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
            CreateSonderzeichenLabel()

        Else
            timepicker.background = White
            timepicker.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)

        End If

    End Sub

    Private Sub TimePicker_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)

    End Sub

    Private Sub TimePicker_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)

    End Sub

    Public Property UC_ShowClearElement() As Boolean
        Get
            Return UC_ShowClearElement_Value
        End Get

        Set(ByVal value As Boolean)
            ' Only real changes notify bindings.
            If value <> UC_ShowClearElement_Value Then
                UC_ShowClearElement_Value = value
                NotifyPropertyChanged("UC_ShowClearElement")

            End If
        End Set
    End Property
    Private UC_ShowClearElement_Value As Boolean = False
    Private Sub TimePicker_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)

        ' Prefers the inner DatePickerTextBox that just lost focus. Otherwise it falls back to the
        ' sender, and the reshaping below runs only for that text box type.
        Dim obj As Object = e.OldFocus
        If obj.GetType.Name <> "DatePickerTextBox" Then
            obj = sender
        End If

        If obj.GetType.Name = "DatePickerTextBox" Then

            ' Appending Nothing turns missing text into an empty string. Example: "0930" is four
            ' numeric characters and becomes "09:30", while "9:30" is not numeric and stays as it
            ' is.
            If Len(obj.text & Nothing) = 4 Then
                If IsNumeric(obj.text) Then
                    'Uhrzeit ohne : erzeugen und von 0100 -> 01:00 umsetzen
                    obj.text = Left(obj.text, 2) & ":" & Right(obj.text, 2)

                End If
            End If
        End If

        ' If the text is still invalid after reshaping, focus is pulled back and the error shown.
        If FindZeichen(obj) = True Then

            Try
                obj.Focus()

                obj.background = Default_Red_Light1
                CreateSonderzeichenLabel()

            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub CreateSonderzeichenLabel()

        ' Builds a border that fades in, puts the label inside it and clears earlier tooltips,
        ' then adds the new border to the grid and the list.
        brdToolTip = CreateNewToolTipBorder()

        brdToolTip.Child = CreateNewToolTipLabel()
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTimePicker, lstBrdToolTips)
        End If
        GrTimePicker.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If IsNothing(TimerToolTip) = False Then
            TimerToolTip.Stop()
        End If

        ' Each error replaces the timer, so the two-second countdown restarts from the latest
        ' error.
        TimerToolTip = New DispatcherTimer

        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With

        AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick

    End Sub

    Private Function FindZeichen(ctl As Object) As Boolean

        ' Empty text counts as valid. Non-empty text fails if it is not a date, is longer than
        ' five characters, or has no colon. Example: "1230" fails for the missing colon, "08:155"
        ' fails for its length, and "08:15" passes. Errors from late-bound access leave the result
        ' False.
        FindZeichen = False

        Try

            If Len(ctl.text & Nothing) > 0 Then

                If IsDate(ctl.text) = False Then
                    FindZeichen = True

                End If

                If Len(ctl.text & Nothing) > 5 Then
                    FindZeichen = True

                End If

                If InStr(ctl.text, ":") = 0 Then
                    FindZeichen = True

                End If

            End If

        Catch

        End Try

    End Function

    Private Sub TimerToolTip_Tick()

        ' Stopping the timer makes the fade run once per error.
        TimerToolTip.Stop()

        'hier wird das Tool langsam weggeblendet
        If IsNothing(brdToolTip) = False Then
            ' Fades each recorded border to opacity 0 over 0.2 seconds; nothing is removed from
            ' the grid or the list here.
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                lstBrdToolTips(i).BeginAnimation(Border.OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.2)))



            Next

        End If


    End Sub

    Private Function CreateNewToolTipBorder() As Border

        Dim brdTooTip = CreateToolTipErrorBorder()
        ' Matches the tick's 0.2-second fade, animating from the current opacity up to 1.
        brdTooTip.BeginAnimation(Border.OpacityProperty, New DoubleAnimation(1, TimeSpan.FromSeconds(0.2)))

        Return brdTooTip

    End Function

    Private Function CreateNewToolTipLabel() As Label
        Dim lblToolTip_Sonderzeichen As New Label
        With lblToolTip_Sonderzeichen

            ' German message meaning "wrong time format!".
            .Content = "falsches Zeitformat!"
            .Foreground = Default_WhiteSmoke
            .HorizontalContentAlignment = HorizontalAlignment.Center
            .FontSize = 10
            .Padding = New Thickness(5, 0, 5, 0)

        End With

        Return lblToolTip_Sonderzeichen

    End Function



End Class
