Public Class UC_TextboxLabel
    Implements System.ComponentModel.INotifyPropertyChanged

    'https://docs.microsoft.com/en-us/dotnet/api/system.windows.controls.contentcontrol?view=netframework-4.5#Anchor_0
    'https://docs.microsoft.com/en-us/dotnet/framework/wpf/advanced/custom-markup-extensions
    'https://stackoverflow.com/questions/648372/wpf-attributes-vs-properties

    ''' <summary>
    ''' Merge UI property changes into binding sources
    ''' Whenever a property of a UI element changes,
    ''' its change is automatically reflected in the binding source property that is specified by the binding,
    ''' provided the binding's UpdateSourceTrigger is set to UpdateSourceTrigger.PropertyChanged.
    ''' </summary>
    ''' <remarks>
    ''' If the UpdateSourceTrigger value is set LostFocus, the change is only reflected at their respective loss of focus</remarks>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub
    Public Property UC_Watermark As String
    Public Property UC_CheckChanges As Boolean = True
    Private UC_GUIItemID_Value As Long
    Public Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            ' Raises PropertyChanged only on a real change, so setting the same ID again notifies
            ' no one.
            If value <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = value
                NotifyPropertyChanged("UC_GUIItemID")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Liefert eine Instanz der Control
    ''' </summary>
    Public ReadOnly Property TextBoxControl() As TextBox
        Get
            Return TeBo
        End Get
    End Property
    ''' <summary>
    ''' DataContext is set to the control itself, so bindings in its XAML, and any a parent sets on
    ''' it without an explicit source, resolve against its own properties.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataContext = Me
    End Sub
    ''' <summary>
    ''' Ein Doppelklick, öffnet den Memo
    ''' </summary>
    Private Sub TextBox_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' sender is the TeBo TextBox, the only element wiring this handler; it is stored before
        ' the lock screen switch.
        objMemo = sender
        SwitchLockScreen(Mod_Funktionen.strActModul, "/ValtaRel;component/Main/Pages/Page_Memo.xaml", True)
    End Sub
End Class
