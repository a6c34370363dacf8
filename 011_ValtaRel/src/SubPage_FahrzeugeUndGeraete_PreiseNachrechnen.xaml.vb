' Lists the rows selected in the main module grid with their internal price, difference percentage
' and external price, and lets the user recompute prices for them over a validity range.
' Initialization defaults the range to the working year and builds the list. Saving validates the
' dates, asks for confirmation, and sends each selected row's id with the range to one stored
' procedure call. Both the list and the save read the main page grid's selection separately, so
' the saved set is whatever is selected when saving. Afterwards the page logs success, shows a
' status and leaves through the lock screen switch.
Imports ControlzEx.Standard
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Syncfusion.Data.Extensions
Imports System.Windows.Media.Animation
Imports System.Data.SqlTypes
Imports Syncfusion.Windows.Controls
Imports System.Reflection.Emit

Public Class SubPage_FahrzeugeUndGeraete_PreiseNachrechnen

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Both date controls hold a text box as first content child; prefixing the working year
        ' with the first and last day covers that whole year.
        UC_GültigVon.Content.children(0).text = "01.01." & lngActYear
        UC_GültigBis.Content.children(0).text = "31.12." & lngActYear


        LoadElements()
    End Sub


    Private Sub LoadElements()
        ' Cleared first so a repeated call rebuilds the list instead of appending duplicates.
        SP_Elements.Children.Clear()

        ' One connection serves both lookups for every selected row.
        Using Serversqlconnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Dim MainDG As DataGrid = DicMainPages.Item(lngActDBObjectID).GetDGFlexi
            For i = 0 To MainDG.SelectedItems.Count - 1
                ' The first column of the row behind the selected item is taken as the record id,
                ' the same value the save sends to the procedure.
                Dim lngID As Object = MainDG.SelectedItems.Item(i).row.itemarray(0)
                Dim GrElement As New UC_ElementAssigned With {.UC_Title = GetValues.GetKennzeichen(lngID, Serversqlconnection),
                                                                                .UC_SubTitle = GetValues.GetFahrzeugbeschreibung(lngID, Serversqlconnection, False),
                                                                                .Margin = New Thickness(0, 2.5, 0, 2.5),
                                                                                .UC_IsBorderVisibility = Visibility.Collapsed
                                                            }
                ' A null txtProzente becomes 0 through Nz before rounding; away-from-zero rounding
                ' turns 12.125 into 12.13 where default banker's rounding would give 12.12.
                Dim TeBloCost As New TextBlock With {.Text = "Intern: " & Math.Round(MainDG.SelectedItems.Item(i).row("Preis"), 2, MidpointRounding.AwayFromZero) & "€ | Differenz: " & Math.Round(Functions.Nz(MainDG.SelectedItems.Item(i).row("txtProzente"), 0), 2, MidpointRounding.AwayFromZero) & "% | Extern: " & Math.Round(MainDG.SelectedItems.Item(i).row("Extern"), 2, MidpointRounding.AwayFromZero) & "€",
                                                      .FontSize = 11,
                                                      .FontWeight = FontWeights.SemiBold,
                                                      .Foreground = clsThememanager.Default_SlateGray_Subtitle
                    }
                GrElement.GrObjects.Children.Add(TeBloCost)
                GrElement.GrObjects.Margin = New Thickness(5, -2.5, 0, 5)

                SP_Elements.Children.Add(GrElement)
            Next
        End Using

        ' The count equals the number of selected rows, since one element is added per row.
        TeBlo_TitleElements.Text = "Selektierte Datensätze (" & SP_Elements.Children.Count & ")"
    End Sub

#Region "Formatting"

    Private Sub ResetFields()
        Call SetFields_Reset(Me)

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString)
    End Sub

#End Region

#Region "Save"
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' An empty result means every field check passed; otherwise the returned text lists the
        ' problems.
        Dim strCheckString As String = CheckBeforeSave(Me, False, True)
        If Len(strCheckString) > 0 Then
            'Plausibilisierungsfehler
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckString)
            Exit Sub
        End If

        ' The range order is checked before the year checks, so an inverted range reports only
        ' this message.
        If Functions.Date_CheckVonBis(UC_GültigVon.Content.children(0).text, UC_GültigBis.Content.children(0).text) = False Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Von-Datum muss kleiner als das Bis-Datum sein!")
            Exit Sub
        End If

        ' The year is parsed from the typed text; both ends must fall in the working year or
        ' later, so the message names the year before it as the lower limit.
        If DateAndTime.Year(UC_GültigVon.Content.children(0).text) < lngActYear Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Datum muss größer als " & lngActYear - 1 & " sein!")
            Exit Sub
        End If
        If DateAndTime.Year(UC_GültigBis.Content.children(0).text) < lngActYear Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Das Datum muss größer als " & lngActYear - 1 & " sein!")
            Exit Sub
        End If

        ' Only the "Ja" answer runs the recalculation; otherwise the page stays open unchanged.
        If Await ShowMessageBox(CurrentWindow, "Preise nachrechnen", "Möchten Sie wirklich die Preise für die selektierten Datensätze nachrechnen?", "Ja", "Nein") = True Then
            'yes
            Dim ErrorRaised As Boolean = False

            Call SetLoadingMainWindowMini(True, "Preise werden nachgerechnet...")


            Dim strSQLProcInput As String = "dbo.FahrzeugUndGeraete_updateReportCosts"
            Dim strInputTableValuedParam As String = "dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo"
            ' The values sent come from each control's SelectedDate, while the checks above read
            ' the text.
            Dim datCostsFromTo As Date = UC_GültigVon.Content.children(0).selecteddate
            Dim datCostsUntilTo As Date = UC_GültigBis.Content.children(0).selecteddate

            ' Column names and types must match the table type named above: an integer id and two
            ' string dates.
            Dim dtFugIdsToUpDate As New DataTable("fugCostToUp")

            Dim dcFugIds As New DataColumn("fugId")
            dcFugIds.DataType = GetType(Integer)
            dtFugIdsToUpDate.Columns.Add(dcFugIds)

            Dim dcFromDate As New DataColumn("fromDate")
            dcFromDate.DataType = GetType(String)
            dtFugIdsToUpDate.Columns.Add(dcFromDate)

            Dim dcToDate As New DataColumn("toDate")
            dcToDate.DataType = GetType(String)
            dtFugIdsToUpDate.Columns.Add(dcToDate)

            Dim MainDG As DataGrid = DicMainPages.Item(lngActDBObjectID).GetDGFlexi
            For i = 0 To MainDG.SelectedItems.Count - 1
                Dim drRowToAdd As DataRow = dtFugIdsToUpDate.NewRow
                drRowToAdd.Item("fugId") = MainDG.SelectedItems.Item(i).row.itemarray(0)
                ' Every row carries the same range, formatted as an SQL date string.
                drRowToAdd.Item("fromDate") = Functions.FormatDateToSQLDate(datCostsFromTo)
                drRowToAdd.Item("toDate") = Functions.FormatDateToSQLDate(datCostsUntilTo)
                dtFugIdsToUpDate.Rows.Add(drRowToAdd)
            Next

            Try
                Using SQLServerconnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using sqlUp As SqlCommand = New SqlCommand(strSQLProcInput, SQLServerconnection)
                        sqlUp.CommandType = CommandType.StoredProcedure

                        ' Marking the parameter Structured with the type name passes the whole
                        ' table at once, so all selected rows go in a single procedure call.
                        Dim param As SqlParameter = sqlUp.Parameters.AddWithValue("@fugIdsToUpdate", dtFugIdsToUpDate)
                        param.SqlDbType = SqlDbType.Structured
                        param.TypeName = strInputTableValuedParam

                        sqlUp.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure is shown in a message box and only flagged, so the loading indicator
                ' below is still hidden.
                ErrorRaised = True
                MsgBox(ex.Message)
            End Try

            Call SetLoadingMainWindowMini(False, "Daten werden geladen...")

            If ErrorRaised Then
                Call ShowStatusInfo("Nachberechnung nicht erfolgreich!", "Red")

            Else
                Using connection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    ' The confirmation is logged only after a successful call, on its own
                    ' connection.
                    Call Log.WriteIntoCynerenErrorLog("Die Eingaben zum Preise nachrechnen wurden bestätigt", strActUsername, lngActUserID, strActModul, lngActDBObjectID, "", connection)
                End Using

                Call ShowStatusInfo("Nachberechnung abgeschlossen!", "Green")

            End If

            ' The page is left in both outcomes, after the status has been shown.
            Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString)

        End If

    End Sub
#End Region


End Class
