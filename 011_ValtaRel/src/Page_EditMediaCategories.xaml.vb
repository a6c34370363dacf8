Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports MahApps.Metro.Controls

''' <summary>
''' Page that lists the media categories of the current client and module and lets the user create,
''' rename or delete them. Tab 0 of MATC shows the list and tab 1 shows the edit form.
''' </summary>
Public Class Page_EditMediaCategories
    ' Status analog PageSettings
    Dim ByteStatus As Byte = 0 ' 0-Normal, 1-Neu, 2-Bearbeiten
    ''' <summary>
    ''' Set in SetHandler from the search control, and Search exits while it is still Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced on every keystroke, so only the last keystroke's timer ever ticks.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0 ' Standardmäßig die Ansicht_Verwaltung anzeigen
        ' The handler is attached before LoadElements clears the search box. If that clearing
        ' changes the text, it raises TextChanged and the filter is reapplied to the reloaded
        ' list.
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' Late-bound, so it assumes the first child of the search control's content is a TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ' Informationen zur Kategorien laden
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT *
        FROM tblDragAndDropDocCategory
        WHERE DBObjectMenuID=@MenuID AND ClientID=@ClientID
        ORDER BY DocCatName"
        Using mycn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mycmd As New SqlCommand(strSQL, mycn)
                mycmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' Categories are scoped by the menu ID of the current module and by the client.
                mycmd.Parameters.AddWithValue("@MenuID", GetActMenuID(strActModul))
                Using myconnectedReader = mycmd.ExecuteReader
                    While myconnectedReader.Read
                        ' The media count is queried per row on the same connection. It feeds the
                        ' subtitle and tag index 2, which MI_Delete_Click uses to decide whether
                        ' to add the warning text.
                        Dim lngAnzahl = DragAndDrop.GetCatAnzahl(myconnectedReader!DocCatID, mycn)

                        Dim strAnzahl = "Medien in dieser Kategorie: " & lngAnzahl
                        Dim strKat As String = myconnectedReader!DocCatName

                            Dim uc As New UC_ElementAssigned With {.UC_Title = strKat,
                                .UC_SubTitle = strAnzahl,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_DDBEditText = "Bearbeiten",
                                .UC_ShowMouseOverEffect = True}
                            Dim ObjDDB = uc.ObjDDB
                            Dim MI_Edit = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                            ObjDDB.Items.Add(MI_Edit)
                            Dim MI_Delete = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                            ObjDDB.Items.Add(MI_Delete)
                            ' The shared tag list holds the ID at index 0, the name at index 1 and
                            ' the media count at index 2, all stored as strings. MI_Edit_Click and
                            ' MI_Delete_Click read it by these indexes, so the order must not
                            ' change.
                            Dim List As New List(Of String)
                            List.Add(myconnectedReader!DocCatID)
                            List.Add(myconnectedReader!DocCatName)
                            List.Add(lngAnzahl)
                            MI_Edit.Tag = List
                            MI_Delete.Tag = List
                            uc.Tag = List
                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' A MouseUp anywhere on the element opens the edit form, just as the
                            ' Editieren menu item does.
                            AddHandler uc.MouseUp, AddressOf MI_Edit_Click

                        SP_Elements.Children.Add(uc)
                    End While
                End Using
            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' Counts every loaded element, including ones the search has collapsed.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ' Dublette überprüfen
    Private Function CheckDublette()
        ' Finds another category in the same menu and client with the entered name, excluding the
        ' ID given in @DocCatID.
        Dim strSQL = "SELECT tblDragAndDropDocCategory.DocCatName
        FROM tblDragAndDropDocCategory
        WHERE (((tblDragAndDropDocCategory.DBObjectMenuID)=@MenuID) AND ((tblDragAndDropDocCategory.ClientID)=@ClientID) AND tblDragAndDropDocCategory.DocCatID<>@DocCatID)
        GROUP BY tblDragAndDropDocCategory.DocCatName
        HAVING (((tblDragAndDropDocCategory.DocCatName)=@Kategorie))"
        Using mycn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mycmd As New SqlCommand(strSQL, mycn)
                mycmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                mycmd.Parameters.AddWithValue("@MenuID", GetActMenuID(strActModul))
                mycmd.Parameters.AddWithValue("@Kategorie", UC_Kategorie.Content.children(0).text)
                ' In edit mode the edited category is excluded, so saving an unchanged name is not
                ' reported as a duplicate. For a new category the parameter is 0.
                mycmd.Parameters.Add("@DocCatID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)

                Using myconnectedReader = mycmd.ExecuteReader
                    ' Wenn es mindestens eine Datenzeile gibt ...
                    If myconnectedReader.HasRows Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        End Using
    End Function
    ' Neue Kategorie hinzufügen Status 1 
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Status 1 makes SaveData insert a new row.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        ' Clears the fields on the create/edit tab before a new entry.
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        'Beim Abbruch Scrennpool wieder freigeben!
        RefreshSingleFlexiColumn()
        ' Releases the lock for the current module and page.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the list without saving. ByteStatus keeps its last value until New or Edit
        ' sets it again.
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    ' Zur Edit Controle wechseln mit dem ausgewählten Dataset, Status 2 Bearbeiten
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Status 2 makes SaveData update the row whose ID is placed in UC_ID here. That ID is also
        ' what lets CheckDublette skip this row.
        ByteStatus = 2
        MATC.SelectedIndex = 1
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Kategorie.Content.children(0).text = sender.tag(1)
    End Sub
    ' Suche incl Timer
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' The pending timer is stopped so an earlier keystroke cannot trigger a search.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            ' An empty box filters at once with a zero interval. Any other text waits one second,
            ' so typing four letters quickly runs Search once, one second after the last letter.
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' Attaching the handler after Start still works, because the tick is raised later on the
        ' dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub
    Private Sub Search()
        ' Wenn Suchfeld nicht existiert abbrechen
        If IsNothing(TxtSearch) Then Exit Sub

        ' Alle Feldelemente durchgehen und Suchtext darauf überprüfen ob er als Teil vorkommt
        For Each UC_Element As UC_ElementAssigned In SP_Elements.Children
            ' Case-insensitive substring match on title and subtitle. The subtitle contains
            ' "Medien in dieser Kategorie: N", so searching for "medien" matches every element,
            ' and searching for "3" matches any category with 3 in its count.
            If InStr(UC_Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UC_Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                UC_Element.Visibility = Visibility.Visible
            Else
                UC_Element.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub
    ' Löschvorgang mit Sicherheitsabfrage (SaveDialog)
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The tag count is a string compared late-bound with 0, so "2" takes the warning branch
        ' and "0" takes the plain one.
        If sender.tag(2) > 0 Then ' Abfrage ob in Kategorie noch Medien vorhanden sind
            If Await ShowMessageBox(CurrentWindow, "Kategorie löschen", "Möchten Sie die Kategorie " & sender.tag(1) & " wirklich löschen?" & vbNewLine &
            "ACHTUNG: In dieser Kategorie befinden sich Medien. Diese sind dann nur noch unter der Kategorie 'Alle' oder 'Ohne' sichtbar.", "Ja", "Nein") Then
                Using mycn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    ' The category row is removed first. Then the media rows in tblDragAndDrop
                    ' that carry the deleted DocCatID are set to -1, which the message describes
                    ' as visible only under 'Alle' or 'Ohne'.
                    SQL.ExecuteSQLString("DELETE FROM tblDragAndDropDocCategory WHERE DocCatID=" & CLng(sender.tag(0)) & "", mycn)
                    Dim dic As New Dictionary(Of String, String) From {{"DocCatID", -1}}
                    SQL.UpdateTable("tblDragAndDrop", "DocCatID", sender.tag(0), "", dic, mycn)
                End Using
                ' Reloading rebuilds the list and recounts after the deletion.
                LoadElements()
            End If
        Else
            ' Same deletion without the media warning, since the count shown for this category was
            ' zero.
            If Await ShowMessageBox(CurrentWindow, "Kategorie löschen", "Möchten Sie die Kategorie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein") Then
                Using mycn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    SQL.ExecuteSQLString("DELETE FROM tblDragAndDropDocCategory WHERE DocCatID=" & CLng(sender.tag(0)) & "", mycn)
                    Dim dic As New Dictionary(Of String, String) From {{"DocCatID", -1}}
                    SQL.UpdateTable("tblDragAndDrop", "DocCatID", sender.tag(0), "", dic, mycn)
                End Using
                LoadElements()
            End If
        End If
    End Sub
    ' Speichern und SaveDialog
    Private Async Sub SaveData()
        ' Plausibility errors are reported first; the duplicate query runs only when
        ' CheckBeforeSave returns an empty message.
        Dim strMsg = CheckBeforeSave(Me)
        If strMsg <> "" Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMsg)
        ElseIf CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.")
        Else
            Using mycn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                Select Case ByteStatus
                    Case 1
                        Dim dic As New Dictionary(Of String, String)
                        ' The name goes in as SQL text, so it is wrapped in quotes with inner
                        ' apostrophes doubled: Kunde's becomes 'Kunde''s'.
                        dic.Add("DocCatName", "'" & Replace(UC_Kategorie.Content.children(0).text, "'", "''") & "'")
                        dic.Add("ClientID", lngActClientID)
                        dic.Add("DBObjectMenuID", GetActMenuID(strActModul))

                        ' The new row takes the current client and the module's menu ID, matching
                        ' the filter LoadElements uses.
                        SQL.InsertInto("tblDragAndDropDocCategory", dic, mycn)
                    Case 2

                        Dim dic As New Dictionary(Of String, String)
                        dic.Add("DocCatName", "'" & Replace(UC_Kategorie.Content.children(0).text, "'", "''") & "'")
                        dic.Add("DBObjectMenuID", GetActMenuID(strActModul))
                        ' The update is keyed on the ID in UC_ID and rewrites the name and menu
                        ' ID. ClientID is left unchanged.
                        SQL.UpdateTable("tblDragAndDropDocCategory", "DocCatID", UC_ID.Content.children(0).text, "", dic, mycn)

                End Select
            End Using
            ' Reloading shows the saved name and sorts it into place before switching back to the
            ' list tab.
            LoadElements()
            MATC.SelectedIndex = 0 ' Tabcontrol 1 anzeigen
        End If
    End Sub
End Class
