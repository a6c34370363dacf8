Imports System.Windows.Controls.Primitives

''' <summary>
''' Small gauge of UC_ElementAssigned (CPU/RAM usage and similar): a bar from 0 to 100 with the value
''' and a title, a coloured edge on the left. SetupGauge "Small" gives the compact size.
''' </summary>
Public Class CynerenGauge
    Inherits UserControl

    ''' <summary>
    ''' All four properties share OnGaugeChanged, so a change to any one of them redraws the whole
    ''' gauge through UpdateGauge.
    ''' </summary>
    Public Shared ReadOnly Title_ValueProperty As DependencyProperty = DependencyProperty.Register("Title_Value", GetType(String), GetType(CynerenGauge), New PropertyMetadata("", AddressOf OnGaugeChanged))
    Public Shared ReadOnly Value_MaxProperty As DependencyProperty = DependencyProperty.Register("Value_Max", GetType(Double), GetType(CynerenGauge), New PropertyMetadata(0.0, AddressOf OnGaugeChanged))
    Public Shared ReadOnly BorderBrushLeftProperty As DependencyProperty = DependencyProperty.Register("BorderBrushLeft", GetType(Brush), GetType(CynerenGauge), New PropertyMetadata(Brushes.Gray, AddressOf OnGaugeChanged))
    Public Shared ReadOnly SetupGaugeProperty As DependencyProperty = DependencyProperty.Register("SetupGauge", GetType(String), GetType(CynerenGauge), New PropertyMetadata("", AddressOf OnGaugeChanged))

    ''' <summary>
    ''' The 4-unit left edge is the only border side; BorderBrushLeft colours it.
    ''' </summary>
    Private ReadOnly brdGauge As New Border With {.BorderThickness = New Thickness(4, 0, 0, 0), .Padding = New Thickness(4, 0, 0, 0)}
    Private ReadOnly PB_Gauge As New ProgressBar With {.Minimum = 0, .Maximum = 100, .Height = 10}
    Private ReadOnly TeBloValue As New TextBlock With {.FontWeight = FontWeights.SemiBold}
    Private ReadOnly TeBloTitle As New TextBlock With {.TextTrimming = TextTrimming.CharacterEllipsis}

    Public Sub New()
        Dim sp As New StackPanel
        sp.Children.Add(TeBloValue)
        sp.Children.Add(PB_Gauge)
        sp.Children.Add(TeBloTitle)
        brdGauge.Child = sp
        Content = brdGauge
        ' Called once here so a fresh gauge already shows its defaults: empty title, "0 %", an
        ' empty bar and a gray edge.
        UpdateGauge()
    End Sub

    Public Property Title_Value As String
        Get
            Return GetValue(Title_ValueProperty)
        End Get
        Set(value As String)
            SetValue(Title_ValueProperty, value)
        End Set
    End Property

    Public Property Value_Max As Double
        Get
            Return GetValue(Value_MaxProperty)
        End Get
        Set(value As Double)
            SetValue(Value_MaxProperty, value)
        End Set
    End Property

    Public Property BorderBrushLeft As Brush
        Get
            Return GetValue(BorderBrushLeftProperty)
        End Get
        Set(value As Brush)
            SetValue(BorderBrushLeftProperty, value)
        End Set
    End Property

    Public Property SetupGauge As String
        Get
            Return GetValue(SetupGaugeProperty)
        End Get
        Set(value As String)
            SetValue(SetupGaugeProperty, value)
        End Set
    End Property

    Private Shared Sub OnGaugeChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, CynerenGauge).UpdateGauge()
    End Sub

    Private Sub UpdateGauge()
        ' The bar is clamped to its 0 to 100 range while the text is not, e.g. Value_Max 130 fills
        ' the bar but reads "130 %", and -5 gives an empty bar.
        Dim dblValue As Double = Math.Max(0, Math.Min(100, Value_Max))
        PB_Gauge.Value = dblValue
        ' Rounds to one decimal for the text only, e.g. 42.37 shows "42.4 %".
        TeBloValue.Text = Math.Round(Value_Max, 1) & " %"
        TeBloTitle.Text = Title_Value
        brdGauge.BorderBrush = BorderBrushLeft
        ' Any SetupGauge other than "Small" gets the normal size; the value text is 2 larger than
        ' the title, so "Small" gives 13 and 11, otherwise 16 and 14.
        Dim dblFontSize As Double = If(SetupGauge = "Small", 11, 14)
        TeBloValue.FontSize = dblFontSize + 2
        TeBloTitle.FontSize = dblFontSize
    End Sub
End Class

''' <summary>
''' The switch inside UC_ToggleSwitch, bound to UC_IsOn: the ToggleSwitch whose IsOn and Toggled the field framework
''' (Mod_Fields, Mod_Save) reads.
''' </summary>
Public Class Toggle
    Inherits MahApps.Metro.Controls.ToggleSwitch
End Class

''' <summary>
''' Resource keys of the widgets ({x:Static} keys, the resources themselves are in Application.xaml).
''' </summary>
Public Class clsDinobResourcen
    ''' <summary>
    ''' The key string matches the field name, so it must stay equal to the resource key defined in
    ''' Application.xaml.
    ''' </summary>
    Public Shared ReadOnly fontTitle As String = "fontTitle"
End Class
