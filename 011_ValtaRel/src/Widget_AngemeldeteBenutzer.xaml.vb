' Code-behind for a WPF widget that lists the users of the current client as coloured entries
' marked online or offline. Page_Loaded rebuilds the whole list from the database, and clicking
' the title flips a filter and calls Page_Loaded again, so both paths share the panel and the
' filter flag.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Widget_AngemeldeteBenutzer
    ''' <summary>
    ''' Identifier passed to DeleteWidget when the button is clicked.
    ''' </summary>
    Private lngWidgetID As Long = 35

    ''' <summary>
    ''' When True, users with no login time are skipped, so only online entries are shown and
    ''' counted.
    ''' </summary>
    Private boolShowOnlyOnline As Boolean = False

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)
    End Sub

    Private Sub TeBloTitle_MouseDown(sender As Object, e As MouseButtonEventArgs)
        boolShowOnlyOnline = Not boolShowOnlyOnline
        ' Page_Loaded uses neither sender nor e, so passing Nothing rebuilds the list under the
        ' new filter.
        Call Page_Loaded(Nothing, Nothing)
    End Sub

    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        With Me

            Using cnMain As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Cleared first, so a rebuild replaces the entries instead of appending to them.
                .SPLoggedUser.Children.Clear()

                ' The RIGHT JOIN keeps client users with no log row; their eingelogged is null and
                ' they show as Offline. Grouping includes the login columns, so a user with
                ' several log rows appears once per row.
                Dim strSQL As String = "SELECT tblLogUser.eingelogged, tblLogUser.ausgelogged, tblUser.NTUser
            FROM tblLogUser RIGHT JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser
            WHERE (((tblLogUser.AuftragsUser)=0 Or (tblLogUser.AuftragsUser) Is Null) AND ((tblUser.LastClientID)=" & lngActClientID & "))
            GROUP BY tblLogUser.eingelogged, tblLogUser.ausgelogged, tblUser.NTUser
            ORDER BY tblLogUser.eingelogged DESC , tblUser.NTUser"

                Using dr As SqlDataReader = Await Task.Run(Function() cyneren.base.SQL.GetSQLDataReaderAsync(strSQL, cnMain, 0))
                    While dr.Read
                        Dim scbElement As SolidColorBrush
                        Dim strSubTitle As String = ""
                        If IsDBNull(dr("eingelogged")) Then
                            If .boolShowOnlyOnline Then
                                Continue While
                            End If

                            scbElement = clsThememanager.Default_Red
                            strSubTitle = "Offline"
                        Else
                            scbElement = clsThememanager.Default_Green
                            ' Right keeps the last eight characters of the value's text, meant to
                            ' be the time part.
                            strSubTitle = "Online seit " & Right(dr("eingelogged"), 8)
                        End If

                        Dim UC As New UC_ElementAssigned With {
                            .UC_Title = dr("NTUser"),
                            .UC_SubTitle = strSubTitle,
                            .UC_ElementBackground = scbElement,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .UC_ShowMouseOverEffect = True,
                            .UC_BorderThickness = New Thickness(0)
                        }

                        .SPLoggedUser.Children.Add(UC)
                    End While
                End Using
            End Using

            ' The count reflects the entries actually added, so it drops when the filter is on.
            .TeBloTitle.Text = "Angemeldete Benutzer (" & .SPLoggedUser.Children.Count & ")"
        End With
    End Sub
End Class
