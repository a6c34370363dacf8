' Builds a WPF row element that shows a title, two subtitles, left and right images, a right-hand
' badge, a gauge, a check box and a drop-down button. The control is its own DataContext, so its
' XAML binds straight to the properties declared here. Most properties are plain CLR properties
' over private fields, and they raise PropertyChanged through NotifyPropertyChanged only when the
' value really changes. The foreground brushes and the element background are dependency
' properties instead. Mouse enter and leave animate one shared brush that serves as brdMain's
' background, and a mouse-up with a positive UC_IDOpen hands that id to the page functions.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Partial Class UC_ElementAssigned
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Bindings listen to this event; fields that are written directly, bypassing their property
    ''' setters, never raise it, so the UI keeps showing the old value.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Fade-in used on mouse enter. From and To are set in Border_MouseEnter just before each
    ''' start, so only the 0.1 s duration is fixed here.
    ''' </summary>
    Private ReadOnly enterAnim As New ColorAnimation With {
        .Duration = TimeSpan.FromSeconds(0.1),
        .AutoReverse = False
    }
    ''' <summary>
    ''' Fade-out used on mouse leave, 0.15 s, slightly slower than the fade-in. From and To are
    ''' filled in by Border_MouseLeave.
    ''' </summary>
    Private ReadOnly leaveAnim As New ColorAnimation With {
        .Duration = TimeSpan.FromSeconds(0.15),
        .AutoReverse = False
    }

    ' Ein wiederverwendbarer Brush, den wir in die Animation hängen
    Private ReadOnly hoverBrush As New SolidColorBrush(clsThememanager.Color_White)

    ''' <summary>
    ''' Backing fields for the title text block: empty text, 5 units of left and right margin, and
    ''' no wrapping, so a long title stays on one line.
    ''' </summary>
    Private UC_Title_Value As String = String.Empty
    Private UC_TitleMargin_Value As New Thickness(5, 0, 5, 0)
    Private UC_TitleWrap_Value As TextWrapping = TextWrapping.NoWrap

    ''' <summary>
    ''' Backing value for UC_BorderThickness, a uniform 1-unit border on all four sides.
    ''' </summary>
    Private UC_BorderThickness_Value As New Thickness(1)
    ''' <summary>
    ''' Auto-property with no change notification. It is read only when the mouse enters or leaves,
    ''' so switching it while the pointer is over the control has no effect until the next enter or
    ''' leave.
    ''' </summary>
    Public Property UC_ShowMouseOverEffect As Boolean = False
    ''' <summary>
    ''' Target color of the hover fade. As a public field rather than a property, it can be set only
    ''' from code, not from XAML attributes or bindings, and a new value is used from the next mouse
    ''' enter.
    ''' </summary>
    Public UC_MouseOverColor As Color = clsThememanager.Color_Default_Blue_Light3

    ''' <summary>
    ''' Background and border line brushes start as theme brushes from clsThememanager. Their
    ''' setters reject Nothing, so these fields never become null through the properties.
    ''' </summary>
    Private UC_BorderBackground_Value As SolidColorBrush = clsThememanager.White
    Private UC_BorderBrush_Value As SolidColorBrush = clsThememanager.BorderLine_GrayLight

    ''' <summary>
    ''' The left hint strip starts collapsed; its background defaults to the theme green.
    ''' </summary>
    Private UC_IsLeftHinweisBorderVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_LeftHinweisBorderBackground_Value As SolidColorBrush = clsThememanager.Default_Green

    ''' <summary>
    ''' Subtitle wraps by default, unlike the title.
    ''' </summary>
    Private UC_SubTitle_Value As String = String.Empty
    Private UC_SubTitleWrap_Value As TextWrapping = TextWrapping.Wrap
    ''' <summary>
    ''' Thickness is (left, top, right, bottom): the -2.5 top pulls the subtitle 2.5 units up toward
    ''' the title, and the +2.5 bottom gives that space back below it.
    ''' </summary>
    Private UC_SubTitleMargin_Value As New Thickness(0, -2.5, 0, 2.5)

    Private UC_SubTitle2_Value As String = String.Empty
    Private UC_SubTitle2Margin_Value As New Thickness(0, -2.5, 0, 2.5)
    ''' <summary>
    ''' Integer font size for the second subtitle; the setter accepts any value without a range
    ''' check.
    ''' </summary>
    Private UC_SubTitle2FontSize_Value As Integer = 11


    ''' <summary>
    ''' The main border starts visible, while the left image and the check box start collapsed. The
    ''' check box value defaults to True, so it shows as checked once it is made visible.
    ''' </summary>
    Private UC_IsBorderVisibility_Value As Visibility = Visibility.Visible
    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' Image paths are kept as pack URI strings, not ImageSource objects, so they pass through the
    ''' binding to the image element as text.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Private UC_ImageHeight_Value As Double = 28
    Private UC_IsChecked_Value As Boolean = True
    Private UC_IsCheckBoxVisibility_Value As Visibility = Visibility.Collapsed

    ''' <summary>
    ''' State for the right-hand subtitle and the badge border. The badge starts collapsed, and its
    ''' background and foreground both default to the same theme blue.
    ''' </summary>
    Private UC_SubTitleRight_Value As String = String.Empty
    Private UC_SubTitleRightMargin_Value As New Thickness(5, 0, 5, 0)
    Private UC_SubBorderRightText_Value As String = String.Empty
    Private UC_SubBorderRightVisible_Value As Visibility = Visibility.Collapsed
    Private UC_SubBorderRightBackcolor_Value As SolidColorBrush = clsThememanager.Default_Blue
    Private UC_SubBorderRightForeground_Value As SolidColorBrush = clsThememanager.Default_Blue
    ''' <summary>
    ''' NaN is WPF's "Auto" for a width, so a Width bound to this value sizes to its content until a
    ''' number is assigned.
    ''' </summary>
    Private UC_SubBorderRightWidth_Value As Double = Double.NaN
    Private UC_SubBorderRightMargin_Value As New Thickness(5, 0, 10, 0)

    ''' <summary>
    ''' The edit drop-down starts collapsed; its default caption is the German word for "manage".
    ''' </summary>
    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_DDBEditText_Value As String = "Verwalten"

    ''' <summary>
    ''' The sorting image starts collapsed; its visibility changes only through
    ''' UC_SortingImageVisibility.
    ''' </summary>
    Private UC_SortingImageVisibility_Value As Visibility = Visibility.Collapsed

    ''' <summary>
    ''' The right image defaults to its own pack URI string and a height of 28, with 5 units of
    ''' right margin that keep it off the edge.
    ''' </summary>
    Private UC_IsImageRightVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_ImageSourceRight_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"
    Private UC_ImageRightHeight_Value As Double = 28
    Private UC_ImageRightMargin_Value As New Thickness(0, 0, 5, 0)

    ''' <summary>
    ''' The gauge starts collapsed at 0. UC_GaugeValue does not clamp values, so any range limit has
    ''' to come from the bound gauge element.
    ''' </summary>
    Private UC_IsGaugeVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_GaugeValue_Value As Double = 0
    ''' <summary>
    ''' Ids read by brdMain_MouseUp. Only values above 0 trigger anything, and the default of 0
    ''' leaves the click inert.
    ''' </summary>
    Public UC_IDOpen As Long
    Public UC_IDOpenDataID As Long

    ''' <summary>
    ''' Public handle to the XAML drop-down button, so owners can fill or wire it from outside the
    ''' control.
    ''' </summary>
    Public ObjDDB As MahApps.Metro.Controls.DropDownButton
    ''' <summary>
    ''' Public backing field for UC_EditTag. Writing it directly skips the change notification that
    ''' the property setter raises.
    ''' </summary>
    Public UC_EditTag_Value As String = String.Empty

    ''' <summary>
    ''' InitializeComponent must run first: before it, the named elements DDB and brdMain are
    ''' Nothing, and the next three lines would fail or store Nothing.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        DataContext = Me   ' WICHTIG: bind to this UserControl
        ' Copies the generated field for the named element into the public ObjDDB field, so
        ' callers reach the same button instance.
        ObjDDB = DDB
        ' Replaces any background brdMain got from XAML with the one hover brush. Both hover
        ' handlers animate that brush, so the color change appears on brdMain.
        brdMain.Background = hoverBrush
    End Sub

    ''' <summary>
    ''' With CallerMemberName, each setter that calls this with no argument passes its own name, for
    ''' example "UC_Title". The event's property name therefore always matches the binding path, as
    ''' long as the call stays inside the setter.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Property UC_Title() As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal. Setting Nothing when the title
            ' is empty raises no event and leaves the empty string in place; the same holds for
            ' every String property here.
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitle() As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitle2() As String
        Get
            Return UC_SubTitle2_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitle2_Value Then
                UC_SubTitle2_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property UC_SubBorderRightVisible() As Visibility
        Get
            Return UC_SubBorderRightVisible_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_SubBorderRightVisible_Value Then
                UC_SubBorderRightVisible_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubBorderRightText() As String
        Get
            Return UC_SubBorderRightText_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubBorderRightText_Value Then
                UC_SubBorderRightText_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubBorderRightWidth() As Double
        Get
            Return UC_SubBorderRightWidth_Value
        End Get
        Set(ByVal value As Double)
            ' NaN is never equal to anything, itself included. While the width is NaN, assigning
            ' NaN again still passes this check and raises PropertyChanged each time.
            If value <> UC_SubBorderRightWidth_Value Then
                UC_SubBorderRightWidth_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubBorderRightBackcolor() As SolidColorBrush
        Get
            Return UC_SubBorderRightBackcolor_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            ' Brushes are compared by reference. A new brush instance with the same color still
            ' notifies, while Nothing is silently ignored and the old brush stays. The other
            ' SolidColorBrush setters below follow the same rule.
            If value IsNot Nothing AndAlso Not Object.ReferenceEquals(value, UC_SubBorderRightBackcolor_Value) Then
                UC_SubBorderRightBackcolor_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubBorderRightForeground() As SolidColorBrush
        Get
            Return UC_SubBorderRightForeground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            If value IsNot Nothing AndAlso Not Object.ReferenceEquals(value, UC_SubBorderRightForeground_Value) Then
                UC_SubBorderRightForeground_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubBorderRightMargin() As Thickness
        Get
            Return UC_SubBorderRightMargin_Value
        End Get
        Set(ByVal value As Thickness)
            ' Thickness compares by value over all four sides, so assigning an equal new Thickness
            ' raises no event.
            If Not value = UC_SubBorderRightMargin_Value Then
                UC_SubBorderRightMargin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitleRight() As String
        Get
            Return UC_SubTitleRight_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitleRight_Value Then
                UC_SubTitleRight_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backed by a dependency property rather than a field, so it can be styled, animated or bound
    ''' as a target. Changes reach bindings through the WPF property system, not through
    ''' PropertyChanged.
    ''' </summary>
    Public Property UC_SubTitleRightForeground As Brush
        Get
            Return DirectCast(GetValue(UC_SubTitleRightForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_SubTitleRightForegroundProperty, value)
        End Set
    End Property


    Public Property UC_SubTitleRightMargin() As Thickness
        Get
            Return UC_SubTitleRightMargin_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_SubTitleRightMargin_Value Then
                UC_SubTitleRightMargin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property UC_EditTag() As String
        Get
            Return UC_EditTag_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_EditTag_Value Then
                UC_EditTag_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsChecked() As Boolean
        Get
            Return UC_IsChecked_Value
        End Get
        Set(ByVal value As Boolean)
            If value <> UC_IsChecked_Value Then
                UC_IsChecked_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_BorderThickness() As Thickness
        Get
            Return UC_BorderThickness_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_BorderThickness_Value Then
                UC_BorderThickness_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_DDBEditText() As String
        Get
            Return UC_DDBEditText_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_DDBEditText_Value Then
                UC_DDBEditText_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visibility is an enum, so &lt;&gt; compares enum values; only a real change between Visible,
    ''' Hidden and Collapsed notifies.
    ''' </summary>
    Public Property UC_IsGaugeVisibility() As Visibility
        Get
            Return UC_IsGaugeVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsGaugeVisibility_Value Then
                UC_IsGaugeVisibility_Value = value
                NotifyPropertyChanged()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Exact Double comparison: 0.1 + 0.2 and 0.3 differ in floating point, so an assignment like
    ''' that counts as a change and notifies.
    ''' </summary>
    Public Property UC_GaugeValue() As Double
        Get
            Return UC_GaugeValue_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_GaugeValue_Value Then
                UC_GaugeValue_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsEditDDBVisibility() As Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsCheckBoxVisibility() As Visibility
        Get
            Return UC_IsCheckBoxVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsCheckBoxVisibility_Value Then
                UC_IsCheckBoxVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsLeftHinweisBorderVisibility() As Visibility
        Get
            Return UC_IsLeftHinweisBorderVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsLeftHinweisBorderVisibility_Value Then
                UC_IsLeftHinweisBorderVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_ImageSource() As String
        Get
            Return UC_ImageSource_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsImageVisibility() As Visibility
        Get
            Return UC_IsImageVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsImageVisibility_Value Then
                UC_IsImageVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_ImageHeight() As Double
        Get
            Return UC_ImageHeight_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_ImageSourceRight() As String
        Get
            Return UC_ImageSourceRight_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_ImageSourceRight_Value Then
                UC_ImageSourceRight_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsImageRightVisibility() As Visibility
        Get
            Return UC_IsImageRightVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsImageRightVisibility_Value Then
                UC_IsImageRightVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_ImageRightHeight() As Double
        Get
            Return UC_ImageRightHeight_Value
        End Get
        Set(ByVal value As Double)
            If value <> UC_ImageRightHeight_Value Then
                UC_ImageRightHeight_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_ImageRightMargin() As Thickness
        Get
            Return UC_ImageRightMargin_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_ImageRightMargin_Value Then
                UC_ImageRightMargin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SortingImageVisibility() As Visibility
        Get
            Return UC_SortingImageVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_SortingImageVisibility_Value Then
                UC_SortingImageVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_IsBorderVisibility() As Visibility
        Get
            Return UC_IsBorderVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsBorderVisibility_Value Then
                UC_IsBorderVisibility_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dependency property wrapper for the element background. Unlike UC_BorderBackground, it
    ''' accepts Nothing and any Brush type.
    ''' </summary>
    Public Property UC_ElementBackground As Brush
        Get
            Return DirectCast(GetValue(UC_ElementBackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_ElementBackgroundProperty, value)
        End Set
    End Property


    Public Property UC_LeftHinweisBorderBackground() As SolidColorBrush
        Get
            Return UC_LeftHinweisBorderBackground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            If value IsNot Nothing AndAlso Not Object.ReferenceEquals(value, UC_LeftHinweisBorderBackground_Value) Then
                UC_LeftHinweisBorderBackground_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_BorderBackground() As SolidColorBrush
        Get
            Return UC_BorderBackground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            If value IsNot Nothing AndAlso Not Object.ReferenceEquals(value, UC_BorderBackground_Value) Then
                UC_BorderBackground_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_BorderBrush() As SolidColorBrush
        Get
            Return UC_BorderBrush_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            If value IsNot Nothing AndAlso Not Object.ReferenceEquals(value, UC_BorderBrush_Value) Then
                UC_BorderBrush_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property UC_SubTitleForeground As Brush
        Get
            Return DirectCast(GetValue(UC_SubTitleForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_SubTitleForegroundProperty, value)
        End Set
    End Property


    Public Property UC_TitleWrap() As TextWrapping
        Get
            Return UC_TitleWrap_Value
        End Get
        Set(ByVal value As TextWrapping)
            If value <> UC_TitleWrap_Value Then
                UC_TitleWrap_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitleWrap() As TextWrapping
        Get
            Return UC_SubTitleWrap_Value
        End Get
        Set(ByVal value As TextWrapping)
            If value <> UC_SubTitleWrap_Value Then
                UC_SubTitleWrap_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    Public Property UC_SubTitle2Foreground As Brush
        Get
            Return DirectCast(GetValue(UC_SubTitle2ForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_SubTitle2ForegroundProperty, value)
        End Set
    End Property


    Public Property UC_TitleMargin() As Thickness
        Get
            Return UC_TitleMargin_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_TitleMargin_Value Then
                UC_TitleMargin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitleMargin() As Thickness
        Get
            Return UC_SubTitleMargin_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_SubTitleMargin_Value Then
                UC_SubTitleMargin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_SubTitle2Margin() As Thickness
        Get
            Return UC_SubTitle2Margin_Value
        End Get
        Set(ByVal value As Thickness)
            If Not value = UC_SubTitle2Margin_Value Then
                UC_SubTitle2Margin_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property UC_SubTitle2FontSize() As Integer
        Get
            Return UC_SubTitle2FontSize_Value
        End Get
        Set(ByVal value As Integer)
            If value <> UC_SubTitle2FontSize_Value Then
                UC_SubTitle2FontSize_Value = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property UC_TitleForeground As Brush
        Get
            Return DirectCast(GetValue(UC_TitleForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(UC_TitleForegroundProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Each default brush is created once, when the class is first used, and that single instance
    ''' is shared by every UC_ElementAssigned until a value is set. AffectsRender makes WPF redraw
    ''' the control after each change.
    ''' </summary>
    Public Shared ReadOnly UC_TitleForegroundProperty As DependencyProperty =
        DependencyProperty.Register("UC_TitleForeground", GetType(Brush), GetType(UC_ElementAssigned),
                                    New FrameworkPropertyMetadata(New SolidColorBrush(Color.FromRgb(64, 64, 64)),
                                                                  FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared ReadOnly UC_SubTitleForegroundProperty As DependencyProperty =
        DependencyProperty.Register("UC_SubTitleForeground", GetType(Brush), GetType(UC_ElementAssigned),
                                    New FrameworkPropertyMetadata(New SolidColorBrush(Color.FromRgb(145, 156, 171)),
                                                                  FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared ReadOnly UC_SubTitle2ForegroundProperty As DependencyProperty =
        DependencyProperty.Register("UC_SubTitle2Foreground", GetType(Brush), GetType(UC_ElementAssigned),
                                    New FrameworkPropertyMetadata(New SolidColorBrush(Color.FromRgb(145, 156, 171)),
                                                                  FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Default element background is RGB 228, 228, 231, which is shared in the same way by all
    ''' instances.
    ''' </summary>
    Public Shared ReadOnly UC_ElementBackgroundProperty As DependencyProperty =
       DependencyProperty.Register("UC_ElementBackground", GetType(Brush), GetType(UC_ElementAssigned),
                                   New FrameworkPropertyMetadata(New SolidColorBrush(Color.FromRgb(228, 228, 231)),
                                                                 FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared ReadOnly UC_SubTitleRightForegroundProperty As DependencyProperty =
       DependencyProperty.Register("UC_SubTitleRightForeground", GetType(Brush), GetType(UC_ElementAssigned),
                                   New FrameworkPropertyMetadata(New SolidColorBrush(Color.FromRgb(64, 64, 64)),
                                                                 FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' sender is cast to Border, so this handler works only when attached to a Border element; any
    ''' other sender throws InvalidCastException.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        If Me.UC_ShowMouseOverEffect = True Then
            ' From is fixed at the theme white instead of the brush's current color. Re-entering
            ' during a fade-out therefore jumps to white before fading in again.
            enterAnim.From = clsThememanager.Color_White
            enterAnim.To = Me.UC_MouseOverColor
            ' BeginAnimation replaces whatever animation is running on the brush's Color. The
            ' default FillBehavior HoldEnd keeps the hover color after the 0.1 s run until the
            ' leave animation takes over.
            hoverBrush.BeginAnimation(SolidColorBrush.ColorProperty, enterAnim)

            ' The hand cursor is set only while the effect is on. With UC_ShowMouseOverEffect
            ' False, the cursor and the color stay untouched.
            CType(sender, Border).Cursor = Cursors.Hand
        End If
    End Sub

    ''' <summary>
    ''' Mirror of Border_MouseEnter: it runs only when UC_ShowMouseOverEffect is True at the moment
    ''' the pointer leaves.
    ''' </summary>
    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        If Me.UC_ShowMouseOverEffect = True Then

            ' Starts from UC_MouseOverColor even if the enter fade has not finished, so a quick
            ' pass jumps to the full hover color before fading back to white.
            leaveAnim.From = Me.UC_MouseOverColor
            leaveAnim.To = clsThememanager.Color_White
            hoverBrush.BeginAnimation(SolidColorBrush.ColorProperty, leaveAnim)

            ' Restores the standard arrow cursor on the same Border that received the hand cursor
            ' on enter.
            CType(sender, Border).Cursor = Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' The button is not checked, so releasing any mouse button over the main border runs this.
    ''' </summary>
    Private Sub brdMain_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Zero or negative ids do nothing. For example, with UC_IDOpen = 5 and UC_IDOpenDataID =
        ' 12, the handler calls ClosePage("", 5) and then MakeFunction(5, "12").
        If UC_IDOpen > 0 Then
            Dim cls As New ClsDynamicFunctions
            ' The page for this id is closed first, and the function for the same id is started
            ' afterwards, so the two steps run in that order on every click.
            cls.ClosePage("", UC_IDOpen)

            ' A data id above 0 is passed to MakeFunction as its decimal text; otherwise an empty
            ' string is passed in its place.
            If UC_IDOpenDataID > 0 Then
                MakeFunction(UC_IDOpen, CStr(UC_IDOpenDataID))
            Else
                MakeFunction(UC_IDOpen, "")
            End If
        End If

    End Sub

End Class
