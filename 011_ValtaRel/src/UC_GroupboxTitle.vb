''' <summary>
''' Frame around a group of fields (MainPage_Lohnzuschläge): UC_Content is the body it shows.
''' </summary>
Public Class UC_GroupboxTitle
    Inherits UserControl

    Public Property UC_Content As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property
End Class
