Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

End Class
