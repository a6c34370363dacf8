' Lists the current client's order-reminder categories from tblAuftragserinnerungKategorien as
' clickable elements, filters them with a delayed search box, and lets the user create, rename or
' delete them. The tab control MATC switches between the list (index 0) and an edit form (index
' 1). ByteStatus records whether the form was opened for a new entry (1) or an edit (2), and
' SaveData reads it to choose between insert and update. A successful save or delete rebuilds the
' list through LoadElements. The name "prüftermine" is hidden from the list and refused on save.
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.IO.Compression
Imports dinob
Imports cyneren.base


Public Class SubPage_Auftragsmanager_Kategorien
    ''' <summary>
    ''' Stays 0 until btnNew_Click sets 1 or MI_Edit_Click sets 2; with 0 no Case in SaveData
    ''' matches, so nothing is written to the database.
    ''' </summary>
    Dim ByteStatus As Byte = 0

    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke, so this field always refers to the most recently
    ''' started timer.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Set only at the end of SaveData; Abort checks it to decide whether page data must be
    ''' refreshed on leaving.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' SetHandler runs before LoadElements, so clearing the search text in LoadElements already
    ''' goes through the search handler.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' Assumes the first child of the search control's content is a TextBox; any other type
        ' fails this assignment.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Resetting the filter keeps a freshly built list from being hidden by an earlier search
        ' term.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblAuftragserinnerungKategorien WHERE ClientID=@ClientID ORDER BY Bauwerk"
        Using conSQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmdSQL As New SqlCommand(strSQL, conSQL)
                cmdSQL.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using datSQL As SqlDataReader = cmdSQL.ExecuteReader
                    While datSQL.Read
                        Dim strName As String = datSQL("Bauwerk")
                        ' The comparison ignores case, so "Prüftermine" is skipped too; skipped
                        ' rows are neither shown nor counted.
                        If strName.ToLower = "prüftermine" Then
                            Continue While
                        End If

                        Dim UCElementAssigned As New UC_ElementAssigned With {
                                                            .UC_Title = strName,
                                                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                            .UC_IsEditDDBVisibility = Visibility.Visible,
                                                            .UC_DDBEditText = "Bearbeiten",
                                                            .UC_ShowMouseOverEffect = True,
                                                            .UC_IsBorderVisibility = Visibility.Collapsed
                                                        }

                        Dim MI_Edit As New MenuItem With {
                            .Header = "Editieren",
                            .Template = FindResource("Template_DDBMenuItem_Edit")
                        }
                        UCElementAssigned.ObjDDB.Items.Add(MI_Edit)

                        Dim MI_Delete As New MenuItem With {
                            .Header = "Löschen",
                            .Template = FindResource("Template_DDBMenuItem_Delete")
                        }
                        UCElementAssigned.ObjDDB.Items.Add(MI_Delete)

                        ' Index 0 holds KatKontrID and index 1 holds Bauwerk. Both menu items and
                        ' the element share this list, and the handlers read it through
                        ' sender.tag(0) and sender.tag(1).
                        Dim TagList As New List(Of String)
                        TagList.Add(datSQL("KatKontrID"))
                        TagList.Add(datSQL("Bauwerk"))

                        MI_Edit.Tag = TagList
                        MI_Delete.Tag = TagList
                        UCElementAssigned.Tag = TagList
                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click

                        ' Releasing the mouse anywhere on the element opens the edit form as if
                        ' "Editieren" were chosen; the element's Tag is the same list.
                        AddHandler UCElementAssigned.MouseUp, AddressOf MI_Edit_Click
                        SP_Elements.Children.Add(UCElementAssigned)
                    End While
                End Using
            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        ' Counts only the elements that were added, e.g. three rows including one "Prüftermine"
        ' give "Anzahl: 2".
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the form as a new entry; UC_ID is left as it was because the insert branch never
        ' reads it.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        UC_Kategorie.Content.children(0).text = ""

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Each keystroke cancels the pending timer and starts a new one, so the search runs only
        ' after one second without typing, or on the next dispatcher pass when the box is emptied.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each search run only once per timer.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each objElement As UC_ElementAssigned In SP_Elements.Children
                ' The match is a case-insensitive substring test on title or subtitle; InStr with
                ' an empty search string returns 1, so an empty box shows every element.
                If InStr(objElement.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(objElement.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    objElement.Visibility = Visibility.Visible
                Else
                    objElement.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation, refuses when any tblAuftragserinnerung row still uses the category,
    ''' and otherwise deletes it and reloads the list.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Kategorie löschen", "Möchten Sie wirklich diese Kategorie löschen?", "Ja", "Nein", "", "", 0)
        If boolResult = False Then Return

        Using conSQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strOperationenUsedSQL As String = "SELECT tblAuftragserinnerung.Kategorie
            FROM tblAuftragserinnerung
            WHERE (((tblAuftragserinnerung.Kategorie)=@KatKontrID))"
            Using cmdSQL As New SqlCommand(strOperationenUsedSQL, conSQL)
                ' sender.tag(0) is the KatKontrID string stored in the TagList by LoadElements.
                cmdSQL.Parameters.AddWithValue("@KatKontrID", sender.tag(0))
                Using datSQL As SqlDataReader = cmdSQL.ExecuteReader()
                    If datSQL.HasRows Then
                        'Kategorie wird schon verwendet -> Löschvorgang wird abgebrochen
                        Await ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Die Kategorie, die Sie löschen möchten, wurde bereits bebucht.", "Ok", "", "", "", 0)
                        Return
                    End If
                End Using
            End Using

            ' The reader above is already closed, so the same connection can run the delete; CLng
            ' turns the stored ID string into a number before it is put into the statement.
            SQL.ExecuteSQLString("DELETE FROM tblAuftragserinnerungKategorien WHERE KatKontrID=" & CLng(sender.tag(0)) & "", conSQL, 0, Nothing)
        End Using

        LoadElements()
    End Sub

    ''' <summary>
    ''' Stores the ID in UC_ID, because the update branch of SaveData reads the ID back from that
    ''' field.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Kategorie.Content.children(0).text = sender.tag(1)
    End Sub

    Private Async Sub SaveData()
        Dim strBauwerkName As String = UC_Kategorie.Content.children(0).text
        ' An empty field is rejected here before any connection is opened.
        If Len(strBauwerkName) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Die Kategorie muss gefüllt sein.", "Ok", "", "", "", 0)
            Return
        End If

        ' This matches the row LoadElements hides, so the reserved name cannot be created or given
        ' to a category by renaming.
        If strBauwerkName.ToLower = "prüftermine" Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieser Kategoriename ist gesperrt." & vbNewLine & "Bitte wählen Sie einen anderen Namen.", "Ok", "", "", "", 0)
            Return
        End If

        Using conSQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1
                    'neu anlegen
                    Dim dicMandatoryValues As New Dictionary(Of String, String) From {
                        {"Bauwerk", "'" & strBauwerkName.Replace("'", "''") & "'"},
                        {"ClientID", lngActClientID}
                    }

                    cyneren.base.SQL.InsertInto("tblAuftragserinnerungKategorien",
                                               dicMandatoryValues,
                                               conSQL)
                Case 2
                    'aktualisieren
                    Dim lngKatKontrID As Long = UC_ID.Content.children(0).text
                    Dim dicValues As New Dictionary(Of String, String) From {
                    {"Bauwerk", "'" & strBauwerkName.Replace("'", "''") & "'"}
                }

                    cyneren.base.SQL.UpdateTable("tblAuftragserinnerungKategorien", "KatKontrID", lngKatKontrID, "",
                                         dicValues, conSQL)
            End Select
        End Using

        ' After a write the list is rebuilt, the list tab is shown again and the change is noted
        ' for Abort.
        LoadElements()
        MATC.SelectedIndex = 0
        boolChangeData = True
    End Sub

End Class
