''' <summary>
''' Delete panel of MainPage_Prueftermine (brdDeletePanel). Preloader shows the running progress bar.
''' </summary>
Public Class UC_ElementDelete

    Public Property Preloader As Boolean
        Get
            Return PB_Preloader.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            PB_Preloader.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property
End Class
