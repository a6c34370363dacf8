Imports System.Windows.Controls.Primitives

''' <summary>
''' Month picker of Page_MonthCalendar and SubPage_Prueftermine_Calendar: ActSelectedMonth is the
''' German month name (as GetValues.GetMonthStringToNumber reads it), Nothing until a month is
''' chosen; ActSelectedYear the shown year. The year starts at a number in strActOpenArgs (set by the
''' caller, e.g. " 2024"), otherwise at the current year.
''' </summary>
Public Class UC_Calendar_Month

    Private ReadOnly MonthNames As String() = {"Januar", "Februar", "März", "April", "Mai", "Juni", "Juli", "August", "September", "Oktober", "November", "Dezember"}

    Public Property ActSelectedMonth As String
    Public Property ActSelectedYear As Long

    Private Sub UserControl_Initialized(sender As Object, e As EventArgs)
        Dim lngYear As Long
        ActSelectedYear = If(Long.TryParse(Trim(strActOpenArgs & ""), lngYear) AndAlso lngYear > 0, lngYear, Year(Now))
        For Each strMonth As String In MonthNames
            Dim tb As New ToggleButton With {.Content = strMonth, .Tag = strMonth, .Margin = New Thickness(3)}
            AddHandler tb.Click, AddressOf Month_Click
            UGMonths.Children.Add(tb)
        Next
        TeBloYear.Text = ActSelectedYear
    End Sub

    Private Sub btnYear_Click(sender As Object, e As RoutedEventArgs)
        ActSelectedYear += If(sender Is btnYearBack, -1, 1)
        TeBloYear.Text = ActSelectedYear
    End Sub

    ' One month is chosen at a time; clicking it again clears the choice.
    Private Sub Month_Click(sender As Object, e As RoutedEventArgs)
        Dim tb As ToggleButton = CType(sender, ToggleButton)
        For Each other As ToggleButton In UGMonths.Children
            If other IsNot tb Then other.IsChecked = False
        Next
        ActSelectedMonth = If(tb.IsChecked = True, CStr(tb.Tag), Nothing)
    End Sub
End Class
