' Page load calls SetStatistik, and the button passes this widget's fixed ID 36 to DeleteWidget to
' remove it.
Imports System.Windows

Public Class Widget_Gesamtkosten

    Dim lngWidgetID As Long = 36

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        SetStatistik()

    End Sub

    Private Async Sub SetStatistik()

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

End Class
