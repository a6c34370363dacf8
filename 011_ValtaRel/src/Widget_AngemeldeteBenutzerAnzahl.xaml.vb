Imports System.Data.SqlClient
Imports System.Windows
Imports LiveCharts

''' <summary>
''' Shows how many of the current client's users are signed in, as a gauge and a "signed-in/total"
''' label. On load, one connection runs two counts in order: open sessions into Gauge.Value, then
''' all non-deleted users into Gauge.To. The label is built only after both counts are read.
''' </summary>
Public Class Widget_AngemeldeteBenutzerAnzahl
    ''' <summary>
    ''' Passed to DeleteWidget when the X button is clicked.
    ''' </summary>
    Private lngWidgetID As Long = 34

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)
    End Sub

    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        With Me

            Using cnMain As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The signed-in users among those the total counts (this client's, not deleted) whose
                ' session has not ended.
                Dim strSQL As String = "SELECT COUNT(DISTINCT tblUser.UserID) AS Expr1
            FROM tblLogUser INNER JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser
            WHERE (tblLogUser.AuftragsUser = 0) AND (tblLogUser.ausgelogged Is Null) AND (tblUser.[LastClientID] = @ClientID) AND (tblUser.[isDeleted] = 0)"

                Using cmd As New SqlCommand(strSQL, cnMain)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' Awaiting here resumes on the UI thread, so the gauge can be set directly.
                    Using dr As SqlDataReader = Await cmd.ExecuteReaderAsync()
                        ' COUNT without GROUP BY returns exactly one row, so this loop runs once.
                        While dr.Read
                            .Gauge.Value = dr(0)
                        End While
                    End Using
                End Using

                strSQL = "SELECT Count(tblUser.UserID) AS AnzahlvonUserID
            FROM tblUser
            WHERE (((tblUser.[LastClientID])=" & lngActClientID & ") AND ((tblUser.[isDeleted])=0))"

                ' Task.Run unwraps the returned task, so the Await yields the reader itself.
                Using dr2 As SqlDataReader = Await Task.Run(Function() cyneren.base.SQL.GetSQLDataReaderAsync(strSQL, cnMain, 0))
                    While dr2.Read
                        ' With zero users for the client, the gauge range ends at 0.
                        .Gauge.To = dr2(0)
                    End While
                End Using
            End Using

            ' Shown as logged-in/total; 3 of 10 users gives "3/10".
            .TeBloCount.Text = .Gauge.Value & "/" & .Gauge.To

        End With
    End Sub
End Class
