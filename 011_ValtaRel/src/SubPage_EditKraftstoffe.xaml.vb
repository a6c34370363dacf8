' Lists the Kraftstoff records of tblKraftstoffe for the current client and year, and lets the
' user filter, create, rename and delete them. LoadElements builds one UC_ElementAssigned per row.
' Each element carries Edit and Delete menu items, and all three are tagged with the same two-item
' list (ID, name) that the click handlers read back. btnNew_Click sets ByteStatus to 1 and
' MI_Edit_Click sets it to 2, and SaveData uses that value to choose between insert and update.
' Typing in the search box restarts a DispatcherTimer that filters the visible elements when it
' ticks.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Microsoft.Win32

Public Class SubPage_EditKraftstoffe
    ''' <summary>
    ''' Save mode: 0 before any choice, 1 for create, 2 for edit. SaveData's Select Case acts only
    ''' on 1 or 2, so with 0 a save writes nothing but still reloads the list.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new instance on every keystroke in TxtSearch_TextChanged, so only the latest
    ''' instance can tick.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer

#Region "Page Events"
    ''' <summary>
    ''' Set only after a successful save, so that Abort refreshes the page data only when something
    ''' actually changed.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' Selects the list tab first, then wires the search box, so the filter handler is in place
    ''' before LoadElements clears the search text.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

#End Region

#Region "Window Functions"

    Private Sub SetHandler()
        ' Assumes the first child of UC_Search's content is the TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Starts each reload unfiltered. If the box held text, this raises TextChanged, and the
        ' zero-interval timer then shows every element.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblKraftstoffe
        WHERE ClientID=@ClientID AND Year=@Year
        ORDER BY Kraftstoff"
        ' Filters by the global client and year and sorts by name, so the list order is
        ' alphabetical.
        Using Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd As New SqlCommand(strSQL, Con)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    While Reader.Read = True
                        Dim Bezeichnung As String = Nz(Reader("Kraftstoff"), Nothing)


                        Dim UC_Element As UC_ElementAssigned = New UC_ElementAssigned With {.UC_Title = Bezeichnung, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        Dim CCMenuItems As ItemsControl = UC_Element.ObjDDB

                        Dim Item_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                        CCMenuItems.Items.Add(Item_Edit)

                        Dim Item_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                        CCMenuItems.Items.Add(Item_Delete)

                        ' Index 0 holds KraftstoffID and index 1 holds the name. MI_Edit_Click and
                        ' MI_Delete_Click read them as sender.tag(0) and sender.tag(1).
                        Dim SearchValue As New List(Of String)
                        SearchValue.Add(Reader("KraftstoffID"))
                        SearchValue.Add(Nz(Reader("Kraftstoff"), Nothing))

                        Item_Edit.Tag = SearchValue
                        Item_Delete.Tag = SearchValue
                        UC_Element.Tag = SearchValue

                        AddHandler Item_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler Item_Delete.Click, AddressOf MI_Delete_Click
                        ' A mouse-up on the element itself opens it for editing, just like the
                        ' Edit menu item.
                        AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click
                        SP_Elements.Children.Add(UC_Element)
                    End While
                End Using
            End Using
        End Using

        ' Shows the placeholder and the count only after all rows are added.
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
    ''' Matches on name and ClientID only, so a name used in any year counts as existing. Returns
    ''' True on the first matching row.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL_DB As String = "SELECT Kraftstoff
        FROM tblKraftstoffe
        WHERE (((Kraftstoff)=@Kraftstoff) AND ((ClientID)=@ClientID))"
        Using Con_DB As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd_DB As New SqlCommand(strSQL_DB, Con_DB)
                Cmd_DB.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd_DB.Parameters.AddWithValue("@Kraftstoff", UC_Kraftstoff.Content.children(0).text)

                Using Reader_DB As SqlDataReader = Cmd_DB.ExecuteReader
                    If Reader_DB.HasRows = True Then
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Switches to the form tab in create mode with emptied inputs.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    ''' <summary>
    ''' Unlocks the module's lock screen whether or not data changed.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Debounces the search. Each keystroke stops the old timer and starts a new one with a
    ''' 1-second delay, or 0 seconds when the box is empty. Typing "D", "Di", "Die" within a second
    ''' therefore filters once, for "Die".
    ''' </summary>
    Private Sub TxtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()

        ' The handler is attached after Start. The first tick is dispatched later, so it is still
        ' caught.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes the search run once per timer instead of repeating every
        ' interval.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each UCElement As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring match on title or subtitle. For an empty search,
                ' InStr returns 1, so every element becomes visible.
                If InStr(UCElement.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UCElement.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UCElement.Visibility = Visibility.Visible
                Else
                    UCElement.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

#End Region

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The dialog shows the name from tag(1). Only a True answer deletes the row, by the ID in
        ' tag(0), and then reloads the list.
        Dim AwaitResult As Boolean = Await ShowMessageBox(CurrentWindow, "Kraftstoff löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0)
        If AwaitResult = True Then
            Using con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblKraftstoffe WHERE KraftstoffID=" & CLng(sender.tag(0)) & "", con, 0, Nothing)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Sets edit mode and copies the ID and name from the tag into the form. SaveData's update
    ''' later reads the ID back from UC_ID.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Kraftstoff.Content.children(0).text = sender.tag(1)
    End Sub

    ''' <summary>
    ''' Runs the general field check, then the duplicate check, and only then writes. Either failure
    ''' shows a message and leaves the form open.
    ''' </summary>
    Private Async Sub SaveData()

        'Plausibilisierung
        Dim Errormessage As String = CheckBeforeSave(Me, False, True)
        If Len(Errormessage) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", Errormessage, "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CBool(CheckDublette()) = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Der Kraftstoff existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        Else

            Using Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Select Case Me.ByteStatus
                    Case Is = 1 'Anlegen
                        Dim Attributes As New Dictionary(Of String, String)
                        ' Values go to InsertInto already written as SQL literals: text is quoted
                        ' with inner quotes doubled (Bio'X becomes 'Bio''X'), and numbers are left
                        ' bare.
                        Attributes.Add("Kraftstoff", "'" & Replace(CStr(UC_Kraftstoff.Content.children(0).text), "'", "''") & "'")
                        Attributes.Add("ClientID", lngActClientID)
                        Attributes.Add("Year", lngActYear)
                        ' A new record starts with a Literpreis of 0.
                        Attributes.Add("Literpreis", CStr(0))
                        SQL.InsertInto("tblKraftstoffe", Attributes, Con)

                        'Datensatz ergänzen
                        Dim strSQL As String = "SELECT Max(tblKraftstoffe.KraftstoffID) AS MaxvonKraftstoffID
                    FROM tblKraftstoffe
                    WHERE Kraftstoff=@Kraftstoff AND ClientID=@ClientID AND Year=@Year"
                        ' After the insert, reads back the highest KraftstoffID for this name,
                        ' client and year, which is taken as the new row. It then writes that ID
                        ' into the row's MatVerbindID.
                        Using Cmd As New SqlCommand(strSQL, Con)
                            Cmd.Parameters.AddWithValue("@Kraftstoff", CStr(UC_Kraftstoff.Content.children(0).text))
                            Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            Cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                            Using Reader As SqlDataReader = Cmd.ExecuteReader
                                While Reader.Read
                                    ' The aggregate query returns a single row, so this loop body
                                    ' runs once.
                                    Dim lngNewID As Long = Reader("MaxvonKraftstoffID")
                                    Attributes = New Dictionary(Of String, String)
                                    Attributes.Add("MatVerbindID", lngNewID)
                                    SQL.UpdateTable("tblKraftstoffe", "KraftstoffID", lngNewID, "", Attributes, Con)
                                End While
                            End Using
                        End Using

                    Case Is = 2 'Ändern

                        Dim Attributes As New Dictionary(Of String, String)
                        Attributes.Add("Kraftstoff", "'" & Replace(CStr(UC_Kraftstoff.Content.children(0).text), "'", "''") & "'")
                        ' Only the name is changed. The row is identified by the ID text that
                        ' MI_Edit_Click put into UC_ID.
                        SQL.UpdateTable("tblKraftstoffe", "KraftstoffID", UC_ID.Content.children(0).text, "", Attributes, Con)
                End Select
            End Using

            ' Reloads the list, returns to the list tab, and flags the change for Abort.
            LoadElements()
            MATC.SelectedIndex = 0
            boolChangeData = True
        End If
    End Sub

End Class
