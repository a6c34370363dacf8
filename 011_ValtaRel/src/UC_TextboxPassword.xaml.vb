' Provides a password input control built on the PasswordBox TeBo, and binds its XAML to itself by
' setting DataContext to Me and raising PropertyChanged from each UC_ property setter. On every
' password change, FindSonderzeichen decides between red error styling with a timed tooltip border
' and the normal white and blue look. Tooltip borders are added to GrTextboxPassword and recorded
' in lstBrdToolTips, and one reused DispatcherTimer fades them out two seconds after the latest
' error. Pressing the show-password button copies the password into TeBoSichtbar and shows it, and
' releasing the button hides it again.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports MahApps.Metro.Controls

Public Class UC_TextboxPassword
    Inherits ValtaRel.clsGUIItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' Holds the most recently created tooltip border, and the focus and timer handlers treat a
    ''' non-Nothing value as proof that an error tooltip has been shown.
    ''' </summary>
    Dim brdToolTip As Border
    Dim TimerToolTip As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Collects every tooltip border added to GrTextboxPassword, so the timer can fade them all and
    ''' TextBox_LostFocus can tell that an error is still recorded.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)

    Public Property UC_Watermark_Value As String = ""
    Public Property UC_CheckSonderzeichen As Boolean = True

    Public Sub New()

        InitializeComponent()
        ' Makes the control its own binding source, so the XAML resolves properties such as
        ' UC_Watermark and UC_ImageSource against this instance.
        Me.DataContext = Me
        Me.TextBoxControl.Password = ""
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
    ''' <summary>
    ''' Exposes the inner PasswordBox, so the constructor and outside code can reach it through
    ''' TextBoxControl.
    ''' </summary>
    Public ReadOnly Property TextBoxControl As PasswordBox
        Get
            Return TeBo
        End Get
    End Property

    Dim UC_GUIItemID_Value As Long

    Public Property UC_GUIItemID As Long
        Set(value As Long)
            ' Raises PropertyChanged only when the value actually changes, and the other UC_
            ' setters follow the same pattern.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
        Get
            Return UC_GUIItemID_Value
        End Get
    End Property
    Public Property UC_Watermark As String
        Set(value As String)
            If value <> UC_Watermark_Value Then
                UC_Watermark_Value = value
                NotifyPropertyChanged("UC_Watermark")
            End If
        End Set
        Get
            Return UC_Watermark_Value
        End Get
    End Property

    ''' <summary>
    ''' Because tcl is a plain Object, Background and SetValue are resolved by late binding at run
    ''' time against whatever control raised the event.
    ''' </summary>
    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)

        'Diese Routine si wo möglich in jedem UC

        Dim tcl = sender

        'eventuelle Sonderzeichen entfernen
        If FindSonderzeichen(tcl) = True Then

            ' The error state sets both the background and the MahApps focus border brush, so the
            ' control stays red while it keeps focus.
            tcl.Background = clsThememanager.Default_Red_Light1
            tcl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)

            CreateSonderzeichenLabel()

        Else

            ' Resets both brushes, so a corrected password clears the red styling straight away.
            tcl.background = clsThememanager.White
            tcl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        End If

    End Sub

    ''' <summary>
    ''' Checks e.OldFocus, the element that is losing keyboard focus, rather than sender, and
    ''' changes only the background.
    ''' </summary>
    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        'Diese Routine ist optional je nach Bedarf

        Dim tcl As Object = e.OldFocus

        'eventuelle Sonderzeichen entfernen
        If FindSonderzeichen(tcl) = True Then

            tcl.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()

        End If

    End Sub
    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        'Diese Routine ist optional je nach Bedarf

        If lstBrdToolTips.Count > 0 Then
            ' While any tooltip border is recorded, this early exit keeps the error styling from
            ' being reset to white and blue.
            Exit Sub
        End If

        Dim tcl = sender
        tcl.background = clsThememanager.White
        tcl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        ' Mod_Fields.ResetToolTipError is called only after a tooltip border has been created at
        ' least once.
        If IsNothing(brdToolTip) = False Then Mod_Fields.ResetToolTipError(GrTextboxPassword, lstBrdToolTips)

    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        'Diese Routine ist optional je nach Bedarf
        sender.background = FindResource("Textblock_GotFocus")
        ' SelectAll runs only when this element really holds keyboard focus, so logical focus
        ' alone does not select the text.
        If Keyboard.FocusedElement Is sender Then sender.SelectAll()
    End Sub

#Region "Tooltip with Error-Message"

    ''' <summary>
    ''' The order matters: the new border is built and labelled first, then earlier tooltips are
    ''' reset, then the new border is added to the grid and the list, and last the timer restarts.
    ''' </summary>
    Private Sub CreateSonderzeichenLabel()

        'eine neue Border erstellen
        brdToolTip = CreateNewToolTipBorder()

        'Label erstellen und zur Border hinzufügen
        brdToolTip.Child = CreateNewToolTipLabel()

        'Falls schon gesetzt, Tooltip zurücksetzen
        If IsNothing(brdToolTip) = False Then Mod_Fields.ResetToolTipError(GrTextboxPassword, lstBrdToolTips)

        'Border zum Container hinzufügen
        GrTextboxPassword.Children.Add(brdToolTip)
        ' The list is what TimerToolTip_Tick walks, so a border not added here would never fade
        ' out.
        lstBrdToolTips.Add(brdToolTip)

        'Stoppuhr zurücksetzen
        If IsNothing(TimerToolTip) = False Then TimerToolTip.Stop()

        'Stoppuhr erstellen bzw. fortsetzen
        If IsNothing(TimerToolTip) Then
            TimerToolTip = New Windows.Threading.DispatcherTimer
            ' The Tick handler is attached only when the timer is created, so reusing the timer
            ' never stacks duplicate handlers.
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If
        With TimerToolTip
            ' Two seconds (0 days, 0 hours, 0 minutes, 2 seconds) counted from the latest error,
            ' because any running countdown was stopped first.
            .Interval = New TimeSpan(0, 0, 0, 2)
            .Start()
        End With
    End Sub

    Private Function FindSonderzeichen(ByVal ctl As Object) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Stops the timer so each error gives one fade, then animates the opacity of every listed
    ''' border to 0 over 0.2 seconds; the borders are not removed from the grid or the list here.
    ''' </summary>
    Private Sub TimerToolTip_Tick()

        'Stoppuhr anhalten
        TimerToolTip.Stop()

        If IsNothing(brdToolTip) = False Then
            For i = 0 To lstBrdToolTips.Count - 1
                Dim bdr = lstBrdToolTips(i)
                'Ausblenden starten
                Dim da As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                bdr.BeginAnimation(Border.OpacityProperty, da)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The animation runs from the border's current opacity up to 1 over 0.2 seconds.
    ''' </summary>
    Private Function CreateNewToolTipBorder() As Border

        'Border erstellen
        Dim bdr As Border = CreateToolTipErrorBorder()

        'Einblenden starten
        Dim da As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))
        bdr.BeginAnimation(Border.OpacityProperty, da)

        Return bdr

    End Function

    Private Function CreateNewToolTipLabel() As System.Windows.Controls.Label
        Return New Label With {
            .Content = "keine Sonderzeichen erlaubt!",
            .Foreground = clsThememanager.Default_WhiteSmoke,
            .HorizontalContentAlignment = HorizontalAlignment.Center,
            .FontSize = 10,
            .Padding = New Thickness(5, 0, 5, 0)}
    End Function


#End Region


#Region "ImageTriangle"

    Dim UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Public Property UC_ImageSource As String
        Set(value As String)
            If value <> UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                NotifyPropertyChanged("UC_ImageSource")
            End If
        End Set
        Get
            Return UC_ImageSource_Value
        End Get
    End Property

    Dim UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsImageVisibility As Visibility
        Set(value As Visibility)

            ' The left padding is written on every set, even when the value is unchanged; 25
            ' leaves room for the icon and 5 is the plain inset.
            If value = Visibility.Visible Then
                TeBo.Padding = New Thickness(25, 0, 0, 0)
            Else
                TeBo.Padding = New Thickness(5, 0, 0, 0)

            End If

            If value <> UC_IsImageVisibility_Value Then
                UC_IsImageVisibility_Value = value
                NotifyPropertyChanged("UC_IsImageVisibility")
            End If

        End Set
        Get
            Return UC_IsImageVisibility_Value
        End Get
    End Property
    Dim UC_ImageHeight_Value As Double = 14
    Public Property UC_ImageHeight As Double
        Set(value As Double)
            If value <> UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                NotifyPropertyChanged("UC_ImageHeight")
            End If
        End Set
        Get
            Return UC_ImageHeight_Value
        End Get
    End Property

#End Region

#Region "ShowPassword"

    Dim UC_IsShowPasswordVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsShowPasswordVisibility As Visibility
        Set(value As Visibility)
            ' This writes the same TeBo.Padding as UC_IsImageVisibility, so the last setter wins:
            ' image Visible and then show-password Collapsed leaves a padding of 5.
            If value = Visibility.Visible Then
                TeBo.Padding = New Thickness(25, 0, 0, 0)
            Else
                TeBo.Padding = New Thickness(5, 0, 0, 0)
            End If

            If value <> UC_IsShowPasswordVisibility_Value Then
                UC_IsShowPasswordVisibility_Value = value
                NotifyPropertyChanged("UC_IsShowPasswordVisibility")
            End If

        End Set
        Get
            Return UC_IsShowPasswordVisibility_Value
        End Get
    End Property

    Dim UC_ShowPasswordMargin_Value As New Thickness(0, 0, 0, 0)
    Public Property UC_ShowPasswordMargin As Thickness
        Set(value As Thickness)
            ' Thickness inequality compares all four sides, so changing any one side raises the
            ' notification.
            If value <> UC_ShowPasswordMargin_Value Then
                UC_ShowPasswordMargin_Value = value
                NotifyPropertyChanged("UC_ShowPasswordMargin")
            End If
        End Set
        Get
            Return UC_ShowPasswordMargin_Value
        End Get
    End Property


#End Region

#Region "ClearButton"

    Dim UC_ShowClearButton_Value As Boolean = False

    Public Property UC_ShowClearButton As Boolean
        Set(value As Boolean)
            If value <> UC_ShowClearButton_Value Then
                UC_ShowClearButton_Value = value
                NotifyPropertyChanged("UC_ShowClearButton")
            End If
        End Set
        Get
            Return UC_ShowClearButton_Value
        End Get
    End Property

#End Region

    Private Sub btnShowPassword_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        ' The password is copied on the preview mouse-down, so TeBoSichtbar shows the current
        ' value only while the button is held.
        TeBoSichtbar.Text = TeBo.Password
        TeBoSichtbar.Visibility = Visibility.Visible
    End Sub

    Private Sub btnShowPassword_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Hidden keeps TeBoSichtbar's layout space, and its Text still holds the copied password
        ' after it is hidden.
        TeBoSichtbar.Visibility = Visibility.Hidden
    End Sub
End Class
