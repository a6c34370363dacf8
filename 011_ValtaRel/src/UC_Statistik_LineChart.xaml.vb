' A WPF user control that runs a SQL query and draws its rows as one LiveCharts series, with month
' labels on the X axis and unit-suffixed values on the Y axis. It is its own DataContext, so the
' XAML binds to its properties, and each property raises PropertyChanged only when its value
' actually changes. SetStatistik stores every argument in the Saved_ fields before querying.
' RefreshChart and the context-menu handlers redraw by calling SetStatistik again from those
' fields, swapping in a new query or chart type number. The series colour is not stored, so those
' redraws always use the default colour resource.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports LiveCharts
Imports LiveCharts.Wpf
Imports cyneren.base

Public Class UC_Statistik_LineChart
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Passing the property name lets WPF bindings on this control re-read just that one property.
    ''' </summary>
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_Title_Value As String = String.Empty
    Private UC_SubTitle_Value As String = String.Empty
    Private UC_IsEditDDBVisibility_Value As Windows.Visibility = Windows.Visibility.Collapsed
    ''' <summary>
    ''' The UC_ElementBackground setter calls ToString on this value, so it must hold a brush from
    ''' the start; the setter itself ignores Nothing, so it can never be reset to Nothing.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = clsThememanager.Default_Green
    Private UC_Statistik_VisibilityChangeTyp_Value As Windows.Visibility = Windows.Visibility.Visible
    Private UC_Statistik_IsEnabled_Value As Boolean = True
    Private UC_Statistik_DisableAnimations_Value As Boolean = True
    ''' <summary>
    ''' The Saved_ fields hold the last arguments given to SetStatistik. Before the first call they
    ''' are Nothing or zero, and a chart type of 0 falls to the column branch.
    ''' </summary>
    Private Saved_Source As String
    Private Saved_ColumnName_ID As String
    Private Saved_ColumnName_AxisLabels As String
    Private Saved_ColumnName_AxisValues As String
    Private Saved_Einheit As String
    Private Saved_RoundingCount As Integer
    Private Saved_Charttype As Byte
    Private Saved_ShowLabels As Boolean

    ''' <summary>
    ''' This public field is written by code outside the property; a direct write skips
    ''' PropertyChanged, so bound views keep the old title. The same holds for the legend location
    ''' field below.
    ''' </summary>
    Public UC_Statistik_Title_Value As String

    Public UC_Statistik_LegendLocation_Value As LiveCharts.LegendLocation

    Public Sub New()
        InitializeComponent()
        ' Binding to itself lets the XAML reach the UC_ properties without a separate view model.
        Me.DataContext = Me
    End Sub

    Public Property UC_Statistik_Title As String
        Get
            Return UC_Statistik_Title_Value
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting Nothing over an
            ' empty title raises no notification.
            If value <> UC_Statistik_Title_Value Then
                UC_Statistik_Title_Value = value
                NotifyPropertyChanged("UC_Statistik_Title")
            End If
        End Set
    End Property
    Public Property UC_Statistik_LegendLocation() As LiveCharts.LegendLocation
        Get
            Return UC_Statistik_LegendLocation_Value
        End Get
        Set(ByVal value As LiveCharts.LegendLocation)
            If Not value = UC_Statistik_LegendLocation_Value Then
                UC_Statistik_LegendLocation_Value = value
                NotifyPropertyChanged("UC_Statistik_LegendLocation")
            End If
        End Set
    End Property
    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(value As String)
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property
    Public Property UC_SubTitle As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property
    Public Property UC_Statistik_IsEnabled() As Boolean
        Get
            Return UC_Statistik_IsEnabled_Value
        End Get
        Set(ByVal value As Boolean)
            If Not value = UC_Statistik_IsEnabled_Value Then
                UC_Statistik_IsEnabled_Value = value
                NotifyPropertyChanged("UC_Statistik_IsEnabled")
            End If
        End Set
    End Property
    Public Property UC_Statistik_DisableAnimations() As Boolean
        Get
            Return UC_Statistik_DisableAnimations_Value
        End Get
        Set(ByVal value As Boolean)
            If Not value = UC_Statistik_DisableAnimations_Value Then
                UC_Statistik_DisableAnimations_Value = value
                NotifyPropertyChanged("UC_Statistik_DisableAnimations")
            End If
        End Set
    End Property
    Public Property UC_IsEditDDBVisibility As Windows.Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(value As Windows.Visibility)
            If value <> UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBVisibility")
            End If
        End Set
    End Property
    Public Property UC_Statistik_VisibilityChangeTyp As Windows.Visibility
        Get
            Return UC_Statistik_VisibilityChangeTyp_Value
        End Get
        Set(value As Windows.Visibility)
            If value <> UC_Statistik_VisibilityChangeTyp_Value Then
                UC_Statistik_VisibilityChangeTyp_Value = value
                NotifyPropertyChanged("UC_Statistik_VisibilityChangeTyp")
            End If
        End Set
    End Property
    Public Property UC_ElementBackground() As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(value As SolidColorBrush)
            If Not IsNothing(value) Then
                ' Brushes are compared by their colour text, so two different brush objects with
                ' the same colour count as unchanged.
                If value.ToString <> UC_ElementBackground_Value.ToString Then
                    ' A new brush is built from the colour text, so later changes to the passed
                    ' brush do not reach this control.
                    UC_ElementBackground_Value = New BrushConverter().ConvertFromString(value.ToString)
                    NotifyPropertyChanged("UC_ElementBackground")
                End If
            End If
        End Set
    End Property
#Region "ContextMenu"
    ''' <summary>
    ''' Each menu handler redraws with the saved query and settings, changing only the chart type
    ''' number. Pie passes 3, which SetStatistik draws in its column branch.
    ''' </summary>
    Private Sub MI_SeriesPie_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 3, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub

    Private Sub MI_SeriesColumn_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
        ' Passes 2, which SetStatistik draws as a LineSeries.
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 2, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub
    Private Sub MI_SeriesLine_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 1, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub
    Private Sub MI_SeriesScatter_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 4, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub
    Private Sub MI_SeriesStepLine_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 5, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub
#End Region
    ''' <summary>
    ''' Only the query changes; columns, unit, type and labels flag come from the previous
    ''' SetStatistik call.
    ''' </summary>
    Public Sub RefreshChart(Source As String)
        Saved_Source = Source
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, Saved_Charttype, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub

    Private Sub SetDDBCheck(Kat As String)
    End Sub

    ''' <summary>
    ''' Being Async Sub, callers cannot await it; the method returns at the first Await, and the
    ''' chart updates later.
    ''' </summary>
    Public Async Sub SetStatistik(ByVal Source As String, ByVal ColumnName_ID As String, ByVal ColumnName_AxisLabels As String, ByVal ColumnName_AxisValues As String, ByVal Charttype As Byte, ByVal Einheit As String, ByVal RoundingCount As Integer, ByVal ShowLabels As Boolean, Optional ByVal SCB As Color = Nothing)
        ' The settings are saved before the query runs, so a failed query still leaves them ready
        ' for the next redraw.
        Saved_Source = Source
        Saved_ColumnName_ID = ColumnName_ID
        Saved_ColumnName_AxisLabels = ColumnName_AxisLabels
        Saved_ColumnName_AxisValues = ColumnName_AxisValues
        Saved_Einheit = Einheit
        Saved_RoundingCount = RoundingCount
        Saved_Charttype = Charttype
        Saved_ShowLabels = ShowLabels

        With Me
            ' The old series are cleared first, so a query that throws leaves an empty chart while
            ' the X axis labels from the last good run stay.
            .LineChart.Series.Clear()

            Dim Series_Title As String = ""
            Dim tmpList_AxisValues As New List(Of Double)
            Dim tmpList_AxisLables As New List(Of String)
            Dim ChartSeries As New SeriesCollection
            Dim tmpList_Values As New ChartValues(Of Double)

            ' Color is a structure, so Nothing means its default value. Both an omitted argument
            ' and an explicitly passed default colour fall back to the resource.
            If SCB = Nothing Then
                SCB = CType(.FindResource("Color_Default_Blue_Light"), Color)
            End If

            Try
            ' Disposal runs reader, command, connection, in that order, even when reading throws.
            Using cnSQL As System.Data.SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , True)
                Using cmd As New System.Data.SqlClient.SqlCommand(Source, cnSQL)
                    ' In WPF the code after Await resumes on the UI thread, so the chart objects
                    ' can be touched below.
                    Using datareader As System.Data.SqlClient.SqlDataReader = Await cmd.ExecuteReaderAsync
                        While datareader.Read
                            Nz(datareader(ColumnName_AxisValues), 0)
                            ' Labels always come from the MonthName column, whatever
                            ' ColumnName_AxisLabels says. Names longer than three characters are
                            ' cut, e.g. "January" becomes "Jan.", while "May" stays "May".
                            If Len(datareader("MonthName")) > 3 Then
                                tmpList_AxisLables.Add(Left(datareader("MonthName"), 3) & ".")
                            Else
                                tmpList_AxisLables.Add(datareader("MonthName"))
                            End If
                            tmpList_AxisValues.Add(Nz(datareader(ColumnName_AxisValues), 0))
                            ' Each row adds one value at the same index as its label, which keeps
                            ' labels and points aligned.
                            tmpList_Values.Add(Nz(datareader(ColumnName_AxisValues), 0))
                        End While
                    End Using
                End Using
            End Using
            Catch ex As Exception
                ' Any failure returns without drawing the series or updating the axes, and raises
                ' no error.
                Exit Sub
            End Try

            'Create Series
            ' The numbers are those of UC_Statistik: 1 and 3 (no pie here) draw columns.
            Select Case Charttype
                Case 2
                    ' The transparent fill keeps the area under the line empty, so only the stroke
                    ' in SCB shows.
                    ChartSeries.Add(New LineSeries With {.Title = Series_Title, .DataLabels = ShowLabels, .Values = tmpList_Values, .Stroke = New SolidColorBrush(SCB), .Fill = clsThememanager.Default_Transparent})
                Case 4
                    ChartSeries.Add(New ScatterSeries With {.Title = Series_Title, .DataLabels = ShowLabels, .Values = tmpList_Values, .Fill = New SolidColorBrush(SCB)})
                Case 5
                    ChartSeries.Add(New StepLineSeries With {.Title = Series_Title, .DataLabels = ShowLabels, .Values = tmpList_Values, .Stroke = New SolidColorBrush(SCB), .Fill = clsThememanager.Default_Transparent})
                Case Else
                    ' The stroke is transparent, so StrokeThickness 10 does not change what is
                    ' drawn. The columns show only their SCB fill.
                    ChartSeries.Add(New ColumnSeries With {.Title = Series_Title, .DataLabels = ShowLabels, .Values = tmpList_Values, .Stroke = clsThememanager.Default_Transparent, .Fill = New SolidColorBrush(SCB), .StrokeThickness = 10})
            End Select
            ' Zero ticks get no label; others are rounded to two decimals and get the unit
            ' appended, e.g. 7.126 with unit " kg" gives "7.13 kg". The formatter keeps the
            ' Einheit of this call until the next redraw.
            .AxisY.LabelFormatter = Function(value) If(Not value = 0, Math.Round(value, 2, MidpointRounding.AwayFromZero).ToString & Einheit, "")
            ' One label per row, so labels and values have equal counts.
            .AxisX.Labels = tmpList_AxisLables
            .LineChart.Series = ChartSeries
        End With
    End Sub
    ''' <summary>
    ''' Runs Source on the given connection and returns its open reader. The command is disposed on
    ''' return, but the reader still depends on SQLConn staying open until the caller has read and
    ''' closed it.
    ''' </summary>
    Private Async Function GetSQLString(ByVal Source As String, ByVal SQLConn As System.Data.SqlClient.SqlConnection) As Task(Of SqlClient.SqlDataReader)
        Dim ret As SqlClient.SqlDataReader
        Using cmd As New System.Data.SqlClient.SqlCommand(Source, SQLConn)
            ret = cmd.ExecuteReader
        End Using
        Return ret
    End Function
End Class
