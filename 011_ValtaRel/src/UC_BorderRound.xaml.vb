' A rounded-border user control that keeps its size, border thickness, background and border brush
' in plain fields behind properties. It sets itself as its own DataContext, so its XAML can bind
' to these properties. Each setter raises PropertyChanged only when the value really changes, and
' that event is what refreshes those bindings. The defaults are 15, 1 and two brushes taken from
' application resources.
Imports System.ComponentModel 'INotifyPropertyChanged
Imports System.Windows.Media

Public Class UC_BorderRound
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub New()
        InitializeComponent()
        ' Without this, the control's own bindings to UC_Size and the other properties would have
        ' no source.
        DataContext = Me

    End Sub
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))

    End Sub

    Property UC_Size As Double
        Get
            Return UC_Size_Value
        End Get
        Set(value As Double)
            ' Assigning the current value again, for example 15 at startup, raises no
            ' PropertyChanged.
            If value <> UC_Size_Value Then
                UC_Size_Value = value
                NotifyPropertyChanged("UC_Size")
            End If
        End Set
    End Property
    Private UC_Size_Value As Double = 15

    Property UC_BorderThickness As Double
        Get
            Return UC_BorderThickness_Value
        End Get
        Set(value As Double)
            If value <> UC_BorderThickness_Value Then
                UC_BorderThickness_Value = value
                NotifyPropertyChanged("UC_BorderThickness")
            End If
        End Set
    End Property
    Private UC_BorderThickness_Value As Double = 1

    Property UC_Background As SolidColorBrush
        Get
            Return UC_Background_Value
        End Get
        Set(value As SolidColorBrush)
            ' A null value is ignored and the old brush is kept. Brushes are compared by their
            ' string form, so a new instance of the same color counts as unchanged. A changed
            ' color is rebuilt through BrushConverter, so the stored brush is a new object, not
            ' the caller's.
            If Not IsNothing(value) AndAlso value.ToString <> UC_Background_Value.ToString Then
                UC_Background_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_Background")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter calls ToString on this field, so the default taken from resources must not be
    ''' null.
    ''' </summary>
    Private UC_Background_Value As SolidColorBrush = FindResource("Default_Blue_Light")

    Property UC_BorderBrush As SolidColorBrush
        Get
            Return UC_BorderBrush_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) AndAlso value.ToString <> UC_BorderBrush_Value.ToString Then
                UC_BorderBrush_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_BorderBrush")
            End If
        End Set
    End Property
    Private UC_BorderBrush_Value As SolidColorBrush = FindResource("BorderLine_Gray")


End Class
