''' <summary>
''' Declares the class without any members, so it adds no behavior of its own.
''' </summary>
Public Class UC_BorderMessages


End Class
