''' <summary>
''' Declares three event handlers with empty bodies, so the panel's Paint event and the grid's
''' CellContentClick event trigger no added logic here.
''' </summary>
Public Class Form3
    Private Sub AlphaGradientPanel1_Paint(sender As Object, e As PaintEventArgs) Handles AlphaGradientPanel1.Paint

    End Sub

    Private Sub lblSplit_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub DataGridViewSPW_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewSPW.CellContentClick

    End Sub
End Class
