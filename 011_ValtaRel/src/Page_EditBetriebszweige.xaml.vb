' Lists the current client's business branches as clickable cards on the first tab and edits a
' single branch on the second tab. LoadElements reads the rows into SP_Elements and gives each
' card and its Edit and Delete menu items a shared two-item tag list of ID and name, which
' MI_Edit_Click and MI_Delete_Click read back. ByteStatus is set by btnNew_Click or MI_Edit_Click.
' It tells SaveData whether to insert or update, and tells CheckDublette which ID to exclude. A
' restartable timer filters the loaded cards in memory while the user types, and boolChangeData
' records a save so that Abort refreshes the page data when leaving.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class Page_EditBetriebszweige
    ''' <summary>
    ''' Stays 0 until a button sets it: 1 means a new branch is being created and 2 means an
    ''' existing one is being edited; with 0, SaveData runs neither insert nor update.
    ''' </summary>
    Private ByteStatus As Byte = 0

    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a fresh timer on every keystroke; SearchFields stops the current one before
    ''' filtering.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Set only at the end of SaveData, so Abort refreshes the page data only after something was
    ''' saved here.
    ''' </summary>
    Private boolChangeData As Boolean = False

    '----------------------------------------------------
    'Formularereignisse:
    '----------------------------------------------------
    '------------------------------------------------------------------
    'Datenverbindung herstellen und Daten abrufen:
    '------------------------------------------------------------------
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Starts on the list tab; the editor tab is opened only by btnNew_Click or MI_Edit_Click.
        MATC.selectedindex = 0
        SetHandler()
        LoadElements()
    End Sub
    Private Sub SetHandler()
        ' The search control's TextBox is its first content child; keeping the reference lets
        ' Search read the text directly.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' If the box held text, clearing it fires TextChanged, and the zero-delay path then shows
        ' every newly built card.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblBetriebszweige WHERE ClientID=@ClientID ORDER BY NameVorname"

        Using con As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using com As New SqlClient.SqlCommand(strSQL, con)
                com.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using DR As SqlClient.SqlDataReader = com.ExecuteReader()
                    While DR.Read()

                        Dim strTitle As String = DR("NameVorname")

                        Dim UC_ElementAssigned As New UC_ElementAssigned()
                        UC_ElementAssigned.UC_Title = strTitle
                        UC_ElementAssigned.Margin = New Thickness(5, 2.5, 5, 2.5)
                        UC_ElementAssigned.UC_IsBorderVisibility = Visibility.Collapsed

                        UC_ElementAssigned.UC_IsEditDDBVisibility = Visibility.Visible
                        UC_ElementAssigned.UC_DDBEditText = "Bearbeiten"
                        UC_ElementAssigned.UC_ShowMouseOverEffect = True

                        'DropDownButton:
                        Dim ItemsControl As ItemsControl = CType(UC_ElementAssigned.ObjDDB, ItemsControl)

                        'DropDownButton - Items:
                        Dim MI_Edit As New MenuItem With {
                            .Header = "Editieren",
                            .Template = Me.FindResource("Template_DDBMenuItem_Edit")
                        }
                        ItemsControl.Items.Add(MI_Edit)
                        Dim MI_Delete As New MenuItem With {
                            .Header = "Löschen",
                            .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                        }
                        ItemsControl.Items.Add(MI_Delete)

                        ' Index 0 holds the ID and index 1 the name; the two menu items and the
                        ' card share this list, so the click handlers read sender.tag(0) and
                        ' sender.tag(1) whichever of them was clicked.
                        Dim listTags As New List(Of String)
                        listTags.Add(DR("BetriebsID"))
                        listTags.Add(DR("NameVorname"))
                        MI_Edit.Tag = listTags
                        MI_Delete.Tag = listTags
                        UC_ElementAssigned.Tag = listTags

                        'Handlers:
                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' Releasing the mouse anywhere on the card opens the editor just like the
                        ' Edit menu item, using the card's own Tag.
                        AddHandler UC_ElementAssigned.MouseUp, AddressOf MI_Edit_Click

                        'Add:
                        SP_Elements.Children.Add(UC_ElementAssigned)

                    End While
                End Using
            End Using
        End Using

        ' For a client without branches no card is added, so the placeholder is shown and the
        ' counter reads "Anzahl: 0".
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    '------------------------------------------------------------------
    'TopBox - Button Click Events:
    '------------------------------------------------------------------
#Region "TopBox - Button Click Events"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ''' <summary>
    ''' Exact name match within the current client, the branch being edited not counted. Returns
    ''' True as soon as any row exists.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String = "SELECT tblBetriebszweige.NameVorname
        FROM tblBetriebszweige
        WHERE (((tblBetriebszweige.ClientID)=@ClientID) AND ((tblBetriebszweige.NameVorname)=@Betriebszweig) AND tblBetriebszweige.BetriebsID<>@BetriebsID)"

        Using SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@Betriebszweig", UC_Betriebszweig.Content.Children(0).Text)
                ' In edit mode the ID field holds the row being edited, so re-saving an unchanged
                ' name does not match itself; editing ID 7 to "Milch" while ID 9 is already
                ' "Milch" still returns True. Otherwise 0 is passed as the excluded ID.
                SQLCommand.Parameters.Add("@BetriebsID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)

                Using SQLDataReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader()
                    If SQLDataReader.HasRows Then
                        CheckDublette = True
                    Else
                        CheckDublette = False
                    End If
                End Using
            End Using
        End Using
    End Function
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Insert mode, then the editor tab with emptied fields.
        ByteStatus = 1

        MATC.selectedindex = 1
        ResetFields()
    End Sub
    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Only a completed save on this page triggers the refresh.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString(), False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the list without saving; the fields keep their contents until ResetFields or
        ' MI_Edit_Click overwrites them.
        MATC.selectedindex = 0
    End Sub
#End Region

    '------------------------------------------------------------------
    'TabControl Ereignis:
    '------------------------------------------------------------------
#Region "TabControl Ereignis"
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
#End Region

    '------------------------------------------------------------------
    'DataGrid - Ereignisse:
    '------------------------------------------------------------------
#Region "DataGrid - Ereignisse"
#Region "Elemente durchsuchen:"
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Appending "" lets Len treat a Nothing text as empty. Empty text gets a zero interval, so
        ' clearing the box shows all cards at once. Any other text waits one second. While typing
        ' "Ob", the second keystroke stops the first timer, so the filter runs once, about a
        ' second after the "b".
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New System.TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New System.TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            ' Stopping here makes the filter run once per pause instead of on every interval.
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each ObjUC As UC_ElementAssigned In SP_Elements.Children
                ' Matching is case-insensitive, because both sides are lowercased, and checks both
                ' title and subtitle. InStr returns a 1-based position or 0, so "mil" finds
                ' "Milchvieh" at position 1. An empty search text returns 1 and shows every card.
                If InStr(ObjUC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                        InStr(ObjUC.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    ObjUC.Visibility = Visibility.Visible
                Else
                    ObjUC.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region
#End Region

    '-----------------------------------------------------------------------------------------------------------
    'ContextMenu - Edititing, Deleting:
    '-----------------------------------------------------------------------------------------------------------
#Region "ContextMenu - Edititing, Deleting"
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The name from tag(1) appears in the prompt; nothing happens unless the first button,
        ' "Ja", is chosen.
        If Await ShowMessageBox(CurrentWindow, "Betriebszweig löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0) = True Then
            Using SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' A branch referenced by any row of vw_Personaldaten for this client counts as in
                ' use and is not deleted.
                Dim strSQL As String = "SELECT * FROM vw_Personaldaten WHERE BetriebsID=@BetriebsID AND ClientID=@ClientID"
                Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConnection)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand.Parameters.AddWithValue("@BetriebsID", sender.tag(0))
                    Using SQLDataReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader()
                        If Not SQLDataReader.HasRows Then
                            SQL.ExecuteSQLString("DELETE FROM tblBetriebszweige WHERE ClientID=" & lngActClientID & " AND BetriebsID=" & CLng(sender.tag(0)) & "", SQLConnection, 0, Nothing)
                        Else
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok", "", "", "", 0)
                        End If
                    End Using
                End Using
            End Using
            ' Runs after either outcome of the usage check, so the list always matches the
            ' database after a confirmed delete.
            LoadElements()
        End If
    End Sub
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Edit mode makes CheckDublette exclude this ID and makes SaveData update instead of
        ' insert.
        ByteStatus = 2

        MATC.selectedindex = 1

        ' ID and name come from the shared tag list; SaveData later reads the ID back from this
        ' field with CLng.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Betriebszweig.Content.children(0).text = sender.tag(1)
    End Sub
#End Region

    '------------------------------------------------------------------
    'Speichern fertigstellen:
    '------------------------------------------------------------------
    Private Async Sub SaveData()
        ' A non-empty message stops the save before any database access.
        Dim strMessage As String = CheckBeforeSave(Me, True, False)
        If Len(strMessage) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMessage, "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' The duplicate check runs before the write connection is opened, so a rejected name
        ' leaves the table unchanged.
        If CheckDublette() = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieser Betriebszweig existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1
                    ' Values are passed as ready SQL literals. The name is wrapped in single
                    ' quotes with inner quotes doubled, so O'Brien becomes 'O''Brien'. The client
                    ' ID is passed as its number in text form.
                    Dim dictDatas As New Dictionary(Of String, String) From {
                        {"NameVorname", "'" & Replace(CStr(UC_Betriebszweig.Content.Children(0).Text), "'", "''") & "'"},
                        {"ClientID", lngActClientID}
                    }
                    SQL.InsertInto("tblBetriebszweige", dictDatas, SQLConnection)
                Case 2
                    ' An update changes only the name of the row whose BetriebsID is in the ID
                    ' field; the client assignment stays as it was.
                    Dim dictDatas As New Dictionary(Of String, String) From {
                        {"NameVorname", "'" & Replace(CStr(UC_Betriebszweig.Content.children(0).text), "'", "''") & "'"}
                    }
                    SQL.UpdateTable("tblBetriebszweige", "BetriebsID", CLng(UC_ID.Content.children(0).text), "", dictDatas, SQLConnection)
            End Select
        End Using

        ' Rebuilds the cards so the new or renamed branch appears before the view returns to the
        ' list tab.
        LoadElements()

        MATC.SelectedIndex = 0

        ' Tells Abort to refresh the page data when the user leaves.
        boolChangeData = True
    End Sub
End Class
