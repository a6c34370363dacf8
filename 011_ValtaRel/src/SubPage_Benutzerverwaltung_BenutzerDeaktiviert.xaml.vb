Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports cyneren.base.Functions

Public Class SubPage_Benutzerverwaltung_BenutzerDeaktiviert

    ''' <summary>
    ''' SaveData branches on this value: 1 inserts a new tblUser row and 2 updates the row whose ID
    ''' is shown in UC_ID. In this class only MI_Edit_Click assigns it (to 2). With the initial 0,
    ''' SaveData writes nothing but still reloads the list and returns to the first tab.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box. TxtSearch_TextChanged replaces it on every keystroke, so
    ''' only the timer from the last change reaches SearchFields.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer

#Region "Window Handler"
    ''' <summary>
    ''' Shows the list tab first, hooks the search box, then fills the list of deactivated users for
    ''' the current client.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    ''' <summary>
    ''' The list is reloaded only when the page becomes visible and another part of the program has
    ''' set boolRefreshUsersDeleted on DicSubPages(129). The flag is reset before loading, so each
    ''' request causes one reload.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            If DicSubPages(129).boolRefreshUsersDeleted Then
                DicSubPages(129).boolRefreshUsersDeleted = False
                LoadElements()
            End If
        End If
    End Sub


    Private Sub SetHandler()
        ' Assumes the search TextBox is the first child of UC_Search's content. The CType throws
        ' if that child is anything else.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

#Region "Suche (flexible Spalten)"

    ''' <summary>
    ''' Each change stops the pending timer and starts a fresh one. For example, typing "a" then "b"
    ''' within a second stops the "a" timer before it ticks, so only one filter pass runs, for "ab".
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Appending "" turns a Nothing Text into an empty string. Clearing the box uses a zero
        ' interval, so every entry is shown again without the one-second wait.
        If Len(TxtSearch.Text & "") = 0 Then
            'Bei maximaler Suche mit relativ großer Datenmenge ist die Suchzeit länger, Timer weiter raufsetzen
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {
                .Tag = sender,
                .Interval = TimeSpan.FromSeconds(0)
                }
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {
                    .Tag = sender,
                    .Interval = TimeSpan.FromSeconds(1)
                }
        End If

        ' The Tick handler is attached after Start. Tick is raised on the dispatcher thread, so it
        ' cannot run before this handler returns.
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stopping here makes the timer fire once. Without it, Search would rerun every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    ''' <summary>
    ''' Matching is case-insensitive on title or subtitle, and InStr returns 0 only when the text is
    ''' not found. An empty search string returns 1 and shows every entry. Example: searching "MÜL"
    ''' becomes "mül" and matches the title "mmueller (Max Müller)".
    ''' </summary>
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each ua As UC_ElementAssigned In SP_Elements.Children
                If InStr(ua.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 _
                    Or InStr(ua.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    ua.Visibility = Visibility.Visible
                Else
                    ua.Visibility = Visibility.Collapsed
                End If
            Next
        End If

    End Sub

#End Region

#End Region

#Region "Window Design Handler"
    ''' <summary>
    ''' After confirmation, sets IsDeleted to 0 for the UserID carried as the first item of the menu
    ''' item's Tag list. The reload then drops that user from this list, because it shows only
    ''' IsDeleted = 1. Setting boolRefreshUsers lets the page behind DicSubPages(129) pick up the
    ''' change.
    ''' </summary>
    Private Async Sub MI_Activate_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Benutzer aktivieren", "Möchten Sie diesen Benutzer wirklich wieder aktivieren?", "Ja", "Nein", "", "", 0) Then

            Dim dicValues As New Dictionary(Of String, String) From {
               {"IsDeleted", 0}
            }

            Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.UpdateTable("tblUser", "UserID", sender.tag(0), "", dicValues, sqlConn)
            End Using

            LoadElements()
            DicSubPages(129).boolRefreshUsers = True

        End If
    End Sub

    ''' <summary>
    ''' Removes the tblUser row outright instead of flagging it. This menu item is added only in
    ''' admin mode. CLng throws on a non-numeric tag before any statement is sent.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Benutzer löschen", "Möchten Sie diesen Benutzer wirklich löschen?", "Ja", "Nein", "", "", 0) Then

            Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblUser WHERE UserID=" & CLng(sender.tag(0)) & "", sqlConn, 0, Nothing)
            End Using

            LoadElements()

        End If
    End Sub


    ''' <summary>
    ''' Switches to the detail tab in update mode and fills the form from the selected row. The
    ''' password box is always cleared, and Timeout falls back to 0.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        SetImage(brdUserImage, 26, sender.tag(0), strActUsername, Nothing)

        ByteStatus = 2
        MATC.SelectedIndex = 1

        Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim strSQL As String = "select * from tblUser where UserID=@UserID"
            Using sqlCmd As New SqlCommand(strSQL, sqlConn)
                sqlCmd.Parameters.AddWithValue("@UserID", sender.tag(0))
                Using dr As SqlDataReader = sqlCmd.ExecuteReader
                    ' If the query returned several rows, the fields would hold the values of the
                    ' last one.
                    While dr.Read
                        UC_ID.Content.children(0).text = dr("UserID")
                        UC_NTUser.Content.children(0).text = dr("NTUser")
                        UC_Vorname.Content.children(0).text = Nz(dr("ChristianName"), Nothing)
                        UC_Nachname.Content.children(0).text = Nz(dr("LastName"), Nothing)
                        UC_Password.Content.children(0).text = ""
                        UC_Phone.Content.children(0).text = Nz(dr("Telefon"), Nothing)
                        UC_Mail.Content.children(0).text = Nz(dr("Mail"), Nothing)
                        UC_Timeout.Content.children(0).value = Nz(dr("Timeout"), 0)
                    End While
                End Using
            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Changing the picture needs a saved user, that is, a non-empty UC_ID. The detail image is
    ''' refreshed, and the main window's image is also refreshed when the edited user is the
    ''' logged-in user. The list is reloaded so its thumbnails show the new picture.
    ''' </summary>
    Private Async Sub MI_ChangePic_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_ID.Content.children(0).text) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Sie müssen den Benutzer erst abspeichern", "Ok", "", "", "", 0)
        Else
            SearchAndSetImage(26, UC_ID.Content.children(0).text, sender)
            SetImage(brdUserImage, 26, UC_ID.Content.children(0).text, strActUsername, Nothing)

            ' Compares the numeric ID with the text of UC_ID through Visual Basic's implicit
            ' conversion.
            If lngActUserID = UC_ID.Content.children(0).text Then
                SetImage(MainWindow_Global.brdUserImage, 26, UC_ID.Content.children(0).text, strActUsername, MainWindow_Global.TeBloUser)
            End If

            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same saved-user check as MI_ChangePic_Click, then asks for confirmation before
    ''' deleting the image. Both image views are updated as there, and the list is reloaded.
    ''' </summary>
    Private Async Sub MI_DeletePic_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_ID.Content.children(0).text) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Sie müssen den Benutzer erst abspeichern", "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(CurrentWindow, "Bild entfernen", "Möchten Sie das Bild wirklich entfernen?", "Ja", "Nein", "", "", 0) Then
                DeleteImage(26, UC_ID.Content.children(0).text)
                SetImage(brdUserImage, 26, UC_ID.Content.children(0).text, strActUsername, Nothing)

                If lngActUserID = UC_ID.Content.children(0).text Then
                    SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)
                End If

                LoadElements()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list on each call: one entry per user with isDeleted = 1 who has an
    ''' access row for the current client. The no-data placeholder and the count are updated only
    ''' after the reader is finished.
    ''' </summary>
    Private Async Sub LoadElements()

        SP_Elements.Children.Clear()
        ' The GROUP BY collapses duplicate tblUserClientAccess rows into one entry per user.
        ' isDeleted and ClientID are grouped columns, which lets the HAVING clause filter on them.
        Dim strSQL As String = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID
        HAVING (((tblUser.isDeleted)=@IsDeleted) AND ((tblUserClientAccess.ClientID)=@ClientID))"

        Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlCmd As New SqlCommand(strSQL, sqlConn)
                sqlCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                sqlCmd.Parameters.AddWithValue("@IsDeleted", 1)
                Using dr As SqlDataReader = Await sqlCmd.ExecuteReaderAsync
                    While Await dr.ReadAsync
                        Dim strCreate As String = Nz(dr("datCreate"), "?")

                        ' If both name parts are empty, the result is " " with length 1, and no
                        ' bracket is shown. "Max" with "Müller" becomes " (Max Müller)", and "Max"
                        ' alone becomes " (Max )".
                        Dim strFullname As String = Nz(dr("ChristianName"), "") & " " & Nz(dr("LastName"), "")
                        If Len(strFullname) <= 1 Then
                            strFullname = ""
                        Else
                            strFullname = " (" & strFullname & ")"
                        End If

                        Dim strImage As String = GetUserImage(26, dr("UserID"), False, False, False)

                        Dim ua As New UC_ElementAssigned With {
                            .UC_Title = dr("NTUser") & strFullname,
                            .UC_SubTitle = strCreate,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_ShowMouseOverEffect = True,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .UC_ImageSource = strImage,
                            .UC_TitleForeground = Default_Red,
                            .UC_SubTitleForeground = Default_Red,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_MouseOverColor = FindResource("Color_Default_Red_Light1")
                        }

                        With ua
                            'DDB Values
                            .ObjDDB.Items.Clear()

                            ' Both menu items share this one list. The click handlers read the
                            ' UserID from sender.tag(0).
                            Dim lstParams As New List(Of String) From {
                                dr("UserID")
                            }

                            'reaktivate
                            .ObjDDB.Items.Add(New MenuItem With {
                                .Header = "Aktivieren",
                                .Template = FindResource("Template_DDBMenuItem"),
                                .Tag = lstParams
                            })

                            ' The handler is attached to the last item in the list, which is the
                            ' one just added.
                            AddHandler CType(.ObjDDB.Items(.ObjDDB.Items.Count - 1), MenuItem).Click, AddressOf MI_Activate_Click

                            'delete
                            If boolAdminMode = True Then
                                ' The permanent-delete entry exists only when boolAdminMode is
                                ' True.
                                .ObjDDB.Items.Add(New MenuItem With {
                                        .Header = "Endgültig löschen",
                                        .Template = FindResource("Template_DDBMenuItem"),
                                        .Tag = lstParams
                                    })

                                AddHandler CType(.ObjDDB.Items(.ObjDDB.Items.Count - 1), MenuItem).Click, AddressOf MI_Delete_Click
                            End If

                        End With

                        SP_Elements.Children.Add(ua)
                    End While
                End Using
            End Using
        End Using

        ' The placeholder and the count reflect every entry added, whatever the current search
        ' filter.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

#End Region

#Region "Data Handler"
    ''' <summary>
    ''' NTUser is the only required field. An empty value stops the save before any connection is
    ''' opened.
    ''' </summary>
    Private Async Sub SaveData()
        If Len(UC_NTUser.Content.children(0).Text & "") = 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Select Case ByteStatus
            Case 1
                'Insert Into Table
                Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' A new user is rejected when the same NTUser already exists with this
                    ' LastClientID. Exit Sub then leaves without reloading the list or changing
                    ' the tab.
                    Dim strSQL As String = "SELECT NTUser FROM tbluser
                    WHERE NTUser=@NTUser AND LastClientID=@ClientID"
                    Using sqlCmd As New SqlCommand(strSQL, sqlConn)
                        sqlCmd.Parameters.AddWithValue("@NTUser", UC_NTUser.Content.children(0).Text)
                        sqlCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        Using dr As SqlDataReader = sqlCmd.ExecuteReader
                            If dr.HasRows Then
                                Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Dieser Benutzername wurde bereits vergeben.", "Ok", "", "", "", 0)
                                Exit Sub
                            End If
                        End Using
                    End Using

                    ' Text values are wrapped in single quotes with embedded quotes doubled, while
                    ' numeric values are passed as they are. Timeout has its comma replaced by a
                    ' dot, so "1,5" is sent as 1.5.
                    Dim dicValues As New Dictionary(Of String, String) From {
                        {"datCreate", "'" & FormatDateToSQLDateTime(Now()) & "'"},
                        {"LastYear", lngActYear},
                        {"IsDeleted", 0},
                        {"Telefon", "'" & Replace(UC_Phone.Content.children(0).text, "'", "''") & "'"},
                        {"HideStartup", 0},
                        {"NTUser", "'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "'"},
                        {"Mail", "'" & Replace(UC_Mail.Content.children(0).text, "'", "''") & "'"},
                        {"LastName", "'" & Replace(UC_Nachname.Content.children(0).text, "'", "''") & "'"},
                        {"ChristianName", "'" & Replace(UC_Vorname.Content.children(0).text, "'", "''") & "'"},
                        {"Timeout", Replace(UC_Timeout.Content.children(0).value, ",", ".")},
                        {"LastClientID", lngActClientID}
                    }

                    SQL.InsertInto("tblUser", dicValues, sqlConn)
                End Using

            ' Updates only the contact fields, NTUser and Timeout. IsDeleted, datCreate and
            ' LastClientID keep their stored values.
            Case 2
                'Update Table
                Dim dicValues As New Dictionary(Of String, String) From {
                    {"Telefon", "'" & Replace(UC_Phone.Content.children(0).text, "'", "''") & "'"},
                    {"NTUser", "'" & Replace(UC_NTUser.Content.children(0).text, "'", "''") & "'"},
                    {"Mail", "'" & Replace(UC_Mail.Content.children(0).text, "'", "''") & "'"},
                    {"LastName", "'" & Replace(UC_Nachname.Content.children(0).text, "'", "''") & "'"},
                    {"ChristianName", "'" & Replace(UC_Vorname.Content.children(0).text, "'", "''") & "'"},
                    {"Timeout", Replace(UC_Timeout.Content.children(0).value, ",", ".")}
                }

                Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    SQL.UpdateTable("tblUser", "UserID", UC_ID.Content.children(0).text, "", dicValues, sqlConn)
                End Using

        End Select

        ' This also runs when ByteStatus is 0 and nothing was written: the list is reloaded and
        ' the first tab is shown again.
        LoadElements()
        MATC.SelectedIndex = 0

    End Sub
#End Region

End Class
