' Builds rows for an in-memory table, alongside procedure and table-type names. Callers create a
' row, fill it with SetRowValue, then pass DataRow to AddRow.
Imports System.Windows

Public Class clsSQL_Proc
    Public ProcName, TableTypeName, ProcParameterName As String
    Public DT As New DataTable("temp")
    Public DataRow As DataRow
    ''' <summary>
    ''' The column is returned but not added to DT, so the caller must add it to DT.Columns before
    ''' any row uses it.
    ''' </summary>
    Public Function CreateColumn(ByVal Columnname As String, ByVal DataType As Type) As DataColumn
        Dim tmpDataColumn As DataColumn
        tmpDataColumn = New DataColumn(Columnname)
        tmpDataColumn.DataType = DataType
        Return tmpDataColumn
    End Function
    Public Sub CreateRow()
        DataRow = DT.NewRow
    End Sub
    Public Sub AddRow(Row As DataRow)
        DT.Rows.Add(Row)
    End Sub

    Public Sub SetRowValue(ByVal Columnname As String, ByVal Value As String)
        ' Nothing and empty strings are stored as DBNull, because Len of Nothing is 0.
        If Len(Value) = 0 Then
            DataRow(Columnname) = DBNull.Value
        Else
            DataRow(Columnname) = Value
        End If
    End Sub
End Class
