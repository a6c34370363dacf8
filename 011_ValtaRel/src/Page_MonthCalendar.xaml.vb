' Lets the user pick a month and year and hands the choice back through ReturnedValue before
' closing the window held in MainSubWindow_Global; cancelling leaves ReturnedValue as Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports cyneren.base

Public Class Page_MonthCalendar
    ''' <summary>
    ''' Stays Nothing until a save succeeds, so a reader can tell a cancel from a real choice.
    ''' </summary>
    Private _returnValue As List(Of String)

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
    End Sub

    Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Cleared before closing so a cancel never carries over a result from an earlier save.
        ReturnedValue = Nothing
        CType(MainSubWindow_Global, Window).Close()
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim selMonth As String = UC_CalendarMonth.ActSelectedMonth
        ' With no month chosen, only the message appears; the window stays open and ReturnedValue
        ' is left as it was.
        If IsNothing(selMonth) Then
            Await ShowMessageBox(CurrentWindow, "Kein Monat gewählt", $"Es wurde kein Monat zum übernehmen ausgewählt!", "Ok", "", "", "", 0)
        Else
            ' Index 0 holds the month number from GetMonthStringToNumber and index 1 holds the
            ' selected year.
            Dim returnList As New List(Of String)
            returnList.Add(GetValues.GetMonthStringToNumber(selMonth))
            returnList.Add(UC_CalendarMonth.ActSelectedYear)

            ReturnedValue = returnList

            CType(MainSubWindow_Global, Window).Close()
        End If
    End Sub


End Class
