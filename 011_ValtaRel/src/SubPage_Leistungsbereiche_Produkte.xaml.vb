' Lists, creates, edits and deletes the products with budgets in [tbl Leistungsgruppen] for the
' current client and year. Page_Initialized wires the search box and calls LoadElements, which
' builds one card per row. Each card and its two menu items share a tag list of ID, product text
' and budget. MI_Edit_Click and MI_Delete_Click read that list. SaveData validates, checks for
' duplicates and then inserts or updates according to ByteStatus before rebuilding the list. Abort
' reads boolChangeData to decide whether page data is refreshed.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL
Imports cyneren.base.Functions

Public Class SubPage_Leistungsbereiche_Produkte
    ''' <summary>
    ''' SaveData inserts only when this is 1 and updates only when it is 2, so at the initial 0 no
    ''' statement runs. CheckDublette also uses 2 to exclude the edited ID. Only btnNew_Click and
    ''' MI_Edit_Click assign it.
    ''' </summary>
    Private ByteStatus As Byte = 0  '0=Default, 1=New, 2 = Edit
    Private TxtSearch As TextBox
    ''' <summary>
    ''' A debounce timer for the search box; TxtSearch_TextChanged replaces it with a new instance
    ''' on every keystroke.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Becomes True after a successful save and stays True, so that Abort refreshes the page data.
    ''' </summary>
    Private boolChangeData As Boolean = False

    ''' <summary>
    ''' The handler is attached before loading, so when the box held text, clearing it in
    ''' LoadElements goes through TxtSearch_TextChanged.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' The search TextBox is taken as the first child of the search control's content, with
        ' late binding.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        ' The list is rebuilt from scratch each time; no card from an earlier load survives.
        SP_Elements.Children.Clear()

        ' The search text is cleared because every newly built card starts visible and would
        ' otherwise disagree with stale filter text.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM [tbl Leistungsgruppen]
        WHERE [tbl Leistungsgruppen].ClientID = @ClientID AND [tbl Leistungsgruppen].Year = @Year"

        Using SQLcon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLcmd As New SqlCommand(strSQL, SQLcon)
                SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLcmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                Using SQLdr As SqlDataReader = SQLcmd.ExecuteReader
                    While SQLdr.Read
                        ' A row that throws while its card is built is skipped, and the remaining
                        ' rows still load.
                        Try
                            ' The subtitle is also searched by Search, so typing a budget figure
                            ' filters by it.
                            Dim strSubTitle As String = "Budget: " & Nz(SQLdr("Budget"), "0") & " €"
                            Dim strTitle As String = Nz(SQLdr("Produkt"))

                            Dim Element As New UC_ElementAssigned With {.UC_Title = strTitle, .UC_SubTitle = strSubTitle, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}
                            Dim Ctrl As ItemsControl = Element.ObjDDB

                            Dim MIEdit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                            Ctrl.Items.Add(MIEdit)
                            Dim MIDelete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                            Ctrl.Items.Add(MIDelete)

                            ' The order is fixed: index 0 ProdID, 1 Produkt, 2 Budget. The edit
                            ' and delete handlers read by these indexes, and the same list
                            ' instance serves the card and both menu items.
                            Dim ListTag As New List(Of String)
                            ListTag.Add(SQLdr("ProdID"))
                            ListTag.Add(Nz(SQLdr("Produkt")))
                            ListTag.Add(Nz(SQLdr("Budget")))
                            MIEdit.Tag = ListTag
                            MIDelete.Tag = ListTag
                            Element.Tag = ListTag


                            AddHandler MIEdit.Click, AddressOf MI_Edit_Click
                            AddHandler MIDelete.Click, AddressOf MI_Delete_Click

                            ' Releasing the mouse on the card itself opens it for editing. The
                            ' card's Tag holds the same list that the menu items carry.
                            AddHandler Element.MouseUp, AddressOf MI_Edit_Click

                            SP_Elements.Children.Add(Element)
                        Catch ex As Exception

                        End Try

                    End While
                End Using
            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' This counts the loaded rows; Search hides cards but does not update this text.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ''' <summary>
    ''' A duplicate means the same client, product text and budget in any year, because Year is not
    ''' filtered. The same name with a different budget passes; the product being edited is not counted.
    ''' </summary>
    Private Function CheckDublette()

        Dim strSQL As String = "SELECT Produkt
        FROM [tbl Leistungsgruppen]
        WHERE ClientID=@ClientID AND Produkt=@Produkt AND Budget=@Budget AND ProdID<>@ProdID"


        Using SQLcon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLcmd As New SqlCommand(strSQL, SQLcon)
                SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' Both values are the raw field text, so AddWithValue sends them as strings.
                SQLcmd.Parameters.AddWithValue("@Produkt", UC_Produktbeschreibung.Content.children(0).text)
                SQLcmd.Parameters.AddWithValue("@Budget", UC_Budget.Content.children(0).text)
                ' In new mode 0 is passed, so only a row whose ProdID is 0 is excluded from the
                ' match.
                SQLcmd.Parameters.Add("@ProdID", SqlDbType.Int).Value = If(ByteStatus = 2, CInt(UC_ID.Content.children(0).text), 0)

                Using SQLdr As SqlDataReader = SQLcmd.ExecuteReader
                    ' The first matching row is enough; returning inside the Using blocks still
                    ' disposes the reader, command and connection.
                    If SQLdr.HasRows = True Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Switches to the input tab in insert mode with emptied fields.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1

        MATC.SelectedIndex = 1

        ResetFields()
    End Sub
    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Page data is refreshed only if a save happened on this page; a plain cancel skips it.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the list tab without resetting ByteStatus or the fields; the next New or Edit
        ' overwrites both.
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The sender is the delete MenuItem, so tag(1) is the product text from the tag list.
        Dim rst As Boolean = Await ShowMessageBox(CurrentWindow, "Produkt löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein")

        If rst = True Then
            Using SQLcon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' A product counts as booked when [tbl Leistungsbereiche] holds its ProdID for
                ' this client; only unbooked products are deleted.
                Dim SQL As String = "SELECT ProdID
            FROM [tbl Leistungsbereiche]
            WHERE (((ProdID)=@ProdID) AND ((ClientID)=@ClientID))"
                Using SQLcmd As New SqlCommand(SQL, SQLcon)
                    SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLcmd.Parameters.AddWithValue("@ProdID", sender.tag(0))
                    Dim boolBooked As Boolean
                    Using SQLdr = SQLcmd.ExecuteReader
                        ' HasRows is captured and the reader closed before the delete runs,
                        ' because a connection allows one open reader at a time unless multiple
                        ' active result sets are enabled.
                        boolBooked = SQLdr.HasRows
                    End Using
                    If boolBooked = False Then
                        ' The match uses ID, text, budget, year and client from the tag. If the
                        ' row was edited after the list loaded, for example to a new budget,
                        ' nothing is deleted.
                        Using SQLcmdDelete As New SqlCommand("DELETE FROM [tbl Leistungsgruppen] WHERE ProdID=@ProdID AND Produkt=@Produkt AND Budget=@Budget AND [Year]=@Year AND ClientID=@ClientID", SQLcon)
                            SQLcmdDelete.Parameters.AddWithValue("@ProdID", sender.tag(0))
                            SQLcmdDelete.Parameters.AddWithValue("@Produkt", sender.tag(1))
                            SQLcmdDelete.Parameters.AddWithValue("@Budget", sender.tag(2))
                            SQLcmdDelete.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                            SQLcmdDelete.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            SQLcmdDelete.ExecuteNonQuery()
                        End Using
                    Else
                        Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok")
                    End If
                End Using
            End Using

            ' The list is reloaded after any confirmed delete attempt, including a refused one;
            ' answering No changes nothing.
            LoadElements()
        End If

    End Sub
    ''' <summary>
    ''' This also handles MouseUp on the card, which works because MouseButtonEventArgs derives from
    ''' RoutedEventArgs. Either sender carries the tag list.
    ''' </summary>
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Produktbeschreibung.Content.children(0).text = sender.tag(1)
        UC_Budget.Content.children(0).text = sender.tag(2)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Each keystroke cancels the pending search so that only the last one runs.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        ' Empty text uses a zero interval, so all cards reappear at the next dispatcher tick.
        ' Otherwise the search waits one second after the last keystroke.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        ' Each new timer receives its own Tick handler; the replaced timer has already been
        ' stopped.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each timer fire Search only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Call Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            Dim UCAssigned As UC_ElementAssigned

            For Each item In SP_Elements.Children
                ' The assignment relies on SP_Elements holding only UC_ElementAssigned cards,
                ' which LoadElements guarantees.
                UCAssigned = item
                ' This is a case-insensitive substring match on the title or subtitle: "gar"
                ' matches "Garten". InStr with an empty search string returns 1, so empty text
                ' shows every card.
                If InStr(UCAssigned.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(UCAssigned.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UCAssigned.Visibility = Visibility.Visible
                Else
                    UCAssigned.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub


    Private Async Sub SaveData()
        ' A non-empty message from CheckBeforeSave stops the save before the duplicate check.
        Dim strMsg As String = CheckBeforeSave(Me)

        If Len(strMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMsg, "Ok")
            Exit Sub
        ElseIf CheckDublette() = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieses Produkt existiert bereits.", "Ok")
            Exit Sub
        Else

            ' SQLtrans is the connection itself. The insert, the update and GetNextMaxIDFromTable
            ' all use it.
            Using SQLtrans = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Select Case ByteStatus
                    Case 1
                        Using SQLcmd As New SqlCommand("INSERT INTO [tbl Leistungsgruppen] (Produkt, Budget, ProdID, ClientID, [Year]) VALUES (@Produkt, @Budget, @ProdID, @ClientID, @Year)", SQLtrans)
                            SQLcmd.Parameters.AddWithValue("@Produkt", UC_Produktbeschreibung.Content.children(0).text)
                            SQLcmd.Parameters.AddWithValue("@Budget", UC_Budget.Content.children(0).text)
                            ' The new ProdID is obtained on the same connection just before the
                            ' insert.
                            SQLcmd.Parameters.AddWithValue("@ProdID", GetNextMaxIDFromTable("tbl Leistungsgruppen", "ProdID", SQLtrans))
                            SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            SQLcmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                            SQLcmd.ExecuteNonQuery()
                        End Using
                    Case 2
                        ' The update is keyed only by ProdID; client and year stay as stored.
                        Using SQLcmd As New SqlCommand("UPDATE [tbl Leistungsgruppen] SET Produkt=@Produkt, Budget=@Budget WHERE ProdID=@ProdID", SQLtrans)
                            SQLcmd.Parameters.AddWithValue("@Produkt", UC_Produktbeschreibung.Content.children(0).text)
                            SQLcmd.Parameters.AddWithValue("@Budget", UC_Budget.Content.children(0).text)
                            SQLcmd.Parameters.AddWithValue("@ProdID", CLng(UC_ID.Content.children(0).text))
                            SQLcmd.ExecuteNonQuery()
                        End Using
                End Select
            End Using

            ' The list is rebuilt, the view returns to the list tab, and the flag is set for
            ' Abort.
            LoadElements()
            Me.MATC.SelectedIndex = 0
            boolChangeData = True
        End If

    End Sub


End Class
