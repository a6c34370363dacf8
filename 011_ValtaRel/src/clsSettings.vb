''' <summary>
''' Keeps twelve public lists of per-column values side by side; nothing in the class ties them
''' together, so any matching by index is left to the code that fills and reads them.
''' </summary>
Public Class clsSettings
    Public ColumnName As New List(Of String)
    Public OrderPosition As New List(Of Long)
    Public DefaultWidth As New List(Of Long)
    Public ColumnCaption As New List(Of String)
    Public ColumnType As New List(Of String)
    Public Show As New List(Of Boolean)
    Public PrimaryKey As New List(Of Boolean)
    Public Visible As New List(Of Boolean)
    Public Foreground As New List(Of String)
    Public Check As New List(Of Boolean)
    Public FontWeight As New List(Of String)
    Public Formel As New List(Of String)



End Class
