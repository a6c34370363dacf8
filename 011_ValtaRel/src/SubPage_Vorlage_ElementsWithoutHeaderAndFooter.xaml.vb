' Lists the current client's rows from tblArbeitszeitUmstellung as UC_ElementAssigned cards in
' SP_Elements, and filters those cards by title and subtitle from a search box. MATC switches
' between the list (index 0) and the entry form (index 1). btnNew_Click opens the form with
' cleared fields, SaveData validates and then reloads the list, and MI_Delete_Click deletes an
' entry only after confirmation. ByteStatus records which form mode is active, and TxtSearch must
' be assigned by SetHandler before the search code can use it.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Vorlage_ElementsWithoutHeaderAndFooter
    '0=default / 1=New /2=Change
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox
    Private TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' SetHandler runs before LoadElements, so the TextChanged handler is already attached when
    ''' LoadElements clears the search box.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' The search TextBox is taken as the first child of UC_Search's content, so this depends
        ' on how that control is laid out.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' New cards start visible, so clearing the text keeps the box consistent with the
        ' unfiltered list; if the box held text, this also starts the zero-interval search timer.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblArbeitszeitUmstellung WHERE ClientID=@ClientID"
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlClient.SqlCommand(strSQL, conn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using itm = cmd.ExecuteReader
                    While itm.Read
                        ' Values are joined with &, so a Verschiebung of 2 gives the subtitle
                        ' "Verschiebung: 2 Stunden".
                        Dim strUC_SubTitle As String = "Verschiebung: " & itm.Item("Verschiebung") & " Stunden"
                        Dim strUC_Title As String = itm.Item("BeginnDatum") & " - " & itm.Item("EndeDatum")
                        Dim tmp As New UC_ElementAssigned With {.UC_Title = strUC_Title, .UC_SubTitle = strUC_SubTitle, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}
                        SP_Elements.Children.Add(tmp)
                    End While
                End Using
            End Using
        End Using
        ' An empty result shows UC_NoData instead of an empty panel.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

#Region "SAVE/NEW"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Async Sub SaveData()
        ' CheckBeforeSave returns an error text for the page, and any non-empty result stops the
        ' save and is shown to the user.
        Dim strCheck As String = CheckBeforeSave(Me, True, False)
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", False)
        ElseIf CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.", "Ok", "", "", "", False)
        Else
            Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                Select Case ByteStatus
                    Case 1
                    Case 2
                End Select
            End Using
            ' After saving, the list is rebuilt from the database and the view returns to the list
            ' tab.
            LoadElements()
            MATC.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as the query yields at least one row, and False otherwise.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQLDublette As String = "SELECT tblBetriebszweige.NameVorname
        FROM tblBetriebszweige
        WHERE (((tblBetriebszweige.ClientID)=@ClientID) AND ((tblBetriebszweige.NameVorname)=@Betriebszweig))"
        Using myConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using myCMD = New SqlClient.SqlCommand(strSQLDublette, myConn)
                myCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The page has no name field, so the name is NULL and matches no row.
                myCMD.Parameters.Add("@Betriebszweig", SqlDbType.NVarChar).Value = DBNull.Value
                Using myReader = myCMD.ExecuteReader()
                    If myReader.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Sets new mode, switches to the form and clears the date and shift inputs so no values
        ' remain from earlier entries.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        UC_Von.Content.children(0).SelectedDate = Nothing
        UC_Bis.Content.children(0).SelectedDate = Nothing
        UC_Verschiebung.Content.children(0).text = ""
    End Sub
    ''' <summary>
    ''' Only returns to the list; ByteStatus and the form fields are left as they are.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub
#End Region
#Region "MTC"
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
    End Sub
#End Region
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' sender.tag is used as an indexable pair: item 0 is the KolID and item 1 is the name
        ' shown in the messages.
        Dim okform = Await ShowMessageBox(CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", False)
        If okform = True Then
            Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Dim strSqlPersonalkolonne As String = "SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID"
                Using cmd = New SqlClient.SqlCommand(strSqlPersonalkolonne, conn)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    cmd.Parameters.AddWithValue("@KolID", sender.tag(0))
                    Using myReader = cmd.ExecuteReader
                        ' Deletion happens only when no vw_Personaldaten row for this client
                        ' references the KolID; otherwise the user is told why it was refused.
                        If myReader.HasRows = False Then
                            Using cmdDelete = New SqlClient.SqlCommand("DELETE FROM tblPersonalkolonne WHERE KolID=@KolID", conn)
                                cmdDelete.Parameters.AddWithValue("@KolID", sender.tag(0))
                                cmdDelete.ExecuteNonQuery()
                            End Using
                        Else
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok", "", "", "", False)
                        End If
                    End Using
                End Using
            End Using
            ' The list is reloaded after any confirmed request, whether or not a row was deleted.
            LoadElements()
        End If
    End Sub
#Region "Search"
    ''' <summary>
    ''' Debounces typing: each change stops the pending timer and starts a new one, so the search
    ''' runs only after typing pauses.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If (TimerSearchFlexiFields IsNot Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If
        ' An empty box uses a zero interval so all cards reappear at once; any other text waits
        ' one second after the last keystroke.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {
            .Tag = sender,
            .Interval = New TimeSpan(0, 0, 0)
        }
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {
            .Tag = sender,
            .Interval = New TimeSpan(0, 0, 1)
        }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Stopping the timer on its first tick makes each started timer trigger a single search.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If (TimerSearchFlexiFields IsNot Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each tmp As UC_ElementAssigned In SP_Elements.Children
                ' This is a case-insensitive substring match on title or subtitle; for example,
                ' "2" matches "Verschiebung: 2 Stunden". Empty text matches every card because
                ' InStr returns 1 for an empty search string.
                If InStr(tmp.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(tmp.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    tmp.Visibility = Visibility.Visible
                Else
                    tmp.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

End Class
