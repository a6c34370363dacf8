' A WPF page for entering a record collects required fields, lists the pending changes for review
' on a second tab and then writes them through SaveData. When the page becomes visible for its
' module, the new-record flag decides the mode: a new record starts with cleared fields on tab 0,
' and an existing one shows its change list on tab 1. The add button rebuilds that change list and
' renders it, and the save button persists it and resets the flags on success. All of these steps
' share state through the DicMainPages entry for this page.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL

Public Class SubPage_Vorlage_Neu

    ''' <summary>
    ''' Filled by SetAllFieldSettings_NEW during initialization and later checked by
    ''' AllFields_Change to decide whether the add button is enabled.
    ''' </summary>
    Private lstPflichtfelder As New List(Of Object)
    Private strModulname As String = "Lohnzuschläge"
    Private strTablename As String = "tblLohnzuschläge"
    Private strTableIDField As String = "LohnzuschlagID"
    ''' <summary>
    ''' Key into DicMainPages for this page's shared properties: the new flag, the change list and
    ''' the current id.
    ''' </summary>
    Private lngDBObjectID As Long = 1

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection is open only for setup and is disposed when the Using block ends.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

#Region "Felder anlegen"
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
#End Region
#Region "Werte setzen"
            SetComboboxen(SQLConn)
#End Region
        End Using
    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' Acts only when this page's module is active and the page is becoming visible, not when
        ' it is being hidden.
        If (strActModul = strModulname AndAlso CBool(e.NewValue)) Then
            If DicMainPages(lngDBObjectID).MainPagePropertys.boolnew Then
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
            Mod_PageSettings.SetTitle_NewOrSave(DicMainPages(lngDBObjectID).MainPagePropertys.boolnew, TeBloTitle)

        End If

    End Sub

    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        TabControl_More.SelectedIndex = 0
    End Sub

    Private Sub btnAddObject_Click(sender As Object, e As RoutedEventArgs)
        ' Clearing first keeps entries from an earlier pass from piling up before
        ' FillChangeList_New rebuilds the list.
        DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.clear()
        FillChangeList_New(Me, lngActDBObjectID)
        LoadMTI_Save()
        TabControl_More.SelectedIndex = 1
    End Sub



    Private Sub LoadMTI_Save()
        ' Cleared so that repeated calls show each change only once.
        WP_CheckChanges.Children.Clear()

        For i = 0 To DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.count - 1
            ' The label comes from the first child of the StackPanel three levels above the
            ' changed control, so each field's layout must keep that nesting.
            Dim ucTitle As UC_TextblockTitle = CType(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0)
            Select Case DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType.Name
                Case "ToggleSwitch"

                    ' A ToggleSwitch has no text, so its ison value is shown as "Ja" or "Nein" by
                    ' string replacement.
                    CreateChangesBorder("", ucTitle.UC_Text, Replace(Replace(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).ison, "False", "Nein"), "True", "Ja"), WP_CheckChanges)

                Case Else
                    CreateChangesBorder("", ucTitle.UC_Text, DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).text, WP_CheckChanges)
            End Select


        Next
    End Sub


    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            ShowLoading_Page(True, brdLoading)
            Dim dblActID = SaveData(strTablename, strTableIDField, DicMainPages(lngDBObjectID).lngactid, DicMainPages(lngDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn)
            ' A positive id means the save worked; the record is then treated as existing, so the
            ' next time the page becomes visible it opens on tab 1.
            If dblActID > 0 Then
                DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
                DicMainPages(lngDBObjectID).MainPagePropertys.boolnew = False
                Mod_Fields.ShowPageSaveButton(False, DicMainPages(lngActDBObjectID))
                ShowStatusInfo("Datensatz gespeichert", "Green")

            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2)
            End If

        End Using
        ' Runs after the Using block whether or not saving succeeded.
        Mod_LockScreen.SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub

    Public Sub Txt_Change(sender As Object, e As RoutedEventArgs)
        ' Re-evaluated on each call against the required fields collected at initialization.
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)

    End Sub


    Private Sub ResetFields()
        Mod_Fields.SetFields_Reset(Me)
        ' Saving and adding stay disabled until fields are changed again.
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False
        WP_CheckChanges.Children.Clear()
    End Sub


    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Releases the lock screen for this module without saving.
        Mod_LockScreen.SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
    End Sub

End Class
