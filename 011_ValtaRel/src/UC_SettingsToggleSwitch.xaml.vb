' A WPF user control exposes a title, subtitle, on/off state and an optional image as properties,
' and makes itself its own DataContext so its XAML can bind to them. Each setter stores a value
' only when it differs from the current one. It then raises PropertyChanged with the property's
' name, which is how bound elements refresh. Three public string fields carry extra settings data
' but raise no notifications.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation

Public Class UC_SettingsToggleSwitch
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name passed in must match the property name exactly, or bindings on that property will
    ''' not refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title As String
        Get
            Return (UC_Title_Value)
        End Get
        Set(ByVal value As String)
            ' This skips redundant notifications. VB string comparison treats Nothing as equal to
            ' an empty string, so assigning Nothing over "" stores nothing and raises nothing.
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property

    Private UC_SubTitle_Value As String = String.Empty
    Public Property UC_SubTitle As String
        Get
            Return (UC_SubTitle_Value)
        End Get
        Set(ByVal value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property

    Private UC_IsOn_Value As Boolean = False
    Public Property UC_IsOn As Boolean
        Get
            Return (UC_IsOn_Value)
        End Get
        Set(ByVal value As Boolean)
            If value <> UC_IsOn_Value Then
                UC_IsOn_Value = value
                NotifyPropertyChanged("UC_IsOn")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default is Collapsed, so the image takes no layout space until a caller sets
    ''' UC_IsImageVisibility.
    ''' </summary>
    Private UC_IsImageVisibility_Value As Visibility = Visibility.Collapsed

    ''' <summary>
    ''' This is the default pack URI to an image in the ValtaRel assembly, used until a caller
    ''' assigns another source.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"
    Public Property UC_ImageSource As String
        Get
            Return (UC_ImageSource_Value)
        End Get
        Set(ByVal value As String)
            If value <> UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                NotifyPropertyChanged("UC_ImageSource")
            End If
        End Set
    End Property

    Public Property UC_IsImageVisibility As Visibility
        Get
            Return (UC_IsImageVisibility_Value)
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsImageVisibility_Value Then
                UC_IsImageVisibility_Value = value
                NotifyPropertyChanged("UC_IsImageVisibility")
            End If
        End Set
    End Property

    Private UC_ImageHeight_Value As Double = 28
    Public Property UC_ImageHeight As Double
        Get
            Return (UC_ImageHeight_Value)
        End Get
        Set(ByVal value As Double)
            If value <> UC_ImageHeight_Value Then
                UC_ImageHeight_Value = value
                NotifyPropertyChanged("UC_ImageHeight")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These are plain fields, not properties, so bindings to them never see later changes.
    ''' </summary>
    Public UC_Settings_Function As String = String.Empty
    Public UC_Settings_FieldValueWert As String = String.Empty
    Public UC_Settings_Value As String = String.Empty


    Public Sub New()

        Me.InitializeComponent()
        ' Bindings without their own source resolve against this control's properties. A
        ' DataContext later assigned to this control replaces that.
        Me.DataContext = Me

    End Sub
End Class
