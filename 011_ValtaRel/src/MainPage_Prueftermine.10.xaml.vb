Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

End Class
