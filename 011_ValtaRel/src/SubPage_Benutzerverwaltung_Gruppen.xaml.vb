' Manages user groups on a two-tab page. Tab 0 lists every group from tblUserGroup with its member
' count and a text filter, and tab 1 edits one group's name, its members and a list of permission
' objects. Choosing new or edit sets ByteStatus, switches to tab 1 and refills the member and
' permission lists. SaveData then inserts or updates the group, rewrites the membership rows for
' every listed user, reloads the list and returns to tab 0. Groups and members come from SQL
' Server through the shared strAct connection values, while permission objects are read from the
' local SQLite database.
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Esri
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Windows.Threading
Public Class SubPage_Benutzerverwaltung_Gruppen
    ''' <summary>
    ''' Mode for SaveData: 1 after btnNew_Click inserts a new group, and 2 after MI_Edit_Click
    ''' updates the group whose ID is in UC_ID. Abort leaves it unchanged.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    ''' <summary>
    ''' Inner TextBox of UC_Search, looked up once in SetHandler; Search does nothing while it is
    ''' still Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box. TxtSearch_TextChanged replaces it on each keystroke, so
    ''' only the last keystroke of a quick burst reaches SearchFields.
    ''' </summary>
    Dim TimerSearchFlexiFields As DispatcherTimer = New DispatcherTimer()

    '###################################################################################################
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Order matters: show the list tab, hook the search box, then fill the list of groups that
        ' the search filters.
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub
#Region "Page-Loaded Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim enable As Boolean = e.NewValue
    End Sub
#End Region
#Region "Page-Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub SetHandler()
        'Haendler fuer die Suchfelder
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        ' The search box sits as the first child inside UC_Search's content, so this cast depends
        ' on that control's layout.
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
#End Region
#Region "Page-Elements Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' SaveData reloads the group list itself once the insert or update has run.
        SaveData()
    End Sub
#End Region
#Region "Page-Functions"
    '###################################################################################################
    '###################################################################################################
    Private Function GetCheckedUCs(SP As StackPanel) As Long
        ' Counts the panel's children whose checkbox is ticked; every child must be a
        ' UC_ElementAssigned or the cast throws. Example: a member panel with five users, two of
        ' them ticked, returns 2, which the checkbox handlers put into the expander header.
        Dim lngValue As Long
        For i As Integer = 0 To SP.Children.Count - 1
            If CType(SP.Children(i), UC_ElementAssigned).UC_IsChecked = True Then
                lngValue += 1
            End If
        Next
        Return lngValue
    End Function
#End Region
#Region "Dockpanel-Neu Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the page as creating a group, so SaveData runs the duplicate check and insert
        ' instead of the update.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        '################################
        'Expander leeren
        ExpBerechtigungen.IsExpanded = 0
        ExpMitglieder.IsExpanded = 0
        '################################
        'Felder leeren
        LoadBerechtigungen()
        ' Without a group ID, LoadMitglieder skips the membership query and lists every user of
        ' the current client unticked, so a new group starts with no members.
        LoadMitglieder()
        '################################
        UC_ID.Content.children(0).text = ""
        ' UC_ID stays empty until SaveData fills it after the insert, because the membership rows
        ' need the new group's ID.
        UC_Gruppenname.Content.children(0).text = ""
    End Sub
#End Region
#Region "Page-Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Returns to the list without saving; ticks and the name typed on tab 1 are only written
        ' by SaveData.
        MATC.SelectedIndex = 0
    End Sub
#End Region

#Region "TabControl-Handler"
    '###################################################################################################
    '###################################################################################################
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
#End Region
    '###################################################################################################
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the old timer before replacing it keeps an earlier keystroke from still firing
        ' a search.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        ' An emptied box filters at once (zero interval, next dispatcher tick), and any other text
        ' waits one second. Example: typing "adm" quickly stops the first two timers, and Search
        ' runs once, one second after the "m".
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached only to the timer just created, so each timer instance carries a
        ' single Tick handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    '###################################################################################################
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire once; left running, it would repeat Search every
        ' interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub
    '###################################################################################################
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each UC As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring match on the group name or on the "n Mitglieder"
                ' subtitle, so typing "3" also shows groups whose member count contains a 3. InStr
                ' returns 1 for an empty search text, which makes every entry visible again.
                If InStr(UC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UC.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UC.Visibility = Visibility.Visible
                Else
                    UC.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#Region "MI_xx_Click-Handler"
    '###################################################################################################
    '###################################################################################################

    Private Async Sub LoadMitglieder(Optional UserGroupID As Long = 0)
        ' Rebuilds the member checklist. Every non-deleted user with access to the current client
        ' (lngActClientID) is listed, and those already in group UserGroupID are ticked.
        Me.SP_Mitglieder.Children.Clear()
        Dim LngMitgliederAnzahl As Long = 0
        Dim ExistingUsers As New List(Of Long)
        If UserGroupID > 0 Then
            Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' Grouping on all selected and filtered columns collapses duplicate join rows.
                ' That leaves one row per user for this client and group, and only the IDs are
                ' kept.
                Dim strSQL As String = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
            FROM (tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID) INNER JOIN tblUserGroupMember ON tblUser.UserID = tblUserGroupMember.UserID
            GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID, tblUserGroupMember.UserGroupID
            HAVING (((tblUser.isDeleted)=0) AND ((tblUserClientAccess.ClientID)=" & lngActClientID & ") AND ((tblUserGroupMember.UserGroupID)=" & UserGroupID & "))"

                Using CMD As New SqlCommand(strSQL, CN)
                    Using RS As SqlDataReader = Await CMD.ExecuteReaderAsync
                        While Await RS.ReadAsync
                            ExistingUsers.Add(RS.Item("UserID"))
                        End While
                    End Using
                End Using
            End Using
        End If
        ' Same grouping without the member join: one row per non-deleted user who has access to
        ' this client, whether or not they belong to the group.
        Dim strSQL2 As String = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID
        HAVING (((tblUser.isDeleted)=@IsDeleted) AND ((tblUserClientAccess.ClientID)=@ClientID))"
        Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using CMD As New SqlCommand(strSQL2, CN)
                CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                CMD.Parameters.AddWithValue("@IsDeleted", 0)
                Using RS As SqlDataReader = Await CMD.ExecuteReaderAsync
                    While Await RS.ReadAsync
                        Dim strInfo As String = ""
                        Dim strTitleAdd As String = Nz(RS.Item("ChristianName"), "") & " " & Nz(RS.Item("LastName"), "")
                        ' The joined name always contains the separating space, so a length above
                        ' one means a name part added text. It is then appended as " (Vorname
                        ' Nachname)" after the NTUser.
                        If Len(strTitleAdd) > 1 Then strTitleAdd = " (" & strTitleAdd & ")" Else strTitleAdd = ""
                        Dim boolChecked As Boolean = False
                        ' Users found in the group's member set start ticked and are counted for
                        ' the header set after the loop.
                        If ExistingUsers.Contains(RS.Item("UserID")) Then
                            boolChecked = True
                            LngMitgliederAnzahl += 1
                        End If
                        Dim strImage As String = GetUserImage(26, RS.Item("UserID"))
                        ' Tag keeps the UserID, which SaveData reads back when it writes
                        ' tblUserGroupMember.
                        Dim UC As New UC_ElementAssigned With {.UC_Title = RS.Item("NTUser") & strTitleAdd, .UC_SubTitle = strInfo, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_ShowMouseOverEffect = True, .UC_IsImageVisibility = Visibility.Visible, .UC_ImageSource = strImage, .UC_IsCheckBoxVisibility = Visibility.Visible, .UC_IsChecked = boolChecked, .UC_IsBorderVisibility = Visibility.Collapsed, .Tag = RS.Item("UserID")}
                        Me.SP_Mitglieder.Children.Add(UC)
                        ' The checkbox is reached by index through the control's content tree, so
                        ' this path must match UC_ElementAssigned's layout. Each click recounts
                        ' the ticks for the header.
                        AddHandler CType(UC.Content.child.children(0).children(1), CheckBox).Click, AddressOf CBMitgliederClick
                        ' Lets the window process pending messages between rows, so the list shows
                        ' up while it is still being filled.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using

        ' Shows how many listed users are members when the list is loaded; later clicks update it
        ' through CBMitgliederClick.
        Me.ExpMitglieder.Header = "Mitglieder (" & LngMitgliederAnzahl & ")"
    End Sub
    '###################################################################################################
    Private Async Sub CBMitgliederClick(sender As Object, e As RoutedEventArgs)
        Me.ExpMitglieder.Header = "Mitglieder (" & Me.GetCheckedUCs(Me.SP_Mitglieder) & ")"
    End Sub
    '###################################################################################################
    Private Async Sub CBBerechtigungenClick(sender As Object, e As RoutedEventArgs)
        Me.ExpBerechtigungen.Header = "Berechtigungen (" & Me.GetCheckedUCs(Me.SP_Berechtigungen) & ")"
    End Sub
    '###################################################################################################
    Private Async Sub SaveData()
        ' The group name is the only required field; an empty name stops the save before any
        ' database work.
        Select Case Len(CStr(UC_Gruppenname.Content.children(0).Text) & "") = 0
            Case True
                Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.")
            Case Else
                Dim strSQL As String
                Dim dict As Dictionary(Of String, String)

                ' New groups get a duplicate-name check and an insert, and edited groups only get
                ' their name updated.
                Select Case ByteStatus
                    Case 1 'New
                        Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                            'controlling if BD name already exist
                            strSQL = "SELECT GroupDescription FROM tblUserGroup
                    WHERE GroupDescription=@GroupDescription"
                            Using CMD As New SqlCommand(strSQL, CN)
                                CMD.Parameters.AddWithValue("@GroupDescription", CStr(UC_Gruppenname.Content.children(0).Text) & "")
                                Using RS As SqlDataReader = CMD.ExecuteReader
                                    ' Any existing group with the same name blocks the insert.
                                    ' Leaving the Sub here still disposes the reader, command and
                                    ' connection through the Using blocks.
                                    If RS.HasRows Then
                                        Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Dieser Gruppenname wurde bereits vergeben.")
                                        Exit Sub
                                    End If
                                End Using
                            End Using
                            dict = New Dictionary(Of String, String)
                            dict.Add("datCreate", "'" & FormatDateToSQLDateTime(Now) & "'")
                            ' Values in this dictionary are written as SQL literals, like the
                            ' quoted date above, so quotes in the name are doubled.
                            dict.Add("GroupDescription", "'" & Replace(CStr(UC_Gruppenname.Content.children(0).text) & "", "'", "''") & "'")
                            InsertInto("tblUserGroup", dict, CN)
                            ' The value GetMaxID returns for UserGroupID goes into UC_ID, which
                            ' the membership loop below reads as the group's ID.
                            UC_ID.Content.children(0).text = GetMaxID("tblUserGroup", "UserGroupID", CN)
                        End Using
                    Case 2 'Edit
                        'Update
                        dict = New Dictionary(Of String, String)
                        dict.Add("GroupDescription", "'" & Replace(CStr(UC_Gruppenname.Content.children(0).text) & "", "'", "''") & "'")
                        Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                            ' Only GroupDescription changes; the row is selected by the ID that
                            ' MI_Edit_Click loaded into UC_ID.
                            UpdateTable("tblUserGroup", "UserGroupID", UC_ID.Content.children(0).text, "", dict, CN)
                        End Using
                End Select
                'Mitglieder speichern
                Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    ' Only the users listed on the tab (those with access to this client) are
                    ' written; their Tag holds the UserID that LoadMitglieder put there.
                    For Each UC As UC_ElementAssigned In SP_Mitglieder.Children
                        ' Delete followed by a conditional insert leaves each listed user with one
                        ' row when ticked and none when unticked, whatever was stored before.
                        ' Saving twice gives the same result.
                        Using CMD As New SqlCommand("DELETE FROM tblUserGroupMember WHERE UserGroupID=@UserGroupID AND UserID=@UserID
                        IF @IsChecked = 1 INSERT INTO tblUserGroupMember (UserGroupID, UserID) VALUES (@UserGroupID, @UserID)", CN)
                            ' CLng needs UC_ID to hold a number, which the insert branch or
                            ' MI_Edit_Click has put there.
                            CMD.Parameters.Add("@UserGroupID", SqlDbType.Int).Value = CLng(UC_ID.Content.children(0).text)
                            CMD.Parameters.Add("@UserID", SqlDbType.Int).Value = CLng(UC.Tag)
                            CMD.Parameters.Add("@IsChecked", SqlDbType.Bit).Value = UC.UC_IsChecked
                            CMD.ExecuteNonQuery()
                        End Using
                    Next
                End Using
                '###############################################
                LoadElements()
                ' The list is rebuilt first so the new or renamed group and its member count show
                ' when tab 0 returns.
                Me.MATC.SelectedIndex = 0
        End Select
    End Sub
    '###################################################################################################
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The group is deleted only when the confirmation dialog returns True.
        Select Case Await ShowMessageBox(CurrentWindow, "Gruppe löschen", "Möchten Sie diese Gruppe wirklich löschen?", "Ja", "Nein", "", "")
            Case True
                Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    ' sender.tag(0) is the group ID from the list entry's tag list; only the
                    ' tblUserGroup row is deleted here.
                    ExecuteSQLString("DELETE FROM tblUserGroup WHERE UserGroupID=" & sender.tag(0) & "", CN)
                End Using
                LoadElements()
        End Select
    End Sub
    '###################################################################################################
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        'Funktion zum Ausfüllen der Textboxen mit den Daten aus den Listdatagrid Feldern
        ByteStatus = 2
        ' Marks the page as editing, so SaveData updates the existing row instead of inserting.
        MATC.SelectedIndex = 1
        '###################################
        'Felder leeren
        ExpBerechtigungen.IsExpanded = 0
        ExpMitglieder.IsExpanded = 0
        ' These loaders are not awaited: each runs until its first Await, then this method
        ' continues, so the lists may still be filling while the fields below are set.
        LoadBerechtigungen()
        LoadMitglieder(sender.tag(0))
        '###################################
        Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' The WHERE on UserGroupID picks the one group whose ID and name fill the two fields.
            Dim strSQL As String = "select * from tblUserGroup where UserGroupID=" & sender.tag(0) & ""
            Using CMD As New SqlCommand(strSQL, CN)
                Using RS As SqlDataReader = CMD.ExecuteReader
                    Do While RS.Read
                        UC_ID.Content.children(0).text = RS.Item("UserGroupID")
                        UC_Gruppenname.Content.children(0).text = RS.Item("GroupDescription")
                    Loop
                End Using
            End Using
        End Using

    End Sub
#End Region
#Region "Nicht verwendet"
    '###################################################################################################
    '###################################################################################################
    Private Async Sub LoadElements()
        ' Rebuilds the group list from scratch, so repeated loads do not duplicate entries.
        Me.SP_Elements.Children.Clear()
        ' Newest groups come first.
        Dim strSQL As String = "SELECT * FROM tblUserGroup ORDER BY datCreate Desc"
        Using CN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using CMD As New SqlCommand(strSQL, CN)
                Using RS As SqlDataReader = Await CMD.ExecuteReaderAsync
                    While Await RS.ReadAsync
                        'Ermitteln der Mitglieder pro Gruppe
                        Dim strSQL2 As String = "SELECT Count(tblUserGroupMember.UserID) AS AnzahlvonUserID
                        FROM tblUserGroupMember
                        GROUP BY tblUserGroupMember.UserGroupID
                        HAVING (((tblUserGroupMember.UserGroupID)=" & RS.Item("UserGroupID") & "))"
                        ' A group with no member rows returns no row at all, so the count stays 0
                        ' and the subtitle reads "0 Mitglieder".
                        Dim NumberUsersInGroup As Long = 0
                        ' This command runs on CN while the outer reader on the same connection is
                        ' still open.
                        Using CMD2 As New SqlCommand(strSQL2, CN)
                            Using RS2 As SqlDataReader = CMD2.ExecuteReader
                                While RS2.Read
                                    NumberUsersInGroup = RS2.Item("AnzahlvonUserID")
                                End While
                            End Using
                        End Using
                        ' One list instance is the Tag of the entry and of both menu items, so
                        ' sender.tag(0) gives the group ID to MI_Edit_Click and MI_Delete_Click,
                        ' whichever control raised the event.
                        Dim lstTag As New List(Of String)
                        lstTag.Add(RS.Item("UserGroupID"))
                        Dim strSubtitle As String = NumberUsersInGroup & " Mitglieder"
                        Dim UC As New UC_ElementAssigned With {.UC_Title = RS.Item("GroupDescription"), .UC_SubTitle = strSubtitle, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_ShowMouseOverEffect = True, .UC_IsImageVisibility = Visibility.Visible, .UC_ImageSource = "/ValtaRel;component/Medien/Images/groupimage_32px.png", .UC_IsBorderVisibility = Visibility.Collapsed, .Tag = lstTag}
                        Dim DDB As MahApps.Metro.Controls.DropDownButton = UC.ObjDDB
                        DDB.Items.Clear()
                        DDB.Items.Add(New MenuItem With {.Header = "Bearbeiten", .Template = FindResource("Template_DDBMenuItem"), .Tag = lstTag})
                        AddHandler CType(DDB.Items(DDB.Items.Count - 1), MenuItem).Click, AddressOf MI_Edit_Click
                        ' Releasing the mouse on the entry opens it for editing, just like the
                        ' Bearbeiten menu item.
                        AddHandler UC.MouseUp, AddressOf MI_Edit_Click
                        DDB.Items.Add(New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem"), .Tag = lstTag})
                        AddHandler CType(DDB.Items(DDB.Items.Count - 1), MenuItem).Click, AddressOf MI_Delete_Click
                        Me.SP_Elements.Children.Add(UC)
                    End While
                End Using
            End Using
        End Using
        ' The no-data hint shows only when tblUserGroup returned no rows.
        If Me.SP_Elements.Children.Count = 0 Then
            Me.UC_NoData.Visibility = Visibility.Visible
        Else
            Me.UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' The count covers all loaded entries, including any the search box has collapsed.
        Me.TeBloAnzahl.Text = "Anzahl: " & Me.SP_Elements.Children.Count
    End Sub
    '###################################################################################################
    '###################################################################################################
    Private Async Sub LoadBerechtigungen(Optional UserGroupID As Long = 0)
        ' Lists permission objects that have an ObjectType, read from the local SQLite database
        ' and sorted by type descending; each entry starts unticked.
        Me.SP_Berechtigungen.Children.Clear()
        Dim LngBerechtigungAnzahl As Long = 0
        Dim strSQL As String = "SELECT tblDBObject.DBObjectID, tblDBObject.ObjectType, tblDBObject.ObjectCodeDescription, tblDBObject.ObjectMenuDescription, tblDBObject.ObjectTitle
        FROM tblDBObject
        WHERE (((tblDBObject.ObjectType) Is Not Null))
        ORDER BY tblDBObject.ObjectType DESC"

        Using CN As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using CMD As New SQLiteCommand(strSQL, CN)
                Using RS As SQLiteDataReader = Await CMD.ExecuteReaderAsync
                    While Await RS.ReadAsync
                        Dim strInfo As String = Nz(RS.Item("ObjectMenuDescription"), "?")
                        Dim strType As String = Nz(RS.Item("ObjectType"), "")
                        ' Types of zero or one character are shown as "?".
                        If Len(strType) <= 1 Then strType = "?"
                        ' In admin mode a second subtitle line with the label "UserID: " is added.
                        If boolAdminMode = True Then strInfo &= vbNewLine & "UserID: "
                        Dim UC As New UC_ElementAssigned With {.UC_Title = RS.Item("ObjectTitle") & " (" & strType & ")", .UC_SubTitle = strInfo, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_ShowMouseOverEffect = True, .UC_IsCheckBoxVisibility = Visibility.Visible, .UC_IsChecked = False, .UC_IsBorderVisibility = Visibility.Collapsed}
                        AddHandler CType(UC.Content.child.children(0).children(1), CheckBox).Click, AddressOf CBBerechtigungenClick
                        ' LngBerechtigungAnzahl is not raised during the load, which matches the
                        ' all-unticked entries, so the header reads (0) until a checkbox click
                        ' recounts.
                        Me.ExpBerechtigungen.Header = "Berechtigungen (" & LngBerechtigungAnzahl & ")"
                        Me.SP_Berechtigungen.Children.Add(UC)
                        ' Lets the window process pending messages between rows, as in
                        ' LoadMitglieder.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using
    End Sub
    '###################################################################################################
#End Region
End Class
