' Lists the current client's rows from tblArbeitszeitUmstellung as element controls in
' SP_Elements, shows their count or a no-data panel, and filters them by search text after a short
' delay. ByteStatus is set by the New and Edit actions and read by SaveData. A successful save
' sets boolChangeData, and Abort reads it to decide whether to refresh page data. SetHandler must
' run before any search, because Search and the timer handlers all read the TxtSearch field it
' fills.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Vorlage_ElementsWithGrid
    Dim ByteStatus As Byte = 0 '0: Ansicht Verwaltung, 1: Anisch AnlegenEditieren, 2: Edit
    ''' <summary>
    ''' Filled by SetHandler from the first child of UC_Search's content; Search returns early while
    ''' it is still Nothing.
    ''' </summary>
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on each text change, so only the latest keystroke's timer is stopped
    ''' by SearchFields.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set only after a save passes its checks; Abort reads it to refresh page data on leaving.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0

        ' The handler is attached before LoadElements, so the search reset inside LoadElements
        ' already goes through TxtSearch_TextChanged.
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        ' Clearing first means each reload rebuilds the list from the database instead of
        ' appending duplicates.
        SP_Elements.Children.Clear()
        ' Resetting the search makes the freshly loaded items start unfiltered; if the text was
        ' not empty this also raises TextChanged.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblArbeitszeitUmstellung WHERE ClientID=@ClientID"
        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlCommand(strSQL, SQLConnection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlDataReader = cmd.ExecuteReader
                    While SQLReader.Read
                        ' Database values are joined with &, so a row with Verschiebung 2 gets the
                        ' subtitle "Verschiebung: 2 Stunden" and the title "BeginnDatum -
                        ' EndeDatum".
                        Dim strSUbTitle As String = "Verschiebung: " & SQLReader("Verschiebung") & " Stunden",
                            strTitle As String = SQLReader("BeginnDatum") & " - " & SQLReader("EndeDatum")

                        Dim UC As New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .UC_SubTitle = strSUbTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True
                        }

                        SP_Elements.Children.Add(UC)
                    End While
                End Using
            End Using
        End Using

        ' With no rows read, the no-data panel replaces the empty list; the count line below still
        ' shows "Anzahl: 0".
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

    Private Function CheckDublette()
        Dim strSQL As String = "SELECT tblBetriebszweige.NameVorname
        FROM tblBetriebszweige
        WHERE (((tblBetriebszweige.ClientID)=@ClientID) AND ((tblBetriebszweige.NameVorname)=@Betriebszweig))"
        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The page has no name field, so the name is NULL and matches no row.
                SQLCommand.Parameters.Add("@Betriebszweig", SqlDbType.NVarChar).Value = DBNull.Value
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                    ' Any matching row counts as a duplicate; the caller then blocks the save.
                    If SQLReader.HasRows Then Return True
                End Using
            End Using
        End Using

        Return False
    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True, True)
        End If
        ' Runs whether or not data changed; the page's navigation source is passed along with the
        ' module.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The sender's Tag is read as a pair: index 0 is the KolID used for lookup and delete,
        ' index 1 is the display name in messages.
        Dim boolResult = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein")
        If boolResult = False Then Return

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCommand As New SqlCommand("SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID", SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@KolID", sender.tag(0))
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                    ' The row is deleted only when vw_Personaldaten has no entry for this KolID
                    ' and client; otherwise the user is told it is already booked.
                    If SQLReader.HasRows = False Then
                        SQL.ExecuteSQLString("DELETE FROM tblPersonalkolonne WHERE KolID=" & CLng(sender.tag(0)), SQLConnection)
                    Else
                        Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.")
                    End If
                End Using
            End Using
        End Using

        ' Reloads in both branches, so the list and count match the database after the attempt.
        LoadElements()
    End Sub

    Private Async Sub SaveData()
        ' A non-empty string from CheckBeforeSave holds the validation message and stops the save
        ' before the duplicate check runs.
        Dim strResult As String = CheckBeforeSave(Me)
        If Len(strResult) > 0 Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilisierungsfehler", strResult)
        ElseIf CheckDublette() Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.")
        Else
            Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                ' ByteStatus chooses the branch here, as set by btnNew_Click (1) or MI_Edit_Click
                ' (2).
                Select Case ByteStatus
                    Case 0

                    Case 1

                End Select
            End Using

            ' After saving, the list reloads, the page returns to the first tab and the change
            ' flag is raised for Abort.
            LoadElements()
            MATC.SelectedIndex = 0
            boolChangeData = True
        End If
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        ' An empty box gets a zero interval so the full list shows at once; typed text waits one
        ' second, and each new keystroke restarts that wait.
        If Len(TxtSearch.Text & "") = 0 Then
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
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping makes each timer fire only once per text change.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = True Then Return

        For Each item As UC_ElementAssigned In SP_Elements.Children
            ' The match is a case-insensitive substring on title or subtitle; InStr returns 1 for
            ' an empty search string, so empty text shows every item, while "verschiebung" matches
            ' every subtitle.
            If InStr(item.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(item.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                item.Visibility = Visibility.Visible
            Else
                item.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub
End Class
