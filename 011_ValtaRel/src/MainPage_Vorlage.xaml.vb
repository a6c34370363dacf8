' Code-behind for a record page that pairs a grid of records (UC_Flexi) with editable fields, and
' handles new, copy, save, save-and-next, abort, deactivate and restore. Selecting a grid row
' stores its ID in MainPagePropertys.lngActID, fills the fields through SetFields and restarts
' TimerSetData; GoSetData stops that timer when it runs. Every save path goes through
' SaveWithoutLockScreen, which first checks the required fields and leaves any message in
' strCheckBeforeSave for btnSaveAndNext_Click to read. MainPagePropertys holds the shared state:
' the boolNew, boolCopy and boolSaveAndNext flags, the list of changed fields and lstMerkliste.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ValtaRel.dinob.base
Imports MahApps.Metro.Controls

Public Class MainPage_Vorlage

#Region "Variablen"

    ''' <summary>
    ''' Shared page state handed to the helper procedures; strTableIDField names the grid column
    ''' that DGrid_Flexi_SelectionChanged reads as the record ID.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(999) With {.lngSourceID = 888, .lngAreaID = 777, .strTableIDField = "FUGID", .ObjPage = Me}

    Private strSaveTablename As String = "tbl?"

    ''' <summary>
    ''' The timer is handed to PageLoadStartParameter and restarted on each selection change through
    ''' SetPagePrecedureTimer.
    ''' </summary>
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Last validation message from CheckBeforeSave; an empty string means the required fields
    ''' passed, and btnSaveAndNext_Click stops before resetting the fields when it is not empty.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

#End Region

#Region "Allgemeine Prozeduren"

    ''' <summary>
    ''' Startup order matters: page-specific startup calls run first, then PageLoadStartParameter
    ''' wires this page's controls, buttons and timer, and only then is SetLoadingMainWindow called.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

#Region "Prozeduraufrufe und Ereignisse die beim 'Start' ausgeführt werden, gehen hier rein."

#Region "Start-Ereignis Prozeduren"

        ExecStartUpProcedures()

#End Region

        'Quickjump, jump to this data
        Dim QuickJumpID As Long = GetJumpToID(False)

        'Neue Methode für Pages --> spart Code
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More,
                               btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
#End Region

        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    ''' <summary>
    ''' Hook for page-specific startup calls; it runs before the shared page setup in
    ''' Page_Initialized.
    ''' </summary>
    Private Sub ExecStartUpProcedures()

    End Sub

    ''' <summary>
    ''' Prozedur um die Seiteneinstellungen zu laden
    ''' </summary>
    Public Sub SetPageSettings()
        'PageSettings
        LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' Only the New button's enabled state follows boolState.
    ''' </summary>
    Public Sub SetDeletePanel(boolState As Boolean)

        btnNew.IsEnabled = boolState

    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub


    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' e.NewValue is the new IsVisible value, so the page reacts only when it becomes visible
        ' and does nothing when hidden.
        If CBool(e.NewValue) = True Then

            'Prozeduraufruf wenn die Seite Sichtbar wird
            PageVisibleChange_ToVisible(MainPagePropertys)

        End If

    End Sub

#End Region

#Region "Button Prozeduren"

    ''' <summary>
    ''' Neuen Satz anlegen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ' A collapsed New button means creating records is unavailable, so the click is ignored,
        ' including the direct call from CopyFlexiRow.
        If btnNew.Visibility <> System.Windows.Visibility.Collapsed Then

            ' boolNew makes SaveWithoutLockScreen skip the changed-column check for this record.
            MainPagePropertys.boolNew = True

            'Felder neu setzen
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

            'Button Speichern und Abbrechen anzeigen
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        End If

    End Sub

    ''' <summary>
    ''' BtnCopy Procedure
    ''' </summary>
    Public Sub CopyFlexiRow()

        ' Copying is refused while unsaved edits exist, so those edits are not replaced by the
        ' copy.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            ' The New handler is called directly with Nothing arguments, which it does not read,
            ' to clear the fields and show the save buttons.
            btnNew_Click(Nothing, Nothing)

            ' Unlike the selection handler, which passes 0, this passes the still-current lngActID
            ' to SetFields while the page is already in new mode.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)

            'Neuen Satz kopieren!
            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If

    End Sub

#End Region

#Region "Refresh Procedure"

    ''' <summary>
    ''' Datagrid Auswahl und neue Daten holen für die Eingabefelder
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges is True only while this handler runs and is reset at the end whether or
        ' not a row was loaded.
        MainPagePropertys.boolAllowChanges = True

        ' When boolDontAllowSelectionChange is set, neither the fields nor the timer are touched.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then

            ' SelectedItem is Nothing when the selection is cleared; the fields then keep their
            ' values but the timer still restarts.
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' The row is indexed by the ID column name, for example FUGID, and the value is
                ' converted to Long implicitly.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)

                ' lngOldID keeps the last loaded record so BtnAbort_Click can pass it to
                ' ShowPageSaveButton after an abort.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                'Set Fields
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If

            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        ' This page has no map control, so callers always get Nothing.
        Return Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid

        Return MainPagePropertys.DGFlexi

    End Function

#End Region

#Region "MakeFunctions"

    ''' <summary>
    ''' Prozedur um die Seite manuell zu aktualisieren
    ''' </summary>
    Public Sub RefreshPage()

    End Sub


    ''' <summary>
    ''' Hilfetext anzeigen
    ''' </summary>
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-notes function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)

    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)

        'Help DropDownNotes Prozedur
        SetDDB_OwnNotes(sender)
    End Sub

#End Region

#Region "Setzen von Daten"

    ''' <summary>
    ''' Load Form Data
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub GoSetData(ByVal sender As Object, ByVal e As EventArgs)

        'Timer stoppen
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

    End Sub

#End Region

#Region "Flexi Löschen"

    ''' <summary>
    ''' Records are deactivated through the normal save path rather than deleted, and only a single
    ''' selected row is accepted.
    ''' </summary>
    Async Sub DeleteFlexiRow()
        'MessageBox mit der Frage ob der Datensatz wirklich gelöscht werden soll
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenlöschen", "Massenlöschen ist zurzeit nicht möglich." & vbNewLine &
                                            "Markieren Sie lediglich einen Datensatz, um diesen zu deaktivieren.", "Ok", "", "", "", 0)

        Else
            If Await ShowMessageBox(CurrentWindow, "Datensatz deaktivieren", "Soll dieser Datensatz wirklich deaktiviert werden?",
                              "Ja", "Nein", "", "", 0) = True Then
                ' The ID is captured before saving because reselecting the first row afterwards
                ' can change lngActID.
                Dim CurrentTextboxID As Long = MainPagePropertys.lngActID

                ' Because deactivation uses SaveWithoutLockScreen, a failed required-field check
                ' stops it and shows the validation message.
                Dim boolOK As Long = Await SaveWithoutLockScreen()

                ' A return value above zero counts as success; zero or less shows the red message.
                If boolOK > 0 Then
                    ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
                Else
                    ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
                End If

                'Ersten Datensatz markieren
                Dim dgrd As DataGrid = UC_Flexi.GetDGMain()

                If dgrd.Items.Count > 0 Then
                    ' After the change the first row is selected again; with an empty grid no row
                    ' is selected.
                    dgrd.SelectedIndex = 0
                End If

                'Wenn Datensatz in Merkliste liegt dann diesen entfernen
                If MainPagePropertys.lstMerkliste.Contains(CurrentTextboxID) Then
                    ' The affected record is removed from lstMerkliste and the list view is
                    ' reloaded so it no longer shows there.
                    MainPagePropertys.lstMerkliste.Remove(CurrentTextboxID)
                    UC_Flexi.ReloadMerkliste()
                End If

            End If

        End If

    End Sub

#End Region

#Region "Flexi Aktivieren"

    ''' <summary>
    ''' Follows the same steps as DeleteFlexiRow, but requires a selected row and accepts no bulk
    ''' check.
    ''' </summary>
    Async Sub Restore()

        'Falls kein Datensatz selektiert ist
        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub

        'MessageBox mit der Frage ob der Datensatz aktiviert werden soll
        If Await ShowMessageBox(CurrentWindow, "Datensatz aktivieren", "Soll der selektierte Datensatz aktiviert werden?",
                              "Ja", "Nein", "", "", 0) = True Then
            Dim CurrentTextboxID As Long = MainPagePropertys.lngActID

            Dim boolOK As Long = Await SaveWithoutLockScreen()

            If boolOK > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red", 1, False)
            End If

            'Ersten Datensatz markieren
            Dim dgrd As DataGrid = UC_Flexi.GetDGMain()

            If dgrd.Items.Count > 0 Then
                dgrd.SelectedIndex = 0
            End If

            'Wenn Datensatz in Merkliste liegt dann diesen entfernen
            If MainPagePropertys.lstMerkliste.Contains(CurrentTextboxID) Then
                MainPagePropertys.lstMerkliste.Remove(CurrentTextboxID)
                UC_Flexi.ReloadMerkliste()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Unlike Restore, this writes directly: it sets the Löschen column to 0 for the current FuGID
    ''' in tblFahrzeugeundGeräte and then reloads the grid.
    ''' </summary>
    Private Async Sub btnRestore_Click(sender As Object, e As RoutedEventArgs)

        'Falls kein Datensatz selektiert ist
        If UC_Flexi.GetDGMain().SelectedIndex = -1 Then Exit Sub

        If Await ShowMessageBox(CurrentWindow, "Objekt wiederherstellen", "Soll das selektierte Objekt wiederhergestellt werden?",
                              "Ja", "Nein", "", "", 0) = True Then
            Dim SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Using disposes the connection even if UpdateTable throws.
            Using SQLConn
                Dim dicUpdate As New Dictionary(Of String, String)
                ' The dictionary holds strings, so the value 0 is stored as "0".
                dicUpdate.Add("Löschen", 0)
                SQL.UpdateTable("tblFahrzeugeundGeräte", "FuGID", MainPagePropertys.lngActID, "", dicUpdate, SQLConn)
            End Using

            ' The grid reload runs after the connection is disposed.
            RefreshUCFlexi(Nothing, Nothing)
        End If

    End Sub

#End Region

#Region "Save"

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Confirmation is asked only when there are unsaved changes; answering No leaves edit mode
        ' as it is.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then Return
        End If

        'Box aktivieren/sperren
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)

        'Hier alle Felder sperren
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        Dim lngReturn As Long = Await SaveWithoutLockScreen()

        ' Positive values count as success; on failure the status message gets 2 instead of 1 as
        ' its third argument.
        If lngReturn > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2, False)
        End If

    End Sub
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)

    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        ' The flag must be set before the save so SaveWithoutLockScreen rebuilds the change list
        ' from the lock fields; it is cleared again afterwards.
        MainPagePropertys.boolSaveAndNext = True
        Dim lngReturn As Long = Await SaveWithoutLockScreen()
        MainPagePropertys.boolSaveAndNext = False

        ' When validation failed, the user's input stays in place instead of being reset to a new
        ' record.
        If Len(strCheckBeforeSave) > 0 Then Exit Sub

        If lngReturn > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 1, False)
        End If


        'Box aktivieren/sperren
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        ' After saving, the page goes straight back into new mode with the save buttons shown.
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

    End Sub

    ''' <summary>
    ''' Returns lngReturn, which starts at 0; when validation fails, the function ends without a
    ''' Return and also yields the default 0.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of Long)

        Dim lngReturn As Long

        'Prüfen ob die Mussfelder ausgefüllt sind
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        ' A non-empty message means required fields are missing; nothing is written and edit mode
        ' stays on.
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
        Else
            Dim SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SQLConn
                Dim boolWriteFromScratch As Boolean = True

                ' For existing records, each changed control is walked up three parents to a
                ' StackPanel whose first child is a UC_TextblockTitle carrying the column ID; a
                ' match with any listed ID sets boolWriteFromScratch and ends the loop. A
                ' different control layout makes the casts throw.
                If MainPagePropertys.boolNew = False Then
                    boolWriteFromScratch = False
                    For i = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                        Dim CurrentColID As Long = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                        Select Case CurrentColID
                            Case 1574312433, 810759559, 1064809148
                                boolWriteFromScratch = True
                                Exit For
                        End Select
                    Next
                End If

                ' Save-and-next replaces the change list with the objects returned by
                ' SetFields_NoticeLockFields; a plain save empties it.
                If MainPagePropertys.boolSaveAndNext Then
                    Dim lstFieldObjects As List(Of Object) = SetFields_NoticeLockFields(Me)
                    MainPagePropertys.lstCheckChanges.Clear()
                    For i = 0 To lstFieldObjects.Count - 1
                        MainPagePropertys.lstCheckChanges.Add(lstFieldObjects(i))
                    Next
                Else
                    MainPagePropertys.lstCheckChanges.Clear()
                End If


                ' From here the record counts as existing, so the next save runs the
                ' changed-column check.
                MainPagePropertys.boolNew = False

                SetFields_LockVisibility(Visibility.Collapsed, Me)

                ' Fields are locked and the save buttons hidden with ID 0 passed, as opposed to
                ' the abort path, which passes lngOldID.
                ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

            End Using

            MainPagePropertys.boolSaveAndNext = False

            Return lngReturn

        End If
    End Function

#End Region

End Class
