' Shows the Auftrag IDs in the active main page's lstMaßnahmenliste as tiles, each coloured by the
' Auftrag status read over one shared SQL connection. Each tile's dropdown can remove its own
' Auftrag or empty the whole list. Either action changes that shared list, rebuilds the tiles
' through LoadElements and then asks the main page to refresh its own view. The search text box
' runs a delayed, case-insensitive filter over the tiles already built. SetHandler must run before
' LoadElements so that the search box is wired before any tiles exist.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL
Imports MahApps.Metro.Controls
Imports ClosedXML.Excel
Imports cyneren.base

''' <summary>
''' Page to show the list of Aufträge (Maßnahmenliste)
''' </summary>
Public Class SubPage_Kataster_Massnahmenliste

    ''' <summary>
    ''' Holds the first child of UC_Search's content, captured once in SetHandler, and is read by
    ''' the search routines.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke, so only the latest input's timer can fire.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Clearing the search text in LoadElements can raise TextChanged, so the handler has to be
        ' attached first.
        SetHandler()
        LoadElements()
    End Sub

    ''' <summary>
    ''' set Handler for current page
    ''' </summary>
    Private Sub SetHandler()

        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub


    Private Sub LoadElements()

        SP_Elements.Children.Clear()
        ' Resetting the filter text avoids a stale search hiding some of the newly built tiles.
        UC_Search.Content.children(0).text = ""


        ' The list is keyed by lngActDBObjectID, so the tiles always reflect the currently active
        ' database object.
        Dim lstAuftragBackup As List(Of Long) = DicMainPages(lngActDBObjectID).lstMaßnahmenliste

        ' A single connection is shared by all status lookups in the loop.
        Using SQLConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            For intCounter = 0 To lstAuftragBackup.Count - 1

                ' The status string chooses the tile background through Colors.GetAuftragsColors
                ' for the current client.
                Dim strAuftragstatus = Auftraege.GetAuftragsstatus(lstAuftragBackup(intCounter), SQLConnection)

                Dim UC_ElementAssigned = New UC_ElementAssigned With {.UC_Title = "Auftrag " & lstAuftragBackup(intCounter),
                                                                      .UC_ElementBackground = Colors.GetAuftragsColors(strAuftragstatus, lngActClientID),
                                                                      .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                      .UC_IsEditDDBVisibility = Visibility.Visible,
                                                                      .UC_DDBEditText = "Bearbeiten",
                                                                      .UC_ShowMouseOverEffect = True}

                'Eintrag Löschen im DDB erstellen
                Dim ObjDDB As ItemsControl = UC_ElementAssigned.ObjDDB
                ' The Tag carries the Auftrag ID that MI_Delete_Click later removes from the list.
                Dim tempMIDelete As New MenuItem With {.Header = "Auftrag entfernen",
                                              .Template = FindResource("Template_DDBMenuItem_Delete"),
                                              .Tag = lstAuftragBackup(intCounter)}
                ObjDDB.Items.Add(tempMIDelete)
                AddHandler tempMIDelete.Click, AddressOf MI_Delete_Click

                'Eintrag Löschen im DDB erstellen für komplette Liste
                Dim tempMIDeleteList As New MenuItem With {.Header = "Liste leeren",
                                              .Template = FindResource("Template_DDBMenuItem_Delete"),
                                              .Tag = lstAuftragBackup(intCounter)}
                ' Every tile gets its own "Liste leeren" entry. Its handler ignores the Tag and
                ' clears the entire list.
                ObjDDB.Items.Add(tempMIDeleteList)
                AddHandler tempMIDeleteList.Click, AddressOf MI_DeleteList_Click

                SP_Elements.Children.Add(UC_ElementAssigned)
            Next
        End Using

        'load NoData Control
        If SP_Elements.Children.Count = 0 Then
            ' With an empty list, the loop adds no tiles, so the no-data placeholder is shown
            ' instead.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Anzahl aktualisieren
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()

    End Sub

    ''' <summary>
    ''' switch LockScreen after Aborting
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        'switch LockScreen
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        SetMTCForecolor(sender, e)

    End Sub

#Region "SearchFields"

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Stopping the pending timer restarts the one-second wait, so the search runs only after
        ' typing pauses.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        'start 1 second after last input
        If Len(TxtSearch.Text & "") = 0 Then
            ' Empty text uses a zero interval so the filter resets right away, without the
            ' one-second delay.
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached to the freshly created timer, so each timer carries exactly one
        ' handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        'Stop Timer (only one time)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        'Handle Search
        Search()

    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            For Each Tile In SP_Elements.Children
                Dim CurrentUC = DirectCast(Tile, UC_ElementAssigned)
                ' This is a case-insensitive substring match on title or subtitle. For example,
                ' "auftrag 12" matches the title "Auftrag 123". Empty text gives InStr a result of
                ' 1, so every tile becomes visible.
                If InStr(CurrentUC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(CurrentUC.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    CurrentUC.Visibility = Visibility.Visible
                Else
                    CurrentUC.Visibility = Visibility.Collapsed
                End If
            Next

        End If

    End Sub

#End Region

#Region "GUI"

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        If Await ShowMessageBox(CurrentWindow, "Auftrag aus Liste entfernen", "Möchten Sie den Auftrag " & sender.tag & " wirklich aus der Liste entfernen?", "Ja", "Nein") Then

            ' List.Remove deletes only the first matching ID. A duplicate ID would leave a second
            ' tile behind.
            CType(DicMainPages(lngActDBObjectID).lstMaßnahmenliste, List(Of Long)).Remove(CLng(sender.tag))
            ' The tiles are rebuilt from the changed list before the main page is told to refresh.
            LoadElements()
            DicMainPages(lngActDBObjectID).RefreshMassnahmenliste()

        End If


    End Sub

    Private Async Sub MI_DeleteList_Click(sender As Object, e As RoutedEventArgs)

        If Await ShowMessageBox(CurrentWindow, "Liste leeren", "Möchten Sie die komplette Liste wirklich leeren?", "Ja", "Nein") Then

            ' Clearing empties the shared list, so LoadElements then shows the no-data
            ' placeholder.
            CType(DicMainPages(lngActDBObjectID).lstMaßnahmenliste, List(Of Long)).Clear()
            LoadElements()
            DicMainPages(lngActDBObjectID).RefreshMassnahmenliste()

        End If


    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Async Sub btnShapeExport_Click(sender As Object, e As RoutedEventArgs)

        ' The export runs only when CheckGIS accepts the current GIS version with argument 2.
        If Await CheckGIS(lngActGISVersion, 2) Then

            ' The export reads the grid of the main page's flexi control, not the tiles on this
            ' page.
            ExportShape(DicMainPages(lngActDBObjectID).getUC_Flexi.GetDGMain, "Kataster-Aufträge")

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Check data before save and reload elements
    ''' </summary>
    Private Async Sub SaveData()

        'CheckBeforeSave
        Dim tempError = CheckBeforeSave(Me, False, True)
        ' Any non-empty error text from CheckBeforeSave cancels the save after it is shown to the
        ' user.
        If Len(tempError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", tempError, "Ok")
            Exit Sub
        End If

        Using SQLConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

        End Using

        ' The tiles are rebuilt after saving so that status colours come from fresh lookups.
        LoadElements()

    End Sub

End Class
