' A WPF user control that shows a bordered table entry with a title, up to five column headers, an
' info text, two subtitle lines, a lower-right text, an optional image, a checkbox and colour
' settings. The display values sit in backing fields behind properties that raise PropertyChanged
' on each real change, and the constructor makes the control its own DataContext so its XAML binds
' straight to them. A mouse-up on the main border uses the public UC_IDOpen and UC_IDOpenDataID
' fields to call ClosePage and then MakeFunction. When UC_ShowMouseOverEffect is set, the enter
' and leave handlers animate one shared brush between white and UC_MouseOverColor.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class UC_ElementTable
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Every setter below raises this event through NotifyPropertyChanged with its own property
    ''' name as a string, so renaming a property without changing that string silently breaks the
    ''' binding update.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' This is a plain auto-property with no change notification. The hover handlers read it each
    ''' time the mouse enters or leaves, so changing it takes effect at the next hover.
    ''' </summary>
    Property UC_ShowMouseOverEffect As Boolean = False
    ''' <summary>
    ''' One brush is shared by both hover handlers and reused on every hover. Each BeginAnimation
    ''' call replaces the colour animation already running on it.
    ''' </summary>
    Dim AniBrush2 As System.Windows.Media.SolidColorBrush = New SolidColorBrush()
    ''' <summary>
    ''' This field initializer runs before the constructor body, so it runs before
    ''' InitializeComponent and before the control has a parent. FindResource can then only find the
    ''' key in application-level resources and throws if the key is missing there. The same holds
    ''' for the other FindResource initializers below.
    ''' </summary>
    Public UC_MouseOverColor As System.Windows.Media.Color = FindResource("Color_Default_Blue_Light3")
    ''' <summary>
    ''' The info argument must match the public property name exactly, because bindings match on
    ''' that string.
    ''' </summary>
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    ''' <summary>
    ''' InitializeComponent loads the XAML first. Setting DataContext to the control itself
    ''' afterwards lets bindings such as {Binding UC_Title} resolve against these properties without
    ''' a source or ElementName.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.

        InitializeComponent()


        '*** Setzt den DataContext auf das eigene UserControl
        DataContext = Me
    End Sub

    '*** Überschift
    Private UC_Title_Value As String = String.Empty
    ''' <summary>
    ''' In Visual Basic, the &lt;&gt; operator on strings treats Nothing as equal to an empty
    ''' string. Setting Nothing while the value is "" therefore raises no notification and keeps "".
    ''' The same holds for every string property here.
    ''' </summary>
    Property UC_Title() As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The column header properties UC_Title_Col1 to UC_Title_Col5 and UC_Title_Info follow the
    ''' same pattern: they default to an empty string and notify only on a real change.
    ''' </summary>
    Private UC_Title_Col1_Value As String = String.Empty
    Property UC_Title_Col1() As String
        Get
            Return UC_Title_Col1_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Col1_Value Then
                UC_Title_Col1_Value = value
                NotifyPropertyChanged("UC_Title_Col1")
            End If
        End Set
    End Property
    Private UC_Title_Col2_Value As String = String.Empty
    Property UC_Title_Col2() As String
        Get
            Return UC_Title_Col2_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Col2_Value Then
                UC_Title_Col2_Value = value
                NotifyPropertyChanged("UC_Title_Col2")
            End If
        End Set
    End Property
    Private UC_Title_Col3_Value As String = String.Empty
    Property UC_Title_Col3() As String
        Get
            Return UC_Title_Col3_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Col3_Value Then
                UC_Title_Col3_Value = value
                NotifyPropertyChanged("UC_Title_Col3")
            End If
        End Set
    End Property
    Private UC_Title_Col4_Value As String = String.Empty
    Property UC_Title_Col4() As String
        Get
            Return UC_Title_Col4_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Col4_Value Then
                UC_Title_Col4_Value = value
                NotifyPropertyChanged("UC_Title_Col4")
            End If
        End Set
    End Property
    Private UC_Title_Col5_Value As String = String.Empty
    Property UC_Title_Col5() As String
        Get
            Return UC_Title_Col5_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Col5_Value Then
                UC_Title_Col5_Value = value
                NotifyPropertyChanged("UC_Title_Col5")
            End If
        End Set
    End Property
    Private UC_Title_Info_Value As String = String.Empty
    Property UC_Title_Info() As String
        Get
            Return UC_Title_Info_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Title_Info_Value Then
                UC_Title_Info_Value = value
                NotifyPropertyChanged("UC_Title_Info")
            End If
        End Set
    End Property

    '*** Unter/Beschreibungstext
    Private UC_SubTitle_Value As String = String.Empty
    Property UC_SubTitle() As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property

    '*** Unter/Beschreibungstext 2. Zeile
    Private UC_SubTitle2_Value As String = String.Empty
    Property UC_SubTitle2() As String
        Get
            Return UC_SubTitle2_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitle2_Value Then
                UC_SubTitle2_Value = value
                NotifyPropertyChanged("UC_SubTitle2")
            End If
        End Set
    End Property

    '*** Unten rechts angezeigter Text
    Private UC_SubBorderRightText_Value As String = String.Empty
    Property UC_SubBorderRightText() As String
        Get
            Return UC_SubBorderRightText_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubBorderRightText_Value Then
                UC_SubBorderRightText_Value = value
                NotifyPropertyChanged("UC_SubBorderRightText")
            End If
        End Set
    End Property
    Private UC_SubTitleRight_Value As String = String.Empty
    Property UC_SubTitleRight() As String
        Get
            Return UC_SubTitleRight_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitleRight_Value Then
                UC_SubTitleRight_Value = value
                NotifyPropertyChanged("UC_SubTitleRight")
            End If
        End Set
    End Property


    '//Mit was wurde ausgewählt?
    Public UC_IDOpen As Long
    ''' <summary>
    ''' These are public fields, not properties, so they raise no change notification and cannot
    ''' serve as binding sources. Code must assign them directly before the user clicks.
    ''' </summary>
    Public UC_IDOpenDataID As Long


    '*** Neue Seite in Reiter öffnen
    Private Sub brdMain_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The handler ignores which mouse button was released. Any button-up on the border
        ' triggers it, and a UC_IDOpen of zero or less makes the click do nothing.
        If UC_IDOpen > 0 Then


            Dim NewClass As New ClsDynamicFunctions

            ' ClosePage is called with an empty string and the target ID before the new page is
            ' requested, so the close always comes before the open.
            NewClass.ClosePage("", UC_IDOpen)

            '** Öffnet die neue Seite und übergibt die UC_IDOpenDataID + UC_IDOpen 
            If UC_IDOpenDataID > 0 Then
                ' Only a positive data ID is passed on. For example, UC_IDOpen = 5 with
                ' UC_IDOpenDataID = 12 leads to MakeFunction(5, 12), while UC_IDOpenDataID = 0
                ' leads to MakeFunction(5, "").
                MakeFunction(UC_IDOpen, UC_IDOpenDataID)
            Else
                MakeFunction(UC_IDOpen, "")
            End If
        End If

    End Sub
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
    ''' <summary>
    ''' The checkbox starts checked, so the first assignment of True raises no PropertyChanged.
    ''' </summary>
    Private UC_IsChecked_Value As Boolean = True
    ''' <summary>
    ''' Thickness is a structure, so &lt;&gt; compares all four sides by value. Setting an equal new
    ''' Thickness(1) raises nothing.
    ''' </summary>
    Property UC_BorderThickness As Thickness
        Get
            Return UC_BorderThickness_Value
        End Get
        Set(value As Thickness)
            If value <> UC_BorderThickness_Value Then
                UC_BorderThickness_Value = value
                NotifyPropertyChanged("UC_BorderThickness")
            End If
        End Set
    End Property
    Private UC_BorderThickness_Value As Thickness = New Thickness(1)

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
    ''' The default button text is German for "manage". It is a literal rather than a resource, so
    ''' it will not follow a language change.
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
    ''' The edit control, lower-right box, checkbox, image and sorting image all start collapsed.
    ''' Only the border is visible by default.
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
            If value <> UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                NotifyPropertyChanged("UC_ImageHeight")
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is a height in device-independent units and defaults to 28. Equality is exact Double
    ''' comparison, so any tiny difference counts as a change.
    ''' </summary>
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
    ''' This is a pack URI into the ValtaRel assembly's resources. The string reaches the view
    ''' unchanged and is only turned into an image by the binding.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"

    Property UC_ElementBackground As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(value As SolidColorBrush)
            ' A null brush is ignored. Brushes are compared through ToString, which for a
            ' SolidColorBrush yields its colour text such as #FF1E90FF, so two brushes of the same
            ' colour count as equal even if other settings such as Opacity differ.
            If Not IsNothing(value) AndAlso value.ToString <> UC_ElementBackground_Value.ToString Then
                ' The stored brush is rebuilt from the colour string, so it is always a new,
                ' unfrozen instance carrying only the colour. Later changes to the caller's brush
                ' do not reach this control. The other brush setters do the same.
                UC_ElementBackground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_ElementBackground")
            End If
        End Set
    End Property
    ''' <summary>
    ''' This initializer needs the resource to be a SolidColorBrush. A resource of any other Brush
    ''' type fails the cast when the control is constructed.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = FindResource("BorderLine_GrayLight")
    '*** Eigenschaften Unten rechts
    Property UC_SubBorderRightBackcolor As SolidColorBrush
        Get
            Return UC_SubBorderRightBackcolor_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubBorderRightBackcolor_Value.ToString Then
                UC_SubBorderRightBackcolor_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_SubBorderRightBackcolor")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Background and foreground of the lower-right box both start as the same shared
    ''' clsThememanager brush. Text set there without changing one of them is drawn in the same
    ''' colour as its background.
    ''' </summary>
    Private UC_SubBorderRightBackcolor_Value As SolidColorBrush = clsThememanager.Default_Blue
    Property UC_SubBorderRightForeground As SolidColorBrush
        Get
            Return UC_SubBorderRightForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubBorderRightForeground_Value.ToString Then
                UC_SubBorderRightForeground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_SubBorderRightForeground")
            End If
        End Set
    End Property
    Private UC_SubBorderRightForeground_Value As SolidColorBrush = clsThememanager.Default_Blue
    '*** Eigenschaften UC_SubTitle
    Property UC_SubTitleForeground As SolidColorBrush
        Get
            Return UC_SubTitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubTitleForeground_Value.ToString Then
                UC_SubTitleForeground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_SubTitleForeground")
            End If
        End Set
    End Property
    Private UC_SubTitleForeground_Value As SolidColorBrush = FindResource("Default_SlateGray_Subtitle")

    Property UC_SubTitleWrap As TextWrapping
        Get
            Return UC_SubTitleWrap_Value
        End Get
        Set(value As TextWrapping)
            ' TextWrapping is a value type, so IsNothing is always False here and only the
            ' ToString comparison decides. For example, Wrap becomes "Wrap" and NoWrap becomes
            ' "NoWrap".
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubTitleWrap_Value.ToString Then
                UC_SubTitleWrap_Value = value

                NotifyPropertyChanged("UC_SubTitleWrap")
            End If
        End Set
    End Property
    Private UC_SubTitleWrap_Value As TextWrapping = TextWrapping.Wrap

    Property UC_SubTitle2Foreground As SolidColorBrush
        Get
            Return UC_SubTitle2Foreground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubTitle2Foreground_Value.ToString Then
                UC_SubTitle2Foreground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_SubTitle2Foreground")
            End If
        End Set
    End Property
    Private UC_SubTitle2Foreground_Value As SolidColorBrush = clsThememanager.Default_Red
    '*** Eigenschaften UC_Titel
    Property UC_TitleMargin As Thickness
        Get
            Return UC_TitleMargin_Value
        End Get
        Set(value As Thickness)
            ' For a Thickness, ToString gives the side values in text form, such as "5,0,5,0", so
            ' the comparison is by value. IsNothing never applies to a structure.
            If Not IsNothing(value) AndAlso value.ToString <> UC_TitleMargin_Value.ToString Then
                UC_TitleMargin_Value = value

                NotifyPropertyChanged("UC_TitleMargin")
            End If
        End Set
    End Property
    Private UC_TitleMargin_Value As Thickness = New Thickness(5, 0, 5, 0)

    Property UC_TitleForeground As SolidColorBrush
        Get
            Return UC_TitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_TitleForeground_Value.ToString Then
                UC_TitleForeground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_TitleForeground")
            End If
        End Set
    End Property
    Private UC_TitleForeground_Value As SolidColorBrush = clsThememanager.Default_Black
    Property UC_SubTitleRightForeground As SolidColorBrush
        Get
            Return UC_SubTitleRightForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_SubTitleRightForeground_Value.ToString Then
                UC_SubTitleRightForeground_Value = New BrushConverter().ConvertFromString(value.ToString)

                NotifyPropertyChanged("UC_SubTitleRightForeground")
            End If
        End Set
    End Property
    Private UC_SubTitleRightForeground_Value As SolidColorBrush = clsThememanager.Default_Black


    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        ' The hover effect works only when UC_ShowMouseOverEffect is True. Otherwise the border
        ' keeps whatever background it had.
        If UC_ShowMouseOverEffect = True Then
            '--- Erzeugt einen Hover Effekt
            Dim brd = CType(sender, Border)

            ' The animation runs for 0.1 s from the application's white colour resource to
            ' UC_MouseOverColor. From is set explicitly, so a leave animation still running jumps
            ' back to white instead of continuing smoothly.
            Dim aniColor As New System.Windows.Media.Animation.ColorAnimation With {
                    .Duration = TimeSpan.FromSeconds(0.1),
                    .AutoReverse = False,
                    .From = FindResource("Color_ConstantWhite"),
                    .To = UC_MouseOverColor
            }
            ' The animation runs on the shared brush, not on the border. Any other element showing
            ' AniBrush2 changes colour with it.
            AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, aniColor)
            ' Here the border's background is replaced with the shared brush. Neither handler
            ' keeps the previous background, so after the first hover the border keeps the
            ' animated brush.
            brd.Background = AniBrush2
            If UC_ShowMouseOverEffect = True Then
                Me.Cursor = System.Windows.Input.Cursors.Hand
            End If
        End If
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        ' The check is repeated here, so turning the effect off while the mouse is over the border
        ' leaves the border on the hover colour.
        If UC_ShowMouseOverEffect = True Then
            Dim brd = CType(sender, Border)


            ' The fade back is 0.15 s, a little slower than the fade in. It starts at
            ' UC_MouseOverColor even if the enter animation had not finished.
            Dim aniColor As New System.Windows.Media.Animation.ColorAnimation With {
                    .Duration = TimeSpan.FromSeconds(0.15),
                    .AutoReverse = False,
                    .From = UC_MouseOverColor,
                    .To = FindResource("Color_ConstantWhite")
            }
            AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, aniColor)

            ' Reassigning the same shared brush keeps the border on the animated brush, which ends
            ' on the white colour resource rather than on the border's original background.
            brd.Background = AniBrush2
        End If
    End Sub

End Class
