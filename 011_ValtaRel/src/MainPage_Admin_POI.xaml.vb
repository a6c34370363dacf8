' Code-behind for a WPF page that lists records of tblTelePOI in a grid and edits the selected one
' in a form, with a map view beside it. Selecting a row sets the current ID, updates the map and
' fills the form. The New, Copy, Save and Abort actions share their state through
' MainPagePropertys: the boolNew, boolCopy and boolSaveAndNext flags and the lstCheckChanges list
' of edited fields. A save first runs validation, then SaveData, then resets the flags and leaves
' edit mode. Deleting a record rebuilds the grid and reselects its first row.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports cyneren.base
Imports cyneren.base.ErrorHandling
Imports cyneren.base.SQL

Public Class MainPage_Admin_POI

    ''' <summary>
    ''' Holds the page's shared state: the current record ID, the mode flags and the changed-field
    ''' list. strTableIDField names the key column that is read from the selected grid row and
    ''' passed to SetFields and SaveData.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(127) With {.lngSourceID = 38, .lngAreaID = 0, .strTableIDField = "TelePOIID", .ObjPage = Me}
    Private strSaveTablename As String = "tblTelePOI"

    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Keeps the last validation message so btnSaveAndNext_Click can check it after awaiting the
    ''' save. An empty string means validation passed.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

#Region "Page-Mechanics"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)

        Call Mod_Funktionen.SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Sub SetPageSettings()
        Call LoadPageSettings(strActModul)
    End Sub
    Sub SetComboboxen(ByVal SQLConn As SqlConnection)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue arrives as a boxed Boolean, so the handler reacts only when the page becomes
        ' visible, not when it is hidden.
        If e.NewValue Then
            Call Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' This guard also applies when CopyFlexiRow calls the handler directly, so copying does
        ' nothing while the New button is collapsed.
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            Call SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            Call ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' The confirmation is asked only when there are pending edits, and answering No leaves the
        ' page in edit mode unchanged.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        Call ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        Call SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Public Sub CopyFlexiRow()

        ' A copy starts only when nothing is edited. It enters new mode, then refills the form
        ' from record lngActID, so the existing values appear while both boolNew and boolCopy are
        ' set for SaveData.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)

            Call SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True

            Call ShowStatusInfo("Datensatz kopiert", "Green", 1, False)

        Else
            Exit Sub
        End If

    End Sub
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The task is not awaited, so this handler returns at the save's first await.
        Call SaveWithoutLockScreen()
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()

        ' strCheckBeforeSave was set by the awaited save. When it is empty, validation passed, so
        ' the form is cleared again for the next entry.
        If Len(strCheckBeforeSave) = 0 Then
            Call SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            Call ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Function SaveWithoutLockScreen() As Task
        ' Validation runs before any connection is opened. A non-empty message stops the save and
        ' clears save-and-next, so that flag cannot carry over to a later plain save.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lngNewID As Long

            If MainPagePropertys.boolNew = False Then
                For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                    Dim lngColumnID As Long = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                    Select Case lngColumnID
                        Case "1574312433", "810759559", "1064809148"
                            Exit For
                    End Select
                Next
            End If

            ' SaveData returns the record ID. A value above zero is reported below as a successful
            ' save.
            lngNewID = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

            If MainPagePropertys.boolSaveAndNext Then
                ' For save-and-next, the change list is replaced with the fields returned by
                ' SetFields_NoticeLockFields instead of being emptied.
                Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For i As Integer = 0 To lstLockFields.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            ' Whatever SaveData returned, the page leaves new mode, hides the lock markers and the
            ' save buttons, and only the status text differs.
            MainPagePropertys.boolNew = False
            Call SetFields_LockVisibility(Visibility.Collapsed, Me)
            Call ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

            If lngNewID > 0 Then
                Call ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                Call ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End Using

        ' Reached after every save that passes validation, so boolSaveAndNext is cleared once the
        ' save completes.
        MainPagePropertys.boolSaveAndNext = False
    End Function

    Public Async Sub DeleteFlexiRow()
        If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) = True Then
            ' The ID is captured first because rebuilding the grid and setting SelectedIndex raise
            ' SelectionChanged, which overwrites lngActID before the watch-list check below.
            Dim ActId = MainPagePropertys.lngActID

            strSQL = "DELETE FROM tblTelePOI
            WHERE ((tblTelePOI.TelePOIID) = " & MainPagePropertys.lngActID & ")"
            SQL.ExecuteSQLString(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)

            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
            If Len(MainPagePropertys.strOpenArgs) > 0 Then
                ' The rebuild clears the view, so the open-args filter is applied again when the
                ' page was opened with arguments.
                UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
            End If

            Dim objDGFlexi = UC_Flexi.GetDGMain
            If objDGFlexi.Items.Count > 0 Then
                ' Selecting row 0 loads the first remaining record into the form, and an empty
                ' grid leaves no selection.
                objDGFlexi.SelectedIndex = 0
            End If

            ' The deleted ID is removed from lstMerkliste and the list is reloaded only if the
            ' list contained it.
            If MainPagePropertys.lstMerkliste.Contains(ActId) Then
                MainPagePropertys.lstMerkliste.Remove(ActId)
                UC_Flexi.ReloadMerkliste()
            End If

        Else
            Exit Sub
        End If
    End Sub

#End Region

#Region "DGFlexi-Changed"

    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs, bracketing the map and form loading.
    ''' When boolDontAllowSelectionChange is set, nothing is loaded.
    ''' </summary>
    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        '-----------------------------------------------
        MainPagePropertys.boolAllowChanges = True
        '-----------------------------------------------

        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then

                ' Both IDs take the key value of the selected row.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                If UC_Map.boolDontMakeView = False Then
                    UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
                End If

                ' Passes 0 as the ID, while CopyFlexiRow passes lngActID.
                Call SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If
        End If

        '-----------------------------------------------
        MainPagePropertys.boolAllowChanges = False
        '-----------------------------------------------

    End Sub

    ''' <summary>
    ''' Accessors that give outside code the page's grid control, map control and DataGrid.
    ''' </summary>
    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()

    End Sub

#End Region

#Region "Help Button"

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's DBObjectID.
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        Call SetDDB_OwnNotes(sender)
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Shows a fixed notice saying the page has no page settings.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

#End Region
End Class
