' Lists the current client's rows from tblBauwerke as UC_ElementAssigned entries, filters them
' with a delayed search box, and lets the user add, edit or delete them on a second tab.
' Page_Initialized wires the search handler and then queues LoadElements. Each entry, with its
' edit and delete menu items, carries a tag list of BauwID, Bauwerk and Einheit. MI_Edit_Click
' copies that list into the form, and MI_Delete_Click deletes by its id. ByteStatus, set by
' btnNew_Click or MI_Edit_Click, decides whether SaveData inserts or updates, and the list is
' rebuilt after every save or delete.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports cyneren.base
Imports cyneren.base.Functions

Public Class Page_EditBestandszuweisung

    '# ByteStatus
    ' 0 ->  Anzeige
    ' 1  -> Bauobjekt hinzufügen
    ' 2  -> Bauobjekt editieren
    Private ByteStatus As Byte = 0

    ''' <summary>
    ''' Found in SetHandler as the first child of UC_Search's content; Search does nothing while it
    ''' is Nothing.
    ''' </summary>
    Private TxtSearch As TextBox
    ''' <summary>
    ''' A new timer replaces this one on every keystroke, so only the most recent one is left
    ''' running.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    Private boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        MATC.SelectedIndex = 0

        ' The handler must exist before LoadElements runs, because LoadElements clears the search
        ' text, and that raises TextChanged to show every entry.
        SetHandler()

        ' Queued on the dispatcher, so the list is filled after initialisation returns rather than
        ' inside it.
        Dispatcher.InvokeAsync(Sub()

                                   LoadElements()

                               End Sub)

    End Sub

    Private Sub SetHandler()

        ' Late-bound access that expects the first child to be a TextBox; any other control type
        ' makes the assignment fail at runtime.
        TxtSearch = UC_Search.Content.children(0)

        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub

    Private Sub LoadElements()

        ' Cleared first so that a reload after save or delete does not duplicate entries.
        SP_Elements.Children.Clear()

        ' Changing this text fires TxtSearch_TextChanged with an empty string, which schedules an
        ' immediate Search and leaves no stale filter hiding new entries.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblBauwerke
        WHERE ClientID=@ClientID
        ORDER BY Bauwerk"

        Using connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                                                             strActDatabase,
                                                             strActSQLUser,
                                                             strActSQLPassword,
                                                             5, True, True, Nothing, -1)
            Using command As New SqlCommand(strSQL, connection)
                With command.Parameters
                    .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                End With

                Using Reader = command.ExecuteReader()
                    While Reader.Read

                        ' A database null Einheit becomes Nothing here and is passed on unchanged
                        ' to the subtitle and the tag list.
                        Dim Einheit As String = Nz(Reader("Einheit"), Nothing)
                        Dim Bauwerk As String = Reader("Bauwerk")

                        Dim ElementGrid As New UC_ElementAssigned With {.UC_Title = Bauwerk,
                            .UC_SubTitle = Einheit,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True}

                        'DDB
                        With CType(ElementGrid.ObjDDB, ItemsControl)
                            Dim MI_Edit As New MenuItem With {.Header = "Editieren",
                                .Template = FindResource("Template_DDBMenuItem_Edit")}
                            .Items.Add(MI_Edit)

                            Dim MI_LED As New MenuItem With {.Header = "Löschen",
                                .Template = FindResource("Template_DDBMenuItem_Delete")}
                            .Items.Add(MI_LED)

                            ' One list instance is shared by both menu items and the entry.
                            ' Position 0 holds BauwID, 1 holds Bauwerk and 2 holds Einheit, and
                            ' the click handlers read them by these positions.
                            Dim ListTag As New List(Of String)
                            ListTag.Add(Reader("BauwID"))
                            ListTag.Add(Reader("Bauwerk"))
                            ListTag.Add(Einheit)

                            MI_Edit.Tag = ListTag
                            MI_LED.Tag = ListTag
                            ElementGrid.Tag = ListTag

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_LED.Click, AddressOf MI_Delete_Click
                            ' Releasing the mouse anywhere on the entry also opens it for editing.
                            ' MouseButtonEventArgs derives from RoutedEventArgs, so the same
                            ' handler fits.
                            AddHandler ElementGrid.MouseUp, AddressOf MI_Edit_Click

                        End With

                        SP_Elements.Children.Add(ElementGrid)
                        ' Pumps pending messages after each row so the window stays responsive
                        ' while a long result set is added.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using

        'NODATA????
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' The count covers every loaded entry, including ones the search has hidden.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        Dim ask As Boolean

        ' The delete runs only when the awaited dialog returns True.
        ask = Await (ShowMessageBox(CurrentWindow, "Bauobjekt löschen", "Möchten Sie wirklich dieses Bauobjekt löschen?", "Ja", "Nein", "", "", 0))

        If ask = True Then

            Using connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                              strActDatabase,
                              strActSQLUser,
                              strActSQLPassword,
                              5, True, True, Nothing, -1)
                ' The id comes from tag position 0 via CLng. The ClientID condition limits the
                ' delete to the current client's rows.
                SQL.ExecuteSQLString("DELETE FROM tblBauwerke WHERE BauwID=" & CLng(sender.tag(0)) & " AND ClientID=" & lngActClientID & "", connection, 0, Nothing)
            End Using

            ' The list is rebuilt so the deleted entry disappears and the count and no-data marker
            ' update.
            LoadElements()

        End If

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click

        SaveData()

    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click

        ' Mode 1 makes SaveData insert. Tab 1 holds the entry form, which is then emptied.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        ResetFields()

    End Sub

    Private Sub ResetFields()

        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        RefreshPageData(True, True, False)

        ' Releases the lock screen for the current module and page after the page data is
        ' refreshed.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs) Handles btnAbort.Click

        ' Returns to the list without saving; ByteStatus keeps its last value.
        MATC.SelectedIndex = 0

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        SetMTCForecolor(sender, e)

    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Stopping the old timer discards its pending tick, so a burst of typing triggers only one
        ' search.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        ' Empty text filters with zero delay, showing everything at once. Otherwise the search
        ' waits one second: typing "Br" quickly restarts the wait at "r" and filters once, a
        ' second later.
        If Len(If(TxtSearch.Text, "")) = 0 Then

            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}

        Else

            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}

        End If

        TimerSearchFlexiFields.Start()
        ' The handler is attached after Start, which is fine because ticks are raised later
        ' through the dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopped before searching so each timer fires only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()

    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            ' Every child is cast to UC_ElementAssigned, which holds because LoadElements adds
            ' only that type.
            For Each EList As UC_ElementAssigned In SP_Elements.Children

                ' Case-insensitive substring match on title or subtitle. InStr gives a 1-based
                ' position, or 0 when nothing is found, and empty search text counts as a match.
                ' "Or" does not short-circuit, so both sides are always evaluated.
                If InStr(EList.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(EList.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then

                    EList.Visibility = Visibility.Visible

                Else

                    EList.Visibility = Visibility.Collapsed

                End If

            Next

        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        ' Mode 2 makes SaveData update the row whose id is placed in UC_ID below.
        ByteStatus = 2
        MATC.SelectedIndex = 1

        'Eintrag weiterführende Daten
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Bauwerk.Content.children(0).text = sender.tag(1)
        UC_Einheit.Content.children(0).text = sender.tag(2)

    End Sub

    Private Async Sub SaveData()

        Dim Msg_Warning As String = ""

        ' An empty message means every check passed; any text blocks the save and is shown to the
        ' user.
        Msg_Warning = CheckBeforeSave(Me, True, False)

        If Len(Msg_Warning) > 0 Then

            Await (ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", Msg_Warning, "Ok", "", "", "", 0))

        Else

            Using connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                   strActDatabase,
                   strActSQLUser,
                   strActSQLPassword,
                   5, True, True, Nothing, -1)

                ' The mode comes from whichever of btnNew_Click or MI_Edit_Click ran last.
                Select Case ByteStatus

                    Case 1 'Neuer Datensatz
                        Using command As New SqlCommand("INSERT INTO tblBauwerke (Bauwerk, Einheit, ClientID)
                            VALUES (@Bauwerk, @Einheit, @ClientID)", connection)
                            With command.Parameters
                                .Add("@Bauwerk", SqlDbType.NVarChar).Value = CStr(UC_Bauwerk.Content.children(0).text)
                                .Add("@Einheit", SqlDbType.NVarChar).Value = CStr(UC_Einheit.Content.children(0).text)
                                .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            End With
                            command.ExecuteNonQuery()
                        End Using

                    Case 2 'Bauobjekt updaten
                        Using command As New SqlCommand("UPDATE tblBauwerke
                            SET Bauwerk=@Bauwerk, Einheit=@Einheit
                            WHERE BauwID=@BauwID AND ClientID=@ClientID", connection)
                            With command.Parameters
                                .Add("@Bauwerk", SqlDbType.NVarChar).Value = CStr(UC_Bauwerk.Content.children(0).text)
                                .Add("@Einheit", SqlDbType.NVarChar).Value = CStr(UC_Einheit.Content.children(0).text)
                                ' Relies on MI_Edit_Click having filled UC_ID; text that is not
                                ' numeric makes CLng throw.
                                .Add("@BauwID", SqlDbType.BigInt).Value = CLng(UC_ID.Content.children(0).text)
                                .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            End With
                            command.ExecuteNonQuery()
                        End Using

                End Select

            End Using

            ' The reload is queued, so the tab switch below takes effect before the list is
            ' rebuilt.
            Dispatcher.InvokeAsync(Sub()
                                       LoadElements()
                                   End Sub)

            MATC.SelectedIndex = 0
            ' Set to True after a successful save.
            boolChangeData = True

        End If

    End Sub

End Class
