' Holds the display values for a settings control with a title, subtitle, status image and slider
' settings (value, range, interval, tick frequency, snap to tick). Each value is a property that
' raises PropertyChanged only when it changes. The constructor makes the control its own
' DataContext, so its XAML bindings read these properties directly. Each property is stored on its
' own and is never checked against the others.
Imports System.Windows

Public Class UC_SettingsSlider
    Implements ComponentModel.INotifyPropertyChanged

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Makes bindings inside the control resolve against this instance, not against a
        ' DataContext inherited from the parent.
        Me.DataContext = Me
    End Sub

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The name passed in must match a property name exactly for bound elements to refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub


#Region "Properties"
    'Notify Property Changed

    Private UC_Title_Value As String = String.Empty
    Property UC_Title As String
        Set(value As String)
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
    ''' Value, Minimum and Maximum all start at 0, and this class does no clamping, so setting a
    ''' value of 5 while the maximum is 0 stores 5 unchanged.
    ''' </summary>
    Private UC_Value_Value As Double = 0
    Property UC_Value As Double
        Set(value As Double)
            ' Double equality is exact, so 0.1 + 0.2 is not equal to 0.3 and would notify. NaN
            ' never equals itself, so assigning NaN raises the event every time.
            If value = UC_Value_Value Then Exit Property
            UC_Value_Value = value
            NotifyPropertyChanged("UC_Value")
        End Set
        Get
            Return UC_Value_Value
        End Get
    End Property

    Private UC_Maximum_Value As Double = 0
    Property UC_Maximum As Double
        Set(value As Double)
            ' When the range is changed from code, each bound property receives its own event, in
            ' the order the setters run.
            If value = UC_Maximum_Value Then Exit Property
            UC_Maximum_Value = value
            NotifyPropertyChanged("UC_Maximum")
        End Set
        Get
            Return UC_Maximum_Value
        End Get
    End Property

    Private UC_Minimum_Value As Double = 0
    Property UC_Minimum As Double
        Set(value As Double)
            If value = UC_Minimum_Value Then Exit Property
            UC_Minimum_Value = value
            NotifyPropertyChanged("UC_Minimum")
        End Set
        Get
            Return UC_Minimum_Value
        End Get
    End Property

    ''' <summary>
    ''' Interval and tick frequency also start at 0 until a caller assigns them.
    ''' </summary>
    Private UC_Interval_Value As Double = 0
    Property UC_Interval As Double
        Set(value As Double)
            If value = UC_Interval_Value Then Exit Property
            UC_Interval_Value = value
            NotifyPropertyChanged("UC_Interval")
        End Set
        Get
            Return UC_Interval_Value
        End Get
    End Property

    Private UC_TickFrequency_Value As Double = 0
    Property UC_TickFrequency As Double
        Set(value As Double)
            If value = UC_TickFrequency_Value Then Exit Property
            UC_TickFrequency_Value = value
            NotifyPropertyChanged("UC_TickFrequency")
        End Set
        Get
            Return UC_TickFrequency_Value
        End Get
    End Property

    ''' <summary>
    ''' False by default, so the thumb is not made to snap to ticks unless a caller enables it.
    ''' </summary>
    Private UC_IsSnapToTickEnabled_Value As Boolean = False
    Property UC_IsSnapToTickEnabled As Boolean
        Set(value As Boolean)
            If value = UC_IsSnapToTickEnabled_Value Then Exit Property
            UC_IsSnapToTickEnabled_Value = value
            NotifyPropertyChanged("UC_IsSnapToTickEnabled")
        End Set
        Get
            Return UC_IsSnapToTickEnabled_Value
        End Get
    End Property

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
    ''' Collapsed by default, so the warning image takes no space until set to Visible.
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

    ''' <summary>
    ''' The default image height is 28.
    ''' </summary>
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
