Namespace My

    Partial Friend Class MyApplication

        ' Startformular: die Standardinstanz Personalplaner, die auch die Module verwenden.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Planer.Personalplaner
        End Sub

    End Class

End Namespace
