' Turns the text typed into a set of search boxes into DataView RowFilter expressions and applies
' the filtered view to the main grid of UC_Flexi. CreateRowFilterV3 reads each box's text as one
' or more comparisons joined by words such as "and", "oder" or ";". It writes them against the
' column and type named in the box's Tag, with special handling for dates, times and numbers.
' ChangeSource rebuilds the grid's DataView over DT, combining a filter from
' Search.CreateRowFilterV2 with strOwnRowFilter and an optional page-specific SpecialRowFilter. It
' then restores the selection and refreshes the count and sum displays.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Threading
Imports cyneren.base
Imports Esri.ArcGISRuntime
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Data.SqlClient
Imports Syncfusion.Data.Extensions

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Builds a DataView RowFilter from the search boxes. Each box's Tag is "column|type|junctor",
    ''' and boxes with empty text are skipped. Any exception stops the build, and an empty filter
    ''' is returned.
    ''' </summary>
    Function CreateRowFilterV3(lstTBSearch As List(Of Object)) As String

        ' z accumulates the whole filter expression across all boxes, in list order.
        Dim z As String

        z = ""
        Try

            For u = 0 To lstTBSearch.Count - 1

                If Len(lstTBSearch(u).Text & "") > 0 Then
                    ' The first non-empty box gets no leading junctor. For example, a later box
                    ' tagged "Name|Text|OR" is joined with OR, and a tag with only two parts is
                    ' joined with AND.
                    If z <> "" Then
                        If Split(lstTBSearch(u).Tag, "|").Length > 2 Then
                            z = z & Split(lstTBSearch(u).Tag, "|")(2) & " "
                        Else
                            z = z & "AND "
                        End If
                    End If

                    Dim lstJunctors, lstComparisons As ArrayList
                    Dim strTemp As String

                    lstJunctors = New ArrayList
                    lstComparisons = New ArrayList

                    strTemp = ""

                    ' The text is lowercased and split on single spaces. For example, "müller ;
                    ' meier" yields the comparisons "müller" and "meier" with an "or" between
                    ' them.
                    For Each z1 As String In Split(lstTBSearch(u).Text.ToLower, " ")

                        If {"and", "or", ";", "+", "und", "oder"}.Contains(z1) Then
                            lstComparisons.Add(Trim(strTemp))
                            strTemp = ""

                            Dim strSonderfall1 As String
                            ' Maps ";" and "oder" to or, and "+" and "und" to and, while "and" and
                            ' "or" pass unchanged. The padding spaces are removed by the Trim
                            ' before the junctor is appended.
                            strSonderfall1 = Replace(Replace(Replace(Replace(z1, ";", " or "), "+", " and "), "und", " and "), "oder", " or ")
                            lstJunctors.Add(strSonderfall1)
                        Else
                            strTemp = strTemp & z1 & " "
                        End If
                    Next

                    ' The trailing segment is always added, so there is one comparison more than
                    ' junctors.
                    lstComparisons.Add(Trim(strTemp))
                    If lstComparisons.Count <> lstJunctors.Count + 1 Then
                        CreateRowFilterV3 = "[" & Split(lstTBSearch(u).Tag, "|")(0) & "] < -999"
                        Exit Function
                    End If

                    For T = 0 To lstComparisons.Count - 1
                        Dim bytChars As Byte, strComparsion As String, strColum As String, strType As String

                        ' Counts operator characters among the first two characters, giving 0 to
                        ' 2. For example, ">=5" gives 2, "<5" gives 1 and "abc" gives 0, and
                        ' strComparsion takes that many leading characters.
                        bytChars = System.Text.RegularExpressions.Regex.Matches(Left(lstComparisons(T), 2), "(\>|\<|\=|\!)", System.Text.RegularExpressions.RegexOptions.None).Count

                        strComparsion = Left(lstComparisons(T), bytChars)

                        ' Tag parts 0 and 1 are the column and its type. A Tag without "|" makes
                        ' index 1 throw, which empties the whole filter.
                        strColum = Split(lstTBSearch(u).Tag, "|")(0)
                        strType = Split(lstTBSearch(u).Tag, "|")(1)

                        ' "nicht leer" arrives as one comparison because the words of a segment
                        ' are rejoined with spaces.
                        If lstComparisons(T).ToLower = "leer" Then
                            z = z & "[" & strColum & "] IS NULL "

                        ElseIf lstComparisons(T).ToLower = "nicht leer" Then
                            z = z & "[" & strColum & "] IS NOT NULL "
                        ElseIf bytChars = 0 Then
                            ' Without an operator, numbers are matched as text with dots turned
                            ' into commas. For example, "3.5" becomes "Convert([Betrag],
                            ' System.String) LIKE '*3,5*'".
                            If strType = "Zahl" OrElse strType = "Währung" Then
                                z = z & "Convert([" & strColum & "], System.String) LIKE '*" & Replace(lstComparisons(T), ".", ",") & "*' "
                            ElseIf strType = "Datum" Then

                                If lstComparisons(T).Contains("[COL]") Then
                                    z = z & Replace(lstComparisons(T), "[COL]", strColum) & " "
                                Else
                                    Dim searchTerm As String = lstComparisons(T).Trim()
                                    Dim minDate As DateTime
                                    Dim maxDate As DateTime
                                    Dim dateDefined As Boolean = False
                                    ' The current year is used for day.month and month-only input.
                                    Dim baseYear As Integer = DateTime.Today.Year

                                    ' Only year - e.g. 2021
                                    Dim year4OnlyMatch As Match = Regex.Match(searchTerm, "^\d{4}$")
                                    ' For example, "2021" becomes the range from #01/01/2021# up
                                    ' to, but excluding, #01/01/2022#.
                                    If year4OnlyMatch.Success Then
                                        Dim givenYear As Integer = Integer.Parse(searchTerm)
                                        dateDefined = True
                                        minDate = New DateTime(givenYear, 1, 1)
                                        maxDate = New DateTime(givenYear + 1, 1, 1)
                                    Else
                                        ' Month and year - e.g. 08.2024 or 8.24
                                        ' Day and month of the current year - e.g. 26.07
                                        Dim monthYearMatch As Match = Regex.Match(searchTerm, "^\s*(?<m>\d{1,2})\.(?<y>\d{1,4})\s*$")
                                        If monthYearMatch.Success Then
                                            Dim p1 As Integer = Integer.Parse(monthYearMatch.Groups("m").Value)
                                            Dim p2 As Integer = Integer.Parse(monthYearMatch.Groups("y").Value)

                                            ' A second number of 13 or more, or of four digits,
                                            ' means month.year, and anything else means day.month.
                                            ' So "8.24" and "08.2024" both give August 2024, while
                                            ' "26.07" gives 26 July of the current year. Years
                                            ' below 100 get 2000 added.
                                            If p2 >= 13 OrElse monthYearMatch.Groups("y").Value.Length = 4 Then
                                                Dim givenMonth As Integer = p1
                                                Dim givenYear As Integer = p2
                                                If givenYear < 100 Then givenYear += 2000
                                                If givenMonth >= 1 AndAlso givenMonth <= 12 Then
                                                    dateDefined = True
                                                    minDate = New DateTime(givenYear, givenMonth, 1)
                                                    maxDate = minDate.AddMonths(1)
                                                Else
                                                    Throw New ArgumentException($"Ungültiger Monat: {searchTerm}")
                                                End If
                                            Else
                                                ' This branch sets only minDate and leaves
                                                ' dateDefined False, so the day is written as an
                                                ' equality at the end.
                                                Dim givenDay As Integer = p1
                                                Dim givenMonth As Integer = p2
                                                If givenMonth >= 1 AndAlso givenMonth <= 12 Then
                                                    Dim maxDayOfMonth As Integer = DateTime.DaysInMonth(baseYear, givenMonth)
                                                    If givenDay >= 1 AndAlso givenDay <= maxDayOfMonth Then
                                                        minDate = New DateTime(baseYear, givenMonth, givenDay)
                                                    Else
                                                        Throw New ArgumentException($"Ungültiger Tag: {searchTerm}")
                                                    End If
                                                Else
                                                    Throw New ArgumentException($"Ungültiger Monat: {searchTerm}")
                                                End If
                                            End If
                                        Else
                                            ' Month only - e.g. 10. or 10
                                            Dim monthOnlyMatch As Match = Regex.Match(searchTerm, "^\s*\.?(?<m>\d{1,2})(?:\.(?<y>\d{2,4}))?\.?\s*$")
                                            If monthOnlyMatch.Success Then
                                                Dim givenMonth As Integer = Integer.Parse(monthOnlyMatch.Groups("m").Value)
                                                If givenMonth >= 1 AndAlso givenMonth <= 12 Then
                                                    Dim givenYear As Integer = baseYear

                                                    If monthOnlyMatch.Groups("y").Success Then
                                                        givenYear = Integer.Parse(monthOnlyMatch.Groups("y").Value)
                                                        If givenYear < 100 Then givenYear += 2000
                                                    End If

                                                    dateDefined = True
                                                    minDate = New DateTime(givenYear, givenMonth, 1)
                                                    maxDate = minDate.AddMonths(1)
                                                Else
                                                    Throw New ArgumentException($"Ungültiger Monat: {searchTerm}")
                                                End If
                                            Else

                                                ' Exact full date - e.g. 22.10.2024
                                                minDate = DateTime.ParseExact(searchTerm, {"d.M.yyyy", "dd.MM.yyyy", "d.M.yy", "dd.MM.yy"}, CultureInfo.GetCultureInfo("de-DE"), DateTimeStyles.None)
                                            End If
                                        End If
                                    End If

                                    If dateDefined Then
                                        ' Half-open range, so the end date itself is excluded.
                                        ' Dates are written as MM/dd/yyyy between # characters, in
                                        ' invariant form.
                                        z = z & "[" & strColum & "] >= #" & minDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "# AND [" & strColum & "] < #" & maxDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#"
                                    Else
                                        z = z & "[" & strColum & "] = #" & minDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#"
                                    End If
                                End If
                            Else
                                z = z & "[" & strColum & "] LIKE '*" & lstComparisons(T) & "*' "
                            End If
                        ElseIf strType = "Zeit" Then
                            Dim dat As Date
                            ' Time columns reach this branch only with an operator, since
                            ' operator-less input took the LIKE path above. The rest is converted
                            ' with CType, and only the time of day is written, e.g. ">8:30" gives
                            ' "> #08:30:00#".
                            dat = CType(lstComparisons(T).Substring(strComparsion.Length), Date)
                            z = z & "[" & strColum & "] " & strComparsion & " #" & dat.ToString("HH:mm:ss", CultureInfo.InvariantCulture) & "# "
                        ElseIf strType = "Zahl" OrElse strType = "Währung" Then
                            Dim strNumber As String


                            ' The comma is turned into a dot so the literal is read as a number,
                            ' e.g. ">=3,5" gives "[col] >= 3.5".
                            strNumber = Replace(lstComparisons(T).Substring(strComparsion.Length), ",", ".")
                            z = z & "[" & strColum & "] " & strComparsion & " " & strNumber & " "
                        ElseIf strComparsion = "=!" OrElse strComparsion = "<>" Then
                            If strComparsion = "=!" Then
                                z = z & "([" & strColum & "] NOT LIKE '*" & Trim(lstComparisons(T).Substring(bytChars)) & "*' OR [" & strColum & "] IS NULL) "

                            Else
                                z = z & "([" & strColum & "] <> '" & Trim(lstComparisons(T).Substring(bytChars)) & "' OR [" & strColum & "] IS NULL) "

                            End If

                        Else
                            ' Any other operator compares against a quoted text value, e.g. "=abc"
                            ' gives "[col] = 'abc'".
                            z = z & "[" & strColum & "] " & strComparsion & " '" & Trim(lstComparisons(T).Substring(bytChars)) & "' "

                        End If

                        ' A junctor follows each comparison except the last one of the box.
                        If T < lstJunctors.Count Then
                            z = z & Trim(lstJunctors(T)) & " "
                        End If
                    Next
                End If

            Next u

        Catch ex As Exception
            ' Any failure, including the date ArgumentExceptions above, yields an empty string,
            ' which the caller applies as no filtering.
            z = ""
        End Try

        CreateRowFilterV3 = z

    End Function

    ''' <summary>
    ''' Rebuilds the grid's view when the search changes. It takes sender as an object with a Stop
    ''' method, normally a timer, and calls it late-bound.
    ''' </summary>
    Public Sub ChangeSource(sender As Object, e As EventArgs)
        Dim strIDValue As String

        ' TimerChangeSource is stopped even when one of the early exits below is taken. sender is
        ' stopped only after those checks pass.
        TimerChangeSource.Stop()

        strIDValue = GetFlexiIDValue()

        If Len(strIDValue & "") = 0 Then Exit Sub
        If DGMain Is Nothing Then Exit Sub
        If DGMain.ItemsSource Is Nothing Then Exit Sub

        If Not IsNothing(sender) Then
            sender.Stop()
        End If

        Dim tabMainViewO As DataView
        ' A fresh view over DT takes over the grid's current Sort, so the row order survives
        ' refiltering.
        tabMainViewO = New DataView

        tabMainViewO.Table = DT
        tabMainViewO.Sort = CType(DGMain.ItemsSource, DataView).Sort

        Dim SearchTerm As String
        Try
            ' The own filter is wrapped in parentheses before AND, so an OR inside it stays
            ' grouped.
            SearchTerm = Search.CreateRowFilterV2(lstSearchFields)
            If Len(strOwnRowFilter) > 0 Then
                If Len(SearchTerm) > 0 Then
                    SearchTerm = SearchTerm & " AND (" & strOwnRowFilter & ")"
                Else
                    SearchTerm = strOwnRowFilter
                End If
            End If
            tabMainViewO.RowFilter = SearchTerm
        Catch ex As Exception
            ' If building or assigning the filter fails, all rows are shown, but the special
            ' filter below can still apply.
            tabMainViewO.RowFilter = ""
        End Try

        ' The page for lngActDBObjectID can add its own filter, joined with AND. Any error there
        ' is ignored and leaves the filter built so far.
        If FindPageMethod(DicMainPages(lngActDBObjectID), "SpecialRowFilter") Then
            Try
                Dim specialRowFilter
                specialRowFilter = DicMainPages(lngActDBObjectID).SpecialRowFilter
                If Len(specialRowFilter) > 0 Then
                    If Len(tabMainViewO.RowFilter) > 0 Then
                        tabMainViewO.RowFilter = tabMainViewO.RowFilter & " AND " & specialRowFilter
                    Else
                        tabMainViewO.RowFilter = CType(specialRowFilter, String)
                    End If
                End If
            Catch

            End Try
        End If

        ' ViewRowFilter keeps the final expression for other code in the class.
        ViewRowFilter = tabMainViewO.RowFilter

        DGMain.ItemsSource = tabMainViewO

        SetFilteredView(tabMainViewO, False)

        ' A single remaining row is selected directly. Otherwise an index stored by
        ' SelecedIndexAfterOpenArgs is applied, or the row matching the ID value gets focus.
        If DGMain.Items.Count = 1 Then
            DGMain.SelectedIndex = 0
        ElseIf SelecedIndexAfterOpenArgs > -1 Then
            If DGMain.SelectedItems.Count >= 0 Then
                DGMain.SelectedIndex = SelecedIndexAfterOpenArgs
            End If

            ' Reset to -1 so the stored index is used for one refresh only.
            SelecedIndexAfterOpenArgs = -1
        Else
            SetFocusonID(strIDValue, 0, "", True)
        End If

        ' The row count uses the filtered view and DT. Sums are refreshed after the new
        ' ItemsSource is set.
        SetFlexiLabelAnzahl(tabMainViewO, DT)
        SetFlexiSummen()

        ' SetLoadingMainWindowMini is called with False only when DDBFlexiChange is False.
        If DDBFlexiChange = False Then
            Mod_Funktionen.SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End If

    End Sub


End Class
