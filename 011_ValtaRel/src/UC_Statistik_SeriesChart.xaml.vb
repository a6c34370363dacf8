' This WPF user control runs a query and draws its two result columns as a single LiveCharts line
' series, or shows a no-data border instead. The host sets the title, unit, colours, stroke,
' labels and rounding properties before calling SetStatistik. SetStatistik clears the old series
' and opens its own connection for the given command. It reads the first column as X labels and
' the second as Y values, then shows either the chart or the border.
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Imports cyneren.base

Class UC_Statistik_Series
    Implements INotifyPropertyChanged

#Region "Neuer Code"
    Public Property UC_ChartSeries_Color As SolidColorBrush
    Public Property UC_ChartSeries_Einheit As String
    Public Property UC_ChartSeries_Titel As String
#End Region

    Public Property UC_ChartSeries_ShowLabels As Boolean
    ''' <summary>
    ''' FormatCount uses this both for Math.Round and as the "N" format precision, so with 2 and
    ''' unit "kg", 3.456 becomes "3.46 kg".
    ''' </summary>
    Public Property UC_ChartSeries_Rounding As Integer = 2
    Public Property UC_ChartSeries_StrokeThickness As Integer = 2
    ''' <summary>
    ''' At 0 the area fill under the line is fully transparent, leaving only the stroke visible.
    ''' </summary>
    Public Property UC_ChartSeries_BodyOpacity As Double = 0
    Public Property UC_ChartSeries_BodyColor As Color = clsThememanager.Color_Default_Red

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The control is its own binding source.
        DataContext = Me ' Binding erzeugen
    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


#Region "Funktionen"


    Private Function FormatCount(value As Double) As String
        Return Math.Round(value, UC_ChartSeries_Rounding, MidpointRounding.AwayFromZero).ToString("N" & UC_ChartSeries_Rounding) & " " &
               UC_ChartSeries_Einheit
    End Function


    ''' <summary>
    ''' Being Async Sub, callers cannot await it, and the chart updates after the query completes.
    ''' </summary>
    Public Async Sub SetStatistik(cmd As SqlClient.SqlCommand, ColName1 As String, ColName2 As String)

        SeriesChart.Series.Clear()

        ' The connection is disposed when this block ends, including through Exit Sub, so all
        ' reading must happen inside it.
        Using conChart = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Try
                cmd.Connection = conChart
            Catch ex As Exception

            End Try

            Try

                Dim ListXValues As New List(Of String)
                Dim ChartSeries As New SeriesCollection
                Dim chartYValues As New ChartValues(Of Double)


                Using dr As SqlClient.SqlDataReader = Await cmd.ExecuteReaderAsync
                    If dr.HasRows = True Then
                        SeriesChart.Visibility = Visibility.Visible
                        brdNoData.Visibility = Visibility.Collapsed

                        Do While Await dr.ReadAsync
                            ' X labels and Y values are added in step, so label i belongs to value
                            ' i; a null Y becomes 0.
                            ListXValues.Add(CStr(dr.Item(ColName1)))
                            chartYValues.Add(CDbl(Nz((dr.Item(ColName2)), 0)))
                        Loop
                    Else
                        SeriesChart.Visibility = Visibility.Collapsed
                        brdNoData.Visibility = Visibility.Visible
                        Exit Sub
                    End If
                End Using


                ' Only a positive value counts as data, so Y values 0, -3, 0 still show the
                ' no-data border.
                Dim HasData = False
                For i = 0 To chartYValues.Count - 1
                    If chartYValues(i) > 0 Then
                        HasData = True
                        Exit For
                    End If
                Next

                If HasData Then

                    Dim Line1 As New LineSeries() With {
                            .Title = UC_ChartSeries_Titel,
                            .DataLabels = UC_ChartSeries_ShowLabels,
                            .Values = chartYValues,
                            .StrokeThickness = UC_ChartSeries_StrokeThickness,
                            .Stroke = UC_ChartSeries_Color,
                            .Fill = New SolidColorBrush With {.Opacity = UC_ChartSeries_BodyOpacity, .Color = UC_ChartSeries_BodyColor}
                        }


                    ChartSeries.Add(Line1)

                    AxisY.LabelFormatter = AddressOf FormatCount
                    AxisX.Labels = ListXValues

                    SeriesChart.Series = ChartSeries
                Else

                    SeriesChart.Visibility = Visibility.Collapsed
                    brdNoData.Visibility = Visibility.Visible
                End If

            Catch ex As Exception
                ' Any query, conversion or chart error is traced and shows the no-data border.
                SeriesChart.Visibility = Visibility.Collapsed
                brdNoData.Visibility = Visibility.Visible
                System.Diagnostics.Trace.TraceError(ex.ToString())
            End Try
        End Using

    End Sub

#End Region
End Class
