' Recomputes report costs for the personnel rows currently selected in the main page's flexible
' grid, over a chosen date range. On initialization the date fields default to the whole working
' year, and each selected row is shown as a card with its internal and external price. On save,
' the input is checked step by step and confirmed. Then each selected person ID is packed with the
' range into a table-valued parameter and passed to a stored procedure in one call. Loading and
' saving both read the grid selection, so the cards and the recomputed set differ if it changes in
' between.
Imports ClosedXML
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports cyneren.base

Public Class SubPage_Personaldaten_PreiseNachrechnen
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The date is built as day.month. text with the global year; btnSave later parses this
        ' text with CDate, so its reading follows the current culture.
        UC_GültigVon.Content.children(0).text = "01.01." & lngActYear
        UC_GültigBis.Content.children(0).text = "31.12." & lngActYear

        LoadElements()
    End Sub
    ''' <summary>
    ''' Rebuilds the card list from the current grid selection; clearing first keeps a repeated call
    ''' from adding duplicate cards.
    ''' </summary>
    Private Sub LoadElements()
        SP_Elements.Children.Clear()

        Using cn_Tables = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Dim dgSelected As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi

            For i As Integer = 0 To dgSelected.SelectedItems.Count - 1
                Dim DoNotDelete = dgSelected.SelectedItems(i).row.itemarray(0)

                Dim Element As New UC_ElementAssigned
                With Element
                    .UC_Title = dgSelected.SelectedItems(i).row("PersNr")
                    .UC_SubTitle = dgSelected.SelectedItems(i).row("Vorname") & " " & dgSelected.SelectedItems(i).row("Name")
                    .Margin = New Thickness(0, 2.5, 0, 2.5)
                    .UC_IsBorderVisibility = Visibility.Collapsed
                    Dim PriceText As New TextBlock
                    With PriceText
                        ' Prices are rounded to two places with midpoints away from zero, so 2.125
                        ' shows as 2.13 rather than the banker's 2.12.
                        .Text = "Intern: " & Math.Round(dgSelected.SelectedItems(i).row("Euro"), 2, MidpointRounding.AwayFromZero) & "€ | Extern: " & Math.Round(dgSelected.SelectedItems(i).row("PersExtern"), 2, MidpointRounding.AwayFromZero) & "€"
                        .FontSize = 11
                        .FontWeight = FontWeights.SemiBold
                        .Foreground = clsThememanager.Default_SlateGray_Subtitle
                    End With
                    .GrObjects.Children.Add(PriceText)
                    .GrObjects.Margin = New Thickness(5, -2.5, 0, 5)
                    SP_Elements.Children.Add(Element)

                End With
            Next

        End Using

        ' The count is taken after the loop, so it equals the number of selected rows.
        TeBlo_TitleElements.Text = "Selektierte Datensätze (" & SP_Elements.Children.Count & ")"

    End Sub
    Private Sub ResetFields()

        SetFields_Reset(Me)

    End Sub
    ''' <summary>
    ''' Leaves without saving and releases the lock screen for this module and page URI.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs) Handles btnAbort.Click
        SwitchLockScreen(strActModul, CType(Me.NavigationService.Source, Uri).ToString, False)

    End Sub
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click

        ' Any non-empty text from CheckBeforeSave stops the save before the date checks run.
        Dim PlausiText As String = CheckBeforeSave(Me, False, True)

        If Len(PlausiText) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", PlausiText, "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Not Date_CheckVonBis(CDate(UC_GültigVon.Content.children(0).text), CDate(UC_GültigBis.Content.children(0).text)) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Von-Datum muss kleiner als das Bis-Datum sein!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' Both ends must lie in the working year or later; with working year Y, any date in Y-1
        ' fails.
        If Year(CDate(UC_GültigVon.Content.children(0).text)) < lngActYear Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Datum muss größer als " & lngActYear - 1 & " sein!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Year(CDate(UC_GültigBis.Content.children(0).text)) < lngActYear Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Datum muss größer als " & lngActYear - 1 & " sein!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' Any result that is not true, such as choosing Nein, ends the handler with nothing
        ' written.
        Dim Confirmation = Await ShowMessageBox(CurrentWindow, "Preise nachrechnen", "Möchten Sie wirklich die Preise für die selektierten Datensätze nachrechnen?", "Ja", "Nein", "", "", 0)
        If Not Confirmation Then Exit Sub

        Dim ErrorOccured As Boolean = False

        SetLoadingMainWindowMini(True, "Preise werden nachgerechnet...", 30, True)

        Dim procedureExecuteName As String = "dbo.Personaldaten_updateReportCosts"
        Dim procedureParamName As String = "dbo.tblt_Personaldaten_persIdsFromTo"

        ' The procedure gets SelectedDate, while validation parsed the text of the same controls.
        Dim dateFrom As Date = UC_GültigVon.Content.children(0).selecteddate
        Dim dateTo As Date = UC_GültigBis.Content.children(0).selecteddate

        ' Column names, order and types must match the table type named in procedureParamName;
        ' dates travel as SQL-formatted strings.
        Dim ResultDataTable As New DataTable("persIdsToUpdate")
        With ResultDataTable
            Dim column1 As New DataColumn("persId")
            column1.DataType = GetType(Integer)
            .Columns.Add(column1)

            Dim column2 As New DataColumn("fromDate")
            column2.DataType = GetType(String)
            .Columns.Add(column2)

            Dim column3 As New DataColumn("toDate")
            column3.DataType = GetType(String)
            .Columns.Add(column3)

        End With

        Dim dgSelected As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi

        ' Adds one row per selected item, keyed by PersID, while the cards display PersNr.
        For i As Integer = 0 To dgSelected.SelectedItems.Count - 1

            Dim newRow As DataRow = ResultDataTable.NewRow()
            newRow("persId") = dgSelected.SelectedItems(i).row("PersID")
            newRow("fromDate") = cyneren.base.Functions.FormatDateToSQLDate(dateFrom)
            newRow("toDate") = cyneren.base.Functions.FormatDateToSQLDate(dateTo)
            ResultDataTable.Rows.Add(newRow)

        Next

        Try
            Using cn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)

                Using cmd = New SqlCommand(procedureExecuteName, cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' Structured with a TypeName sends the whole table as one parameter, so every
                    ' selected person is recomputed in a single call.
                    Dim procParam = cmd.Parameters.AddWithValue("@persIdsToUpdate", ResultDataTable)
                    procParam.SqlDbType = SqlDbType.Structured
                    procParam.TypeName = procedureParamName
                    cmd.ExecuteNonQuery()
                End Using

            End Using
        Catch ex As Exception
            ' The exception is caught here, so the overlay below is always hidden and the status
            ' reflects the outcome.
            ErrorOccured = True
            MsgBox(ex.Message)
        End Try

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        If ErrorOccured Then
            ShowStatusInfo("Nachberechnung nicht erfolgreich!", "Red", 1, False)
        Else
            ShowStatusInfo("Nachberechnung abgeschlossen!", "Green", 1, False)
        End If

        ' The lock screen is released after both success and failure.
        Mod_LockScreen.SwitchLockScreen(strActModul, CType(Me.NavigationService.Source, Uri).ToString, False)

    End Sub
End Class
