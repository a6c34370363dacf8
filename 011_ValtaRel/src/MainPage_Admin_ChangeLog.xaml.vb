' Builds a change-log list from tbl_Cyneren_changelog and shows each entry as a UC_ElementAssigned
' card, coloured and labelled by its change action. The change contexts to query are chosen from
' lngActDBObjectID. Page_Initialized selects the first tab, wires the search box and then loads
' the cards. Each keystroke in the search box restarts a DispatcherTimer whose tick hides the
' cards that do not match. A delete menu handler removes a Kolonne only when vw_Personaldaten has
' no rows for it, then reloads the list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports cyneren.base
Imports System.Linq

Public Class MainPage_Admin_ChangeLog
    ''' <summary>
    ''' Taken from the first child of UC_Search in SetHandler; Search does nothing while this is
    ''' still Nothing.
    ''' </summary>
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on each keystroke, so this field always holds the latest one and
    ''' SearchFields stops that one.
    ''' </summary>
    Private TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        CType(MATC, Selector).SelectedIndex = 0 'Ansicht Verwaltung als Default-Anzeige

        ' Because the handler is attached first, clearing the search text inside LoadElements can
        ' raise TextChanged and rerun the filter.
        SetHandler()
        LoadElements()

    End Sub
    Private Sub SetHandler()

        ' Relies on the first child of the search control being a TextBox; any other element type
        ' fails the implicit conversion.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub
    Private Sub LoadElements()

        ' Resetting the search text keeps an old term from hiding the newly loaded cards.
        SP_Elements.Children.Clear() : UC_Search.Content.children(0).text = ""

        Try

            Dim strList As New List(Of String)
            ' Only object ID 18 maps to change contexts; any other ID leaves the list empty, so
            ' the query is skipped and the no-data panel shows.
            Select Case lngActDBObjectID
                Case 18
                    strList.Add("FahrzeugUndGeraete_Update")
                    strList.Add("Fahrzeug_Delete")
                    strList.Add("FahrzeugUndGeraete_Insert")
            End Select

            ' Builds one parameter name per context, e.g. three contexts give "@ctx0,@ctx1,@ctx2"
            ' inside IN (...), with the values bound later in the loop below.
            Dim lstChangeContexts = strList.Select(Function(c, i) "@ctx" & i).ToList()

            ' Exit Try jumps past End Try, so the no-data panel and the count are still updated.
            If strList.Count = 0 Then Exit Try

            strSQL = $"SELECT * FROM tbl_Cyneren_changelog WHERE ChangeContext IN ({String.Join(",", lstChangeContexts)}) ORDER BY changeTimestamp DESC"

            Using cn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlClient.SqlCommand(strSQL, cn)

                    For i = 0 To strList.Count - 1
                        cmd.Parameters.AddWithValue(lstChangeContexts(i), strList(i))
                    Next

                    Using cmd_rd As SqlDataReader = cmd.ExecuteReader
                        Do While cmd_rd.Read

                            Dim dtTimestamp As Date = cyneren.base.Functions.Nz(cmd_rd("changeTimestamp"), Nothing)
                            Dim lngUserID As Long = cyneren.base.Functions.Nz(cmd_rd("userId"), Nothing)
                            ' The subtitle puts the old and new values on two lines, and Search
                            ' matches against it.
                            Dim strValueOld As String = "Wert (alt):   " & cyneren.base.Functions.Nz(cmd_rd("oldValue"), Nothing)
                            Dim strValueNew As String = "Wert (neu): " & cyneren.base.Functions.Nz(cmd_rd("newValue"), Nothing)
                            Dim strChangeAction As String = cyneren.base.Functions.Nz(cmd_rd("changeAction"), Nothing)
                            Dim strDelta As String = strValueOld & vbCrLf & strValueNew
                            ' The user name is looked up per row on the same open connection.
                            Dim strTitle As String = CStr(dtTimestamp) & "  |  " & cyneren.base.GetValues.GetNTUser(lngUserID, cn)
                            Dim c1, c2 As Object

                            ' Any other action code leaves both colours Nothing and shows the raw
                            ' code as the label.
                            Select Case strChangeAction
                                Case "u"
                                    c1 = Default_Green_Light1
                                    c2 = Default_Green
                                    strChangeAction = "UPDATE"

                                Case "d"
                                    c1 = Default_Red_Light1
                                    c2 = Default_Red
                                    strChangeAction = "DELETE"

                                Case "i"
                                    c1 = Default_Blue_Light3
                                    c2 = Default_Blue
                                    strChangeAction = "NEU"

                            End Select

                            Dim uc As New UC_ElementAssigned With {
                                .UC_Title = strTitle,
                                .UC_SubTitle = strDelta,
                                        .UC_IsBorderVisibility = Visibility.Collapsed,
                                        .Margin = New Thickness(5, 2.5, 5, 2.5),
                                        .UC_ShowMouseOverEffect = True,
                                        .UC_SubBorderRightVisible = Visibility.Visible
                            }
                            uc.UC_SubBorderRightBackcolor = c1
                            uc.UC_SubBorderRightForeground = c2
                            uc.UC_SubBorderRightText = strChangeAction
                            uc.UC_SubBorderRightWidth = 100

                            SP_Elements.Children.Add(uc)

                        Loop
                    End Using

                End Using
            End Using

        Catch ex As Exception
            ' An error stops the loop, but the cards added before it stay in the list.
            ShowMessageBox(CurrentWindow, "Fehler", "Das Änderungsprotokoll konnte nicht geladen werden: " & ex.Message, "Ok", "", "", "", 0)

        End Try


        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' Counts every card, including those hidden by the search.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Mod_Funktionen.RefreshPageData(True, False, False)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        CType(MATC, Selector).SelectedIndex = 0 'Ansicht Verwaltung als Default-Anzeige
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    ''' <summary>
    ''' Debounces the search: emptied text filters at once (zero interval), while other text waits
    ''' one second after the last keystroke.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        If Not TimerSearchFlexiFields Is Nothing Then
            ' Stopping the previous timer keeps an earlier keystroke from firing its own search.
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            'Search instant
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Stops the timer so each burst of typing triggers exactly one search.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub
    Private Sub Search()

        If IsNothing(TxtSearch) Then Exit Sub

        ' Case-insensitive substring match on title or subtitle; empty text makes InStr return 1,
        ' so all cards become visible again.
        For Each uc As UC_ElementAssigned In SP_Elements.Children
            With uc
                If InStr(.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                   InStr(.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then

                    .Visibility = Visibility.Visible

                Else

                    .Visibility = Visibility.Collapsed

                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Expects sender.Tag to be indexable, with (0) the KolID and (1) the display name used in the
    ''' messages.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        'Nachfragen ob die Änderungen wirklich gelöscht werden sollen
        If Not Await ShowMessageBox(CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0) Then Exit Sub

        Using cn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Checks whether any personnel data of the current client references this KolID; the
            ' delete runs only when none does.
            Using cmdSQL As New SqlClient.SqlCommand("SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID", cn)
                cmdSQL.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmdSQL.Parameters.AddWithValue("@KolID", sender.tag(0))

                Using rdSQL As SqlDataReader = cmdSQL.ExecuteReader
                    If Not rdSQL.HasRows Then
                        Using cmdDelete As New SqlClient.SqlCommand("DELETE FROM tblPersonalkolonne WHERE KolID=@KolID", cn)
                            cmdDelete.Parameters.AddWithValue("@KolID", sender.tag(0))
                            cmdDelete.ExecuteNonQuery()
                        End Using
                    Else
                        Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok", "", "", "", 0)
                    End If
                End Using
            End Using
        End Using

        ' Reloads the list whether the row was deleted or the deletion was refused.
        LoadElements()

    End Sub


End Class
