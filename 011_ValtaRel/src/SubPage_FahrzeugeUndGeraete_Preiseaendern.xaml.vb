' This page lists the selected rows of the active main page's grid and lets the user set one
' internal price, a percentage difference and an external price for all of them. The user can
' compute the external price from the other two, or type it in. Saving validates the form, asks
' for confirmation and checks that the prices fit together. It then passes the three values to the
' main page's Nachrechnen and releases the lock screen. All state comes from shared globals such
' as DicMainPages, lngActDBObjectID and strActModul.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_FahrzeugeUndGeraete_Aendern

    ''' <summary>
    ''' The selection list is built once, when the page initializes.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        LoadElements()

    End Sub

    Private Sub LoadElements()

        ' Clearing first keeps a repeated load from adding duplicate entries.
        SP_Elements.Children.Clear()

        Using SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

            ' The grid comes from the main page registered under lngActDBObjectID. Only its
            ' selected rows are listed, in the order of SelectedItems.
            Dim dg As DataGrid = DicMainPages.Item(lngActDBObjectID).GetDGFlexi

            'Check ob nachträglich doch Preise angegeben wurden
            For intCount As Integer = 0 To dg.SelectedItems.Count - 1

                Dim tempValue = dg.SelectedItems.Item(intCount).row.itemarray(0)

                Dim UCElement As New UC_ElementAssigned With {
                    .UC_Title = dg.SelectedItems.Item(intCount).row("Kennzeichen"),
                    .UC_SubTitle = Nz(dg.SelectedItems.Item(intCount).row("Fahrzeugbeschreibung")),
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_IsBorderVisibility = Visibility.Collapsed
                }

                ' With Preis 100, txtProzente 15 and Extern 115, this shows "Intern: 100€ |
                ' Differenz: 15% | Extern: 115€". An empty percentage column is passed through Nz
                ' with 0 before rounding.
                Dim tbDifference As New TextBlock With {
                    .Text = "Intern: " & Math.Round(dg.SelectedItems.Item(intCount).row("Preis"), 2, MidpointRounding.AwayFromZero) & "€ | Differenz: " & Math.Round(Nz(dg.SelectedItems.Item(intCount).row("txtProzente"), 0), 2, MidpointRounding.AwayFromZero) & "% | Extern: " & Math.Round(dg.SelectedItems.Item(intCount).row("Extern"), 2, MidpointRounding.AwayFromZero) & "€",
                    .FontSize = 11,
                    .FontWeight = FontWeights.SemiBold,
                    .Foreground = clsThememanager.Default_SlateGray_Subtitle
                }

                UCElement.GrObjects.Children.Add(tbDifference)
                ' The negative top margin pulls the price line up toward the subtitle.
                UCElement.GrObjects.Margin = New Thickness(5, -2.5, 0, 5)

                SP_Elements.Children.Add(UCElement)

            Next

        End Using

        ' The count equals the number of selected rows, because each row adds exactly one child.
        TeBlo_TitleElements.Text = "Selektierte Datensätze (" & SP_Elements.Children.Count & ")"

    End Sub

    Private Sub ResetFields()

        SetFields_Reset(Me)

    End Sub

    ''' <summary>
    ''' This makes the same lock-screen call that ends a successful save, but no prices are changed.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

    End Sub

    Private Sub btnCalcExtern_Click(sender As Object, e As RoutedEventArgs)
        ' Annahme: Das UC_txtProzente-Control ist das UC_TextboxNumbers
        Dim UCTextBoxProzente = CType(UC_txtProzente.Content.children(0), TextBox)
        Dim txtProzente As Decimal = 0D

        ' Parsing with Currency styles and the current culture accepts group separators and a
        ' currency symbol. If the text does not parse, the external price is left untouched.
        If Decimal.TryParse(UCTextBoxProzente.Text, Globalization.NumberStyles.Currency, System.Globalization.CultureInfo.CurrentCulture, txtProzente) = True Then

            Dim decPreis As Decimal = Nz(UC_Preis.Content.Children(0).Text, 0)
            Dim decExtern As Decimal = Nz(UC_Extern.Content.children(0).Text, 0)
            Try
                ' The external price is the internal price plus the percentage of it, rounded to
                ' cents with midpoints away from zero. For example, 80 at 12.5 % gives 90.00, and
                ' 10.03 at 50 % gives 15.045, which becomes 15.05 rather than 15.04.
                UC_Extern.Content.children(0).Text = Math.Round(decPreis + (decPreis * txtProzente) / 100, 2, MidpointRounding.AwayFromZero)

            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        ' A non-empty error string from CheckBeforeSave stops the save before any price checks.
        Dim strError = CheckBeforeSave(Me, False, True)
        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError)
            Exit Sub
        End If

        ' Zero and negative prices are rejected, so the smallest accepted value is one cent.
        If CDec(UC_Preis.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis intern muss mindestens 0,01€ betragen!")
            Exit Sub
        End If

        If CDec(UC_Extern.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis extern muss mindestens 0,01€ betragen!")
            Exit Sub
        End If

        ' Answering "Nein" ends the save without changing anything.
        Dim boResult = Await ShowMessageBox(CurrentWindow, "Preise ändern", "Möchten Sie wirklich die Preise für die selektierten Datensätze ändern?", "Ja", "Nein")
        If boResult = False Then
            Exit Sub
        End If

        ' CheckKalkulation may overwrite the external price field. Nachrechnen below therefore
        ' reads the field only after the check has finished.
        Dim boCheckKalkulation = Await CheckKalkulation()
        If boCheckKalkulation = False Then
            Exit Sub
        End If

        ' The loading indicator covers only the Nachrechnen call. The percentage text goes through
        ' Nz with 0, so an empty field is not passed on as blank.
        SetLoadingMainWindowMini(True, "Preise werden geändert...",)
        DicMainPages.Item(lngActDBObjectID).Nachrechnen(UC_Preis.Content.children(0).text, UC_Extern.Content.children(0).text, Nz(UC_txtProzente.Content.children(0).text, 0))
        SetLoadingMainWindowMini(False, "Daten werden geladen...",)

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

    End Sub

    Private Async Function CheckKalkulation() As Task(Of Boolean)

        ' An empty percentage field is set to 0 in the field itself. The conversions below and the
        ' later Nachrechnen call then see a number.
        If Len(Nz(UC_txtProzente.Content.children(0).text, "")) = 0 Then
            UC_txtProzente.Content.children(0).text = 0
        End If

        Dim decPreis As Decimal = UC_Preis.Content.children(0).text
        Dim txtProzente As Decimal = UC_txtProzente.Content.children(0).text
        Dim decExtern As Decimal = UC_Extern.Content.children(0).text

        Dim decSumPreis As Decimal = Math.Round(decPreis + (decPreis * txtProzente) / 100, 2, MidpointRounding.AwayFromZero)

        ' The sum is rounded to cents the same way as the calculate button, so a price calculated
        ' there passes; 100,00 € at 15 % gives 115,00 and passes.
        If Math.Abs(decSumPreis - decExtern) > 0.0001 Then  ' Beispieltoleranz
            Dim decProzente = decPreis * (txtProzente / 100)
            Dim decSumProzente = decPreis + txtProzente

            ' This branch is reached when the entered external price differs from the computed one
            ' by even one cent. For example, 100,00 at 15 % with 114,99 entered shows old 114,99
            ' and new 115,00.
            Dim decExternNeu As Decimal = Math.Round(decPreis + (decPreis * txtProzente) / 100, 2, MidpointRounding.AwayFromZero)

            Dim parentWindow As MahApps.Metro.Controls.MetroWindow = CurrentWindow

            Dim settings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein",
                .FirstAuxiliaryButtonText = "Abbrechen",
                .AnimateHide = False,
                .AnimateShow = False}
            settings.DefaultButtonFocus = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative

            ' Inhalt der Meldung, die dem Benutzer angezeigt wird
            Dim message As String = "Es wurde festgestellt, dass die Kalkulationspreise mathematisch unstimmig sind." & vbNewLine &
                    "Möchten Sie den externen Preis (" & decExtern.ToString("N2") & "€) nun anhand des internen Preises (" & decPreis.ToString("N2") & "€ ) und der Differenz (" & txtProzente & "%) vor dem Speichern neu berechnen lassen?" & vbNewLine & vbNewLine &
                    "Preis (extern) alt: " & decExtern.ToString("N2") & "€" & vbNewLine &
                    "Preis (extern) neu: " & decExternNeu.ToString("N2") & "€"
            ' Anzeige der Meldung und Abhängigkeit des Ergebnisses
            Dim tempResult = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(parentWindow, "Plausibilisierungsfehler", message, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary,
                                                                                    settings)

            ' "Ja" writes the computed price and continues. "Nein" keeps the typed price and
            ' continues. "Abbrechen" returns False, which makes btnSave_Click stop. Any other
            ' dialog result also continues.
            Select Case tempResult

                Case MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative
                    UC_Extern.Content.children(0).text = Math.Round(decPreis + (decPreis * txtProzente) / 100, 2, MidpointRounding.AwayFromZero)
                    Return True
                Case MahApps.Metro.Controls.Dialogs.MessageDialogResult.Negative
                    Return True
                Case MahApps.Metro.Controls.Dialogs.MessageDialogResult.FirstAuxiliary
                    Return False
                Case Else
                    Return True
            End Select

        Else
            ' Dann kann gespeichert werden
        End If
        ' Prices that already match need no dialog, and the save proceeds.
        Return True
    End Function

End Class
