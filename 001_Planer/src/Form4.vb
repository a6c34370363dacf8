''' <summary>
''' Declares Form4 without adding any members, fields or event handlers.
''' </summary>
Public Class Form4

End Class
