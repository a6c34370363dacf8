' A WPF page for entering a new material record and reviewing the entered values before saving
' them. On initialization the fields are configured and the required controls are collected into
' lstPflichtfelder. When the page becomes visible for its module, it either resets for a new entry
' on tab 0 or shows the change summary on tab 1. Txt_Change enables btnAddObject from the required
' fields, btnAddObject rebuilds the change list and its summary, and btnSave passes that list to
' SaveData. Shared state lives in DicMainPages(lngActDBObjectID).MainPagePropertys, keyed by the
' current object ID.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports cyneren.base

Partial Public Class SubPage_Material_Neu

    ''' <summary>
    ''' Filled by SetAllFieldSettings_NEW during initialization and read by Txt_Change to decide
    ''' whether btnAddObject is enabled.
    ''' </summary>
    Dim lstPflichtfelder As New List(Of Object)
    Private strModulname As String = "Material"  'ohne EE
    Private strTablename As String = "tblMaterial" 'ohne EE
    Private strTableIDField As String = "TBID" 'ohne EE

    ''' <summary>
    ''' Initial Loading
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' The connection is used only during initialization, and the Using block disposes it once
        ' the comboboxes are set.
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            'Dock-Fields setzen
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)

            'ComboboxeSetzen mit DB-Abfragen
            SetComboboxen(SQLConn)

        End Using

    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)
    End Sub

    ''' <summary>
    ''' Beim Öffnen der Page
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' e.NewValue holds the new IsVisible value, so this runs only when the page becomes
        ' visible while its own module is active; hiding the page changes nothing.
        If strActModul = strModulname AndAlso CBool(e.NewValue) Then

            'new
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew Then
                mti_Pflichtangaben.Visibility = Visibility.Visible
                btnBack_Speichern.Visibility = Visibility.Visible
                TabControl_More.SelectedIndex = 0
                ResetFields()

                'save
            Else
                mti_Pflichtangaben.Visibility = Visibility.Collapsed
                btnBack_Speichern.Visibility = Visibility.Collapsed
                LoadMTI_Save()
                TabControl_More.SelectedIndex = 1

            End If
            ' The title is chosen from the same boolnew flag that selected the branch above.
            SetTitle_NewOrSave(DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, TeBloTitle)

        End If

    End Sub

    ''' ***************************** NEW PAGE END **********************************
    Private Sub btnBack_Speichern_Click(sender As Object, e As Windows.RoutedEventArgs)
        TabControl_More.SelectedIndex = 0
    End Sub

    Private Sub btnAddObject_Click(sender As Object, e As Windows.RoutedEventArgs)

        ' The list is cleared first so that a repeated click does not add the same controls again.
        DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.clear()
        FillChangeList_New(Me, lngActDBObjectID)

        LoadMTI_Save()

        TabControl_More.SelectedIndex = 1

    End Sub

    Private Sub LoadMTI_Save()

        Me.WP_CheckChanges.Children.Clear()

        For i = 0 To DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.count - 1

            ' Each changed control is walked up three parents to a StackPanel whose first child is
            ' the title, so this cast depends on that layout.
            Dim TBTitle As UC_TextblockTitle = CType(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0)
            Dim CheckCase As String = DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).GetType().Name

            Select Case CheckCase

                Case "ToggleSwitch"
                    ' IsOn becomes the text "True" or "False" and is then replaced, so a switch
                    ' that is on is shown as "Ja".
                    CreateChangesBorder("", TBTitle.UC_Text, Replace(Replace(DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).ison, "False", "Nein"), "True", "Ja"), WP_CheckChanges)

                Case Else
                    CreateChangesBorder("", TBTitle.UC_Text, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges(i).text, WP_CheckChanges)

            End Select

        Next

    End Sub

    Private Sub btnSave_Click(sender As Object, e As Windows.RoutedEventArgs)

        Dim strSQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        ShowLoading_Page(True, brdLoading)
        'save page
        Dim akID = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, strSQLConn, True)

        strSQLConn.Close()
        strSQLConn.Dispose()

        'reset Changes
        If akID > 0 Then
            ' SaveData returned a positive ID, so the change list is emptied and boolnew is
            ' cleared; the next time the page is shown, it opens in the summary view instead of
            ' the new-entry view.
            DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
            ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        End If

        If akID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If

        ' The lock is released whether or not the save succeeded.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

        ShowLoading_Page(False, brdLoading)

    End Sub

    Sub Txt_Change(sender As Object, e As RoutedEventArgs)

        ' The button is enabled only while AllFields_Change reports True for the required fields.
        btnAddObject.IsEnabled = AllFields_Change(lstPflichtfelder)

    End Sub

    Private Sub ResetFields()
        'Fields resetten
        SetFields_Reset(Me)

        'MTI und Btn Speichern disablen
        mti_Speichern.IsEnabled = False
        ' This stays disabled until Txt_Change reevaluates the required fields.
        btnAddObject.IsEnabled = False

        WP_CheckChanges.Children.Clear()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)


        ' Abort releases only the lock; the entered fields and the change list are kept.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

End Class
