' Shows a loading label and starts a background thread that hands the load straight back to the
' main window's dispatcher. The label is hidden once the vacation and overtime details have been
' loaded.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Threading
Imports System.Windows.Threading

Public Class Widget_UrlaubUeberstunden

    Private lngWidgetID As Long = 30

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        lblLoading.Visibility = Visibility.Visible
        Dim t As New Thread(AddressOf RunAsync)
        t.IsBackground = True
        t.Start()

    End Sub

    Private Sub RunAsync()
        ' Invoke blocks this worker until LoadAsync has run on the UI thread, where the controls
        ' may be touched.
        MainWindow_Global.Dispatcher.Invoke(Sub()
                                                Me.LoadAsync()
                                            End Sub)
    End Sub

    Private Async Sub LoadAsync()
        UC_UrlaubUeberstunden.Load_UrlaubsUeberstundenDetails()
        lblLoading.Visibility = Visibility.Hidden

    End Sub

End Class
