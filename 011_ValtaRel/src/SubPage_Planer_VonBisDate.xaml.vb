' Dialog page that asks for a from/to date range. It takes its title and default start date from
' the shared open-args string, then returns the chosen dates through ReturnedValue before closing
' the shared sub-window. Abort sets ReturnedValue to Nothing, so a caller can tell a cancel from a
' save. Saving requires To ≥ From and a To year no later than lngActYear + 1; in marking mode both
' dates must also lie in the planner's displayed year.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class SubPage_Planer_VonBisDate
    ''' <summary>
    ''' This initializer runs at construction, so DicMainPages must already hold an entry for
    ''' lngActDBObjectID.
    ''' </summary>
    Private UCPlaner As UC_PlanerGrid = DicMainPages(lngActDBObjectID).getUC_Planer
    Private _returnValue As List(Of String)
    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(ByVal value As List(Of String))
            _returnValue = value
        End Set
    End Property
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        TeBloTitle.Text = Split(strActOpenArgs, "|")(0)
        ' strActOpenArgs is expected as "title|date". It is cleared right after reading so a later
        ' dialog does not reuse stale arguments.
        Dim dateDefaultDate As Date = Split(strActOpenArgs, "|")(1)
        strActOpenArgs = ""
        UC_Von.Content.children(0).text = dateDefaultDate
        ' The end date defaults to 31 December of the start date's year. Parsing this string
        ' relies on a day.month date culture.
        Dim dateDefaultDate_2 As Date = "31.12." & dateDefaultDate.Year
        UC_Bis.Content.children(0).text = dateDefaultDate_2

        ' The title text selects the mode, and only "Zeitraum markieren" leaves the From date
        ' editable.
        Select Case TeBloTitle.Text
            Case "Zeitraum markieren"
                UC_Von.IsEnabled = True
            Case "Modell fortschreiben"
                UC_Von.IsEnabled = False
            Case "Modell einfügen"
                UC_Von.IsEnabled = False
            Case Else

        End Select
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        CType(MainSubWindow_Global, Window).Close()
    End Sub
    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Pressing Enter runs the same validation and save path as the button.
        If e.Key.ToString = "Return" Then BtnSave_Click(sender, e)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then Exit Sub

        Dim dateVon As Date = CDate(UC_Von.Content.children(0).selecteddate)
        Dim dateBis As Date = CDate(UC_Bis.Content.children(0).selecteddate)

        If dateBis >= dateVon Then
        Else
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Das Bis-Datum muss größer als das Von-Datum sein", "Ok", "", "", "", 0)
            Exit Sub
        End If
        ' For example, a To date falling in lngActYear + 2 is rejected.
        If dateBis.Year <= lngActYear + 1 Then
        Else
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Das Jahr des Bis-Datums darf nicht größer als " & lngActYear + 1 & " sein!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Select Case TeBloTitle.Text
            Case "Zeitraum markieren"
                'Anzeige nur im richtigen Jahr, weil im unsichtbaren Jahr möglicherweise nichts steht
                If (UCPlaner.lngYear <> Year(dateVon)) Or (UCPlaner.lngYear <> Year(dateBis)) Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Sie versuchen außerhalb des gewählten Jahres zu markieren", "Ok", "", "", "", 0)
                    Exit Sub
                End If
            Case "Modell fortschreiben"
            Case "Modell einfügen"
            Case Else
        End Select

        'übersetzen
        Dim lstReturnValues As New List(Of String)
        ' Both dates are stored as strings, From first and To second.
        lstReturnValues.Add(UC_Von.Content.children(0).selecteddate)
        lstReturnValues.Add(UC_Bis.Content.children(0).selecteddate)
        Me.ReturnedValue = lstReturnValues

        CType(MainSubWindow_Global, Window).Close()
    End Sub
End Class
