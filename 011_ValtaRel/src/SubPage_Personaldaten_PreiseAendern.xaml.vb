' Lets the user change the internal and external prices for the rows selected in a main page's
' data grid. On initialization it lists each selected person with number, name and current prices.
' Saving runs the generic field check, requires both entered prices to be above zero, asks for
' confirmation, and hands both texts to the main page's Nachrechnen behind a mini loading
' indicator. Both a finished save and Abort close the page through SwitchLockScreen.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Personaldaten_PreiseAendern

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub

    Private Sub LoadElements()
        ' Cleared first so that calling this again rebuilds the list instead of appending
        ' duplicates.
        SP_Elements.Children.Clear()

        Using SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' The grid comes from the main page registered under lngActDBObjectID, so the list
            ' follows that grid's current selection order.
            Dim DGFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
            For elements As Integer = 0 To DGFlexi.SelectedItems.Count - 1
                Dim CurrentPerson As Object = DGFlexi.SelectedItems(elements).row.itemarray(0)

                Dim UC_ElementAssigned As New UC_ElementAssigned With {
                    .UC_Title = DGFlexi.SelectedItems(elements).row("PersNr"),
                    .UC_SubTitle = DGFlexi.SelectedItems(elements).row("Vorname") & " " & DGFlexi.SelectedItems(elements).row("Name"),
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_IsBorderVisibility = Visibility.Collapsed
                }

                ' Rounding is away from zero, so a stored 3.125 is shown as 3.13 rather than 3.12.
                Dim TeBloZusatz As New TextBlock With {
                    .Text = "Intern: " & Math.Round(DGFlexi.SelectedItems(elements).row("Euro"), 2, MidpointRounding.AwayFromZero) & "€ | Extern: " & Math.Round(DGFlexi.SelectedItems(elements).row("PersExtern"), 2, MidpointRounding.AwayFromZero) & "€",
                    .FontSize = 11,
                    .FontWeight = FontWeights.SemiBold,
                    .Foreground = clsThememanager.Default_SlateGray_Subtitle
                }
                UC_ElementAssigned.GrObjects.Children.Add(TeBloZusatz)

                ' The negative top margin pulls the price line up under the name subtitle.
                UC_ElementAssigned.GrObjects.Margin = New Thickness(5, -2.5, 0, 5)

                SP_Elements.Children.Add(UC_ElementAssigned)
            Next
        End Using

        ' The count shown equals the number of selected rows added above.
        TeBlo_TitleElements.Text = "Selektierte Datensätze (" & SP_Elements.Children.Count & ")"
    End Sub

    Private Sub ResetFields()
        Call SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' A non-empty result holds the validation message and stops the save.
        Dim CheckResult As String = Mod_PageSettings.CheckBeforeSave(Me, False, True)

        If Len(CheckResult) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", CheckResult, "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CDec(UC_Preis.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis intern muss mindestens 0,01€ betragen!", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CDec(UC_Extern.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis extern muss mindestens 0,01€ betragen!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Await ShowMessageBox(CurrentWindow, "Preise ändern", "Möchten Sie wirklich die Preise für die selektierten Datensätze ändern?", "Ja", "Nein", "", "", 0) = False Then
            Exit Sub
        End If

        SetLoadingMainWindowMini(True, "Preise werden geändert...", 30, True)

        ' The original field texts are passed on, not the decimals parsed above.
        DicMainPages(lngActDBObjectID).Nachrechnen(UC_Preis.Content.children(0).text, UC_Extern.Content.children(0).text)

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

    End Sub

End Class
