Partial Public Class UC_DatePicker
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The XAML holds only an empty Grid.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        ' Fügen Sie nach dem Aufruf von InitializeComponent() alle Initialisierungen hinzu.

    End Sub

End Class
