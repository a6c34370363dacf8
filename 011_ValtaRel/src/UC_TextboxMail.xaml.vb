' Provides a WPF user control around a text box for an e-mail address. While the user types, the
' text is checked for forbidden apostrophe-like characters, and when keyboard focus leaves, the
' address format is checked. A failed check colours the box and calls one of the two Create…Label
' methods. These put a bordered message label on the GrTextboxMail grid, record it in
' lstBrdToolTips and restart a two-second DispatcherTimer, whose tick fades every recorded border.
' The fields brdToolTip, lstBrdToolTips and TimerToolTip are shared by these handlers, and a
' button passes the current text to a mail helper.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class UC_TextboxMail
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Shadows hides any same-named member of clsGUIItem, so listeners of this control subscribe to
    ''' this event.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    ''' <summary>
    ''' When False, FindSonderzeichen returns False at once, so typing never turns the box red or
    ''' shows the character message.
    ''' </summary>
    Public Property UC_CheckSonderzeichen As Boolean = True

    Private UC_Text_Value As String = String.Empty
    Private brdToolTip As Border
    Private TimerToolTip As Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' A non-empty list makes TextBox_LostFocus keep the error colouring.
    ''' </summary>
    Public lstBrdToolTips As New Generic.List(Of Border)
    ''' <summary>
    ''' Shared, so all instances use one set; each typed character is looked up in it.
    ''' </summary>
    Private Shared ReadOnly VerboteneZeichen As New HashSet(Of Char) From {"'"c, "´"c, "`"c}

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_GUIItemID_Value As Long
    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            ' Setting the same ID again raises no notification.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    Public ReadOnly Property TextBoxControl As TextBox
        Get
            Return TeBo
        End Get
    End Property

#Region "Textbox Verbote"
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' An error label from an earlier check is reset as soon as the text changes again.
        If Not IsNothing(brdToolTip) Then Mod_Fields.ResetToolTipError(GrTextboxMail, lstBrdToolTips)

        If FindSonderzeichen(sender) Then
            sender.Background = clsThememanager.Default_Red_Light1
            sender.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)
            CreateSonderzeichenLabel()
        Else
            sender.background = clsThememanager.White
            sender.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)
        End If
    End Sub

    Private Sub TeBo_GotFocus(sender As Object, e As RoutedEventArgs)
        sender.background = Me.FindResource("Textblock_GotFocus")

        ' Selects all only when the box really holds keyboard focus, not just logical focus.
        If Keyboard.FocusedElement Is sender Then
            sender.SelectAll()
        End If
    End Sub

    Private Sub TeBo_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' OldFocus is the element losing focus, here the text box itself; members on it are called
        ' late-bound.
        Dim ValueBefore As Object = e.OldFocus
        If FindSonderzeichen(ValueBefore) Then
            ValueBefore.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
        End If
        ' Appending vbNullString turns Nothing into an empty string, so an empty box skips the
        ' format check.
        If Len(sender.text & vbNullString) > 0 Then
            If Not IsValidEmail(sender.text) Then
                ValueBefore.background = clsThememanager.Default_Red_Light1
                CreateSonderzeichenLabelMail()
            End If
        End If
    End Sub

    Private Function IsValidEmail(email As String) As Boolean
        Dim strPattern As String = "^([\w\.\-]+)@([\w\-]+)((\.(\w){2,})+)$"
        Dim regex As New Regex(strPattern)
        If regex.Match(email).Success Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    Private Function FindSonderzeichen(ctl As Object) As Boolean
        If Not UC_CheckSonderzeichen Then Return False
        If Not UC_CheckSonderzeichen Then Return False

        Dim tb As TextBox = TryCast(ctl, TextBox)

        If tb Is Nothing OrElse String.IsNullOrEmpty(tb.Text) Then
            Return False
        End If

        Dim text As String = tb.Text

        For Each c As Char In text
            ' Returns on the first forbidden character found.
            If VerboteneZeichen.Contains(c) Then Return True
        Next

        Return False
    End Function

    Private Sub ResetFocus()
        TeBo.Focus()
    End Sub

    Private Sub TimerToolTip_Tick()
        ' Stopped first so each started timer ticks only once.
        TimerToolTip.Stop()

        ' Fades every recorded border, not only the latest; the borders stay in the grid and the
        ' list at opacity zero.
        If Not IsNothing(brdToolTip) Then
            For i As Integer = 0 To lstBrdToolTips.Count - 1
                Dim brd = lstBrdToolTips(i)
                Dim animation = New DoubleAnimation(0.0, TimeSpan.FromSeconds(0.2))
                brd.BeginAnimation(UIElement.OpacityProperty, animation)
            Next
        End If

    End Sub

    Private Function CreateNewToolTipBorder() As Border
        ' Fades the new border in to full opacity over 0.2 seconds.
        Dim brd As Border = Mod_UC_Funktionen.CreateToolTipErrorBorder()
        Dim animation = New DoubleAnimation(1.0, TimeSpan.FromSeconds(0.2))
        brd.BeginAnimation(UIElement.OpacityProperty, animation)
        Return brd
    End Function
    Private Function CreateNewToolTipLabel() As Label
        Dim lbl As Label = New Label With {
             .Content = "keine Sonderzeichen erlaubt!",
             .Foreground = clsThememanager.Default_WhiteSmoke,
             .HorizontalContentAlignment = HorizontalAlignment.Center,
             .FontSize = 10,
             .Padding = New Thickness(5, 0, 5, 0)
        }
        Return lbl
    End Function

    Private Function CreateNewToolTipLabelMail() As Label
        Dim lbl As Label = New Label With {
             .Content = "falsches E-Mail Format!",
             .Foreground = clsThememanager.Default_WhiteSmoke,
             .HorizontalContentAlignment = HorizontalAlignment.Center,
             .FontSize = 10,
             .Padding = New Thickness(5, 0, 5, 0)
        }
        Return lbl
    End Function

    Private Sub CreateSonderzeichenLabel()
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabel()

        'Tooltip Error löschen falls vorhanden
        If Not IsNothing(brdToolTip) Then Mod_Fields.ResetToolTipError(GrTextboxMail, lstBrdToolTips)

        ' Added after the reset call, so the new border is not caught by it.
        GrTextboxMail.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()

        If IsNothing(TimerToolTip) Then
            TimerToolTip = New Windows.Threading.DispatcherTimer
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If

        With TimerToolTip
            ' The two seconds count from the latest error, because each new error stops and
            ' restarts the timer.
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    Private Sub CreateSonderzeichenLabelMail()
        ' Same sequence as CreateSonderzeichenLabel, differing only in the label text.
        brdToolTip = CreateNewToolTipBorder()
        brdToolTip.Child = CreateNewToolTipLabelMail()

        'Tooltip Error löschen falls vorhanden
        If Not IsNothing(brdToolTip) Then Mod_Fields.ResetToolTipError(GrTextboxMail, lstBrdToolTips)

        GrTextboxMail.Children.Add(brdToolTip)
        lstBrdToolTips.Add(brdToolTip)

        If Not IsNothing(TimerToolTip) Then TimerToolTip.Stop()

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

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        ' While any border is recorded, the error colouring is kept; only otherwise does the box
        ' return to white with a blue focus border.
        If lstBrdToolTips.Count > 0 Then Exit Sub

        Dim ValueBefore As Object = sender
        ValueBefore.background = clsThememanager.White
        ValueBefore.SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        If Not IsNothing(brdToolTip) Then Mod_Fields.ResetToolTipError(GrTextboxMail, lstBrdToolTips)
    End Sub
    Private Sub btnSendMail_Click(sender As Object, e As RoutedEventArgs)
        Dim strMail = TeBo.Text
        ' The mail helper is built from the application path, client ID and user name held in
        ' Mod_Funktionen.
        Dim eMail = New cyneren.base.clsMail(Mod_Funktionen.strActApplicationPath, Mod_Funktionen.lngActClientID, Mod_Funktionen.strActUsername)
        ' The box text is passed as-is as the fourth argument, with the other arguments empty or
        ' Nothing.
        eMail.SendMailWithOutlook("", "", Nothing, strMail, "")
    End Sub
End Class
