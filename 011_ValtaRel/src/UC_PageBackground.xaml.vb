''' <summary>
''' Code-behind for UC_PageBackground that adds no fields, properties or methods.
''' </summary>
Public Class UC_PageBackground

End Class
