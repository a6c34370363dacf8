' Shows the stored values of one control field as checkboxes and writes their active or deleted
' state back. When the page becomes visible, it takes the field ID from the main page registered
' under lngActDBObjectID, clears the search box and rebuilds the list. Each entry is a Border that
' wraps a CheckBox and keeps the detail ID in its Tag. lstSearchBorders is the shared state:
' LoadUserSettings fills it, the debounced search shows or hides its entries, and SaveGrid writes
' an update for every entry before closing the lock screen.
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports ValtaRel.Mod_Funktionen
Imports ValtaRel.clsThememanager
Imports System.Windows.Threading
Imports System.Data
Imports ValtaRel.DataFunctions
Imports System.Windows.Markup
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports System.Text.RegularExpressions
Imports ValtaRel.Mod_Variablen
Imports System.Windows
Imports System.Windows.Controls

Public Class SubPage_Kataster_Settings_KontrollDetails

    ''' <summary>
    ''' This is refreshed on every show, so the list always follows the field currently selected on
    ''' the main page.
    ''' </summary>
    Private lngEditKontrollFieldID As Long
    Private lstColSettings As New List(Of String)

    ''' <summary>
    ''' Each keystroke replaces this with a new timer, so only the latest one can run a search.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    Private TxtSearch As TextBox
    Private lstSearchBorders As New List(Of Border)


#Region "Verarbeiten"

    Private Sub Abort(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Grid_Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' TxtSearch stays Nothing until Loaded, which is why IsVisibleChanged and Search check it
        ' first.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub Grid_Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue = True Then
            Try
                lngEditKontrollFieldID = DicMainPages.Item(lngActDBObjectID).GetActEditKontrollFieldID

                If Not IsNothing(TxtSearch) Then
                    TxtSearch.Text = ""
                End If

                LoadUserSettings()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the old timer prevents a pending tick from filtering with outdated text.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            ' Empty text uses a zero interval so all rows come back at once; otherwise typing
            ' "abc" quickly gives a single search one second after the last key.
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()

        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' A DispatcherTimer keeps repeating, so it is stopped here to get one search per keystroke
        ' burst.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        'TIMER Durchsuchen
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For i = 0 To lstSearchBorders.Count - 1
                ' Matching ignores case; InStr returns 0 when the text is absent and 1 for an
                ' empty search, so "ab" shows "Tabelle" and an empty box shows every row.
                If InStr(CType(lstSearchBorders(i).Child, CheckBox).Content.text.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    lstSearchBorders(i).Visibility = Visibility.Visible
                Else
                    lstSearchBorders(i).Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Sub LoadUserSettings()
        SP_Settings.Children.Clear()
        lstSearchBorders.Clear()

        ' Rows are grouped by all four selected columns, so only fully identical rows merge;
        ' HAVING drops empty values, and NULL values fail the comparison as well, which keeps CStr
        ' below from receiving DBNull.
        Dim strSQL As String = "SELECT tblObjectKontrollDetail.Value, tblObjectKontrollDetail.DeleteUserID, tblObjectKontrollDetail.DeleteTimeStamp, tblObjectKontrollDetail.ObjectKontrollDetailID
        FROM tblObjectKontrollDetail
        WHERE (((tblObjectKontrollDetail.ObjectKontrollFieldID)=" & lngEditKontrollFieldID & "))
        GROUP BY tblObjectKontrollDetail.Value, tblObjectKontrollDetail.DeleteUserID, tblObjectKontrollDetail.DeleteTimeStamp, tblObjectKontrollDetail.ObjectKontrollDetailID
        HAVING (((tblObjectKontrollDetail.Value)<>''))"

        Using cnn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, cnn)
                Using rs As SqlDataReader = cmd.ExecuteReader
                    While rs.Read

                        Dim NewTB As New TextBlock With {.Text = CStr(rs.GetValue(0)), .Foreground = Default_Black, .FontWeight = FontWeights.SemiBold, .Margin = New Thickness(2.5, 0, 10, 0), .FontSize = 13, .TextTrimming = TextTrimming.CharacterEllipsis}
                        NewTB.IsHitTestVisible = False

                        ' A checked box means the detail is active, because its DeleteUserID is
                        ' NULL.
                        Dim NewCkB As New CheckBox With {.IsChecked = IsDBNull(rs.GetValue(1)), .Margin = New Thickness(0, 0, 0, 0), .Content = NewTB, .FontSize = 13, .Foreground = Default_SlateGray, .Background = Default_Red}

                        ' The Tag holds ObjectKontrollDetailID from column 3, which SaveGrid uses
                        ' as the update key.
                        Dim NewBorder As New Border With {.Child = NewCkB, .BorderThickness = New Thickness(1),
                            .BorderBrush = BorderLine_GrayLight, .Tag = rs.GetValue(3),
                            .Height = Me.FindResource("Sizes_TextMinHeight"),
                            .Padding = New Thickness(10, 0, 0, 0),
                            .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(2.5), .Background = White}

                        SP_Settings.Children.Add(NewBorder)

                        lstSearchBorders.Add(NewBorder)

                    End While
                End Using
            End Using
        End Using
    End Sub

        Private Sub SaveGrid(sender As Object, e As RoutedEventArgs)
            Dim strSQL As String

            ' The connection is opened once for all updates and closed in Finally, even if an
            ' update throws.
            Dim cnn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            cnn.Open()
        Try

        For i = 0 To lstSearchBorders.Count - 1
            'Update der Details
            Dim ChkBorder As Border = lstSearchBorders(i)
            Dim lngID As Long = CLng(ChkBorder.Tag)
            ' IsChecked is nullable, so an indeterminate state fails "= True" and is saved as
            ' deleted.
            If CType(ChkBorder.Child, CheckBox).IsChecked = True Then
                strSQL = "UPDATE tblObjectKontrollDetail SET tblObjectKontrollDetail.DeleteUserID = Null, tblObjectKontrollDetail.DeleteTimeStamp = Null
                WHERE (((tblObjectKontrollDetail.ObjectKontrollDetailID)=" & lngID & "))"
            Else
                ' Every unchecked row is written on each save, so rows that were already deleted
                ' get the current user and time again.
                strSQL = "UPDATE tblObjectKontrollDetail SET tblObjectKontrollDetail.DeleteUserID = " & lngActUserID & ", tblObjectKontrollDetail.DeleteTimeStamp = '" & FormatDateToSQLDateTime(Now) & "'
                 WHERE (((tblObjectKontrollDetail.ObjectKontrollDetailID)=" & lngID & "))"
            End If

            ExecuteSQLString(strSQL, cnn, 0, Nothing)

        Next

        Finally
        cnn.Close()
        End Try

            ' This is reached only after all updates succeed; an exception leaves the page open.
            Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

        End Sub
#End Region

End Class
