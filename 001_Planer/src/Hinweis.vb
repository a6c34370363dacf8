Public Class Hinweis

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Verschieben des Fensters über die gesamte Fläche ermöglichen
        If m.Msg = 132 Then
            ' 132 is WM_NCHITTEST; answering 2 (HTCAPTION) lets Windows drag the borderless form
            ' like a title bar.
            m.Result = CType(2, IntPtr)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub CustomButton1_Click(sender As Object, e As EventArgs) Handles CustomButton1.Click
        Me.Close()
    End Sub
End Class
