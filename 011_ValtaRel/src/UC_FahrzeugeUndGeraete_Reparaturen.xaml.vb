' A WPF user control for one list row that acts as its own binding source. Its XAML bindings read
' the UC_ properties. Each setter stores a value and raises PropertyChanged only when the value
' really differs, and brush setters store a fresh brush parsed from the incoming brush's color
' string. When UC_ShowMouseOverEffect is set, the mouse enter and leave handlers animate one
' shared brush between a white resource color and UC_MouseOverColor. A mouse-up on the main border
' passes UC_IDOpen first to ClosePage and then, with the optional UC_IDOpenDataID, to
' MakeFunction.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
''' <summary>
''' All UC_ members are plain CLR properties or fields rather than dependency properties, so a
''' parent can set them in code or as XAML literals but cannot bind them as targets; change reaches
''' the UI only through PropertyChanged.
''' </summary>
Public Class UC_FahrzeugeUndGeraete_Reparaturen
    Implements INotifyPropertyChanged

    Public Property UC_ShowMouseOverEffect As Boolean = False ' legt fest ob für das DDB Element der MouseOver Effekt verwendet wird oder nicht.
    ''' <summary>
    ''' Public field, not a property, so changing it raises no notification; both mouse handlers
    ''' read it on every hover, so a new color takes effect on the next enter or leave. It is
    ''' resolved with FindResource before InitializeComponent runs, so the key must resolve without
    ''' the control's own XAML resources, and FindResource throws if the key is not found.
    ''' </summary>
    Public UC_MouseOverColor As Color = Me.FindResource("Color_Default_Blue_Light3") 'Aktuell nur auf den Rahmenhintergrund bezogen
    ''' <summary>
    ''' One brush instance is shared by both handlers and assigned as the hovered border's
    ''' Background; BeginAnimation on its ColorProperty replaces any animation still running, and
    ''' because From is set explicitly each new animation starts at its From color.
    ''' </summary>
    Private AniBrush2 As New SolidColorBrush 'benötigt um Aufhellung des Bildhintergrundes nach MouseOver realisieren zu können

    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, after a setter has already stored the new value,
    ''' so handlers reading the property see the updated value.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Bindings in the XAML that name no explicit source resolve against this instance; if the
        ' control is later given another DataContext from outside, those bindings follow that
        ' object instead.
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' The string passed in must match the property name exactly, or bound targets are not
    ''' refreshed; RaiseEvent with no subscribers does nothing.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))

    End Sub

#Region "Properties"
    Property UC_Datum As String
        Get
            Return UC_Datum_Value
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing as equal to an empty string, so assigning Nothing
            ' while the field still holds String.Empty raises nothing and leaves the field empty;
            ' the same applies to every String property here.
            If value <> UC_Datum_Value Then
                UC_Datum_Value = value
                NotifyPropertyChanged("UC_Datum")
            End If
        End Set
    End Property
    Private UC_Datum_Value As String = String.Empty

    Property UC_Reparaturbeschreibung As String
        Get
            Return UC_Reparaturbeschreibung_Value
        End Get
        Set(value As String)
            If value <> UC_Reparaturbeschreibung_Value Then
                UC_Reparaturbeschreibung_Value = value
                NotifyPropertyChanged("UC_Reparaturbeschreibung")
            End If
        End Set
    End Property
    Private UC_Reparaturbeschreibung_Value As String = String.Empty

    Property UC_Menge As String
        Get
            Return UC_Menge_Value
        End Get
        Set(value As String)
            If value <> UC_Menge_Value Then
                UC_Menge_Value = value
                NotifyPropertyChanged("UC_Menge")
            End If
        End Set
    End Property
    Private UC_Menge_Value As String = String.Empty

    Property UC_Beschreibung As String
        Get
            Return UC_Beschreibung_Value
        End Get
        Set(value As String)
            If value <> UC_Beschreibung_Value Then
                UC_Beschreibung_Value = value
                NotifyPropertyChanged("UC_Beschreibung")
            End If
        End Set
    End Property
    Private UC_Beschreibung_Value As String = String.Empty

    Property UC_Kosten As String
        Get
            Return UC_Kosten_Value
        End Get
        Set(value As String)
            If value <> UC_Kosten_Value Then
                UC_Kosten_Value = value
                NotifyPropertyChanged("UC_Kosten")
            End If
        End Set
    End Property
    Private UC_Kosten_Value As String = String.Empty

    ''' <summary>
    ''' Starts as True, so bindings see a checked state until a caller assigns False.
    ''' </summary>
    Property UC_IsChecked As Boolean
        Get
            Return UC_IsChecked_Value
        End Get
        Set(value As Boolean)
            If value <> UC_IsChecked_Value Then
                UC_IsChecked_Value = value
                NotifyPropertyChanged("UC_IsChecked")
            End If
        End Set
    End Property
    Private UC_IsChecked_Value As Boolean = True

    Property UC_BorderThickness As Thickness
        Get
            Return UC_BorderThickness_Value
        End Get
        Set(value As Thickness)
            ' Thickness equality compares all four sides, so only a real change on some side
            ' raises a notification.
            If value <> UC_BorderThickness_Value Then
                UC_BorderThickness_Value = value
                NotifyPropertyChanged("UC_BorderThickness")
            End If
        End Set
    End Property
    Private UC_BorderThickness_Value As New Thickness(1)

    Property UC_DDBEditText As String
        Get
            Return UC_DDBEditText_Value
        End Get
        Set(value As String)
            If value <> UC_DDBEditText_Value Then
                UC_DDBEditText_Value = value
                NotifyPropertyChanged("UC_DDBEditText")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text shown before any caller assigns one.
    ''' </summary>
    Private UC_DDBEditText_Value As String = "Verwalten"

    Property UC_IsEditDDBVisibility As Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBVisibility")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like most Visibility defaults here, this starts Collapsed; UC_IsBorderVisibility is the only
    ''' one that starts Visible.
    ''' </summary>
    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed

    Property UC_SubBorderRightVisible As Visibility
        Get
            Return UC_SubBorderRightVisible_Value
        End Get
        Set(value As Visibility)
            If value <> UC_SubBorderRightVisible_Value Then
                UC_SubBorderRightVisible_Value = value
                NotifyPropertyChanged("UC_SubBorderRightVisible")
            End If
        End Set
    End Property
    Private UC_SubBorderRightVisible_Value As Visibility = Visibility.Collapsed

    Property UC_IsCheckBoxVisibility As Visibility
        Get
            Return UC_IsCheckBoxVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsCheckBoxVisibility_Value Then
                UC_IsCheckBoxVisibility_Value = value
                NotifyPropertyChanged("UC_IsCheckBoxVisibility")
            End If
        End Set
    End Property
    Private UC_IsCheckBoxVisibility_Value As Visibility = Visibility.Collapsed

    Property UC_IsImageVisibility As Visibility
        Get
            Return UC_IsImageVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsImageVisibility_Value Then
                UC_IsImageVisibility_Value = value
                NotifyPropertyChanged("UC_IsImageVisibility")
            End If
        End Set
    End Property
    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed

    Property UC_ImageHeight As Double
        Get
            Return UC_ImageHeight_Value
        End Get
        Set(value As Double)
            ' Exact Double comparison: 28 replaced by 28.0 raises nothing, while 28.5 does.
            If value <> UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                NotifyPropertyChanged("UC_ImageHeight")
            End If
        End Set
    End Property
    Private UC_ImageHeight_Value As Double = 28

    Property UC_SortingImageVisibility As Visibility
        Get
            Return UC_SortingImageVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_SortingImageVisibility_Value Then
                UC_SortingImageVisibility_Value = value
                NotifyPropertyChanged("UC_SortingImageVisibility")
            End If
        End Set
    End Property
    Private UC_SortingImageVisibility_Value As Visibility = Visibility.Collapsed

    Property UC_IsBorderVisibility As Visibility
        Get
            Return UC_IsBorderVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsBorderVisibility_Value Then
                UC_IsBorderVisibility_Value = value
                NotifyPropertyChanged("UC_IsBorderVisibility")
            End If
        End Set
    End Property
    Private UC_IsBorderVisibility_Value As Visibility = Visibility.Visible

    Property UC_ImageSource As String
        Get
            Return UC_ImageSource_Value
        End Get
        Set(value As String)
            If value <> UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                NotifyPropertyChanged("UC_ImageSource")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Default pack URI into the ValtaRel assembly; kept as a string and converted to an image
    ''' source by the binding.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"

    Property UC_ElementBackground As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(value As SolidColorBrush)
            ' Nothing is ignored, so a brush property can be replaced but never cleared.
            If Not IsNothing(value) Then
                ' Equality is decided by the brush's string form, which is its color: for example,
                ' a new brush whose color is the same as the stored one yields the same string and
                ' raises nothing.
                If value.ToString <> UC_ElementBackground_Value.ToString Then
                    ' The passed instance is not kept. A new brush is parsed from its color
                    ' string, so later changes to the caller's brush do not reach the stored one,
                    ' and settings the string does not carry, such as Opacity, are dropped.
                    UC_ElementBackground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_ElementBackground")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Resolved before InitializeComponent, like UC_MouseOverColor; the CType throws if the
    ''' resource is not a SolidColorBrush.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = CType(Me.FindResource("BorderLine_GrayLight"), SolidColorBrush)

    Property UC_SubBorderRightBackcolor As SolidColorBrush
        Get
            Return UC_SubBorderRightBackcolor_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_SubBorderRightBackcolor_Value.ToString Then
                    UC_SubBorderRightBackcolor_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_SubBorderRightBackcolor")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Until the first accepted assignment this field holds the very brush object from
    ''' clsThememanager.Default_Blue, which the foreground field below also starts with; setters
    ''' never change that object, they only replace the field.
    ''' </summary>
    Private UC_SubBorderRightBackcolor_Value As SolidColorBrush = clsThememanager.Default_Blue

    Property UC_SubBorderRightForeground As SolidColorBrush
        Get
            Return UC_SubBorderRightForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_SubBorderRightForeground_Value.ToString Then
                    UC_SubBorderRightForeground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_SubBorderRightForeground")
                End If
            End If
        End Set
    End Property
    Private UC_SubBorderRightForeground_Value As SolidColorBrush = clsThememanager.Default_Blue

    Property UC_SubTitleForeground As SolidColorBrush
        Get
            Return UC_SubTitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_SubTitleForeground_Value.ToString Then
                    UC_SubTitleForeground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_SubTitleForeground")
                End If
            End If
        End Set
    End Property
    Private UC_SubTitleForeground_Value As SolidColorBrush = CType(Me.FindResource("Default_SlateGray_Subtitle"), SolidColorBrush)

    Property UC_SubTitleWrap As TextWrapping
        Get
            Return UC_SubTitleWrap_Value
        End Get
        Set(value As TextWrapping)
            If Not IsNothing(value) Then
                ' Enum values are compared by name, so switching from Wrap to NoWrap raises a
                ' notification.
                If value.ToString <> UC_SubTitleWrap_Value.ToString Then
                    UC_SubTitleWrap_Value = value
                    NotifyPropertyChanged("UC_SubTitleWrap")
                End If
            End If
        End Set
    End Property
    Private UC_SubTitleWrap_Value As TextWrapping = TextWrapping.Wrap

    Property UC_SubTitle2Foreground As SolidColorBrush
        Get
            Return UC_SubTitle2Foreground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_SubTitle2Foreground_Value.ToString Then
                    UC_SubTitle2Foreground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_SubTitle2Foreground")
                End If
            End If
        End Set
    End Property
    Private UC_SubTitle2Foreground_Value As SolidColorBrush = clsThememanager.Default_Red

    Property UC_TitleMargin As Thickness
        Get
            Return UC_TitleMargin_Value
        End Get
        Set(value As Thickness)
            If Not IsNothing(value) Then
                ' Compared through the string form, for example "5,0,5,0" for the default below,
                ' so only a change on some side counts.
                If value.ToString <> UC_TitleMargin_Value.ToString Then
                    UC_TitleMargin_Value = value
                    NotifyPropertyChanged("UC_TitleMargin")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Five units of space left and right, none above or below.
    ''' </summary>
    Private UC_TitleMargin_Value As New Thickness(5, 0, 5, 0)

    Property UC_TitleForeground As SolidColorBrush
        Get
            Return UC_TitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_TitleForeground_Value.ToString Then
                    UC_TitleForeground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_TitleForeground")
                End If
            End If
        End Set
    End Property
    Private UC_TitleForeground_Value As SolidColorBrush = clsThememanager.Default_Black

#Region "Sub Right"
    ''' <summary>
    ''' Right-hand subtitle text, with its own foreground brush below.
    ''' </summary>
    Property UC_SubTitleRight As String
        Get
            Return UC_SubTitleRight_Value
        End Get
        Set(value As String)
            If value <> UC_SubTitleRight_Value Then
                UC_SubTitleRight_Value = value
                NotifyPropertyChanged("UC_SubTitleRight")
            End If
        End Set
    End Property
    Private UC_SubTitleRight_Value As String = String.Empty

    Property UC_SubTitleRightForeground As SolidColorBrush
        Get
            Return UC_SubTitleRightForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                If value.ToString <> UC_SubTitleRightForeground_Value.ToString Then
                    UC_SubTitleRightForeground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_SubTitleRightForeground")
                End If
            End If
        End Set
    End Property
    Private UC_SubTitleRightForeground_Value As SolidColorBrush = clsThememanager.Default_Black
#End Region

    Property UC_SubTitle As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property
    Private UC_SubTitle_Value As String = String.Empty

    Property UC_SubTitle2 As String
        Get
            Return UC_SubTitle2_Value
        End Get
        Set(value As String)
            If value <> UC_SubTitle2_Value Then
                UC_SubTitle2_Value = value
                NotifyPropertyChanged("UC_SubTitle2")
            End If
        End Set
    End Property
    Private UC_SubTitle2_Value As String = String.Empty

    Property UC_SubBorderRightText As String
        Get
            Return UC_SubBorderRightText_Value
        End Get
        Set(value As String)
            If value <> UC_SubBorderRightText_Value Then
                UC_SubBorderRightText_Value = value
                NotifyPropertyChanged("UC_SubBorderRightText")
            End If
        End Set
    End Property
    Private UC_SubBorderRightText_Value As String = String.Empty

#End Region

#Region "Funktionen"
    ''' <summary>
    ''' When the effect is enabled, fades the shared brush from the white resource color to
    ''' UC_MouseOverColor in 0.1 s and puts it on the sending border; when disabled, Background and
    ''' cursor stay untouched.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)

        If UC_ShowMouseOverEffect Then
            ' The sender is converted to Border without a check, so this handler only works when
            ' attached to a Border.
            Dim sendBorder As Border = sender
            Dim colorAni As New System.Windows.Media.Animation.ColorAnimation()
            colorAni.Duration = New Duration(TimeSpan.FromSeconds(0.1))
            colorAni.AutoReverse = False
            ' FindResource returns Object; the resource must be a Color, or the assignment to From
            ' fails.
            colorAni.From = Me.FindResource("Color_ConstantWhite")
            colorAni.To = UC_MouseOverColor
            AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, colorAni)
            sendBorder.Background = AniBrush2

            If UC_ShowMouseOverEffect Then
                ' The hand cursor is set on the whole control, not only on the border.
                Me.Cursor = Cursors.Hand
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse fade over 0.15 s, ending at the white resource color; the border keeps AniBrush2
    ''' afterwards, so it stays white rather than returning to any earlier background.
    ''' </summary>
    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        If UC_ShowMouseOverEffect Then
            Dim sendBorder As Border = sender
            Dim colorAni As New System.Windows.Media.Animation.ColorAnimation()
            colorAni.Duration = New Duration(TimeSpan.FromSeconds(0.15))
            colorAni.AutoReverse = False
            colorAni.From = UC_MouseOverColor
            colorAni.To = Me.FindResource("Color_ConstantWhite")
            AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, colorAni)
            sendBorder.Background = AniBrush2
        End If
    End Sub
    ''' <summary>
    ''' Only values greater than zero enable the click action below; zero, the default, makes
    ''' mouse-up do nothing.
    ''' </summary>
    Public UC_IDOpen As Long


    ''' <summary>
    ''' Passed on as text only when greater than zero; otherwise an empty string is passed.
    ''' </summary>
    Public UC_IDOpenDataID As Long
    'Ermöglicht das Aufrufen des DDB Elements bei Klick auf das Element
    Private Sub brdMain_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Runs on release of any mouse button, since no button is checked. Example: UC_IDOpen = 12
        ' and UC_IDOpenDataID = 0 call ClosePage("", 12) and then MakeFunction(12, ""); with
        ' UC_IDOpenDataID = 345 the second call becomes MakeFunction(12, "345").
        If UC_IDOpen > 0 Then
            Dim Curclass As New ClsDynamicFunctions
            ' ClosePage always runs before MakeFunction, on a ClsDynamicFunctions instance created
            ' for this single click.
            Curclass.ClosePage("", UC_IDOpen)
            If UC_IDOpenDataID > 0 Then
                Call MakeFunction(UC_IDOpen, CStr(UC_IDOpenDataID))
            Else
                Call MakeFunction(UC_IDOpen, "")
            End If
        End If
    End Sub
#End Region

End Class
