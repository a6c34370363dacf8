''' <summary>
''' Widget whose button removes it by its ID, 26.
''' </summary>
Public Class Widget_Fahrzeugauslastung


    Private lngWidgetID As Long = 26

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)

    End Sub

End Class
