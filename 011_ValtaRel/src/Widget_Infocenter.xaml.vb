' Shows the current user's Infocenter entries for today as a list grouped under module headings.
' On initialization, LoadAsync clears the panel and shows the loading label. It runs
' GetInfocenterData on a worker thread alongside a fixed delay, then builds either a scrollable
' list or a no-data message, but only while the control is still loaded. The query takes the
' server, database, client, year and user from shared variables.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Class Widget_Infocenter
    ''' <summary>
    ''' Identifier handed to DeleteWidget when Button_Click fires.
    ''' </summary>
    Private Const lngWidgetID As Long = 29
    ''' <summary>
    ''' Awaited after the query has started, so a load always takes at least this long: a 100 ms
    ''' query still shows results after about 420 ms, while a 900 ms query shows them after about
    ''' 900 ms.
    ''' </summary>
    Private Const PortalAnimationWaitMilliseconds As Integer = 420

    ''' <summary>
    ''' One distinct result row of the query.
    ''' </summary>
    Private Class InfocenterItem
        Public Property Modul As String
        Public Property Auftrag As String
        Public Property Sort As Integer
        Public Property Termin As Date
    End Class

    ''' <summary>
    ''' Always returns a list, never Nothing. On any exception it shows a message box and returns
    ''' the rows read before the failure, which may be none.
    ''' </summary>
    Private Function GetInfocenterData() As List(Of InfocenterItem)
        Dim result As New List(Of InfocenterItem)

        Try
            ' DISTINCT collapses duplicates produced when several access rows of the user match
            ' the same object.
            Dim sql As String = "SELECT DISTINCT vw_Infocenter.Modul, vw_Infocenter.Auftrag, vw_Infocenter.Sort, vw_Infocenter.Termin
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @ClientID
            AND vw_Infocenter.[Year] = @Year
            AND vw_Infocenter.Termin >= @TerminVon
            AND vw_Infocenter.Termin < @TerminBis
            AND tblUserObjectAccess.UserID = @UserID
            ORDER BY vw_Infocenter.Sort, vw_Infocenter.Modul, vw_Infocenter.Termin"

            Using sqlConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using sqlComm As New SqlClient.SqlCommand(sql, sqlConn)
                    sqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    sqlComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    sqlComm.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID
                    ' The half-open range from today at midnight up to, but not including,
                    ' tomorrow at midnight keeps entries at any time of day today. For example,
                    ' 14:30 today is included and 00:00 tomorrow is not.
                    sqlComm.Parameters.Add("@TerminVon", SqlDbType.DateTime).Value = Date.Today
                    sqlComm.Parameters.Add("@TerminBis", SqlDbType.DateTime).Value = Date.Today.AddDays(1)

                    Using sqlRead As SqlClient.SqlDataReader = sqlComm.ExecuteReader
                        Do While sqlRead.Read
                            ' Modul and Auftrag go through Nz with Nothing as the fallback. Sort
                            ' and Termin are cast directly, so a null in either throws and ends
                            ' the read in the Catch block.
                            result.Add(New InfocenterItem() With {
                                .Modul = cyneren.base.Functions.Nz(sqlRead("Modul"), Nothing),
                                .Auftrag = cyneren.base.Functions.Nz(sqlRead("Auftrag"), Nothing),
                                .Sort = CInt(sqlRead("Sort")),
                                .Termin = CDate(sqlRead("Termin"))
                            })
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Infocenter")
        End Try

        Return result
    End Function

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

    ''' <summary>
    ''' Does the same as a left double-click on SP_Main.
    ''' </summary>
    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        MakeFunction(76, "")
    End Sub

    ''' <summary>
    ''' As a preview (tunnelling) event, it reaches SP_Main before its child elements see the click.
    ''' </summary>
    Private Sub SP_Main_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.ChangedButton = MouseButton.Left AndAlso e.ClickCount = 2 Then
            MakeFunction(76, "")
        End If
    End Sub

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        Await LoadAsync()
    End Sub

    Private Async Function LoadAsync() As Task
        ' Clearing first stops a repeated load from stacking a second list under the first.
        SP_Main.Children.Clear()
        lblLoading.Visibility = Windows.Visibility.Visible
        ' Starts the database work off the UI thread, so the delay and the query overlap.
        Dim dataTask As Task(Of List(Of InfocenterItem)) = Task.Run(Function() GetInfocenterData())
        Await Task.Delay(PortalAnimationWaitMilliseconds)
        Dim data As List(Of InfocenterItem) = Await dataTask

        ' Skips building if the widget was unloaded during the wait; the loading label is then
        ' left unchanged.
        If IsLoaded Then
            If data IsNot Nothing AndAlso data.Count > 0 Then
                Dim SV_Main As New ScrollViewer With {.VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .Height = 250}
                Dim BO_Main As New Border With {.Background = clsThememanager.White, .Margin = New Thickness(5, -2.5, 5, 5)}
                Dim SP_Inner As New StackPanel With {.Margin = New Thickness(2.5)}

                Dim sModul As String = ""
                For Each item In data
                    ' Adds a heading for the first row and whenever the module changes. Rows
                    ' sorted ("A", "A", "B") give headings A and B. Because sorting is by Sort
                    ' first, a module that returns under a different Sort value gets a second
                    ' heading. An empty module leaves sModul empty, so the next row gets a heading
                    ' as well.
                    If item.Modul <> sModul OrElse Len(sModul) = 0 Then
                        Dim TeBloModul As New TextBlock With {.Text = item.Modul, .Foreground = clsThememanager.Default_Black,
                                                                   .Margin = New Thickness(2.5, 0, 0, 0), .FontSize = 13, .FontWeight = FontWeights.SemiBold}
                        ' Only headings after the first get a 10-unit top gap to separate the
                        ' groups.
                        If Len(sModul) > 0 Then TeBloModul.Margin = New Thickness(2.5, 10, 0, 0)
                        SP_Inner.Children.Add(TeBloModul)
                    End If

                    Dim SP_Auftrag As New StackPanel With {.Orientation = Orientation.Horizontal}
                    ' The dot's colour depends only on the row's module.
                    Dim BOColor As New Border With {.Height = 10, .Width = 10, .CornerRadius = New CornerRadius(10), .BorderThickness = New Thickness(0), .Margin = New Thickness(2.5, 0, 2.5, 0), .Background = cyneren.base.Colors.GetColors_Infocenter(item.Modul)}
                    Dim TeBloTermin As New TextBlock With {.Text = item.Auftrag, .Margin = New Thickness(2.5, 0, 2.5, 0), .FontSize = 13, .Foreground = clsThememanager.Default_SlateGray}
                    SP_Auftrag.Children.Add(BOColor)
                    SP_Auftrag.Children.Add(TeBloTermin)
                    SP_Inner.Children.Add(SP_Auftrag)
                    sModul = item.Modul
                Next

                BO_Main.Child = SP_Inner
                SV_Main.Content = BO_Main
                SP_Main.Children.Add(SV_Main)
                SP_Main.VerticalAlignment = VerticalAlignment.Top
                ' The count shown is the number of rows, not the number of modules.
                TeBloTitle.Text = "Infocenter (" & CStr(data.Count) & ")"
            Else
                Dim TeBloNoData As New TextBlock With {.Text = "Keine Daten gefunden", .TextWrapping = TextWrapping.Wrap, .FontSize = 13, .Margin = New Thickness(15, 5, 15, 5), .TextAlignment = TextAlignment.Center, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                SP_Main.VerticalAlignment = VerticalAlignment.Center
                SP_Main.Children.Add(TeBloNoData)
                TeBloTitle.Text = "Infocenter (0)"
            End If

            ' Reached on both the list and the no-data branch.
            lblLoading.Visibility = Windows.Visibility.Collapsed
        End If
    End Function
End Class
