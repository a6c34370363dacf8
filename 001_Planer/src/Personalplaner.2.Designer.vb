Partial Class Personalplaner
    Inherits System.Windows.Forms.Form

End Class
