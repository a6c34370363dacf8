''' <summary>
''' Screen-wide panel laid over the form while a dialog panel is open; a click on it closes the
''' dialog (PanelMonthScreen_Click). It paints only a light shade over the parent's background.
''' </summary>
Public Class TransparentPanel
    Inherits Panel

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.FromArgb(60, 64, 64, 64)
    End Sub
End Class
