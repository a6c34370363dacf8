''' <summary>
''' Heading label of the panels: a symbol (lblArrow) in front of a text (lblText). The control
''' takes the width of both, within its MinimumSize and MaximumSize.
''' </summary>
Public Class Caption
    Inherits UserControl

    Friend WithEvents lblArrow As Label
    Friend WithEvents lblText As Label

    Public Sub New()
        ' The symbol label keeps a fixed width of 24 px, which FitWidth adds to the measured text
        ' width.
        lblArrow = New Label With {.Dock = DockStyle.Left, .AutoSize = False, .Width = 24, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.Transparent, .Text = "»"}
        lblText = New Label With {.Dock = DockStyle.Fill, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .BackColor = Color.Transparent}
        ' lblText is added before lblArrow, so the arrow sits further back in the z-order and
        ' docks first, and the Fill label then takes only the space to its right.
        Controls.Add(lblText)
        Controls.Add(lblArrow)
        BackColor = Color.Transparent
        ' This size holds until a text or font assignment calls FitWidth. Setting the symbol never
        ' resizes the control.
        Size = New Size(90, 30)
    End Sub

    ''' <summary>
    ''' The text and font setters both refit the width, because either one changes the measured text
    ''' size.
    ''' </summary>
    Property Text_text As String
        Get
            Return lblText.Text
        End Get
        Set(value As String)
            lblText.Text = value
            FitWidth()
        End Set
    End Property

    Property Text_font As Font
        Get
            Return lblText.Font
        End Get
        Set(value As Font)
            lblText.Font = value
            FitWidth()
        End Set
    End Property

    Property Text_BackColor As Color
        Get
            Return lblText.BackColor
        End Get
        Set(value As Color)
            lblText.BackColor = value
        End Set
    End Property

    Property Text_ForeColor As Color
        Get
            Return lblText.ForeColor
        End Get
        Set(value As Color)
            lblText.ForeColor = value
        End Set
    End Property

    Property Symbol_text As String
        Get
            Return lblArrow.Text
        End Get
        Set(value As String)
            lblArrow.Text = value
        End Set
    End Property

    Property Symbol_font As Font
        Get
            Return lblArrow.Font
        End Get
        Set(value As Font)
            lblArrow.Font = value
        End Set
    End Property

    Property Symbol_BackColor As Color
        Get
            Return lblArrow.BackColor
        End Get
        Set(value As Color)
            lblArrow.BackColor = value
        End Set
    End Property

    Property Symbol_ForeColor As Color
        Get
            Return lblArrow.ForeColor
        End Get
        Set(value As Color)
            lblArrow.ForeColor = value
        End Set
    End Property

    Private Sub FitWidth()
        ' The 8 px is extra room beyond the measured text. For example, a text measuring 60 px
        ' gives 24 + 60 + 8 = 92 px. The height is left unchanged.
        Width = lblArrow.Width + TextRenderer.MeasureText(lblText.Text, lblText.Font).Width + 8
    End Sub
End Class
