' Extends the bookings selected in the planner grid up to an end date the user enters. The handler
' asks for the end date, converts and checks it, and asks again on bad input. It then walks the
' selected grid cells. For each dated data cell that carries a booking reference, it looks up the
' absence ID through DicBuchungen and DicFehlzeiten. For DB object 77 it then calls a stored
' procedure with the row's person number and the date range. The grid is refreshed once after the
' loop.
Imports System.Data.SqlClient
Imports cyneren.base
Imports cyneren.base.Extensions
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Syncfusion.UI.Xaml.Grid

Partial Public Class UC_PlanerGrid
    Inherits UserControl

    ''' <summary>
    ''' The input dialog defaults to 31 December of lngYear, e.g. "31.12.2024" when lngYear is 2024.
    ''' </summary>
    Private Async Sub BuchungFortschreiben(sender As Object, e As RoutedEventArgs)

        'Je nach Selektion Datum abfragen
        'Bis zu welchem Datum soll Fortgeschrieben werden
        'Dann Infos aus Selektion entnehmen und als Buchung auf pas übernehmen

        Dim settings = New LoginDialogSettings With {.AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False, .AnimateShow = False,
            .DefaultText = "31.12." & lngYear,
            .NegativeButtonVisibility = Visibility.Visible}

        Dim AbrechungsDatum As String

        ' Returns Nothing when the user cancels, which ends the handler without booking anything.
        AbrechungsDatum = Await DialogManager.ShowInputAsync(MainWindow_Global, "Fortschreiben",
                            "Bitte tragen Sie hier bis wann Sie Ihre Auswahl fortschreiben möchten.", settings)

        Select Case AbrechungsDatum
            Case Nothing
                Exit Sub
        End Select

        ' Numeric input goes through the shared DatePicker date conversion via a throwaway
        ' TextBox, and the result replaces the input only if it is a valid date.
        If IsNumeric(AbrechungsDatum) Then
            Dim Ausgabestring As String

            Ausgabestring = cyneren.base.Controls.DatePicker.GetDate(New TextBox() With {.Text = AbrechungsDatum})

            If IsDate(Ausgabestring) Then AbrechungsDatum = Ausgabestring
        End If

        If Not IsNumeric(AbrechungsDatum) Then
            Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat", "Ok", "", "", "", 0)
            ' The handler asks again by calling itself without awaiting, so this call ends here
            ' and the new dialog starts over with the same selection.
            BuchungFortschreiben(sender, e)
            Exit Sub
        End If

        ' Zero or negative values are rejected, and the user is asked again the same way.
        If CDbl(AbrechungsDatum) <= 0 Then
            Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Fehler", "Der Wert muss > 0 sein.", "Ok", "", "", "", 0)
            BuchungFortschreiben(sender, e)
            Exit Sub
        End If

        ' Column mapping names hold the column date as ddMMyyyy, e.g. "31122024" is 31 December
        ' 2024. The first selected cell gives the start, the entered date the end.
        Dim strDateFrom As String = DateTime.ParseExact(DirectCast(Me.DGMain.GetSelectedCells.Item(0).Column, GridColumnBase).MappingName, "ddMMyyyy", Nothing)

        Dim lngRowIndex As Integer

        lngRowIndex = Me.DGMain.SelectedIndex

        Dim lstCells As New List(Of String)
        Dim dateFromTest As String

        ' Each selected cell is handled on its own, so a row with several selected cells triggers
        ' one booking call per cell, all with strDateFrom as start.
        For i As Integer = 0 To Me.DGMain.GetSelectedCells.Count - 1
            Dim cellInfo = Me.DGMain.GetSelectedCells.Item(i)
            If Not cellInfo.IsDataRowCell Then
                Continue For
            End If

            ' The first field of the underlying DataRow is passed to the procedure as the person
            ' number.
            Dim strSerial As String = CStr(DirectCast(cellInfo.RowData, DataRowView).Row.ItemArray(0))
            Dim strColumnDate As Date
            ' The parsed column date serves only as a filter: cells whose column mapping name does
            ' not parse as ddMMyyyy are skipped.
            If Not DateTime.TryParseExact(DirectCast(cellInfo.Column, GridColumnBase).MappingName, "ddMMyyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, strColumnDate) Then
                Continue For
            End If

            Dim rowIndex = GridIndexResolver.ResolveToRowIndex(Me.DGMain, cellInfo.RowData)
            Dim visibleColumnIndex = Me.DGMain.Columns.IndexOf(cellInfo.Column)
            Dim columnIndex = GridIndexResolver.ResolveToGridVisibleColumnIndex(Me.DGMain, visibleColumnIndex)
            Dim Text As Object = Me.DGMain.View.GetPropertyAccessProvider().GetValue(cellInfo.RowData, DirectCast(cellInfo.Column, GridColumnBase).MappingName)

            If Len(Text.ToString) = 0 Then Continue For

            Dim lngBuchungIndex As Long
            Dim lstBuchung As List(Of String)
            Dim lngFehlzeitID As Long = 0

            'Prüfen ob Buchung, wenn ja ID raussuchen
            If Split(Text, "|").Length > 1 Then
                ' Cell text such as "x|5" yields booking index 5. Entry 3 of that booking's list
                ' is the key into DicFehlzeiten for the absence ID, and an index missing from
                ' DicBuchungen leaves the ID at 0.
                lngBuchungIndex = Split(Text, "|")(1)
                If DicBuchungen.TryGetValue(lngBuchungIndex, lstBuchung) Then
                    lngFehlzeitID = DicFehlzeiten(DicBuchungen(lngBuchungIndex)(3))
                End If
            End If

            ' A cell without a booking leaves the ID at 0. A value of 0 stops the whole loop, and
            ' cells already booked stay saved.
            If lngFehlzeitID = Nothing Then
                MsgBox("Fehler")
                Exit Sub
            End If

            Dim dtBuchungen As New DataTable()

            Select Case lngActDBObjectID
                Case 77
                    ' Text values are embedded with single quotes doubled. The start is the first
                    ' selected cell's column date, and the end is the entered value.
                    SQL.GetSingleStringFromSQL("EXECUTE [dbo].[Planer_PP_Buchen] @PARstrPersNr = '" & Replace(strSerial, "'", "''") & "',
                        @PARlngClientID = " & lngActClientID & ",
                        @PARlngFehlzeitID = " & lngFehlzeitID & ",
                        @PARstrUsername = '" & Replace(strActUsername, "'", "''") & "',
                        @PARdateVon = '" & Functions.FormatDateToSQLDate(CDate(strDateFrom)) & "',
                        @PARdateBis = '" & Functions.FormatDateToSQLDate(CDate(AbrechungsDatum)) & "',
                        @PARintFlagKrankheit = 0", SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)

                ' These object IDs are matched but perform no booking.
                Case 101
                Case 120
                Case 121
                Case 122
                Case 130
            End Select
        Next

        ' Reached only when the loop completes, since the early exits above return without
        ' refreshing the grid.
        RefreshGrid()
    End Sub

End Class
