' Creates or edits one record of the "tbl Leistungsbereiche" table, keyed by LBID, across two
' tabs: mandatory fields and a change summary. Page_Initialized registers the page's fields, fills
' lstPflichtfelder and loads the combobox. The page's mode lives in
' DicMainPages(lngActDBObjectID).MainPagePropertys, whose boolnew flag decides on each show
' whether to reset the fields or list the pending changes. Txt_Change enables the add button once
' the mandatory fields pass, the add button rebuilds and shows lstCheckChanges, and saving writes
' those changes, then clears them and switches the page to edit mode.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports Syncfusion.UI.Xaml.Grid

Public Class SubPage_Leistungsbereiche_Neu
    'Globals
    Private lstPflichtfelder As New List(Of Object)
    ''' <summary>
    ''' Compared with strActModul so visibility changes only act while this module is active.
    ''' </summary>
    Private strModulname As String = "Leistungsbereiche"
    Private strTablename As String = "tbl Leistungsbereiche"
    Private strTableIDField As String = "LBID"
#Region "New - Load"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection is disposed once the field settings and combobox source are set.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Alle Komponenten auf dieser Seite auslesen
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
            SetComboboxen(SQLConn)
        End Using

    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)
        ' The combobox is the first child of the header control's content; the client ID and
        ' current year are passed.
        SetComboSource_Grobeinteilung(UC_Kopfdaten_GrobNr.Content.children(0), "Grobeinteilung|Text", "Grobeinteilung", "GrobNr", lngActClientID, SQLConn, Now.Year)
    End Sub

#End Region
#Region "VisibleChanged"
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' e.NewValue is True only when the page becomes visible, so hiding it does nothing.
        If strActModul = strModulname AndAlso CBool(e.NewValue) Then
            ' A new record opens the mandatory-field tab (index 0) with cleared fields, while an
            ' existing one hides that tab and shows the change summary (index 1).
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew Then
                mti_Pflichtangaben.Visibility = Visibility.Visible
                btnBack_Speichern.Visibility = Visibility.Visible
                TabControl_More.SelectedIndex = 0
                ResetFields()
            Else
                mti_Pflichtangaben.Visibility = Visibility.Collapsed
                btnBack_Speichern.Visibility = Visibility.Collapsed
                LoadMTI_Save()
                TabControl_More.SelectedIndex = 1
            End If
            SetTitle_NewOrSave(DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, TeBloTitle)
        End If


    End Sub

#End Region
#Region "ButtonClicks"

    'Press Button "Zurück"
    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        ' Only switches tabs, so the collected changes stay in place.
        TabControl_More.SelectedIndex = 0
    End Sub

    'Press Button Add
    Private Sub btnAddObject_Click(sender As Object, e As RoutedEventArgs)
        'Liste löschen damit die Änderungen alle weg sind
        DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.clear()
        ' Because the list was just cleared, it holds only the current field state and no entries
        ' from earlier clicks.
        FillChangeList_New(Me, lngActDBObjectID)
        LoadMTI_Save()
        TabControl_More.SelectedIndex = 1
    End Sub
    Private Sub LoadMTI_Save()
        ' Clearing first keeps repeated calls from adding duplicate borders.
        WP_CheckChanges.Children.Clear()
        For i = 0 To DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.count - 1
            'Werte auslesen und in das WrapPanel eintragen
            Dim strParentUC As UC_TextblockTitle = CType(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0)
            Dim strType As String = DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType.Name
            Select Case strType
                Case "ToggleSwitch"
                    ' The switch state is shown in German, so "True" becomes "Ja" and "False"
                    ' becomes "Nein".
                    CreateChangesBorder("", strParentUC.UC_Text, Replace(Replace(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).ison, "False", "Nein"), "True", "Ja"), WP_CheckChanges)
                Case Else
                    CreateChangesBorder("", strParentUC.UC_Text, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).text, WP_CheckChanges)
            End Select
        Next
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        ShowLoading_Page(True, brdLoading)
        Dim Checkreturn = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
        SQLConn.Close()
        SQLConn.Dispose()
        ' A result above zero means success; setting boolnew to False makes the next show use edit
        ' mode.
        If Checkreturn > 0 Then
            DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
            ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If
        ' The lock is released after both outcomes.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
        ShowLoading_Page(False, brdLoading)
    End Sub
#End Region

    Public Sub Txt_Change(sender As Object, e As RoutedEventArgs)
        'Speichern Button wird Aktiviert oder Deaktiviert
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)
    End Sub

    'Feldwerte Zurücksetzen
    Private Sub ResetFields()
        SetFields_Reset(Me)
        ' Saving and adding stay disabled until Txt_Change finds the mandatory fields filled.
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False
        WP_CheckChanges.Children.Clear()
    End Sub

    'Bearbeitung Verlassen
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
    End Sub

End Class
