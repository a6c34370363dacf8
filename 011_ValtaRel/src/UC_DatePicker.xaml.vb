' A WPF date-picker control that checks what the user types and shows short-lived red error labels
' inside GrDatePicker. Key and focus handlers test the text with FindZeichen and tint the box red
' or restore it. CreateSonderzeichenLabel and the validation-error handler add a fading border,
' which is kept in brdToolTip and lstBrdToolTips. One shared DispatcherTimer fades every tracked
' border out two seconds after the latest error. When the control loses keyboard focus, the year
' is checked against lngActYear according to the UC_ flags, and a message may be awaited.
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Public Class UC_DatePicker
    Inherits clsGUIItem
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised through NotifyPropertyChanged; in this code only the UC_GUIItemID setter raises it.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#Region "Zugriffseigenschaften von außen"
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    Public Property UC_AllowDifferentYear As Boolean = True
    Public Property UC_AllowDateInFuture As Boolean = True
    Public Property UC_ShowMessageWhenFuture As Boolean = False
    Public Property UC_AllowMaxDaysFuture As Double = 0
#End Region

#Region "Eigenschaften Instanz Allgemein"
    ''' <summary>
    ''' Holds the most recently created error border. Handlers treat a non-Nothing value as "a
    ''' tooltip has been shown at least once", because nothing here sets it back to Nothing.
    ''' </summary>
    Private brdToolTip As Border
    ''' <summary>
    ''' Created on the first error, so the Tick handler is attached once. Every later error stops
    ''' and restarts it.
    ''' </summary>
    Private TimerToolTip As Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Collects every error border added to the grid. The timer fades all of them, and LostFocus
    ''' restores normal colours only while the list is empty.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

#End Region

#Region "Sonstige Funktionen"

    Public Sub New()
        InitializeComponent()
        ' Makes XAML bindings inside the control resolve against this instance's own properties.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

#End Region

#Region "UserControl Datepicker"

    Private UC_GUIItemID_Value As Long

    Public Property UC_GUIItemID() As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            ' Notifies only on a real change: assigning 5 twice raises PropertyChanged once.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears an existing error once the text parses as a date with a four-digit year. For example,
    ''' "01.01.0999" gives year 999, length 3, so the error stays. Parse exceptions are swallowed
    ''' and leave the state unchanged.
    ''' </summary>
    Private Sub DatePicker_KeyUp(sender As Object, e As Input.KeyEventArgs)

        Try
            If IsDate(DatePicker.Text) Then
                If Date.Parse(DatePicker.Text).Year.ToString.Length = 4 Then
                    If Not IsNothing(brdToolTip) Then
                        ResetToolTipError(GrDatePicker, lstBrdToolTips)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub DatePicker_DateValidationError(sender As Object, e As DatePickerDateValidationErrorEventArgs)

        ' Non-numeric text is cleared and reported. Purely numeric text is instead replaced by
        ' whatever GetDate returns for the sender.
        If Not IsNumeric(sender.text) Then
            sender.text = ""

            brdToolTip = CreateNewToolTipBorder()
            Dim lblToolTip As Label = CreateNewToolTipLabel("falsches Datumsformat!")
            brdToolTip.Child = lblToolTip

            ' Existing tooltips are reset before the new border joins the grid and the list.
            If Not IsNothing(brdToolTip) Then
                ResetToolTipError(GrDatePicker, lstBrdToolTips)
            End If
            GrDatePicker.Children.Add(brdToolTip)
            lstBrdToolTips.Add(brdToolTip)

            ' Stopping and restarting the timer makes the two-second countdown start again from
            ' the newest error.
            If Not IsNothing(TimerToolTip) Then
                TimerToolTip.Stop()
            End If
            If IsNothing(TimerToolTip) Then
                TimerToolTip = New Windows.Threading.DispatcherTimer
                AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
            Else
                TimerToolTip.Stop()
            End If
            With TimerToolTip
                .Interval = New TimeSpan(0, 0, 0, 2)
                .Start()
            End With

        Else
            sender.text = cyneren.base.Controls.DatePicker.GetDate(sender)
            If Not IsNothing(brdToolTip) Then
                ResetToolTipError(GrDatePicker, lstBrdToolTips)
            End If

        End If

    End Sub

    Private Sub DatePicker_PreviewMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' Double-clicking the text fills in today only while the calendar drop-down is closed, so
        ' clicks inside the calendar are not overridden.
        If Not DatePicker.IsDropDownOpen Then
            DatePicker.SelectedDate = Date.Today
        End If
    End Sub

    Private Sub DatePicker_GotFocus(sender As Object, e As RoutedEventArgs)
        ' An empty picker gets Now, including the time of day, and the calendar scrolls to it. An
        ' existing value is left alone.
        If Not DatePicker.SelectedDate.HasValue Then
            DatePicker.SelectedDate = Now
            DatePicker.DisplayDate = DatePicker.SelectedDate
        End If
    End Sub

    Private Sub DatePicker_LostFocus(sender As Object, e As RoutedEventArgs)
        If lstBrdToolTips.Count <= 0 Then
            sender.background = clsThememanager.White
            sender.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
            If Not IsNothing(brdToolTip) Then
                ResetToolTipError(GrDatePicker, lstBrdToolTips)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Preview runs before the key is applied, so FindZeichen sees the text as it was before this
    ''' keystroke.
    ''' </summary>
    Private Sub DatePicker_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        Dim ctl As Object
        Dim blnSonderz As Boolean = False

        ctl = sender
        blnSonderz = FindZeichen(ctl)

        If blnSonderz = True Then
            ctl.Background = clsThememanager.Default_Red_Light1
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)

            CreateSonderzeichenLabel()
        Else
            ctl.background = clsThememanager.White
            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        End If
    End Sub

    ''' <summary>
    ''' Same display sequence as the validation-error path, with a caller-supplied message. The
    ''' default is the format warning.
    ''' </summary>
    Private Sub CreateSonderzeichenLabel(Optional WarningText As String = "falsches Datumsformat!")
        brdToolTip = CreateNewToolTipBorder()
        Dim lblToolTip As Label = CreateNewToolTipLabel(WarningText)
        brdToolTip.Child = lblToolTip

        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrDatePicker, lstBrdToolTips)
        End If
        GrDatePicker.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)
        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New Windows.Threading.DispatcherTimer
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()

        End With

    End Sub

    ''' <summary>
    ''' Returns True for non-empty text that is not numeric and is not exactly "-". Examples: "" →
    ''' False, "-" → False, "12a" → True. Appending Nothing turns a Nothing text into "", and any
    ''' exception yields False.
    ''' </summary>
    Private Function FindZeichen(ctl As Object) As Boolean

        Dim blnSonderz As Boolean = False

        'bei Datumsformaten nicht die Bindestriche ansteuern!!!
        Try
            If Len(ctl.text & Nothing) > 0 Then
                If Not IsNumeric(ctl.text) Then
                    If Not (ctl.text = "-" And (Len(ctl.text & Nothing) = 1)) Then
                        blnSonderz = True
                    End If
                End If
            End If
        Catch
        End Try

        Return blnSonderz

    End Function

    Private Sub TimerToolTip_Tick()
        ' Stopping first makes each start fire only once. Borders fade to opacity 0 over 0.2 s but
        ' stay in the grid and the list.
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For intToolTips = 0 To lstBrdToolTips.Count - 1
                Dim objBrdToolTip As Border = lstBrdToolTips(intToolTips)
                Dim ToolTipDoubleAnimation As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                objBrdToolTip.BeginAnimation(OpacityProperty, ToolTipDoubleAnimation)
            Next
        End If
    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim newBrdToolTip As Border = CreateToolTipErrorBorder()
        Dim ToolTipDoubleAnimation As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        ' Each new border fades in to full opacity over 0.2 s.
        newBrdToolTip.BeginAnimation(OpacityProperty, ToolTipDoubleAnimation)

        CreateNewToolTipBorder = newBrdToolTip
    End Function

    Private Function CreateNewToolTipLabel(WarningText) As Label
        Dim SonderzeichenLabel As New Label With {.Content = WarningText,
                .Foreground = clsThememanager.Default_WhiteSmoke,
                .HorizontalContentAlignment = HorizontalAlignment.Center,
                .FontSize = 10,
                .Padding = New System.Windows.Thickness(5, 0, 5, 0)
                }

        Return SonderzeichenLabel
    End Function

#End Region


    ''' <summary>
    ''' Checks the element that lost focus (e.OldFocus). The Async Sub returns to WPF at the first
    ''' Await, so focus handling does not wait for the message box.
    ''' </summary>
    Private Async Sub DatePicker_LostKeyboardFocus(sender As Object, e As Input.KeyboardFocusChangedEventArgs)

        Dim ctl As Object

        ctl = e.OldFocus

        ' The special-character check does not exit, so the year checks below still run on the
        ' same text.
        If FindZeichen(ctl) Then
            ctl.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
        End If

        If Not UC_AllowDifferentYear Then
            Try
                ' Text that cannot convert to a date throws, and the catch skips the rule. With
                ' lngActYear 2024, "01.01.2025" fails here and exits, so the future check is never
                ' reached.
                If CType(ctl.text, Date).Year <> lngActYear Then
                    ctl.background = clsThememanager.Default_Red_Light1
                    CreateSonderzeichenLabel("Nur Werte für das Jahr " & lngActYear & " gültig")
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End If

        If Not UC_AllowDateInFuture Then
            Try
                ' Only the year is compared: with lngActYear 2024, "31.12.2024" still counts as
                ' allowed.
                If CType(ctl.text, Date).Year > lngActYear Then
                    ctl.background = clsThememanager.Default_Red_Light1
                    CreateSonderzeichenLabel("Keine Werte in der Zukunft möglich")
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End If

        ' The informational message is shown only when UC_ShowMessageWhenFuture is set and the two
        ' blocking rules above passed.
        If Not UC_ShowMessageWhenFuture Then
            Exit Sub
        End If
        Try
            Dim dtmtemp As Date = CType(ctl.text, Date)
            If dtmtemp.Year > lngActYear Then
                ' The same year-only comparison applies here. The box only informs the user; the
                ' entered value is kept.
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Das Datum, welches Sie eintragen möchten liegt in der Zukunft.", "Ok", "", "", "", 0)
            End If
        Catch ex As Exception

        End Try


    End Sub


End Class
