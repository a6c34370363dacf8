' Lists, searches, creates, edits and deletes the current user's saved filters for the active
' database object, including which one starts automatically. LoadElements reads the matching
' tblFlexiFilter rows and builds one UC_ElementAssigned per row. Each element and its edit and
' delete menu items share one tag list holding the row's ID, name and autostart flag. The edit
' handlers copy that list into the form and set ByteStatus to 2, while New clears the form and
' sets it to 1. SaveData checks the input and uniqueness, then inserts or updates according to
' ByteStatus and reloads the list. Typing in the search box goes through a restartable
' DispatcherTimer before Search hides the elements that do not match.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_FlexiFilter

    ''' <summary>
    ''' SaveData branches on this mode: 1 inserts a new row and 2 updates the row whose ID is in
    ''' UC_ID. With 0, SaveData runs its checks but writes nothing.
    ''' </summary>
    Private ByteStatus As Byte = 0 '0=Index, 1=NewEntry, 2=Edit
    Private TxtSearch As TextBox
    ''' <summary>
    ''' A new instance replaces this one on every keystroke, so the field always points at the timer
    ''' whose tick should run the search.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer

#Region "Initialisierung"

    ''' <summary>
    ''' The search handler is attached before LoadElements, so clearing the search text during
    ''' loading already raises TextChanged and schedules a search.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Me.MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' This expects the search control's content to be a panel whose first child is a TextBox.
        ' Any other child type fails the implicit conversion.
        TxtSearch = Me.UC_Search.Content.children(0)               'Handler FlexiFilters
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        Me.SP_Elements.Children.Clear()
        ' Clearing the text raises TextChanged with an empty string, which schedules an immediate
        ' Search. The search state therefore resets together with the list.
        Me.UC_Search.Content.children(0).text = ""

        ' Only filters of the current client, user and database object are listed, in name order.
        ' strSQL is a variable declared outside this class and is assigned here.
        strSQL = "SELECT *
        FROM tblFlexiFilter
        WHERE ClientID=@ClientID AND UserID =@UserID AND DBObjectID=@DBObjectID
        ORDER BY Filtername"
        Using connh As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, connh)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                cmd.Parameters.AddWithValue("@DBObjectID", lngActDBObjectID)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim strName As String = reader.Item("Filtername")
                        ' The Enabled column is the autostart flag. It drives the badge below and
                        ' becomes the third entry of the tag list.
                        Dim blnAutostart As Boolean = reader.Item("Enabled")
                        Dim NewElement As New UC_ElementAssigned With {.UC_Title = strName, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        If blnAutostart = True Then
                            NewElement.UC_SubBorderRightBackcolor = clsThememanager.Default_Blue_Light3
                            NewElement.UC_SubBorderRightForeground = clsThememanager.Default_Blue
                            NewElement.UC_SubBorderRightText = "Autostart"
                            NewElement.UC_SubBorderRightMargin = New Thickness(0, 1, 5, 0)
                            NewElement.UC_SubBorderRightVisible = Visibility.Visible
                        End If

                        Dim DDB As ItemsControl = NewElement.ObjDDB
                        Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                        DDB.Items.Add(MI_Edit)
                        Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                        DDB.Items.Add(MI_Delete)

                        ' One list object is shared by the element and both menu items. Every
                        ' handler can therefore read index 0 (ID), 1 (name) and 2 (autostart)
                        ' whichever sender raised the event. The Boolean is stored through
                        ' implicit conversion as the text "True" or "False".
                        Dim TagList As New List(Of String)
                        TagList.Add(reader.Item("FlexiFilterID"))
                        TagList.Add(strName)
                        TagList.Add(blnAutostart)
                        MI_Edit.Tag = TagList
                        MI_Delete.Tag = TagList
                        NewElement.Tag = TagList

                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' Releasing the mouse anywhere on the element opens the edit view, the
                        ' same as the Editieren menu item.
                        AddHandler NewElement.MouseUp, AddressOf MI_Edit_Click

                        Me.SP_Elements.Children.Add(NewElement)
                    End While
                End Using
            End Using
        End Using
        ' The placeholder appears only when the query returned no rows. The counter counts every
        ' loaded element, whatever the search later hides.
        If Me.SP_Elements.Children.Count = 0 Then
            Me.UC_NoData.Visibility = Visibility.Visible
        Else
            Me.UC_NoData.Visibility = Visibility.Collapsed
        End If
        Me.TeBloAnzahl.Text = "Anzahl: " & Me.SP_Elements.Children.Count

    End Sub

#End Region

#Region "Speichern"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

#End Region

#Region "Neuanlage"

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 1 makes SaveData insert. The form is cleared after switching to tab 1, so values
        ' from an earlier edit do not carry over.
        ByteStatus = 1
        Me.MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Me.Ansicht_AnlegenEditieren)
    End Sub

#End Region

#Region "MTC"

    ''' <summary>
    ''' Refreshes the filter selection source of the main page registered under the current
    ''' DBObjectID and ignores any exception from that. It then releases the lock screen for the
    ''' current module and page.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Try
            Using connh As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                DicMainPages(lngActDBObjectID).SetFilterauswahlSource()
            End Using
        Catch ex As Exception
        End Try
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        Me.MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

#End Region

#Region "Search"

    ''' <summary>
    ''' Each keystroke stops the pending timer and starts a new one. The delay is one second while
    ''' there is text and zero when the box is empty, so clearing the box shows all elements at once
    ''' while typing waits for a pause.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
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
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' The timer is stopped before searching, so one burst of typing leads to a single Search call.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on title or subtitle. For example, "kun" keeps an element
    ''' titled "Kunden" visible because "kunden" contains "kun". Empty text makes InStr return 1, so
    ''' every element is shown.
    ''' </summary>
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            Dim FlexiItem As UC_ElementAssigned
            For Each FlexiItem In Me.SP_Elements.Children
                If InStr(FlexiItem.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(FlexiItem.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    FlexiItem.Visibility = Visibility.Visible
                Else
                    FlexiItem.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

#End Region

#Region "Subprocedures"

    ''' <summary>
    ''' Deletes only after the user confirms with "Ja", using the ID at tag index 0. Reloading
    ''' afterwards removes the element and updates the counter.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim Ergebnis As Boolean = Await ShowMessageBox(CurrentWindow, "Filter löschen", "Möchten Sie wirklich diesen Filter löschen?", "Ja", "Nein", "", "", 0)
        If Ergebnis = True Then
            Using connh As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblFlexiFilter WHERE FlexiFilterID=" & CLng(sender.tag(0)) & "", connh, 0, Nothing)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Copies the shared tag list into the form: index 0 to the ID field, 1 to the name and 2 to
    ''' the autostart switch. Mode 2 then makes SaveData update that ID.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        Me.MATC.SelectedIndex = 1
        Me.UC_ID.Content.children(0).text = sender.tag(0)
        Me.UC_Filtername.Content.children(0).text = sender.tag(1)
        Me.UC_AutostartFilter.Content.children(0).ison = sender.tag(2)
    End Sub

    ''' <summary>
    ''' Steps run in order: CheckBeforeSave, the duplicate-name check, the autostart check, then the
    ''' write. Each failed step shows a message and returns before anything is written, leaving the
    ''' form open with its values.
    ''' </summary>
    Private Async Sub SaveData()
        Dim strErrormessage As String = CheckBeforeSave(Me, False, True)
        If Len(strErrormessage) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strErrormessage, "Ok", "", "", "", 0)
            Exit Sub
        Else
            Using connh As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Dim strFilterName As String
                Dim blnEnabled As Integer 'zu intern: aus boolean umgewandelt
                strFilterName = Me.UC_Filtername.Content.children(0).text
                ' The switch state is turned into 1 or 0 because the value is later written into
                ' SQL text.
                blnEnabled = If(Me.UC_AutostartFilter.Content.children(0).IsOn, 1, 0)

                ' A name must be unique per client and module, for all users. In edit mode the row
                ' being edited is excluded. For example, saving row 7 under its unchanged name "A"
                ' finds no other "A", so ExecuteScalar returns Nothing and saving continues.
                Using cmd As New SqlCommand("SELECT 1
            FROM dbo.tblFlexiFilter
            WHERE ClientID = @ClientID
            AND Modul = @Modul
            AND Filtername = @Filtername" & If(ByteStatus = 2, " AND FlexiFilterID <> @ThisId", "") & ";", connh)

                    cmd.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                    cmd.Parameters.Add("@Modul", SqlDbType.NVarChar, 255).Value = strActModul
                    cmd.Parameters.Add("@Filtername", SqlDbType.NVarChar, 255).Value = strFilterName
                    If ByteStatus = 2 Then
                        cmd.Parameters.Add("@ThisId", SqlDbType.BigInt).Value = CLng(Me.UC_ID.Content.children(0).text)
                    End If

                    Dim exists = cmd.ExecuteScalar()
                    If exists IsNot Nothing Then
                        Await ShowMessageBox(CurrentWindow, "Filter existiert bereits", "In diesem Modul gibt es bereits einen Filter mit diesem Namen.", "Ok", "", "", "", 0)
                        Return
                    End If
                End Using

                ' Runs only when autostart is switched on, so each client, module and user keeps
                ' at most one enabled filter. Switching autostart off is never blocked.
                If blnEnabled = 1 Then
                    'Prüfen, ob es bereits einen AutostartFilter für das aktuelle Modul und den aktuellen User gibt, wenn das der Fall ist und abbrechen
                    Using cmd As New SqlCommand("SELECT 1
                FROM dbo.tblFlexiFilter
                WHERE ClientID = @ClientID
                AND Modul = @Modul
                AND UserID = @UserID
                AND [Enabled] = 1" & If(ByteStatus = 2, " AND FlexiFilterID <> @ThisId", "") & ";", connh)
                        cmd.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                        cmd.Parameters.Add("@Modul", SqlDbType.NVarChar, 255).Value = strActModul
                        cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID
                        If ByteStatus = 2 Then
                            cmd.Parameters.Add("@ThisId", SqlDbType.BigInt).Value = CLng(Me.UC_ID.Content.children(0).text)
                        End If

                        Dim existsAutoStartFilter = cmd.ExecuteScalar()
                        If existsAutoStartFilter IsNot Nothing Then
                            Await ShowMessageBox(CurrentWindow, "Autostartfilter bereits vorhanden", "Für dieses Modul existiert für diesen Benutzer bereits ein Autostartfilter.", "Ok", "", "", "", 0)
                            Return
                        End If
                    End Using
                End If

                ' Values are passed to the insert and update helpers as ready SQL literal text.
                ' Strings are wrapped in single quotes with inner quotes doubled, so O'Neil
                ' becomes 'O''Neil'. Numbers are passed as their plain text.
                Select Case Me.ByteStatus
                    Case 1 'NewEntry
                        Dim Werte As New Dictionary(Of String, String) From {
                    {"Filtername", "'" & Replace(strFilterName, "'", "''") & "'"},
                    {"Enabled", CStr(blnEnabled)},
                    {"UserID", CStr(lngActUserID)},
                    {"ClientID", CStr(lngActClientID)},
                    {"Modul", "'" & Replace(strActModul, "'", "''") & "'"},
                    {"DBObjectID", CStr(lngActDBObjectID)}
                }
                        SQL.InsertInto("tblFlexiFilter", Werte, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
                    Case 2 'Edit
                        Dim Werte As New Dictionary(Of String, String) From {
                    {"Filtername", "'" & Replace(strFilterName, "'", "''") & "'"},
                    {"Enabled", CStr(blnEnabled)},
                    {"UserID", CStr(lngActUserID)},
                    {"ClientID", CStr(lngActClientID)},
                    {"Modul", "'" & Replace(strActModul, "'", "''") & "'"},
                    {"DBObjectID", CStr(lngActDBObjectID)}
                }
                        ' The row to update is found by FlexiFilterID, taken from the ID field
                        ' that MI_Edit_Click filled.
                        SQL.UpdateTable("tblFlexiFilter", "FlexiFilterID", CLng(Me.UC_ID.Content.children(0).text), "", Werte, connh)
                End Select

            End Using
            ' After the connection is disposed, the list is rebuilt from the database and the view
            ' returns to tab 0.
            LoadElements()
            Me.MATC.SelectedIndex = 0
        End If
    End Sub

#End Region

End Class
