' Manages one InfoCenter entry, stored as a row in tblFieldValue with Group 'InfoCenter', the date
' text in secondFieldValue and the description in FieldValue, for the active client. All shared
' page state is read from and written to the DicMainPages entry keyed by lngDBObjectID. When the
' page is shown, boolnew selects create or edit mode and the fields are prefilled. Edits enable
' the add button, which collects the changed controls into lstCheckChanges and shows them on tab
' 1. Save or delete then runs SQL, refreshes the month and releases the lock screen.
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Types
Imports System.Windows
Imports System.Windows.Controls

Public Class SubPage_Infocenter_Neu

    ''' <summary>
    ''' Required-field controls, filled by SetAllFieldSettings_NEW at initialisation and checked by
    ''' Txt_Change to decide whether btnAddObject is enabled.
    ''' </summary>
    Private lstPflichtfelder As New List(Of Object)
    Private strModulname As String = "Infocenter"
    Private strTablename As String = "tblFieldValue"
    Private strTableIDField As String = "FieldValueID"
    ''' <summary>
    ''' Key into Mod_Funktionen.DicMainPages; every read of boolnew, ActMarkDate, acttermin and
    ''' lstCheckChanges goes through this entry.
    ''' </summary>
    Private lngDBObjectID As Long = 76

    Private Sub Page_Initialized(sender As Object, e As System.EventArgs)

        ' The connection only lives for initialisation and is disposed once SetComboboxen returns;
        ' field settings are registered before the comboboxes are set.
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)

            Call Mod_Fields.SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)

            Call SetComboboxen(SQLConn)

        End Using

    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' IsVisibleChanged also fires when the page is hidden, so the page only reacts when
        ' Infocenter is the active module and NewValue is True.
        If Mod_Funktionen.strActModul = strModulname Then

            If e.NewValue Then

                ' ResetFields runs before the prefill in both branches so the reset cannot wipe
                ' the values written afterwards.
                If Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.boolnew Then
                    mti_Pflichtangaben.Visibility = Visibility.Visible
                    btnBack_Speichern.Visibility = Visibility.Visible
                    btnDeleteObject.Visibility = Visibility.Collapsed

                    'Datensatzanzeige auf Index 0
                    TabControl_More.SelectedIndex = 0

                    Call ResetFields()

                    ' New mode fills only the date picker's SelectedDate from ActMarkDate and
                    ' keeps the delete button collapsed.
                    UC_Kopfdaten_Datum.Content.children(0).selecteddate = Mod_Funktionen.DicMainPages(lngDBObjectID).ActMarkDate

                Else
                    mti_Pflichtangaben.Visibility = Visibility.Visible
                    btnBack_Speichern.Visibility = Visibility.Visible
                    btnDeleteObject.Visibility = Visibility.Visible

                    'Datensatzanzeige auf Index 0
                    TabControl_More.SelectedIndex = 0

                    Call ResetFields()

                    ' Edit mode writes ActMarkDate and acttermin as text; save and delete later
                    ' match the stored row on these same two values.
                    UC_Kopfdaten_Datum.Content.children(0).text = Mod_Funktionen.DicMainPages(lngDBObjectID).ActMarkDate
                    UC_Kopfdaten_Beschreibung.Content.children(0).text = Mod_Funktionen.DicMainPages(lngDBObjectID).acttermin
                End If

                Mod_PageSettings.SetTitle_NewOrSave(Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.boolnew, TeBloTitle)

            End If

        End If

    End Sub

    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)

        ' Returns to the entry tab without clearing lstCheckChanges.
        TabControl_More.SelectedIndex = 0

    End Sub

    Private Sub btnAddObject_Click(sender As Object, e As RoutedEventArgs)

        ' Clearing first keeps repeated clicks from accumulating duplicate change entries.
        Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.clear()
        Call Mod_Fields.FillChangeList_New(Me, Mod_Funktionen.lngActDBObjectID)

        Call LoadMTI_Save()

        ' Tab 1 holds the change summary built by LoadMTI_Save.
        TabControl_More.SelectedIndex = 1

    End Sub

    Private Sub LoadMTI_Save()

        'Alle Checks löschen
        Me.WP_CheckChanges.Children.Clear()

        'CheckChanges Feld auslesen und jedes in Einzelborder anzeigen
        For intIndex = 0 To Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.count - 1

            ' Each changed control must sit three levels below a StackPanel whose first child is a
            ' UC_TextblockTitle; that title's UC_Text becomes the label. Any other layout makes
            ' the DirectCast throw.
            Dim ChangeControl As UC_TextblockTitle = DirectCast(Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(intIndex).parent.parent.parent, StackPanel).Children(0)

            ' A ToggleSwitch is detected by type name, and its IsOn text is mapped so that True
            ' shows as "Ja" and False as "Nein"; other controls use their late-bound Text.
            If Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(intIndex).GetType.Name = "ToggleSwitch" Then
                Call Mod_Funktionen.CreateChangesBorder("", ChangeControl.UC_Text, Replace(Replace(Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(intIndex).ison, "False", "Nein"), "True", "Ja"), Me.WP_CheckChanges)
            Else
                Call Mod_Funktionen.CreateChangesBorder("", ChangeControl.UC_Text, Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(intIndex).text, Me.WP_CheckChanges)
            End If

        Next

    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Call Mod_Funktionen.ShowLoading_Page(True, brdLoading)

        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)

            If Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.boolnew Then

                ' The insert takes lstCheckChanges(0) as secondFieldValue and (1) as FieldValue,
                ' so it relies on the order of the change list. Fewer than two entries throw here,
                ' before the Try. Quotes are doubled, so O'Neil becomes 'O''Neil'.
                Dim SQLString As String = "INSERT INTO tblFieldValue ( [Group], secondFieldValue, FieldValue, ClientID ) 
                SELECT 'InfoCenter' AS Ausdr1, '" & Replace(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(0).text, "'", "''") & "' AS Ausdr2, '" & Replace(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(1).text, "'", "''") & "' AS Ausdr3, " & Mod_Funktionen.lngActClientID & " AS Ausdr4"

                Try

                    Call cyneren.base.SQL.ExecuteSQLString(SQLString, SQLConn)

                    ' SetMonthComplete is only reached after ExecuteSQLString returns without an
                    ' exception.
                    Mod_Funktionen.DicMainPages(lngDBObjectID).SetMonthComplete(Mod_Funktionen.DicMainPages(lngDBObjectID).strActMonth)

                    Call Mod_Funktionen.ShowStatusInfo("Datensatz gespeichert", "Green", 1.0)
                Catch ex As Exception
                    Call Mod_Funktionen.ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2.0)
                End Try

            Else

                ' The new values come from the visible fields, while the row to change is located
                ' by the previous ActMarkDate and acttermin texts together with client and group.
                Dim SQLString As String = "UPDATE tblFieldValue SET secondFieldValue='" & Replace(Me.UC_Kopfdaten_Datum.Content.children(0).text, "'", "''") & "' , FieldValue='" & Replace(Me.UC_Kopfdaten_Beschreibung.Content.children(0).text, "'", "''") & "'
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & " AND secondFieldValue='" & Replace(Mod_Funktionen.DicMainPages(lngDBObjectID).ActMarkDate, "'", "''") & "' AND FieldValue='" & Replace(Mod_Funktionen.DicMainPages(lngDBObjectID).acttermin, "'", "''") & "' AND [Group]='InfoCenter'"

                Try
                    Call cyneren.base.SQL.ExecuteSQLString(SQLString, SQLConn)


                    Mod_Funktionen.DicMainPages(lngDBObjectID).SetMonthComplete(Mod_Funktionen.DicMainPages(lngDBObjectID).strActMonth)
                    Call Mod_Funktionen.ShowStatusInfo("Datensatz gespeichert", "Green", 1.0)
                Catch ex As Exception
                    Call Mod_Funktionen.ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2.0)
                End Try

            End If

        End Using

        ' Runs whether the save succeeded or failed: the change list is emptied, the page leaves
        ' new mode and the lock screen is switched for this page's source.
        Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
        Mod_Funktionen.DicMainPages(lngDBObjectID).MainPagePropertys.boolnew = False

        Call Mod_LockScreen.SwitchLockScreen(strModulname, NavigationService.Source.ToString)

        Call Mod_Funktionen.ShowLoading_Page(False, brdLoading)

    End Sub

    Public Sub Txt_Change(sender As Object, e As RoutedEventArgs)

        ' The add button stays enabled only while AllFields_Change reports the required list as
        ' satisfied.
        Me.btnAddObject.IsEnabled = Mod_Fields.AllFields_Change(Me.lstPflichtfelder)

    End Sub

    Private Sub ResetFields()

        Call Mod_Fields.SetFields_Reset(Me)

        ' Saving and adding stay disabled until field edits re-enable them through Txt_Change.
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False

        Me.WP_CheckChanges.Children.Clear()

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Unlike the save and delete paths, aborting passes False as the third argument.
        Mod_LockScreen.SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
    End Sub

    Private Sub btnDeleteObject_Click(sender As Object, e As RoutedEventArgs)

        ' Uses the same match as the update, so every row of this client and group with identical
        ' date and description text is deleted.
        Dim strSQL As String = "DELETE FROM tblFieldValue
        WHERE ClientID=" & Mod_Funktionen.lngActClientID & " AND secondFieldValue='" & Replace(Mod_Funktionen.DicMainPages(lngDBObjectID).ActMarkDate, "'", "''") & "' AND FieldValue='" & Replace(Mod_Funktionen.DicMainPages(lngDBObjectID).acttermin, "'", "''") & "' AND [Group]='InfoCenter'"

        Using sqlConn = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)

            Try

                Call cyneren.base.SQL.ExecuteSQLString(strSQL, sqlConn)

                Mod_Funktionen.DicMainPages(lngDBObjectID).SetMonthComplete(Mod_Funktionen.DicMainPages(lngDBObjectID).strActMonth)

                Call Mod_Funktionen.ShowStatusInfo("Datensatz gelöscht", clsThememanager.Default_Green.ToString, 1.0)

            Catch ex As Exception

                Call Mod_Funktionen.ShowStatusInfo("Datensatz nicht gelöscht!", clsThememanager.Default_Red.ToString, 2.0)

            End Try

        End Using

        ' Shared state is reset after the delete attempt whatever its outcome.
        DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
        DicMainPages(lngDBObjectID).MainPagePropertys.boolnew = False

        Call Mod_LockScreen.SwitchLockScreen(strModulname, NavigationService.Source.ToString)

    End Sub

End Class
