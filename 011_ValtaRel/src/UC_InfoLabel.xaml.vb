' Exposes a label's title, title colour and margin, border thickness, and icon source and height
' as plain properties. Each setter raises PropertyChanged only when its value actually changes.
' Setting DataContext to the instance in the constructor lets the control's own bindings read them
' without naming a source.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Partial Public Class UC_InfoLabel
    Implements INotifyPropertyChanged



    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()


        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Replaces any DataContext inherited from a parent, so bindings inside the control resolve
        ' to these properties.
        DataContext = Me

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub


#Region "Property Changed Functions"
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#Region "Title"


    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so setting Nothing
            ' while the title is empty raises no notification.
            If value = UC_Title_Value Then Exit Property
            UC_Title_Value = value
            NotifyPropertyChanged("UC_Title")
        End Set
    End Property

    Private UC_TitleForeground_Value As SolidColorBrush = clsThememanager.Default_SlateGray
    Public Property UC_TitleForeground As SolidColorBrush
        Get
            Return UC_TitleForeground_Value
        End Get
        Set(value As SolidColorBrush)
            If IsNothing(value) Then Exit Property
            If value.ToString = UC_TitleForeground_Value.ToString Then Exit Property
            ' Builds a new brush from the passed colour text, so only the colour is kept, not the
            ' caller's brush instance or its opacity.
            UC_TitleForeground_Value = New BrushConverter().ConvertFromString(value.ToString)
            NotifyPropertyChanged("UC_TitleForeground")
        End Set
    End Property
    Private UC_TitleMargin_Value As Thickness = New Thickness(5, 0, 5, 0)
    Public Property UC_TitleMargin As Thickness
        Get

            Return UC_TitleMargin_Value

        End Get
        Set(value As Thickness)
            If IsNothing(value) Then Exit Property
            ' Thickness values are compared by their text form, so equal sides on all four edges
            ' count as no change.
            If value.ToString = UC_TitleMargin_Value.ToString Then Exit Property
            UC_TitleMargin_Value = value
            NotifyPropertyChanged("UC_TitleMargin")
        End Set
    End Property

#End Region

#Region "Border"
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
#End Region

#Region "Image"
    ''' <summary>
    ''' Held as a pack URI string; the default points at the red warning icon among the
    ''' application's own resources.
    ''' </summary>
    Private UC_ImageSource_Value As String = "pack://application:,,,/ValtaRel;component/Medien/Icons/warning_red_24px.png"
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

    ''' <summary>
    ''' Default icon height of 14 units; like the other setters, an equal value is ignored.
    ''' </summary>
    Private UC_ImageHeight_Value As Double = 14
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

#End Region


End Class
