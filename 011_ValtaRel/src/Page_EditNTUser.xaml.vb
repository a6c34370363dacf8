Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports ClosedXML.Excel
Imports System.Data.DataTableExtensions
Imports System.Windows.Controls.Control
Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Shows the NT user names that have access to the current client as rows in a list, and lets the
''' user add, rename or unlink them on a second tab. On initialization the search handler is
''' attached and LoadElements builds one row per user; each row and its Edit/Delete menu items carry
''' a shared tag list holding UserID and NTUser. New and Edit set ByteStatus and switch to tab 1;
''' SaveData validates, checks for duplicates with CheckDublette, inserts or updates, then reloads
''' and returns to tab 0. Typing in the search box filters rows after a debounce timer, and
''' boolChangeData tells Abort whether page data must be refreshed.
''' </summary>
Public Class Page_EditNTUser

    '# 1 = Insert
    '# 2 = Edit
    Private ByteStatus As Byte = 0

    ''' <summary>
    ''' Inner TextBox of UC_Search, captured in SetHandler; Search reads its text.
    ''' </summary>
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced on every keystroke after the previous instance is stopped, so only the newest timer
    ''' can still tick.
    ''' </summary>
    Private TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set only after a successful save; Abort refreshes the page data only when this is True.
    ''' </summary>
    Private boolChangeData As Boolean = False
#Region "Page"

    ''' <summary>
    ''' SetHandler runs before LoadElements so that LoadElements clearing the search text goes
    ''' through the TextChanged handler if the text actually changes.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Switch Tab
        MATC.SelectedIndex = 0

        'Set Handler
        SetHandler()

        'Load Data
        LoadElements()

    End Sub

    Private Sub SetHandler()
        ' Assumes the first child of UC_Search's content is a TextBox; any other control makes
        ' this assignment fail.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        ' The list is rebuilt from scratch on every load, and the search text is cleared so the
        ' box matches the unfiltered rows.
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        'BenutzerName
        Dim NtUser As String
        ' Only users linked to the current client (lngActClientID) and not flagged as deleted are
        ' listed, sorted by name.
        strSQL = "SELECT tblUser.UserID, tblUser.NTUser FROM dbo.tblUser INNER JOIN dbo.tblUserClientAccess ON tblUserClientAccess.UserID = tblUser.UserID 
        WHERE tblUserClientAccess.ClientID = @ClientID AND tblUser.isDeleted = 0 ORDER BY tblUser.NTUser"
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    While SQLReader.Read
                        NtUser = SQLReader("NTUser")

                        Dim UC = New UC_ElementAssigned With {
                            .UC_Title = NtUser,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True
                        }
                        'DDB.Items add Element
                        Dim DDB As ItemsControl = UC.ObjDDB

                        'Create DropDownItems
                        Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        DDB.Items.Add(MI_Edit)

                        Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        DDB.Items.Add(MI_Delete)

                        ' Index 0 is UserID and index 1 is NTUser, both as strings; MI_Edit_Click
                        ' and MI_Delete_Click read sender.Tag by these indices, so the order must
                        ' stay fixed.
                        Dim LI As New List(Of String)
                        LI.Add(SQLReader("UserID"))
                        LI.Add(SQLReader("NTUser"))
                        MI_Edit.Tag = LI
                        MI_Delete.Tag = LI
                        UC.Tag = LI

                        SP_Elements.Children.Add(UC)
                    End While
                End Using
            End Using
        End Using

        'Nodata Message
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Count Elements
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Returns True when another non-deleted user of this client already has the entered name. In
    ''' edit mode the edited user's own ID is excluded, so saving user 7 unchanged as "abc" returns
    ''' False, while a second user 9 named "abc" makes it True; insert mode passes 0 as the ID.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String = "SELECT tblUser.NTUser
        FROM dbo.tblUser INNER JOIN dbo.tblUserClientAccess ON tblUserClientAccess.UserID = tblUser.UserID
        WHERE tblUserClientAccess.ClientID = @ClientID AND tblUser.isDeleted = 0 AND tblUser.NTUser = @Betriebszweig AND tblUser.UserID <> @UserID"
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' In edit mode UC_ID must hold a numeric ID, as filled by MI_Edit_Click; otherwise
                ' CInt throws.
                SQLComm.Parameters.Add("@UserID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)
                SQLComm.Parameters.AddWithValue("@Betriebszweig", UC_NTUser.Content.children(0).text)
                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    If SQLReader.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function

#End Region

#Region "Handlers Buttons"

    ''' <summary>
    ''' Puts the page into insert mode and clears the entry fields on the edit tab.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        'ByteStatus
        ByteStatus = 1

        'Switch Tab
        MATC.SelectedIndex = 1

        'Resetfields
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Refreshes page data only when a save happened, then releases the lock screen for this
        ' module and page.
        If boolChangeData = True Then RefreshPageData(True, True, False)

        'Std!
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Returns to the list tab without clearing fields or ByteStatus.
    ''' </summary>
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        'Switch Tab
        MATC.SelectedIndex = 0
    End Sub
#End Region

#Region "Handlers MTC"

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        'Set CurrentTabitem for Highlight Option
        SetMTCForecolor(sender, e)
    End Sub
#End Region

#Region "SearchFields"
    ''' <summary>
    ''' Debounces the search: an empty box filters on the next dispatcher pass, while typed text
    ''' waits one second, so typing "ab" quickly leads to a single search.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            'Wenn kein Text in der Suche steht   --->   Search Instant
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            'Wenn irgendein Suchtext eingegeben wurde   --->   Search after 1 sec.
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer tick only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        Dim actTxtBox As TextBox = TxtSearch

        If Not IsNothing(actTxtBox) Then
            For Each UC As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring match on title or subtitle; with an empty search text
                ' InStr returns 1, so every row is shown.
                If InStr(UC.UC_Title.ToLower, actTxtBox.Text.ToLower) > 0 Or InStr(UC.UC_SubTitle.ToLower, actTxtBox.Text.ToLower) > 0 Then
                    'Show search result
                    UC.Visibility = Visibility.Visible
                Else
                    'Hide search result
                    UC.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

#Region "Handlers Row DropDownButton (DDB)"
    ''' <summary>
    ''' Removes only the user's access link for the current client; the tblUser row stays, and the
    ''' list is reloaded so the row disappears.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim AnswerMessagebox = Await ShowMessageBox(CurrentWindow, "Betriebszweig löschen", "Möchten Sie wirklich den Betriebszweig löschen?", "Ja", "Nein", "", "", 0)
        If AnswerMessagebox = False Then Exit Sub

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ExecuteSQLString("DELETE FROM tblUserClientAccess WHERE ClientID=" & lngActClientID & " AND UserID=" & CLng(sender.tag(0)) & "", SQLConn, 0, Nothing)
        End Using

        LoadElements()
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Edit mode: CheckDublette then excludes this ID and SaveData takes the update branch.
        ByteStatus = 2

        'Switch Tab
        MATC.SelectedIndex = 1

        'Fill Fields
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_NTUser.Content.children(0).text = sender.tag(1)
    End Sub
#End Region

#Region "SaveData"
    Private Async Sub SaveData()
        ' Field validation runs first, the duplicate check second, and nothing is written if
        ' either fails.
        Dim strInfotext As String = CheckBeforeSave(Me, True, False)

        If Len(strInfotext) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strInfotext, "Ok", "", "", "", 0)
            Exit Sub
        End If

        If CheckDublette() = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieser Betriebszweig existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        'Create object
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1
                    'Insert
                    Using SQLComm As New SqlCommand("INSERT INTO tblUser (NTUser, LastClientID, LastYear, isDeleted) VALUES (@NTUser, @ClientID, @Year, 0);
                    INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (SCOPE_IDENTITY(), @ClientID)", SQLConn)
                        SQLComm.Parameters.AddWithValue("@NTUser", CStr(UC_NTUser.Content.children(0).text))
                        SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                        SQLComm.ExecuteNonQuery()
                    End Using

                Case 2
                    'Update
                    Dim Values As New Dictionary(Of String, String)

                    ' The value is passed as a SQL literal with quotes doubled, so O'Neil becomes
                    ' 'O''Neil'.
                    Values.Add("NTUser", "'" & Replace(CStr(UC_NTUser.Content.children(0).text), "'", "''") & "'")

                    ' Updates the tblUser row whose UserID is the one shown in UC_ID.
                    UpdateTable("tblUser", "UserID", UC_ID.Content.children(0).text, "", Values, SQLConn)

            End Select
        End Using

        'Resfresh Data
        LoadElements()

        'Switch Tab
        MATC.SelectedIndex = 0

        ' Lets a later Abort know that a refresh of page data is needed.
        boolChangeData = True
    End Sub
#End Region

End Class
