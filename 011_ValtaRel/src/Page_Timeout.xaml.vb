' Counts down the final seconds of an idle session on a gauge and exits the process at zero; Abort
' stops the countdown, reloads the timeout and restarts the main window's timer.
Imports System.Threading
Imports System.Windows

Public Class Page_Timeout

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        TimerTimeout_LastSeconds.Stop()
        MainWindow_Global.lngUserTimeout = GetUserTimeout()
        MainWindow_Global.TimerTimeout.Start()
        MainWindow_Global.TimerTimeout_StartTime = Now()
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private ReadOnly TimerTimeout_LastSeconds As New System.Windows.Threading.DispatcherTimer
    Private blnTickHandlerAdded As Boolean = False

    Private Async Sub CheckTimeout()
        ' If the shared value is 3, ticks show 2, 1 and 0, and the fourth tick exits with code 1.
        If MainWindow_Global.lngUserTimeout <= 0 Then Environment.Exit(1)
        MainWindow_Global.lngUserTimeout -= 1
        Gauge.Value = MainWindow_Global.lngUserTimeout
    End Sub

    Private Async Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            Gauge.From = 0
            Gauge.To = 60
            Gauge.Value = 60
            TimerTimeout_LastSeconds.Interval = New TimeSpan(0, 0, 1)
            ' Without this flag each new showing would add another Tick handler, counting down
            ' several times per second.
            If Not blnTickHandlerAdded Then
                AddHandler TimerTimeout_LastSeconds.Tick, AddressOf CheckTimeout
                blnTickHandlerAdded = True
            End If
            TimerTimeout_LastSeconds.Start()
        End If
    End Sub

    Private Async Sub Check()
        Thread.Sleep(1000)
    End Sub

End Class
