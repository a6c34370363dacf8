Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SafeUpload.SafeUpload
        End Sub
    End Class
End Namespace
