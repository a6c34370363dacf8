' Lists the active client's material groups from tblMaterialgruppe and lets the user add, rename
' and delete them. LoadElements builds one list element per row. The element and its two menu
' items share a Tag that holds the row ID and the name, so clicking the element or Edit copies
' both into the edit tab. ByteStatus carries the mode set by btnNew_Click or MI_Edit_Click to
' SaveData, which chooses between insert and update. Saving and deleting both reload the list and
' set boolChangeData, which Abort reads to decide whether to refresh the host page before leaving.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports dinob.Base
Public Class SubPage_EditMaterialgruppen
    ''' <summary>
    ''' Mode of the edit tab: Neu after btnNew_Click, Bearbeiten after MI_Edit_Click. It starts as
    ''' Ansicht, and a save in that mode matches no case in SaveData, so nothing is written.
    ''' </summary>
    Private ByteStatus As Byte = ControlStatus.Ansicht
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box; TxtSearch_TextChanged replaces it with a new instance on
    ''' each text change.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    Private boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = ControlTabItem.Verwaltung
        ' SetHandler runs first so the search box is already hooked when LoadElements resets its
        ' text.
        SetHandler()
        LoadElements()
    End Sub
    Private Sub SetHandler()
        ' The search TextBox is taken from the search user control by its child index; Search and
        ' the debounce logic read its text through this field.
        TxtSearch = UC_Search.Content.children.Item(ControlObjects.TxtSearch)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        ' The list is rebuilt from scratch on every call, so after a save or delete all elements
        ' and their tags match the database. Clearing the search text raises TextChanged when it
        ' held text, which schedules an immediate Search so no element stays hidden.
        SP_Elements.Children.Clear()
        UC_Search.Content.children.Item(ControlObjects.TxtSearch).text = ""

        strSQL = "SELECT * FROM tblMaterialgruppe
        WHERE ClientID=@ClientID
        ORDER BY Materialgruppe"

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(strSQL, conn)
                ' Only the active client's rows are listed; CheckDublette uses the same ClientID
                ' filter, and inserts write it.
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SqlReader As SqlDataReader = cmd.ExecuteReader()
                    While SqlReader.Read()
                        Dim Materialgruppe As String = Nz(SqlReader("Materialgruppe"), Nothing)

                        Dim NewElement = New UC_ElementAssigned() With {
                            .UC_Title = Materialgruppe,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True
                            }

                        With NewElement.ObjDDB
                            Dim SubTempItem As New MenuItem
                            SubTempItem.Header = "Editieren"
                            SubTempItem.Template = Me.FindResource("Template_DDBMenuItem_Edit")
                            .Items.Add(SubTempItem)
                            Dim SubTemp2Item As New MenuItem
                            SubTemp2Item.Header = "Löschen"
                            SubTemp2Item.Template = Me.FindResource("Template_DDBMenuItem_Delete")
                            .Items.Add(SubTemp2Item)

                            ' Tag payload shared by the element and both menu items: index 0 is
                            ' MatGruppID and index 1 is the group name. MI_Edit_Click and
                            ' MI_Delete_Click read these positions, so the order must stay.
                            Dim TaggingListDDB As New List(Of String)
                            TaggingListDDB.Add(SqlReader("MatGruppID"))
                            TaggingListDDB.Add(Nz(SqlReader("Materialgruppe"), Nothing))

                            SubTempItem.Tag = TaggingListDDB
                            SubTemp2Item.Tag = TaggingListDDB
                            NewElement.Tag = TaggingListDDB

                            AddHandler SubTempItem.Click, AddressOf MI_Edit_Click
                            AddHandler SubTemp2Item.Click, AddressOf MI_Delete_Click
                            ' A mouse-up anywhere on the element opens it for editing, just like
                            ' the Edit item, because both carry the same Tag list.
                            AddHandler NewElement.MouseUp, AddressOf MI_Edit_Click

                        End With

                        SP_Elements.Children.Add(NewElement)
                    End While
                End Using
            End Using
        End Using

        ' UC_NoData shows only when the client has no groups. The count covers all elements,
        ' including those a search has hidden.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ''' <summary>
    ''' Returns True when any row of the active client has the name currently in the name field. The
    ''' row being edited is not excluded, so in Bearbeiten mode a save that keeps the current name
    ''' also finds a row.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String = "SELECT Materialgruppe
        FROM tblMaterialgruppe
        WHERE (((Materialgruppe)=@Materialgruppe) AND ((ClientID)=@ClientID))"

        Using connTemp As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using CmdTemp As SqlCommand = New SqlCommand(strSQL, connTemp)
                CmdTemp.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                CmdTemp.Parameters.AddWithValue("@Materialgruppe", UC_Materialgruppe.Content.children.Item(ControlObjects.Control).text)

                Using SqlReaderTemp As SqlDataReader = CmdTemp.ExecuteReader
                    If SqlReaderTemp.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = ControlStatus.Neu
        MATC.SelectedIndex = ControlTabItem.EditMode
        ' The fields are emptied only for a new entry; MI_Edit_Click overwrites ID and name
        ' instead, and Reset leaves the fields as they are.
        ResetFields()
    End Sub
    Private Sub ResetFields()
        Mod_Fields.SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The host page is refreshed only after at least one save or delete.
        If boolChangeData Then
            Mod_Funktionen.RefreshPageData(True, True, False)
        End If
        ' This runs whether or not anything changed.
        Mod_LockScreen.SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = ControlTabItem.Verwaltung
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stops the timer left by the previous keystroke, so only the newest one can fire.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Appending "" makes Len count a Nothing text as 0. An empty box searches with zero delay,
        ' otherwise the search waits one second. For example, typing "abc" quickly creates three
        ' timers; the first two are stopped by the next keystroke, and only the last fires, one
        ' second after "c".
        If Len(TxtSearch.Text & "") = 0 Then
            'if empty, refresh the list quick
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            'user can enter text, reload list after given sec
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire once instead of repeating the search every interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each obj In SP_Elements.Children
                Dim obj_Element As UC_ElementAssigned = obj
                ' Lowercasing both sides makes the match case-insensitive despite
                ' CompareMethod.Binary. An element stays visible when the text occurs in its title
                ' or its subtitle; for example, "hol" matches "Holz".
                If InStr(obj_Element.UC_Title.ToLower, TxtSearch.Text.ToLower, CompareMethod.Binary) > 0 Or InStr(obj_Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower, CompareMethod.Binary) > 0 Then
                    obj_Element.Visibility = Visibility.Visible
                Else
                    obj_Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = ControlStatus.Bearbeiten
        MATC.SelectedIndex = ControlTabItem.EditMode
        ' Late-bound read of the Tag list set in LoadElements, where element 0 is the ID and
        ' element 1 is the name. The same handler serves the element's MouseUp.
        UC_ID.Content.children.Item(ControlObjects.Control).text = sender.tag(0)
        UC_Materialgruppe.Content.children.Item(ControlObjects.Control).text = sender.tag(1)
    End Sub
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Materialgruppe löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0) = True Then
            Using connTemp As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' CLng turns the tagged ID into a number before it is concatenated into the
                ' DELETE, so only a number enters the statement; a non-numeric tag throws here.
                SQL.ExecuteSQLString("DELETE FROM tblMaterialgruppe WHERE MatGruppID=" & CLng(sender.tag(0)) & "", connTemp, 0, Nothing)
            End Using

            LoadElements()
            boolChangeData = True
        End If
    End Sub

    Private Async Sub SaveData()
        ' CheckBeforeSave returns message text, and an empty string means the page passed its
        ' checks.
        Dim strCheck As String = CheckBeforeSave(Me, True, False)

        If Len(strCheck) > 0 Then
            Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
        Else
            If CheckDublette() Then
                Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Materialgruppe existiert bereits.", "Ok", "", "", "", 0)
            Else
                Using connTemp As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Select Case ByteStatus
                        Case ControlStatus.Neu
                            Dim Values As New Dictionary(Of String, String)
                            ' The dictionary holds SQL literal text, so the name is wrapped in
                            ' quotes with inner quotes doubled: O'Brien becomes 'O''Brien'.
                            ' ClientID is added unquoted, as a number.
                            Values.Add("Materialgruppe", "'" & CStr(UC_Materialgruppe.Content.children.Item(ControlObjects.Control).text).Replace("'", "''") & "'")
                            Values.Add("ClientID", lngActClientID)

                            SQL.InsertInto("tblMaterialgruppe", Values, connTemp)
                        Case ControlStatus.Bearbeiten
                            Dim Values As New Dictionary(Of String, String)
                            Values.Add("Materialgruppe", "'" & CStr(UC_Materialgruppe.Content.children.Item(ControlObjects.Control).text).Replace("'", "''") & "'")

                            ' Only the name is updated, keyed by the MatGruppID that MI_Edit_Click
                            ' put into UC_ID; the stored ClientID is left as it is.
                            SQL.UpdateTable("tblMaterialgruppe", "MatGruppID", UC_ID.Content.children.Item(ControlObjects.Control).text, "", Values, connTemp)
                    End Select
                End Using

                ' The reload also resets the search box, and then the page returns to the list
                ' tab.
                LoadElements()
                MATC.SelectedIndex = ControlTabItem.Verwaltung
                boolChangeData = True
            End If
        End If
    End Sub
End Class
