' A WPF page for entering a record, reviewing the pending changes and saving them to
' tblAuftragsErinnerung through Mod_Save.SaveData. When the page becomes visible under its own
' module, the boolnew flag of the DicMainPages entry for lngActDBObjectID picks the mode. New mode
' resets the fields and shows the mandatory-field tab. Existing mode shows the change summary
' built from lstCheckChanges. The add button fills lstCheckChanges and shows the summary. The save
' button writes it and then clears the list and boolnew, so the next visit runs in existing-record
' mode.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports System.Windows.Controls.Primitives

Public Class SubPage_Unfaelle_Neu
    Inherits Page

 ''' <summary>
 ''' Passed to the field setup at initialization; Txt_Change checks it to decide whether the add
 ''' button is enabled.
 ''' </summary>
 Private lstPflichtfelder As New List(Of Object)
    ''' <summary>
    ''' Compared with strActModul so the page reacts to visibility changes only while this module is
    ''' active.
    ''' </summary>
    Private strModulname As String = "Auftragsmanager"
    Private strTablename As String = "tblAuftragsErinnerung"
    Private strTableIDField As String = "AuftragsErinnID"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Mod_Fields.SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
        End Using
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
    ' Fills the first child of the name control with personnel entries for the current client,
    ' passing Date.MinValue for both date arguments.
    SetComboSource_Personaldaten(UC_Pflichtangaben_Name.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, SQLConn, "Personal", Date.MinValue, Date.MinValue)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Runs only when the page turns visible (NewValue True) and the active module matches;
        ' hiding the page does nothing.
        If strActModul = strModulname AndAlso e.NewValue Then
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew Then
                mti_Pflichtangaben.Visibility = Windows.Visibility.Visible
                btnBack_Speichern.Visibility = Windows.Visibility.Visible
                TabControl_More.SelectedIndex = 0
                ResetFields()
                ' The dates are set after ResetFields so the reset cannot overwrite the default of
                ' today.
                UC_Pflichtangaben_Datum.Content.children(0).SelectedDate = Now
                UC_Pflichtangaben_Auftragsdatum.Content.children(0).SelectedDate = Now
            Else
                mti_Pflichtangaben.Visibility = Windows.Visibility.Collapsed
                btnBack_Speichern.Visibility = Windows.Visibility.Collapsed
                ' The summary is rebuilt before tab 1 is selected, so it shows the current pending
                ' changes.
                LoadMTI_Save()
                TabControl_More.SelectedIndex = 1
            End If
            Mod_PageSettings.SetTitle_NewOrSave(DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, TeBloTitle)
        End If
    End Sub

    Private Sub LoadMTI_Save()
        WP_CheckChanges.Children.Clear()
        For i = 0 To DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.count - 1
            ' The label comes from the first child of the StackPanel three parents above the
            ' changed control, so every control in lstCheckChanges must sit in that layout or the
            ' cast fails.
            Dim ucTextblockTitle As UC_TextblockTitle = CType(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0)
            Select Case DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType().Name
                Case "ToggleSwitch"
                    ' A toggle's ison value is shown in German, for example True becomes "Ja" and
                    ' False becomes "Nein".
                    CreateChangesBorder("", ucTextblockTitle.UC_Text, Replace(Replace(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).ison, "False", "Nein"), "True", "Ja"), Me.WP_CheckChanges)
                Case Else
                    CreateChangesBorder("", ucTextblockTitle.UC_Text, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).text, Me.WP_CheckChanges)
            End Select
        Next
    End Sub

    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        TabControl_More.SelectedIndex = 0
       End Sub

  Private Sub btnAddObject_Click(sender As Object, e As RoutedEventArgs)
        ' Cleared before refilling so entries from an earlier attempt are not listed twice.
        DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.clear
        Mod_Fields.FillChangeList_New(Me, lngActDBObjectID)
        LoadMTI_Save()
        TabControl_More.SelectedIndex = 1
    End Sub

      Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
   ShowLoading_Page(True, brdLoading)
            Dim lngNewObjectID As Long = Mod_Save.SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConnection, True)

            ' A result above zero counts as success; only then are the pending changes dropped and
            ' the page switched out of new mode.
            If lngNewObjectID > 0 Then
            DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
            ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
            End If

            If lngNewObjectID > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If

        End Using

        ' Runs after the Using block whether or not the save succeeded, releasing the lock screen
        ' and hiding the loading overlay.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub

    Public Sub Txt_Change(sender As Object, e As RoutedEventArgs)
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)
    End Sub
    Private Sub ResetFields()
        Mod_Fields.SetFields_Reset(Me)
        ' Both buttons stay disabled until Txt_Change finds the mandatory fields satisfied.
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False
        WP_CheckChanges.Children.Clear
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Releases the lock screen without saving anything.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
End Class
