' A WPF user control that runs a SQL query, splits the returned rows into chart series and shows
' them in either a cartesian chart or a pie chart. It also offers bindable title, subtitle,
' background and visibility properties. SetStatistik does the work: it stores its arguments in the
' Saved_ fields, opens a connection, groups consecutive rows by an ID column and builds one series
' per group. The edit menu handlers and RefreshChart replay those stored arguments with a new
' chart type or a new query, so SetStatistik must have run once before they can produce a chart.
' SetDDBCheck keeps the menu's check marks in line with the chart type that was drawn.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports LiveCharts
Imports LiveCharts.Configurations
Imports LiveCharts.Wpf
Imports LiveCharts.Helpers
Imports cyneren.base

''' <summary>
''' The constructor sets DataContext to the control itself, so the XAML binds straight to these
''' properties. Each setter raises PropertyChanged only when the stored value actually changes.
''' </summary>
Public Class UC_Statistik
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Event für das PropertyChanged System
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Kürzt den Titel auf maximal 30 Zeichen
    ''' </summary>
    ''' <param name="Title"></param>
    ''' <returns></returns>
    Private Function CutTitle(Title As String) As String
        CutTitle = Title
        ' Len returns 0 for Nothing, so a Nothing title comes back unchanged. Example: a
        ' 35-character title becomes its first 30 characters plus "...", 33 characters in all,
        ' while a title of exactly 30 characters stays as it is.
        If Len(Title) > 30 Then
            CutTitle = Left(Title, 30) & "..."
        End If
    End Function

#Region "UC Loading"
    ''' <summary>
    ''' Setzt die Loading Grafik für das LiveChart Userconrol
    ''' </summary>
    ''' <param name="Show"></param>
    Private Sub SetLoading(Show As Boolean)
        ' SetStatistik turns the overlay on before it does anything else and off in its Finally
        ' block, so the overlay also disappears when the query fails.
        If Show = True Then
            brdLoading.Visibility = Visibility.Visible
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

#Region "SQL Functions"
    ''' <summary>
    ''' Führt ein übergebenes SQL-Statement auf der angegebenen Verbindung aus
    ''' </summary>
    ''' <param name="Source">SQL-Statement</param>
    ''' <returns></returns>
    Private Function GetSQLString(ByVal Source As String, SQLConn As SqlConnection) As SqlDataReader
        ' ExecuteReader needs SQLConn to be open already. The caller owns the returned reader and
        ' disposes it. SetStatistik calls this through Task.Run so that the query itself runs off
        ' the UI thread.
        Using cmd As New SqlCommand(Source, SQLConn)
            GetSQLString = cmd.ExecuteReader()
        End Using
    End Function
#End Region


#Region "Statistik Control"
    ''' <summary>
    ''' These fields hold the last arguments passed to SetStatistik. The menu handlers and
    ''' RefreshChart send them again so that a chart can be rebuilt with only the chart type or the
    ''' query changed. Until SetStatistik has run they are Nothing, 0 and False.
    ''' </summary>
    Private Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, Saved_Einheit As String
    Private Saved_RoundingCount As Integer
    ''' <summary>
    ''' SetStatistik maps the codes 1 to 5 to the menu tags Liniendiagramm, Säulendiagramm,
    ''' Kuchendiagramm, Streudiagramm and Treppendiagramm. Code 3 selects the pie chart and every
    ''' other value the cartesian chart.
    ''' </summary>
    Private Saved_Charttype As Byte
    Private Saved_ShowLabels As Boolean
    ''' <summary>
    ''' These are the public fields behind UC_Statistik_Title and UC_Statistik_LegendLocation.
    ''' Writing them directly raises no PropertyChanged, so bound elements update only when the
    ''' properties are used.
    ''' </summary>
    Public UC_Statistik_Title_Value As String
    Public UC_Statistik_LegendLocation_Value As LiveCharts.LegendLocation
    Private UC_Title_Value As String = String.Empty
    Private UC_SubTitle_Value As String = String.Empty
    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' The default theme brush is replaced only by a brush that is not Nothing and whose colour
    ''' string differs.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = clsThememanager.Default_Green
    Public UC_EditTag_Value As String = String.Empty
    Private UC_Statistik_VisibilityChangeTyp_Value As Visibility = Visibility.Visible
    Private UC_Statistik_IsEnabled_Value As Boolean = True
    Private UC_Statistik_DisableAnimations_Value As Boolean = True

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        ' PropertyChanged is raised with the property name as written in each setter, so a renamed
        ' property must get its string changed too.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Public Property UC_Statistik_Title As String
        Get
            Return UC_Statistik_Title_Value
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' raises no notification. The same holds for UC_Title and UC_SubTitle.
            If value <> UC_Statistik_Title_Value Then
                UC_Statistik_Title_Value = value
                NotifyPropertyChanged("UC_Statistik_Title")
            End If
        End Set
    End Property
    Public Property UC_Statistik_LegendLocation As LiveCharts.LegendLocation
        Get
            Return UC_Statistik_LegendLocation_Value
        End Get
        Set(value As LiveCharts.LegendLocation)
            If value <> UC_Statistik_LegendLocation_Value Then
                UC_Statistik_LegendLocation_Value = value
                NotifyPropertyChanged("UC_Statistik_LegendLocation")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setzt den Titel des UC
    ''' </summary>
    ''' <param name="Title"></param>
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

    ''' <summary>
    ''' Setzt den Untertitel des UC
    ''' </summary>
    ''' <param name="Title"></param>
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

    ''' <summary>
    ''' Aktiviert oder deaktiviert den Uc
    ''' </summary>
    ''' <param name="IsEnabled"></param>
    Public Property UC_Statistik_IsEnabled() As Boolean
        Get
            Return UC_Statistik_IsEnabled_Value
        End Get
        Set(value As Boolean)
            If value <> UC_Statistik_IsEnabled_Value Then
                UC_Statistik_IsEnabled_Value = value
                NotifyPropertyChanged("UC_Statistik_IsEnabled")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Aktiviert oder deaktiviert die Animationen beim erstellen des Charts
    ''' </summary>
    ''' <param name="IsEnabled"></param>
    Public Property UC_Statistik_DisableAnimations() As Boolean
        Get
            Return UC_Statistik_DisableAnimations_Value
        End Get
        Set(value As Boolean)
            If value <> UC_Statistik_DisableAnimations_Value Then
                UC_Statistik_DisableAnimations_Value = value
                NotifyPropertyChanged("UC_Statistik_DisableAnimations")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Zeigt oder versteckt den Edit-Dropdownbutton
    ''' </summary>
    ''' <param name="IsVisible"></param>
    Public Property UC_IsEditDDBVisibility As Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setzt den Transformationseffekt des UC in welcher es sich öffnet
    ''' </summary>
    ''' <param name="Key"></param>
    Public Property UC_Statistik_VisibilityChangeTyp() As Visibility
        Get
            Return UC_Statistik_VisibilityChangeTyp_Value
        End Get
        Set(value As Visibility)
            If value <> UC_Statistik_VisibilityChangeTyp_Value Then
                UC_Statistik_VisibilityChangeTyp_Value = value
                NotifyPropertyChanged("UC_Statistik_VisibilityChangeTyp")
            End If
        End Set

    End Property

    ''' <summary>
    ''' Setzt die Hintergrungfarbe anhand der angegebenen SolidcolorBrush
    ''' </summary>
    ''' <param name="Background_SolidColorBrush"></param>
    Public Property UC_ElementBackground() As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(value As SolidColorBrush)
            ' A Nothing value is ignored and the previous brush stays. Brushes are compared by
            ' their string form, so two instances of the same colour count as equal. The stored
            ' value is a new brush parsed from that string, not the instance that was passed in.
            If IsNothing(value) = False AndAlso value.ToString <> UC_ElementBackground_Value.ToString Then
                UC_ElementBackground_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_ElementBackground")
            End If
        End Set
    End Property

#Region "DropDownButton"
    ''' <summary>
    ''' Führt den Linken Klick der Serie aus und aktiviert bzw. deaktiviert diese
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MI_SeriesPie_Click(sender As Object, e As RoutedEventArgs)
        ' The sender is late bound, and its Tag names the menu entry to check. SetStatistik then
        ' sets the check marks again from the chart type number it receives, here 3, which draws
        ' the pie chart. Because SetStatistik is an Async Sub, this handler returns before the
        ' chart is rebuilt.
        SetDDBCheck(CStr(sender.tag))
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, 3, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub
    Private Sub MI_SeriesColumn_Click(sender As Object, e As RoutedEventArgs)
        SetDDBCheck(CStr(sender.tag))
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

    ''' <summary>
    ''' Only the query is replaced. Column names, unit, rounding, data labels and chart type come
    ''' from the previous SetStatistik call, so the new query must return the same column names.
    ''' </summary>
    Public Sub RefreshChart(Source As String)
        Saved_Source = Source
        SetStatistik(Saved_Source, Saved_ColumnName_ID, Saved_ColumnName_AxisLabels, Saved_ColumnName_AxisValues, Saved_Charttype, Saved_Einheit, Saved_RoundingCount, Saved_ShowLabels)
    End Sub

    ''' <summary>
    ''' Setzt die Check-Property der MenuItems im Dropdownmenü des Edit-Dropdownbuttons anhand des übergeben Tags
    ''' </summary>
    ''' <param name="Kat"></param>
    Private Sub SetDDBCheck(Kat As String)
        ' Only items whose runtime type is named MenuItem are touched, so separators and other
        ' entries in the dropdown are skipped. Tag, IsChecked and Foreground are accessed late
        ' bound.
        For i = 0 To DDB_EditSeries.Items.Count - 1
            If DDB_EditSeries.Items(i).GetType.Name = "MenuItem" Then
                ' Items whose Tag equals Kat become checked and blue, and every other menu item is
                ' unchecked and grey. A Kat that matches no tag leaves all items unchecked.
                If DDB_EditSeries.Items(i).Tag = Kat Then
                    DDB_EditSeries.Items(i).ischecked = True
                    DDB_EditSeries.Items(i).Foreground = clsThememanager.Default_Blue
                Else
                    DDB_EditSeries.Items(i).ischecked = False
                    DDB_EditSeries.Items(i).Foreground = clsThememanager.Default_SlateGray
                End If
            End If
        Next
    End Sub


#End Region

#Region "Statistik Create"
    ''' <summary>
    ''' Erstellt eine LiveCharts Statistik anhand der übergegebenen Parameter in das LiveChart Usercontrol
    ''' </summary>
    ''' <param name="Source">SQL-Statement</param>
    ''' <param name="ColumnName_ID">Name der Spalten, in welcher neue Series anhand des Inhaltswechsels abegelegt werden</param>
    ''' <param name="ColumnName_AxisLabels">Name der Spalte, welche die AchsenLabels anthält</param>
    ''' <param name="ColumnName_AxisValues">Name der Spalte, welche die eigentlichen Pie & Line -Values enthält</param>
    ''' <param name="Einheit">Einheit - beispielsweise €</param>
    ''' <param name="RoundingCount">Anzahl aller Nachkommastellen, ab der gerundet werden soll</param>
    Public Async Sub SetStatistik(Source As String, ColumnName_ID As String, ColumnName_AxisLabels As String, ColumnName_AxisValues As String, Charttype As Byte, Einheit As String, RoundingCount As Integer, ShowLabels As Boolean)
        ' As an Async Sub, this cannot be awaited, and callers get control back at the first Await
        ' while the loading overlay is showing.
        SetLoading(True)
        Try
            Saved_Source = Source
            Saved_ColumnName_ID = ColumnName_ID
            Saved_ColumnName_AxisLabels = ColumnName_AxisLabels
            Saved_ColumnName_AxisValues = ColumnName_AxisValues
            Saved_Einheit = Einheit
            Saved_RoundingCount = RoundingCount
            Saved_Charttype = Charttype
            Saved_ShowLabels = ShowLabels

            ' Codes outside 1 to 5 change no check marks and create no series. If the query
            ' returns rows in that case, an empty cartesian chart is shown.
            Select Case Charttype
                Case 1
                    SetDDBCheck("Liniendiagramm")
                Case 2
                    SetDDBCheck("Säulendiagramm")
                Case 3
                    SetDDBCheck("Kuchendiagramm")
                Case 4
                    SetDDBCheck("Streudiagramm")
                Case 5

                    SetDDBCheck("Treppendiagramm")
            End Select


            ' Both charts are cleared before the query runs, so series from an earlier call never
            ' mix with the new ones.
            CartesianChart.Series.Clear()
            PieChart.Series.Clear()

            ' list holds the values of the group currently being read. listAxislabels collects the
            ' label of every row in every group and later becomes the X axis labels. strID starts
            ' as Nothing, so Len gives 0 on the first row.
            Dim list As List(Of Double) = New List(Of Double)
            Dim listAxislabels As List(Of String) = New List(Of String)
            Dim strID, strAxislabels As String

            Dim seriesCollection As New SeriesCollection

            ' The connection stays in scope until all series are built, because GetAuftragsColors
            ' receives SQLConn while the series are created.
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Only ExecuteReader runs on a worker thread. After the Await, the rows are read
                ' with synchronous Read calls back on the calling context.
                Using drSource As SqlDataReader = Await Task(Of SqlDataReader).Run(Function() GetSQLString(Source, SQLConn))

                    While drSource.Read
                        ' This seeds the first group, and it does so again on any row while the
                        ' current ID value is an empty string.
                        If Len(strID) = 0 Then
                            strID = drSource(ColumnName_ID).ToString
                            strAxislabels = CutTitle(drSource(ColumnName_AxisLabels).ToString)
                        End If

                        ' Rows are grouped only while equal IDs follow one another, so the query
                        ' should be ordered by the ID column; an ID that reappears later starts a
                        ' new series. Example: the rows (A, Jan, 5), (A, Feb, 7), (B, Jan, 3) give
                        ' series A with [5, 7], series B with [3], and axis labels Jan, Feb, Jan.
                        If drSource(ColumnName_ID).ToString = strID Then
                            strID = drSource(ColumnName_ID).ToString
                            ' The title follows the newest row, so a series is titled with the
                            ' label of its group's last row. In the example above, series A is
                            ' titled "Feb".
                            strAxislabels = CutTitle(drSource(ColumnName_AxisLabels).ToString)
                            ' A database NULL turns into an empty string here, which Nz makes 0.
                            list.Add(Functions.Nz(drSource(ColumnName_AxisValues).ToString, 0))
                            listAxislabels.Add(strAxislabels)
                        Else
                            ' The ID has changed, so the collected values become a series before
                            ' the current row opens the next group.
                            Dim values = New ChartValues(Of Double)
                            For i = 0 To list.Count - 1
                                values.Add(list(i))
                            Next

                            ' Code 1 builds a ColumnSeries and code 2 a LineSeries. The same
                            ' mapping is repeated below for the last group, so both blocks must be
                            ' changed together.
                            Select Case Charttype
                                Case 1
                                    Dim lineSeries As Object = New ColumnSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                                    ' Colours are applied only when the ID column name is exactly
                                    ' "Auftragsstatus". The fill is looked up from the series
                                    ' title, lngActClientID and the connection.
                                    If ColumnName_ID = "Auftragsstatus" Then
                                        lineSeries.Fill = cyneren.base.Colors.GetAuftragsColors(strAxislabels, lngActClientID, SQLConn)
                                    End If
                                    seriesCollection.add(lineSeries)
                                Case 2
                                    Dim lineSeries As Object = New LineSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                                    seriesCollection.add(lineSeries)
                                Case 3
                                    Dim pieSeries As Object = New PieSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                                    If ColumnName_ID = "Auftragsstatus" Then
                                        pieSeries.Fill = cyneren.base.Colors.GetAuftragsColors(strAxislabels, lngActClientID, SQLConn)
                                    End If
                                    seriesCollection.add(pieSeries)
                                Case 4
                                    Dim scatterSeries As Object = New ScatterSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                                    seriesCollection.add(scatterSeries)
                                Case 5
                                    Dim stepLineSeries As Object = New StepLineSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                                    seriesCollection.add(stepLineSeries)
                            End Select

                            ' The row that triggered the change becomes the first value of the new
                            ' group, and its label is still added to the shared axis label list.
                            list.Clear()
                            strID = drSource(ColumnName_ID).ToString
                            strAxislabels = CutTitle(drSource(ColumnName_AxisLabels).ToString)
                            list.Add(Functions.Nz(drSource(ColumnName_AxisValues).ToString, 0))
                            listAxislabels.Add(strAxislabels)
                        End If
                    End While
                End Using
                ' list is empty only when the reader returned no rows, because the first row
                ' always goes into it.
                If list.Count = 0 Then
                    brdNoData.Visibility = Visibility.Visible
                Else
                    brdNoData.Visibility = Visibility.Collapsed
                    ' The last group never meets an ID change inside the loop, so it is turned
                    ' into a series here.
                    Dim values = New ChartValues(Of Double)
                    For i = 0 To list.Count - 1
                        values.Add(list(i))
                    Next

                    Select Case Charttype
                        Case 1
                            Dim lineSeries As Object = New ColumnSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                            If ColumnName_ID = "Auftragsstatus" Then
                                lineSeries.Fill = cyneren.base.Colors.GetAuftragsColors(strAxislabels, lngActClientID, SQLConn)
                            End If
                            seriesCollection.add(lineSeries)
                        Case 2
                            Dim lineSeries As Object = New LineSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                            seriesCollection.add(lineSeries)
                        Case 3
                            Dim pieSeries As Object = New PieSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                            If ColumnName_ID = "Auftragsstatus" Then
                                pieSeries.Fill = cyneren.base.Colors.GetAuftragsColors(strAxislabels, lngActClientID, SQLConn)
                            End If
                            seriesCollection.add(pieSeries)
                        Case 4
                            Dim scatterSeries As Object = New ScatterSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                            seriesCollection.add(scatterSeries)
                        Case 5
                            Dim stepLineSeries As Object = New StepLineSeries() With {.Title = strAxislabels, .DataLabels = Saved_ShowLabels, .Values = values}
                            seriesCollection.add(stepLineSeries)
                    End Select

                    ' Example: with RoundingCount 0 and Einheit "€", the value 2.5 rounds away
                    ' from zero to 3 and is shown as "3€". Math.Round accepts only 0 to 15 digits.
                    Dim formatter = Function(value) Math.Round(value, RoundingCount, MidpointRounding.AwayFromZero).ToString & Einheit

                    ' Only code 3 fills the pie chart and its axes. The other chart is collapsed
                    ' so that just one of them is visible.
                    If Charttype = 3 Then
                        PieAxisY.LabelFormatter = formatter
                        PieAxisX.Labels = listAxislabels
                        PieChart.Series = seriesCollection
                        PieChart.Visibility = Visibility.Visible
                        CartesianChart.Visibility = Visibility.Collapsed
                    Else
                        CartesianAxisY.LabelFormatter = formatter
                        ' The previous label list is cleared before it is replaced, and ?. covers
                        ' the first call, when Labels is still Nothing.
                        CartesianAxisX.Labels?.Clear()
                        CartesianAxisX.Labels = listAxislabels
                        CartesianChart.Series = seriesCollection
                        CartesianChart.Visibility = Visibility.Visible
                        PieChart.Visibility = Visibility.Collapsed
                    End If
                End If
            End Using
        Catch ex As Exception
            ' A failing query leaves the charts empty instead of ending the program.
        Finally
            ' This runs after a successful load, after an empty result and after a caught
            ' exception alike.
            SetLoading(False)
        End Try

    End Sub
#End Region

#End Region

End Class
