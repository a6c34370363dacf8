' Code-behind for a WPF user control that serves as its own binding source. The constructor points
' DataContext at the control itself, so XAML bindings read the properties below. Each property
' setter stores a value and raises PropertyChanged only when the value differs from the stored
' one. The background brush is rebuilt from its text form rather than kept as the caller's object.
' A value-change handler colours the sending control by the sign of its value.
Imports System.ComponentModel
Imports System.Windows

Public Class UC_Rabatte
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Binding paths in the XAML resolve against this instance's own properties.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        ' The name passed in must match the property name exactly, or bound elements will not
        ' refresh.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

#Region "Properties"

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title() As String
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

    Private UC_ElementBackground_Value As System.Windows.Media.SolidColorBrush = clsThememanager.Default_Green
    Public Property UC_ElementBackground() As System.Windows.Media.SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            ' A Nothing value is ignored, so the previous brush stays in place.
            If IsNothing(value) = False Then
                ' Brushes are compared by their string form, so a different brush object with the
                ' same colour raises no notification.
                If value.ToString <> UC_ElementBackground_Value.ToString Then
                    ' The stored brush is a new instance parsed from that string, not the object
                    ' the caller passed in.
                    UC_ElementBackground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_ElementBackground")
                End If
            End If
        End Set
    End Property

    Private UC_Rabatt_Value As Double = 0

    Public Property UC_Rabatt() As Double
        Get
            Return UC_Rabatt_Value
        End Get
        Set(ByVal value As Double)
            ' An exact Double comparison is used, so any tiny difference counts as a change and
            ' notifies.
            If value <> UC_Rabatt_Value Then
                UC_Rabatt_Value = value
                NotifyPropertyChanged("UC_Rabatt")
            End If
        End Set
    End Property

    Private UC_IsChecked_Value As Boolean = True

    Public Property UC_IsChecked() As Boolean
        Get
            Return UC_IsChecked_Value
        End Get
        Set(ByVal value As Boolean)
            If value <> UC_IsChecked_Value Then
                UC_IsChecked_Value = value
                NotifyPropertyChanged("UC_IsChecked")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a plain public field, so changing it raises no PropertyChanged and bound elements do
    ''' not update.
    ''' </summary>
    Public UC_EditTag_Value As String = String.Empty

    Public UC_RabResID As Int64

#End Region

    Private Sub NumericUpDown_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double?))
        ' The sender is late-bound, so any control with Value and Foreground members works here; a
        ' null value becomes 0.
        Dim Value As Double = sender.value
        ' For example, -5 turns red, 3 turns green, and 0 or an empty value turns black.
        If Value < 0 Then
            sender.foreground = clsThememanager.Default_Red
        ElseIf Value > 0 Then
            sender.foreground = clsThememanager.Default_Green
        Else
            sender.foreground = clsThememanager.Default_Black
        End If
    End Sub

End Class
