' Code-behind for a WPF user control that binds to itself and exposes a title, two text values, an
' edit-element visibility and a colour brush. Setting DataContext to the instance lets the XAML
' bind straight to these properties. Each setter skips unchanged values and raises PropertyChanged
' otherwise. The colour brush is deduplicated by its string form and stored as a freshly converted
' copy.
Imports System.ComponentModel
Imports System.Windows

Public Class UC_TeleSensordaten
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Once this is set, XAML binding paths such as UC_Title refer to this instance's
        ' properties.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        ' The property name passed in must match exactly, or bound elements will not refresh.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#Region "Properties"

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title() As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            ' Strings are compared by value, so assigning the same text again raises no
            ' notification.
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property

    Private UC_Values_Value As String = String.Empty
    Public Property UC_Values() As String
        Get
            Return UC_Values_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Values_Value Then
                UC_Values_Value = value
                NotifyPropertyChanged("UC_Values")
            End If
        End Set
    End Property

    Private UC_Media_Value As String = String.Empty
    Public Property UC_Media() As String
        Get
            Return UC_Media_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Media_Value Then
                UC_Media_Value = value
                NotifyPropertyChanged("UC_Media")
            End If
        End Set
    End Property


    ''' <summary>
    ''' The default is Collapsed, so the bound element stays hidden and takes no layout space until
    ''' this is set to Visible.
    ''' </summary>
    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed

    Public Property UC_IsEditDDBVisibility() As Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default brush is the theme's transparent one, so no type colour shows until a brush is
    ''' assigned.
    ''' </summary>
    Private UC_EinsatzTypColor_Value As System.Windows.Media.SolidColorBrush = clsThememanager.Default_Transparent
    Public Property UC_EinsatzTypColor() As System.Windows.Media.SolidColorBrush
        Get
            Return UC_EinsatzTypColor_Value
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            ' A Nothing brush is ignored rather than stored, so the getter never returns Nothing.
            If IsNothing(value) = False Then
                ' Two brushes with the same colour text count as equal, and no notification is
                ' raised.
                If value.ToString <> UC_EinsatzTypColor_Value.ToString Then
                    ' A new brush is parsed from the colour string, so the caller's brush object
                    ' is not kept.
                    UC_EinsatzTypColor_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_EinsatzTypColor")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a plain public field with no change notification, so bindings to it are not
    ''' refreshed.
    ''' </summary>
    Public UC_EditTag_Value As String = String.Empty

#End Region

End Class
