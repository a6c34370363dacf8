' Turns a context-menu choice on the grid into either a sort or a search-field entry of UC_Flexi.
' The clicked item's Tag carries "key|action|value". For sort actions, the key selects an entry in
' lstSPSearchMain. For filter actions, it selects an entry in lstSearchFields, matched against the
' first pipe segment of that entry's own Tag. Filter actions write text made of an operator prefix
' and a value, or a computed date range, into the field. Only the first matching entry is changed,
' and a key with no match changes nothing.
Imports System.Windows
Imports Syncfusion.UI.Xaml.Grid

Partial Public Class UC_Flexi
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Reads the sender's Tag late-bound and dispatches on its second pipe segment. A Tag without a
    ''' pipe makes index 1 throw, and the value-based actions also need a third segment.
    ''' </summary>
    Private Sub RunContextMenuFilter(sender As Object, e As RoutedEventArgs)
        Dim kind As String = Split(sender.tag, "|")(1)

        ' An action name that matches no Case falls through and the method does nothing.
        Select Case kind
            Case "aufsteigend sortieren"
                ' Sort actions compare the whole Tag of each lstSPSearchMain entry with the key,
                ' whereas filter actions compare only the first segment of a field's Tag.
                For idx As Integer = 0 To lstSPSearchMain.Count - 1
                    If lstSPSearchMain(idx).Tag = Split(sender.tag, "|")(0) Then
                        ' Hands the matching entry to OrderGrid as its sender with no event
                        ' arguments, as though that entry had been clicked; Exit Sub stops after
                        ' the first match.
                        OrderGrid(lstSPSearchMain(idx), Nothing)

                        Exit Sub
                    End If
                Next
            ' Calls OrderGrid with exactly the same arguments as the ascending case.
            Case "absteigend sortieren"
                For idx As Integer = 0 To lstSPSearchMain.Count - 1
                    If lstSPSearchMain(idx).Tag = Split(sender.tag, "|")(0) Then
                        OrderGrid(lstSPSearchMain(idx), Nothing)

                        Exit Sub
                    End If
                Next
            Case "ist gleich"
                ' Scans the search fields in order and overwrites the text of the first one whose
                ' Tag starts with the key.
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Example: the menu Tag "Betrag|ist gleich|100" writes "=100" into the
                        ' field keyed "Betrag".
                        lstSearchFields(idx).text = "=" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "ist ungleich"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "<>" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "enthält"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Writes the bare value with no operator prefix.
                        lstSearchFields(idx).text = Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "enthält nicht"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "=!" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "kleiner oder gleich"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "<=" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "größer oder gleich"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = ">=" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "kleiner als"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "<" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "größer als"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = ">" & Split(sender.tag, "|")(2)

                        Exit Sub
                    End If
                Next
            Case "zwischen"

            Case "Morgen..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Joining a Date with & converts it using the current culture's short date
                        ' format, so the written text follows the system locale. Now.Date is at
                        ' midnight, so no time part appears.
                        lstSearchFields(idx).text = "=" & DateAdd("d", 1, Now.Date)

                        Exit Sub
                    End If
                Next
            Case "Heute..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "=" & Now.Date

                        Exit Sub
                    End If
                Next
            Case "Gestern..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "=" & DateAdd("d", -1, Now.Date)

                        Exit Sub
                    End If
                Next
            Case "Nächste Woche..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' DayOfWeek counts Sunday as 0, so this is the offset back to Monday. For
                        ' example, a Wednesday gives (3 + 6) Mod 7 = 2, and Monday is two days earlier.
                        Dim intWeekDay As Integer = (DateTime.Today.AddDays(7).DayOfWeek + 6) Mod 7
                        ' This is the Monday of the week that lies seven days ahead. The range
                        ' runs from that Monday to dateMon plus six days, the Sunday, with both
                        ' bounds inclusive.
                        Dim dateMon As DateTime = DateTime.Today.AddDays(7).AddDays(0 - intWeekDay)

                        ' DateAdd with zero days leaves dateMon as it is; both bounds are rendered
                        ' in the culture's short date format.
                        lstSearchFields(idx).text = ">=" & DateAdd("d", 0, dateMon) & " AND <=" & DateAdd("d", 6, dateMon)

                        Exit Sub
                    End If
                Next
            Case "Diese Woche..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' The same Monday offset is applied to today. On a Sunday, (0 + 6) Mod 7 =
                        ' 6, so the week began six days earlier.
                        Dim intWeekDay As Integer = (DateTime.Today.DayOfWeek + 6) Mod 7
                        Dim dateThisMon As DateTime = DateTime.Today.AddDays(0 - intWeekDay)

                        lstSearchFields(idx).text = ">=" & dateThisMon & " AND <=" & DateAdd("d", 6, dateThisMon)

                        Exit Sub
                    End If
                Next
            Case "Letzte Woche..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Steps back seven days first, then back to that week's Monday, giving the
                        ' whole previous Monday–Sunday week.
                        Dim intWeekDay As Integer = (DateTime.Today.AddDays(-7).DayOfWeek + 6) Mod 7
                        Dim dateLastMon As DateTime = DateTime.Today.AddDays(-7).AddDays(0 - intWeekDay)

                        lstSearchFields(idx).text = ">=" & DateAdd("d", 0, dateLastMon) & " AND <=" & DateAdd("d", 6, dateLastMon)

                        Exit Sub
                    End If
                Next
            Case "Nächster Monat..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Month ranges start from the first of the current month and shift by
                        ' whole months, so AddMonths carries the year over. In December, dateFrom
                        ' becomes 1 January of the next year and dateTo 1 February.
                        Dim dateFrom As Date = New Date(Now.Year, Now.Month, 1).AddMonths(1)
                        Dim dateTo As Date = dateFrom.AddMonths(1)

                        ' The bounds are built by hand as dd.MM.yyyy with a two-digit month. The
                        ' upper bound is exclusive, so every day of the month is covered whatever
                        ' its length. Example: in May of year Y, the text is ">=01.06.Y AND
                        ' <01.07.Y".
                        lstSearchFields(idx).text = ">=01." & dateFrom.Month.ToString("d2") & "." & dateFrom.Year & " AND <01." & dateTo.Month.ToString("d2") & "." & dateTo.Year

                        Exit Sub
                    End If
                Next
            Case "Letzter Monat..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' One month back from the current first. In January this gives December of
                        ' the previous year, with dateTo at 1 January of the current year.
                        Dim dateFrom As Date = New Date(Now.Year, Now.Month, 1).AddMonths(-1)
                        Dim dateTo As Date = dateFrom.AddMonths(1)

                        lstSearchFields(idx).text = ">=01." & dateFrom.Month.ToString("d2") & "." & dateFrom.Year & " AND <01." & dateTo.Month.ToString("d2") & "." & dateTo.Year

                        Exit Sub
                    End If
                Next
            Case "Dieser Monat..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' The current month runs from its first day up to, but not including, the
                        ' first of the next month.
                        Dim dateFrom As Date = New Date(Now.Year, Now.Month, 1)
                        Dim dateTo As Date = dateFrom.AddMonths(1)

                        lstSearchFields(idx).text = ">=01." & dateFrom.Month.ToString("d2") & "." & dateFrom.Year & " AND <01." & dateTo.Month.ToString("d2") & "." & dateTo.Year

                        Exit Sub
                    End If
                Next
            Case "Letztes Jahr..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Year ranges use inclusive bounds ending on 31 December, written as fixed
                        ' dd.MM text around the year number.
                        lstSearchFields(idx).text = ">=01.01." & (Now.Year - 1).ToString() & " AND <=31.12." & (Now.Year - 1).ToString()

                        Exit Sub
                    End If
                Next
            Case "Dieses Jahr..."
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = ">=01.01." & Now.Year.ToString() & " AND <=31.12." & Now.Year.ToString()

                        Exit Sub
                    End If
                Next
            Case "leer"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Writes the keyword itself instead of an operator and a value.
                        lstSearchFields(idx).text = "leer"

                        Exit Sub
                    End If
                Next
            Case "nicht leer"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        lstSearchFields(idx).text = "nicht leer"

                        Exit Sub
                    End If
                Next
            Case "Zeitraum wählen"
                For idx As Integer = 0 To lstSearchFields.Count - 1
                    If Split(lstSearchFields(idx).Tag, "|")(0) = Split(sender.tag, "|")(0) Then
                        ' Stores a caption naming the field's key, plus 1 January of lngActYear,
                        ' in strActOpenArgs before the input window opens.
                        strActOpenArgs = "Zeitraum wählen (" & Split(lstSearchFields(idx).Tag, "|")(0) & ")|01.01." & lngActYear
                        ' The returned list is read as text: from-date at index 0 and to-date at
                        ' index 1.
                        Dim lstchosedDate As List(Of String) = LoadInputWindow(New Page_VonBisDate, False)

                        ' A Nothing result leaves the field untouched; Exit For then lets the
                        ' method end.
                        If IsNothing(lstchosedDate) Then
                            Exit For
                        Else
                            ' CDate parses using the current culture and throws
                            ' InvalidCastException if the text is not a date.
                            Dim vondate As Date = CDate(lstchosedDate(0))
                            Dim bisdate As Date = CDate(lstchosedDate(1))

                            ' The parsed dates are turned back into text in the culture's short
                            ' date format.
                            lstSearchFields(idx).text = ">=" & vondate & " und <=" & bisdate
                        End If

                        Exit Sub
                    End If
                Next
        End Select
    End Sub


End Class
