Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PrireDor.frmCrypt
        End Sub
    End Class
End Namespace
