' Shows, for the current Kataster and client, how often each ObjectArt occurs among non-deleted
' rows, as a pie chart and a column chart limited to the top N types. When the page becomes
' visible, LoadAsync rebuilds both charts; it runs on the UI thread, because the background thread
' only passes it to MainWindow_Global.Dispatcher.Invoke. FillTop then rebuilds a dropdown of
' choices from 1 to 20. Picking a choice, or typing a number, changes lngChart_Top and reloads.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Kataster_Statistik

    ''' <summary>
    ''' Row limit for the query, shared by the loader and the top-N controls; it starts at 10.
    ''' </summary>
    Dim lngChart_Top As Long = 10

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            ' Reloads only when the colours were flagged as changed or the pie is still empty. The
            ' flag is reset first, so the next visibility change does not load again.
            If DicMainPages(lngActDBObjectID).boolColorChanged Or Chart_Statistik.Series.Count = 0 Then
                DicMainPages(lngActDBObjectID).boolColorChanged = False

                lblLoading.Visibility = Visibility.Visible
                Dim backgroundFillTask = New System.Threading.Thread(
                            Sub()
                                MainWindow_Global.Dispatcher.Invoke(
                                    Sub()
                                        'Background Worker
                                        LoadAsync()
                                    End Sub)
                            End Sub)
                backgroundFillTask.IsBackground = True
                backgroundFillTask.Start()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the pie chart and fills both charts from one query on a connection that is opened
    ''' here and disposed at the end.
    ''' </summary>
    Private Sub LoadAsync()


        'ChartStatistik
        Chart_Statistik.Series.Clear()

        Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            CheckKatasterColors(DicMainPages(lngActDBObjectID).strActKatasterShortName, cn)

            Dim seriesCollection As LiveCharts.SeriesCollection = New LiveCharts.SeriesCollection
            Dim lstLabels As New List(Of String)

            ' Groups by deleteUserID as well, so the HAVING clause keeps only rows with
            ' deleteUserID = 0. Sorting by the count in descending order makes TOP keep the most
            ' frequent types.
            Dim strQuery As String = "SELECT TOP " & CStr(lngChart_Top) & " ObjectArt, COUNT(ObjectArt) AS Anzahl
            FROM vw_Flexi" & DicMainPages(lngActDBObjectID).strActKatasterShortName & "_" & lngActClientID & "
            GROUP BY ObjectArt, deleteUserID
            HAVING (deleteUserID = 0)
            ORDER By Anzahl DESC"

            Using sqlCmd As SqlCommand = New SqlCommand(strQuery, cn)

                Using sdr As SqlDataReader = sqlCmd.ExecuteReader

                    While sdr.Read()

                        Dim chartValues = New LiveCharts.ChartValues(Of Double)

                        Dim strObjectArt As String = Nz(sdr.GetValue(0))

                        ' If Nz gives back Nothing for the ObjectArt, the row is skipped, so it
                        ' gets neither a slice nor a column.
                        If IsNothing(strObjectArt) = True Then Continue While

                        ' Each slice is its own series holding a single value, the row's count.
                        chartValues.Add(sdr.GetValue(1))

                        Dim strColor = cyneren.base.Kataster.GetObjectArtColor(DicMainPages(lngActDBObjectID).strActKatasterShortName, strObjectArt, lngActClientID, cn)

                        ' Types with no stored colour fall back to dark grey.
                        If Len(strColor) = 0 Then
                            strColor = "#404040"
                        End If

                        Dim painter As System.Windows.Media.Brush = New System.Windows.Media.BrushConverter().ConvertFromString(strColor)

                        ' A 35-character name becomes its first 30 characters plus "...", 33
                        ' characters in all.
                        If Len(strObjectArt) > 30 Then
                            strObjectArt = Left(strObjectArt, 30) & "..."
                        End If

                        Dim serie As New LiveCharts.Wpf.PieSeries With {
                        .Title = strObjectArt,
                        .Values = chartValues,
                        .DataLabels = True,
                        .Fill = painter,
                        .StrokeThickness = 0
                        }

                        Chart_Statistik.Series.Add(serie)



                        'VErsuch für CartisianChart
                        '______________________________________________________________________________________________

                        Dim strName As String = sdr.GetValue(0)

                        ' The column series reads the name and count of the same row again and
                        ' looks up its colour a second time.
                        Dim dblAnzahl As Double = sdr.GetValue(1)

                        Dim strColorA = cyneren.base.Kataster.GetObjectArtColor(DicMainPages(lngActDBObjectID).strActKatasterShortName, strName, lngActClientID, cn)

                        If Len(strColorA) = 0 Then strColorA = "#404040"

                        Dim painterA As System.Windows.Media.Brush = New System.Windows.Media.BrushConverter().ConvertFromString(strColorA)

                        If Len(strName) > 30 Then
                            strName = Left(strName, 30) & "..."
                        End If


                        Dim seriesA As New LiveCharts.Wpf.ColumnSeries With {.Title = strName, .DataLabels = True}

                        seriesA.Values = New LiveCharts.ChartValues(Of Double) From {dblAnzahl}

                        seriesA.Fill = painterA


                        seriesCollection.Add(seriesA)

                        '______________________________________________________________________________________________

                        lstLabels.Add(strName)

                    End While

                End Using

            End Using

            ' One label is added per column series in the same loop, so label i belongs to column
            ' i.
            AxisX.Labels = lstLabels

            CartesianChart.Series = seriesCollection

        End Using

        lblLoading.Visibility = Visibility.Collapsed

        ' Rebuilds the dropdown and refreshes the two top-N texts from the current lngChart_Top.
        FillTop()

    End Sub

    ''' <summary>
    ''' Both buttons do the same thing: they set the edit target to ObjectArt and open the
    ''' field-value editor page.
    ''' </summary>
    Private Sub BtnEditObjectArt_Click(sender As Object, e As RoutedEventArgs)
        strActEditControl = "ObjectArt"
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)
    End Sub

    Private Sub BtnEditObjectArt1_Click(sender As Object, e As RoutedEventArgs)
        strActEditControl = "ObjectArt"
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)
    End Sub

    Private Sub TxtAddTop_PieChart_TextChanged(sender As Object, e As TextChangedEventArgs)

        'ChartTop ist Neutralisiert

        Dim strNewTop As String = txtAddTop_PieChart.Text

        ' FillTop and ItemGeneration_Click set this text to values such as "Top 7", which are not
        ' numeric, so setting it does not reload. A typed "5" sets the limit to 5 and reloads.
        If IsNumeric(strNewTop) = True Then
            If CLng(strNewTop) <> lngChart_Top Then
                lngChart_Top = CLng(strNewTop)
                LoadAsync()
            End If
        End If

    End Sub

    Private Sub DDButton_Click(sender As Object, e As RoutedEventArgs)
        FillTop()
    End Sub

    Private Sub ItemGeneration_Click(sender As Object, e As RoutedEventArgs)

        ' The headers are the integers 1 to 20, so the string becomes, for example, "7".
        Dim strNewTop As String = sender.header

        If IsNumeric(strNewTop) = True Then
            If CLng(strNewTop) <> lngChart_Top Then

                lngChart_Top = CLng(strNewTop)
                LoadAsync()
                ' LoadAsync has already called FillTop, which wrote "Top 7" here. This line
                ' overwrites it with "Anzahl Top 7", which again does not trigger a reload.
                txtAddTop_PieChart.Text = "Anzahl Top " & CStr(CLng(strNewTop))
                TeBloTop.Text = "Anzahl Top " & CStr(lngChart_Top) & " "
            End If

        End If

    End Sub

    Private Sub FillTop()

        ' Clearing first stops repeated calls from adding duplicate entries.
        If DDButton.Items.Count > 0 Then DDButton.Items.Clear()

        For i = 1 To 20
            Dim NewMenueItem As New MenuItem With {.Header = i, .Foreground = clsThememanager.Default_SlateGray}
            AddHandler NewMenueItem.Click, AddressOf ItemGeneration_Click
            DDButton.Items.Add(NewMenueItem)

        Next

        txtAddTop_PieChart.Text = "Top " & CStr(lngChart_Top)
        TeBloTop.Text = "Anzahl Top " & CStr(lngChart_Top) & " "

    End Sub

End Class
