''' <summary>
''' One line of the Anträge list: name, month and count of an open request, inside the inner
''' Panel (Click_Antrag reaches the entry through sender.Parent.Parent).
''' </summary>
Public Class CustomListEntry2
    Inherits UserControl

    Friend WithEvents Panel As Panel
    Friend WithEvents lblName As Label
    Friend WithEvents lblDate As Label
    Friend WithEvents lblCount As Label

    Public Sub New()
        Panel = New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.Transparent}
        lblCount = New Label With {.AutoSize = False, .Dock = DockStyle.Right, .Width = 40, .TextAlign = ContentAlignment.MiddleRight, .Cursor = Cursors.Hand}
        lblDate = New Label With {.AutoSize = False, .Dock = DockStyle.Right, .Width = 70, .TextAlign = ContentAlignment.MiddleCenter, .Cursor = Cursors.Hand}
        lblName = New Label With {.AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Cursor = Cursors.Hand}
        Panel.Controls.Add(lblName)
        Panel.Controls.Add(lblDate)
        Panel.Controls.Add(lblCount)
        Controls.Add(Panel)
        Size = New Size(230, 40)
    End Sub
End Class
