' Shows the current client's tours from tblWDTouren as colored list elements, filters them by
' search text, and lets the user create, edit or delete a tour. Page_Initialized wires the search
' box and calls LoadElements, which builds one element per row and stores that row's values in a
' list shared through the Tag of the element and its menu items. MI_Edit_Click copies that list
' into the edit fields. ByteStatus carries the mode from btnNew_Click or MI_Edit_Click to
' SaveData, which inserts or updates and then reloads the list. MATC index 0 is the list view and
' index 1 the edit view.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base

Public Class SubPage_EditTourenzuweisung
    ''' <summary>
    ''' Mode for SaveData: 1 inserts, 2 updates. At 0 no branch matches, so SaveData writes nothing
    ''' but still reloads and returns to the list.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box. Each keystroke replaces it with a new instance.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer()

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub
    Private Sub SetHandler()
        ' Takes the first child of UC_Search's content and assigns it to a TextBox variable, so
        ' that child must be a TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Clearing the search text raises TextChanged, which queues a zero-interval search. It
        ' runs after this method finishes and shows every rebuilt element, so a reload also resets
        ' the filter.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblWDTouren
        WHERE ClientID=@ClientID
        ORDER BY TourNr"

        Using dbConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using dbCmd As New SqlClient.SqlCommand(strSQL, dbConn)
                dbCmd.Parameters.Add("@ClientID", System.Data.SqlDbType.Int).Value = lngActClientID
                Using dbReader As SqlClient.SqlDataReader = dbCmd.ExecuteReader()
                    While dbReader.Read
                        'Daten aus DB holen
                        Dim lngTourID As Integer = dbReader("TourID")
                        ' Nz with Nothing turns a null TourNr or TourKM into 0 and a null name or
                        ' remark into Nothing.
                        Dim lngTourNummer As Integer = Functions.Nz(dbReader("TourNr"), Nothing)
                        Dim strTourName As String = Functions.Nz(dbReader("TourName"), Nothing)
                        Dim dblKM As Double = Functions.Nz(dbReader("TourKM"), Nothing)
                        Dim strTourBemerk As String = Functions.Nz(dbReader("TourBemerk"), Nothing)
                        Dim strTourFarbe As String = Functions.Nz(dbReader("Farbe"), "#8e8e93")

                        'Anzuzeigende Werte setzen
                        Dim strTitle As String = strTourName & " (" & lngTourNummer & ")"
                        Dim strSubTitle As String = strTourBemerk
                        Dim objColor As Media.SolidColorBrush = New BrushConverter().ConvertFromString(If(strTourFarbe, "#8e8e93"))

                        'Element erzeugen und anzeigen
                        Dim UC_Element As New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .UC_SubTitle = strSubTitle,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ElementBackground = objColor,
                            .UC_ShowMouseOverEffect = True
                        }
                        With UC_Element.ObjDDB
                            Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                            .Items.Add(MI_Edit)
                            Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                            .Items.Add(MI_Delete)

                            ' Index order is a contract: 0 ID, 1 number, 2 name, 3 km, 4 remark, 5
                            ' color. MI_Edit_Click and MI_Delete_Click read these positions. Add
                            ' converts each value to a string.
                            Dim strTags As New List(Of String)
                            strTags.Add(lngTourID)
                            strTags.Add(lngTourNummer)
                            strTags.Add(strTourName)
                            strTags.Add(dblKM)
                            strTags.Add(strTourBemerk)
                            strTags.Add(strTourFarbe)

                            MI_Edit.Tag = strTags
                            MI_Delete.Tag = strTags
                            UC_Element.Tag = strTags

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' Releasing the mouse over the element body also opens the editor. The
                            ' sender is then the element, whose Tag is the same list.
                            AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click

                            SP_Elements.Children.Add(UC_Element)
                        End With
                    End While
                End Using
            End Using
        End Using

        'Prüfen, ob SP_Elements leer ist und UC_NoData, sowie Anzahl entsprechend anzeigen.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' The count is taken right after loading, while the search text is empty, so it counts all
        ' tours.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Sets insert mode, switches to the edit view and clears the fields left from an earlier
        ' edit.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub
    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Page data is refreshed only if a save happened on this page.
        If boolChangeData Then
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

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        ' An empty box searches on the next dispatcher pass. Otherwise the search waits one second
        ' after the last keystroke. Each new timer gets exactly one Tick handler.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()

        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(ByVal sender As Object, ByVal e As EventArgs)
        ' Stopping here makes each timer tick only once.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            ' Each child is cast to UC_ElementAssigned, the only type LoadElements adds.
            For Each UC_Element As UC_ElementAssigned In SP_Elements.Children
                ' This is a case-insensitive substring match on title or subtitle. Appending ""
                ' protects against a Nothing subtitle. An empty search string makes InStr return
                ' 1, so every element is shown.
                If InStr(UC_Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                    InStr((UC_Element.UC_SubTitle & "").ToLower, TxtSearch.Text.ToLower) > 0 Then

                    UC_Element.Visibility = Visibility.Visible
                Else
                    UC_Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        Dim dlgColor As New Forms.ColorDialog()
        Dim result As Boolean? = dlgColor.ShowDialog()

        If result Then
            ' A pick whose color name is Black leaves the background unchanged. FromRgb drops
            ' alpha, so the brush is opaque.
            If dlgColor.Color.Name <> "Black" Then
                btnColor.Background = New SolidColorBrush(Color.FromRgb(dlgColor.Color.R, dlgColor.Color.G, dlgColor.Color.B))
            End If
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If (Await ShowMessageBox(CurrentWindow, "Tour löschen", "Möchten Sie wirklich diese Tour löschen?", "Ja", "Nein", "", "", 0)) = False Then Exit Sub

        Using dbConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The ID is Tag index 0 of the clicked menu item. After deleting, the list is rebuilt
            ' from the database.
            SQL.ExecuteSQLString("DELETE FROM tblWDTouren WHERE TourID=" & CLng(sender.tag(0)) & "", dbConn, 0, Nothing)
        End Using

        LoadElements()
    End Sub
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2

        MATC.SelectedIndex = 1
        ' The ID field is what SaveData later uses as the update key.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_TourNr.Content.children(0).text = sender.tag(1)
        UC_Tourname.Content.children(0).text = sender.tag(2)
        UC_Km.Content.children(0).text = sender.tag(3)
        UC_Bemerkung.Content.children(0).text = sender.tag(4)

        ' An empty stored color clears the button background. Otherwise the string is parsed the
        ' same way LoadElements does.
        If Len(sender.tag(5)) > 0 Then
            Dim objColor As Media.SolidColorBrush = New BrushConverter().ConvertFromString(sender.tag(5))
            btnColor.Background = objColor
        Else
            btnColor.Background = Nothing
        End If
    End Sub

    Private Async Sub SaveData()
        ' A non-empty message from CheckBeforeSave stops the save and is shown to the user.
        Dim strCheckMsg = CheckBeforeSave(Me, True, False)
        If Len(strCheckMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckMsg, "Ok", "", "", "", 0)
        Else
            Using dbconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Select Case ByteStatus
                    Case 1 'Neuanlage
                        ' Text values are wrapped in quotes with inner quotes doubled, so O'Neil
                        ' becomes 'O''Neil'. ClientID goes in unquoted. Farbe stores the brush's
                        ' #AARRGGBB text, which BrushConverter reads back in LoadElements.
                        Dim strFields As New Dictionary(Of String, String) From {
                            {"TourNr", "'" & Replace(UC_TourNr.Content.children(0).text, "'", "''") & "'"},
                            {"TourName", "'" & Replace(UC_Tourname.Content.children(0).text, "'", "''") & "'"},
                            {"TourKM", "'" & Replace(UC_Km.Content.children(0).text, "'", "''") & "'"},
                            {"TourBemerk", "'" & Replace(UC_Bemerkung.Content.children(0).text, "'", "''") & "'"},
                            {"ClientID", lngActClientID},
                            {"Farbe", "'" & btnColor.Background.ToString & "'"}
                        }
                        SQL.InsertInto("tblWDTouren", strFields, dbconn)
                    Case 2 'Überarbeitung
                        Dim strFields As New Dictionary(Of String, String) From {
                            {"TourNr", "'" & Replace(UC_TourNr.Content.children(0).text, "'", "''") & "'"},
                            {"TourName", "'" & Replace(UC_Tourname.Content.children(0).text, "'", "''") & "'"},
                            {"TourKM", "'" & Replace(UC_Km.Content.children(0).text, "'", "''") & "'"},
                            {"TourBemerk", "'" & Replace(UC_Bemerkung.Content.children(0).text, "'", "''") & "'"},
                            {"Farbe", "'" & btnColor.Background.ToString & "'"}
                        }
                        ' The row is matched by the TourID shown in UC_ID. ClientID is left
                        ' unchanged on update.
                        SQL.UpdateTable("tblWDTouren", "TourID", UC_ID.Content.children(0).text, "", strFields, dbconn)
                End Select
            End Using
            ' Reloads the list so the saved values appear, then returns to the list view. It also
            ' marks the page as changed for Abort.
            LoadElements()
            MATC.SelectedIndex = 0
            boolChangeData = True
        End If
    End Sub

    ''' <summary>
    ''' Becomes True after any save and stays True. Abort reads it to decide whether to refresh page
    ''' data.
    ''' </summary>
    Dim boolChangeData As Boolean = False
End Class
