' Maintains the list of control types (Kontrollart) for the active module, stored as rows of
' tblFieldValue, and lets the user list, filter, create, rename and delete them. Page_Initialized
' shows the list tab, wires the search box and builds one card per row in LoadElements. Each card
' and its two menu items share one tag list, which the edit and delete handlers read by index.
' ByteStatus is set by btnNew_Click or MI_Edit_Click before SaveData chooses between insert and
' update. After a save, boolRefreshMainWindow tells Abort to refresh the main page when the user
' leaves.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Imports cyneren.base

Public Class SubPage_Kataster_Kontrollarten

    'Anlegen: 1 / Editieren: 2
    Dim ByteStatus As Byte = 0

    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box; TxtSearch_TextChanged replaces it on every keystroke.
    ''' </summary>
    Dim TimerSearchFlexiFields As New DispatcherTimer

    ''' <summary>
    ''' Set by SaveData and cleared by Abort, so the main page is refreshed once per leave, and only
    ''' after a save.
    ''' </summary>
    Dim boolRefreshMainWindow As Boolean

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0

        SetHandler()

        LoadElements()
    End Sub
    Private Sub SetHandler()
        ' Takes the first child of UC_Search's content as the search TextBox; the late-bound
        ' assignment expects that child to be a TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        ' Rebuilds the whole list from the database, so the cards match the table after each save
        ' or delete.
        SP_Elements.Children.Clear()

        ' Clearing the text raises TextChanged; with empty text a zero-interval timer runs Search,
        ' which makes every card visible again.
        UC_Search.Content.children(0).text = ""

        ' The group key is the module name with hyphens turned into underscores plus
        ' "|Kontrollart", e.g. module "A-B" gives "A_B|Kontrollart". The 'Ersterfassung' entry is
        ' left out of the list.
        strSQL = "SELECT * FROM tblFieldValue
        WHERE [Group]=@GroupValue AND ClientID=@ClientID AND FieldValue<>'Ersterfassung'
        ORDER BY FieldValue"
        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
           SQLCommand As New SqlCommand(strSQL, SQLConnection)
            SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCommand.Parameters.AddWithValue("@GroupValue", Replace(strActModul, "-", "_") & "|Kontrollart")

            Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                While SQLReader.Read
                    Dim strName As String = SQLReader.Item("FieldValue")

                    Dim UC As New UC_ElementAssigned With {
                        .UC_Title = strName,
                        .Margin = New Thickness(5, 2.5, 5, 2.5),
                        .UC_IsEditDDBVisibility = Visibility.Visible,
                        .UC_DDBEditText = "Bearbeiten",
                        .UC_ShowMouseOverEffect = True,
                        .UC_IsBorderVisibility = Visibility.Collapsed
                    }

                    Dim DDB As ItemsControl = UC.ObjDDB

                    Dim MI_Edit As Controls.MenuItem = New Controls.MenuItem With {
                        .Header = "Editieren",
                        .Template = Me.FindResource("Template_DDBMenuItem_Edit")
                    }
                    DDB.Items.Add(MI_Edit)
                    Dim MI_Delete As Controls.MenuItem = New Controls.MenuItem With {
                        .Header = "Löschen",
                        .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                    }
                    DDB.Items.Add(MI_Delete)

                    ' Index 0 holds FieldValueID, 1 holds FieldValue and 2 holds FieldIdentity.
                    ' MI_Delete_Click reads index 0 and MI_Edit_Click reads indexes 0 and 1.
                    Dim lstTag As New List(Of String)
                    lstTag.Add(SQLReader.Item("FieldValueID"))
                    lstTag.Add(SQLReader.Item("FieldValue"))
                    lstTag.Add(SQLReader.Item("FieldIdentity"))

                    MI_Edit.Tag = lstTag
                    MI_Delete.Tag = lstTag
                    ' The card gets the same list because its MouseUp is routed to MI_Edit_Click,
                    ' which reads only sender.tag.
                    UC.Tag = lstTag

                    AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                    AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                    AddHandler UC.MouseUp, AddressOf MI_Edit_Click

                    SP_Elements.Children.Add(UC)
                End While
            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' Counts all cards, including ones the search later collapses.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Must be set before SaveData runs, or the insert branch is not taken.
        ByteStatus = 1

        MATC.SelectedIndex = 1

        ResetFields()
    End Sub
    Private Sub ResetFields()
        ' Clears the input fields in the Ansicht_AnlegenEditieren area for a fresh entry.
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

        If boolRefreshMainWindow Then
            boolRefreshMainWindow = False

            ' The main page is looked up by the active object ID in DicMainPages.
            DicMainPages(lngActDBObjectID).RefreshExtern_Kontrollart()
        End If
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the old timer means only the last keystroke triggers a search. For example,
        ' typing "a" then "b" within a second cancels the timer started for "a".
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        ' An empty box searches at once, so all cards reappear; otherwise the search waits one
        ' second after the last keystroke.
        If Len(If(TxtSearch.Text, "")) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()

        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' A DispatcherTimer keeps ticking until stopped, so it is stopped here to search once per
        ' timer.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub
    Private Sub Search()
        If IsNothing(TxtSearch) Then Exit Sub

        For Each UC_ElementAssigned As UC_ElementAssigned In SP_Elements.Children
            ' Case-insensitive substring test on title or subtitle. "sicht" matches a title
            ' "Sichtprüfung". With empty search text, InStr returns 1, so every card is shown.
            If InStr(UC_ElementAssigned.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UC_ElementAssigned.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                UC_ElementAssigned.Visibility = Visibility.Visible
            Else
                UC_ElementAssigned.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    ''' <summary>
    ''' A control type that is already booked on controls of objects in the active cadastre for the
    ''' current client cannot be deleted.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim strMessage As String = "Möchten Sie diese Objektart wirklich löschen?"

        If Await ShowMessageBox(CurrentWindow, "Objektart löschen", strMessage, "Ja", "Nein", "", "", 0) = False Then Exit Sub

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lngKatasterID As Long = DicMainPages(lngActDBObjectID).GetActObjectKatasterID
            ' Joins objects to their cadastre and their controls. Any returned row means the
            ' control type is in use.
            Dim strSQL As String = "SELECT tblObjectKontrolle.ObjectKontrollArtID
            FROM (tblObject INNER JOIN tblObjectKataster ON tblObject.ObjectKatasterID = tblObjectKataster.ObjectKatasterID) INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID
            GROUP BY tblObjectKontrolle.ObjectKontrollArtID, tblObjectKataster.ObjectKatasterID, tblObjectKataster.ClientID
            HAVING (((tblObjectKontrolle.ObjectKontrollArtID)=@KontrollArtID) AND ((tblObjectKataster.ObjectKatasterID)=@KatasterID) AND ((tblObjectKataster.ClientID)=@ClientID))"
            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.AddWithValue("@KontrollArtID", sender.tag(0))
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@KatasterID", lngKatasterID)
                Using SqlReader As SqlDataReader = SQLCommand.ExecuteReader
                    ' Only the presence of a row matters. Exit Sub inside the Using blocks still
                    ' disposes the reader, command and connection.
                    If SqlReader.HasRows Then
                        Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Kontrollart kann nicht gelöscht werden, da diese bereits bebucht wurde!", "Ok", "", "", "", 0)
                        Exit Sub
                    End If
                End Using
            End Using

            ' Deletes by FieldValueID on the still-open connection, after the usage check has
            ' found no rows.
            DeleteFieldValue(sender.tag(0), "", "", "", "", "", "", "", "", SQLConnection)
        End Using

        LoadElements()
    End Sub
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2

        MATC.SelectedIndex = 1

        ' Loads the name from tag(1) and the row ID from tag(0). SaveData's update path reads that
        ' ID back from UC_FieldValueID.
        UC_Kontrollart.Content.children(0).text = sender.tag(1)
        UC_FieldValueID.Content.children(0).text = sender.tag(0)
    End Sub
    Private Async Sub SaveData()
        ' CheckBeforeSave returns message text, and any non-empty text stops the save.
        Dim strCheck As String = CheckBeforeSave(Me, False, False)

        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
            Exit Sub
        End If

        Dim strGroup As String = Replace(strActModul, "-", "_") & "|Kontrollart"
        Dim strTitle As String = UC_Kontrollart.Content.children(0).text

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1
                    ' Duplicate check: an exact FieldValue match among non-deleted rows of the
                    ' same group and client blocks the insert.
                    Dim strSQL As String
                    'Prüfen, ob Kontrollart bereits vorhanden ist
                    strSQL = "SELECT tblFieldValue.FieldValue
                    FROM tblFieldValue
                    GROUP BY tblFieldValue.[Group], tblFieldValue.ClientID, tblFieldValue.isDeleted, tblFieldValue.FieldValue
                    HAVING (((tblFieldValue.[Group])=@GroupFilter) AND ((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.isDeleted)=0) AND ((tblFieldValue.FieldValue)=@FieldValue))"
                    Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                        SQLCommand.Parameters.AddWithValue("@GroupFilter", strGroup)
                        SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        SQLCommand.Parameters.AddWithValue("@FieldValue", strTitle)
                        Using r As SqlDataReader = SQLCommand.ExecuteReader
                            If r.HasRows Then
                                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strTitle & " existiert bereits in diesem Kataster", "Ok", "", "", "", 0)

                                Exit Sub
                            End If
                        End Using
                    End Using

                    'Neue Feldidentität abrufen
                    strSQL = "SELECT Max(tblFieldValue.FieldIdentity) AS MaxvonFieldIdentity
                    FROM tblFieldValue
                    GROUP BY tblFieldValue.[Group], tblFieldValue.ClientID
                    HAVING (((tblFieldValue.[Group])=@GroupFilter) AND ((tblFieldValue.ClientID)=@ClientID))"
                    ' The new FieldIdentity is the group's current maximum plus one; existing
                    ' identities 1, 2 and 5 give 6. When the group has no rows, the query returns
                    ' nothing and lngCounter stays 0.
                    Dim lngCounter As Long
                    Using SqlCommand As New SqlCommand(strSQL, SQLConnection)
                        SqlCommand.Parameters.AddWithValue("@GroupFilter", strGroup)
                        SqlCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        Using SQLReader As SqlDataReader = SqlCommand.ExecuteReader
                            While SQLReader.Read
                                lngCounter = SQLReader.Item("MaxvonFieldIdentity") + 1
                            End While
                        End Using
                    End Using

                    ' Passes the title, client, new identity and group key to SetFieldValue on the
                    ' shared connection.
                    SetFieldValue("", strTitle, lngActClientID, lngCounter, 0, strGroup, "", "", SQLConnection)
                Case 2
                    ' Changes only the FieldValue column of the row whose ID was loaded by
                    ' MI_Edit_Click.
                    UpdateFieldValue(UC_FieldValueID.Content.children(0).text, "", "", "", "", "", "", "", "", "FieldValue", strTitle, False, SQLConnection)
            End Select
        End Using

        ' Marks the main page for refresh, reloads the list and returns to the list tab.
        boolRefreshMainWindow = True

        LoadElements()

        MATC.SelectedIndex = 0
    End Sub

End Class
