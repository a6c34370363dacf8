' Drives an editing page over the table tblRechnungen, whose records are keyed by the field
' RechnID. Selecting a grid row puts that record's ID into the shared MainPagePropertys and fills
' the fields and the media tab; New, Copy, Save, Save-and-next, Abort and Delete then act on that
' ID. MainPagePropertys carries the state all handlers share: the current and previous ID, the
' new, copy and save-and-next flags, and lstCheckChanges, the list of edited controls that
' SaveData writes. Saving runs a plausibility check first, then writes through a freshly opened
' SQL connection and resets flags and buttons.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Threading
Imports System.Security.Policy
Imports MahApps.Metro.Controls
Imports Esri.ArcGISRuntime.UI
Imports System.Windows.Controls
Imports cyneren.base

Public Class MainPage_Kreditorenrechnungen
    Inherits Page


#Region "Kopfdaten zur Seite"
#Region "Click-Events"

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

#End Region

#Region "Formbuilder und Properties"

    ''' <summary>
    ''' Page state shared by every handler here; ObjPage points back to this page and
    ''' strTableIDField names the key column read from grid rows and used in the DELETE statement.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(104) With {.lngSourceID = 34, .lngAreaID = 5, .strTableIDField = "RechnID", .ObjPage = Me}

    ''' <summary>
    ''' Target table for both the DELETE statement and SaveData.
    ''' </summary>
    Private strSaveTablename As String = "tblRechnungen"

#End Region

#Region "Timer"

    Private TimerSetData As DispatcherTimer = New DispatcherTimer() With {.Tag = "Start"}

#End Region

    ''' <summary>
    ''' Result of the last save attempt: empty means the check passed and nothing failed.
    ''' btnSaveAndNext_Click reads it after awaiting the save to decide whether to open a fresh
    ''' record.
    ''' </summary>
    Private strCheckBeforeSave As String = ""
#End Region

#Region "Formbuilder"

#Region "Initialisierung"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Me.Grid_Page, Me.UC_Flexi, Me.UC_Search.Content.children(0), Me.MTC, Me.TabControl_More, Me.btnClosePage, Me.btnRefresh, Me.btnNotchIn, Me.btnNotchOut, Me.btnFavorite, False, True, Nothing, 0, Me.DDB_Help, True)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
        SetValues.SetComboSource_Lieferanten(Me.UC_LieferantJD.Content.children(0), "NameVorname|Text", "NameVorname", "LieferantJD", lngActClientID, SQLConn, 0)
        ' Supplier choices are loaded with 0 as the last argument, while vehicles and external
        ' devices are also filtered by the active year.
        SetValues.SetComboSource_FahrzeugeUndGeräte(Me.UC_Kennzeichen.Content.children(0), "Kennzeichen|Text", "Kennzeichen", "Kennzeichen", lngActClientID, SQLConn, lngActYear)
        SetValues.SetComboSource_Fremdgeräte(Me.UC_FremdID.Content.children(0), "Kennzeichen|Text", "Kennzeichen", "IDFremd", lngActClientID, SQLConn, lngActYear)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the switch to visible triggers the refresh; hiding the page does nothing.
        If CBool(e.NewValue) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

#End Region

#Region "New, Copy, Save, Delete"

    ''' <summary>
    ''' Neuer Datensatz
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' CopyFlexiRow calls this directly, so a collapsed New button blocks copying as well as
        ' new records.
        If btnNew.Visibility = Visibility.Collapsed Then Exit Sub

        MainPagePropertys.boolNew = True
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
    End Sub

    ''' <summary>
    ''' Kopiere Datensatz
    ''' </summary>
    Public Sub CopyFlexiRow()
        ' Count = Nothing compares against 0, the Integer default, so copying happens only while
        ' no edits are pending.
        If MainPagePropertys.lstCheckChanges.Count = Nothing Then
            btnNew_Click(Nothing, Nothing)
            ' Refills the blank new record from the current lngActID, and boolCopy then tells
            ' SaveData the record is a copy.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Löschen des gewählten Datensatzes
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim DGMain As DataGrid = Me.UC_Flexi.GetDGMain()
        ' Only single-row deletion is supported; several selected rows are rejected before any
        ' confirmation.
        If DGMain.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
                ' Captured before the grid is rebuilt, because selecting row 0 below raises
                ' SelectionChanged, which overwrites lngActID.
                Dim lngDeleteID As Long = MainPagePropertys.lngActID
                Mod_Ressourcenmanager_Funktionen.strSQL = "DELETE FROM " & strSaveTablename & vbCrLf & "            WHERE ((" & strSaveTablename & "." & MainPagePropertys.strTableIDField & ") = " & MainPagePropertys.lngActID & ")"
                SQL.ExecuteSQLString(Mod_Ressourcenmanager_Funktionen.strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)
                Me.UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
                ' The rebuild drops any opening filter, so it is reapplied when the page was
                ' opened with arguments.
                If Len(MainPagePropertys.strOpenArgs) > 0 Then
                    Me.UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
                End If
                If DGMain.Items.Count > 0 Then
                    DGMain.SelectedIndex = 0
                End If
                ' Keeps the watch list free of IDs that no longer exist.
                If MainPagePropertys.lstMerkliste.Contains(lngDeleteID) Then
                    MainPagePropertys.lstMerkliste.Remove(lngDeleteID)
                    Me.UC_Flexi.ReloadMerkliste()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Abbrechen der Eingabe
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Confirmation is asked only when there are unsaved edits; ShowPageSaveButton gets
        ' lngOldID so the previously shown record returns.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    ''' <summary>
    ''' Speichern der Daten
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveWithoutLockScreen()
    End Sub

    ''' <summary>
    ''' Speichern und neuen Datensatz beginnen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Set before the save so SaveWithoutLockScreen keeps the locked fields as pending changes
        ' for the next record.
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        ' Stays non-empty when the check failed or a new record was not saved, so the form is not
        ' cleared in those cases.
        If Len(strCheckBeforeSave) = 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
        End If
    End Sub

    Private Async Function SaveWithoutLockScreen() As Task
        ' A non-empty message stops the save before any connection is opened and also clears the
        ' save-and-next flag.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            MainPagePropertys.boolSaveAndNext = False
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Exit Function
        End If

        Dim SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        If MainPagePropertys.boolNew = False Then
            For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                ' Each changed control must sit three parents below a StackPanel whose first child
                ' is a UC_TextblockTitle, or DirectCast throws.
                Select Case DirectCast(DirectCast(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                    Case "1574312433", "810759559", "1064809148"
                        Exit For
                End Select
            Next
        End If

        ' SaveData returns the saved record's ID; a value of 0 or less means nothing was saved.
        Dim lngSaveID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
        SQLConn.Close()
        SQLConn.Dispose()

        ' Only a failed new record stops here; for an existing record a non-positive result
        ' continues and ends in the red status at the bottom.
        If lngSaveID <= 0 AndAlso MainPagePropertys.boolNew Then
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            MainPagePropertys.boolSaveAndNext = False
            strCheckBeforeSave = "Datensatz nicht gespeichert!"
            Exit Function
        End If

        If MainPagePropertys.boolSaveAndNext Then
            ' With save-and-next, the locked fields become the pending changes, so their values
            ' are carried into the next record.
            Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For j As Integer = 0 To lstLockFields.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstLockFields(j))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        ' The record counts as no longer new once it has been saved. The outcome reaches the
        ' user only through the status line below.
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)

        ' Reached for existing records even when the save failed, so this branch reports either
        ' result.
        If lngSaveID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If

        ' Reset on every path that reaches the end, so the flag lasts for one save only.
        MainPagePropertys.boolSaveAndNext = False
    End Function

#End Region
#End Region

#Region "Datagrids"

#Region "Selection-Changed-Events"
    ''' <summary>
    ''' Tritt auf, wenn eine Zeile im Datenraster angeklickt wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">EventArgs</param>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Raised only while the selected record is being loaded and lowered again at the end of
        ' this handler.
        MainPagePropertys.boolAllowChanges = True
        ' Other code can set this flag to keep the current record when the grid selection changes.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' Reads the RechnID column of the selected row, for example 1234, which then
                ' becomes both the current and the previous ID.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                ' lngOldID is the record Abort returns to.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                Me.UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, Me.TabControl_More, False, True, True)

                ' Fills the fields from the new lngActID; CopyFlexiRow instead passes the ID
                ' explicitly.
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub
#End Region

    ''' <summary>
    ''' Liefert das Flexi-Control
    ''' </summary>
    ''' <returns></returns>
    Public Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        ' The page has no map, so callers receive Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert das Datagrid-Control
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

#End Region

#Region "UserControl"

    Public Sub RefreshPage()

    End Sub

#End Region

#Region "Help-Events"
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the user's own note for this page's DB object.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub
#End Region


End Class
