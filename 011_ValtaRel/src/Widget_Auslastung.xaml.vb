''' <summary>
''' Its button removes this widget by passing its fixed ID 13 to DeleteWidget.
''' </summary>
Public Class Widget_Auslastung

    Private lngWidgetID As Long = 13 'Widget_Auslastung

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)
    End Sub

End Class
