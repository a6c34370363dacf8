' Renders a titled border whose outline, title text and tinted background all come from one colour
' passed to UC_ColorShema, and can fade its background to a hover colour while the mouse is over
' it. The title is a dependency property so it can be bound or styled. The other settings are
' plain properties that raise PropertyChanged and are reached through the control's own
' DataContext. Both hover handlers share one animated brush and read the current scheme brush, so
' a scheme change shows on the next mouse enter or leave.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation

''' <summary>
''' Interaktionslogik für UC_InfoBorder.xaml
''' </summary>
Partial Public Class UC_InfoBorder
    Implements INotifyPropertyChanged


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Title (Register DependencyProperty (Dynamic Control Title and Manipulate)"
    ''' <summary>
    ''' Registered with an empty-string default, so an unset title shows nothing; bindings are
    ''' notified by the dependency property system rather than NotifyPropertyChanged.
    ''' </summary>
    Public Shared ReadOnly UC_TitleProperty As DependencyProperty = DependencyProperty.Register("UC_Title", GetType(String), GetType(UC_InfoBorder), New PropertyMetadata(String.Empty))
#End Region


#Region "Property Changed Functions"
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
#End Region


#Region "Title (LocalValue)"
    Public Property UC_Title As String
        Get
            Return GetValue(UC_TitleProperty)
        End Get
        Set(value As String)
            SetValue(UC_TitleProperty, value)
        End Set
    End Property
#End Region

#Region "Border"

    Public Sub New()
        InitializeComponent()
        ' Makes bindings without an explicit source resolve to this control's own properties,
        ' replacing any DataContext inherited from a parent.
        DataContext = Me
    End Sub

    ' The property that backs the animating Brush
    Private AniBrush2 As New SolidColorBrush()

    ''' <summary>
    ''' Both mouse handlers return at once while this is False, the default, so the hover fade is
    ''' opt-in.
    ''' </summary>
    Public Property UC_ShowMouseOverEffect As Boolean = False

    ''' <summary>
    ''' Field initialisers run before the constructor body and so before InitializeComponent, so
    ''' this key must resolve from application-level resources or construction throws.
    ''' </summary>
    Public UC_MouseOverColor As Color = FindResource("Color_Default_Blue_Light3")

    Private UC_Title_Value As String = String.Empty

    ''' <summary>
    ''' Fades the background from the scheme colour to UC_MouseOverColor in 0.1 seconds by animating
    ''' AniBrush2. Border_MouseLeave reuses the same brush, so starting this animation replaces any
    ''' leave fade still running.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If Not UC_ShowMouseOverEffect Then Exit Sub
        Dim ibx As Border = CType(sender, Border)
        Dim myAnimation As ColorAnimation = New ColorAnimation()
        myAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.1))
        myAnimation.AutoReverse = False
        ' Starts from the brush's raw Color, so the scheme brush's Opacity is not applied here,
        ' unlike in Border_MouseLeave.
        myAnimation.From = UC_ColorShema_Value.Color
        myAnimation.To = UC_MouseOverColor

        ' Animate a property on a brush.
        AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, myAnimation)
        ibx.Background = AniBrush2
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If Not UC_ShowMouseOverEffect Then Exit Sub
        Dim ibx As Border = CType(sender, Border)

        Dim myAnimation As ColorAnimation = New ColorAnimation()
        myAnimation.Duration = New Duration(TimeSpan.FromSeconds(0.15))
        myAnimation.AutoReverse = False
        myAnimation.From = UC_MouseOverColor
        Dim leaveColor As Color = UC_ColorShema_Value.Color
        ' Bakes the scheme brush's Opacity into the alpha channel because AniBrush2 itself stays
        ' fully opaque; with the fallback opacity 0.09 and alpha 255, 255 × 0.09 = 22.95 rounds to
        ' 23.
        leaveColor.A = CByte(leaveColor.A * UC_ColorShema_Value.Opacity)
        myAnimation.To = leaveColor

        ' Animate a property on a brush.
        AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, myAnimation)
        ibx.Background = AniBrush2
    End Sub

    Private UC_BorderThickness_Value As Thickness = New Thickness(1)
    Public Property UC_BorderThickness As Thickness
        Get
            Return UC_BorderThickness_Value
        End Get
        Set(value As Thickness)
            If value = UC_BorderThickness_Value Then Exit Property
            UC_BorderThickness_Value = value
            NotifyPropertyChanged("UC_BorderThickness")
        End Set
    End Property

    ''' <summary>
    ''' Holds the background brush derived from the last scheme colour, not the brush passed in, so
    ''' the getter returns that lighter or faded variant.
    ''' </summary>
    Private UC_ColorShema_Value As SolidColorBrush = FindResource("BorderLine_GrayLight")
    Public Property UC_ColorShema As SolidColorBrush
        Get
            Return UC_ColorShema_Value
        End Get
        Set(value As SolidColorBrush)
            If IsNothing(value) Then Exit Property
            ' A SolidColorBrush's text is its colour in hex, so this check and the cases below
            ' compare colours rather than brush instances; this check compares against the stored
            ' derived brush.
            If value.ToString = UC_ColorShema_Value.ToString Then Exit Property

            ' Color for UCControl.Background
            Select Case value.ToString
                Case clsThememanager.Default_Red.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_Red_Light1.ToString)
                Case clsThememanager.Default_Blue.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_Blue_Light3.ToString)
                Case clsThememanager.Default_Yellow_Dark2.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_Yellow_Light.ToString)
                Case clsThememanager.Default_Green.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_Green_Light1.ToString)
                Case clsThememanager.Default_Black.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(FindResource("Default_Black_Light").ToString)
                Case clsThememanager.Default_SlateGray.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_SlateGray_Light.ToString)
                Case clsThememanager.Default_Rosa.ToString
                    UC_ColorShema_Value = New BrushConverter().ConvertFromString(clsThememanager.Default_Rosa_Light2.ToString)
                Case Else
                    ' Converting from the colour text yields a new brush, so setting Opacity to
                    ' 0.09 leaves the caller's brush untouched.
                    Dim tmpBrush As SolidColorBrush = New BrushConverter().ConvertFromString(value.ToString)
                    tmpBrush.Opacity = 0.09
                    UC_ColorShema_Value = tmpBrush
            End Select

            ' The outline and title text take the passed colour itself; only the background uses
            ' the derived brush.
            brdMain.BorderBrush = value
            TeBloTitle.Foreground = value
            NotifyPropertyChanged("UC_ColorShema")
        End Set
    End Property

    Private UC_TitleMargin_Value As Thickness = New Thickness(5, 0, 5, 0)
    Public Property UC_TitleMargin As Thickness
        Get

            Return UC_TitleMargin_Value

        End Get
        Set(value As Thickness)
            If IsNothing(value) Then Exit Property
            ' Compares the text form of the thickness, so two margins with the same four values
            ' count as equal and raise no notification.
            If value.ToString = UC_TitleMargin_Value.ToString Then Exit Property
            UC_TitleMargin_Value = value
            NotifyPropertyChanged("UC_TitleMargin")
        End Set
    End Property


    Private UC_TitleForeground_Value As SolidColorBrush = clsThememanager.Default_Black
    Public Property UC_TitleForeground As SolidColorBrush
        Get
            Return UC_TitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If IsNothing(value) Then Exit Property
            If value.ToString = UC_TitleForeground_Value.ToString Then Exit Property
            ' Stores a new brush built from the passed brush's colour text, so only the colour is
            ' kept, not the caller's instance or its opacity.
            UC_TitleForeground_Value = New BrushConverter().ConvertFromString(value.ToString)
            NotifyPropertyChanged("UC_TitleForeground")
        End Set
    End Property

    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsImageVisibility As Visibility
        Get
            Return UC_IsImageVisibility_Value
        End Get
        Set(value As Visibility)
            If value = UC_IsImageVisibility_Value Then Exit Property
            UC_IsImageVisibility_Value = value
            NotifyPropertyChanged("UC_IsImageVisibility")
        End Set
    End Property

    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Public Property UC_ImageSource As String
        Get
            Return UC_ImageSource_Value
        End Get
        Set(value As String)
            If value = UC_ImageSource_Value Then Exit Property
            UC_ImageSource_Value = value
            NotifyPropertyChanged("UC_ImageSource")
        End Set
    End Property

    Private UC_ImageHeight_Value As Double = 28
    Public Property UC_ImageHeight As Double
        Get
            Return UC_ImageHeight_Value
        End Get
        Set(value As Double)
            If value = UC_ImageHeight_Value Then Exit Property
            UC_ImageHeight_Value = value
            NotifyPropertyChanged("UC_ImageHeight")
        End Set
    End Property

#End Region

End Class
