' Shows the rows selected in the active main page's flexi grid as a list of people with their
' current internal and external prices, and lets the user set new prices for all of them at once.
' LoadElements runs on page initialization, rebuilding the list from the grid selection and
' updating the header count. Saving first runs the generic field checks, then requires both price
' fields to be above zero, asks for confirmation, and hands both price texts to the main page's
' Nachrechnen. Both saving and aborting end by calling SwitchLockScreen with False for the current
' module and page.
Imports System.Data.SqlClient
Imports System.Windows.Markup
Imports cyneren.base

Public Class SubPage_Personaldaten_PZE

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub

    Private Sub LoadElements()
        ' Clearing first keeps the list in step with the current selection when the method runs
        ' again.
        SP_Elements.Children.Clear()

        Using SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Dim DG_Flexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
            For i = 0 To DG_Flexi.SelectedItems.Count - 1
                Dim rowArray As Object = DG_Flexi.SelectedItems.Item(i).row.itemarray(0)
                Dim UC_1 As New UC_ElementAssigned

                UC_1.UC_Title = DG_Flexi.SelectedItems.Item(i).row("PersNr")
                UC_1.UC_SubTitle = DG_Flexi.SelectedItems.Item(i).row("Vorname") & " " & DG_Flexi.SelectedItems.Item(i).row("Name")
                UC_1.Margin = New Thickness(0, 2.5, 0, 2.5)
                UC_1.UC_IsBorderVisibility = Visibility.Collapsed


                Dim TeBlo As New TextBlock
                ' Both prices are rounded to two places with midpoints away from zero, so 2.125
                ' shows as 2.13.
                TeBlo.Text = "Intern: " & Math.Round(DG_Flexi.SelectedItems.Item(i).row("Euro"), 2, MidpointRounding.AwayFromZero) & "€ | Extern: " & Math.Round(DG_Flexi.SelectedItems.Item(i).row("PersExtern"), 2, MidpointRounding.AwayFromZero) & "€"
                TeBlo.FontSize = 11
                TeBlo.FontWeight = FontWeights.SemiBold
                TeBlo.Foreground = clsThememanager.Default_SlateGray_Subtitle
                UC_1.GrObjects.Children.Add(TeBlo)
                UC_1.GrObjects.Margin = New Thickness(5, -2.5, 0, 5)

                SP_Elements.Children.Add(UC_1)
            Next
        End Using

        ' The count is the number of elements just added, one per selected row.
        TeBlo_TitleElements.Text = "Selektierte Datensätze (" & SP_Elements.Children.Count & ")"
    End Sub


    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' An empty string from CheckBeforeSave means the generic checks passed; any other text is
        ' shown as it is.
        Dim strError As String = CheckBeforeSave(Me, False, True)
        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError, "Ok", "", "", "", MessageBoxImage.None)
        ElseIf CDec(UC_Preis.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis intern muss mindestens 0,01€ betragen!", "Ok", "", "", "", MessageBoxImage.None)
        ElseIf CDec(UC_Extern.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis extern muss mindestens 0,01€ betragen!", "Ok", "", "", "", MessageBoxImage.None)
        Else
            Dim bolSPListView As Boolean = Await ShowMessageBox(CurrentWindow, "Preise ändern", "Möchten Sie wirklich die Preise für die selektierten Datensätze ändern?", "Ja", "Nein", "", "", MessageBoxImage.None)
            If bolSPListView = True Then
                SetLoadingMainWindowMini(True, "Preise werden geändert...", 30, True)
                ' Both price texts are passed as entered, without rounding.
                DicMainPages(lngActDBObjectID).Nachrechnen(UC_Preis.Content.children(0).text, UC_Extern.Content.children(0).text)
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
            End If
        End If
    End Sub
End Class
