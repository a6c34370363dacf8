Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

#Region "Fields"

#End Region 'Fields

End Class
