' Draws a bar chart of absence counts per month for the current client and year. On initialization
' a loading label is shown and a background thread hands LoadAsync to the dispatcher of
' MainWindow_Global. LoadAsync gets a reader from GetSQLString through Task.Run and reads counts
' and month numbers into two parallel lists. It then adds one column per returned month, holding a
' count label, a scaled bar and a month label. The close button removes the widget by its fixed
' identifier.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls

Public Class Widget_PersonalFehlzeiten
    ''' <summary>
    ''' Identifier passed to DeleteWidget when the close button is clicked.
    ''' </summary>
    Dim lngWidgetID As Long = 20

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        lblLoading.Visibility = Visibility.Visible
        ' The thread only calls Dispatcher.Invoke, so LoadAsync runs on the dispatcher's thread,
        ' where the panel and labels may be changed; Invoke returns once LoadAsync reaches its
        ' first Await.
        Dim th As New System.Threading.Thread(Sub()
                                                  MainWindow_Global.Dispatcher.Invoke(Sub()
                                                                                          LoadAsync()
                                                                                      End Sub)
                                              End Sub)
        ' A background thread does not keep the process alive at shutdown.
        th.IsBackground = True
        th.Start()
    End Sub

    Private Async Sub LoadAsync()
        ' Clearing first means a repeated load replaces the old bars instead of appending to them.
        SPPersonalFehlzeiten.Children.Clear()

        Dim lngMaxI As Long = 0
        Dim myReader As SqlDataReader
        Dim FehlMonatsListe As New List(Of Long)
        Dim FehlMonate As New List(Of Long)

        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Task.Run runs the query off the UI thread; after the Await the method continues on
            ' the UI thread and builds the controls.
            myReader = Await Task.Run(Function() As Task(Of SqlDataReader)
                                          Return GetSQLString(SQLConn)
                                      End Function)

            ' GetSQLString returns Nothing when the query throws, so no bars are drawn and only
            ' the loading label is hidden.
            If myReader Is Nothing Then
                lblLoading.Visibility = Visibility.Hidden
                Return
            End If

            While myReader.Read()
                ' Column 1 is the count (Anz), column 0 its month (Mon); months without absences
                ' have no row.
                If lngMaxI < myReader.GetValue(1) Then lngMaxI = myReader.GetValue(1)
                ' Both lists are filled together, so index i refers to the same row in each, in
                ' month order from ORDER BY Mon; lngMaxI keeps the largest count for scaling.
                FehlMonatsListe.Add(myReader.GetValue(1))
                FehlMonate.Add(myReader.GetValue(0))
            End While

            For i = 0 To FehlMonatsListe.Count - 1

                Dim stack As New StackPanel With {
                    .Orientation = Orientation.Horizontal,
                    .VerticalAlignment = VerticalAlignment.Bottom
                }
                Dim lbl As New Label With {
                    .Content = FehlMonatsListe.Item(i),
                    .FontSize = 8,
                    .Foreground = clsThememanager.Default_Black
                }
                stack.Children.Add(lbl)

                ' The height is scaled so the largest count gets 100: counts 4, 8 and 2 give
                ' heights 50, 100 and 25. This only runs when at least one row was read.
                Dim Tag As New Label With {
                    .Margin = New Thickness(5),
                    .Height = (FehlMonatsListe.Item(i) * 100) / lngMaxI,
                    .MaxHeight = 180,
                    .Width = 10,
                    .Background = Me.FindResource("Default_Red_Light2"),
                    .VerticalAlignment = VerticalAlignment.Top
                }
                stack.Children.Add(Tag)

                Dim lbl2 As New Label With {
                    .Content = FehlMonate.Item(i),
                    .FontSize = 8,
                    .Foreground = clsThememanager.Default_Black
                }
                stack.Children.Add(lbl2)

                SPPersonalFehlzeiten.Children.Add(stack)
            Next
            ' The reader is closed while the connection is still open, before the Using block
            ' disposes the connection.
            myReader.Close()
        End Using

        lblLoading.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' This method contains no Await, so it runs to completion on the Task.Run thread. Any
    ''' exception ends in the Catch and yields Nothing instead of a reader.
    ''' </summary>
    Private Async Function GetSQLString(SQLConn As SqlConnection) As Task(Of SqlDataReader)
        Dim myReader As SqlDataReader
        Try
            ' Counts personnel entries per month of the Nachkalkulation date. It keeps only rows
            ' whose Leistungsbereiche Besonderheiten matches an absence ID, and skips
            ' Personaldaten rows with Löschen set; HAVING limits the result to the current client
            ' and years.
            Dim SQLString As String = "SELECT MONTH([tbl Nachkalkulation].Datum) AS Mon, COUNT(tblPersonaldetails.[Pers Nr]) AS Anz
            FROM tblPersonaldetails RIGHT OUTER JOIN
            [tbl Personaldaten] ON tblPersonaldetails.Year = [tbl Personaldaten].Year AND tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] RIGHT OUTER JOIN
            [tbl Nachkalkulation] LEFT OUTER JOIN
            [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr] ON [tbl Personaldaten].[Pers Nr] = [tbl Nachk Personal].Name LEFT OUTER JOIN
            tblFehlzeiten RIGHT OUTER JOIN
            [tbl Leistungsbereiche] ON tblFehlzeiten.ClientID = [tbl Leistungsbereiche].ClientID AND tblFehlzeiten.FehlzeitenID = [tbl Leistungsbereiche].Besonderheiten ON 
            [tbl Nachkalkulation].ProbNr = [tbl Leistungsbereiche].ProbNr
            WHERE (tblFehlzeiten.FehlzeitenID IS NOT NULL) AND (YEAR([tbl Nachkalkulation].Datum) = @ActYear) AND ([tbl Personaldaten].Löschen = 0)
            GROUP BY MONTH([tbl Nachkalkulation].Datum), [tbl Leistungsbereiche].ClientID, [tbl Leistungsbereiche].Year, [tbl Personaldaten].ClientID, [tbl Personaldaten].Year, [tbl Nachkalkulation].Year, [tbl Nachkalkulation].ClientID
            HAVING ([tbl Leistungsbereiche].ClientID = @ClientID) AND ([tbl Leistungsbereiche].Year = @ActYear) AND ([tbl Personaldaten].ClientID = @ClientID) AND ([tbl Personaldaten].Year = @CurYear) AND ([tbl Nachkalkulation].Year = @CurYear) AND 
            ([tbl Nachkalkulation].ClientID = @ClientID)
            ORDER BY Mon"

            Using cmd As New SqlCommand(SQLString, SQLConn)
                cmd.Parameters.AddWithValue("@ActYear", lngActYear)
                cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                ' The selected year filters the entry dates and the Leistungsbereiche year;
                ' Personaldaten and Nachkalkulation must belong to the same year.
                cmd.Parameters.AddWithValue("@CurYear", lngActYear)
                myReader = cmd.ExecuteReader()
            End Using
        Catch ex As Exception
            myReader = Nothing
        End Try

        Return myReader
    End Function

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Removes this widget through its fixed identifier.
        DeleteWidget(lngWidgetID)
    End Sub
End Class
