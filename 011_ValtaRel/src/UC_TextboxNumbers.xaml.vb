' Provides a numeric entry text box that checks its text on every change and again when keyboard
' focus leaves. It colours the box red on a failed check and shows a short warning banner inside
' GrTextboxNumbers. The change and focus handlers call FindZeichen, CheckZeichenlaenge and
' Check4Stellig. A failed check goes to CreateWarningLabel or CreateSonderzeichenLabel, which add
' a border to the grid, record it in lstBrdToolTips and restart the one shared timer. After two
' seconds the Tick handler fades the recorded borders out. The properties are bound from XAML,
' because the constructor makes the control its own DataContext.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports ValtaRel.clsThememanager

Public Class UC_TextboxNumbers
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Holds the most recently created banner; the handlers use it being non-Nothing as the sign
    ''' that a banner was shown.
    ''' </summary>
    Private brdToolTip As Controls.Border
    Private TimerToolTip As DispatcherTimer
    ''' <summary>
    ''' Collects every banner added to the grid, so the Tick handler can fade them and
    ''' TextBox_LostFocus can tell that a warning is still pending.
    ''' </summary>
    Public ReadOnly lstBrdToolTips As New List(Of Controls.Border)
    Public Property UC_Watermark As String
    ''' <summary>
    ''' These auto-properties raise no PropertyChanged, so bindings only see the value present when
    ''' they first read it.
    ''' </summary>
    Public Property UC_CheckChanges As Boolean = True
    Public Property UC_AllowMinus As Boolean = True
    Public Property UC_Allow0 As Boolean = True
    Public Property UC_AllowKomma As Boolean = True
    Public Sub New()
        InitializeComponent()
        ' Setting the control as its own DataContext lets XAML bindings in the template resolve to
        ' the UC_ properties below.
        DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public ReadOnly Property TextBoxControl As TextBox
        Get
            Return TeBo
        End Get
    End Property

    Private UC_AllowDoppelpunkt_Value As Boolean = False
    Public Property UC_AllowDoppelpunkt As Boolean
        Get
            Return UC_AllowDoppelpunkt_Value
        End Get
        Set(value As Boolean)
            If value <> UC_AllowDoppelpunkt_Value Then
                UC_AllowDoppelpunkt_Value = value
                NotifyPropertyChanged("UC_AllowDoppelpunkt")
            End If
        End Set
    End Property

    Private UC_ShowClearElement_Value As Boolean = False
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

    Private UC_GUIItemID_Value As Long
    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as "0/limit"; every reader takes the limit as the part after the slash.
    ''' </summary>
    Private UC_IntZeichenlaenge_Value As String = "0/255"
    Public Property UC_IntZeichenlaenge As String
        Get
            Return UC_IntZeichenlaenge_Value
        End Get
        Set(value As String)
            If value <> UC_IntZeichenlaenge_Value Then
                ' The incoming value is prefixed, so setting 50 stores "0/50" and Split(...,
                ' "/")(1) later yields "50".
                UC_IntZeichenlaenge_Value = "0/" & value

                NotifyPropertyChanged("UC_IntZeichenlaenge")
            End If
        End Set
    End Property


    Private UC_ShowZeichenlaenge_Value As Visibility = Visibility.Collapsed
    Public Property UC_ShowZeichenlaenge As Visibility
        Get
            Return UC_ShowZeichenlaenge_Value
        End Get
        Set(value As Visibility)
            If value <> UC_ShowZeichenlaenge_Value Then
                UC_ShowZeichenlaenge_Value = value

                NotifyPropertyChanged("UC_ShowZeichenlaenge")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs the three checks in a fixed order: characters, length, then decimals. The first check
    ''' sets white on success and the later ones only ever set red, so the box ends red if any check
    ''' fails.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Clear Controlbauteil due to delete marked Sonderzeichen or violations of characts declared in Master.tableAttribute
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxNumbers, lstBrdToolTips)


        If FindZeichen(sender) Then
            sender.Background = Default_Red_Light1
            sender.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
            CreateSonderzeichenLabel(sender)
        Else
            sender.background = White
            sender.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)
        End If

        If CheckZeichenlaenge(sender) Then
            sender.Background = Default_Red_Light1
            sender.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
            CreateWarningLabel("Zeichenlänge überschritten! (" & Len(sender.text) & " / " & Split(UC_IntZeichenlaenge, "/")(1) & ")", sender)
        End If
        'Prüfen, ob nach dem Komma mehr als 4 Werte folgen
        If Check4Stellig(sender) Then
            sender.Background = Default_Red_Light1
            sender.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Red)
            CreateWarningLabel("Es sind maximal 4 Nachkommastellen erlaubt", sender)
        Else
            If UC_ShowZeichenlaenge_Value = Visibility.Visible Then
                ' The counter only refreshes when the decimal check passes, e.g. with a limit of
                ' 255 and the text "12,5" it shows "4/255".
                Me.lblZeichenlaenge.Content = Len(sender.text) & "/" & Split(UC_IntZeichenlaenge, "/")(1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the new banner before handling the old ones, then restarts the countdown. The fade
    ''' therefore starts two seconds after the latest warning rather than the first.
    ''' </summary>
    Private Sub CreateWarningLabel(Warningtext As String, ctl As Object)
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel(Warningtext)

        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxNumbers, lstBrdToolTips)
        GrTextboxNumbers.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        ' The timer and its Tick handler are created only once, so repeated warnings never attach
        ' a second handler.
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer()
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            .Interval = New System.TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    Private Function CreateNewToolTipLabel(Text As String) As Label
        Dim l As New Label
        With l
            .Content = Text
            .Foreground = Default_WhiteSmoke
            .HorizontalContentAlignment = HorizontalAlignment.Center
            .FontSize = 10
            .Padding = New Thickness(5, 0, 5, 0)
        End With
        Return l
    End Function

    ''' <summary>
    ''' Returns True when the text is longer than the configured limit. The early exit only applies
    ''' when the counter is hidden and the limit is still the default "0/255". Example: with "0/10",
    ''' a 12-character text gives 12 &gt; 10 and returns True.
    ''' </summary>
    Private Function CheckZeichenlaenge(ctl As Object) As Boolean
        Dim bReturn As Boolean = False
        If UC_ShowZeichenlaenge_Value = Visibility.Collapsed And UC_IntZeichenlaenge = "0/255" Then Return bReturn

        If Len(ctl.text) > Split(UC_IntZeichenlaenge, "/")(1) Then bReturn = True

        Return bReturn
    End Function


    ''' <summary>
    ''' e.OldFocus is the element that just lost focus. Only the first failing check is reported
    ''' here, and the decimal check is not repeated.
    ''' </summary>
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)

        Dim lControl As Object = e.OldFocus

        're-Check on Reentry if textbox violate the rules
        If FindZeichen(lControl) Then
            lControl.background = Default_Red_Light1
            CreateSonderzeichenLabel(lControl)
        Else


            'Zeichenlaenge pruefen
            If CheckZeichenlaenge(lControl) Then
                lControl.background = Default_Red_Light1
                CreateWarningLabel("Zeichenlänge überschritten! (" & Len(lControl.text) & " / " & Split(UC_IntZeichenlaenge, "/")(1) & ")", lControl)
            Else
                If UC_Allow0 = False Then
                    If Len(lControl.text & "") > 0 Then
                        ' Only the exact text "0" is rejected when zero is not allowed. "0,0" or
                        ' "00" pass, because the comparison is on the string and not the value.
                        If IsNumeric(lControl.text) AndAlso lControl.text = "0" Then
                            CreateWarningLabel("Der Wert '0' ist nicht erlaubt!", lControl)
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits on both comma and dot and checks only the second piece. For example, "3,14159" gives
    ''' the piece "14159" with 5 characters and returns True, while "3,1415" returns False.
    ''' </summary>
    Public Function Check4Stellig(ctl As Object) As Boolean
        Dim bReturn As Boolean = False
        Dim sText As String = ctl.Text

        ' Wenn es eine Komma- oder Punktposition gibt
        If sText.Contains(",") OrElse sText.Contains(".") Then
            ' Text splitten (bei Beiden wird geprüft)
            Dim teile() As String = sText.Split(","c, "."c)

            ' Prüfen, ob der Teil nach dem Dezimaltrennzeichen mehr als 4 Zeichen hat
            If teile.Length > 1 AndAlso teile(1).Length > 4 Then
                bReturn = True
            End If
        End If
        Return bReturn
    End Function

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")
        'Vorher irgendwie check ob die Textbox gedrückt wurde oder woanders hin geklickt wurde
        If Keyboard.FocusedElement Is sender Then sender.SelectAll()
    End Sub
    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'Check if LostFocus is still possible -> Style for Handles.TextChanged erroneous setting!!

        If lstBrdToolTips.Count > 0 Then Exit Sub

        sender.background = White
        sender.SetValue(ControlsHelper.FocusBorderBrushProperty, Default_Blue)
        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxNumbers, lstBrdToolTips)
    End Sub

    ''' <summary>
    ''' Follows the same banner and timer sequence as CreateWarningLabel, but uses the fixed "no
    ''' letters or characters" text.
    ''' </summary>
    Private Sub CreateSonderzeichenLabel(ctl As Object)

        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()

        If Not IsNothing(brdToolTip) Then ResetToolTipError(GrTextboxNumbers, lstBrdToolTips)
        GrTextboxNumbers.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer()
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            .Interval = New System.TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the text breaks the character rules; empty text never does. Text that does
    ''' not parse as a number still passes in two cases. One is a lone "-" when minus is allowed.
    ''' The other is text whose colons, when stripped, leave nothing or a number, e.g. "12:30"
    ''' becomes "1230".
    ''' </summary>
    Private Function FindZeichen(ctl As Object) As Boolean
        If Len(ctl.text & "") > 0 Then

            'Buchstaben & Leerzeichen abprüfen IsNumeric
            If Not IsSimpleNumeric(ctl.text) Then
                Dim bReturn As Boolean = True
                ' Prüfen, ob das Minus-Zeichen erlaubt ist und ob es das einzige Zeichen ist
                If UC_AllowMinus AndAlso (ctl.text = "-" And Len(ctl.text & "") = 1) Then
                    bReturn = False
                End If

                ' Prüfen, ob der Doppelpunkt erlaubt ist und ob er im String gefunden wird
                If UC_AllowDoppelpunkt_Value AndAlso InStr(ctl.text, ":") > 0 AndAlso (ctl.text.Replace(":", "") = "" OrElse IsSimpleNumeric(ctl.text.Replace(":", ""))) Then
                    bReturn = False
                End If
                Return bReturn
            Else
                'Check if Minus-Prefix exists
                If UC_AllowMinus = False Then
                    If InStr(ctl.text, "-") > 0 Then
                        Return True
                    End If
                End If
                If UC_AllowKomma = False Then
                    If InStr(ctl.text, ",") > 0 Then
                        Return True
                    End If
                End If

                If UC_AllowDoppelpunkt = False Then
                    If InStr(ctl.text, ":") > 0 Then
                        Return True
                    End If
                End If
                ' Any dot is treated as a violation, whatever the culture and whatever the other
                ' flags allow.
                If InStr(ctl.text, ".") > 0 Then
                    Return True
                End If
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Parses with the current culture, allowing a sign, a decimal point, thousands separators and
    ''' exponents. It then rejects any text containing e or E, so "1e5" parses but returns False.
    ''' </summary>
    Private Function IsSimpleNumeric(text As String) As Boolean
        ' Prüft, ob der Text in eine Zahl umgewandelt werden kann
        Dim parsedValue As Double
        If Double.TryParse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowExponent Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, parsedValue) Then
            ' Zusätzliche Prüfung, falls der Text wissenschaftliche Notation oder Symbole enthält
            Return Not text.Contains("e") AndAlso Not text.Contains("E")
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Stops the timer so the fade runs once per warning. It then animates every recorded banner to
    ''' opacity 0 over 0.2 seconds; the borders themselves stay in the grid and the list.
    ''' </summary>
    Private Sub TimerToolTip_Tick()
        TimerToolTip.Stop()
        If Not IsNothing(brdToolTip) Then
            For i = 0 To lstBrdToolTips.Count - 1
                Dim bor As Controls.Border = lstBrdToolTips(i)
                Dim doubleanimation As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                bor.BeginAnimation(OpacityProperty, doubleanimation)

            Next
        End If

    End Sub
    ''' <summary>
    ''' Starts the new border's fade-in to full opacity over 0.2 seconds as soon as it is created.
    ''' </summary>
    Private Function CreateNewToolTipBorder() As Controls.Border
        Dim brd As Controls.Border = CreateToolTipErrorBorder()
        Dim doubleanimation As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(OpacityProperty, doubleanimation)
        Return brd
    End Function

    Private Function CreateNewToolTipLabel() As Label
        Dim l As New Label
        With l
            .Content = "Keine Buchstaben oder Zeichen erlaubt!"
            .Foreground = Default_WhiteSmoke
            .HorizontalContentAlignment = HorizontalAlignment.Center
            .FontSize = 10
            .Padding = New Thickness(5, 0, 5, 0)
        End With
        Return l
    End Function
End Class
