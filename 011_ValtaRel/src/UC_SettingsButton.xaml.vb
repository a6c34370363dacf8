' Holds the display values for a settings control (title, subtitle, a status image and a group of
' button settings) as properties that raise PropertyChanged only when a new value differs from the
' stored one. The constructor makes the control its own DataContext, so bindings in its XAML read
' these properties, and assigning any of them from code refreshes the view through
' NotifyPropertyChanged. Three plain public string fields sit beside the properties and never
' notify.
Imports System.Windows

Partial Public Class UC_SettingsButton
    Implements ComponentModel.INotifyPropertyChanged

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Set after InitializeComponent so that bindings inside the control resolve against its
        ' own properties instead of a DataContext inherited from the parent.
        Me.DataContext = Me
    End Sub

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every setter passes its own property name here, and the text must match the property name
    ''' exactly, or bindings ignore the event. With no subscribers, RaiseEvent does nothing.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub


#Region "Properties"
    'Notify Property Changed

    Private UC_Title_Value As String = String.Empty
    Property UC_Title As String
        Set(value As String)
            ' VB string comparison treats Nothing as equal to String.Empty, so assigning Nothing
            ' while the value is still empty exits here and raises no event.
            If value = UC_Title_Value Then Exit Property
            UC_Title_Value = value
            NotifyPropertyChanged("UC_Title")
        End Set
        Get
            Return UC_Title_Value
        End Get
    End Property

    Private UC_SubTitle_Value As String = String.Empty
    Property UC_SubTitle As String
        Set(value As String)
            If value = UC_SubTitle_Value Then Exit Property
            UC_SubTitle_Value = value
            NotifyPropertyChanged("UC_SubTitle")
        End Set
        Get
            Return UC_SubTitle_Value
        End Get
    End Property

    ''' <summary>
    ''' The starting brush comes from the shared theme class, so a control that never sets a
    ''' background shows that theme colour.
    ''' </summary>
    Private UC_ButtonBackground_Value As Media.SolidColorBrush = clsThememanager.Default_Blue
    Property UC_ButtonBackground As Media.SolidColorBrush
        Set(value As Media.SolidColorBrush)
            ' A Nothing brush is ignored and the current background stays in place.
            If IsNothing(value) = True Then Exit Property
            ' Brushes are compared by their colour text, for example "#FF0000FF", so a different
            ' brush object with the same colour counts as unchanged and raises no event.
            If value.ToString = UC_ButtonBackground_Value.ToString Then Exit Property
            ' A new brush is built from the colour string, so the stored brush is a separate
            ' object from the one the caller passed in.
            UC_ButtonBackground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
            NotifyPropertyChanged("UC_ButtonBackground")
        End Set
        Get
            Return UC_ButtonBackground_Value
        End Get
    End Property

    ''' <summary>
    ''' The default button text until a caller assigns another.
    ''' </summary>
    Private UC_ButtonValue_Value As String = "Ausführen"
    Property UC_ButtonValue As String
        Set(value As String)
            If value = UC_ButtonValue_Value Then Exit Property
            UC_ButtonValue_Value = value
            NotifyPropertyChanged("UC_ButtonValue")
        End Set
        Get
            Return UC_ButtonValue_Value
        End Get
    End Property

    Private UC_ButtonTag_Value As String = "/ValtaRel;component/Medien/Icons/save_continue2_16px.png"
    Property UC_ButtonTag As String
        Set(value As String)
            If value = UC_ButtonTag_Value Then Exit Property
            UC_ButtonTag_Value = value
            NotifyPropertyChanged("UC_ButtonTag")
        End Set
        Get
            Return UC_ButtonTag_Value
        End Get
    End Property

    ''' <summary>
    ''' A single value gives all four sides 1.8, and the equality check below compares all four
    ''' sides.
    ''' </summary>
    Private UC_ButtonBorderThickness_Value As New Thickness(1.8)
    Property UC_ButtonBorderThickness As Thickness
        Set(value As Thickness)
            If value = UC_ButtonBorderThickness_Value Then Exit Property
            UC_ButtonBorderThickness_Value = value
            NotifyPropertyChanged("UC_ButtonBorderThickness")
        End Set
        Get
            Return UC_ButtonBorderThickness_Value
        End Get
    End Property

    ''' <summary>
    ''' Starts at 0 because no initial value is given.
    ''' </summary>
    Private UC_ButtonMinWidth_Value As Long
    Property UC_ButtonMinWidth As Long
        Set(value As Long)
            If value = UC_ButtonMinWidth_Value Then Exit Property
            UC_ButtonMinWidth_Value = value
            NotifyPropertyChanged("UC_ButtonMinWidth")
        End Set
        Get
            Return UC_ButtonMinWidth_Value
        End Get
    End Property

    ''' <summary>
    ''' These three are fields, not properties, so changing them raises no PropertyChanged, and WPF
    ''' data binding cannot target them.
    ''' </summary>
    Public UC_Settings_Function As String = String.Empty

    Public UC_Settings_FieldValueWert As String = String.Empty

    Public UC_Settings_Value As String = String.Empty

    ''' <summary>
    ''' The default is a pack URI that points to an icon inside the application's own resources.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Property UC_ImageSource As String
        Set(value As String)
            If value = UC_ImageSource_Value Then Exit Property
            UC_ImageSource_Value = value
            NotifyPropertyChanged("UC_ImageSource")
        End Set
        Get
            Return UC_ImageSource_Value
        End Get
    End Property

    ''' <summary>
    ''' The image stays collapsed, taking no layout space, until a caller sets this to Visible.
    ''' </summary>
    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed
    Property UC_IsImageVisibility As Visibility
        Set(value As Visibility)
            If value = UC_IsImageVisibility_Value Then Exit Property
            UC_IsImageVisibility_Value = value
            NotifyPropertyChanged("UC_IsImageVisibility")
        End Set
        Get
            Return UC_IsImageVisibility_Value
        End Get
    End Property

    Private UC_ImageHeight_Value As Double = 28
    Property UC_ImageHeight As Double
        Set(value As Double)
            If value = UC_ImageHeight_Value Then Exit Property
            UC_ImageHeight_Value = value
            NotifyPropertyChanged("UC_ImageHeight")
        End Set
        Get
            Return UC_ImageHeight_Value
        End Get
    End Property
#End Region
End Class
