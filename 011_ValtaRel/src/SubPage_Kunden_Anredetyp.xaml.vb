' Maintains the client's list of salutation types, stored as rows of tblFieldValue in the group
' "ValtaRel_Anredetyp", and an edit form for adding or changing one. LoadElements reads the rows
' into clickable list entries and attaches a shared tag list to each entry so that the edit and
' delete handlers can recover the record. MATC switches between the list (index 0) and the form
' (index 1). ByteStatus, set by btnNew_Click or MI_Edit_Click, tells SaveData whether to insert or
' update. A debounced search box hides the entries that don't match.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Kunden_Anredetyp
    Inherits Page

    ''' <summary>
    ''' Holds 1 for a new record or 2 for an edit of an existing one; SaveData reads it to choose
    ''' the statement. Assigning Nothing to a Byte gives 0, so before either button runs, SaveData
    ''' writes nothing but still reloads the list.
    ''' </summary>
    Dim ByteStatus As Byte = Nothing
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' This initial timer is only stopped; each keystroke replaces it with a new timer.
    ''' </summary>
    Dim TimerSearchFlexiFields As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set once SaveData reaches its write branch; Abort then calls RefreshPageData before leaving.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Index 0 shows the list, index 1 the entry form.
        Me.MATC.SelectedIndex = 0

        ' The handler is attached before LoadElements, so the search box clearing that
        ' LoadElements does also goes through TxtSearch_TextChanged.
        SetHandler()
        LoadElements()

    End Sub


    Private Sub SetHandler()

        ' The first child of UC_Search's content must be a TextBox; otherwise CType throws here.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub


    Private Sub LoadElements()
        'Aufräumen
        SP_Elements.Children.Clear()

        '###############################################################################################
        '### Suchfeld löschen
        '###############################################################################################
        UC_Search.Content.children(0).text = ""

        ' ClientID and the fixed group name both restrict the rows to the current client's
        ' salutation types.
        strSQL = "SELECT * FROM tblFieldValue WHERE ClientID=@ClientID AND [Group]=@FVGroup"

        Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@FVGroup", "ValtaRel_Anredetyp")
                Using Reader As SqlDataReader = SQLCommand.ExecuteReader()
                    While Reader.Read()
                        ' The subtitle falls back to Nothing and the gender tag to an empty
                        ' string, so later code must allow for either.
                        Dim strSubTitle As String = Functions.Nz(Reader("secondFieldValue"), Nothing)
                        Dim strFieldValue As String = Reader("FieldValue")
                        Dim strGendertag As String = Functions.Nz(Reader("thirdFieldValue"), "")

                        '###############################################################################################
                        '### UserControl erstellen
                        '###############################################################################################
                        Dim UC As New UC_ElementAssigned With {
                            .UC_Title = strFieldValue + " (" + strGendertag + ")",
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .UC_ImageSource = "/Medien/Images/account_gray_64px.png",
                            .UC_ImageHeight = 16}
                        ' Builds the entry's drop-down menu. Both items and the entry itself get
                        ' the same handlers and tag data.
                        With CType(UC.ObjDDB, ItemsControl).Items
                            Dim Item_Edit As New MenuItem With {
                                .Header = "Editieren",
                                .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                            .Add(Item_Edit)
                            Dim Item_Delete As New MenuItem With {
                                .Header = "Löschen",
                                .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                            .Add(Item_Delete)

                            '###############################################################################################
                            '### Alle Informationen abspeichern, die zum Bearbeiten und Löschen des Datensatzes nötig sind
                            '###############################################################################################
                            Dim TagList As New List(Of String)
                            ' The tag list order is fixed: 0 record ID, 1 short text, 2 long text
                            ' (may be Nothing), 3 gender tag. MI_Edit_Click and MI_Delete_Click
                            ' read it by these indexes.
                            TagList.Add(Reader("FieldValueID"))
                            TagList.Add(strFieldValue)
                            TagList.Add(strSubTitle)
                            TagList.Add(strGendertag)

                            ' One list instance is shared by all three senders, so each handler
                            ' gets the same data whichever of them raised the event.
                            Item_Edit.Tag = TagList
                            Item_Delete.Tag = TagList
                            UC.Tag = TagList
                            ''######################################
                            AddHandler Item_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler Item_Delete.Click, AddressOf MI_Delete_Click
                            ' A plain click on the entry opens the same edit form as the
                            ' "Editieren" menu item.
                            AddHandler UC.MouseUp, AddressOf MI_Edit_Click

                            '###############################################################################################
                            '### Element hinzufügen
                            '###############################################################################################
                            SP_Elements.Children.Add(UC)

                        End With

                    End While
                End Using
            End Using
        End Using


        '###############################################################################################
        '### Wenn keine Eigenschaften mehr zugeordnet sind, muss ein "Leer-Datensatz" angezeigt werden.
        '###############################################################################################
        If SP_Elements.Children.Count = 0 Then
            ' No rows for this client and group shows the empty-state control in place of the
            ' list.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        '###############################################################################################
        '### Anzahl aktualisieren
        '###############################################################################################
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()
    End Sub

    Private Function CheckDublette()

        ''Check auf Dublette

        Return False

    End Function

    ''' <summary>
    ''' Sets insert mode, switches to the form and blanks it, so SaveData does not take an old ID
    ''' from UC_ID.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1

        '############################
        Me.MATC.SelectedIndex = 1

        '############################
        '### Die SQL-Befehle für Neue Datensätze sollen ausgeführt werden.
        '############################

        '############################
        '### Der Screen soll zurückgesetzt werden, damit keine Daten mehr da stehen.
        '############################
        ResetFields()

    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Me.Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)


        ' Only refreshes when this page instance has saved at least once. The lock screen is
        ' released in either case.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the list without saving; the form contents and ByteStatus stay as they are.
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        '############################
        '### Die SQL-Befehle für das Bearbeiten sollen ausgeführt werden.
        '############################
        ByteStatus = 2
        '############################
        '### Tabitem auf Erfassung legen
        '############################
        Me.MATC.SelectedIndex = 1


        ' Late-bound access to sender.tag works for both a MenuItem and the list entry, since both
        ' carry the same tag list.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_AnredeKurz.Content.children(0).text = sender.tag(1)
        UC_AnredeLang.Content.children(0).text = sender.tag(2)

        Dim strGender As String = sender.tag(3)

        ' Only exactly "M" or "W" selects a button. An empty tag or any other value clears both,
        ' which SaveData stores back as "".
        If strGender = "M" Then
            RB_M.IsChecked = True
        ElseIf strGender = "W" Then
            RB_W.IsChecked = True
        Else
            RB_M.IsChecked = False
            RB_W.IsChecked = False
        End If

    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Stopping the previous timer before starting a new one is what debounces input. For
        ' example, typing "He" quickly stops the timer started by "H", so only one search runs,
        ' one second after "e".
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            ' An empty box uses a zero interval, so all entries come back at once without the
            ' one-second wait.
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)} '1 Sekunde Wartezeit nach der letzten Eingabe
        End If
        TimerSearchFlexiFields.Start()
        ' Each new timer gets its own Tick handler; the stopped timers no longer tick.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub


    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire only once.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub

    Private Sub Search()

        If IsNothing(TxtSearch) = False Then


            For Each UC As UC_ElementAssigned In SP_Elements.Children
                ' Matches case-insensitively on title or subtitle. The subtitle is padded with ""
                ' because it may be Nothing. With an empty search text InStr returns 1, so every
                ' entry becomes visible.
                If InStr(UC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr((UC.UC_SubTitle & "").ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UC.Visibility = Visibility.Visible
                Else
                    UC.Visibility = Visibility.Collapsed
                End If
            Next
        End If

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The row is deleted only when the awaited dialog result is True; otherwise nothing
        ' changes.
        If Await ShowMessageBox(CurrentWindow, "Anredetyp löschen", "Möchten Sie " + sender.tag(1) + " wirklich löschen?", "Ja", "Nein", "", "", 0) = True Then

            Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCommand As New SqlCommand("DELETE FROM tblFieldValue WHERE [Group]=@FVGroup AND ClientID=@ClientID AND FieldValueID=@FieldValueID", SQLConnection)
                    SQLCommand.Parameters.AddWithValue("@FVGroup", "ValtaRel_Anredetyp")
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' The ID was stored as text in the tag list and is converted to Long for the
                    ' BigInt parameter.
                    SQLCommand.Parameters.Add("@FieldValueID", SqlDbType.BigInt).Value = CLng(sender.tag(0))
                    SQLCommand.ExecuteNonQuery()
                End Using
            End Using
            ' Rebuilding the list removes the deleted entry, clears the search and updates the
            ' count.
            LoadElements()

        End If

    End Sub

    Private Async Sub SaveData()
        ' A non-empty result from CheckBeforeSave is shown as the error text and blocks saving.
        Dim Output = CheckBeforeSave(Me, True, False)
        If Len(Output) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", Output, "Ok", "", "", "", 0)
            Exit Sub
        Else
            '###############################################################################################
            '### Dublettencheck + Mögliche Aktionen
            If CheckDublette() = True Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.", "Ok", "", "", "", 0)
                Exit Sub
            Else

                ' Only "M", "W" or an empty string is ever stored. No checked button saves as "".
                Dim strGendertag As String = ""
                ' W is tested first, so it wins if both buttons report checked.
                If RB_W.IsChecked = True Then
                    strGendertag = "W"
                ElseIf RB_M.IsChecked = True Then
                    strGendertag = "M"
                End If

                Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Select Case ByteStatus
                        Case 1
                            ' Text values are built as SQL literals: single quotes are doubled and
                            ' the value is wrapped in quotes. For example, O'Neil becomes
                            ' 'O''Neil'. ClientID is passed without quotes.
                            InsertInto("tblFieldValue", New Dictionary(Of String, String) From {{"Group", "'ValtaRel_Anredetyp'"}, {"FieldValue", "'" & Replace(UC_AnredeKurz.Content.children(0).text, "'", "''") & "'"}, {"secondFieldValue", "'" & Replace(UC_AnredeLang.Content.children(0).text, "'", "''") & "'"}, {"thirdFieldValue", "'" & strGendertag & "'"}, {"ClientID", lngActClientID}}, SQLConnection)
                        Case 2
                            ' The ID text goes through CLng before CStr, so non-numeric text
                            ' throws before any update; "42" becomes "42".
                            UpdateTable("tblFieldValue", "FieldValueID", CStr(CLng(UC_ID.Content.children(0).text)), "",
                                        New Dictionary(Of String, String) From {{"FieldValue", "'" & Replace(UC_AnredeKurz.Content.children(0).text, "'", "''") & "'"},
                                        {"secondFieldValue", "'" & Replace(UC_AnredeLang.Content.children(0).text, "'", "''") & "'"},
                                        {"thirdFieldValue", "'" & strGendertag & "'"}}, SQLConnection)
                    End Select
                End Using
                ' Reloads after the connection is closed, then returns to the list and marks the
                ' page as changed for Abort.
                LoadElements()
                MATC.SelectedIndex = 0
                boolChangeData = True
            End If
        End If


    End Sub
End Class
