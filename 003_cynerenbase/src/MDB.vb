Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Shared helpers for one Jet OLE DB Access file. They build connections, copy SQL Server data into
''' local tables, write rows from dictionaries, run statements and read single scalar values.
''' </summary>
Public Class MDB
    ''' <summary>
    ''' The connection string is built from the file path and the database password. The connection
    ''' is opened only when OpenMDBConnection is True, and the caller owns and disposes it.
    ''' </summary>
    Public Shared Function MakeNewMDBConnection(strDatabase As String, strPassword As String,
                                                Optional OpenMDBConnection As Boolean = False) As OleDbConnection

        Dim MDBConn As OleDb.OleDbConnection = Nothing

        MDBConn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" &
                                            strDatabase & ";Jet OLEDB:Database Password=" & strPassword & ";")
        If OpenMDBConnection Then MDBConn.Open()
        Return MDBConn

    End Function
    ''' <summary>
    ''' Drops the Access table, then recreates it with SELECT ... INTO. The source table is named
    ''' through an ODBC qualifier in the FROM clause, so Jet pulls the rows from SQL Server itself.
    ''' The where text is appended verbatim, so it must start with WHERE or be empty.
    ''' </summary>
    Public Shared Sub SyncSQLToMDBTable_OLD(Tablename_MDB As String, Tablename_SQL As String, where As String,
                                        cols As String, conn As OleDbConnection, tx As OleDbTransaction,
                                        strServer As String, strDatabase As String, strSQLUser As String, strSQLPassword As String)
        Dim Sql As String

        ' A failing drop, such as on a first run when the table does not exist yet, is ignored so
        ' the copy still runs.
        Try
            Using cmdDrop As New OleDbCommand($"DROP TABLE [{Tablename_MDB}]", conn, tx)
                cmdDrop.ExecuteNonQuery()
            End Using
        Catch
        End Try

        If String.IsNullOrWhiteSpace(cols) Then
            cols = "*"
        Else
            ' Each comma-separated name is trimmed and bracketed, e.g. "Id, Name" becomes "[Id],
            ' [Name]".
            cols = String.Join(", ", cols.Split(","c).Select(Function(c) "[" & c.Trim() & "]"))
        End If

        Sql = "SELECT " & cols &
            " INTO [" & Tablename_MDB & "] FROM [odbc;driver={SQL Server};" &
            "server=" & strServer & ";database=" & strDatabase &
            ";uid=" & strSQLUser & ";pwd=" & strSQLPassword &
            "].[" & Tablename_SQL & "] " & where

        Using cmd As New OleDbCommand(Sql, conn, tx)
            ' Zero removes the command timeout, so a large copy waits as long as it needs.
            cmd.CommandTimeout = 0
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Does the same drop-and-refill. Without UseSELECT it copies one table and allows "expr AS
    ''' alias" column entries. With UseSELECT, Tablename_SQL is a whole SELECT statement that gets
    ''' rewritten into SELECT ... INTO.
    ''' </summary>
    Public Shared Sub SyncSQLToMDBTable(
    Tablename_MDB As String,
    Tablename_SQL As String,
    where As String,
    cols As String,
    conn As OleDbConnection,
    tx As OleDbTransaction,
    strServer As String,
    strDatabase As String,
    strSQLUser As String,
    strSQLPassword As String,
    Optional UseSELECT As Boolean = False)

        Dim sqlServerConn As String
        Dim sql As String

        Try
            Using cmdDrop As New OleDbCommand($"DROP TABLE [{Tablename_MDB}]", conn, tx)
                cmdDrop.ExecuteNonQuery()
            End Using
        Catch
        End Try

        ' Bracketed ODBC connect string that Jet takes as a database qualifier, placed in front of
        ' .[table] or a table name in the query.
        sqlServerConn = "[odbc;driver={SQL Server};" &
                    "server=" & strServer &
                    ";database=" & strDatabase &
                    ";uid=" & strSQLUser &
                    ";pwd=" & strSQLPassword & "]"

        If Not UseSELECT Then
            If String.IsNullOrWhiteSpace(cols) Then
                cols = "*"
            Else
                cols = String.Join(", ",
                    cols.Split(","c).Select(Function(c)
                                                ' Empty entries, e.g. from a trailing comma, come
                                                ' back as empty strings and leave an empty slot in
                                                ' the joined list.
                                                Dim raw = c.Trim()
                                                If raw = "" Then Return raw
                                                ' An entry such as "Name AS N" is split on AS in any
                                                ' case with surrounding whitespace. Only the
                                                ' expression is bracketed, giving "[Name] AS N", and
                                                ' the alias passes through unchanged.
                                                If raw.IndexOf(" AS ", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                                    Dim parts = System.Text.RegularExpressions.Regex.Split(raw, "(?i)\s+AS\s+")
                                                    Dim expr = parts(0).Trim()
                                                    Dim [alias] = parts(1).Trim()

                                                    ' Stripping existing brackets first makes "[Name]"
                                                    ' and "Name" both end up as "[Name]" instead of
                                                    ' "[[Name]]".
                                                    expr = expr.Trim("["c, "]"c)
                                                    expr = "[" & expr & "]"

                                                    Return expr & " AS " & [alias]
                                                Else
                                                    raw = raw.Trim("["c, "]"c)
                                                    Return "[" & raw & "]"
                                                End If
                                            End Function))
            End If

            sql = "SELECT " & cols &
              " INTO [" & Tablename_MDB & "] FROM " & sqlServerConn &
              ".[" & Tablename_SQL & "] " & where
        Else
            ' A trailing semicolon is removed because the statement is rewritten and sent as a
            ' single command.
            Dim srcSql As String = Tablename_SQL.Trim()
            If srcSql.EndsWith(";") Then
                srcSql = srcSql.Substring(0, srcSql.Length - 1)
            End If

            ' Each case-sensitive "FROM " and "JOIN " gets the ODBC qualifier, so every source
            ' table named after them is read from SQL Server. Lower-case keywords are not matched.
            srcSql = srcSql.Replace("FROM ", "FROM " & sqlServerConn & ".")
            srcSql = srcSql.Replace("JOIN ", "JOIN " & sqlServerConn & ".")

            ' INTO [Tablename_MDB] is placed before "FROM ". For example, "SELECT a FROM t"
            ' becomes "SELECT a INTO [X] FROM [odbc;...].t".
            sql = srcSql.Replace("SELECT ", "SELECT ").Replace("FROM ", "INTO [" & Tablename_MDB & "] FROM ")
        End If

        Using cmd As New OleDbCommand(sql, conn, tx)
            cmd.CommandTimeout = 0
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Keys become bracketed column names and values are pasted in unquoted. Each value must
    ''' therefore already be a SQL literal, such as "'Text'" or "12". Keys and values are read by
    ''' the same index, keeping every column paired with its value. The connection must already be
    ''' open.
    ''' </summary>
    Public Shared Sub InsertInto(Tablename As String, Dic As Dictionary(Of String, String), MDBConn As OleDbConnection)
        Try
            Dim sqlCommand As String
            Dim i As Integer
            Dim Fields As String = ""
            Dim Values As String = ""

            For i = 0 To Dic.Count - 1
                Fields &= " [" & Dic.Keys(i) & "],"
            Next i
            ' Drops the trailing comma. The dictionary needs at least one entry, since Left with a
            ' length of -1 throws.
            Fields = Left(Fields, Len(Fields) - 1)

            For i = 0 To Dic.Count - 1
                Values &= " " & Dic.Values(i) & ","
            Next i
            Values = Left(Values, Len(Values) - 1)

            sqlCommand = "INSERT INTO " & Tablename & "(" & Fields & ")
            VALUES (" & Values & ")"

            Using cmd As New OleDbCommand(sqlCommand, MDBConn)

                cmd.ExecuteNonQuery()

            End Using

        Catch ex As Exception
            ' The error is shown to the user, then rethrown so the caller still sees the failure.
            MsgBox(ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Values must be ready-made SQL literals, as in InsertInto. A non-empty WHERE_strID is matched
    ''' as quoted text, otherwise WHERE_lngID is used. With an empty WHERE_TableField no WHERE
    ''' clause is added, so every row is updated.
    ''' </summary>
    Public Shared Sub UpdateTable(Tablename As String, WHERE_TableField As String, WHERE_lngID As Long,
                                  WHERE_strID As String, Dic As Dictionary(Of String, String), MDBConn As OleDbConnection)
        Try
            Dim sqlCommand As String
            Dim i As Integer
            Dim Fields As String = ""
            Dim Values As String = ""

            For i = 0 To Dic.Count - 1
                Fields &= " [" & Dic.Keys(i) & "] = " & Dic.Values(i) & ","
            Next i
            Fields = Left(Fields, Len(Fields) - 1)

            sqlCommand = "UPDATE [" & Tablename & "] SET " & Fields
            If Len(WHERE_TableField) > 0 Then
                If Len(WHERE_strID) > 0 Then
                    ' Quotes are doubled, e.g. O'Neil becomes 'O''Neil'.
                    sqlCommand &= " WHERE [" & Tablename & "].[" & WHERE_TableField & "] = '" & Replace(WHERE_strID, "'", "''") & "'"
                Else
                    sqlCommand &= " WHERE [" & Tablename & "].[" & WHERE_TableField & "] = " & WHERE_lngID
                End If
            End If

            Using cmd As New OleDbCommand(sqlCommand, MDBConn)

                cmd.ExecuteNonQuery()

            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the column's largest value, or 0 when no value is found, since Max over an empty
    ''' table yields NULL. The connection must be open.
    ''' </summary>
    Public Shared Function GetMaxID(tbl As String, Col As String, MDBConn As OleDbConnection) As Long
        Dim sqlCommand As String

        sqlCommand = "SELECT Max(" & tbl & "." & Col & ") AS [Max] FROM " & tbl
        Using cmd As New OleDbCommand(sqlCommand, MDBConn)
            Using Rs = cmd.ExecuteReader
                If Rs.Read() AndAlso Not IsDBNull(Rs("Max")) Then
                    Return CLng(Rs("Max"))
                End If
            End Using
        End Using
        Return 0
    End Function
    Public Shared Sub CompactAccessDatabase(BasePath As String, MDBName As String)
        Dim SourceDB As String = Path.Combine(BasePath, MDBName)
        Dim NewDB As String = Path.Combine(BasePath, MDBName & "_New.mdb")

        ' A leftover target from an earlier run is deleted because CompactDatabase will not write
        ' over an existing file.
        If File.Exists(NewDB) Then
            File.Delete(NewDB)
        End If

        ' JRO compacts into a separate file created in Jet 4 format (Engine Type 5); that file
        ' then replaces the source.
        Dim aJRO As Object = CreateObject("JRO.JetEngine")
        Try
            aJRO.CompactDatabase($"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={SourceDB}",
                                 $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={NewDB};Jet OLEDB:Engine Type=5")

        Finally
            ' ReleaseComObject frees the COM reference at once instead of waiting for garbage
            ' collection.
            If aJRO IsNot Nothing Then
                Marshal.ReleaseComObject(aJRO)
                aJRO = Nothing
            End If
        End Try

        ' Reached only after a successful compact. An exception from CompactDatabase skips these
        ' lines, so the original file stays in place.
        File.Delete(SourceDB)
        File.Move(NewDB, SourceDB)
    End Sub
    ''' <summary>
    ''' Replaces the database with a copy of a blank template. The passed connection is closed and
    ''' disposed, so the caller must build a new one afterwards.
    ''' </summary>
    Public Shared Sub ResetDatabaseFromBlanko(conn As OleDbConnection, actPath As String, blankoPath As String)
        Try
            If conn IsNot Nothing Then
                If conn.State <> ConnectionState.Closed Then
                    conn.Close()
                End If
                conn.Dispose()
            End If
        Catch
        End Try
        Dim ldbPath As String = Path.ChangeExtension(actPath, ".ldb")
        Dim laccdbPath As String = Path.ChangeExtension(actPath, ".laccdb")
        ' Lock files are deleted where possible; one still held by another process is simply left.
        For Each pth In {ldbPath, laccdbPath}
            Try
                If File.Exists(pth) Then File.Delete(pth)
            Catch ex As Exception
            End Try
        Next

        If Not File.Exists(blankoPath) Then
            Throw New FileNotFoundException("Blanko-DB nicht gefunden: " & blankoPath)
        End If

        If File.Exists(actPath) Then
            ' The old file is kept as e.g. data.mdb.yyyyMMdd_HHmmss.bak. Two resets within the
            ' same second produce the same name, and then File.Move throws.
            Dim backupFile As String = actPath & "." & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".bak"
            File.Move(actPath, backupFile)
        End If

        File.Copy(blankoPath, actPath, True)
    End Sub
    ''' <summary>
    ''' Opens the connection only if it was closed, and closes it again in Finally, so the caller's
    ''' connection state is preserved.
    ''' </summary>
    Public Shared Sub ExecuteMDBString(strSQL As String, MDBConn As OleDbConnection)
        Dim wasAlreadyOpen As Boolean = True
        Try
            ' Only the text "Closed" triggers an open; any other state is used as is.
            If MDBConn.State.ToString = "Closed" Then
                MDBConn.Open()
                wasAlreadyOpen = False
            End If

            Using MDBCmd As New OleDbCommand(strSQL, MDBConn)
                MDBCmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
            Throw
        Finally
            If Not wasAlreadyOpen Then MDBConn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns column 0 of the first row as text. No rows, a NULL value (which fails the string
    ''' conversion) or any other error all yield "", with no message shown.
    ''' </summary>
    Public Shared Function GetSingleStringFromSQL(strSQL As String, MDBConn As OleDbConnection) As String
        Dim strRet As String = ""
        Dim wasAlreadyOpen As Boolean = True
        Dim MDBCmd As New OleDbCommand(strSQL, MDBConn)
        Dim Rs As OleDbDataReader
        Try
            If MDBConn.State.ToString = "Closed" Then
                MDBConn.Open()
                wasAlreadyOpen = False
            End If

            Rs = MDBCmd.ExecuteReader
            If Rs.HasRows Then
                Rs.Read()
                strRet = Rs.Item(0)
            Else
                strRet = ""
            End If
        Catch ex As Exception
            strRet = ""
        Finally
            ' Assigning the function name inside Finally returns whatever Try or Catch last put
            ' into strRet.
            GetSingleStringFromSQL = strRet
            If Rs IsNot Nothing Then Rs.Close()
            MDBCmd.Dispose()
            If Not wasAlreadyOpen Then MDBConn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns column 0 of the first row, or 0 for no rows, a NULL value, any error, or a
    ''' connection that cannot be opened. A real zero looks the same as these cases.
    ''' </summary>
    Public Shared Function GetSingleIntFromSQL(strSQL As String, MDBConn As OleDbConnection) As Integer
        Dim ret As Integer = 0
        Dim wasClosed As Boolean

        ' Any state other than Open triggers Open. wasClosed then records that this call opened
        ' the connection and must close it.
        If MDBConn.State.ToString <> "Open" Then
            Try
                MDBConn.Open()
                wasClosed = True
            Catch
                Return 0
            End Try
        End If

        Dim cmd As New OleDbCommand(strSQL, MDBConn)
        Dim rs As OleDbDataReader

        Try
            rs = cmd.ExecuteReader
            If rs.HasRows Then
                rs.Read()
                ' The implicit conversion throws for values outside the Integer range, and the
                ' Catch turns that into 0.
                ret = rs(0)
            Else
                ret = 0
            End If

        Catch ex As Exception
            ret = 0
        Finally
            GetSingleIntFromSQL = ret
            If rs IsNot Nothing Then rs.Close()
            cmd.Dispose()
            If wasClosed Then
                MDBConn.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetSingleIntFromSQL, returning Long with 0 as the not-found value.
    ''' </summary>
    Public Shared Function GetSingleLongFromSQL(strSQL As String, MDBConn As OleDbConnection) As Long
        Dim ret As Long = 0
        Dim wasClosed As Boolean

        If MDBConn.State.ToString <> "Open" Then
            Try
                MDBConn.Open()
                wasClosed = True
            Catch
                Return 0
            End Try
        End If

        Dim cmd As New OleDbCommand(strSQL, MDBConn)
        Dim rs As OleDbDataReader

        Try
            rs = cmd.ExecuteReader
            If rs.HasRows Then
                rs.Read()
                ret = rs(0)
            Else
                ret = 0
            End If

        Catch ex As Exception
            ret = 0
        Finally
            GetSingleLongFromSQL = ret
            If rs IsNot Nothing Then rs.Close()
            cmd.Dispose()
            If wasClosed Then
                MDBConn.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same pattern with Date.MinValue as the not-found value. Callers must compare against
    ''' Date.MinValue, since a NULL or non-date value also ends up as Date.MinValue.
    ''' </summary>
    Public Shared Function GetSingleDateFromSQL(strSQL As String, MDBConn As OleDbConnection) As Date
        Dim ret As Date = Date.MinValue
        Dim wasClosed As Boolean

        If MDBConn.State.ToString <> "Open" Then
            Try
                MDBConn.Open()
                wasClosed = True
            Catch
                Return Date.MinValue
            End Try
        End If

        Dim cmd As New OleDbCommand(strSQL, MDBConn)
        Dim rs As OleDbDataReader

        Try
            rs = cmd.ExecuteReader
            If rs.HasRows Then
                rs.Read()
                ret = rs(0)
            Else
                ret = Date.MinValue
            End If

        Catch ex As Exception
            ret = Date.MinValue
        Finally
            GetSingleDateFromSQL = ret
            If rs IsNot Nothing Then rs.Close()
            cmd.Dispose()
            If wasClosed Then
                MDBConn.Close()
            End If
        End Try
    End Function
End Class
