''' <summary>
''' Shows the users that have a row in tblLogUser for the current client as cards in SP_Elements,
''' and filters those cards live from a search box. LoadElements rebuilds the whole list, and a
''' delete action can start it again while a build is still running. lngLoadGeneration lets an older
''' build stop once a newer one has started. Typing restarts a DispatcherTimer, so filtering runs
''' only after a pause in input. In admin mode each card gets a menu item that deletes that user's
''' log rows, reloads the list and reapplies the filter.
''' </summary>
Public Class Page_LoggedUser
#Region "Auto-Updater"
	''' <summary>
	''' Resolved in SetHandler; stays Nothing until then, which Search checks before filtering.
	''' </summary>
	Dim TxtSearch As TextBox
	''' <summary>
	''' Replaced by a new timer on every keystroke, so it always holds the most recent pending
	''' search.
	''' </summary>
	Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
	''' <summary>
	''' Incremented at the start of each LoadElements run; a running load compares its own copy
	''' against it to find out whether it has been superseded.
	''' </summary>
	Dim lngLoadGeneration As Long = 0

#End Region
#Region "Konstrukte"
	Dim SCB_Offline_Backcolor As SolidColorBrush = clsThemeManager.Default_SlateGray_Light
	Dim SCB_Offline_Foreground As SolidColorBrush = clsThemeManager.Default_SlateGray
	Dim SCB_Online_Backcolor As SolidColorBrush = Me.FindResource("Default_Green_Light1")
	''' <summary>
	''' Only the online brushes are applied, to every card LoadElements creates.
	''' </summary>
	Dim SCB_Online_Foreground As SolidColorBrush = clsThemeManager.Default_Green

#End Region
#Region "Methods"
	Private Overloads Sub Page_Initialized(sender As Object, e As EventArgs)

		' The search handler is wired before the first load, so the box filters cards as soon as
		' they exist.
		SetHandler()
		LoadElements()

	End Sub
	Private Sub SetHandler()

		' Assumes the search control's content is a panel whose first child is a TextBox; any
		' other layout makes this assignment fail.
		TxtSearch = UC_Search.Content.children(0)
		AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

	End Sub
	Private Function FillListOnlineUsers() As List(Of Long)
		Dim lstOnlineUser As New List(Of Long)

		Dim strSQL As String = "SELECT tblUser.UserID
        FROM (tblLogUser RIGHT JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser) INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (((tblLogUser.AuftragsUser)=0 Or (tblLogUser.AuftragsUser) Is Null) AND (Not (tblLogUser.eingelogged) Is Null))
        GROUP BY tblUser.UserID, tblUserClientAccess.ClientID
        HAVING (((tblUserClientAccess.ClientID)=@ClientID))"

		Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
			Using comm As New SqlClient.SqlCommand(strSQL, conn)
				comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
				Using reader As SqlClient.SqlDataReader = comm.ExecuteReader
					While reader.Read
						lstOnlineUser.Add(reader("UserID"))
					End While
				End Using
			End Using
		End Using

		Return lstOnlineUser

	End Function
	Private Sub Abort(sender As Object, e As RoutedEventArgs)

		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

	End Sub
	Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

		SetMTCForecolor(sender, e)

	End Sub
	Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
		'Bei jedem SEARCHTEXT-Change soll eine Timer gestartet werden
		'Erst wenn eine bestimmte Pause zwischen dem TEXTCHANGE Event entsteht
		'Der Timer startet die Suche nach der bestimmten Zeit.
		'dadurch wird die Ansicht flüssiger und man kann besser Suchbegriffe eingeben.

		If TimerSearchFlexiFields IsNot Nothing Then
			'Kill Timer for new Search (to search after a spezific pauze)
			TimerSearchFlexiFields.Stop()
		End If

		If Len(If(TxtSearch.Text, "")) = 0 Then
			'When searchtext is empty, search immediate
			TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
		Else
			' A one-second pause is needed before filtering; every further keystroke stops this
			' timer and starts a new one.
			TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
		End If

		'Start Timer
		TimerSearchFlexiFields.Start()

		'Add Handler
		AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

	End Sub
	''' <summary>
	''' Fires once per timer, because the timer is stopped before filtering and is never restarted.
	''' </summary>
	Private Sub SearchFields(sender As Object, e As EventArgs)

		'Stop Timer
		If TimerSearchFlexiFields IsNot Nothing Then
			'Kill Timer for new Search (to search after a spezific pauze)
			TimerSearchFlexiFields.Stop()
		End If

		'And seach here
		Search()

	End Sub
	Private Sub Search()

		If Not IsNothing(TxtSearch) Then
			For Each UC As UC_ElementAssigned In SP_Elements.Children

				' Case-insensitive substring match on the title (NTUser) or the subtitle (full
				' name plus login time). "mei" therefore shows a card titled "MEIER". An empty
				' search text makes InStr return 1, so every card becomes visible.
				If (InStr(UC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0) Or (InStr(UC.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0) Then
					UC.Visibility = Visibility.Visible
				Else
					UC.Visibility = Visibility.Collapsed
				End If

			Next
		End If

	End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

		' Index 1 of the tag list is the NTUser added in LoadElements. The dialog result decides
		' whether anything is deleted.
		Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Benutzer aus Log-Tabelle entfernen", "Möchten Sie den Benutzer '" & sender.tag(1) & "' wirklich aus der Log-Tabelle entfernen?", "Ja", "Nein")

		If boolResult = True Then
            Using connClone As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' Deletes every log row for that NTUser, not just a single session row.
                Using cmdToExecute As New SqlClient.SqlCommand("DELETE FROM tblLogUser WHERE [User]=@User", connClone)
                    cmdToExecute.Parameters.Add("@User", SqlDbType.NVarChar).Value = CStr(sender.tag(1))
                    cmdToExecute.ExecuteNonQuery()
                End Using
            End Using
            ' LoadElements contains no Await, so it completes before Search runs; the current
            ' filter text is then reapplied to the rebuilt cards.
            LoadElements()
            Search()
            ShowStatusInfo("Benutzer wurde entfernt", "Green", 1)
        End If

	End Sub
	Private Async Sub LoadElements()

		' Claims a new generation number. Any older load still running inside its DoEvents loop
		' sees the mismatch and stops adding cards.
		lngLoadGeneration += 1
		Dim lngMyGeneration As Long = lngLoadGeneration
		SP_Elements.Children.Clear()

		' FullName joins first and last name with a space only when both are non-empty. "Anna" and
		' "" gives "Anna"; two empty names give NULL. Rows are limited to non-deleted users whose
		' last client is the current one.
		Dim strSQL As String = "SELECT tblUser.UserID, tblUser.NTUser, NULLIF(
        LTRIM(RTRIM(
                COALESCE(NULLIF(tblUser.ChristianName, ''), '') +
                CASE 
                    WHEN tblUser.ChristianName <> '' AND tblUser.LastName <> '' THEN ' '
                    ELSE ''
                END +
                COALESCE(NULLIF(tblUser.LastName, ''), '')
            )),
            ''
        ) AS FullName, tblLogUser.eingelogged
        FROM tblLogUser INNER JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser
        WHERE (((tblUser.isDeleted)=0) AND ((tblUser.LastClientID)=@ClientID)) ORDER BY NTUser"

		Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
			Using comm As New SqlClient.SqlCommand(strSQL, conn)
                comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using reader As SqlClient.SqlDataReader = comm.ExecuteReader
                    While reader.Read
                        Dim strUser As String = reader("NTUser")
						Dim strFullName As String = Nz(reader("FullName"))
                        Dim strEingelogged As String = "eingelogged seit: " & Nz(reader("eingelogged"))
                        Dim strSubTitle As String = ""
                        ' The subtitle is the full name and the login line on separate lines.
                        ' Without a name it is only the login line, so it never starts with an
                        ' empty line.
                        If Len(strFullName) > 0 Then
                            strSubTitle = strFullName
                        End If
                        If Len(strSubTitle) > 0 Then
                            strSubTitle &= vbNewLine & strEingelogged
                        Else
                            strSubTitle = strEingelogged
                        End If
                        ' The tag holds UserID at index 0 and NTUser at index 1; MI_Delete_Click
                        ' reads index 1.
                        Dim tag As New List(Of String)
                        tag.Add(reader("UserID"))
                        tag.Add(strUser)
                        Dim strImage As String = ModImages.GetUserImage(26, reader("UserID"))
                        ' Every listed user is marked "Online", since only users with a log row
                        ' are returned.
                        Dim ItemToAdd As UC_ElementAssigned = New UC_ElementAssigned With {
                            .UC_Title = strUser,
                            .UC_SubTitle = strSubTitle,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_ElementBackground = SCB_Online_Backcolor,
                            .UC_SubBorderRightForeground = SCB_Online_Foreground,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .UC_ImageSource = strImage,
                            .Tag = tag,
                            .UC_SubBorderRightText = "Online",
                            .UC_SubBorderRightVisible = Visibility.Visible,
                            .UC_SubBorderRightBackcolor = SCB_Online_Backcolor
                        }
                        If boolAdminMode = True Then
                            ItemToAdd.UC_IsEditDDBVisibility = Visibility.Visible
                            Dim objIcc As ItemsControl = DirectCast(ItemToAdd.ObjDDB, ItemsControl)
                            objIcc.Items.Clear()
                            ' Shares the card's tag list, so the click handler can find the
                            ' NTUser.
                            Dim mic_Delete As New MenuItem With {.Header = "Entfernen", .Template = Me.FindResource("Template_DDBMenuItem"), .Tag = tag}
                            objIcc.Items.Add(mic_Delete)
                            AddHandler mic_Delete.Click, AddressOf MI_Delete_Click
                        End If
                        SP_Elements.Children.Add(ItemToAdd)
                        ' Keeps the UI responsive while cards are added, but also lets another
                        ' LoadElements start in the middle of this loop, such as after a delete.
                        Forms.Application.DoEvents()
                        ' If a newer load has run during DoEvents, it has already cleared and
                        ' refilled the panel, so this stale loop stops reading.
                        If lngMyGeneration <> lngLoadGeneration Then Exit While
                    End While
                End Using
            End Using
        End Using

		' The no-data placeholder appears only when the query returned no rows.
		If SP_Elements.Children.Count = 0 Then
			UC_NoData.Visibility = Visibility.Visible
		Else
			UC_NoData.Visibility = Visibility.Collapsed
		End If
		TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

	End Sub

#End Region

End Class
