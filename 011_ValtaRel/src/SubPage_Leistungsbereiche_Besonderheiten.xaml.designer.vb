Partial Public Class SubPage_Leistungsbereiche_Besonderheiten
    Inherits System.Windows.Controls.Page

End Class
