''' <summary>
''' Charts the active client's orders by status. On first load it shows the loading label and yields
''' so the label renders. It then passes a grouped count query to UCChart and hides the label.
''' </summary>
Public Class Widget_Auftragschart

    Private Const lngWidgetID As Long = 23
    Private boolDataLoaded As Boolean

    Private Sub LoadData()
        ' Counts the current client's orders per non-blank status (>'' drops empty values),
        ' largest count first.
        Dim sql As String = "SELECT Auftragsstatus, COUNT(*) AS AnzahlvonAuftragsstatus
        FROM vw_Aufträge_ohne_Prüftermine
        WHERE ClientID=" & lngActClientID & "
        AND Auftragsstatus>''
        GROUP BY Auftragsstatus
        ORDER BY COUNT(*) DESC"

        UCChart.SetStatistik(sql, "Auftragsstatus", "Auftragsstatus", "AnzahlvonAuftragsstatus", 1, "", 2, True)
        lblLoading.Visibility = Visibility.Collapsed
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)

    End Sub

    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Loaded can fire again, so the flag keeps loading to once.
        If boolDataLoaded Then Exit Sub

        boolDataLoaded = True
        lblLoading.Visibility = Visibility.Visible
        'Give the UI a chance to show the spinner

        Await Dispatcher.Yield(Windows.Threading.DispatcherPriority.Background)
        LoadData()
    End Sub
End Class
