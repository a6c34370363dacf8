''' <summary>
''' Its button removes this widget by passing its fixed ID 14 to DeleteWidget.
''' </summary>
Public Class Widget_Fakturierung

    Private lngWidgetID As Long = 14 'Widget_Fakturierung

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)
    End Sub
End Class
