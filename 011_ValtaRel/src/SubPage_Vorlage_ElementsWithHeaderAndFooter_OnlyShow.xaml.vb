' Shows the current client's rows from tblArbeitszeitUmstellung as a list of UC_ElementAssigned
' items and lets the user filter them through a search box. Page_Initialized wires the search
' TextBox first and then builds the list. Typing restarts a DispatcherTimer whose Tick runs
' Search, which only toggles visibility of the loaded items and does not query the database. A
' confirmed delete, or a save that passes CheckBeforeSave, ends by calling LoadElements, which
' clears and rebuilds the list.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Vorlage_ElementsWithHeaderAndFooter_OnlyShow

    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' The search TextBox is taken as the first child of UC_Search's content; LoadElements
        ' clears the text through that same child.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        ' Existing items are removed before the query, so repeated calls do not duplicate entries.
        SP_Elements.Children.Clear()
        ' Clearing a non-empty search text raises TextChanged, which schedules a zero-interval
        ' Search, so the rebuilt list is shown unfiltered.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblArbeitszeitUmstellung WHERE ClientID=@ClientID"
        Using SQLConnection2 As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCommand2 As New SqlCommand(strSQL, SQLConnection2)
                SQLCommand2.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLDataReader = SQLCommand2.ExecuteReader
                    While SQLDataReader.Read
                        ' For a Verschiebung of 2 the subtitle reads "Verschiebung: 2 Stunden".
                        ' The title joins start and end dates with " - ", so Search can match on
                        ' either date or on that value.
                        Dim subtitle As String = "Verschiebung: " & SQLDataReader.Item("Verschiebung") & " Stunden"
                        Dim title As String = SQLDataReader.Item("BeginnDatum") & " - " & SQLDataReader.Item("EndeDatum")
                        Dim UC_ElementAssigned As New UC_ElementAssigned
                        UC_ElementAssigned.UC_Title = title
                        UC_ElementAssigned.UC_SubTitle = subtitle
                        UC_ElementAssigned.Margin = New Thickness(5, 2.5, 5, 2.5)
                        UC_ElementAssigned.UC_IsEditDDBVisibility = Visibility.Visible
                        UC_ElementAssigned.UC_DDBEditText = "Bearbeiten"
                        UC_ElementAssigned.UC_ShowMouseOverEffect = True

                        SP_Elements.Children.Add(UC_ElementAssigned)
                    End While
                End Using
            End Using
        End Using
        ' TeBloAnzahl shows the number of loaded items; later filtering hides items but does not
        ' change this count.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Each change stops the pending timer and creates a new one, so Search runs once after the
        ' user pauses rather than once per character.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        ' An emptied box gets a zero interval so all items reappear at once; any other text waits
        ' one second.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        ' Attaching Tick after Start still works because the timer can only fire on the dispatcher
        ' after this handler returns.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes it fire once; otherwise Search would repeat at every interval.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            ' The cast holds because LoadElements adds only UC_ElementAssigned items to
            ' SP_Elements.
            For Each element As UC_ElementAssigned In SP_Elements.Children
                ' This is a case-insensitive substring match on title or subtitle. For an empty
                ' search text InStr returns 1, so every item becomes visible.
                If InStr(element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                        InStr(element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    element.Visibility = Visibility.Visible
                Else
                    element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim bol_FieldsOkay As Boolean
        ' sender.tag is read late-bound: index 0 supplies the KolID and index 1 the name shown in
        ' the prompts.
        bol_FieldsOkay = Await ShowMessageBox(CurrentWindow, "Kolonne löschen",
                                              "Möchten Sie " & sender.tag(1) & " wirklich löschen?",
                                              "Ja", "Nein", "", "")
        If bol_FieldsOkay = True Then
            Using SQLConnection2 As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Dim strSQL As String = "SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID"
                Using SQLCommand2 As New SqlCommand(strSQL, SQLConnection2)
                    SQLCommand2.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand2.Parameters.AddWithValue("@KolID", sender.tag(0))
                    Using SQLDataReader = SQLCommand2.ExecuteReader
                        ' The row in tblPersonalkolonne is deleted only when no vw_Personaldaten
                        ' record for this client has that KolID. Otherwise the user is told it is
                        ' already booked.
                        If SQLDataReader.HasRows = False Then
                            Using SQLCommandDelete As New SqlCommand("DELETE FROM tblPersonalkolonne WHERE KolID=@KolID", SQLConnection2)
                                SQLCommandDelete.Parameters.AddWithValue("@KolID", sender.tag(0))
                                SQLCommandDelete.ExecuteNonQuery()
                            End Using
                        Else
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.",
                                                 "Ok", "", "", "")
                        End If
                    End Using
                End Using
            End Using
            ' The list reloads after every confirmed delete attempt, whether or not a row was
            ' removed.
            LoadElements()
        End If
    End Sub

    Private Async Sub SaveData()
        ' CheckBeforeSave returns an empty string when validation passes. Any other text is shown
        ' and ends the method before the reload.
        Dim strError As String = CheckBeforeSave(Me, True)
        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError,
                                "Ok", "", "", "")
            Exit Sub
        End If
        Using SQLConnection2 As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
        End Using
        LoadElements()
    End Sub
End Class
