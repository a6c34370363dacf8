Imports System.Data.SqlClient

''' <summary>
''' Lookups of the field definitions in tblSQLBuColumn (BuColumnID, ColumnName, ColumnType,
''' BuTableID) and their tables in tblSQLBuTable (BuTableID, Tablename). A missing column gives ""
''' or 0. The connection is opened when it is closed and closed again only in that case.
''' </summary>
Public Class GetBUValues

    Public Shared Function GetBUColumnName_SQL(ByVal ColumnID As Long, ByVal Conn_SQL As SqlConnection) As String
        Return Functions.Nz(GetBUValue("SELECT tblSQLBuColumn.ColumnName FROM tblSQLBuColumn WHERE tblSQLBuColumn.BuColumnID=@BuColumnID", ColumnID, Conn_SQL), "")
    End Function

    Public Shared Function GetBUColumnType_SQL(ByVal ColumnID As Long, ByVal Conn_SQL As SqlConnection) As Byte
        Return CByte(Functions.Nz(GetBUValue("SELECT tblSQLBuColumn.ColumnType FROM tblSQLBuColumn WHERE tblSQLBuColumn.BuColumnID=@BuColumnID", ColumnID, Conn_SQL), 0))
    End Function

    Public Shared Function GetBUTablename_SQL(ByVal ColumnID As Long, ByVal Conn_SQL As SqlConnection) As String
        Return Functions.Nz(GetBUValue("SELECT tblSQLBuTable.Tablename
        FROM tblSQLBuColumn INNER JOIN tblSQLBuTable ON tblSQLBuColumn.BuTableID = tblSQLBuTable.BuTableID
        WHERE tblSQLBuColumn.BuColumnID=@BuColumnID", ColumnID, Conn_SQL), "")
    End Function

    Private Shared Function GetBUValue(ByVal strSQL As String, ByVal ColumnID As Long, ByVal Conn_SQL As SqlConnection) As Object
        Dim weOpened As Boolean = False
        Try
            If Conn_SQL.State = ConnectionState.Closed Then
                Conn_SQL.Open()
                weOpened = True
            End If
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.AddWithValue("@BuColumnID", ColumnID)
                Return cmd.ExecuteScalar()
            End Using
        Finally
            If weOpened Then Conn_SQL.Close()
        End Try
    End Function

End Class
