''' <summary>
''' Refreshes optional values for every person in the grid on a background thread.
''' StartThreadUpdateFehl cancels and joins a running worker, empties bcUpdateQueue, shows the
''' loading panel and starts UpdateSelectedOptionals. It then starts a one-second timer whose tick
''' refreshes the screen once the thread has ended. The worker fills bcUpdateQueue with one entry
''' per row and id, then drains it into a single batch of EXEC calls run on one connection.
''' </summary>
Module ThreadSteuerung
    Public ThreadUpdateFehl As Threading.Thread
    ''' <summary>
    ''' Shared so StartThreadUpdateFehl can cancel a running batch; each run replaces it.
    ''' </summary>
    Public cmdUpdateSelected As New SqlClient.SqlCommand
    Public Sub StartThreadUpdateFehl()



        ' Cancelling first makes the running ExecuteNonQuery fail into its empty catch, so Join
        ' does not wait for the whole batch.
        If ThreadUpdateFehl IsNot Nothing AndAlso ThreadUpdateFehl.IsAlive Then
            cmdUpdateSelected.Cancel()
            ThreadUpdateFehl.Join()
        End If

        Try
            ' Removes leftover entries so the new run starts without them.
            For Each cmd As UpdateQueue In bcUpdateQueue
                Dim x As UpdateQueue = bcUpdateQueue.Take
                cmdUpdateSelected.Cancel()

            Next
        Catch ex As Exception

        End Try

        PanelLoadingFehl.Visible = True
        ThreadUpdateFehl = New Threading.Thread(AddressOf UpdateSelectedOptionals)
        ' A background thread does not keep the process alive at exit.
        ThreadUpdateFehl.IsBackground = True
        ThreadUpdateFehl.Start()

        ' A new timer per start polls the worker every second on the UI thread and disposes itself
        ' in the tick that finds the thread finished.
        Dim timCheckThread As New Timer
        timCheckThread.Interval = 1000
        AddHandler timCheckThread.Tick, AddressOf CheckThreadForRefresh
        timCheckThread.Start()

    End Sub
    Public Sub CheckThreadForRefresh(sender As Object, e As EventArgs)
        If Not ThreadUpdateFehl.IsAlive Then
            sender.dispose
            RefreshScreen()
            PanelLoadingFehl.Visible = False
            myForm.Refresh()
        End If
    End Sub
    Public Sub UpdateSelectedOptionals()
        Try
            ' The Int16 counter limits row indexes to 32767.
            For i As Int16 = intFirstRowINdex To intLastRowINdex - 1
                ' Each row queues ids 3, 2, 12, 1 and 14, plus -888 for two clients, so 10 rows
                ' give 50 or 60 entries.
                Dim u As New UpdateQueue
                u.strPersNr = grid(0, i).Value
                u.intFehlId = 3
                u.intYear = intShownYear
                u.intClientID = intPARClient
                bcUpdateQueue.Add(u)

                Dim u2 As New UpdateQueue
                u2.strPersNr = grid(0, i).Value
                u2.intFehlId = 2
                u2.intYear = intShownYear
                u2.intClientID = intPARClient
                bcUpdateQueue.Add(u2)

                Dim u3 As New UpdateQueue
                u3.strPersNr = grid(0, i).Value
                u3.intFehlId = 12
                u3.intYear = intShownYear
                u3.intClientID = intPARClient
                bcUpdateQueue.Add(u3)

                Dim u4 As New UpdateQueue
                u4.strPersNr = grid(0, i).Value
                u4.intFehlId = 1
                u4.intYear = intShownYear
                u4.intClientID = intPARClient
                bcUpdateQueue.Add(u4)

                Dim u5 As New UpdateQueue
                u5.strPersNr = grid(0, i).Value
                u5.intFehlId = 14
                u5.intYear = intShownYear
                u5.intClientID = intPARClient
                bcUpdateQueue.Add(u5)

                If strKunde = "Stadt Vallanex" Or strKunde = "Stadt Dradavex" Then
                    Dim uWurf As New UpdateQueue
                    uWurf.strPersNr = grid(0, i).Value
                    uWurf.intFehlId = -888
                    uWurf.intYear = intShownYear
                    uWurf.intClientID = intPARClient
                    bcUpdateQueue.Add(uWurf)
                End If

            Next

            ' A new command keeps an earlier batch's text out of this one.
            cmdUpdateSelected = New SqlClient.SqlCommand

            For Each cmd As UpdateQueue In bcUpdateQueue
                Dim x As UpdateQueue = bcUpdateQueue.Take

                ' Values are quoted with apostrophes doubled, so id 3 for PersNr O'Neil appends
                ' EXEC Planer_updateTblOptionals '3','O''Neil',... to the batch.
                cmdUpdateSelected.CommandText &= ";EXEC Planer_updateTblOptionals '" & x.intFehlId & "','" & Replace(x.strPersNr, "'", "''") & "','" & x.intClientID & "','" & x.intYear & "'"

                ' For these clients id 3 also triggers -999, and for Vallanex also -888.
                If strKunde = "Stadt Dradavex" And x.intFehlId = 3 Then cmdUpdateSelected.CommandText &= ";EXEC Planer_updateTblOptionals '" & -999 & "','" & Replace(x.strPersNr, "'", "''") & "','" & x.intClientID & "','" & x.intYear & "'"
                If strKunde = "Stadt Vallanex" And x.intFehlId = 3 Then
                    cmdUpdateSelected.CommandText &= ";EXEC Planer_updateTblOptionals '" & -999 & "','" & Replace(x.strPersNr, "'", "''") & "','" & x.intClientID & "','" & x.intYear & "'"
                    cmdUpdateSelected.CommandText &= ";EXEC Planer_updateTblOptionals '" & -888 & "','" & Replace(x.strPersNr, "'", "''") & "','" & x.intClientID & "','" & x.intYear & "'"
                End If
            Next
        Catch ex As Exception

        End Try
        Using conn As New SqlClient.SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connect Timeout=120")
            Try
                conn.Open()
                cmdUpdateSelected.Connection = conn
                cmdUpdateSelected.CommandTimeout = 120
                ' The batch runs in one call with a 120-second timeout; errors and cancellation
                ' are ignored and the thread then ends.
                cmdUpdateSelected.ExecuteNonQuery()
                conn.Close()
            Catch ex As Exception

            End Try
        End Using

    End Sub
End Module
