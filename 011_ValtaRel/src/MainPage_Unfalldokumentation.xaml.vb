' Drives a record page that lists rows in a flexible grid and edits the selected row in bound
' fields, saving changes through the shared SaveData helper. Selecting a grid row sets the current
' ID, loads that row's media and fills the fields. New, Copy, Abort, Save and Save-and-Next switch
' the page between viewing and editing through shared helpers. All of them share state through
' MainPagePropertys: boolNew, boolCopy and boolSaveAndNext steer the save, lstCheckChanges holds
' the edited controls, and lngActID and lngOldID track the record. strCheckBeforeSave carries the
' outcome of the last save attempt back to btnSaveAndNext_Click.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.ClassSearchField
Imports cyneren.base.Enums
Imports cyneren.base.MainWindow
Imports cyneren.base.MetroWindow
Imports cyneren.base.SQL

Public Class MainPage_Unfalldokumentation

#Region "Alles im Zusammenhang mit Funktionen und Feldern..."

    ''' <summary>
    ''' Central state object handed to every shared page helper. strTableIDField names the grid
    ''' column that DGrid_Flexi_SelectionChanged reads as the record ID, and ObjPage lets the
    ''' helpers reach this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(125) With {.lngSourceID = 37, .lngAreaID = 0, .strTableIDField = "AuftragsErinnID", .ObjPage = Me}

    ' Welche Tabelle soll hier gespeichert werden? Die des Auftrags: an accident's documentation is kept on its
    ' order, as the accidents page keeps the accident
    Dim strSaveTablename As String = "tblAuftragserinnerung"

    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Result of the last save attempt: empty means success, otherwise it holds the validation
    ''' message or the failure text set after SaveData. btnSaveAndNext_Click reads it after awaiting
    ''' the save.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""
    ''' <summary>
    ''' Hands this page's grid, search panel, tab controls and toolbar buttons to the shared startup
    ''' code, together with the search string from the start parameters.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Startparameter auslesen und den Suchstring übergeben, welcher die Suchkriterien enthält
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page,
                               UC_Flexi, UC_Search.Content.children(0),
                               MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut,
                               btnFavorite, False, True, Nothing, 0, DDB_Help, True)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub
    Public Sub SetPageSettings()

        LoadPageSettings(strActModul)

    End Sub
    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' e.NewValue is a boxed Boolean. Only the change to visible triggers the shared refresh,
        ' and hiding the page does nothing.
        If e.NewValue Then PageVisibleChange_ToVisible(MainPagePropertys)

    End Sub
    ''' <summary>
    ''' The visibility guard makes any caller, including CopyFlexiRow, do nothing while New is
    ''' hidden.
    ''' </summary>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ' Ist der Button sichtbar?
        If btnNew.Visibility = Visibility.Collapsed Then Exit Sub

        ' Booleans setzen
        MainPagePropertys.boolNew = True

        ' Felder prüfen, entsperren, löschen etc
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        ' SaveButton und RefreshButton aktivieren
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

    End Sub
    ''' <summary>
    ''' Copies only when no edit is pending, so unsaved changes are never overwritten. With changes
    ''' pending, the call silently does nothing.
    ''' </summary>
    Public Sub CopyFlexiRow()
        ' Ist irgendeine Änderung aktiv?
        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            ' Button 'Neu' klicken
            btnNew_Click(Nothing, Nothing)

            ' Unlike the selection handler, which passes 0, this passes lngActID so the cleared
            ' fields are refilled from the currently selected record.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)

            ' Copy muss auf 'True' gesetzt werden, da 'SaveData' die BooleanVariable benötigt
            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)

        End If
    End Sub
    Public Async Sub DeleteFlexiRow()

        Dim DGMain As DataGrid = UC_Flexi.GetDGMain()

        ' Es darf nur ein Datensatz gewählt sein
        If DGMain.SelectedItems.Count > 1 Then

            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)

        Else

            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then

                ' The ID is captured before the rebuild, because rebuilding and reselecting row 0
                ' can fire the selection handler, which overwrites lngActID.
                Dim lngDeletedID As Long = MainPagePropertys.lngActID

                ' Grid neu aufbauen
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)

                ' Re-applies the caller's filter after the rebuild, so the grid stays limited to
                ' the DBObjectID passed in strOpenArgs.
                If Len(MainPagePropertys.strOpenArgs) > 0 Then
                    UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
                End If

                ' Guards against an empty grid, where there is no row 0 to select.
                If DGMain.Items.Count > 0 Then DGMain.SelectedIndex = 0

                ' Gelöschten Datensatz aus der Merkliste entfernen
                If MainPagePropertys.lstMerkliste.Contains(lngDeletedID) Then
                    MainPagePropertys.lstMerkliste.Remove(lngDeletedID)
                    UC_Flexi.ReloadMerkliste()
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Confirms only when something was edited. An untouched form is left at once.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        ' Bei Änderungen nachfragen
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If

        ' Passes lngOldID, the last ID taken from a grid selection, so the helper can return to
        ' that record after an aborted New.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)

    End Sub
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        Await SaveWithoutLockScreen()

    End Sub
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        ' Set before saving so SaveWithoutLockScreen keeps the locked fields as pending changes
        ' for the next record.
        MainPagePropertys.boolSaveAndNext = True

        Await SaveWithoutLockScreen()

        ' Nur wenn das Speichern geklappt hat, einen neuen Datensatz anlegen
        If Len(strCheckBeforeSave) = 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If

    End Sub
    ''' <summary>
    ''' Shared by Save and Save-and-Next. Every early exit clears boolSaveAndNext, so the flag never
    ''' carries over into a later plain save.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task

        ' Pflichtfelder prüfen
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        ' Opens a connection used only for this save and closes it right after SaveData returns.
        Dim SQLConn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        Dim boolColumnChanged As Boolean = True

        If Not MainPagePropertys.boolNew Then
            boolColumnChanged = False
            For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                Select Case CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                    Case "1574312433", "810759559", "1064809148"
                        boolColumnChanged = True
                        Exit For
                End Select
            Next
        End If

        ' The boolNew and boolCopy flags, together with lstCheckChanges, tell SaveData what to
        ' write and for which record ID.
        Dim lngSavedID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID,
                                          MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID,
                                          MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID,
                                          False, True, SQLConn, True)

        SQLConn.Close()
        SQLConn.Dispose()

        ' SaveData returns the saved ID, and only a value above 0 counts as success. A failure is
        ' left in strCheckBeforeSave, so btnSaveAndNext_Click does not start a new record.
        ' Bei fehlgeschlagenem Speichern bleiben die Änderungen und Buttons erhalten
        If lngSavedID <= 0 Then
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            MainPagePropertys.boolSaveAndNext = False
            strCheckBeforeSave = "Datensatz nicht gespeichert!"
            Exit Function
        End If

        ' Bei 'Speichern und Neu' die gesperrten Felder merken
        If MainPagePropertys.boolSaveAndNext Then
            ' Locked fields are re-added as pending changes so their values carry into the next
            ' record, while a plain save simply clears the list.
            Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For i As Integer = 0 To lstLockFields.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        ' Once a save succeeds, the record no longer counts as new, so the next save is not
        ' treated as a new record.
        MainPagePropertys.boolNew = False

        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)

        MainPagePropertys.boolSaveAndNext = False

    End Function
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' Ermöglicht Datenänderung
        MainPagePropertys.boolAllowChanges = True

        ' ID vom gewählten Datensatz steht in strActID
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

                ' Reads the ID from the selected row's column named by strTableIDField. lngOldID
                ' keeps the same value as the record Abort returns to.
                MainPagePropertys.lngActID = CLng(MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField))
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More,
                                     False, True, True)

                ' Felder prüfen, entsperren, löschen etc
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

            End If
        End If

        ' Ermöglicht Datenänderung
        MainPagePropertys.boolAllowChanges = False
    End Sub
    Public Function GetUC_Flexi() As UC_Flexi

        Return UC_Flexi

    End Function
    Public Function GetUC_Map() As UC_Map

        ' This page has no map, so callers receive Nothing and must handle it.
        Return Nothing

    End Function
    Public Function GetDGFlexi() As DataGrid

        Return MainPagePropertys.DGFlexi

    End Function
    Public Sub RefreshPage()

    End Sub

#End Region

#Region "Buttons und Controls, die weitere Seitenspezifische Aktionen auslösen"

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)

    End Sub
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)

        ' Opens the own-note function for this page's DBObjectID.
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)

    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)

        SetDDB_OwnNotes(sender)

    End Sub

#End Region

End Class
