''' <summary>
''' Asks for a from/to date range in a sub window. On init, the title and start date are read from
''' the pipe-separated shared open arguments, and the end date defaults to year end. Save validates
''' the form and both dates, stores them in ReturnedValue and closes the window, while Abort leaves
''' ReturnedValue as Nothing.
''' </summary>
Public Class Page_VonBisDate
    ''' <summary>
    ''' String List:
    ''' 0: Von
    ''' 1: Bis
    ''' </summary>
    Public Property ReturnedValue As List(Of String)

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        TeBloTitle.Text = Split(strActOpenArgs, "|")(0)
        Dim dateVon As Date = Split(strActOpenArgs, "|")(1)
        ' The shared arguments are cleared once read.
        strActOpenArgs = ""
        'Von-Date
        UC_Von.Content.children(0).text = dateVon
        'Bis-Date
        Dim dateBis As Date = "31.12." & dateVon.year
        UC_Bis.Content.children(0).text = dateBis
    End Sub
    Private Sub Abort(sender As Object, e As Windows.RoutedEventArgs)
        ' Nothing tells the caller that no range was chosen.
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub
    Private Sub Page_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs)
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' A non-empty result means validation failed, so the window stays open.
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then Exit Sub
        Dim dateVon, dateBis As Date
        dateVon = UC_Von.Content.children(0).selecteddate
        dateBis = UC_Bis.Content.children(0).selecteddate
        If dateBis < dateVon Then
            Await ShowMessageBox(CurrentWindow,
                        "Plausibilitätskonflikt",
                        "Das Bis-Datum muss größer als das Von-Datum sein!",
                        "Ok", "", "", "", 0)
            Exit Sub
        ElseIf dateBis.Year > lngActYear + 1 Then
            Await ShowMessageBox(CurrentWindow,
                        "Plausibilitätskonflikt",
                        "Das Jahr des Bis-Datums darf nicht größer als " & lngActYear + 1 & " sein!",
                        "Ok", "", "", "", 0)
            Exit Sub
        End If
        ' Index 0 holds the from date, index 1 the to date.
        Dim strReturnStringList As New List(Of String)
        strReturnStringList.Add(UC_Von.Content.children(0).selecteddate)
        strReturnStringList.Add(UC_Bis.Content.children(0).selecteddate)
        ReturnedValue = strReturnStringList
        MainSubWindow_Global.Close()
    End Sub
End Class
