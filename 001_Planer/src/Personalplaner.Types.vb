' Declares types used by the Personalplaner form: a value type for one grid cell and four delegate
' types that take no arguments and return nothing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Excel_Office = Microsoft.Office.Interop.Excel

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Bundles a cell's row, column, colour and text so one cell's contents can be passed around as
    ''' a single value.
    ''' </summary>
    Structure GridEntry
        Public row As Integer
        Public column As Integer
        Public col As Color
        Public value As String

        Public Sub New(ByVal row As Integer, ByVal column As Integer, ByVal col As Color, ByVal value As String)
            Me.row = row
            Me.column = column
            Me.col = col
            Me.value = value
        End Sub
    End Structure

    Public Delegate Sub RefreshScreenDelegate()
    Public Delegate Sub ReloadDelegate()
    Public Delegate Sub WriteCheckDelegate()
    Public Delegate Sub WriteTextDelegate()
End Class
