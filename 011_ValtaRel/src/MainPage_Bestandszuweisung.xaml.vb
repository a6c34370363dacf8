Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports Esri.ArcGISRuntime.Symbology
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports cyneren.base

Partial Public Class MainPage_Bestandszuweisung

    Inherits Page

    'Variables
    'MainPagePropertys represent all the important variables
    '----------------------------------------------------
    Public MainPagePropertys As New clsMainPagePropertys(97) With {
        .lngSourceID = 28,
        .lngAreaID = 28,
        .strTableIDField = "Bestandsnr",
        .ObjPage = Me
    } 'Pagename and AreaID (needed for Notes, Media, etc.)
    'Set AreaID and TableIDField name of the database table

    'The SaveTablename an describe a specific one (for exp.: Delete User, add User...)
    'Set SaveTablename if variable 'MainPagePropertys.strTableIDField' is not the primekey of the data table
    Private strSaveTablename As String = "tblBestand"

    'Timer which is needed to check if scrollbars reached the end
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    'Space for the message to show before saving data
    Private strCheckBeforeSave As String = ""


    'Page Load Events
    '----------------------------------------------------
    'Do not add code to this event!
    'Initializes Variables and Fields behind the page
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)


        ' Ctrl+S saves and Ctrl+W saves and starts a new entry. The bindings sit on the page, so
        ' they respond while focus is in any of its fields.
        Dim newRoutedCommand As New RoutedCommand
        newRoutedCommand.InputGestures.Add(New KeyGesture(Key.S, ModifierKeys.Control))
        Dim newCommandBinding As New CommandBinding(newRoutedCommand, AddressOf BtnSave_Click)

        Dim newRoutedCommandAndNext As New RoutedCommand
        newRoutedCommandAndNext.InputGestures.Add(New KeyGesture(Key.W, ModifierKeys.Control))
        Dim newCommandBindingAndNext As New CommandBinding(newRoutedCommandAndNext, AddressOf btnSaveAndNext_Click)

        Me.CommandBindings.Add(newCommandBinding)
        Me.CommandBindings.Add(newCommandBindingAndNext)

        ' The combobox is the first child of the UC_Bauwerk content. Picking a structure fills in
        ' its unit.
        AddHandler CType(UC_Bauwerk.Content.children(0), ComboBox).SelectionChanged, AddressOf CboBauwerk_SelectionChanged

        SetAllFieldSettings(Me, Me)

        'Work with OpenArgs
        If Len(MainPagePropertys.strOpenArgs & "") > 0 Then
            ' OpenArgs is split at "|" and parts 1 and 2 are passed on, so it needs at least three
            ' parts, for example "x|a|b".
            UC_Flexi.WorkWithOpenArgs(MainPagePropertys.DGFlexi, UC_Flexi, Split(MainPagePropertys.strOpenArgs, "|")(1), Split(MainPagePropertys.strOpenArgs, "|")(2))
        End If

        'end loading
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub


    Private Sub CboBauwerk_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        'Set Einheit of Bauwerk
        Dim arrAllValues As Object
        Try
            ' AddedItems is empty when the selection is cleared, so Item(0) throws and the handler
            ' returns. The unit text is then left unchanged.
            arrAllValues = CType(e.AddedItems.Item(0), System.Data.DataRowView).Row.ItemArray
        Catch ex As Exception
            Exit Sub
        End Try


        Dim strSQL As String = "SELECT tblBauwerke.Einheit
        FROM tblBauwerke
        WHERE (((tblBauwerke.ClientID)=" & lngActClientID & ") AND ((tblBauwerke.Bauwerk)=@Bauwerk))"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                ' The combo source selects only the Bauwerk column, so the first item of the row
                ' is the structure name.
                SQLCmd.Parameters.AddWithValue("@Bauwerk", arrAllValues(0))
                Using SQLRead As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    ' If several rows match, the last one read wins. If no row matches, the unit
                    ' text keeps its previous value.
                    Do While SQLRead.Read
                        UC_Einheit.Content.children(0).text = Functions.Nz(SQLRead.GetValue(0), "")
                    Loop
                End Using
            End Using
        End Using
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
        Dim strSQL As String
        strSQL = "SELECT Bauwerk FROM tblBauwerke WHERE ClientID=" & lngActClientID & " GROUP BY Bauwerk ORDER BY Bauwerk"
        ' tblBestand keeps both by their names (the duplicate check compares the texts), so each list's value is its name
        SetValues.SetComboSource(UC_Bauwerk.Content.children(0), strSQL, "Bauwerk|Text", "Bauwerk", "Bauwerk", SQLConn)
        SetValues.SetComboSource_NKAbschnitte(UC_Abschnitt.Content.children(0), "Abschnitt|Text", "Abschnitt", "Abschnitt", lngActClientID, SQLConn)
    End Sub


    'Page Visibility Changed Event
    '----------------------------------------------------
    'Add Code in PageVisibleChange_ToVisible!

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub


    'General Page Buttons (always visible)
    '----------------------------------------------------
    'btnNew_Click - in most cases mandatory
    'SetFields_ToNew() is mandatory for creating new entries
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Both clicks and direct calls do nothing while the New button is collapsed.
        If btnNew.Visibility = Visibility.Collapsed Then Exit Sub

        'Sets boolNew (New is being created) to True
        MainPagePropertys.boolNew = True

        'Set Fields to default (use the first ComboboxID if more than 1 there is a Comboboxstack)
        SetFields_ToNew(Me, False, UC_Bauwerk.Content.children(0), MTC, Nothing)

        'Set Save Buttons Visible
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

    End Sub


    'Copy row (also constitutes the creation of a new entry)
    Public Sub CopyFlexiRow()
        'Copy - optional only if no changes are necessary
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            ' The fields are first reset as for a new entry, then refilled from the selected
            ' record. boolCopy marks the next save as a copy.
            btnNew_Click(Nothing, Nothing)

            'Set Fields from content
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)

            'Set copy boolean
            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub


    'Save Data
    '-----------------------------------------------------------------------------
    '1. Button/Shortcutkey
    'Customize - should always prompt the user when errors occur!
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveWithoutLockScreen()
    End Sub
    '-----------------------------------------------------------------------------


    'Flexi Row Changed
    'Shows Info in Infobar, Switches to relevant tabs and Writes Rest of Data in Fields
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) 'Optional (but under these Events should be the rest. of this Chapter)
        ' boolAllowChanges is True only while this handler runs and is cleared at the end on every
        ' path.
        MainPagePropertys.boolAllowChanges = True

        'Änderungs/Speicherung abfangen
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            'Daten aus selektierter Zeile lesen
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                MainPagePropertys.lngActID = CType(MainPagePropertys.DGFlexi.SelectedItem, Object)(MainPagePropertys.strTableIDField)
                ' lngOldID keeps the loaded record so that Abort can hand it to ShowPageSaveButton
                ' and return to it.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                'Schreibe alle Daten ins Feld (Read)
                UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True)

                SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            End If
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub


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

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Private Sub MI_EditPflegegänge_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(99, "")
    End Sub

    Public Async Sub DeleteFlexiRow()

        Dim DGselect As DataGrid = UC_Flexi.GetDGMain
        ' Only one record can be deleted at a time, so several selected rows are refused before
        ' the confirmation prompt.
        If DGselect.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
            ' The ID is kept here because lngActID follows the grid selection, which the rebuild
            ' and reselection below can change. It is needed afterwards to remove the entry from
            ' lstMerkliste.
            Dim lngSelect As Long = MainPagePropertys.lngActID

            'Delete SQL
            strSQL = "DELETE FROM tblBestand
            WHERE ((tblBestand.Bestandsnr) = " & MainPagePropertys.lngActID & ")"
            SQL.ExecuteSQLString(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)

            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
            If Len(MainPagePropertys.strOpenArgs) > 0 Then UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
            If DGselect.Items.Count > 0 Then DGselect.SelectedIndex = 0

            If MainPagePropertys.lstMerkliste.Contains(lngSelect) Then
                MainPagePropertys.lstMerkliste.Remove(lngSelect)
                UC_Flexi.ReloadMerkliste()
            End If
        End If

    End Sub

    'Events which were optional
    '-----------------------------------------------------------------------------

    'Abort input
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' A confirmation is asked only when there are pending changes.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If

        'Set buttons to invisible (save,abort...)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)

        'New Function to unlock Fields
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub


    'Must Customize
    '-----------------------------------------------------------------------------
    'Save Data for most Pages
    Private Async Function SaveWithoutLockScreen() As Task
        'Check if data is ok
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        'Save Data
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' New records are always checked for duplicates.
            Dim boolMandatory = True
            'mandatory
            If Not MainPagePropertys.boolNew Then
                boolMandatory = False
                For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                    ' For an existing record the duplicate check runs only when a changed control
                    ' belongs to one of the two listed column IDs. The ID is read from the title
                    ' control in the StackPanel three parents above each changed control. Any
                    ' other edit saves without the check.
                    Select Case CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                        Case "857924641", "-1247849715"    'FBKZ, LängeAktuell
                            boolMandatory = True
                            Exit For
                    End Select
                Next
            End If

            ' A duplicate is any other tblBestand row of the client with the same Abschnitt and
            ' Bauwerk, compared on the displayed combobox text. One matching row is enough to stop
            ' the save.
            If boolMandatory Then
                Using cmd As New SqlCommand("SELECT tblBestand.Bestandsnr
                FROM tblBestand
                WHERE (((tblBestand.Abschnitt)=@Abschnitt) AND ((tblBestand.Bauwerk)=@Bauwerk) AND ((tblBestand.ClientID)=@ClientID) AND ((tblBestand.Bestandsnr)<>@Bestandsnr))", SQLConn)
                    cmd.Parameters.AddWithValue("@Abschnitt", CStr(UC_Abschnitt.Content.children(0).text & ""))
                    cmd.Parameters.AddWithValue("@Bauwerk", CStr(UC_Bauwerk.Content.children(0).text & ""))
                    cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                    cmd.Parameters.AddWithValue("@Bestandsnr", If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID))

                    Using reader As SqlDataReader = cmd.ExecuteReader
                        If reader.HasRows Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Doppelter Wert entdeckt!", "Ok", "", "", "", 0)
                            ' A non-empty strCheckBeforeSave tells btnSaveAndNext_Click that the
                            ' save stopped, so the form is not reset to a new entry.
                            strCheckBeforeSave = "save_abort"
                            Exit Function
                        End If
                    End Using
                End Using
            End If

            Dim lngSaveID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

            ' On save-and-next, the fields returned by SetFields_NoticeLockFields stay in the
            ' change list for the next entry. A plain save empties the list.
            If MainPagePropertys.boolSaveAndNext Then
                Dim lstNoticeLocks As List(Of Object) = SetFields_NoticeLockFields(Me)

                MainPagePropertys.lstCheckChanges.Clear()
                For i As Integer = 0 To lstNoticeLocks.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstNoticeLocks(i))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            'set bool to update
            MainPagePropertys.boolNew = False

            'set fields to lock
            SetFields_LockVisibility(Visibility.Collapsed, Me)

            'Set Save Buttons Visible
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

            ' SaveData returns the saved record ID. A value of 0 or less counts as not saved.
            If lngSaveID > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
        End Using
        MainPagePropertys.boolSaveAndNext = False
    End Function

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        'Save Data
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        ' Either a plausibility message or the duplicate abort leaves strCheckBeforeSave
        ' non-empty. The entered values then stay in the form for correction.
        If Len(strCheckBeforeSave) > 0 Then
            Exit Sub
        End If

        'New
        SetFields_ToNew(Me, True, UC_Bauwerk.Content.children(0), MTC, Nothing)

        'set buttons to save instead of changes
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
    End Sub

End Class
