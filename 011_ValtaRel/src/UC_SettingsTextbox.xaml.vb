' Holds the display values for a settings control with a title, subtitle and optional status
' image. Each value is a property that raises PropertyChanged only when it changes, and the
' constructor makes the control its own DataContext so its XAML binds to these properties.
Imports System.Windows

Public Class UC_SettingsTextbox
    Implements ComponentModel.INotifyPropertyChanged

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Bindings in the control then resolve against this instance rather than an inherited
        ' DataContext.
        Me.DataContext = Me
    End Sub

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Setters pass their own property name, and it must match exactly for bindings to refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub


#Region "Properties"
    'Notify Property Changed

    Private UC_Title_Value As String = String.Empty
    Property UC_Title As String
        Set(value As String)
            ' Nothing and String.Empty compare equal in VB, so swapping one for the other raises
            ' no event.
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
    ''' Collapsed hides the image and frees its layout space until Visible is assigned.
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
    ''' Exact Double comparison decides whether the event fires. The default height is 28.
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
