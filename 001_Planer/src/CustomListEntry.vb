''' <summary>
''' One line of the Fehlzeiten list: switch, name and a type button, inside the inner Panel (the
''' handlers reach the entry through sender.Parent.Parent).
''' </summary>
Public Class CustomListEntry
    Inherits UserControl

    Friend WithEvents Panel As Panel
    Friend WithEvents Switch As JCS.ToggleSwitch
    Friend WithEvents Label As Label
    Friend WithEvents Button As Dotnetrix.Samples.VB.CustomButton

    Public Sub New()
        Panel = New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.Transparent}
        ' The switch, label and button are placed by fixed coordinates across the 230 px width:
        ' switch 3–53, label 59–179 and button 185–225.
        Switch = New JCS.ToggleSwitch With {.Size = New Size(50, 19), .Location = New Point(3, 8)}
        Label = New Label With {.AutoSize = False, .Location = New Point(59, 0), .Size = New Size(120, 36), .TextAlign = ContentAlignment.MiddleLeft, .BackColor = Color.Transparent}
        ' Only the button is anchored to the right, so it follows the right edge when the entry is
        ' resized while the label keeps its 120 px.
        Button = New Dotnetrix.Samples.VB.CustomButton With {.Size = New Size(40, 28), .Location = New Point(185, 4), .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .RoundCorners = Dotnetrix.Samples.VB.Corners.All}
        Panel.Controls.Add(Switch)
        Panel.Controls.Add(Label)
        Panel.Controls.Add(Button)
        Controls.Add(Panel)
        Size = New Size(230, 36)
    End Sub

    ''' <summary>
    ''' These properties pass values straight to the child controls. Nothing is remeasured, so the
    ''' label does not grow for a long name.
    ''' </summary>
    Property Label_Text As String
        Get
            Return Label.Text
        End Get
        Set(value As String)
            Label.Text = value
        End Set
    End Property

    Property Label_font As Font
        Get
            Return Label.Font
        End Get
        Set(value As Font)
            Label.Font = value
        End Set
    End Property

    Property Button_Text As String
        Get
            Return Button.Text
        End Get
        Set(value As String)
            Button.Text = value
        End Set
    End Property

    Property Button_BackColor As Color
        Get
            Return Button.BackColor
        End Get
        Set(value As Color)
            Button.BackColor = value
        End Set
    End Property
End Class
