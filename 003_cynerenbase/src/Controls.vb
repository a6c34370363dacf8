Imports System.Globalization
Imports System.Windows.Input

Namespace Controls

    ''' <summary>
    ''' Behaviour of the editable WPF ComboBox inside the UC_Combobox controls (006, 011), whose
    ''' ItemsSource is the DataView that SetValues binds. Entering or clicking the box drops the list
    ''' down, typing narrows the list to the rows whose display text contains the text in the box
    ''' (the callers clear the filter again when the box loses focus), and Enter takes a single
    ''' remaining row.
    ''' </summary>
    Public Class Combobox

        Public Shared Sub CBO_GotFocus(ByVal cbo As Global.System.Windows.Controls.ComboBox)
            If cbo.Items.Count > 0 AndAlso Not cbo.IsDropDownOpen Then cbo.IsDropDownOpen = True
        End Sub

        Public Shared Sub CBO_PreviewMouseUp(ByVal cbo As Global.System.Windows.Controls.ComboBox)
            If cbo.Items.Count > 0 AndAlso Not cbo.IsDropDownOpen Then cbo.IsDropDownOpen = True
        End Sub

        ''' <summary>
        ''' Sets the RowFilter of the bound DataView to the rows whose DisplayMemberPath column
        ''' contains the box text, e.g. "er" keeps "Berg" and "Meier". An empty box shows all rows.
        ''' Keys that only move or confirm leave the filter as it is.
        ''' </summary>
        Public Shared Sub CBO_PreviewKeyDown(ByVal cbo As Global.System.Windows.Controls.ComboBox, ByVal e As KeyEventArgs)
            Select Case e.Key
                Case Key.Enter, Key.Tab, Key.Escape, Key.Up, Key.Down, Key.Left, Key.Right
                    Exit Sub
            End Select
            Dim dv As DataView = TryCast(cbo.ItemsSource, DataView)
            If IsNothing(dv) OrElse String.IsNullOrEmpty(cbo.DisplayMemberPath) Then Exit Sub

            Dim strText As String = cbo.Text & ""
            If strText.Length = 0 Then
                dv.RowFilter = ""
            Else
                ' Quotes are doubled and the LIKE wildcards * and % are put in brackets, so they
                ' match themselves.
                Dim strLike As String = ""
                For Each c As Char In strText
                    If "*%[]".Contains(c) Then
                        strLike &= "[" & c & "]"
                    ElseIf c = "'"c Then
                        strLike &= "''"
                    Else
                        strLike &= c
                    End If
                Next
                dv.RowFilter = "Convert([" & cbo.DisplayMemberPath.Trim("["c, "]"c) & "], 'System.String') LIKE '%" & strLike & "%'"
            End If
            cbo.IsDropDownOpen = dv.Count > 0
        End Sub

        Public Shared Sub CBO_KeyUp(ByVal cbo As Global.System.Windows.Controls.ComboBox, ByVal e As KeyEventArgs)
            Select Case e.Key
                Case Key.Enter
                    If cbo.SelectedIndex = -1 AndAlso cbo.Items.Count = 1 Then cbo.SelectedIndex = 0
                    cbo.IsDropDownOpen = False
                Case Key.Down
                    If cbo.Items.Count > 0 AndAlso Not cbo.IsDropDownOpen Then cbo.IsDropDownOpen = True
            End Select
        End Sub

    End Class

    Public Class DatePicker

        ''' <summary>
        ''' Completes a date typed as digits in a text box or date picker (anything with Text) and
        ''' returns it as "dd.MM.yyyy": "5" or "05" is that day of the current month, "0503" the 5
        ''' March of the current year, "050324" and "05032024" the 5 March 2024. Other text that
        ''' already reads as a date is only reformatted; empty text gives "", anything else "Kein
        ''' Datum".
        ''' </summary>
        Public Shared Function GetDate(ByVal ctl As Object) As String
            Dim strText As String = Trim(ctl.Text & "")
            If strText.Length = 0 Then Return ""
            Try
                If strText.All(AddressOf Char.IsDigit) Then
                    Dim intDay As Integer, intMonth As Integer = Today.Month, intYear As Integer = Today.Year
                    Select Case strText.Length
                        Case 1, 2
                            intDay = CInt(strText)
                        Case 4, 6, 8
                            intDay = CInt(strText.Substring(0, 2))
                            intMonth = CInt(strText.Substring(2, 2))
                            If strText.Length = 6 Then intYear = CultureInfo.CurrentCulture.Calendar.ToFourDigitYear(CInt(strText.Substring(4, 2)))
                            If strText.Length = 8 Then intYear = CInt(strText.Substring(4, 4))
                        Case Else
                            Return "Kein Datum"
                    End Select
                    Return New Date(intYear, intMonth, intDay).ToString("dd.MM.yyyy", CultureInfo.InvariantCulture)
                ElseIf IsDate(strText) Then
                    Return CDate(strText).ToString("dd.MM.yyyy", CultureInfo.InvariantCulture)
                End If
            Catch
            End Try
            Return "Kein Datum"
        End Function

    End Class

End Namespace
