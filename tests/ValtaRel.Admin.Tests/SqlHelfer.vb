' Runs a statement as the pages send it and returns its first result (or the rows affected); an invalid object or
' column name throws. Values go in as @p0, @p1, … .
Imports System.Data.SqlClient

Friend Module SqlHelfer
    Friend Function Lies(conn As SqlConnection, strSQL As String, ParamArray Werte As Object()) As DataTable
        Using cmd As New SqlCommand(strSQL, conn)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            Dim dt As New DataTable
            Using rd = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
            Return dt
        End Using
    End Function

    Friend Function Zeilen(conn As SqlConnection, strSQL As String, ParamArray Werte As Object()) As Integer
        Return Lies(conn, strSQL, Werte).Rows.Count
    End Function
End Module
