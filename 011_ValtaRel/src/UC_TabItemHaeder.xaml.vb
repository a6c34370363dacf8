' Acts as a tab header control that binds to its own properties for title, counter, colors, font
' weight, tooltip, warning and badge. The constructor sets DataContext to the control itself, so
' its XAML bindings read these properties directly. Each setter ignores a value equal to the
' stored one and otherwise raises PropertyChanged with the property's name. The brush setters also
' ignore Nothing, compare brushes by their text form, and store a new brush parsed from that text.
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Interaktionslogik für UC_TabItemHaeder.xaml
''' </summary>
Partial Public Class UC_TabItemHaeder
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Bindings in the markup depend on this line. If another object is assigned as
        ' DataContext, these properties no longer reach the view.
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' The name passed in must match the property name exactly, or bound elements do not update.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Property UC_ShowWarning As Visibility
        Get
            Return UC_ShowWarning_Value
        End Get
        Set(ByVal value As Visibility)
            If value = UC_ShowWarning_Value Then Exit Property
            UC_ShowWarning_Value = value
            NotifyPropertyChanged("UC_ShowWarning")
        End Set
    End Property

    Public Property UC_BadgeVisibility As Visibility
        Get
            Return UC_BadgeVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If value = UC_BadgeVisibility_Value Then Exit Property
            UC_BadgeVisibility_Value = value
            NotifyPropertyChanged("UC_BadgeVisibility")
        End Set
    End Property

    Public Property UC_BadgeText As String
        Get
            Return UC_BadgeText_Value
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing as equal to "". Setting Nothing while the text is
            ' empty therefore exits without a notification, and the stored value stays "".
            If value = UC_BadgeText_Value Then Exit Property
            UC_BadgeText_Value = value
            NotifyPropertyChanged("UC_BadgeText")
        End Set
    End Property

    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            If value = UC_Title_Value Then Exit Property
            UC_Title_Value = value
            NotifyPropertyChanged("UC_Title")
        End Set
    End Property

    Public Property UC_Counter As String
        Get
            Return UC_Counter_Value
        End Get
        Set(ByVal value As String)
            If value = UC_Counter_Value Then Exit Property
            UC_Counter_Value = value
            NotifyPropertyChanged("UC_Counter")
        End Set
    End Property

    Public Property UC_TitleForecolor As Media.SolidColorBrush
        Get
            Return UC_TitleForecolor_Value
        End Get
        Set(ByVal value As Media.SolidColorBrush)
            ' Without this guard, a Nothing brush would fail on the ToString call on the next
            ' line.
            If IsNothing(value) = True Then Exit Property
            ' Two different brush objects with the same color produce the same text, so assigning
            ' an equal color raises no notification.
            If value.ToString = UC_TitleForecolor_Value.ToString Then Exit Property
            Dim myBrushConverter = New System.Windows.Media.BrushConverter()
            ' A new brush is created from the color text, so the stored brush is a separate
            ' instance from the one passed in.
            UC_TitleForecolor_Value = CType(myBrushConverter.ConvertFromString(value.ToString), Media.SolidColorBrush)
            NotifyPropertyChanged("UC_TitleForecolor")
        End Set
    End Property

    Public Property UC_SymbolForecolor As Media.SolidColorBrush
        Get
            Return UC_SymbolForecolor_Value
        End Get
        Set(ByVal value As Media.SolidColorBrush)
            If IsNothing(value) = True Then Exit Property
            If value.ToString = UC_SymbolForecolor_Value.ToString Then Exit Property
            Dim myBrushConverter = New System.Windows.Media.BrushConverter()
            UC_SymbolForecolor_Value = CType(myBrushConverter.ConvertFromString(value.ToString), Media.SolidColorBrush)
            NotifyPropertyChanged("UC_SymbolForecolor")
        End Set
    End Property

    Public Property UC_FontWeight As FontWeight
        Get
            Return UC_FontWeight_Value
        End Get
        Set(ByVal value As FontWeight)
            If value = UC_FontWeight_Value Then Exit Property
            UC_FontWeight_Value = value
            NotifyPropertyChanged("UC_FontWeight")
        End Set
    End Property

    Public Property UC_ToolTip As String
        Get
            Return UC_ToolTip_Value
        End Get
        Set(ByVal value As String)
            If value = UC_ToolTip_Value Then Exit Property
            UC_ToolTip_Value = value
            NotifyPropertyChanged("UC_ToolTip")
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run before InitializeComponent in the constructor, so the first binding
    ''' pass sees these defaults: empty texts, collapsed warning and badge, normal weight, and the
    ''' theme manager's slate gray.
    ''' </summary>
    Dim UC_Title_Value As String = String.Empty
    Dim UC_Counter_Value As String = String.Empty
    Dim UC_TitleForecolor_Value As System.Windows.Media.SolidColorBrush = clsThememanager.Default_SlateGray
    Dim UC_SymbolForecolor_Value As System.Windows.Media.SolidColorBrush = clsThememanager.Default_SlateGray
    Dim UC_FontWeight_Value As System.Windows.FontWeight = System.Windows.FontWeights.Normal
    Dim UC_ShowWarning_Value As Visibility = Visibility.Collapsed
    Dim UC_ToolTip_Value As String = String.Empty
    Dim UC_BadgeText_Value As String = String.Empty
    Dim UC_BadgeVisibility_Value As Visibility = Visibility.Collapsed

End Class
