' A toggle-switch user control that serves as its own binding source for its on state and
' background brush, raising PropertyChanged only when a setter receives a different value.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ValtaRel.clsThememanager

Public Class UC_ToggleSwitch
    Inherits UserControl
    Implements INotifyPropertyChanged ' Bind dem UC
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Property UC_CheckChanges As Boolean = True
    Public Sub New()
        InitializeComponent()
        ' With DataContext set to the control itself, its XAML bindings resolve UC_IsOn and
        ' UC_Background directly.
        Me.DataContext = Me
    End Sub
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Private UC_IsOn_Value As Boolean = False
    Public Property UC_IsOn As Boolean
        Get
            Return UC_IsOn_Value
        End Get
        Set(ByVal Value As Boolean)
            If Value <> UC_IsOn_Value Then
                UC_IsOn_Value = Value
                NotifyPropertyChanged("UC_IsOn")
            End If
        End Set
    End Property

    Private Property UC_Background_Value As SolidColorBrush = White
    Public Property UC_Background As SolidColorBrush
        Get
            Return UC_Background_Value
        End Get
        Set(Value As SolidColorBrush)
            ' A Nothing brush is ignored and the previous one kept.
            If Not IsNothing(Value) Then
                ' Brushes are compared by string form, so two separate #FFFFFFFF brushes count as
                ' equal; on change a fresh brush is parsed from that string instead of keeping the
                ' caller's instance.
                If Value.ToString <> UC_Background_Value.ToString Then
                    UC_Background_Value = New BrushConverter().ConvertFromString(Value.ToString)
                    NotifyPropertyChanged("UC_Background")
                End If
            End If
        End Set
    End Property

End Class
