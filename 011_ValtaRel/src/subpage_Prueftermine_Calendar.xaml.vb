' Lets the user pick a month and year in a calendar control and hands that choice to the active
' main page through SetCalendarDate, asking for confirmation first when the choice lies in the
' past. Both saving and aborting end by releasing the lock screen for the current module and
' navigation source, so the page closes the same way in either case.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_Prueftermine_Calendar

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Mod_Funktionen.SetMTCForecolor(sender, e)
    End Sub

#Region "Button Stuff"
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim stractMonth As String = UC_CalendarMonth.ActSelectedMonth

        ' With no month selected, the user is told so and the page stays open and locked.
        If IsNothing(stractMonth) Then
            Await ShowMessageBox(CurrentWindow, "Kein Monat gewählt", "Es wurde kein Monat zum übernehmen ausgewählt!", "Ok", "", "", "", 0)
            Exit Sub
        End If


        Dim boolOk As Boolean = False
        ' The month name is turned into a number so it can be compared with the current month.
        Dim lngMonthAsNumber As Integer = GetValues.GetMonthStringToNumber(stractMonth)
        Dim lngSelectedYear As Long = UC_CalendarMonth.ActSelectedYear
        ' boolOk marks a past period: any earlier year, or the same year with an earlier month;
        ' for example March 2024 chosen in May 2024 gives 3 < 5 and asks for confirmation.
        If lngSelectedYear < lngActYear Then
            boolOk = True

        ElseIf lngSelectedYear = lngActYear Then
            'Wenn das Jahr gleich bleibt, Prüfen ob gewählter Monat kleiner als akt Monat
            If lngMonthAsNumber < (Month(Now)) Then
                boolOk = True
            End If
        End If

        If boolOk = True Then
            Dim boolReihenfolge As Boolean = Await ShowMessageBox(CurrentWindow, "Vergangener Zeitraum", "Soll der Termin wirklich für " & stractMonth & " " & lngSelectedYear & " angelegt werden?", "Ja", "Nein", "", "", 0)

            ' Declining leaves nothing stored and keeps the lock screen, so the user can pick
            ' again.
            If boolReihenfolge = False Then
                Exit Sub
            End If
        End If

        ' Number, name and year are all passed on.
        DicMainPages(lngActDBObjectID).SetCalendarDate(lngMonthAsNumber, stractMonth, lngSelectedYear)
        ' Abort is reused here to release the lock screen after storing.
        Abort(sender, e)

    End Sub
#End Region

End Class
