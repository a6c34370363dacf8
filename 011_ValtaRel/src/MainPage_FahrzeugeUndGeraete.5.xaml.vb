Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

End Class
