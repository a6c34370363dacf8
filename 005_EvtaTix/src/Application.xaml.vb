''' <summary>
''' Holds no code of its own; the application class gets no members or event handlers here.
''' </summary>
Class Application

End Class
