' Recalculates and changes prices for the staff records selected in the grid, and handles two
' other staff page actions: adding a travel allowance and opening the working-time planner.
' OpenRecalcPreise and OpenChangePreise check the user's module permission over a short-lived SQL
' connection before switching to their sub page. Nachrechnen pushes the internal and external
' values into the page's input fields, saves each selected row for the active year and then
' rebuilds the grid. The travel-allowance action refreshes the detail panels through FillPanels
' once its input window is loaded.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports cyneren.base

Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page

#Region "Preise"

    ''' <summary>
    ''' Each selected row's first column is read as the person ID, and the saves are awaited one
    ''' after another. lngMyPersID keeps the last row's ID, so with rows 5 and 9 selected the grid
    ''' is rebuilt on 9.
    ''' </summary>
    Public Async Sub Nachrechnen(ByVal Intern As Decimal, ByVal extern As Decimal)
        Dim lngMyPersID As Long
        For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            lngMyPersID = MainPagePropertys.DGFlexi.SelectedItems(i).row.itemarray(0)
            UC_Euro.Content.children(0).text = Intern
            UC_PersExtern.Content.children(0).text = extern
            Await SQL_SaveOrUpdate(lngMyPersID, lngActYear)
        Next
        ' The collected changes are reported once for the whole batch and then cleared, so the
        ' next edit starts from an empty list.
        CheckMessageChangePreise(New List(Of Long) From {-1234354979, -601734950}, MainPagePropertys.lstCheckChanges)
        MainPagePropertys.lstCheckChanges.Clear()
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        ' If nothing was selected, lngMyPersID stays 0. The grid then falls back to the selected
        ' index and the red "not saved" status is shown.
        If lngMyPersID > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngMyPersID)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex)
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If
    End Sub

    Public Async Sub OpenRecalcPreise()
        ' The connection exists only for the permission check. Using closes it before the sub page
        ' is switched in, and a denied check exits without switching.
        Using DBConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            If Not CheckBenutzerberechtigung(lngActUserID, GetDinobObjectID(MainPagePropertys.lngDBObjectID), DBConnection) Then
                Await ShowMessageBox(CurrentWindow, "Zugriff nicht möglich", "Dieses Modul ist für Sie entweder nicht freigegeben oder Sie verfügen nicht über ausreichende Benutzerberechtigungen.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        End Using
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_PreiseNachrechnen.xaml")
    End Sub

    Public Async Sub OpenChangePreise()
        Using DBConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            If Not CheckBenutzerberechtigung(lngActUserID, GetDinobObjectID(MainPagePropertys.lngDBObjectID), DBConnection) Then
                Await ShowMessageBox(CurrentWindow, "Zugriff nicht möglich", "Dieses Modul ist für Sie entweder nicht freigegeben oder Sie verfügen nicht über ausreichende Benutzerberechtigungen.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        End Using
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_PreiseAendern.xaml")
    End Sub

    ''' <summary>
    ''' Blocked outside the current calendar year and when more than one row is selected. One row or
    ''' no selection passes.
    ''' </summary>
    Private Async Sub MI_AddWegegeld_Click(sender As Object, e As RoutedEventArgs)
        If Not lngActYear = Now.Year Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Sie befinden sich nicht im aktuellen Geschäftsjahr!")
            Exit Sub
        End If
        If Not IsNothing(MainPagePropertys.DGFlexi) AndAlso MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Anbaugeräte können bei einer Massenänderung nicht hinzugefügt werden!")
            Exit Sub
        End If
        Using DBConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            ' The selected record's ID is stored before the input window is loaded.
            strActOpenArgs = MainPagePropertys.strActID
        End Using
        LoadInputWindow(New SubPage_Personaldaten_Wegegeld)
        ' The panel refresh is queued on the dispatcher, not awaited, so it runs after the current
        ' handler returns.
        Dispatcher.InvokeAsync(Sub() FillPanels())
    End Sub

    Private Async Sub Info_KeineArbeitszeit_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Staff marked "Außer Dienst" cannot be shown in the planner, so the handler stops here.
        If UC_Personengruppe.Content.children(0).text = "Außer Dienst" Then
            Await ShowMessageBox(CurrentWindow, "Arbeitszeitenplaner öffnen nicht möglich", "Die gewählte Person steht auf 'Außer Dienst' und kann somit im Arbeitszeitenplaner nicht angezeigt werden.")
            Exit Sub
        End If
        ' The sender's Tag selects the function, and the person's surname and first name are
        ' passed as one space-separated string.
        MakeFunction(sender.Tag, UC_Name.Content.children(0).text & " " & UC_Vorname.Content.children(0).text)
    End Sub

#End Region

    ''' <summary>
    ''' Refills the employee's detail panels (holidays, overtime, absences, travel allowance,
    ''' working times, specialities, media) as a new selection does.
    ''' </summary>
    Private Sub FillPanels()
        ' The data-loading handler is reused with no sender and empty event args.
        GoSetData(Nothing, EventArgs.Empty)
    End Sub
End Class
