''' <summary>
''' Button bar over a page's "more" tab area (MainPage_Lohnzuschläge): the buttons given in
''' UC_ToggleButtons stand in one row.
''' </summary>
Public Class UC_MoreInfos
    Inherits UserControl

    Private ReadOnly SP_ToggleButtons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}

    Public Sub New()
        Content = SP_ToggleButtons
    End Sub

    Public ReadOnly Property UC_ToggleButtons As UIElementCollection
        Get
            Return SP_ToggleButtons.Children
        End Get
    End Property
End Class
