Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

''' <summary>
''' Eigene Notizen (DBObjectID 87, opened by MakeFunction(Function_Enum.FU_OwnNote, DBObjectID) from each page's help menu
''' and by MI_OpenNotice of the main window). With open args only the notes of that page are shown
''' and new notes are written for it; without, all notes of the client.
''' </summary>
Public Class MainPage_Notizen

    ''' <summary>
    ''' MainPagePropertys is the page state every method here shares. lngActID is the selected
    ''' note's ID. boolNew, boolCopy and boolSaveAndNext steer SaveWithoutLockScreen. lngDBObjectID
    ''' is passed to every BuildGrid call. The count of lstCheckChanges decides whether aborting
    ''' asks first and whether CopyFlexiRow runs at all.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(87) With {.lngSourceID = 25, .lngAreaID = 0, .strTableIDField = "ObjectNotesID", .ObjPage = Me}
    ''' <summary>
    ''' SaveData writes to this table, but the DELETE and UPDATE statements below name
    ''' tblObjectNotes directly, so changing this value alone does not move them.
    ''' </summary>
    Private strSaveTablename As String = "tblObjectNotes"

    ''' <summary>
    ''' Holds the text of the last plausibility check, where empty means the check passed.
    ''' btnSaveAndNext_Click reads it after the save to decide whether to open a fresh record.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

#Region "Page-Mechanics"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, Nothing, True)
        ' The grid is filtered here after the page is set up. Every later BuildGrid call in this
        ' class is likewise followed by SetOpenArgsFilter, so a rebuilt grid never loses the page
        ' filter.
        Call SetOpenArgsFilter()

        Call Mod_Funktionen.SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub SetOpenArgsFilter()
        If Len(MainPagePropertys.strOpenArgs) > 0 Then
            ' With open args "12" the filter string becomes "[DBObjectID] = '12' |". Empty open
            ' args skip the call, so the grid stays unfiltered.
            UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
        End If
    End Sub

    Sub SetPageSettings()
        Call LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' The categories are the client's tblFieldValue rows of group 'ObjectNotes' (kept by
    ''' SubPage_Notizen_Kategorie).
    ''' </summary>
    Public Sub SetComboboxen(ByVal SQLConn As SqlConnection)
        ' The rows are copied into a DataTable so the combobox can bind to its DefaultView after
        ' the reader is closed. The connection belongs to the caller and must already be open for
        ' ExecuteReader.
        Dim cbo As ComboBox = UC_KategorieID.Content.children(0)
        ' The category items are sorted by their text for display. The selected value is
        ' FieldValueID and the shown text is FieldValue.
        Using cmd As New SqlCommand("SELECT FieldValueID, FieldValue FROM tblFieldValue WHERE [Group]=@ObjectNotes AND ClientID=@ClientID ORDER BY FieldValue", SQLConn)
            cmd.Parameters.AddWithValue("@ObjectNotes", "ObjectNotes")
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            Dim dt As New DataTable
            Using reader = cmd.ExecuteReader
                dt.Load(reader)
            End Using
            cbo.ItemsSource = dt.DefaultView
            cbo.Tag = "FieldValue|Text"
            cbo.DisplayMemberPath = "FieldValue"
            cbo.SelectedValuePath = "FieldValueID"
        End Using
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue arrives as an Object holding the new Boolean, so only a change to visible
        ' triggers the reload.
        If e.NewValue Then
            Call Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' The same visibility check applies when CopyFlexiRow calls this method directly with no
        ' sender.
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            Call SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            Call ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' ShowMessageBox gives True for the first button ("Ja"). With no pending changes the abort
        ' happens at once, without asking.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        Call ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        Call SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Public Sub CopyFlexiRow()
        ' Copying works only with no pending changes. It opens a new record, then fills the fields
        ' from the current lngActID, so the copy starts with the selected note's values, and
        ' boolCopy is passed on to SaveData.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            Call SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            Call ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The task is not awaited, so the click handler returns before the save finishes.
        Call SaveWithoutLockScreen()
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Set before saving so that SaveWithoutLockScreen keeps the lock fields pending. The save
        ' resets the flag on every path.
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()

        ' Only a failed plausibility check keeps the current record. Otherwise a fresh record is
        ' opened.
        If Len(strCheckBeforeSave) = 0 Then
            Call SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            Call ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Function SaveWithoutLockScreen() As Task
        ' CheckBeforeSave returns the message text, and empty means it passed. On failure the flag
        ' is cleared here, because Exit Function skips the reset at the end.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' boolNew is read before SaveData, so the UPDATE below depends on the state at save
            ' time, whatever SaveData does to the flag.
            Dim boolWasNew As Boolean = MainPagePropertys.boolNew
            ' SaveData returns the record's ID. A value above zero counts as success, and anything
            ' else leads to the red status further down.
            Dim lngNewID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

            ' A new note belongs to the page it was opened from (the filter above reads it back).
            If boolWasNew AndAlso lngNewID > 0 AndAlso Len(MainPagePropertys.strOpenArgs) > 0 Then
                ' CLng throws for open args that are not numeric. With open args "12" and new ID
                ' 500, note 500 gets DBObjectID 12.
                Using cmd As New SqlCommand("UPDATE tblObjectNotes SET DBObjectID=@DBObjectID WHERE ObjectNotesID=@ObjectNotesID", SQLConn)
                    cmd.Parameters.Add("@DBObjectID", SqlDbType.Int).Value = CLng(MainPagePropertys.strOpenArgs)
                    cmd.Parameters.Add("@ObjectNotesID", SqlDbType.Int).Value = lngNewID
                    cmd.ExecuteNonQuery()
                End Using
            End If

            If MainPagePropertys.boolSaveAndNext Then
                ' After save-and-next, lstCheckChanges is replaced by what
                ' SetFields_NoticeLockFields returns, so those entries stay pending for the next
                ' record. A plain save empties the list, which lets CopyFlexiRow run again and
                ' lets abort skip its question.
                Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For i As Integer = 0 To lstLockFields.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            ' Reset after every save that passed the check, even one that returned no ID.
            MainPagePropertys.boolNew = False
            Call SetFields_LockVisibility(Visibility.Collapsed, Me)
            Call ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

            If lngNewID > 0 Then
                ' The grid is rebuilt and filtered before focusing, so the focus lands on the
                ' saved row within the filtered rows.
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
                Call SetOpenArgsFilter()
                UC_Flexi.SetFocusonID(lngNewID, 0, "", True)
                Call ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                Call ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End Using

        ' Reached only when the plausibility check passed. The failing path clears the flag
        ' itself.
        MainPagePropertys.boolSaveAndNext = False
    End Function

    Public Async Sub DeleteFlexiRow()
        If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) = True Then
            ' The ID is captured now because selecting row 0 below fires
            ' DGrid_Flexi_SelectionChanged, which moves lngActID to another row.
            Dim ActId = MainPagePropertys.lngActID

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlCommand("DELETE FROM tblObjectNotes WHERE ObjectNotesID=@ObjectNotesID", SQLConn)
                    cmd.Parameters.Add("@ObjectNotesID", SqlDbType.Int).Value = ActId
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
            Call SetOpenArgsFilter()

            Dim objDGFlexi = UC_Flexi.GetDGMain
            If objDGFlexi.Items.Count > 0 Then
                ' Selecting the first row loads that note into the fields. An empty grid leaves
                ' the fields and lngActID as they were.
                objDGFlexi.SelectedIndex = 0
            End If

            ' ReloadMerkliste runs only when the deleted ID was actually in the Merkliste.
            If MainPagePropertys.lstMerkliste.Contains(ActId) Then
                MainPagePropertys.lstMerkliste.Remove(ActId)
                UC_Flexi.ReloadMerkliste()
            End If
        End If
    End Sub

#End Region

#Region "DGFlexi-Changed"

    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges stays True only while SetFields fills the controls, so change handlers
        ' that test the flag can ignore that filling.
        MainPagePropertys.boolAllowChanges = True

        ' Selection changes are ignored while boolDontAllowSelectionChange is set. SelectedItem is
        ' Nothing when the grid is empty or nothing is selected.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' lngActID and lngOldID both take the new row's ID, read from the column named by
                ' strTableIDField.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                Call SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
        Call SetOpenArgsFilter()
    End Sub

#End Region
End Class
