''' <summary>
''' Holds no code of its own and adds no members or handlers to the application class.
''' </summary>
Class Application

End Class
