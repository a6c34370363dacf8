' Code-behind for a WPF user control that binds to itself: the constructor makes the control its
' own DataContext, so XAML bindings read the text, flag, visibility and brush properties, and each
' setter raises PropertyChanged only when the value actually changes. Two menu click handlers read
' the pipe-separated UC_EditTag_Value, which callers must set beforehand. One handler passes the
' tag's first field and the whole tag to MakeFunction. The other stores the third field in shared
' state and then switches the lock screen to a table-editing control.
Option Explicit On
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Public Class UC_BeständePflegegänge
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Without this, bindings in the XAML would have no source for these properties.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            ' VB treats Nothing as equal to an empty string here, so assigning Nothing while the
            ' value is empty raises no notification.
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property

    Private UC_SubTitle_Value As String = String.Empty
    Public Property UC_SubTitle As String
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

    Private UC_Pflegegänge_Value As String = String.Empty
    Public Property UC_Pflegegänge As String
        Get
            Return UC_Pflegegänge_Value
        End Get
        Set(ByVal value As String)
            If value <> UC_Pflegegänge_Value Then
                UC_Pflegegänge_Value = value
                NotifyPropertyChanged("UC_Pflegegänge")
            End If
        End Set
    End Property

    Private UC_IsOn_Value As Boolean = False
    Public Property UC_IsOn As Boolean
        Get
            Return UC_IsOn_Value
        End Get
        Set(ByVal value As Boolean)
            If value <> UC_IsOn_Value Then
                UC_IsOn_Value = value
                NotifyPropertyChanged("UC_IsOn")
            End If
        End Set
    End Property

    Private UC_IsEditDDBPflegegängeVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsEditDDBPflegegängeVisibility As Visibility
        Get
            Return UC_IsEditDDBPflegegängeVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value <> UC_IsEditDDBPflegegängeVisibility_Value Then
                UC_IsEditDDBPflegegängeVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBPflegegängeVisibility")
            End If

        End Set
    End Property

    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsEditDDBVisibility As Visibility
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
    ''' Starts from the theme's default green until a caller assigns another brush.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = clsThememanager.Default_Green
    Public Overloads Property UC_ElementBackground As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            ' Nothing is ignored, so the property never becomes Nothing.
            If Not IsNothing(value) Then
                ' Brushes are compared by their string form, so a different brush object with the
                ' same colour text does not raise a notification.
                If value.ToString <> UC_ElementBackground_Value.ToString Then
                    ' A new brush is built from the colour string, so the stored brush is a
                    ' separate instance from the one the caller passed in.
                    UC_ElementBackground_Value = New System.Windows.Media.BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_ElementBackground")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' A plain field, so changing it raises no notification; example "A|B|C".
    ''' </summary>
    Public UC_EditTag_Value As String = String.Empty

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Len returns 0 for Nothing, so an unset tag does nothing; "A|B|C" calls MakeFunction("A",
        ' "A|B|C").
        If Len(UC_EditTag_Value) > 0 Then
            MakeFunction(Split(UC_EditTag_Value, "|")(0), UC_EditTag_Value)
        End If
    End Sub

    Private Sub MI_Edit_Pflegegänge_Click(sender As Object, e As RoutedEventArgs)
        ' Expects at least three fields; "A|B|C" gives "C".
        strActOpenArgs = Split(UC_EditTag_Value, "|")(2)
        strActEditControl = "dynamic_pflegegänge"
        ' Both shared values are set before the switch, so they are already in place when the
        ' screen changes.
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml", True)
    End Sub
End Class
