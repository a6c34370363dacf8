' Holds the text, tooltips, edit tag, column id and two visibility flags for a title block, and
' raises PropertyChanged whenever one of them really changes. The control sets itself as its
' DataContext, so the XAML binds straight to these properties and updates as they change.
Imports System.ComponentModel
Imports System.Windows

Partial Public Class UC_TextblockTitle
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, with this control as the sender.
    ''' </summary>
    Public Event PropertyChanged(ByVal obj As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        Me.InitializeComponent()
        ' Needed so that bindings in the XAML resolve against the properties below and not an
        ' inherited context.
        Me.DataContext = Me
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' The name passed in must match the property name exactly, or bound elements will not update.
    ''' </summary>
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Private UC_Text_Value As String = String.Empty
    Public Property UC_Text As String
        Get
            Return UC_Text_Value
        End Get
        Set(value As String)
            ' In VB, Nothing and an empty string compare as equal, so setting Nothing on an empty
            ' value keeps it empty and raises no event.
            If Not value = UC_Text_Value Then
                UC_Text_Value = value
                NotifyPropertyChanged("UC_Text")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts Collapsed, so the bound element stays hidden until a caller sets this flag.
    ''' </summary>
    Private UC_IsAllowNullVisibility_Value As Visibility = Windows.Visibility.Collapsed
    Public Property UC_IsAllowNullVisibility As Visibility
        Get
            Return UC_IsAllowNullVisibility_Value
        End Get
        Set(value As Visibility)
            ' Setting the same visibility again does nothing, which avoids extra layout updates.
            If Not value = UC_IsAllowNullVisibility_Value Then
                UC_IsAllowNullVisibility_Value = value
                NotifyPropertyChanged("UC_IsAllowNullVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also starts Collapsed, so editing stays hidden by default.
    ''' </summary>
    Private UC_IsEditableVisibility_Value As Visibility = Windows.Visibility.Collapsed
    Public Property UC_IsEditableVisibility As Visibility
        Get
            Return UC_IsEditableVisibility_Value
        End Get
        Set(value As Visibility)
            If Not value = UC_IsEditableVisibility_Value Then
                UC_IsEditableVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditableVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as UC_Text: an empty string default, with an event only on a real change.
    ''' </summary>
    Private UC_EditableToolTipText_Value As String = String.Empty
    Public Property UC_EditableToolTipText As String
        Get
            Return UC_EditableToolTipText_Value
        End Get
        Set(value As String)
            If Not value = UC_EditableToolTipText_Value Then
                UC_EditableToolTipText_Value = value
                NotifyPropertyChanged("UC_EditableToolTipText")
            End If
        End Set
    End Property

    Private UC_ToolTip_Value As String = String.Empty
    Public Property UC_ToolTip As String
        Get
            Return UC_ToolTip_Value
        End Get
        Set(value As String)
            If Not value = UC_ToolTip_Value Then
                UC_ToolTip_Value = value
                NotifyPropertyChanged("UC_ToolTip")
            End If
        End Set
    End Property
    Private UC_EditTag_Value As String = String.Empty
    Public Property UC_EditTag As String
        Get
            Return UC_EditTag_Value
        End Get
        Set(value As String)
            If Not value = UC_EditTag_Value Then
                UC_EditTag_Value = value
                NotifyPropertyChanged("UC_EditTag")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0; setting 0 again raises no event.
    ''' </summary>
    Private UC_ColumnID_Value As Long = 0
    Public Property UC_ColumnID As Long
        Get
            Return UC_ColumnID_Value
        End Get
        Set(value As Long)
            If Not value = UC_ColumnID_Value Then
                UC_ColumnID_Value = value
                NotifyPropertyChanged("UC_ColumnID")
            End If
        End Set
    End Property

End Class
