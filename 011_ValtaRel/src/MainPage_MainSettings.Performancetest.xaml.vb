' Runs a series of SQL Server performance measurements against the currently selected server and
' database, and shows each result as a colored dot with a label in a legend. A single connection
' is opened for the run. clsSqlPerfTester prepares temp tables, then runs timed benchmarks:
' connection, inserts, selects and parallel selects. It then reads wait statistics for CPU, I/O,
' TempDB, locks, parallelism and network. SetInfo turns each value and its band into label text,
' and each value is sorted into one of four color bands by fixed thresholds. A failing
' wait-statistics step only grays its own row, while any other failure ends the run and shows the
' exception message in the subtitle.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base.BaseFiles
Imports cyneren.base.SQL
Imports cyneren.base.BaseClasses
Imports cyneren.base
Imports ControlzEx.Standard
Imports OsmSharp


Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' Async Sub event handler that awaits every measurement in turn, so the legend rows are built
    ''' in a fixed order on the UI thread. Exceptions that no inner Try catches reach the outer
    ''' Catch, which ends the run.
    ''' </summary>
    Private Async Sub MI_SQL_Performancetest_Click(sender As Object, e As RoutedEventArgs)
        ' Shared drawing state for all rows: height and radius are set once, while StezFill and
        ' StezComputing are overwritten by each step's band check before its row is built.
        Dim StezHeight As Double
        Dim StezComputing As String
        Dim StezRadius As CornerRadius
        Dim StezFill As SolidColorBrush


        ' Benchmark results exactly as clsSqlPerfTester returns them; the thresholds below are
        ' compared directly against these values.
        Dim GridConnectionSpeed As Long
        Dim InsertCount As Integer
        Dim GridInserts As Long
        Dim GridSelects As Long
        Dim GridParallel As Long

        ' Declared as Object, so the threshold comparisons and the SetInfo calls on these values
        ' are resolved at run time from whatever type the getter returns.
        Dim ICPU As Object
        Dim IIO As Object
        Dim ITempDB As Object
        Dim ILock As Object
        Dim INetwork As Object
        ' Before and After are wait-statistic snapshots taken around a second parallel run; Tasks
        ' holds that run's result and is the divisor of the ratio.
        Dim WaitStatsBefore As Long
        Dim WaitStatsAfter As Long
        Dim WaitStatsTime As Long
        Dim WaitStatsTasks As Long

        ' The subtitle names the step in progress and is updated before each group of
        ' measurements, so the user can see which step is slow.
        UC_SQL_Performancetest.UC_SubTitle = "laden..."
        UC_SQL_Performancetest.UC_Title = "Performancetest (Prüfung läuft...)"

        ' Removes the previous run's legend so a repeated click does not stack a second set of
        ' rows.
        UC_SQL_Performancetest.GrObjects.Children.Clear()

        ' One connection serves every step except MeasureConnectionSpeed, which gets none. The
        ' Using block disposes it after the last row or after the outer Catch.
        Using NewSQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' The four band colors are read once; green, dark green, dark yellow and red match
            ' bands 1 to 4 passed to SetInfo.
            Dim colGreen = clsThememanager.Default_Green
            Dim colGreenD = clsThememanager.Default_Green_Dark
            Dim colYellowD = clsThememanager.Default_Yellow_Dark
            Dim colRed = clsThememanager.Default_Red

            'Legende Anzeigen für die einzelnen Flächen
            Dim SPLegend As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(5, 0, 0, 5), .Opacity = 0.5}

            ' The control stays disabled for the whole run, so another click cannot start a second
            ' run in parallel. It is re-enabled after the last step or when a step fails.
            Try
            UC_SQL_Performancetest.IsEnabled = False
            Dim PerfTester As New clsSqlPerfTester()

            ' The legend is attached before any measurement, so each row appears as soon as its
            ' step finishes. It stays at the half opacity set above until the run completes.
            UC_SQL_Performancetest.GrObjects.Children.Add(SPLegend)

            ' Runs before any benchmark that uses the same connection; if it throws, the outer
            ' Catch ends the run before any row is added.
            Await PerfTester.InitializeTempTables(NewSQLConn)

            'Connectiontest
            StezHeight = 8
            ' A corner radius of at least half the size makes WPF draw the 8x8 Border as a round
            ' dot.
            StezRadius = New CornerRadius(StezHeight)

            UC_SQL_Performancetest.UC_SubTitle = "Prüfe Connection..."

            ' Bands: up to 20 is green, 21–35 dark green, 36–50 dark yellow, above 50 red. The
            ' value is a Long, so the whole-number limits leave no gaps and exactly one If
            ' matches. For example, 28 gives band 2, dark green, and SetInfo(2, 28).
            GridConnectionSpeed = Await PerfTester.MeasureConnectionSpeed()
            If GridConnectionSpeed <= 20 Then StezFill = colGreen : StezComputing = SetInfo(1, GridConnectionSpeed)
            If GridConnectionSpeed >= 21 AndAlso
               GridConnectionSpeed <= 35 Then StezFill = colGreenD : StezComputing = SetInfo(2, GridConnectionSpeed)
            If GridConnectionSpeed >= 36 AndAlso
               GridConnectionSpeed <= 50 Then StezFill = colYellowD : StezComputing = SetInfo(3, GridConnectionSpeed)
            If GridConnectionSpeed > 50 Then StezFill = colRed : StezComputing = SetInfo(4, GridConnectionSpeed)

            Dim LBLX As New TextBlock With {.Text = "SQL-Connection " & "(" + StezComputing & ")",
                                           .Margin = New Thickness(5, 0, 0, 0),
                                           .FontSize = 11,
                                           .FontWeight = FontWeights.SemiBold,
                                           .Foreground = clsThememanager.Default_SlateGray}

            Dim AntX As New Border With {.Height = StezHeight,
                                         .Width = StezHeight,
                                         .CornerRadius = StezRadius,
                                         .Background = StezFill}

            ' Each row is a horizontal StackPanel holding the dot and the label. The tooltip sits
            ' on the whole row, with its show delay taken from the Main_ToolTipShowDelay resource.
            ' FindResource throws if that key is missing, which would end the run in the outer
            ' Catch.
            Dim SP As New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die durchschnittliche Zeit zum Aufbau einer SQL-Datenbankverbindung (in ms)."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))

            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)

            'Insertstest
            UC_SQL_Performancetest.UC_SubTitle = "Prüfe Inserts..."

            ' The same count goes to the benchmark and, formatted by GetThousandsPoints, into the
            ' tooltip, so both always show the same number.
            InsertCount = 10000
            GridInserts = Await (PerfTester.RunInsertBenchmark(NewSQLConn, InsertCount))

            ' Insert bands use limits of 1000, 2500 and 4000. For example, 3000 falls in band 3
            ' and is shown in dark yellow.
            If GridInserts <= 1000 Then StezFill = colGreen : StezComputing = SetInfo(1, GridInserts)
            If GridInserts >= 1001 AndAlso
               GridInserts <= 2500 Then StezFill = colGreenD : StezComputing = SetInfo(2, GridInserts)
            If GridInserts >= 2501 AndAlso
               GridInserts <= 4000 Then StezFill = colYellowD : StezComputing = SetInfo(3, GridInserts)
            If GridInserts > 4000 Then StezFill = colRed : StezComputing = SetInfo(4, GridInserts)

            ' LBLX, AntX and SP are reused as variables, but each New creates a fresh element; the
            ' rows added earlier stay in SPLegend unchanged.
            LBLX = New TextBlock With {.Text = "SQL-Inserts " & "(" + StezComputing & ")",
                                           .Margin = New Thickness(5, 0, 0, 0),
                                           .FontSize = 11,
                                           .FontWeight = FontWeights.SemiBold,
                                           .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                         .Width = StezHeight,
                                         .CornerRadius = StezRadius,
                                         .Background = StezFill}
            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Gesamtzeit für " & GetThousandsPoints(InsertCount, False) & " INSERT-Operationen und ermittelt damit die Performance der SQL-Datenbank."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)


            'Selectstest
            UC_SQL_Performancetest.UC_SubTitle = "Prüfe Selects..."

            ' Select bands use limits of 150, 225 and 300. The record count in this row's tooltip
            ' is fixed text and is not passed to RunSelectBenchmark.
            GridSelects = Await (PerfTester.RunSelectBenchmark(NewSQLConn))
            If GridSelects <= 150 Then StezFill = colGreen : StezComputing = SetInfo(1, GridSelects)
            If GridSelects >= 151 AndAlso
               GridSelects <= 225 Then StezFill = colGreenD : StezComputing = SetInfo(2, GridSelects)
            If GridSelects >= 226 AndAlso
               GridSelects <= 300 Then StezFill = colYellowD : StezComputing = SetInfo(3, GridSelects)
            If GridSelects > 300 Then StezFill = colRed : StezComputing = SetInfo(4, GridSelects)

            LBLX = New TextBlock With {.Text = "SQL-Abfragen " & "(" + StezComputing & ")",
                                           .Margin = New Thickness(5, 0, 0, 0),
                                           .FontSize = 11,
                                           .FontWeight = FontWeights.SemiBold,
                                           .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                         .Width = StezHeight,
                                         .CornerRadius = StezRadius,
                                         .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit, die zum Lesen von 100.000 Datensätze benötigt wird."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)

            UC_SQL_Performancetest.UC_SubTitle = "Prüfe Parallelität..."

            ' The arguments 10 and 50 match the tooltip's 10 parallel clients with 50 SELECTs
            ' each. Bands use limits of 8000, 11500 and 15000; for example, 12000 falls in band 3.
            GridParallel = Await (PerfTester.RunParallelBenchmark(NewSQLConn, 10, 50))
            If GridParallel <= 8000 Then StezFill = colGreen : StezComputing = SetInfo(1, GridParallel)
            If GridParallel >= 8001 AndAlso
               GridParallel <= 11500 Then StezFill = colGreenD : StezComputing = SetInfo(2, GridParallel)
            If GridParallel >= 11501 AndAlso
               GridParallel <= 15000 Then StezFill = colYellowD : StezComputing = SetInfo(3, GridParallel)
            If GridParallel > 15000 Then StezFill = colRed : StezComputing = SetInfo(4, GridParallel)

            LBLX = New TextBlock With {.Text = "SQL-Parallelität " & "(" + StezComputing & ")",
                                           .Margin = New Thickness(5, 0, 0, 0),
                                           .FontSize = 11,
                                           .FontWeight = FontWeights.SemiBold,
                                           .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                         .Width = StezHeight,
                                         .CornerRadius = StezRadius,
                                         .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit, in der 10 Clients parallel 50 SELECT-Abfragen ausführen – zeigt die Leistungsfähigkeit der Datenbank unter Last."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)


            'WaitStats
            '  CPU
            '  I/O
            '  Festplatten
            '  Tempdb-Allocation
            '  Locking/Blocking
            '  Parallelisierungsverhalten
            '     => 10 Clients greifen parallel auf die Datenbank zu, jeder führt 50 SELECT-Abfragen aus.
            '  Netzwerk

            UC_SQL_Performancetest.UC_SubTitle = "Prüfe WaitStats..."

            'CPU
            Try
                ' Each wait-statistics step has its own Try, so a failure grays only that row and
                ' the run goes on to the next step. CPU bands use limits of 10000, 30000 and
                ' 50000.
                ICPU = Await PerfTester.GetCPUWaitMs(NewSQLConn)
                If ICPU <= 10000 Then StezFill = colGreen : StezComputing = SetInfo(1, ICPU)
                If ICPU >= 10001 AndAlso
                   ICPU <= 30000 Then StezFill = colGreenD : StezComputing = SetInfo(2, ICPU)
                If ICPU >= 30001 AndAlso
                   ICPU <= 50000 Then StezFill = colYellowD : StezComputing = SetInfo(3, ICPU)
                If ICPU > 50000 Then StezFill = colRed : StezComputing = SetInfo(4, ICPU)

            Catch ex As Exception
                ' Any exception type, not only a permission error, leads to this gray row and
                ' label.
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "CPU " & "(" + StezComputing + ")",
                                           .Margin = New Thickness(5, 0, 0, 0),
                                           .FontSize = 11,
                                           .FontWeight = FontWeights.SemiBold,
                                           .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                         .Width = StezHeight,
                                         .CornerRadius = StezRadius,
                                         .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die CPU-Wartezeit des SQL-Servers aufgrund von CPU-Engpässen."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)


            'IO
            Try
                ' Disk I/O bands use limits of 20000, 60000 and 100000; for example, 75000 falls
                ' in band 3. The row is labelled Festplatte.
                IIO = Await PerfTester.GetIOWaitMs(NewSQLConn)
                If IIO <= 20000 Then StezFill = colGreen : StezComputing = SetInfo(1, IIO)
                If IIO >= 20001 AndAlso
                   IIO <= 60000 Then StezFill = colGreenD : StezComputing = SetInfo(2, IIO)
                If IIO >= 60001 AndAlso
                   IIO <= 100000 Then StezFill = colYellowD : StezComputing = SetInfo(3, IIO)
                If IIO > 100000 Then StezFill = colRed : StezComputing = SetInfo(4, IIO)

            Catch ex As Exception
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "Festplatte" & " (" + StezComputing + ")",
                                               .Margin = New Thickness(5, 0, 0, 0),
                                               .FontSize = 11,
                                               .FontWeight = FontWeights.SemiBold,
                                               .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                             .Width = StezHeight,
                                             .CornerRadius = StezRadius,
                                             .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit für Festplatten-Lese- und Schreibzugriffe."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)

            'tempdb
            Try
                ' TempDB bands use limits of 5000, 27500 and 50000; for example, 5000 is still
                ' band 1 and 5001 is band 2.
                ITempDB = Await PerfTester.GetTempDBWaitMs(NewSQLConn)
                If ITempDB <= 5000 Then StezFill = colGreen : StezComputing = SetInfo(1, ITempDB)
                If ITempDB >= 5001 AndAlso
                   ITempDB <= 27500 Then StezFill = colGreenD : StezComputing = SetInfo(2, ITempDB)
                If ITempDB >= 27501 AndAlso
                   ITempDB <= 50000 Then StezFill = colYellowD : StezComputing = SetInfo(3, ITempDB)
                If ITempDB > 50000 Then StezFill = colRed : StezComputing = SetInfo(4, ITempDB)

            Catch ex As Exception
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "Belastung TempDB" & " (" + StezComputing + ")",
                                                          .Margin = New Thickness(5, 0, 0, 0),
                                                          .FontSize = 11,
                                                          .FontWeight = FontWeights.SemiBold,
                                                          .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                                    .Width = StezHeight,
                                                    .CornerRadius = StezRadius,
                                                    .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit, die der SQL-Server wegen TempDB-Wartevorgängen (PAGELATCH) blockiert ist."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)

            Try
                ' Lock wait bands use limits of 2000, 11000 and 20000. The subtitle is not updated
                ' here or for the parallel step, so it still reads "Prüfe WaitStats...".
                ILock = Await PerfTester.GetLockWaitMs(NewSQLConn)
                If ILock <= 2000 Then StezFill = colGreen : StezComputing = SetInfo(1, ILock)
                If ILock >= 2001 AndAlso
                   ILock <= 11000 Then StezFill = colGreenD : StezComputing = SetInfo(2, ILock)
                If ILock >= 11001 AndAlso
                   ILock <= 20000 Then StezFill = colYellowD : StezComputing = SetInfo(3, ILock)
                If ILock > 20000 Then StezFill = colRed : StezComputing = SetInfo(4, ILock)

            Catch ex As Exception
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "Blocking im System" & " (" + StezComputing + ")",
                                                      .Margin = New Thickness(5, 0, 0, 0),
                                                      .FontSize = 11,
                                                      .FontWeight = FontWeights.SemiBold,
                                                      .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                                    .Width = StezHeight,
                                                    .CornerRadius = StezRadius,
                                                    .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit, die der SQL-Server wegen Sperren (Locks) warten musste."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)
            'Parallel
            Try
                ' The order of these three awaits matters: the difference only covers the
                ' benchmark's own wait time because the second parallel run sits between the two
                ' snapshots. The whole block shares one Try, so a failing benchmark also grays the
                ' row.
                WaitStatsBefore = Await PerfTester.GetWaitStats(NewSQLConn)
                WaitStatsTasks = Await (PerfTester.RunParallelBenchmark(NewSQLConn, 10, 50))
                WaitStatsAfter = Await PerfTester.GetWaitStats(NewSQLConn)

                WaitStatsTime = WaitStatsAfter - WaitStatsBefore
                ' Clamping to 0 keeps the ratio below from going negative and sends it through the
                ' zero branch.
                If WaitStatsTime < 0 Then WaitStatsTime = 0

                ' Effizienz berechnen
                Dim ParallelismRatio As Double = If(WaitStatsTime = 0, 0, WaitStatsTime / WaitStatsTasks)

                ' The ratio is the wait difference divided by the benchmark result, with a
                ' difference of 0 giving 0 without a division. For example, before 1000 and after
                ' 31000 with a result of 9000 gives 30000 / 9000 ≈ 3.33, which is band 2, dark
                ' green.
                If ParallelismRatio <= 3 Then StezFill = colGreen : StezComputing = SetInfo(1, ParallelismRatio)
                ' The ratio is a Double, so each band here starts right above the previous
                ' band's limit, unlike the whole-number bands above.
                If ParallelismRatio > 3 AndAlso
                   ParallelismRatio <= 8 Then StezFill = colGreenD : StezComputing = SetInfo(2, ParallelismRatio)
                If ParallelismRatio > 8 AndAlso
                   ParallelismRatio <= 15 Then StezFill = colYellowD : StezComputing = SetInfo(3, ParallelismRatio)
                If ParallelismRatio > 15 Then StezFill = colRed : StezComputing = SetInfo(4, ParallelismRatio)

            Catch ex As Exception
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "Parallelisierungsverhalten" & " (" + StezComputing + ")",
                                                      .Margin = New Thickness(5, 0, 0, 0),
                                                      .FontSize = 11,
                                                      .FontWeight = FontWeights.SemiBold,
                                                      .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                                    .Width = StezHeight,
                                                    .CornerRadius = StezRadius,
                                                    .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst, wie gut der SQL-Server parallele Abfragen verarbeiten kann und wie viel Wartezeit dabei entsteht."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)

            'Netzwerk
            UC_SQL_Performancetest.UC_SubTitle = "Prüfe Netzwerk..."

            Try
                ' Network bands use limits of 1000, 5500 and 10000; for example, 800 falls in band
                ' 1 and is shown in green.
                INetwork = Await PerfTester.GetNetworkWaitMs(NewSQLConn)
                If INetwork <= 1000 Then StezFill = colGreen : StezComputing = SetInfo(1, INetwork)
                If INetwork >= 1001 AndAlso
                   INetwork <= 5500 Then StezFill = colGreenD : StezComputing = SetInfo(2, INetwork)
                If INetwork >= 5501 AndAlso
                   INetwork <= 10000 Then StezFill = colYellowD : StezComputing = SetInfo(3, INetwork)
                If INetwork > 10000 Then StezFill = colRed : StezComputing = SetInfo(4, INetwork)

            Catch ex As Exception
                StezFill = clsThememanager.Default_SlateGray : StezComputing = "Keine Berechtigungen"
            End Try

            LBLX = New TextBlock With {.Text = "Netzwerk" & " (" + StezComputing + ")",
                                                      .Margin = New Thickness(5, 0, 0, 0),
                                                      .FontSize = 11,
                                                      .FontWeight = FontWeights.SemiBold,
                                                      .Foreground = clsThememanager.Default_SlateGray}

            AntX = New Border With {.Height = StezHeight,
                                                    .Width = StezHeight,
                                                    .CornerRadius = StezRadius,
                                                    .Background = StezFill}

            SP = New StackPanel With {.Orientation = Orientation.Horizontal}
            SP.ToolTip = "Misst die Zeit, die der SQL-Server wegen Netzwerkübertragungen warten musste."
            SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            SP.Children.Add(AntX)
            SP.Children.Add(LBLX)

            SPLegend.Children.Add(SP)


            ' Reached only when every step has finished: full opacity marks the results as final,
            ' the control is enabled again, and the title and subtitle are reset.
            SPLegend.Opacity = 1
            UC_SQL_Performancetest.IsEnabled = True
            UC_SQL_Performancetest.UC_Title = "Performancetest"
            UC_SQL_Performancetest.UC_SubTitle = ""

            Catch ex As Exception
                ' The control is enabled again and the exception message replaces the subtitle.
                ' Rows added so far remain visible at half opacity, because the opacity is only
                ' raised after a complete run.
                UC_SQL_Performancetest.IsEnabled = True
                UC_SQL_Performancetest.UC_Title = "Performancetest"
                UC_SQL_Performancetest.UC_SubTitle = ex.Message
            End Try

        End Using

    End Sub

End Class
