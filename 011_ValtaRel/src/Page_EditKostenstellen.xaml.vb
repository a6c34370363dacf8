' Shows the cost centres (tblVerwKostenstelle) of the current client and year as a list of
' clickable entries, and lets the user add, edit, soft-delete and filter them. The tab control
' MATC switches between the list (index 0) and the input form (index 1). ByteStatus carries the
' mode from the click handlers to SaveData: 1 from btnNew_Click means insert, 2 from MI_Edit_Click
' means update. Every save or delete rebuilds the list through LoadElements, which boolLoading and
' boolReloadPending guard against overlapping runs. Typing in the search box filters the built
' entries in place after a short delay, without querying the database again.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows.Threading
Public Class Page_EditKostenstellen
    ''' <summary>
    ''' Form mode read by SaveData: 0 until a new or edit action, 1 insert, 2 update.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Set after a successful save so that Abort knows the surrounding page data must be refreshed.
    ''' </summary>
    Dim boolChangeData As Boolean = False
    Dim boolLoading As Boolean = False
    ''' <summary>
    ''' Records that a reload was asked for while one was running, so exactly one more run follows
    ''' it.
    ''' </summary>
    Dim boolReloadPending As Boolean = False
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The page always opens on the list tab.
        MATC.SelectedIndex = 0

        SetHandler()

        ' Queued on the dispatcher, so the list is built only after initialization has finished.
        Dispatcher.InvokeAsync(Sub()
                                   LoadElements()
                               End Sub)
    End Sub
    Private Sub SetHandler()
        ' Assumes the search control's content is a panel whose first child is the TextBox.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        ' DoEvents in the read loop can pump a message that calls LoadElements again; instead of
        ' clearing the half-built list, that call only flags a follow-up reload.
        If boolLoading Then
            boolReloadPending = True
            Exit Sub
        End If
        boolLoading = True
        SP_Elements.Children.Clear()
        ' Clearing the search text raises TextChanged, which starts a zero-interval timer, so the
        ' new entries start out unfiltered.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblVerwKostenstelle
        WHERE ClientID=@ClientID AND [Year]=@Year AND IsDeleted=0
        ORDER BY VerwKostenstBeschreib"

        Try
        Using sqlConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using sqlComm As New SqlCommand(strSQL, sqlConn)
                sqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                sqlComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using reader = sqlComm.ExecuteReader
                    While reader.Read
                        Dim strEinheiten As String
                        Dim strName As String
                        Dim UC_Element As UC_ElementAssigned
                        ' The subtitle text is also searched, so typing "500" finds an entry shown
                        ' as "Budget: 500".
                        strEinheiten = "Budget: " & reader.Item("Budget")
                        strName = reader.Item("VerwKostenstCode") & " | " & reader.Item("VerwKostenstBeschreib")

                        UC_Element = New UC_ElementAssigned With {.UC_Title = strName,
                                                                    .UC_SubTitle = strEinheiten,
                                                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                    .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                    .UC_IsEditDDBVisibility = Visibility.Visible,
                                                                    .UC_DDBEditText = "Bearbeiten",
                                                                    .UC_ShowMouseOverEffect = True}
                        Dim ddb = CType(UC_Element.ObjDDB, ItemsControl)

                        Dim objMI_Edit = New MenuItem With {.Header = "Editieren"}
                        objMI_Edit.Template = FindResource("Template_DDBMenuItem_Edit")
                        ddb.Items.Add(objMI_Edit)

                        Dim objMI_Delete = New MenuItem With {.Header = "Löschen"}
                        objMI_Delete.Template = FindResource("Template_DDBMenuItem_Delete")
                        ddb.Items.Add(objMI_Delete)

                        ' Tag layout shared with the click handlers: 0 = ID, 1 = code, 2 =
                        ' description, 3 = budget. The same list is attached to both menu items
                        ' and to the entry itself.
                        Dim alstTag = New List(Of String)
                        alstTag.Add(reader.Item("VerwKostenstID"))
                        alstTag.Add(reader.Item("VerwKostenstCode"))
                        alstTag.Add(reader.Item("VerwKostenstBeschreib"))
                        alstTag.Add(reader.Item("Budget"))
                        objMI_Edit.Tag = alstTag
                        objMI_Delete.Tag = alstTag
                        UC_Element.Tag = alstTag

                        AddHandler objMI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler objMI_Delete.Click, AddressOf MI_Delete_Click
                        ' Clicking anywhere on the entry opens it for editing, the same as the
                        ' Edit menu item, because its Tag has the same layout.
                        AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click
                        SP_Elements.Children.Add(UC_Element)

                        ' Processes pending window messages after each row, so the UI keeps
                        ' responding while a long result is read.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using
        Finally
            ' In Finally, so a failed query does not leave the guard set and block every later
            ' reload.
            boolLoading = False
        End Try

        ' Runs only after the guard is released, so the queued run is not itself turned away as
        ' re-entrant.
        If boolReloadPending Then
            boolReloadPending = False
            Dispatcher.InvokeAsync(Sub()
                                       LoadElements()
                                   End Sub)
        End If

        ' The no-data placeholder and the count reflect all loaded rows, not only those the
        ' current search shows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The record is deleted only if the user confirms.
        Dim Result As Boolean = Await ShowMessageBox(CurrentWindow, "Kostenstelle löschen", "Möchten Sie wirklich diese Kostenstelle löschen?", "Ja", "Nein", "", "", 0)

        If Result Then
            Dim connSQL = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)

            Using connSQL
                ' Marks the row as deleted rather than removing it. LoadElements filters on
                ' IsDeleted=0, so the row disappears from the list.
                cyneren.base.SQL.ExecuteSQLString("UPDATE tblVerwKostenstelle SET IsDeleted = 1 WHERE VerwkostenstID=" & sender.tag(0) & "", connSQL, 0, Nothing)
            End Using

            Dispatcher.InvokeAsync(Sub()
                                       LoadElements()
                                   End Sub)
        End If
    End Sub
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 2 makes SaveData update the row whose ID is placed in UC_ID below.
        ByteStatus = 2
        MATC.SelectedIndex = 1

        '#### SetData to Fields ####
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_VerwKostenstCode.Content.children(0).text = sender.tag(1)
        UC_Beschreibung.Content.children(0).text = sender.tag(2)
        UC_Budget.Content.children(0).text = sender.tag(3)
    End Sub
    Private Async Sub SaveData()
        ' A non-empty result is the validation message; it is shown, and nothing is written.
        Dim strCheck As String = CheckBeforeSave(Me, True, False)
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using connSQL = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' Any other ByteStatus, such as 0, writes nothing but still reloads the list and
            ' returns to it.
            Select Case ByteStatus
                Case 1
                    ' Text values are wrapped in single quotes with embedded quotes doubled, so
                    ' O'Neil becomes 'O''Neil'. The numeric values are passed unquoted.
                    Dim Wertepaar = New Dictionary(Of String, String) From {
                    {"VerwKostenstCode", "'" & Replace(UC_VerwKostenstCode.Content.children(0).text, "'", "''") & "'"},
                    {"VerwKostenstBeschreib", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'"},
                    {"Budget", "'" & Replace(UC_Budget.Content.children(0).text, "'", "''") & "'"},
                    {"ClientID", lngActClientID},
                    {"Year", lngActYear},
                    {"MandantID", 1},
                    {"Art", 1}
                }

                    cyneren.base.SQL.InsertInto("tblVerwKostenstelle", Wertepaar, connSQL)
                Case 2
                    Dim Wertepaar = New Dictionary(Of String, String) From {
                    {"VerwKostenstCode", "'" & Replace(UC_VerwKostenstCode.Content.children(0).text, "'", "''") & "'"},
                    {"VerwKostenstBeschreib", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'"},
                    {"Budget", "'" & Replace(UC_Budget.Content.children(0).text, "'", "''") & "'"}
                }

                    ' The key comes from the hidden ID field filled by MI_Edit_Click; CLng throws
                    ' if that field does not hold a number.
                    cyneren.base.SQL.UpdateTable("tblVerwKostenstelle", "VerwKostenstID", CLng(UC_ID.Content.children(0).text), "", Wertepaar, connSQL)
            End Select
        End Using

        Dispatcher.InvokeAsync(Sub()
                                   LoadElements()
                               End Sub)

        ' Returns to the list while the queued reload rebuilds it.
        MATC.SelectedIndex = 0

        boolChangeData = True
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 1 makes SaveData insert a new row with the current client and year.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        ResetFields()
    End Sub
    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Refreshes the surrounding page only if this page saved something, and then releases its
        ' lock.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    ''' <summary>
    ''' Leaves the form without saving; ByteStatus and the field contents remain until the next new
    ''' or edit action.
    ''' </summary>
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the previous timer on every keystroke debounces the search, so it runs once,
        ' one second after the last keystroke.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' An emptied box uses a zero interval, so all entries reappear at once.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()

        ' Each timer is new and gets exactly one Tick handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopped on its first tick, so the search runs once per timer.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each element In SP_Elements.Children
                ' Case-insensitive substring match on title or subtitle. An empty search text
                ' makes InStr return 1, so every entry is shown.
                If InStr(CType(element, UC_ElementAssigned).UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(CType(element, UC_ElementAssigned).UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    CType(element, UC_ElementAssigned).Visibility = Visibility.Visible
                Else
                    CType(element, UC_ElementAssigned).Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
End Class
