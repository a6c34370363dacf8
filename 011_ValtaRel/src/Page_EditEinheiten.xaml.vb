Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Syncfusion.UI.Xaml.Grid.ScrollAxis
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports cyneren.base

Public Class Page_EditEinheiten
    ''' <summary>
    ''' Mode flag read by CheckDublette and SaveData: btnNew_Click sets 1 (insert), MI_Edit_Click
    ''' sets 2 (update the record whose ID is in UC_ID); while it is still 0, SaveData's Select Case
    ''' matches neither case and writes nothing.
    ''' </summary>
    Private ByteStatus As Byte = 0

    Private TxtSearch As TextBox
''' <summary>
''' Replaced by a new timer on every keystroke, so this field only ever holds the most recent timer,
''' which is the one the handlers stop.
''' </summary>
Private TimerSearchFlexiFields As New DispatcherTimer
''' <summary>
''' Set to True after a save; Abort reads it to decide whether the page data must be refreshed
''' before leaving.
''' </summary>
Private boolChangeData As Boolean = False

#Region "Handler"
    '*****************************************
    '* PageSettings
    '*****************************************
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Start on the first tab, the list of units.
        MATC.SelectedIndex = 0

        ' The TextChanged handler is attached before LoadElements runs, so when LoadElements
        ' clears the search box and the text actually changes, the change goes through
        ' TxtSearch_TextChanged as well.
        SetHandler()

        LoadElements()
    End Sub

    Private Sub SetHandler()
        '*****************************************
        '* TextBox SearchFlexiFields
        '*****************************************
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub
#End Region

    Private Sub LoadElements()

        ' Clearing first keeps reloads from adding duplicate entries, and emptying the search box
        ' keeps an old filter from hiding freshly built entries.
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        ' Fixed units come first (isfixiert descending), then all units sorted by name within each
        ' group.
        strSQL = "SELECT * FROM tblEinheiten
        WHERE ClientID=@ClientID
        ORDER BY isfixiert desc,Einheit"

        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCMD As New SqlCommand(strSQL, Conn)
                SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using Reader As SqlDataReader = SQLCMD.ExecuteReader
                    While Reader.Read
                        ' Rows with a NULL unit name are skipped entirely, so they never appear
                        ' and are not counted.
                        If Not IsDBNull(Reader("Einheit")) Then
                            Dim strElementTitle As String = Reader("Einheit")
                            Dim NewCustomer As New UC_ElementAssigned With {
                                    .UC_Title = strElementTitle,
                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                    .Margin = New Thickness(5, 2.5, 5, 2.5),
                                    .UC_IsEditDDBVisibility = Visibility.Visible,
                                    .UC_DDBEditText = "Bearbeiten",
                                    .UC_ShowMouseOverEffect = True
                                }

                            ' Fixed units are disabled and dimmed, so their edit and delete menu
                            ' entries and the click to edit cannot be used on them.
                            If CBool(Reader.Item("isFixiert")) Then
                                With NewCustomer
                                    .IsEnabled = False
                                    .Opacity = 0.75
                                    .UC_SubBorderRightText = "Fixierte Einheit"
                                    .UC_SubBorderRightForeground = Default_SlateGray
                                    .UC_SubBorderRightBackcolor = Default_SlateGray_Light
                                    .UC_SubBorderRightWidth = 115
                                    .UC_SubBorderRightVisible = Visibility.Visible
                                End With
                            End If

                            Dim TargetCombo As ItemsControl = NewCustomer.ObjDDB
                            Dim EditMenuItem As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                            TargetCombo.Items.Add(EditMenuItem)
                            Dim DeleteMenuItem As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                            TargetCombo.Items.Add(DeleteMenuItem)

                            ' Index 0 holds EinhID and index 1 the unit name; the same list is
                            ' attached to both menu items and the element, so MI_Edit_Click and
                            ' MI_Delete_Click can read sender.tag(0) and sender.tag(1) whichever
                            ' of them raised the event.
                            Dim listTags As New List(Of String)
                            listTags.Add(Reader("EinhID"))
                            listTags.Add(Nz(Reader("Einheit"), Nothing))
                            EditMenuItem.Tag = listTags
                            DeleteMenuItem.Tag = listTags
                            NewCustomer.Tag = listTags

                            AddHandler EditMenuItem.Click, AddressOf MI_Edit_Click
                            AddHandler DeleteMenuItem.Click, AddressOf MI_Delete_Click
                            ' Clicking the element itself also opens it for editing, in the same
                            ' way as the "Editieren" menu item.
                            AddHandler NewCustomer.MouseUp, AddressOf MI_Edit_Click
                            SP_Elements.Children.Add(NewCustomer)
                        End If
                    End While
                End Using
            End Using
        End Using
        ' The no-data panel is shown only when no unit was added, including the case where every
        ' row had a NULL name.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' The count is taken right after the rebuild with the search box cleared, so it includes
        ' every loaded unit.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

#Region "Action_Handler"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Tables are linked by name rather than ID: every tblFremdgeräte row of the current client
    ''' whose JAP equals the old name gets the new one. It runs on the caller's open connection.
    ''' </summary>
    Private Sub UpdateFremdgeräte(Conn As SqlClient.SqlConnection, OldValue As String, newValue As String)
        Using SQLCMD As New SqlCommand("UPDATE tblFremdgeräte SET tblFremdgeräte.JAP = @NewValue
        WHERE (((tblFremdgeräte.ClientID)=@ClientID) AND ((tblFremdgeräte.JAP)=@OldValue))", Conn)
            SQLCMD.Parameters.AddWithValue("@NewValue", newValue)
            SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCMD.Parameters.AddWithValue("@OldValue", OldValue)
            SQLCMD.ExecuteNonQuery()
        End Using

    End Sub
    ''' <summary>
    ''' Returns True when another record of the current client already has the typed name. In edit
    ''' mode the record's own ID is excluded, so saving an unchanged name is not reported: editing
    ''' ID 7 named "kg" only matches a "kg" whose EinhID is not 7.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String = "SELECT Einheit
        FROM tblEinheiten
        WHERE (((tblEinheiten.Einheit)=@Einheit) AND ((tblEinheiten.ClientID)=@ClientID) AND tblEinheiten.EinhID<>@EinhID)"

        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCMD As New SqlCommand(strSQL, Conn)
                SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCMD.Parameters.AddWithValue("@Einheit", UC_Einheit.Content.children(0).text)
                ' In edit mode the ID comes from UC_ID, which MI_Edit_Click filled from tag(0);
                ' otherwise 0 is passed.
                SQLCMD.Parameters.Add("@EinhID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)

                Using reader As SqlDataReader = SQLCMD.ExecuteReader
                    ' The first match is enough; returning here leaves the Using blocks, which
                    ' disposes the reader, command and connection.
                    If reader.HasRows Then
                        '*****************************************
                        '* Record already exists
                        '*****************************************
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Switches to insert mode and opens the second tab with empty fields.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        ResetFields()

    End Sub
#End Region

#Region "Reset_Abort"
    '*****************************************
    '* Reset Form to default
    '*****************************************
    Private Sub ResetFields()
        ' Passes the create/edit view to the shared reset routine so values from an earlier edit
        ' do not carry over into a new entry.
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    '*****************************************
    '* Reset Form to init status abort
    '*****************************************
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The page data is refreshed only if a save happened while this page was open.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    '*****************************************
    '* Reset Form to Verwaltung
    '*****************************************
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Goes back to the list without saving; ByteStatus keeps its last value until New or Edit
        ' sets it again.
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
#End Region

#Region "SearchEngine"
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Debounce: the pending timer from the previous keystroke is stopped before a new one
        ' replaces it.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        ' An empty box filters at once (zero interval); otherwise the filter waits one second.
        ' Typing "k" then "g" within that second stops the first timer, so Search runs once, one
        ' second after "g".
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}

        End If

        TimerSearchFlexiFields.Start()

        ' Each new timer gets exactly one Tick handler; adding it after Start still works because
        ' the tick is raised later by the dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each one fire only once.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            ' Case-insensitive substring match on title or subtitle. InStr is 1-based, so > 0
            ' means found, and an empty search text matches every element.
            For Each Element As UC_ElementAssigned In SP_Elements.Children
                If InStr(Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Element.Visibility = Visibility.Visible
                Else
                    Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If


    End Sub

#End Region

#Region "MouseClick"
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' tag(1) is the unit name taken from the tag list built in LoadElements.
        Dim result = Await ShowMessageBox(CurrentWindow,
                            "Einheit löschen",
                            "Möchten Sie die Einheit '" & sender.tag(1) & "' wirklich löschen?",
                            "Ja", "Nein", "", "", 0)

        If result = False Then Exit Sub

        ' Deletion is refused when any tblFremdgeräte row of the client uses this unit name in
        ' JAP; GROUP BY/HAVING returns at most one row, and HasRows is all that is checked.
        Dim strSQL As String = "SELECT tblFremdgeräte.JAP
        FROM tblFremdgeräte
        WHERE (((tblFremdgeräte.ClientID)=@ClientID))
        GROUP BY tblFremdgeräte.JAP
        HAVING (((tblFremdgeräte.JAP)=@Einheit))"

        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCMD As New SqlCommand(strSQL, Conn)
                SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCMD.Parameters.AddWithValue("@Einheit", sender.tag(1))
                Using reader As SqlDataReader = SQLCMD.ExecuteReader
                    If reader.hasrows Then
                        Await ShowMessageBox(CurrentWindow,
                            "Plausibilisierungsfehler",
                            "Die Einheit '" & sender.tag(1) & "' wurde schon bebucht und kann nicht gelöscht werden.",
                            "Ok", "", "", "", 0)
                        ' Exiting inside the Using blocks still disposes the reader and
                        ' connection; nothing is deleted.
                        Exit Sub
                    End If
                End Using
            End Using
        End Using


        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Deletion is limited to the row with this ID for the current client.
            Using SQLCMD As New SqlCommand("DELETE FROM tblEinheiten WHERE EinhID=@EinhID AND ClientID=@ClientID", Conn)
                SQLCMD.Parameters.Add("@EinhID", SqlDbType.Int).Value = CInt(sender.tag(0))
                SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCMD.ExecuteNonQuery()
            End Using
        End Using
        ' Rebuilding the list removes the deleted entry and also clears the search box.
        LoadElements()
    End Sub

    Private Async Sub MI_Edit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Edit mode: the form is filled from the tag list, ID in UC_ID and name in UC_Einheit, and
        ' SaveData later reads both.
        ByteStatus = 2
        MATC.SelectedIndex = 1

        Me.UC_ID.Content.children(0).text = sender.tag(0)
        Me.UC_Einheit.Content.children(0).text = sender.tag(1)

    End Sub

#End Region

#Region "Save_Route"
    '*****************************************
    '* Start to save the unit
    '*****************************************
    Private Async Sub SaveData()
        '*****************************************
        '* Check all before save
        '*****************************************
        Dim strCheck As String = CheckBeforeSave(Me, True, False)

        ' CheckBeforeSave returns message text when validation fails; a non-empty result is shown
        ' and nothing is saved.
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
            Exit Sub
        End If
        '*****************************************
        '* Check if dataset is already in db
        '*****************************************
        If CheckDublette() = True Then
            ' Reached when CheckDublette found the same name for this client under a different ID;
            ' nothing is written.
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Einheit existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If


        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' With ByteStatus 0 neither case runs, yet the list is still reloaded and
            ' boolChangeData is still set below.
            Select Case ByteStatus
                Case 1 '*****************************************
                    '* Dataset is new -> INSERT
                    '*****************************************
                    Dim dicData As New Dictionary(Of String, String)
                    ' The value is wrapped in quotes with each ' doubled before it goes into the
                    ' dictionary, e.g. 5'er becomes '5''er'.
                    dicData.Add("Einheit", "'" & Replace(UC_Einheit.Content.children(0).text, "'", "''") & "'")
                    ' The client ID is added unquoted, as the numeric value converted to a string.
                    dicData.Add("ClientID", lngActClientID)
                    InsertInto("tblEinheiten", dicData, Conn)
                Case 2 '*****************************************
                    '* Dataset is given -> UPDATE
                    '*****************************************
                    Dim intID As Integer = CInt(UC_ID.Content.children(0).text)
                    Dim strAOld As String
                    ' The old name has to be read before UpdateTable changes it, so
                    ' UpdateFremdgeräte can find the rows that still use it; Convert.ToString
                    ' turns a missing result into an empty string.
                    Using SQLCMD As New SqlCommand("SELECT Einheit FROM tblEinheiten WHERE EinhID=@EinhID AND ClientID=@ClientID", Conn)
                        SQLCMD.Parameters.Add("@EinhID", SqlDbType.Int).Value = intID
                        SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        strAOld = Convert.ToString(SQLCMD.ExecuteScalar())
                    End Using

                    Dim dicData As New Dictionary(Of String, String)
                    dicData.Add("Einheit", "'" & Replace(UC_Einheit.Content.children(0).text, "'", "''") & "'")
                    UpdateTable("tblEinheiten", "EinhID", intID.ToString(), "", dicData, Conn)

                    ' Rows in tblFremdgeräte are renamed only when lngActDBObjectID is 71;
                    ' otherwise they keep the old name.
                    If lngActDBObjectID = 71 Then
                        ' Reuses the open save connection rather than opening another one.
                        UpdateFremdgeräte(Conn, strAOld, UC_Einheit.Content.children(0).text)
                    End If

            End Select

        End Using

        ' Reloads the list from the database so the saved name appears in sort order, then returns
        ' to the list tab.
        LoadElements()

        '*****************************************
        '* Reset the controls
        '*****************************************

        MATC.SelectedIndex = 0
        ' Signals Abort that page data must be refreshed on leaving.
        boolChangeData = True
    End Sub

#End Region


End Class
