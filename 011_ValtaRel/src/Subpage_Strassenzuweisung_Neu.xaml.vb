' A WPF page for entering and saving a record of the Strassenzuweisung module in tblTelePOI. On
' initialization the field settings are applied and the mandatory fields are gathered into
' lstPflichtfelder. Each time the page becomes visible in its own module it switches between
' new-entry mode (mandatory tab) and change mode (save tab). The collected changes live in
' lstCheckChanges of the DicMainPages entry for object 79, which this page shares. The add button
' fills that list and lists the changes; the save handler passes it to SaveData.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class SubPage_Strassenzuweisung_Neu

    ''' <summary>
    ''' Filled by SetAllFieldSettings_NEW and later checked by AllFields_Change to decide whether
    ''' the add button is enabled.
    ''' </summary>
    Private lstPflichtfelder As New List(Of Object)
    Dim strModulname As String = "Strassenzuweisung"
    Dim strTablename As String = "tblTelePOI"
    Dim strTableIDField As String = "TelePOIID"
    ''' <summary>
    ''' Key into DicMainPages; every page-state lookup here goes through this value.
    ''' </summary>
    Dim lngDBObjectID As Long = 79
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection only lives for the setup calls and is disposed when the Using block ends.
        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
            SetComboboxen(SQLConn)
        End Using

    End Sub

    Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub


    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        'Wenn die Page angezeigt wird
        If strActModul = strModulname Then
            ' NewValue is True only when the page becomes visible, so hiding it does nothing.
            If e.NewValue Then
                'Wenn neu eingegeben wird dann Tab "Pflichtangaben" sichtbar machen
                If DicMainPages(lngDBObjectID).MainPagePropertys.boolnew Then
                    mti_Pflichtangaben.Visibility = Visibility.Visible
                    btnBack_Speichern.Visibility = Visibility.Visible
                    TabControl_More.SelectedIndex = 0
                    ResetFields()
                    'Wenn geändert oder Neueingabe abgebrochen wird
                Else
                    mti_Pflichtangaben.Visibility = Visibility.Collapsed
                    btnBack_Speichern.Visibility = Visibility.Collapsed
                    LoadMTI_Save()
                    TabControl_More.SelectedIndex = 1
                End If
                SetTitle_NewOrSave(DicMainPages(lngDBObjectID).MainPagePropertys.boolnew, TeBloTitle)
            End If
        End If
    End Sub

    Private Sub btnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        TabControl_More.SelectedIndex = 0
    End Sub

    Private Sub btnAddObject_Click(sender As Object, e As RoutedEventArgs)
        'Liste der Änderungen vorbereiten
        DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.clear()
        FillChangeList_New(Me, lngActDBObjectID)
        LoadMTI_Save()
        'mti_Speichern aufrufen
        TabControl_More.SelectedIndex = 1
    End Sub

    Private Sub LoadMTI_Save()
        'Listbox mit veränderten Objekten füllen
        WP_CheckChanges.Children.Clear()
        For i = 0 To DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges.count - 1 Step +1
            'UC_ChangeBorder
            Dim UC_ChangeBorder As UC_TextblockTitle = CType(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0)
            ' Dispatches on the runtime type name, so only ToggleSwitch controls get the Ja/Nein
            ' branch.
            Select Case DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType().Name
                Case "ToggleSwitch"
                    ' The boolean is turned into text, e.g. ison True gives "True", which is
                    ' replaced by "Ja".
                    CreateChangesBorder("", UC_ChangeBorder.UC_Text, Replace(Replace(CStr(DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).ison), "False", "Nein"), "True", "Ja"), WP_CheckChanges)
                Case Else
                    ' Every other control type is expected to expose a text property.
                    CreateChangesBorder("", UC_ChangeBorder.UC_Text, DicMainPages(lngDBObjectID).MainPagePropertys.lstCheckChanges(i).text, WP_CheckChanges)
            End Select
        Next
    End Sub
    Public Sub Txt_Change(sender As Object, e As RoutedEventArgs)
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)
    End Sub

    Private Sub ResetFields()
        SetFields_Reset(Me)
        mti_Speichern.IsEnabled = False
        btnAddObject.IsEnabled = False
        WP_CheckChanges.Children.Clear()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strModulname, Me.NavigationService.Source.ToString, False)
    End Sub

    ' Saves the new street entry as the other new-entry pages do (Mod_Save.SaveData into tblTelePOI)
    ' and returns to the page.
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ShowLoading_Page(True, brdLoading)
        Dim lngNewID As Long
        With DicMainPages(lngDBObjectID).MainPagePropertys
            Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' A returned ID greater than zero counts as success; zero or less is handled as a
                ' failure.
                lngNewID = SaveData(strTablename, strTableIDField, .lngactid, .boolnew, .boolCopy, .lngAreaID, .lstCheckChanges, strActModul, lngActSourceID, lngDBObjectID, False, True, SQLConn, True)
            End Using
            If lngNewID > 0 Then
                .lstCheckChanges.Clear()
                ' Resetting boolnew makes the next visibility change take the change-mode branch.
                .boolnew = False
            End If
        End With
        If lngNewID > 0 Then
            ShowPageSaveButton(False, DicMainPages(lngDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0L)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If
        ' The lock is released whether or not the save succeeded, and only then is the loading
        ' overlay hidden.
        SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub

End Class
