Partial Class Personalplaner
    Inherits System.Windows.Forms.Form

    Public WithEvents InfoFlex3 As Planer.Info
    Public WithEvents InfoFlex4 As Planer.Info

End Class
