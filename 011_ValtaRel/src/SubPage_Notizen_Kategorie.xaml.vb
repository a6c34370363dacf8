' Manages the note categories of the active client, stored as tblFieldValue rows whose Group is
' ObjectNotes. LoadElements reads those rows into SP_Elements and gives each entry an edit and a
' delete menu item that share a tag holding the row ID and name. The search box filters the loaded
' entries after a short delay. Choosing New or Edit sets ByteStatus and switches MATC to the
' second tab; SaveData then inserts or updates by that status, reloads the list and returns to the
' first tab, and saves and deletes set boolChangeData so that Abort refreshes the calling page.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Notizen_Kategorie
    ''' <summary>
    ''' Starts at 0 and stays 0 until New or Edit is chosen; with 0, the Select Case in SaveData
    ''' matches no branch and nothing is written.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    'ByteStatus==1-->new()
    'ByteStatus==2-->editieren()

    '--> Suchen & filter
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' A fresh timer replaces this one on every text change, so only the latest keystroke's timer
    ''' can fire the search.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    '<--

    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' The first tab shows the list. SetHandler runs before LoadElements so that TxtSearch is
    ''' assigned before anything reads it.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        Call SetHandler()
        Call LoadElements()
    End Sub

    Private Sub SetHandler()
        ' Takes the first child of the search control's content as the text box; Search does
        ' nothing while this is still Nothing.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        ' Clearing first lets every save or delete reload the list without duplicating entries.
        SP_Elements.Children.Clear()
        ' The reloaded list starts unfiltered because the search text is emptied here.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT tblFieldValue.FieldValueID, tblFieldValue.FieldValue
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])=@ObjectNotes) AND ((tblFieldValue.ClientID)=@ClientID))"
        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The Group value is the fixed text ObjectNotes, which keeps other field value
                ' groups out of the list.
                cmd.Parameters.AddWithValue("@ObjectNotes", "ObjectNotes")
                Using reader = cmd.ExecuteReader
                    Do While reader.Read
                        Dim strKategorie As String = reader("FieldValue")
                        Dim UC_Kategorie As New UC_ElementAssigned With {.UC_Title = strKategorie, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        'MenuItem Edit
                        Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                        UC_Kategorie.ObjDDB.Items.Add(MI_Edit)

                        'MenuItem Delete
                        Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                        UC_Kategorie.ObjDDB.Items.Add(MI_Delete)

                        'Tags
                        Dim listTag As New List(Of String)
                        ' Index 0 holds the row ID and index 1 the name. MI_Delete_Click reads
                        ' index 0, and MI_Edit_Click reads both indexes.
                        listTag.Add(reader("FieldValueID"))
                        listTag.Add(reader("FieldValue"))
                        MI_Edit.Tag = listTag
                        MI_Delete.Tag = listTag
                        UC_Kategorie.Tag = listTag

                        'Handler
                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' Releasing the mouse on the entry itself opens the edit view just like
                        ' the Editieren menu item, because the entry carries the same tag list.
                        AddHandler UC_Kategorie.MouseUp, AddressOf MI_Edit_Click

                        'Add
                        SP_Elements.Children.Add(UC_Kategorie)
                    Loop
                End Using
            End Using
        End Using
        ' The empty-state control is shown only when the query returned no rows, and the counter
        ' shows the number of loaded entries, e.g. Anzahl: 3.
        If SP_Elements.Children.Count = 0 Then UC_NoData.Visibility = Visibility.Visible Else UC_NoData.Visibility = Visibility.Collapsed
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Returns True when this client already has an ObjectNotes row whose name equals the text in
    ''' the category field, which makes SaveData stop before writing.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String = "SELECT tblFieldValue.FieldValueID, tblFieldValue.FieldValue
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])=@ObjectNotes) AND ((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.FieldValue)=@Kategoriename))"
        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@ObjectNotes", "ObjectNotes")
                cmd.Parameters.AddWithValue("@Kategoriename", UC_Kategorie.Content.children(0).text)
                Using reader = cmd.ExecuteReader
                    If reader.HasRows = True Then
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        Call ResetFields()
    End Sub

    Private Sub ResetFields()
        ' Clears the input fields of the create/edit view so that a new entry does not carry over
        ' values from an earlier edit.
        Call SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The calling page is refreshed only if a save or delete took place during this visit.
        If boolChangeData = True Then
            Call RefreshPageData(True, True, False)
        End If
        Call SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Only switches back to the list tab; ByteStatus and the field contents are left as they
        ' are.
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Returns True when any tblObjectNotes row of this client references the category ID;
    ''' MI_Delete_Click then refuses to delete.
    ''' </summary>
    Private Function CheckDelete(KatID As Long) As Boolean
        CheckDelete = False
        Dim strSQL As String = "SELECT * FROM tblObjectNotes WHERE ClientID=@ClientID AND KategorieID=@KategorieID"
        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@KategorieID", KatID)
                Using reader = cmd.ExecuteReader
                    If reader.HasRows = True Then
                        CheckDelete = True
                    End If
                End Using
            End Using
        End Using
    End Function

#Region "Search"
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        'Reset Timer
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        ' An empty search box gets a zero interval, so clearing the text shows all entries again
        ' at once. Any other text waits one second; typing "ab" quickly stops the timer from "a",
        ' so the search runs once, one second after "b".
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler goes on the new timer, and the replaced timer was already stopped above.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each debounce run the search once instead of repeating every
        ' interval.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Call Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each UC_Flexield As UC_ElementAssigned In SP_Elements.Children
                ' The match ignores case and looks in both title and subtitle. For example, "büro"
                ' keeps an entry titled "Büro Allgemein" visible and collapses one titled
                ' "Privat".
                If InStr(UC_Flexield.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UC_Flexield.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UC_Flexield.Visibility = Visibility.Visible
                Else
                    UC_Flexield.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

#End Region

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' Entries without an ID in the tag are ignored.
        If Len(sender.tag(0)) = 0 Then Exit Sub

        'Löschbutton anzeigen
        If Await ShowMessageBox(CurrentWindow, "Kategorie löschen", "Möchten Sie diese Kategorie wirklich löschen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

        'Check: besteht Abhängigkeit?
        If CheckDelete(sender.tag(0)) = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie wurde bereits bebucht und kann deshalb nicht gelöscht werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        'Löschen
        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The client and group conditions limit the delete to this client's note categories,
            ' even if the ID belongs to another group.
            Using cmd = New SqlClient.SqlCommand("DELETE FROM tblFieldValue WHERE FieldValueID=@FieldValueID AND ClientID=@ClientID AND [Group]=@ObjectNotes", SQLConnection)
                cmd.Parameters.AddWithValue("@FieldValueID", CStr(sender.tag(0)))
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@ObjectNotes", "ObjectNotes")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Reloads the list so that it matches the database, and records the change for Abort.
        Call LoadElements()
        boolChangeData = True
        Exit Sub
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        'Ansicht anzeigen
        ByteStatus = 2
        MATC.SelectedIndex = 1

        'Daten einsetzen 
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Kategorie.Content.children(0).text = sender.tag(1)
    End Sub

    Private Async Sub SaveData()
        ' CheckBeforeSave returns message text, and any non-empty text blocks the save and is
        ' shown to the user.
        Dim strCheck As String = CheckBeforeSave(Me, False, False)
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
            Exit Sub
        End If

        If CheckDublette() = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1 'NEU
                    ' The name is passed as a quoted literal with each apostrophe doubled, e.g.
                    ' Bob's becomes 'Bob''s'. Group is passed already quoted, and the numeric IDs
                    ' are passed unquoted; secondFieldValue records the current user ID.
                    Dim tmpDictionary As New Dictionary(Of String, String) From {
                        {"FieldValue", "'" & Replace(CStr(UC_Kategorie.Content.children(0).text), "'", "''") & "'"},
                        {"Group", "'ObjectNotes'"},
                        {"secondFieldValue", lngActUserID},
                        {"ClientID", lngActClientID}}
                    SQL.InsertInto("tblFieldValue", tmpDictionary, SQLConnection)
                Case 2 'UPDATE
                    ' The update uses parameters and also matches client and group, so only this
                    ' client's note category with that ID is renamed.
                    Using cmd = New SqlClient.SqlCommand("UPDATE tblFieldValue SET FieldValue=@FieldValue WHERE FieldValueID=@FieldValueID AND ClientID=@ClientID AND [Group]=@ObjectNotes", SQLConnection)
                        cmd.Parameters.AddWithValue("@FieldValue", CStr(UC_Kategorie.Content.children(0).text))
                        cmd.Parameters.AddWithValue("@FieldValueID", CStr(UC_ID.Content.children(0).text))
                        cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        cmd.Parameters.AddWithValue("@ObjectNotes", "ObjectNotes")
                        cmd.ExecuteNonQuery()
                    End Using
            End Select
        End Using

        ' Reloading, switching back to the list tab and setting boolChangeData still happen when
        ' ByteStatus matched neither branch.
        Call LoadElements()
        MATC.SelectedIndex = 0
        boolChangeData = True
    End Sub
End Class
