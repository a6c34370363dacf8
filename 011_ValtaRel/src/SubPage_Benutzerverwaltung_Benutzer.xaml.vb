Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base

''' <summary>
''' Page behind the user administration screen. It lists the users of the active client with their
''' online state, and MATC switches between that list (tab 0) and an edit form (tab 1). The form
''' saves new or edited users, and each list entry has a drop-down menu of per-user actions.
''' </summary>
Public Class SubPage_Benutzerverwaltung_Benutzer

    ''' <summary>
    ''' SaveData branches on this value. btnNew_Click sets it to 1 and MI_Edit_Click sets it to 2,
    ''' each before showing the form. With 0, SaveData writes nothing but still reloads the list and
    ''' returns to tab 0.
    ''' </summary>
    Dim ByteStatus As Byte = 0 '0=Übersicht, 1=Neu, 2=Bearbeiten

    ''' <summary>
    ''' Resolved once in SetHandler from the first child of UC_Search's content. Search does nothing
    ''' while it is Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a fresh timer on every keystroke in TxtSearch_TextChanged, so only the timer
    ''' from the last keystroke reaches SearchFields.
    ''' </summary>
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Started from Page_IsVisibleChanged when a reload was requested. Its tick handler GoSetData
    ''' stops it first, so each start gives exactly one reload.
    ''' </summary>
    Dim TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Offline and online brush pairs chosen per user in LoadElements. The back colour fills both
    ''' the element and the right-hand badge, and the foreground colours the badge text.
    ''' </summary>
    Dim SCB_Offline_Backcolor As SolidColorBrush = clsThememanager.Default_SlateGray_Light
    Dim SCB_Offline_Foreground As SolidColorBrush = clsThememanager.Default_SlateGray
    ''' <summary>
    ''' Looked up while the instance is constructed, so the key must already be resolvable then.
    ''' FindResource throws if it cannot be found.
    ''' </summary>
    Dim SCB_Online_Backcolor As SolidColorBrush = FindResource("Default_Green_Light1")
    Dim SCB_Online_Foreground As SolidColorBrush = clsThememanager.Default_Green

#Region "Allgemeine Formularfunktionen (new, save, delete, search, etc ...)"
    ''' <summary>
    ''' Order matters: SetHandler wires the search box and the reload timer before the first
    ''' LoadElements fills the list. LoadElements is an Async Sub and is not awaited here.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        SetComboboxen()
        LoadElements()
    End Sub

    ''' <summary>
    ''' Stopping the timer makes the tick one-shot. The reload is queued on the dispatcher instead
    ''' of running inside the tick.
    ''' </summary>
    Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled Then
            TimerSetData.Stop()
        End If

        Call Dispatcher.InvokeAsync(New Action(Sub()
                                                   LoadElements()
                                               End Sub))
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible is handled; hiding the page does nothing.
        If e.NewValue = True Then


            ' Another part of the program raises boolRefreshUsers on this page's DicSubPages
            ' entry. Clearing it before starting the timer stops later visibility changes from
            ' reloading again until the flag is raised anew.
            If DicSubPages(SubPages.SubP_Benutzerverwaltung_Benutzer).boolRefreshUsers Then
                DicSubPages(SubPages.SubP_Benutzerverwaltung_Benutzer).boolRefreshUsers = False

                TimerSetData.Start()
            End If

        End If
    End Sub


    Private Sub SetHandler()
        ' Throws InvalidCastException if UC_Search's first content child is not a TextBox.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
        AddHandler TimerSetData.Tick, AddressOf GoSetData
    End Sub
    ''' <summary>
    ''' Fills the combo box inside UC_PersID from personnel data for the active client. The
    ''' connection is disposed as soon as the fill returns.
    ''' </summary>
    Sub SetComboboxen()
        Using connection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Call SetValues.SetComboSource_Personaldaten(CType(UC_PersID.Content.children(0), ComboBox),
                                       "NameVorname|Text", "NameVorname", "PersNr",
                                       lngActClientID, connection, "Personal", Date.MinValue, Date.MinValue)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the UserIDs that LoadElements marks as online. A user counts when tblLogUser has a
    ''' row whose [User] matches their NTUser, eingelogged is not null and AuftragsUser is 0 or
    ''' null, and they have access to the active client. The RIGHT JOIN keeps users with no log row,
    ''' but the WHERE on eingelogged drops them again. Grouping by UserID and ClientID gives one
    ''' entry per user even when several log rows match: a user with two open log rows yields a
    ''' single ID.
    ''' </summary>
    Private Function FillListOnlineUsers() As List(Of Long)
        Dim LNGList As New List(Of Long)
        Dim strSQL As String = "SELECT tblUser.UserID
        FROM (tblLogUser RIGHT JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser) INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (((tblLogUser.AuftragsUser)=0 Or (tblLogUser.AuftragsUser) Is Null) AND (Not (tblLogUser.eingelogged) Is Null))
        GROUP BY tblUser.UserID, tblUserClientAccess.ClientID
        HAVING (((tblUserClientAccess.ClientID)=" & lngActClientID & "))"

        Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, cn)
                Using dr As SqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' The column value is converted to Long on adding.
                        LNGList.Add(dr.Item("UserID"))
                    End While
                End Using
            End Using
        End Using

        Return LNGList
    End Function
    ''' <summary>
    ''' Counts the children of the given panel whose UC_IsChecked is True, returning 0 for an empty
    ''' panel. Access to Children is late-bound, and each child must be a UC_ElementAssigned or the
    ''' cast throws.
    ''' </summary>
    Private Function GetCheckedUCs(SP As Object) As Long
        Dim lngCount As Long

        For i As Object = 0 To SP.Children.Count - 1
            If CType(SP.Children(i), UC_ElementAssigned).UC_IsChecked = True Then
                lngCount += 1
            End If
        Next

        Return lngCount
    End Function

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Call SaveData()
    End Sub
    ''' <summary>
    ''' Puts the form into new-user mode. It collapses the permissions expander, rebuilds the
    ''' permission list with every entry unchecked, clears all inputs and resets the picture.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1

        ExpBerechtigungen.IsExpanded = False

        Call LoadBerechtigungen()

        ' An empty UC_ID is what MI_ChangePic_Click and MI_DeletePic_Click test to refuse picture
        ' changes before the user is saved.
        UC_ID.Content.children(0).text = ""
        UC_NTUser.Content.children(0).text = ""
        UC_Vorname.Content.children(0).text = ""
        UC_Nachname.Content.children(0).text = ""
        UC_Phone.Content.children(0).text = ""
        UC_Mail.Content.children(0).text = ""
        UC_Timeout.Content.children(0).value = 0
        UC_PersID.Content.children(0).selectedindex = -1

        Call SetImage(brdUserImage, TableID.tblUser, 0, strActUsername, Nothing)
    End Sub
    ''' <summary>
    ''' Only returns to the list. ByteStatus and the form contents stay as they are, and nothing is
    ''' written.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs) 'ABBRECHEN
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Debounces the search. Each keystroke stops the previous timer and starts a new one. An empty
    ''' box uses a zero interval, so all entries come back at once; otherwise the search runs one
    ''' second after the last keystroke. Typing three letters in quick succession gives a single
    ''' search, one second after the third.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()


        ' The handler is attached after Start, but both run on the dispatcher thread, so no tick
        ' can be missed in between.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stops the timer so the search runs once per debounce rather than every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on each element's title, subtitle and badge text. Because
    ''' the badge holds "Online" or "Offline", typing "online" keeps only users shown as online.
    ''' InStr with an empty search string returns 1, so an empty box shows every entry.
    ''' </summary>
    Private Sub Search()
        If IsNothing(TxtSearch) Then Exit Sub

        For Each Item As UC_ElementAssigned In SP_Elements.Children
            If InStr(Item.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(Item.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(Item.UC_SubBorderRightText.ToLower, TxtSearch.Text.ToLower) > 0 Then
                Item.Visibility = Windows.Visibility.Visible
            Else
                Item.Visibility = Windows.Visibility.Collapsed
            End If
        Next
    End Sub

#End Region

#Region "Data stuff"

    ''' <summary>
    ''' Rebuilds the user list. Online IDs are fetched first, because every row needs them for its
    ''' brushes and badge. Then the non-deleted users of the active client are read in NTUser order,
    ''' and one UC_ElementAssigned with its drop-down menu is added per row. Callers do not await
    ''' this Async Sub; the code after each Await resumes on the UI thread.
    ''' </summary>
    Private Async Sub LoadElements()
        Dim itmX As UC_ElementAssigned
        Dim ReplaceTemplate As ControlTemplate = FindResource("Template_DDBMenuItem")
        Dim strSQL As String

        SP_Elements.Children.Clear()
        Dim ListOnlineUsers As List(Of Long) = FillListOnlineUsers()

        ' The HAVING clause acts as the filter on isDeleted and ClientID. The GROUP BY keeps each
        ' user to one row per client access.
        strSQL = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID
        HAVING (((tblUser.isDeleted)=@IsDeleted) AND ((tblUserClientAccess.ClientID)=@ClientID)) order by NTUser"

        Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, cn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@IsDeleted", 0)

                Using dr As SqlDataReader = Await cmd.ExecuteReaderAsync

                    While Await dr.ReadAsync
                        ' A null creation date is shown as "?".
                        Dim strText As String = "Mitglied seit: " & cyneren.base.Nz(dr.Item("datCreate"), "?")

                        ' First and last name are joined with a space. When both are empty the
                        ' result is the single space, which is cleared. Otherwise it is appended
                        ' to NTUser in parentheses: first name "A" with no last name gives "A "
                        ' and shows as " (A )".
                        Dim strSubTitle As String = cyneren.base.Nz(dr.Item("ChristianName"), "") & " " & cyneren.base.Nz(dr.Item("LastName"), "")

                        If Len(strSubTitle) <= 1 Then
                            strSubTitle = ""
                        Else
                            strSubTitle = " (" & strSubTitle & ")"
                        End If

                        If boolAdminMode Then
                            strText = strText & vbNewLine & "UserID: " & dr.Item("UserID")
                        End If

                        ' One-element list holding the UserID. It is the Tag of the element and of
                        ' most menu items, so their handlers read the ID as sender.tag(0).
                        Dim LNGList As New List(Of String)
                        LNGList.Add(dr.Item("UserID"))

                        Dim imgSource As String = GetUserImage(TableID.tblUser, dr.Item("UserID"), False, False, False)

                        ' One membership test decides the back colour, badge colour and badge
                        ' text, so all three always agree.
                        Dim SCB As SolidColorBrush = If(ListOnlineUsers.Contains(dr.Item("UserID")), SCB_Online_Backcolor, SCB_Offline_Backcolor)
                        Dim SCB_Forecolor As SolidColorBrush = If(ListOnlineUsers.Contains(dr.Item("UserID")), SCB_Online_Foreground, SCB_Offline_Foreground)

                        Dim OnlineStatus As String = If(ListOnlineUsers.Contains(dr.Item("UserID")), "Online", "Offline")

                        'Create usercontrol
                        itmX = New UC_ElementAssigned With {.UC_Title = dr.Item("NTUser") & strSubTitle,
                            .UC_SubTitle = strText,
                        .Margin = New Thickness(5, 2.5, 5, 2.5),
                        .UC_IsEditDDBVisibility = System.Windows.Visibility.Visible,
                        .UC_ShowMouseOverEffect = True,
                        .UC_ElementBackground = SCB,
                        .UC_SubBorderRightForeground = SCB_Forecolor,
                        .UC_IsBorderVisibility = Visibility.Collapsed,
                        .UC_IsImageVisibility = Windows.Visibility.Visible,
                        .UC_ImageSource = imgSource,
                        .Tag = LNGList,
                        .UC_SubBorderRightVisible = Visibility.Visible,
                        .UC_SubBorderRightText = OnlineStatus,
                        .UC_SubBorderRightBackcolor = SCB}

                        'Create ContextMenu
                        With itmX.ObjDDB
                            .Items.Clear()
                            Dim CBI As New MenuItem With {.Header = "Bearbeiten", .Template = ReplaceTemplate, .Tag = LNGList}
                            .Items.Add(CBI)
                            AddHandler CBI.Click, AddressOf MI_Edit_Click

                            ' Clicking the element itself also opens the editor. MI_Edit_Click
                            ' then gets the element as sender, whose Tag is the same ID list.
                            AddHandler itmX.MouseUp, AddressOf MI_Edit_Click

                            Dim CBI_RT As New MenuItem With {.Header = "Rechte übertragen", .Template = ReplaceTemplate, .Tag = LNGList}
                            .Items.Add(CBI_RT)
                            AddHandler CBI_RT.Click, AddressOf MI_RechteUebertragen_Click

                            ' Tagged with the NTUser string rather than the ID list, because
                            ' ResetPW reads its tag as the user name.
                            Dim CBI_PW As New MenuItem With {.Header = "Passwort zurücksetzen", .Template = ReplaceTemplate, .Tag = dr.Item("NTUser")}
                            .Items.Add(CBI_PW)
                            AddHandler CBI_PW.Click, AddressOf ResetPW

                            ' This entry exists only in admin mode.
                            If boolAdminMode Then
                                Dim CBI_LogOFF As New MenuItem With {.Header = "Abmelden", .Template = ReplaceTemplate, .Tag = LNGList}
                                .Items.Add(CBI_LogOFF)
                            End If

                            Dim CBI_X As New MenuItem With {.Header = "Deaktivieren", .Template = ReplaceTemplate, .Tag = LNGList}
                            .Items.Add(CBI_X)
                            AddHandler CBI_X.Click, AddressOf MI_Deactivate_Click
                        End With

                        'Add Element
                        SP_Elements.Children.Add(itmX)

                        ' Lets pending window messages be processed between rows, so the list
                        ' repaints while it is being filled.
                        System.Windows.Forms.Application.DoEvents()
                    End While

                End Using

            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' Counts every element, including those a search has collapsed.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    ''' <summary>
    ''' Re-counts the checked permission entries on each checkbox click and writes the total into
    ''' the expander header.
    ''' </summary>
    Private Async Sub CBBerechtigungenClick(sender As Object, e As RoutedEventArgs)
        ExpBerechtigungen.Header = "Berechtigungen (" & GetCheckedUCs(SP_Berechtigungen) & ")"
    End Sub

    ''' <summary>
    ''' Builds the permission checklist from tblDBObject in the local SQLite database. Only rows
    ''' with an ObjectType are used, sorted by that type in descending order, and each becomes an
    ''' unchecked checkbox element.
    ''' </summary>
    Private Async Sub LoadBerechtigungen(Optional UserGroupID As Long = 0)
        SP_Berechtigungen.Children.Clear()

        Dim itmX As UC_ElementAssigned
        Dim lngAccessCount As Long
        Dim strSQL = "SELECT tblDBObject.DBObjectID, tblDBObject.ObjectType, tblDBObject.ObjectCodeDescription, tblDBObject.ObjectMenuDescription, tblDBObject.ObjectTitle
        FROM tblDBObject
        WHERE (((tblDBObject.ObjectType) Is Not Null))
        ORDER BY tblDBObject.ObjectType DESC"

        Using cn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmd As New SQLiteCommand(strSQL, cn)
                Using dr As SQLiteDataReader = Await cmd.ExecuteReaderAsync

                    While Await dr.ReadAsync
                        Dim strSubTitle As String = Nz(dr.Item("ObjectType"), "")
                        ' Types of zero or one character are shown as "?".
                        If Len(strSubTitle) <= 1 Then strSubTitle = "?"

                        'Create usercontrol
                        itmX = New UC_ElementAssigned With {.UC_Title = dr.Item("ObjectTitle") & " (" & strSubTitle & ")",
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_ShowMouseOverEffect = True,
                            .UC_IsCheckBoxVisibility = Visibility.Visible,
                            .UC_IsChecked = False,
                            .UC_IsBorderVisibility = Visibility.Collapsed}

                        ' Reaches into the element's visual tree: the second child of the first
                        ' panel inside its content must be the CheckBox. A different layout in
                        ' UC_ElementAssigned breaks this cast.
                        AddHandler CType(itmX.Content.child.children(0).children(1), CheckBox).Click, AddressOf CBBerechtigungenClick

                        ' lngAccessCount is never raised, so the header reads "(0)" while loading,
                        ' which matches every entry starting unchecked.
                        ExpBerechtigungen.Header = "Berechtigungen (" & lngAccessCount & ")"

                        SP_Berechtigungen.Children.Add(itmX)

                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Validates the form, then inserts or updates according to ByteStatus. Afterwards it reloads
    ''' the list and returns to tab 0.
    ''' </summary>
    Private Async Sub SaveData()
        If Len(UC_NTUser.Content.children(0).Text) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' A timeout of 0 passes, and so does 120 or more; 60 is rejected.
        If UC_Timeout.Content.children(0).value <> 0 AndAlso (UC_Timeout.Content.children(0).value < 120) Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Der Timeout muss mindestens 120 Sekunden betragen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Select Case ByteStatus
            Case 1 'Neu
                Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The duplicate check covers only users whose LastClientID is the active
                    ' client. On a hit the method exits before anything is inserted.
                    Dim strSQL As String = "SELECT NTUser FROM tbluser
                    WHERE NTUser=@NTUser AND LastClientID=" & lngActClientID & ""

                    Using cmd As New SqlCommand(strSQL, cn)
                        cmd.Parameters.AddWithValue("@NTUser", UC_NTUser.Content.children(0).Text)
                        Using dr As SqlDataReader = cmd.ExecuteReader
                            If dr.HasRows Then
                                Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Dieser Benutzername wurde bereits vergeben.", "Ok", "", "", "", 0)
                                Exit Sub
                            End If
                        End Using
                    End Using

                    'Create new User
                    Dim dicUserFields As New Dictionary(Of String, String) From {
                        {"datCreate", "'" & FormatDateToSQLDateTime(Now) & "'"},
                        {"LastYear", lngActYear},
                        {"IsDeleted", 0},
                        {"Telefon", "'" & Replace(UC_Phone.Content.children(0).text, "'", "''") & "'"},
                        {"HideStartup", 0},
                        {"NTUser", "'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "'"},
                        {"Mail", "'" & Replace(UC_Mail.Content.children(0).text, "'", "''") & "'"},
                        {"LastName", "'" & Replace(UC_Nachname.Content.children(0).text, "'", "''") & "'"},
                        {"ChristianName", "'" & Replace(UC_Vorname.Content.children(0).text, "'", "''") & "'"},
                        {"Timeout", Replace(Nz(UC_Timeout.Content.children(0).value, 0), ",", ".")},
                        {"LastClientID", lngActClientID}
                    }
                    ' The dictionary values are SQL literal text. Strings are quoted with embedded
                    ' quotes doubled (a'b becomes 'a''b'), and numbers are inserted raw. The
                    ' timeout has commas turned into dots so that a decimal-comma culture still
                    ' gives a valid numeric literal.
                    Call SQL.InsertInto("tblUser", dicUserFields, cn)

                    ' The list (LoadElements) and the login (clsCheck.CheckUsername) find a user through its client.
                    Using cmd As New SqlCommand("INSERT INTO tblUserClientAccess (UserID, ClientID) SELECT UserID, LastClientID FROM tblUser WHERE NTUser=@NTUser AND LastClientID=@ClientID", cn)
                        cmd.Parameters.AddWithValue("@NTUser", UC_NTUser.Content.children(0).Text)
                        cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                        ' Finds the new row by NTUser and LastClientID. The earlier duplicate
                        ' check ensures only this one row matches, so exactly one access row is
                        ' created.
                        cmd.ExecuteNonQuery()
                    End Using

                    ' Calls PW_set with the login name as both @strNTUser and @strPassword, using
                    ' N'' Unicode literals with quotes doubled. ResetPW makes the same call.
                    strSQL = "EXEC PW_set @strNTUser = N'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "',"

                    strSQL = strSQL & "@strPassword = N'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "'"

                    Call SQL.ExecuteSQLString(strSQL, cn, 0, Nothing)
                End Using


            Case 2 'Bearbeiten
                ' Edit mode rewrites only contact, name, login and timeout columns. Creation date,
                ' year, client and the deleted flag keep their stored values.
                Dim MyDic As New Dictionary(Of String, String) From {
                    {"Telefon", "'" & Replace(UC_Phone.Content.children(0).text, "'", "''") & "'"},
                    {"NTUser", "'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "'"},
                    {"Mail", "'" & Replace(UC_Mail.Content.children(0).text, "'", "''") & "'"},
                    {"LastName", "'" & Replace(UC_Nachname.Content.children(0).text, "'", "''") & "'"},
                    {"ChristianName", "'" & Replace(UC_Vorname.Content.children(0).text, "'", "''") & "'"},
                    {"Timeout", Replace(UC_Timeout.Content.children(0).value, ",", ".")}
                }
                Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The row is identified by the UserID that MI_Edit_Click put into UC_ID.
                    Call SQL.UpdateTable("tblUser", "UserID", UC_ID.Content.children(0).text, "", MyDic, cn)
                End Using
        End Select

        ' LoadElements is not awaited, so the switch to the list happens while it is still
        ' filling.
        LoadElements()
        MATC.SelectedIndex = 0
    End Sub
#End Region


#Region "DDB"
    ''' <summary>
    ''' Asks for confirmation, then calls PW_set for the NTUser held in the menu item's Tag, passing
    ''' that name as the password.
    ''' </summary>
    Private Async Sub ResetPW(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Passwort zurücksetzen", "Möchten Sie das Passwort für diesen Benutzer wirklich zurücksetzen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

        Dim UserName As String = sender.tag
        'Reset Password

        Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            strSQL = "EXEC PW_set @strNTUser = N'" & Replace(UserName, "'", "''") & "',"
            strSQL = strSQL & "@strPassword = N'" & Replace(UserName, "'", "''") & "'"
            SQL.ExecuteSQLString(strSQL, cn, 0, Nothing)
        End Using

        Await ShowMessageBox(CurrentWindow, "Passwort zurückgesetzt", "Das Passwort für diesen Benutzer wurde zurückgesetzt.", "Ok", "", "", "", 0)
    End Sub
    ''' <summary>
    ''' Sets IsDeleted to 1 after confirmation. LoadElements only reads rows with IsDeleted 0, so
    ''' the user leaves the list on reload. boolRefreshUsersDeleted on this page's DicSubPages entry
    ''' is raised for code that reads that flag.
    ''' </summary>
    Private Async Sub MI_Deactivate_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Benutzer deaktivieren", "Möchten Sie diesen Benutzer wirklich deaktivieren?", "Ja", "Nein", "", "", 0) = True Then
            Dim MyDic As New Dictionary(Of String, String) From {
                {"IsDeleted", 1}
            }
            Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Call SQL.UpdateTable("tblUser", "UserID", sender.tag(0), "", MyDic, cn)
            End Using

            LoadElements()

            DicSubPages(SubPages.SubP_Benutzerverwaltung_Benutzer).boolRefreshUsersDeleted = True
        End If
    End Sub
    ''' <summary>
    ''' After confirmation, deletes the tblUser row whose UserID is the first entry of the sender's
    ''' Tag, then reloads the list. Rows in tblUserClientAccess are not touched by this statement.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Benutzer löschen", "Möchten Sie diesen Benutzer wirklich löschen?", "Ja", "Nein", "", "", 0) = True Then
            Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblUser WHERE UserID=" & sender.tag(0) & "", cn, 0, Nothing)
            End Using

            LoadElements()
        End If
    End Sub
    ''' <summary>
    ''' Hands the UserID over through the shared strActOpenArgs before switching to the
    ''' rights-transfer page, so it must be set before the switch.
    ''' </summary>
    Private Async Sub MI_RechteUebertragen_Click(sender As Object, e As RoutedEventArgs)
        strActOpenArgs = sender.tag(0)
        SwitchLockScreen(strActModul,
                         "/ValtaRel;component/Module/Benutzerverwaltung/SubPage_Benutzerverwaltung_RechteUebertragen.xaml", True)
    End Sub
    ''' <summary>
    ''' Called from the menu entry and from a click on the element; both carry the ID list as Tag.
    ''' Sets edit mode, shows the form, resets the permission list and loads the stored row into the
    ''' inputs.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        SetImage(brdUserImage, TableID.tblUser, sender.tag(0), strActUsername, Nothing)

        ByteStatus = 2
        MATC.SelectedIndex = 1

        ExpBerechtigungen.IsExpanded = False
        Call LoadBerechtigungen()

        Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "select * from tblUser where UserID=" & sender.tag(0) & ""
            Using cmd As New SqlCommand(strSQL, cn)
                Using dr As SqlDataReader = cmd.ExecuteReader

                    While dr.Read
                        UC_ID.Content.children(0).text = dr.Item("UserID")
                        UC_NTUser.Content.children(0).text = dr.Item("NTUser")
                        ' Null columns become Nothing, which a TextBox shows as empty.
                        UC_Vorname.Content.children(0).text = Nz(dr.Item("ChristianName"), Nothing)
                        UC_Nachname.Content.children(0).text = Nz(dr.Item("LastName"), Nothing)
                        UC_Phone.Content.children(0).text = Nz(dr.Item("Telefon"), Nothing)
                        UC_Mail.Content.children(0).text = Nz(dr.Item("Mail"), Nothing)
                        UC_Timeout.Content.children(0).value = Nz(dr.Item("Timeout"), 0)
                        ' The personnel link is not read from the row; the selection is just
                        ' cleared.
                        UC_PersID.Content.children(0).selectedindex = -1

                    End While

                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Needs a saved user, so UC_ID must not be empty. After the new picture is stored, the form
    ''' picture is refreshed, and so is the main window's when the edited user is the one logged in.
    ''' The list is then reloaded to show the new picture.
    ''' </summary>
    Private Async Sub MI_ChangePic_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_ID.Content.children(0).text) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Sie müssen den Benutzer erst abspeichern.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        SearchAndSetImage(TableID.tblUser, UC_ID.Content.children(0).text,
                      sender)

        SetImage(brdUserImage, TableID.tblUser, UC_ID.Content.children(0).text, strActUsername, Nothing)

        ' Long compared with the UserID text; Visual Basic converts the text for the comparison.
        If lngActUserID = UC_ID.Content.children(0).text Then
            Call SetImage(MainWindow_Global.brdUserImage, TableID.tblUser,
                          UC_ID.Content.children(0).text,
                          strActUsername, MainWindow_Global.TeBloUser)
        End If

        LoadElements()
    End Sub
    ''' <summary>
    ''' Same flow as changing the picture, plus a confirmation. DeleteImage runs before the form,
    ''' the main window (for the own account) and the list are refreshed.
    ''' </summary>
    Private Async Sub MI_DeletePic_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_ID.Content.children(0).text) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Sie müssen den Benutzer erst abspeichern.", "Ok", "", "", "", 0)
            Exit Sub
        End If
        If Await ShowMessageBox(CurrentWindow, "Bild entfernen", "Möchten Sie das Bild wirklich entfernen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

        DeleteImage(TableID.tblUser, UC_ID.Content.children(0).text)

        Call SetImage(brdUserImage, TableID.tblUser, UC_ID.Content.children(0).text, strActUsername, Nothing)

        If lngActUserID = UC_ID.Content.children(0).text Then
            Call SetImage(MainWindow_Global.brdUserImage, TableID.tblUser, lngActUserID,
                          strActUsername, MainWindow_Global.TeBloUser)
        End If

        LoadElements()
    End Sub
#End Region

End Class
