' A WPF user control wraps a single text box for numeric entry and uses itself as its data
' context, so the bound UC_ properties raise change notifications. Whenever the text changes or
' keyboard focus leaves, the text is tested. Text that is non-empty, not numeric and not a lone
' minus sign turns the box red and adds an error label, inside a border, to the grid. Each such
' border is tracked in lstBrdToolTips. A shared dispatcher timer fades these borders out two
' seconds after the latest error.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Public Class UC_TextboxCurrency
    Inherits clsGUIItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The most recently created error border; while it is set, the handlers call ResetToolTipError
    ''' before re-checking, and the timer tick fades the borders.
    ''' </summary>
    Dim brdToolTip As Border
    ''' <summary>
    ''' Created on the first error and reused afterwards, so its Tick handler is attached only once.
    ''' </summary>
    Private TimerToolTip As DispatcherTimer

    Public Property UC_Number_Value As Double

    ''' <summary>
    ''' Every error border placed in the grid is appended here; TextBox_LostFocus leaves the error
    ''' styling in place while this list has any entries.
    ''' </summary>
    Public ReadOnly lstBrdToolTips As New List(Of Border)
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True

    Private UC_ShowZeichenlaenge_Value As Visibility = Visibility.Collapsed
    Private UC_IntZeichenlaenge_Value As String = "0/255"

    Private UC_GUIItemID_Value As Long

    Sub New()
        InitializeComponent()
        ' Bindings in the markup resolve against this instance, so NotifyPropertyChanged refreshes
        ' them.
        Me.DataContext = Me
    End Sub
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    Public ReadOnly Property TextBoxControl() As TextBox
        Get
            Return TeBo
        End Get
    End Property


    Public Property UC_GUIItemID As Long
        Get
            Return Me.UC_GUIItemID_Value
        End Get
        Set(ByVal value As Long)
            If value <> Me.UC_GUIItemID_Value Then
                Me.UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property

    Public Property UC_Number As Double
        Get
            Return Me.UC_Number_Value
        End Get
        Set(ByVal value As Double)
            If value <> Me.UC_Number_Value Then
                Me.UC_Number_Value = value
                NotifyPropertyChanged("UC_Number")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter compares the raw value but stores it with a "0/" prefix: setting "100" stores
    ''' "0/100", and setting "100" again still differs from "0/100", so it notifies again.
    ''' </summary>
    Public Property UC_IntZeichenlaenge As String
        Get
            Return Me.UC_IntZeichenlaenge_Value
        End Get
        Set(ByVal value As String)
            If value <> Me.UC_IntZeichenlaenge_Value Then
                Me.UC_IntZeichenlaenge_Value = "0/" & value
                NotifyPropertyChanged("UC_IntZeichenlaenge")
            End If
        End Set
    End Property

    Public Property UC_ShowZeichenlaenge As Visibility
        Get
            Return Me.UC_ShowZeichenlaenge_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> Me.UC_ShowZeichenlaenge_Value Then
                Me.UC_ShowZeichenlaenge_Value = value
                NotifyPropertyChanged("UC_ShowZeichenlaenge")
            End If
        End Set
    End Property


    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)


        Dim ctl = sender

        ' Removes earlier error borders before the new text is checked.
        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxCurrency, lstBrdToolTips)
        End If


        ' For invalid text, both the background and the focus border turn red, and the white and
        ' blue reset below is skipped.
        If FindZeichen(ctl) Then
            ctl.Background = clsThememanager.Default_Red_Light1

            ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Red)

            CreateSonderzeichenLabel()
            Exit Sub
        End If

        ctl.background = clsThememanager.White

        ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)


    End Sub

    Private Sub TextBox_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)

        ' Checks the element that lost focus, taken from the event args; only its background is
        ' recoloured, not its focus border.
        Dim ctl As Object = e.OldFocus

        If FindZeichen(ctl) Then
            ctl.background = clsThememanager.Default_Red_Light1
            CreateSonderzeichenLabel()
            Exit Sub
        End If


    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, e As RoutedEventArgs)
        sender.background = FindResource("Textblock_GotFocus")

        ' Selects the whole text only when the box really holds keyboard focus, so typing replaces
        ' the old value.
        If Keyboard.FocusedElement Is sender Then
            sender.SelectAll()
        End If
    End Sub

    Private Sub TextBox_LostFocus(ByVal sender As Object, e As RoutedEventArgs)

        If Me.lstBrdToolTips.Count > 0 Then
            Exit Sub
        End If

        Dim ctl = sender

        ctl.background = clsThememanager.White

        ctl.SetValue(ControlsHelper.FocusBorderBrushProperty, clsThememanager.Default_Blue)

        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxCurrency, lstBrdToolTips)
        End If

        ' Empty text becomes 0 through late binding, so the box never stays blank after editing.
        If Len(ctl.text) = 0 Then

            ctl.text = 0

        End If

    End Sub


    Private Sub CreateSonderzeichenLabel()

        ' The new border is faded in and gets its label before earlier borders are reset, then it
        ' is added to both the grid and the list.
        brdToolTip = CreateNewToolTipBorder()

        brdToolTip.Child = CreateNewToolTipLabel()

        If Not IsNothing(brdToolTip) Then
            ResetToolTipError(GrTextboxCurrency, lstBrdToolTips)
        End If

        Me.GrTextboxCurrency.Children.Add(brdToolTip)

        Me.lstBrdToolTips.Add(brdToolTip)

        ' Restarts the countdown, so the fade begins two seconds after the newest error rather
        ' than the first.
        If Not IsNothing(TimerToolTip) Then
            TimerToolTip.Stop()
        End If

        If IsNothing(TimerToolTip) Then
            TimerToolTip = New DispatcherTimer()
            AddHandler TimerToolTip.Tick, AddressOf TimerToolTip_Tick
        Else
            TimerToolTip.Stop()
        End If

        With TimerToolTip
            .Interval = TimeSpan.FromSeconds(2)
            .Start()
        End With

    End Sub

    Private Function FindZeichen(ctl As Object) As Boolean

        FindZeichen = False

        ' Concatenating Nothing turns a null text into "", giving length 0. Examples: "" gives
        ' False, "abc" gives True, "-" gives False so a negative number can be started, and "--"
        ' gives True.
        If Len(ctl.text & Nothing) > 0 AndAlso Not IsNumeric(ctl.text) AndAlso Not (ctl.text = "-" And Len(ctl.text & Nothing) = 1) Then
            FindZeichen = True
        End If

    End Function

    Private Sub TimerToolTip_Tick()

        ' Stopping on the first tick makes the timer fire once per error.
        TimerToolTip.Stop()
        If IsNothing(brdToolTip) Then Exit Sub

        ' Fades every listed border to opacity 0 over 0.2 seconds; the borders stay in the grid
        ' and in the list.
        For i As Integer = 0 To Me.lstBrdToolTips.Count - 1

            With Me.lstBrdToolTips(i)
                Dim animation As New DoubleAnimation(0, TimeSpan.FromSeconds(0.2))
                .BeginAnimation(Border.OpacityProperty, animation)
            End With

        Next

    End Sub

    Private Function CreateNewToolTipBorder() As Border
        Dim brd As Border = CreateToolTipErrorBorder()
        ' Animates opacity from its current value up to 1, so the border fades in.
        Dim animation As New DoubleAnimation(1, TimeSpan.FromSeconds(0.2))

        brd.BeginAnimation(Border.OpacityProperty, animation)

        CreateNewToolTipBorder = brd

    End Function

    Private Function CreateNewToolTipLabel() As Label
        ' Fixed error text in small, centred type with side padding, placed inside the error
        ' border.
        Dim label As New Label With {.Content = "Keine Buchstaben oder Zeichen erlaubt!",
                                     .Foreground = clsThememanager.Default_WhiteSmoke,
                                                          .HorizontalContentAlignment = HorizontalAlignment.Center,
                                                        .FontSize = 10,
                                                        .Padding = New Thickness(5, 0, 5, 0)
                                     }

        CreateNewToolTipLabel = label

    End Function
End Class
