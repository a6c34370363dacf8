' Provides the page for creating a record in the Fremdgeräte table, and for reviewing changes
' before saving it. State is shared through DicMainPages(lngActDBObjectID).MainPagePropertys:
' boolnew picks which tab and buttons are shown, and lstCheckChanges holds the changed controls.
' The add button fills that list, LoadMTI_Save turns it into a summary on the second tab, and
' btnSave_Click passes it to SaveData. On success the list is cleared and the record is no longer
' treated as new.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports cyneren.base

Public Class SubPage_Fremdgeraete_Neu
    ''' <summary>
    ''' Filled by SetAllFieldSettings_NEW at initialization. Txt_Change checks it to decide whether
    ''' the add button is enabled.
    ''' </summary>
    Dim lstPflichtfelder As New List(Of Object)

    Dim strModulname As String = "Fremdgeräte"
    Dim strTablename As String = "tblFremdgeräte"
    Dim strTableIDField As String = "IDFremd"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection is needed only for field and combobox setup, and is disposed at End
        ' Using.
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)

            SetComboboxen(SQLConn)
        End Using
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        ' Runs only when this module is active and the page is becoming visible, so hiding the
        ' page does nothing.
        If strActModul = strModulname AndAlso CBool(e.NewValue) Then
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew Then
                mti_Pflichtangaben.Visibility = Visibility.Visible
                btnBack_Speichern.Visibility = Visibility.Visible

                TabControl_More.SelectedIndex = 0
                ResetFields()
            Else
                mti_Pflichtangaben.Visibility = Visibility.Hidden
                btnBack_Speichern.Visibility = Visibility.Hidden

                ' For an existing record, the summary is rebuilt from the current change list
                ' before switching to the summary tab.
                LoadMTI_Save()
                TabControl_More.SelectedIndex = 1
            End If

            SetTitle_NewOrSave(DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, TeBloTitle)
        End If
    End Sub

    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        TabControl_More.SelectedIndex = 0
    End Sub

    Private Sub btnAddObject_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Cleared first so that repeated clicks replace the collected changes instead of adding to
        ' them.
        DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.clear()

        FillChangeList_New(Me, lngActDBObjectID)

        LoadMTI_Save()

        TabControl_More.SelectedIndex = 1
    End Sub

    Sub LoadMTI_Save()
        WP_CheckChanges.Children.Clear()

        For i = 0 To DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.count - 1 Step 1

            ' The label is read from the first child of the StackPanel three parents above the
            ' control. A control placed in any other layout makes this cast fail.
            Dim uc_d = CType(CType(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle)
            Dim strTyp = DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType().Name

            ' ToggleSwitch values come from IsOn and are shown as Ja/Nein, so True becomes "Ja".
            ' Other controls show their Text.
            If strTyp = "ToggleSwitch" Then
                CreateChangesBorder("", uc_d.UC_Text, Replace(Replace(CStr(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).ison), "False", "Nein"), "True", "Ja"), WP_CheckChanges)
            Else
                CreateChangesBorder("", uc_d.UC_Text, CStr(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).text), WP_CheckChanges)
            End If

        Next

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)

        ShowLoading_Page(True, brdLoading)

        ' A positive return value means the save succeeded. It is also the value both success
        ' checks below depend on.
        Dim lngNewID = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

        SQLConn.Close()
        SQLConn.Dispose()

        If lngNewID > 0 Then
            DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
            ' With boolnew set to False, the next time the page becomes visible it takes the
            ' existing-record branch.
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
            ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0L)
        End If

        If lngNewID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If

        ' The lock screen is released whether or not the save succeeded.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub

    Sub Txt_Change(ByVal sender As Object, ByVal e As RoutedEventArgs)
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)
    End Sub

    Private Sub ResetFields()
        ' Disables saving and clears the summary so that no change list from an earlier record is
        ' shown.
        SetFields_Reset(Me)
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False
        WP_CheckChanges.Children.Clear()
    End Sub

    Private Sub Abort(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Only releases the lock. The fields and the change list are left unchanged.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
End Class
