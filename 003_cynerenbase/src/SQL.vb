''' <summary>
''' Wraps SqlClient access to SQL Server in shared helpers that build and open connections
''' (optionally holding a session app lock), run statements and stored procedures, read single
''' values, readers or tables, and assemble INSERT and UPDATE text from column-to-value
''' dictionaries. Most executing helpers open a closed connection themselves and either close it in
''' Finally only when they opened it, or hand closing to the returned reader, so a caller's open
''' connection stays open. GetMaxID, RowsExists, isTableExists, GetNextMaxIDFromTable,
''' ResetFlexiColumnUserSettings and InsertIntoWithResult use the connection as given, so it must
''' already be open. Failures are handled per method: some rethrow, some show a message box and
''' return a sentinel such as 0, "0", "" or Nothing, and some return defaults silently. When no
''' password is passed, CheckSQLServer and CheckDatabase get one from CheckSQLPassword, which reads
''' an ini file and runs it through the private character-shift decoder.
''' </summary>
Public Class SQL
    ''' <summary>Create new SQL-Connection-Object</summary>
    ''' <param name="strServer">Name of the SQL-Server</param>
    ''' <param name="strDatabase">SQL-Database to connect to</param>
    ''' <param name="strUser">Username</param>
    ''' <param name="strPassword">Password</param>
    ''' <param name="lngTimeout">Connect Timeout in Seconds</param>
    Public Shared Function MakeNewSQLConnection(strServer As String,
                                         strDatabase As String,
                                         strUser As String,
                                         strPassword As String,
                                         Optional lngTimeout As Long = 5,
                                         Optional OpenSQLConnection As Boolean = False,
                                         Optional ShowErrorMessage As Boolean = True,
                                         Optional AppLockName As String = Nothing,
                                         Optional AppLockTimeout As Integer = -1) As SqlClient.SqlConnection
        ' Stays Nothing unless every step below succeeds, so callers must test the result for
        ' Nothing instead of expecting an exception.
        Dim objReturn As SqlClient.SqlConnection = Nothing

        Try

            ' MultipleActiveResultSets lets several readers stay open on this one connection at
            ' once. The German session language affects how SQL Server parses date strings and
            ' words its messages.
            Dim scsb As New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = strServer,
            .InitialCatalog = strDatabase,
            .UserID = strUser,
            .Password = strPassword,
            .ConnectTimeout = lngTimeout,
            .MultipleActiveResultSets = True,
            .CurrentLanguage = "German"
        }

            objReturn = New SqlClient.SqlConnection(scsb.ConnectionString)

            ' A requested app lock forces the connection open even when OpenSQLConnection is
            ' False, because sp_getapplock has to run on a live session.
            If OpenSQLConnection OrElse (Not String.IsNullOrWhiteSpace(AppLockName)) Then
                objReturn.Open()
            End If

            If Not String.IsNullOrWhiteSpace(AppLockName) Then

                ' With LockOwner 'Session' the lock is held until the session ends or it is
                ' released, so the caller must keep this connection open for as long as the lock
                ' is needed. A timeout of -1 waits without limit.
                Using cmd As New SqlClient.SqlCommand("
                DECLARE @Result int;

                EXEC @Result = sp_getapplock
                    @Resource = @Resource,
                    @LockMode = 'Exclusive',
                    @LockOwner = 'Session',
                    @LockTimeout = @Timeout;
                    SELECT @Result;", objReturn)

                    cmd.Parameters.AddWithValue("@Resource", AppLockName)
                    cmd.Parameters.AddWithValue("@Timeout", AppLockTimeout)
                    Dim lockResult = CInt(cmd.ExecuteScalar())
                    ' sp_getapplock returns 0 or 1 when the lock is granted and a negative code on
                    ' timeout, deadlock, cancel or error. Throwing here sends a refusal through
                    ' the same Catch that disposes the connection and returns Nothing.
                    If lockResult < 0 Then
                        Throw New Exception("SQL-AppLock konnte nicht gesetzt werden. Rückgabewert: " & lockResult)
                    End If
                End Using
            End If

        Catch ex As Exception
            ' Disposing here keeps a half-set-up or unlocked connection from leaking to the
            ' caller, who receives Nothing instead.
            If Not objReturn Is Nothing Then
                objReturn.Dispose()
                objReturn = Nothing
            End If
            ' With ShowErrorMessage False a failure is silent, and Nothing is the only signal;
            ' CheckDatabase relies on this.
            If ShowErrorMessage = True Then MsgBox(ex.Message & " | Error SQL-1")
        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Runs a statement with no result. With the default Timeout of 0 the command waits without
    ''' limit, unlike the sibling helpers, which keep the provider default when Timeout is 0. TA
    ''' enlists the command in a transaction on the same connection.
    ''' </summary>
    Public Shared Sub ExecuteSQLString(
                            ByVal strSQL As String,
                            ByVal ConnSQL As SqlClient.SqlConnection,
                            Optional ByVal Timeout As Integer = 0,
                            Optional ByVal TA As SqlClient.SqlTransaction = Nothing)
        ' The state is recorded before opening so that Finally closes only a connection this
        ' method opened; a connection that came in open stays open.
        Dim wasClosed As Boolean = (ConnSQL.State = ConnectionState.Closed)
        Try
            If wasClosed Then ConnSQL.Open()

            Using SQLCom As New SqlClient.SqlCommand(strSQL, ConnSQL, TA)
                SQLCom.CommandTimeout = Timeout
                SQLCom.ExecuteNonQuery()
            End Using ' <- Command wird hier garantiert disposed
        Catch ex As Exception
            ' Rethrows with a German prefix and the original as InnerException, so callers catch a
            ' plain Exception and must read InnerException for the SqlException details.
            Throw New Exception($"Fehler bei der SQL-Ausführung: {ex.Message}", ex)
        Finally
            ' Verbindung schliessen wenn sie hier geöffnet wurde
            If wasClosed Then ConnSQL.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Table and column are pasted into the SQL text as given, so names needing brackets must
    ''' arrive bracketed. The connection is not opened here.
    ''' </summary>
    Public Shared Function GetMaxID(ByVal tbl As String, ByVal Col As String, ByVal SQLConn As SqlClient.SqlConnection) As Long
        Dim SQL As String = "SELECT Max(" & tbl & "." & Col & ") AS Max FROM " & tbl & ""

        Using SQLcmd As New SqlClient.SqlCommand(SQL, SQLConn)
            Using dr As SqlClient.SqlDataReader = SQLcmd.ExecuteReader()
                ' MAX over an empty table yields one row holding NULL, which this check turns into
                ' a result of 0.
                If dr.Read AndAlso Not IsDBNull(dr("Max")) Then
                    Return CType(dr("Max"), Long)
                End If
            End Using
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Returns the count from ExecuteNonQuery, which is -1 for statements that report no row count,
    ''' for example under SET NOCOUNT ON.
    ''' </summary>
    Public Shared Function ExecuteSQLString_rowsAffected(
                            ByVal strSQL As String,
                            ByVal ConnSQL As SqlClient.SqlConnection,
                            Optional ByVal Timeout As Integer = 0) As Integer

        Dim booTakeParameterConnectionState As Boolean = True
        Dim lngRowsAffected As Integer
        Try
            ' Compares the state's text; only "Closed" triggers opening, and then the flag makes
            ' Finally close it again.
            If ConnSQL.State.ToString = "Closed" Then
                ConnSQL.Open()
                booTakeParameterConnectionState = False
            End If
            Using SQLcmd As New SqlClient.SqlCommand(strSQL, ConnSQL)
                ' A Timeout of 0 or less leaves the command's default timeout in place.
                If Timeout > 0 Then
                    SQLcmd.CommandTimeout = Timeout
                End If
                lngRowsAffected = SQLcmd.ExecuteNonQuery()

                SQLcmd.Dispose()
            End Using
        Catch ex As Exception
            ' The error propagates unchanged; Finally still closes a connection opened here.
            Throw
        Finally
            If booTakeParameterConnectionState = False Then
                Call ConnSQL.Close()
            End If
            ' Assigned in Finally so the function-name variable holds the count on the normal
            ' path; on an exception the rethrow wins and no value is returned.
            ExecuteSQLString_rowsAffected = lngRowsAffected
        End Try
        Return ExecuteSQLString_rowsAffected
    End Function

    ''' <summary>
    ''' Like ExecuteSQLString_rowsAffected but with values bound as parameters, so the values never
    ''' become part of the SQL text. Keys are the parameter names used in strSQL.
    ''' </summary>
    Public Shared Function ExecuteSQLString_parameterized(
        ByVal strSQL As String,
        ByVal parameters As Dictionary(Of String, Object),
        ByVal ConnSQL As SqlClient.SqlConnection,
        Optional ByVal Timeout As Integer = 0) As Integer

        Dim booTakeParameterConnectionState As Boolean = True
        Dim lngRowsAffected As Integer
        Try
            If ConnSQL.State.ToString = "Closed" Then
                ConnSQL.Open()
                booTakeParameterConnectionState = False
            End If
            Using SQLcmd As New SqlClient.SqlCommand(strSQL, ConnSQL)
                If Timeout > 0 Then
                    SQLcmd.CommandTimeout = Timeout
                End If
                ' AddWithValue infers each SQL type from the .NET value; a Nothing value is sent
                ' without a value, not as NULL.
                For Each kvp As KeyValuePair(Of String, Object) In parameters
                    SQLcmd.Parameters.AddWithValue(kvp.Key, kvp.Value)
                Next

                lngRowsAffected = SQLcmd.ExecuteNonQuery()

                SQLcmd.Dispose()
            End Using
        Catch ex As Exception
            ' Errors are shown, not thrown, so a failed statement returns 0 rows affected, and 0
            ' cannot be told apart from a statement that matched no rows.
            MsgBox(ex.Message & " | Error SQL-4")
        Finally
            If booTakeParameterConnectionState = False Then
                Call ConnSQL.Close()
            End If
            ExecuteSQLString_parameterized = lngRowsAffected
        End Try
        Return ExecuteSQLString_parameterized
    End Function

    ''' <summary>
    ''' Returns "1" when the procedure ran and no output value was read, "0" when it failed, the
    ''' output parameter's text when ReturnValue names one, or "" when reading that output failed.
    ''' </summary>
    Public Shared Function ExecuteStoredProcedure(FunctionName As String,
                                           ConnSQL As SqlClient.SqlConnection,
                                           Optional ByVal DicParameter As Dictionary(Of String, String) = Nothing,
                                           Optional ByVal Timeout As Integer = 0,
                                           Optional ReturnValue As String = "") As String

        Dim booTakeParameterConnectionState As Boolean = True
        ' "1" is the success default and is only replaced by an output value or by a failure
        ' marker.
        Dim objReturn As String = "1"
        Try
            If ConnSQL.State.ToString = "Closed" Then
                ConnSQL.Open()
                booTakeParameterConnectionState = False
            End If

            Using SQLcmd As New SqlClient.SqlCommand(FunctionName, ConnSQL)
                SQLcmd.CommandType = System.Data.CommandType.StoredProcedure
                If Timeout > 0 Then
                    SQLcmd.CommandTimeout = Timeout
                End If
                'Parameter hinzufügen
                If Not IsNothing(DicParameter) Then
                    ' Keys and values are read by position, which follows the dictionary's
                    ' enumeration order, so each name stays paired with its own value. All values
                    ' are strings and are typed by the provider from that.
                    For p = 0 To DicParameter.Count - 1
                        Dim SQLParameter As System.Data.Common.DbParameter
                        SQLParameter = SQLcmd.CreateParameter
                        With SQLParameter
                            .ParameterName = DicParameter.Keys(p)
                            .Value = DicParameter.Values(p)
                        End With
                        SQLcmd.Parameters.Add(SQLParameter)
                    Next
                    ' ReturnValue must match one of the keys; that parameter becomes an output
                    ' parameter with room for 16000 characters, and its dictionary value is
                    ' ignored.
                    If Len(ReturnValue) > 0 Then
                        SQLcmd.Parameters.Item(ReturnValue).Size = 16000
                        SQLcmd.Parameters.Item(ReturnValue).Direction = ParameterDirection.Output
                    End If
                End If
                SQLcmd.ExecuteNonQuery()
                ' If ReturnValue names no parameter, for example because DicParameter was Nothing,
                ' Item throws here and the inner Catch returns "" instead of "0".
                Try
                    If Len(ReturnValue) > 0 Then
                        If Len((SQLcmd.Parameters.Item(ReturnValue).Value)) > 0 Then
                            objReturn = SQLcmd.Parameters.Item(ReturnValue).Value.ToString
                        End If
                    End If
                Catch
                    objReturn = ""
                End Try
                SQLcmd.Dispose()
            End Using
        Catch ex As Exception
            ' The outer failure marker "0" is also what a procedure that legitimately outputs "0"
            ' would return, so the two cannot be told apart.
            objReturn = "0"
            MsgBox(ex.Message & " | Error SQL-5")
        Finally
            If booTakeParameterConnectionState = False Then
                Call ConnSQL.Close()
            End If
        End Try
        Return objReturn
    End Function

    ''' <summary>
    ''' Runs a stored procedure and returns the first column of its first row as text: "" when there
    ''' are no rows and "0" after any error, which is also shown in a message box.
    ''' </summary>
    Public Shared Function ExecuteStoredProcedureWithReader(FunctionName As String, ConnSQL As SqlClient.SqlConnection, Optional DicParameter As Dictionary(Of String, String) = Nothing, Optional Timeout As Integer = 0) As String
        Dim booTakeParameterConnectionState As Boolean = True
        Dim _rVal As String = ""
        Dim _drSQL As SqlClient.SqlDataReader = Nothing
        Try
            If ConnSQL.State.ToString = "Closed" Then
                ConnSQL.Open()
                booTakeParameterConnectionState = False
            End If

            Using SQLcmd As New SqlClient.SqlCommand(FunctionName, ConnSQL)
                SQLcmd.CommandType = System.Data.CommandType.StoredProcedure
                If Timeout > 0 Then
                    SQLcmd.CommandTimeout = Timeout
                End If
                If Not IsNothing(DicParameter) Then
                    For p = 0 To DicParameter.Count - 1
                        Dim SQLParameter As System.Data.Common.DbParameter
                        SQLParameter = SQLcmd.CreateParameter
                        With SQLParameter
                            .ParameterName = DicParameter.Keys(p)
                            .Value = DicParameter.Values(p)
                        End With
                        SQLcmd.Parameters.Add(SQLParameter)
                    Next
                End If

                _drSQL = SQLcmd.ExecuteReader()

                If _drSQL.HasRows Then
                    _drSQL.Read()
                    ' CStr throws on DBNull, so a NULL in the first cell ends in the Catch and
                    ' returns "0".
                    _rVal = CStr(_drSQL.Item(0))
                End If

                _drSQL.Close()

                SQLcmd.Dispose()
            End Using
        Catch ex As Exception
            _rVal = "0"
            MsgBox(ex.Message & " | Error SQL-6")
        Finally
            If booTakeParameterConnectionState = False Then
                Call ConnSQL.Close()
            End If
        End Try

        Return _rVal
    End Function


    ''' <summary>
    ''' The ID is a Long, so it is appended as digits; table and field names go in unquoted. The
    ''' statement runs through ExecuteSQLString, which means no time limit and a wrapped exception
    ''' on failure.
    ''' </summary>
    Public Shared Sub Delete(ByVal Tablename As String, ByVal IDField As String, ByVal ID As Long, ByVal ConnSQL As SqlClient.SqlConnection)
        ' For Tablename "tblX", IDField "XID" and ID 7 this gives "DELETE FROM tblX WHERE XID =7".
        Dim strSQL As String = "DELETE FROM " & Tablename & " WHERE " & IDField & " =" & ID & ""
        ExecuteSQLString(strSQL, ConnSQL)
    End Sub

    ''' <summary>
    ''' Has no Catch: SQL and connection errors reach the caller, while Finally still closes a
    ''' connection opened here.
    ''' </summary>
    Public Shared Function GetSingleStringFromSQL(
    ByVal strSQL As String,
    ByVal connSQL As SqlClient.SqlConnection,
    Optional ByVal timeout As Integer = 0) As String
        Dim weOpened As Boolean = False
        Try
            If connSQL.State = ConnectionState.Closed Then
                connSQL.Open()
                weOpened = True
            End If

            Using cmd As New SqlClient.SqlCommand(strSQL, connSQL)
                If timeout > 0 Then cmd.CommandTimeout = timeout
                Dim result = cmd.ExecuteScalar()
                ' Both no rows (Nothing) and a NULL first cell (DBNull) become "", so the caller
                ' cannot tell them apart.
                If result Is Nothing OrElse result Is DBNull.Value Then Return ""
                Return Convert.ToString(result)
            End Using
        Finally
            If weOpened Then connSQL.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 for every failure: no connection, a query error, no rows, or a first cell that
    ''' will not convert to Integer. A real 0 in the data looks the same.
    ''' </summary>
    Public Shared Function GetSingleIntFromSQL(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal Timeout As Integer = 0) As Integer
        GetSingleIntFromSQL = 0
        Dim SQLCmd As SqlClient.SqlCommand
        Dim drSQL As SqlClient.SqlDataReader
        Dim result As Integer
        Dim weOpened As Boolean

        result = 0

        ' Any state other than Open is treated as needing Open, so a Broken connection is retried
        ' here, and failure to open returns 0.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return 0
            End Try
        End If

        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)

        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            drSQL = SQLCmd.ExecuteReader()

            SQLCmd.Dispose()
            If drSQL.HasRows Then
                drSQL.Read()
                ' CType from Object converts numeric types and numeric strings; a NULL cell throws
                ' and lands in the Catch as 0.
                result = CType(drSQL.Item(0), Integer)
            Else
                result = 0
            End If
            drSQL.Close()
        Catch ex As Exception
            result = 0
        Finally
            GetSingleIntFromSQL = result
            If weOpened Then
                Conn_SQL.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetSingleIntFromSQL, but the first cell is converted to Long, so values past
    ''' the Integer range survive.
    ''' </summary>
    Public Shared Function GetSingleLongFromSQL(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal Timeout As Integer = 0) As Long

        GetSingleLongFromSQL = 0
        Dim SQLCmd As SqlClient.SqlCommand
        Dim drSQL As SqlClient.SqlDataReader
        Dim result As Long
        Dim weOpened As Boolean

        result = 0

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return 0
            End Try
        End If


        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)

        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            drSQL = SQLCmd.ExecuteReader()

            SQLCmd.Dispose()
            If drSQL.HasRows Then
                drSQL.Read()
                result = CType(drSQL.Item(0), Long)
            Else
                result = 0
            End If
            drSQL.Close()
        Catch ex As Exception
            result = 0
        Finally
            GetSingleLongFromSQL = result
            If weOpened Then
                Conn_SQL.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetSingleIntFromSQL, except that every failure or empty result yields Nothing,
    ''' which for Date is the default value 01/01/0001 00:00:00.
    ''' </summary>
    Public Shared Function GetSingleDateFromSQL(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal Timeout As Integer = 0) As Date

        GetSingleDateFromSQL = Nothing
        Dim SQLCmd As SqlClient.SqlCommand
        Dim drSQL As SqlClient.SqlDataReader
        Dim result As Date
        Dim weOpened As Boolean

        result = Nothing

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return Nothing
            End Try
        End If


        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)

        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            drSQL = SQLCmd.ExecuteReader()

            SQLCmd.Dispose()
            If drSQL.HasRows Then
                drSQL.Read()
                ' A NULL cell or a non-date value throws here and is reported as the default Date
                ' through the Catch.
                result = CType(drSQL.Item(0), Date)
            Else
                result = Nothing
            End If
            drSQL.Close()
        Catch ex As Exception
            result = Nothing
        Finally
            GetSingleDateFromSQL = result
            If weOpened Then
                Conn_SQL.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Does not open the connection. ExecuteScalar returns Nothing only when no row comes back, so
    ''' a first cell that is NULL (DBNull) still counts as existing.
    ''' </summary>
    Public Shared Function RowsExists(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection) As Boolean
        RowsExists = False
        Using SQLCmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Dim lObject As Object = SQLCmd.ExecuteScalar
            Return (Not lObject Is Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Returns the rows as a list of DataRow objects, or Nothing when opening fails, the query
    ''' fails or it returns no rows; callers must check for Nothing rather than for an empty list.
    ''' </summary>
    Public Shared Function GetValuesFromSQL(
    ByVal strSQL As String,
    ByVal Conn_SQL As SqlClient.SqlConnection,
    Optional ByVal Timeout As Integer = 0
) As IEnumerable(Of Object)

        Dim weOpened As Boolean
        Dim result As IEnumerable(Of Object)
        Dim SQLCmd As SqlClient.SqlCommand
        Dim drSQL As SqlClient.SqlDataReader
        Dim dt As New DataTable()

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return Nothing
            End Try
        End If

        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)
        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            drSQL = SQLCmd.ExecuteReader()
            SQLCmd.Dispose()

            ' Testing HasRows first is what makes an empty result Nothing instead of an empty
            ' list.
            If drSQL.HasRows Then
                dt.Load(drSQL)
                result = dt.AsEnumerable().ToList()
            Else
                result = Nothing
            End If
            drSQL.Close()

        Catch ex As Exception
            result = Nothing
        Finally
            GetValuesFromSQL = result
            If weOpened Then
                Conn_SQL.Close()
            End If
        End Try

        Return GetValuesFromSQL
    End Function

    ''' <summary>
    ''' DataTable variant of GetValuesFromSQL, with the same Nothing for failure or no rows, so an
    ''' empty table is never returned.
    ''' </summary>
    Public Shared Function GetValuesFromSQLDT(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal Timeout As Integer = 0) As DataTable

        GetValuesFromSQLDT = Nothing
        Dim SQLCmd As SqlClient.SqlCommand
        Dim drSQL As SqlClient.SqlDataReader
        Dim dt As New DataTable
        Dim result As DataTable
        Dim weOpened As Boolean

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return Nothing
            End Try
        End If

        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)

        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            drSQL = SQLCmd.ExecuteReader()

            SQLCmd.Dispose()
            If drSQL.HasRows Then
                dt.Load(drSQL)
                result = dt
            Else
                result = Nothing
            End If
            drSQL.Close()
        Catch ex As Exception
            result = Nothing
        Finally
            GetValuesFromSQLDT = result
            If weOpened Then
                Conn_SQL.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the password stored in SQL.ini under strBackendpath, decoded, or the built-in
    ''' default when the file is not found or is empty. strBackendpath is concatenated directly, so
    ''' it must end with a path separator.
    ''' </summary>
    Public Shared Function CheckSQLPassword(strBackendpath As String) As String

        Dim strSQLPW As String = "<SQL_PASSWORD>"

        If Functions.FileExistsWithTimeOut(strBackendpath & "SQL.ini", "", 3000) Then
            Dim strEncryptetPW As String = Nothing
            ' Every line overwrites the previous one, so only the last line of the file is
            ' decoded.
            For Each strLine As String In IO.File.ReadAllLines(strBackendpath & "SQL.ini")
                strEncryptetPW = strLine.ToString
            Next
            ' An empty file leaves the variable Nothing, and the default is kept.
            If Not IsNothing(strEncryptetPW) Then
                strSQLPW = DecodeString(strEncryptetPW, "<DECODE_KEY>")
            End If
        End If

        Return strSQLPW

    End Function

    ''' <summary>
    ''' Subtracts the key's character codes from the input's, cycling through the key, and turns
    ''' each difference back into a character. An empty input returns Nothing, since the loop never
    ''' runs.
    ''' </summary>
    Private Shared Function DecodeString(strToDecode As String, strPassword As String) As String
        Dim strReturn As String = Nothing
        Dim i As Long
        ' The array has one more slot than the key has characters; slot 0 stays unused so that
        ' iP(1..n) line up with the 1-based character positions.
        Dim iP(Len(strPassword)) As Integer
        ' Right(s, Len - i + 1) is the suffix starting at position i, and Asc takes its first
        ' character, so iP(i) is the code of the key's i-th character.
        For i = 1 To UBound(iP)
            iP(i) = Asc(Right(strPassword, Len(strPassword) - i + 1))
        Next i
        For i = 1 To Len(strToDecode)
            ' Each input character at position i is paired with key slot VirtPos(i), which repeats
            ' the key along the input.
            strReturn = strReturn & Chr(GetOfIndex(Asc(Right(strToDecode, Len(strToDecode) - i + 1)), VirtPos(i, iP)))
        Next i
        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the difference i - j and wraps negative results by adding 255, for example 10 - 20 =
    ''' -10 becoming 245.
    ''' </summary>
    Private Shared Function GetOfIndex(i As Integer, j As Integer) As Integer
        If i - j < 0 Then
            GetOfIndex = i - j + 255
        Else
            GetOfIndex = i - j
        End If
    End Function

    ''' <summary>
    ''' Maps a 1-based position onto the key by repeatedly subtracting its length: with a
    ''' 3-character key, position 7 becomes 4 and then 1.
    ''' </summary>
    Private Shared Function VirtPos(i As Long, a() As Integer) As Integer
        If i > UBound(a) Then
            VirtPos = VirtPos(i - UBound(a), a)
        Else
            VirtPos = a(i)
        End If
    End Function

    ''' <summary>
    ''' Declared without a return type, so the Long is returned boxed as Object. Returns the
    ''' column's maximum plus one, and does not open the connection.
    ''' </summary>
    Public Shared Function GetNextMaxIDFromTable(
                ByVal Tablename As String,
                ByVal Columnname As String,
                ByVal Conn_SQL As SqlClient.SqlConnection)

        Dim objReturn As Long = 0
        Try
            ' Names are wrapped in brackets here, so they must be passed without brackets.
            Dim strSQL As String = "SELECT MAX([" & Columnname & "]) AS IDMax" & " FROM [" & Tablename & "]"
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Using drSQL As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    If drSQL.Read() Then
                        ' MAX always yields one row; on an empty table it is NULL, which Nz
                        ' replaces with the given 0, giving 1.
                        objReturn = Functions.Nz(drSQL("IDMax"), 0) + 1
                    End If
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return objReturn
    End Function

    ''' <summary>
    ''' Deletes one user's column settings for a single flexi source; the connection must already be
    ''' open, and errors only appear as a message box.
    ''' </summary>
    Public Shared Sub ResetFlexiColumnUserSettings(UserID As Long, SourceID As Long, Conn_SQL As SqlClient.SqlConnection)
        Try
            ' T-SQL DELETE ... FROM ... JOIN removes rows from tblFlexiColumnUserSettings only,
            ' limited to those whose joined tblFlexiColumns row has the given source.
            Dim SQL As String = "DELETE FROM tblFlexiColumnUserSettings
            FROM tblFlexiColumns INNER JOIN tblFlexiColumnUserSettings ON tblFlexiColumns.FlexiColumnID = tblFlexiColumnUserSettings.FlexiColumnID
            WHERE (((tblFlexiColumnUserSettings.UserID)=@UserID) AND ((tblFlexiColumns.FlexiSourceID)=@SourceID))"
            Using SQLcmdDeleteFkus As New SqlClient.SqlCommand(SQL, Conn_SQL)
                SQLcmdDeleteFkus.Parameters.AddWithValue("@UserID", UserID)
                SQLcmdDeleteFkus.Parameters.AddWithValue("@SourceID", SourceID)
                SQLcmdDeleteFkus.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Matches the name alone in sys.objects, against user tables ('U') and views ('V'), so a view
    ''' with that name also returns True and schemas are not considered. Needs an open connection.
    ''' </summary>
    Public Shared Function isTableExists(ByVal TableName As String, ByVal SQLConn As SqlClient.SqlConnection) As Boolean
        Dim strSQL As String = "SELECT 1
        FROM sys.objects
        WHERE name = @name AND type IN ('U','V')"
        Using cmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            cmd.Parameters.AddWithValue("@name", TableName)
            Return cmd.ExecuteScalar IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Tests whether a login to the server succeeds within about two seconds, and returns False on
    ''' any failure instead of throwing.
    ''' </summary>
    Public Shared Async Function CheckSQLServer(Server As String, SQLUser As String, PW As String, BackendPath As String) As Task(Of Boolean)
        If String.IsNullOrWhiteSpace(Server) Then Return False
        If String.IsNullOrEmpty(PW) Then
            PW = CheckSQLPassword(BackendPath)
        End If

        ' No Initial Catalog is set, so the login's default database is used, and a login without
        ' access to it fails the check.
        Dim connString = $"Data Source={Server};User ID={SQLUser};Password={PW};Connect Timeout=2;Encrypt=False;TrustServerCertificate=True;MultipleActiveResultSets=True"

        Try
            ' The token and Connect Timeout=2 together cap the wait; a cancelled open throws
            ' OperationCanceledException, which the Catch turns into False.
            Using cts As New System.Threading.CancellationTokenSource(TimeSpan.FromSeconds(2))
                Using conn As New SqlClient.SqlConnection(connString)
                    Await conn.OpenAsync(cts.Token) ' if this times out, OperationCanceledException
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Contains no Await, so the reader is created synchronously and the returned task is already
    ''' complete. Nothing means the open or the query failed.
    ''' </summary>
    Public Shared Async Function GetSQLDataReaderAsync(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal Timeout As Integer = 0) As Task(Of SqlClient.SqlDataReader)
        Dim drSQL As SqlClient.SqlDataReader = Nothing
        Dim weOpened As Boolean
        Dim SQLCmd As SqlClient.SqlCommand
        Dim lastError As Exception

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                weOpened = True
            Catch
                Return Nothing
            End Try
        End If

        SQLCmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)
        If Timeout > 0 Then SQLCmd.CommandTimeout = Timeout

        Try
            ' When this method opened the connection, CloseConnection makes closing the reader
            ' close it as well, so the caller only needs to close the reader.
            drSQL = If(weOpened, SQLCmd.ExecuteReader(CommandBehavior.CloseConnection), SQLCmd.ExecuteReader())
            SQLCmd.Dispose()
        Catch ex As Exception
            lastError = ex
            Return Nothing
        Finally
            ' Closes the connection here only when no reader was produced to take ownership of it.
            If weOpened AndAlso drSQL Is Nothing Then Conn_SQL.Close()
        End Try

        Return drSQL
    End Function

    ' Returns an open reader. A connection opened here is closed when the reader is closed.
    Public Shared Function ExecuteSQLReader(ByVal strSQL As String, ByVal CmdType As CommandType, ByVal Conn_SQL As SqlClient.SqlConnection) As SqlClient.SqlDataReader
        Dim weOpened As Boolean = (Conn_SQL.State = ConnectionState.Closed)
        If weOpened Then Conn_SQL.Open()
        Using SQLCmd As New SqlClient.SqlCommand(strSQL, Conn_SQL) With {.CommandType = CmdType}
            ' Disposing the command as the Using ends does not close the reader it returned.
            Return SQLCmd.ExecuteReader(If(weOpened, CommandBehavior.CloseConnection, CommandBehavior.Default))
        End Using
    End Function

    ''' <summary>
    ''' Confirms the named database exists by querying sys.databases through master. Returns False
    ''' when the server is flagged as unreachable, the name is blank, or anything fails.
    ''' </summary>
    Public Shared Function CheckDatabase(
    ByVal IsSQLServerConnected As Boolean,
    ByVal Database As String,
    ByVal Server As String,
    ByVal SQLUser As String,
    ByVal PW As String,
    ByVal BackendPath As String
) As Boolean
        If Not IsSQLServerConnected Then Return False
        If String.IsNullOrWhiteSpace(Database) Then Return False

        If String.IsNullOrEmpty(PW) Then
            PW = CheckSQLPassword(BackendPath)
        End If

        Try
            ' MakeNewSQLConnection is asked to open silently; if it fails it returns Nothing, and
            ' conn.State then throws, which the Catch reports as False.
            Using conn = MakeNewSQLConnection(Server, "master", SQLUser, PW, 5, True, False, Nothing, -1)
                If conn.State <> ConnectionState.Open Then conn.Open()

                Using cmd As New SqlClient.SqlCommand("SELECT 1 FROM sys.databases WHERE [name] = @db", conn)
                    ' The name is bound as NVarChar(128), the length of a SQL Server database
                    ' name.
                    cmd.Parameters.Add("@db", SqlDbType.NVarChar, 128).Value = Database
                    Dim result = cmd.ExecuteScalar()
                    Return result IsNot Nothing
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Values are pasted verbatim, so each must already be a SQL literal, such as "'Smith'" with
    ''' quotes or "42". Errors from ExecuteSQLString are only shown as a message box.
    ''' </summary>
    Public Shared Sub InsertInto(Tablename As String, Dic As Dictionary(Of String, String), SQLConn As SqlClient.SqlConnection, Optional TA As SqlClient.SqlTransaction = Nothing)
        Dim SQL As String
        Dim Fieldnames As String = ""
        Dim FieldValues As String = ""
        Dim i As Integer

        For i = 0 To Dic.Count - 1
            Fieldnames = Fieldnames & " [" & Dic.Keys(i) & "],"
        Next
        ' Left(..., Len - 1) cuts the trailing comma. An empty dictionary gives Len 0, and Left
        ' with -1 throws ArgumentException.
        Fieldnames = Microsoft.VisualBasic.Left(Fieldnames, Len(Fieldnames) - 1)
        For i = 0 To Dic.Count - 1
            ' For {"Name": "'Smith'", "Age": "42"} the finished statement reads INSERT INTO [T] (
            ' [Name], [Age]) VALUES ( 'Smith', 42).
            FieldValues = FieldValues & " " & Dic.Values(i) & ","
        Next
        FieldValues = Microsoft.VisualBasic.Left(FieldValues, Len(FieldValues) - 1)

        SQL = "INSERT INTO [" & Tablename & "] (" & Fieldnames & ")" & vbNewLine &
        "        VALUES (" & FieldValues & ")"

        Try
            ExecuteSQLString(SQL, SQLConn, 0, TA)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row and returns the identity value it generated. No Catch is present, and the
    ''' connection must already be open.
    ''' </summary>
    Public Shared Function InsertIntoWithResult(Tablename As String, Dic As Dictionary(Of String, String), SQLConn As SqlClient.SqlConnection) As Long
        Dim SQL As String
        Dim Fieldnames As String = ""
        Dim FieldValues As String = ""
        Dim Result As Long = 0
        Dim SQLCmd As SqlClient.SqlCommand

        For i = 0 To Dic.Count - 1
            Fieldnames = Fieldnames & " [" & Dic.Keys(i) & "],"
        Next
        Fieldnames = Microsoft.VisualBasic.Left(Fieldnames, Len(Fieldnames) - 1)
        For i = 0 To Dic.Count - 1
            FieldValues = FieldValues & " " & Dic.Values(i) & ","
        Next
        FieldValues = Microsoft.VisualBasic.Left(FieldValues, Len(FieldValues) - 1)

        SQL = "INSERT INTO [" & Tablename & "] (" & Fieldnames & ")"
        SQL = SQL & " VALUES (" & FieldValues & ")"
        ' SCOPE_IDENTITY in the same batch returns the identity created by this insert, not by
        ' triggers or other sessions.
        SQL = SQL & " SELECT SCOPE_IDENTITY()"

        SQLCmd = New SqlClient.SqlCommand(SQL, SQLConn)

        ' ExecuteScalar gives the identity as a Decimal, which is converted to Long. A table
        ' without an identity column yields NULL, and converting that throws.
        Result = SQLCmd.ExecuteScalar

        Return Result
    End Function

    ''' <summary>
    ''' Builds the same INSERT text as InsertInto without running it, with the same literal-value
    ''' rule and the same exception for an empty dictionary.
    ''' </summary>
    Public Shared Function GetInsertIntoString(Tablename As String, Dic As Dictionary(Of String, String)) As String
        Dim SQL As String
        Dim Fieldnames As String = ""
        Dim FieldValues As String = ""
        Dim i As Integer

        For i = 0 To Dic.Count - 1
            Fieldnames = Fieldnames & " [" & Dic.Keys(i) & "],"
        Next
        Fieldnames = Microsoft.VisualBasic.Left(Fieldnames, Len(Fieldnames) - 1)
        For i = 0 To Dic.Count - 1
            FieldValues = FieldValues & " " & Dic.Values(i) & ","
        Next
        FieldValues = Microsoft.VisualBasic.Left(FieldValues, Len(FieldValues) - 1)

        SQL = "INSERT INTO [" & Tablename & "] (" & Fieldnames & ")" & vbNewLine &
        "        VALUES (" & FieldValues & ")"

        Return SQL
    End Function


    ''' <summary>
    ''' Sets each key column to its value, which is pasted verbatim as in InsertInto. The statement
    ''' runs through ExecuteSQLString, with no time limit and exceptions propagating.
    ''' </summary>
    Public Shared Sub UpdateTable(
                           Tablename As String,
                           WHERE_TableField As String,
                           WHERE_lngID As Long,
                           WHERE_strID As String,
                           Dic As Dictionary(Of String, String),
                           SQLConn As SqlClient.SqlConnection)
        Dim SQL As String
        Dim Fields As String = ""
        Dim i As Integer
        For i = 0 To Dic.Count - 1
            Fields = Fields & " [" & Dic.Keys(i) & "] = " & Dic.Values(i) & ","
        Next
        Fields = Microsoft.VisualBasic.Left(Fields, Len(Fields) - 1)

        SQL = "UPDATE [" & Tablename & "] SET " & Fields & ""

        ' An empty WHERE_TableField adds no WHERE clause, so every row of the table is updated.
        If Len(WHERE_TableField & "") > 0 Then
            ' A non-empty string ID takes precedence over WHERE_lngID, which is used only when
            ' WHERE_strID is empty or Nothing.
            If Len(WHERE_strID & "") > 0 Then
                ' Doubling single quotes keeps the string literal intact: "O'Neil" becomes WHERE
                ' [T].[Name] = 'O''Neil'.
                SQL = SQL + " WHERE [" & Tablename & "].[" & WHERE_TableField & "] = '" & Replace(WHERE_strID, "'", "''") & "'"
            Else
                SQL = SQL + " WHERE [" & Tablename & "].[" & WHERE_TableField & "] = " & WHERE_lngID & ""
            End If
        End If
        ExecuteSQLString(SQL, SQLConn)
    End Sub

End Class
