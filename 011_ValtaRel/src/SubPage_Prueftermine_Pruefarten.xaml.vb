' Maintains the tblPrüfarten rows of the active client on a two-tab page, where tab 0 lists them
' and tab 1 edits one. LoadElements builds one UC_ElementAssigned per row and stores PrüfID, name,
' interval and unit in a Tag list that the edit and delete handlers read back by position.
' ByteStatus is set to 1 by btnNew_Click or to 2 by MI_Edit_Click, and SaveData and CheckDublette
' use it to choose between insert and update, so a save must follow one of these. A restartable
' timer on the search box filters the loaded elements, and boolChangeData records a save so that
' Abort refreshes the page data.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports Newtonsoft.Json

Public Class SubPage_Prueftermine_Pruefarten
    ''' <summary>
    ''' Stays 0 until New or Edit is chosen; CheckDublette returns False for 0, and SaveData's
    ''' Select then matches no case.
    ''' </summary>
    Dim ByteStatus As Byte = 0

    ''' <summary>
    ''' Captured in SetHandler; Search does nothing while this is still Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
#Region "Timer+String"


    ''' <summary>
    ''' On every keystroke the running timer is stopped and replaced by a new one.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer()

#End Region

    ''' <summary>
    ''' Set only after SaveData finishes a write; Abort reads it to decide on a page refresh.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' SetHandler runs before LoadElements, so the search-text reset inside LoadElements already
    ''' raises TextChanged through the attached handler.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' Assumes the first child of UC_Search's content is a TextBox; the assignment fails for
        ' any other control.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, New System.Windows.Controls.TextChangedEventHandler(AddressOf Me.TxtSearch_TextChanged)
    End Sub

    ''' <summary>
    ''' Lädt Prüfarten aus der freigeschaltet wurden. 
    ''' </summary>
    Private Sub LoadElements()

        '' Prüfarten (tblPrüfarten -> Prüfart)
        SP_Elements.Children.Clear()
        ' Clearing the filter raises TextChanged, which schedules a zero-delay Search so that the
        ' rebuilt list starts unfiltered.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblPrüfarten WHERE ClientID=@ClientID ORDER BY Prüfart"
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using Cmd As New SqlCommand(strSQL, conn)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using Rea As SqlDataReader = Cmd.ExecuteReader()
                    While Rea.Read()

                        ' The unit is singular only for exactly 1: alle = 1 gives "Intervall: 1
                        ' Jahr", and alle = 3 gives "Intervall: 3 Jahre".
                        Dim strIntervallUnit As String = "Jahre"
                        Dim dblIntervall As Double = Nz(Rea.Item("alle"), 0)
                        If dblIntervall = 1 Then strIntervallUnit = "Jahr"
                        Dim strSubTitle As String = "Intervall: " & dblIntervall & " " & strIntervallUnit
                        Dim strElementID = CStr(Rea.Item("Prüfart"))

                        Dim UC_Element As New UC_ElementAssigned With {
                                .UC_Title = strElementID,
                                .UC_SubTitle = strSubTitle,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_DDBEditText = "Bearbeiten",
                                .UC_ShowMouseOverEffect = True,
                                .UC_IsBorderVisibility = Visibility.Collapsed
                                    }

                        'Füge Editieren und Löschen hinzu
                        Dim MenuItemCollection As ItemsControl = UC_Element.ObjDDB
                        Dim MI_Edit As New System.Windows.Controls.MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        MenuItemCollection.Items.Add(MI_Edit)
                        Dim MI_Delete As New System.Windows.Controls.MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        MenuItemCollection.Items.Add(MI_Delete)

                        ' Positions are fixed: 0 PrüfID, 1 name, 2 alle, 3 unit. MI_Edit_Click and
                        ' MI_Delete_Click index into this list, so reordering breaks them. One
                        ' list instance is shared by both menu items and the element.
                        Dim oAckl As New List(Of String)
                        oAckl.Add(CStr(Rea.Item("PrüfID")))
                        oAckl.Add(CStr(Rea.Item("Prüfart")))
                        oAckl.Add(CStr(Nz(Rea.Item("alle"), 0)))
                        oAckl.Add(CStr(Rea.Item("Intervall")))
                        MI_Edit.Tag = oAckl
                        MI_Delete.Tag = oAckl
                        UC_Element.Tag = oAckl

                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' Releasing the mouse on the element opens the editor in the same way as
                        ' the Edit menu item.
                        AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click

                        SP_Elements.Children.Add(UC_Element)
                    End While
                End Using
            End Using
        End Using

        ' Shows the empty-state control only when the client has no rows at all.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' Counts every loaded element, including those that a search later hides.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Returns True when a matching row exists for the current client. Status 1 checks the name
    ''' only. Status 2 checks the name against all rows except the one being edited. Any other status returns
    ''' False.
    ''' </summary>
    Private Function CheckDublette(Status As Byte)
        Dim YesNo As Boolean = False
        Select Case Status
            Case 1 ' Neu
                ' Compares by plain SQL equality, so whether case differences count as duplicates
                ' depends on the database collation.
                Dim strSQL As String = "SELECT PrüfID FROM tblPrüfarten
		        WHERE Prüfart=@Prüfart AND ClientID=@ClientID"
                Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using Cmd As New SqlCommand(strSQL, conn)
                        Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        Cmd.Parameters.AddWithValue("@Prüfart", UC_Prüfart.Content.children(0).text)
                        Using Rea As SqlDataReader = Cmd.ExecuteReader()
                            If Rea.HasRows Then YesNo = True
                        End Using
                    End Using
                End Using

            Case 2 ' Editieren
                ' Leaving out the edited row's own PrüfID lets an unchanged name be saved again;
                ' UC_ID must hold a number, or CLng throws.
                Dim strSQL As String = "SELECT PrüfID, alle FROM tblPrüfarten
		        WHERE Prüfart=@Prüfart AND ClientID=@ClientID AND PrüfID<>@PrüfID"
                Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using Cmd As New SqlCommand(strSQL, conn)
                        Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        Cmd.Parameters.AddWithValue("@Prüfart", UC_Prüfart.Content.children(0).text)
                        Cmd.Parameters.AddWithValue("@PrüfID", CLng(UC_ID.Content.children(0).text))
                        Using Rea As SqlDataReader = Cmd.ExecuteReader()
                            If Rea.HasRows Then YesNo = True
                        End Using
                    End Using
                End Using
        End Select
        Return YesNo

    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Switches to the editor in insert mode with empty fields; the booking hint and interval
        ' lock apply only to existing rows.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        brdHinweis.Visibility = Visibility.Collapsed

        UC_Prüfart.Content.children(0).text = ""
        UC_Intervall.Content.children(0).value = 0
        UC_Intervall.IsEnabled = True

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The shared page data is refreshed only if a save happened while the page was open;
        ' SwitchLockScreen is then called with False.
        If boolChangeData Then Mod_Funktionen.RefreshPageData(True, True)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the list without saving; the editor fields keep their values until the next
        ' New or Edit overwrites them.
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        ' Empty text gets a zero interval, so clearing the box restores all elements on the next
        ' dispatcher tick. Otherwise the search waits one second after the last keystroke: typing
        ' "ab" quickly stops the first timer, and only the second one fires.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
                    }
        Else
            TimerSearchFlexiFields = New DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
                    }
        End If

        TimerSearchFlexiFields.Start()

        ' Each new timer receives exactly one Tick handler, because a fresh instance is created on
        ' every keystroke.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire only once instead of every interval.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            ' The loop casts every child to UC_ElementAssigned, which holds because LoadElements
            ' adds only those.
            For Each element As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring match on title or subtitle, so "jahr" also matches
                ' subtitle "Intervall: 1 Jahr". With empty text, InStr returns 1, so every element
                ' becomes visible.
                If (InStr(element.UC_Title.ToLower(), TxtSearch.Text.ToLower) > 0 Or InStr(element.UC_SubTitle.ToLower(), TxtSearch.Text.ToLower) > 0) Then
                    element.Visibility = Visibility.Visible
                Else
                    element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        If Await ShowMessageBox(CurrentWindow, "Prüfart löschen", "Möchten Sie wirklich diese Prüfart löschen?", "Ja", "Nein") Then

            Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                ' Deletion is refused while any tblFahrzeugPrüfTermine row references this PrüfID,
                ' which is taken from Tag position 0.
                Dim strSelect As String = "SELECT tblFahrzeugPrüfTermine.PrüfID
            FROM tblFahrzeugPrüfTermine
            WHERE (((tblFahrzeugPrüfTermine.PrüfID)=" & CLng(sender.tag(0)) & "))"
                Using cmdSelect = New SqlCommand(strSelect, conn)
                    Using RStmp = cmdSelect.ExecuteReader()
                        If RStmp.HasRows() Then
                            Await ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Die Prüfart, die Sie löschen möchten, wurde bereits bebucht.", "Ok")
                            ' Leaving here disposes the connection and skips the reload, so the
                            ' list stays as it was.
                            Exit Sub
                        End If
                    End Using
                End Using

                ExecuteSQLString("DELETE FROM tblPrüfarten WHERE PrüfID=" & CLng(sender.tag(0)) & "", conn)
            End Using
            ' Reloading rebuilds the list and clears the search text.
            LoadElements()
        End If

    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        brdHinweis.Visibility = Visibility.Visible

        ' Fills the editor from the Tag list written by LoadElements; position 2 holds alle as
        ' text.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Prüfart.Content.children(0).text = sender.tag(1)
        UC_Intervall.Content.children(0).value = sender.tag(2)

        UC_Intervall.IsEnabled = True

        brdHinweis.Visibility = Visibility.Collapsed
        ' If any tblFahrzeugPrüfTermine row uses this PrüfID, the interval field is locked and the
        ' hint is shown; the name stays editable.
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSelect As String = "SELECT tblFahrzeugPrüfTermine.PrüfID
            FROM tblFahrzeugPrüfTermine
            WHERE (((tblFahrzeugPrüfTermine.PrüfID)=" & CLng(sender.tag(0)) & "))"
            Using cmdSelect = New SqlCommand(strSelect, conn)
                Using RStmp = cmdSelect.ExecuteReader()
                    If RStmp.HasRows() Then
                        UC_Intervall.IsEnabled = False
                        brdHinweis.Visibility = Visibility.Visible
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Async Sub SaveData()
        ' A non-empty result from CheckBeforeSave is shown to the user, and the save stops before
        ' any of the checks below.
        Dim resultString = CheckBeforeSave(Me, True, False)

        If Len(resultString) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler",
                           resultString,
                           "Ok")
            Exit Sub
        End If

        Dim strPrüfart As String = UC_Prüfart.Content.children(0).text
        Dim dblIntervall As Double = UC_Intervall.Content.children(0).value

        ' Values up to and including 10 pass; 10 saves, while 10.5 is rejected.
        If dblIntervall > 10 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler",
                           "Das Intervall muss < 10 sein.",
                           "Ok")
            Exit Sub
        End If

        If Len(strPrüfart) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler",
                           "Die Prüfart muss gefüllt sein.",
                           "Ok")
            Exit Sub
        End If

        ' Uses ByteStatus to pick the name-only check (1) or the check that leaves out the edited
        ' row (2).
        If CheckDublette(ByteStatus) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler",
                       "Diese Prüfart existiert bereits.",
                       "Ok")
            Exit Sub
        End If

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            Select Case ByteStatus
                Case 1 'Neu 
                    ' Values are ready-made SQL literals. A decimal comma from CStr becomes a
                    ' point ("2,5" turns into 2.5), and quotes in the name are doubled, so a'b
                    ' becomes 'a''b'. The unit is always 'Jahre'.
                    Dim oColArrNEW As New Dictionary(Of String, String) From {
                        {"alle", Replace(CStr(dblIntervall), ",", ".")},
                        {"Intervall", "'" & "Jahre" & "'"},
                        {"Prüfart", "'" & Replace(strPrüfart, "'", "''") & "'"},
                        {"ClientID", lngActClientID}
                        }

                    InsertInto("tblPrüfarten", oColArrNEW, conn)

                Case 2 'Editieren
                    Dim lngPruefartID As Long = CLng(UC_ID.Content.children(0).text)

                    Dim oColArrNEW As New Dictionary(Of String, String) From {
                        {"alle", Replace(CStr(dblIntervall), ",", ".")},
                        {"Prüfart", "'" & Replace(strPrüfart, "'", "''") & "'"}
                        }
                    ' The update writes only alle and Prüfart; Intervall and ClientID keep their
                    ' stored values.
                    UpdateTable("tblPrüfarten", "PrüfID", lngPruefartID, "", oColArrNEW, conn)
            End Select

        End Using

        ' Rebuilds the list before switching back to tab 0, so the saved row is visible when the
        ' list appears.
        LoadElements()
        MATC.SelectedIndex = 0

        boolChangeData = True
    End Sub

End Class
