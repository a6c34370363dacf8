''' <summary>
''' Exposes the Text of the lblText and btAction controls as string properties that read and write
''' each control directly, keeping no separate copy.
''' </summary>
Public Class Info

    Property Label_Text As String
        Get
            Return lblText.Text
        End Get
        Set(value As String)
            lblText.Text = value
        End Set
    End Property

    Property Button_Text As String
        Get
            Return btAction.Text
        End Get
        Set(value As String)
            btAction.Text = value
        End Set
    End Property


End Class
