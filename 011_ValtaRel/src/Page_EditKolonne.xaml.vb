' Lists, creates, renames and deletes the Kolonne entries of the current client held in
' tblPersonalkolonne. LoadElements rebuilds the list from the database and gives each entry a
' two-item tag list (KolID, name), which the edit and delete handlers read back. ByteStatus
' records whether the edit tab was opened to create (1) or to edit (2); SaveData checks for
' duplicates and then inserts or updates on that basis. A successful save or delete sets
' boolChangeData, so Abort refreshes the page data when the page closes. Typing in the search box
' restarts a timer that filters which entries are visible.
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports cyneren.base

Public Class Page_EditKolonne

    ''' <summary>
    ''' Mode of the edit tab: 1 means new and 2 means edit. CheckDublette and SaveData read it, and
    ''' with any other value the Select Case in SaveData writes nothing.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox
    ''' <summary>
    ''' A new timer replaces this one on every keystroke in the search box.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Stays True once any save or delete has happened during this page's lifetime.
    ''' </summary>
    Private boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        MATC.SelectedIndex = 0

        ' SetHandler assigns TxtSearch before LoadElements clears the search text.
        SetHandler()

        LoadElements()

    End Sub

    Private Sub SetHandler()
        ' The search box is taken to be the first child of UC_Search's content.
        TxtSearch = UC_Search.Content.children(0)

        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub

    Private Sub LoadElements()

        SP_Elements.Children.Clear()

        ' Clearing the search raises TextChanged, which queues a zero-delay search. An empty
        ' search string matches every entry, because InStr with an empty search string returns 1,
        ' so all reloaded entries show.
        UC_Search.Content.children(0).text = ""

        ' Only the current client's rows are loaded, sorted by name, so the list appears
        ' alphabetical.
        strSQL = "SELECT * FROM tblPersonalkolonne
        WHERE ClientID=@ClientID
        ORDER BY Kolonne"

        Using ObjConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, , True, True)

            Using ObjCommand As New SqlCommand(strSQL, ObjConnection)

                ObjCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using ObjDR As SqlDataReader = ObjCommand.ExecuteReader

                    Do While ObjDR.Read
                        Dim strKolonne As String = Functions.Nz(ObjDR.Item("Kolonne"))

                        Dim UC_ElementAssigned1 As New UC_ElementAssigned With {.UC_Title = strKolonne, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        '' Add MI Edit
                        Dim MI_Edit1 As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                        CType(UC_ElementAssigned1.ObjDDB, ItemsControl).Items.Add(MI_Edit1)

                        '' Add MI Delete
                        Dim MI_Delete1 As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                        CType(UC_ElementAssigned1.ObjDDB, ItemsControl).Items.Add(MI_Delete1)

                        '' Add Events
                        Dim List As New List(Of String)
                        ' Index 0 holds KolID and index 1 holds the name. The same list instance
                        ' is shared by both menu items and the entry, and every handler reads
                        ' sender.tag(0) and sender.tag(1).
                        List.Add(ObjDR.Item("KolID"))
                        List.Add(Functions.Nz(ObjDR.Item("Kolonne")))

                        MI_Edit1.Tag = List
                        MI_Delete1.Tag = List

                        UC_ElementAssigned1.Tag = List
                        AddHandler MI_Edit1.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete1.Click, AddressOf MI_Delete_Click

                        ' Clicking the entry itself opens it for editing, just like the Editieren
                        ' menu item.
                        AddHandler UC_ElementAssigned1.MouseUp, AddressOf MI_Edit_Click

                        SP_Elements.Children.Add(UC_ElementAssigned1)

                    Loop

                End Using

            End Using

        End Using

        ' The no-data hint shows only when the client has no rows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Hidden
        End If

        ' The count covers all loaded entries, including ones the search has hidden.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        ' Answering Nein leaves the data and the list untouched.
        If Await ShowMessageBox(CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein") = False Then

            Exit Sub

        Else

            Using ObjConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, , True, True)

                ' A Kolonne that still has rows in vw_Personaldaten for this client counts as in
                ' use and is not deleted.
                Dim strSQL As String = "SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID"

                Using ObjCommand As New SqlCommand(strSQL, ObjConnection)

                    ObjCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ObjCommand.Parameters.AddWithValue("@KolID", sender.tag(0))

                    Using ObjDR As SqlDataReader = ObjCommand.ExecuteReader

                        If ObjDR.HasRows = False Then

                            ' The DELETE is keyed by KolID alone, with tag(0) converted by CLng.
                            ' The client restriction comes from the check above.
                            SQL.ExecuteSQLString("DELETE FROM tblPersonalkolonne WHERE KolID=" & CLng(sender.tag(0)), ObjConnection)
                            boolChangeData = True

                        Else

                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.")

                        End If


                    End Using

                End Using

            End Using


            ' The list is reloaded after both a deletion and a refusal.
            LoadElements()

        End If

    End Sub

    ''' <summary>
    ''' The name is matched within the current client; when editing, the row being edited is not
    ''' counted.
    ''' </summary>
    Private Function CheckDublette()

        Dim strSQL As String = "SELECT tblPersonalKolonne.Kolonne
        FROM tblPersonalKolonne
        WHERE (((tblPersonalKolonne.Kolonne)=@Kolonne) AND ((tblPersonalKolonne.ClientID)=@ClientID) AND tblPersonalKolonne.KolID<>@KolID)"

        Using ObjConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, , True, True)

            Using ObjCommand As New SqlCommand(strSQL, ObjConnection)

                ObjCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ObjCommand.Parameters.AddWithValue("@Kolonne", UC_Kolonne.Content.children(0).text)
                ' When editing, the row's own ID is excluded so that an unchanged name is not
                ' reported as a duplicate. For example, editing ID 7 named Lager flags only other
                ' rows named Lager. When creating, KolID<>0 excludes no row with a nonzero ID.
                ObjCommand.Parameters.Add("@KolID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)

                Using ObjDR As SqlDataReader = ObjCommand.ExecuteReader

                    If ObjDR.HasRows Then

                        Return True

                    End If

                End Using

            End Using

        End Using

        Return False

    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ' The mode must be set before saving, because SaveData picks insert or update from it.
        ByteStatus = 1

        MATC.SelectedIndex = 1

        ResetFields()

    End Sub

    Private Sub ResetFields()

        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        If boolChangeData = True Then

            ' Page data is refreshed only if a save or delete happened here.
            RefreshPageData(True, True, False)

        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)

        ' Returns to the list tab without saving the edit fields.
        MATC.SelectedIndex = 0

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Stopping the pending timer restarts the countdown, so the filter runs once typing
        ' pauses.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        ' Nach Ende der Eingabe soll die Abfrage beginnen ========================================================

        If Len(TxtSearch.Text & "") = 0 Then

            ' An empty box uses a zero interval, so clearing the search shows all entries at the
            ' next dispatcher pass instead of after a second.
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

        ' The Tick handler is attached to the new timer after Start. It still runs because the
        ' tick is dispatched on this same UI thread only after this method returns.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping the timer here keeps it from firing again every interval.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        Search()

    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            For Each Kolonne As UC_ElementAssigned In SP_Elements.Children

                ' The match is a case-insensitive substring test on title or subtitle. Hidden
                ' entries still take up their space in the StackPanel.
                If InStr(Kolonne.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(Kolonne.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then

                    Kolonne.Visibility = Visibility.Visible

                Else

                    Kolonne.Visibility = Visibility.Hidden

                End If

            Next

        End If

    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        ' UC_ID keeps the KolID for CheckDublette and for the UPDATE in SaveData.
        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Kolonne.Content.children(0).text = sender.tag(1)

    End Sub

    Private Async Sub SaveData()

        ' CheckBeforeSave returns an empty string when the fields pass its checks, and otherwise
        ' returns the text of the message.
        Dim strError As String = CheckBeforeSave(Me)

        If Len(strError) > 0 Then

            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError)

            Exit Sub

        Else

            If CheckDublette() Then

                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kolonne/Abteilung existiert bereits.")

                Exit Sub

            Else

                Using ObjConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, , True, True)

                    Select Case ByteStatus

                        Case 1

                            Dim Felder As New Dictionary(Of String, String)

                            ' Single quotes are doubled before the name is wrapped in quotes. For
                            ' example, O'Neil becomes 'O''Neil'.
                            Felder.Add("Kolonne", "'" & Replace(CStr(UC_Kolonne.Content.children(0).text), "'", "''") & "'")
                            ' The client ID is stored in the string dictionary as text.
                            Felder.Add("ClientID", lngActClientID)

                            SQL.InsertInto("tblPersonalkolonne", Felder, ObjConnection)

                        Case 2

                            Dim Felder As New Dictionary(Of String, String)

                            Felder.Add("Kolonne", "'" & Replace(CStr(UC_Kolonne.Content.children(0).text), "'", "''") & "'")


                            ' Only the name is updated, in the row whose KolID is in UC_ID.
                            ' ClientID is left as it was.
                            SQL.UpdateTable("tblPersonalkolonne", "KolID", UC_ID.Content.children(0).text, "", Felder, ObjConnection)

                    End Select

                End Using

                ' The list is reloaded so the new or renamed entry appears in sorted order before
                ' switching back to the list tab.
                LoadElements()

                MATC.SelectedIndex = 0

                ' Tells Abort to refresh the page data when the page closes; a delete sets this
                ' flag as well.
                boolChangeData = True

            End If

        End If

    End Sub

End Class
