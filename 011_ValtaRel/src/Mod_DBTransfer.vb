' Copies a fixed list of base tables from the local SQLite database into SQL Server, renaming each
' table's tblDB prefix to tblSQL. For each table, BaseDBtoMSSQL first drops the SQL Server foreign
' keys that point at the target table. CreateSQLBaseTable then rebuilds the target from the SQLite
' CREATE statement, translated by parseSQLiteCmdToTSqlCmd. CopyTable_SQLite_SQL bulk-copies the
' rows inside one transaction. Every dropped key is remembered in table order and recreated in a
' Finally block after the loop. Both connections are opened once in BaseDBtoMSSQL and passed to
' every helper, and the helpers also read shared values such as the current customer ID and client
' name.
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Data.OleDb

Module Mod_DBTransfer

    ''' <summary>
    ''' Does nothing when FunctionExecute is False. Keys are dropped before each table is rebuilt
    ''' because SQL Server refuses to drop a table that another table's foreign key still
    ''' references.
    ''' </summary>
    Public Sub BaseDBtoMSSQL(FunctionExecute As Boolean)
        If FunctionExecute Then
            ' tblDBObject (the rights' objects, read with the customer's rows by CheckIsModulShow/CheckIsModulAccess)
            ' comes after the tables that refer to it, so its keys are dropped once and re-added at the end.
            Dim tables As New List(Of String) From {
                "tblDBObjectMenu",
                "tblDBObjectCustomer",
                "tblDBObject",
                "tblDBLicenceModul",
                "tblDBSchnittstellen",
                "tblDBSchnittstellenDetail",
                "tblDBCynerenKundenObject",
                "tbl_Invoice_businessTermsRecrusiv",
                "tbl_Invoice_Iso_6523_ICD_list"
            }

            ' Holds one inner list per processed table, in loop order. Each entry is a dictionary
            ' keyed by the column aliases of the query in GetForeignKeys.
            Dim foreignKeys_lnk As New LinkedList(Of LinkedList(Of Dictionary(Of String, String)))
            Dim dropForeignKeyCmd = "ALTER TABLE {0} DROP CONSTRAINT {1};"
            Dim addForeignKeyCmd = "ALTER TABLE {0} ADD CONSTRAINT {1} FOREIGN KEY({2}) REFERENCES {3}({4}) ON DELETE {5} ON UPDATE {6};"


            Try
                Using cnn_SQL = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, $"CYNEREN_BaseDBtoMSSQL_{strActDatabase}", -1)
                    ' If the base library returns no connection, the sub ends without any message
                    ' and without touching either database.
                    If cnn_SQL Is Nothing Then
                        Return
                    End If

                    Using cnn_SQLite = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                        ' The connection is opened only if the base library has not already opened
                        ' it. An open failure goes up to the outer Catch and is shown there.
                        If Not cnn_SQLite.State.Equals(ConnectionState.Open) Then
                            Try
                                cnn_SQLite.Open()
                            Catch ex As Exception
                                Throw
                            End Try
                        End If

                        Try
                            For Each tblName In tables
                                ' Looks up keys by the target name, e.g. tblDBObject becomes
                                ' tblSQLObject. The returned keys are those whose referenced table
                                ' is this one, so item("table") is the referencing table that owns
                                ' the constraint.
                                Dim foreignKeys = GetForeignKeys(tblName.Replace("tblDB", "tblSQL"), cnn_SQL)
                                ' The list is stored before any drop so that the Finally block
                                ' sees the keys of the current table even if a later step in this
                                ' iteration fails.
                                foreignKeys_lnk.AddLast(foreignKeys)
                                For Each item In foreignKeys
                                    Dim cmd = String.Format(dropForeignKeyCmd, item("table"), item("FK_NAME"))
                                    Using sqlCmd As New SqlCommand(cmd, cnn_SQL)
                                        sqlCmd.ExecuteNonQuery()
                                    End Using
                                Next

                                ' The target is dropped and created fresh here, so it starts empty
                                ' and without the foreign keys of other tables pointing at it.
                                CreateSQLBaseTable(tblName, cnn_SQLite, cnn_SQL)

                                ' Overwrite is False because the table was just recreated empty,
                                ' so no TRUNCATE is needed.
                                CopyTable_SQLite_SQL(tblName, tblName.Replace("tblDB", "tblSQL"), False, cnn_SQL, cnn_SQLite)
                            Next

                        Finally
                            ' Runs after a failure too, so the keys dropped so far are added again.
                            For Each collection In foreignKeys_lnk
                                For Each item In collection
                                    ' Recreates each key on its referencing table with the stored
                                    ' column pair. This only succeeds if the copied rows still
                                    ' match the referenced keys, which KeepIdentity in
                                    ' CopyTable_SQLite_SQL preserves.
                                    Dim cmd = String.Format(addForeignKeyCmd, item("table"), item("FK_NAME"), item("column"), item("referenced_table"), item("referenced_column"), item("onDelete").Replace("_", " "), item("onUpdate").Replace("_", " "))
                                    Using sqlCmd As New SqlCommand(cmd, cnn_SQL)
                                        sqlCmd.ExecuteNonQuery()
                                    End Using
                                Next
                            Next
                        End Try
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure ends the run at that table, after the keys dropped up to that point
                ' were added again. Only the outer wrapped message is shown, not the inner cause.
                MsgBox(ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Copies rows by column name. The SELECT lists exactly the SQLite columns and each one is
    ''' mapped to a target column of the same name, so the target must have those columns.
    ''' CreateSQLBaseTable ensures this by building the target from the same SQLite definition.
    ''' </summary>
    Private Sub CopyTable_SQLite_SQL(strTBLSource As String, strTBLTarget As String, boolOverwrite As Boolean, Conn_SQL As SqlConnection, Conn_SQLite As SQLiteConnection)
        Dim spalten As New List(Of String)

        Try
            ' 1. Spaltennamen aus SQLite holen
            Dim pragmaCmd = "PRAGMA table_info([" & strTBLSource & "])"
            Using cmd As New SQLiteCommand(pragmaCmd, Conn_SQLite)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        spalten.Add(reader.GetValue(1).ToString()) ' Spaltenname ist an Index 1
                    End While
                End Using
            End Using

            If spalten.Count = 0 Then
                Throw New Exception("Keine Spalten in der SQLite-Tabelle gefunden: " & strTBLSource)
            End If

            ' 2. SELECT-Statement mit Spaltennamen erstellen
            Dim selectStatement = "SELECT "
            For Each spalte In spalten
                selectStatement &= "[" & spalte & "],"
            Next
            ' Drops the trailing comma, e.g. "SELECT [ID],[Name]," becomes "SELECT [ID],[Name]".
            selectStatement = selectStatement.Substring(0, selectStatement.Length - 1)
            selectStatement &= " FROM [" & strTBLSource & "]"

            ' Zusätzliche Bedingungen einfügen falls notwendig
            If strTBLSource = "tblDBCustomerLicence" Then
                selectStatement &= " WHERE CustomerID=" & lngActCustomerID
            ElseIf strTBLSource = "tblDBObjectCustomer" Then
                selectStatement &= " WHERE CustomerID=" & lngActCustomerID
            ElseIf strTBLSource = "tblDBObjectCustomerProperty" Then
                selectStatement &= " WHERE DBObjectCustomerID=" & lngActCustomerID
            ElseIf strTBLSource = "tblDBCynerenKundenObject" Then
                selectStatement &= " WHERE CynerenKunde=@CynerenKunde"
            End If

            ' 3. Tabelle leeren falls Überschreiben aktiv
            If boolOverwrite Then
                Dim truncateCmd = "TRUNCATE TABLE [" & strTBLTarget & "]"
                Using deleteCmd As New SqlCommand(truncateCmd, Conn_SQL)
                    deleteCmd.ExecuteNonQuery()
                End Using
            End If

            ' 4. Daten aus SQLite lesen und per BulkCopy nach SQL Server übertragen
            Using ReaderCmd As New SQLiteCommand(selectStatement, Conn_SQLite)
                If strTBLSource = "tblDBCynerenKundenObject" Then
                    ReaderCmd.Parameters.AddWithValue("@CynerenKunde", strActClientname)
                End If
                Using reader = ReaderCmd.ExecuteReader()
                    ' The transaction starts after the SQLite reader is open. All bulk-copy
                    ' batches belong to it, so a failure rolls back every row already sent for
                    ' this table.
                    Using Trx As SqlTransaction = Conn_SQL.BeginTransaction()
                        Try
                            ' KeepIdentity writes the source ID values instead of letting SQL
                            ' Server generate new ones. TableLock takes a bulk-update lock on the
                            ' target for the duration of the copy.
                            Using BC As New SqlBulkCopy(Conn_SQL, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.TableLock, Trx)
                                BC.DestinationTableName = "[" & strTBLTarget & "]"
                                ' A timeout of 0 means no time limit. EnableStreaming lets
                                ' SqlBulkCopy read from the reader row by row instead of buffering
                                ' the whole result.
                                BC.BulkCopyTimeout = 0
                                BC.BatchSize = 10000
                                BC.EnableStreaming = True

                                ' Spaltenmapping festlegen
                                For Each spalte In spalten
                                    BC.ColumnMappings.Add(spalte, spalte)
                                Next

                                ' Direkt aus dem SQLite-Reader in die SQL-Tabelle schreiben
                                BC.WriteToServer(reader)
                            End Using

                            Trx.Commit()
                        Catch
                            ' A failing rollback is ignored so that the original copy error is the
                            ' one rethrown.
                            Try
                                Trx.Rollback()
                            Catch
                            End Try
                            Throw
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The inner exception carries the actual cause, but BaseDBtoMSSQL shows only this
            ' outer message.
            Throw New Exception($"Fehler beim Kopieren der Tabelle '{strTBLSource}' nach '{strTBLTarget}'.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as CopyTable_SQLite_SQL, but the table name is not bracketed and the
    ''' customer-object rows are ordered by TestEnde descending. Errors are shown in a MsgBox here
    ''' instead of thrown, so the caller continues as if the copy had succeeded.
    ''' </summary>
    Private Sub CopyTable_SQLite_SQL_OLD(strTBLSource As String, strTBLTarget As String, boolOverwrite As Boolean, Conn_SQL As SqlConnection, Conn_SQLite As SQLiteConnection)
        Dim liste_Spalten As New List(Of String)
        Dim TypeList_Spalten As New List(Of String)
        Try


            strSQL = "PRAGMA table_info(" & strTBLSource & ")"
            Using ReaderCmd2 As SQLiteDataReader = New SQLiteCommand(strSQL, Conn_SQLite).ExecuteReader()
                While ReaderCmd2.Read()
                    ' Spaltenname an Index 1 abrufen
                    liste_Spalten.Add(ReaderCmd2.GetValue(1).ToString)
                    TypeList_Spalten.Add(ReaderCmd2.GetValue(2).ToString)
                End While
            End Using

            strSQL = "SELECT "
            For Each strSpalte As String In liste_Spalten
                strSQL = strSQL & "[" & strSpalte & "],"
            Next
            strSQL = strSQL.Substring(0, strSQL.Length - 1)
            strSQL = strSQL & " FROM " & strTBLSource
            If strTBLSource = "tblDBCustomerLicence" Then strSQL = strSQL & " WHERE CustomerID=" & lngActCustomerID
            If strTBLSource = "tblDBObjectCustomer" Then strSQL = strSQL & " WHERE CustomerID=" & lngActCustomerID
            If strTBLSource = "tblDBObjectCustomerProperty" Then strSQL = strSQL & " WHERE DBObjectCustomerID=" & lngActCustomerID
            If strTBLSource = "tblDBCynerenKundenObject" Then strSQL = strSQL & " WHERE CynerenKunde=@CynerenKunde order by TestEnde DESC"
            If boolOverwrite Then
                Dim sqlstr = "TRUNCATE TABLE " & strTBLTarget
                Try
                    ' A failing TRUNCATE is only shown, and the copy then runs on top of the
                    ' existing rows.
                    cyneren.base.SQL.ExecuteSQLString(sqlstr, Conn_SQL, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            End If

            Using ReaderCommand As New SQLiteCommand(strSQL, Conn_SQLite)
                If strTBLSource = "tblDBCynerenKundenObject" Then ReaderCommand.Parameters.AddWithValue("@CynerenKunde", strActClientname)
                Using ReaderCmd As SQLiteDataReader = ReaderCommand.ExecuteReader()
                    Using Trx As SqlTransaction = Conn_SQL.BeginTransaction()
                        Using BC As New SqlBulkCopy(Conn_SQL, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.TableLock, Trx)
                            BC.DestinationTableName = strTBLTarget
                            BC.BulkCopyTimeout = 0
                            For Each strSpalte As String In liste_Spalten
                                BC.ColumnMappings.Add(strSpalte, strSpalte)
                            Next
                            BC.BatchSize = 5000
                            Try
                                BC.WriteToServer(ReaderCmd)
                                BC.Close()
                            Catch ex As Exception
                                Throw
                            End Try

                        End Using
                        ' The commit is reached only if WriteToServer succeeded. Otherwise the
                        ' exception leaves the Using block, and disposing an uncommitted
                        ' SqlTransaction rolls it back.
                        Trx.Commit()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the CREATE TABLE text that SQLite stores in sqlite_master. It returns Nothing when
    ''' the table does not exist or its sql column is NULL.
    ''' </summary>
    Private Function getSQLiteTabelDefinition(conn_SQLite As SQLiteConnection, tableName As String) As String
        Dim result As String = Nothing
        Dim strSQL As String
        strSQL = "select sql from sqlite_master WHERE type = 'table' and name = @tablename"
        Using cmd As New SQLiteCommand(strSQL, conn_SQLite)
            cmd.Parameters.AddWithValue("@tablename", tableName)
            Using reader = cmd.ExecuteReader()
                If reader.Read() AndAlso Not reader.IsDBNull(0) Then
                    result = reader.GetString(0)
                End If
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The order matters. A quote followed by a tab, a space, ")", "(" or "," is taken as a closing
    ''' quote and becomes "]", and only the quotes left over become "[", e.g. "Name" TEXT becomes
    ''' [Name] VARCHAR(MAX).
    ''' </summary>
    Private Function parseSQLiteCmdToTSqlCmd(sqliteCmd As String) As String
        'remove unknow chars
        sqliteCmd = sqliteCmd.Replace("""" & vbTab, "] ")
        sqliteCmd = sqliteCmd.Replace(""" ", "] ")
        sqliteCmd = sqliteCmd.Replace(""")", "])")
        sqliteCmd = sqliteCmd.Replace("""(", "](")
        sqliteCmd = sqliteCmd.Replace(""",", "],")
        sqliteCmd = sqliteCmd.Replace("""", "[")

        'replace types in tsql style
        sqliteCmd = sqliteCmd.Replace("BOOLEAN", "BIT")
        sqliteCmd = sqliteCmd.Replace("BOOL", "BIT")
        ' Turns SQLite default values such as DEFAULT FALSE into DEFAULT 0, since BIT columns take
        ' 0 and 1.
        sqliteCmd = sqliteCmd.Replace("FALSE", "0")
        sqliteCmd = sqliteCmd.Replace("TRUE", "1")
        sqliteCmd = sqliteCmd.Replace("LONG", "INTEGER")
        sqliteCmd = sqliteCmd.Replace("DOUBLE", "FLOAT")
        ' TEXT becomes VARCHAR(MAX), e.g. [Name] TEXT NOT NULL becomes [Name] VARCHAR(MAX) NOT
        ' NULL.
        sqliteCmd = sqliteCmd.Replace("TEXT", "VARCHAR(MAX)")

        'return changed string
        Return sqliteCmd
    End Function

    ''' <summary>
    ''' Returns one dictionary per foreign-key column pair whose referenced table has the given
    ''' name. The list is empty when nothing references the table.
    ''' </summary>
    Private Function GetForeignKeys(tablename As String, conn_SQ As SqlConnection) As LinkedList(Of Dictionary(Of String, String))
        Dim foreignKeys As New LinkedList(Of Dictionary(Of String, String))

        Dim cmd = "SELECT  obj.name AS FK_NAME,
sch.name As [schema_name],
tab1.name AS [table],
col1.name As [column],
tab2.name AS [referenced_table],
col2.name AS [referenced_column],
fk.delete_referential_action_desc [onDelete],
fk.update_referential_action_desc [onUpdate]
From 
sys.foreign_keys fk
INNER JOIN sys.foreign_key_columns fkc
On fk.object_id = fkc.constraint_object_id
INNER Join sys.objects obj
On obj.object_id = fkc.constraint_object_id
INNER Join sys.tables tab1
On tab1.object_id = fkc.parent_object_id
INNER Join sys.schemas sch
On tab1.schema_id = sch.schema_id
INNER Join sys.columns col1
On col1.column_id = parent_column_id And col1.object_id = tab1.object_id
INNER Join sys.tables tab2
On tab2.object_id = fkc.referenced_object_id
INNER Join sys.columns col2
On col2.column_id = referenced_column_id And col2.object_id = tab2.object_id
WHERE
tab2.name = @tablename;"
        Using sqlCmd As New SqlCommand(cmd, conn_SQ)
            sqlCmd.Parameters.AddWithValue("@tablename", tablename)
            Using sqlReader As SqlDataReader = sqlCmd.ExecuteReader()
                While sqlReader.Read
                    Dim foreignKey As New Dictionary(Of String, String)
                    For i As Integer = 0 To sqlReader.FieldCount - 1
                        ' GetString is valid for every field because the query selects only names
                        ' and action descriptions. The dictionary keys are the aliases, e.g.
                        ' "table" and "onDelete", which BaseDBtoMSSQL reads back.
                        foreignKey.Add(sqlReader.GetName(i), sqlReader.GetString(i))
                    Next
                    foreignKeys.AddLast(foreignKey)
                End While
            End Using
        End Using
        Return foreignKeys
    End Function

    ''' <summary>
    ''' The translated CREATE statement is run unchanged apart from the prefix rename, so whatever
    ''' SQLite clauses parseSQLiteCmdToTSqlCmd leaves in place must also be valid T-SQL.
    ''' </summary>
    Private Sub CreateSQLBaseTable(tableName As String, connSQLite As SQLiteConnection, connSql As SqlConnection)
        Try
            Dim cmdTxt = getSQLiteTabelDefinition(connSQLite, tableName)

            If String.IsNullOrWhiteSpace(cmdTxt) Then
                Throw New Exception("Keine Tabellendefinition in SQLite gefunden: " & tableName)
            End If

            cmdTxt = parseSQLiteCmdToTSqlCmd(cmdTxt)
            ' Replaces every occurrence in the statement, so REFERENCES clauses to other tblDB
            ' tables point at their tblSQL counterparts too.
            cmdTxt = cmdTxt.Replace("tblDB", "tblSQL")

            Dim targetTableName = tableName.Replace("tblDB", "tblSQL")
            ' The 'U' argument restricts OBJECT_ID to user tables, so a view or other object with
            ' the same name is not matched and not dropped.
            Dim dropCmdtext = "IF OBJECT_ID('" & targetTableName & "', 'U') IS NOT NULL " & vbCrLf &
                          "DROP TABLE [" & targetTableName & "];"

            Using dropCmd As New SqlCommand(dropCmdtext, connSql)
                dropCmd.ExecuteNonQuery()
            End Using

            Using sqlCmd As New SqlCommand(cmdTxt, connSql)
                sqlCmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            Throw New Exception("Fehler beim Erstellen der SQL-Tabelle für '" & tableName & "'.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same work as CreateSQLBaseTable but reports failure as False instead of throwing. A
    ''' missing definition leads to an exception inside the Try and so also to False.
    ''' </summary>
    Private Function CreateSQLBaseTable_OLD(tableName As String, connSQLite As SQLiteConnection, connSql As SqlConnection) As Boolean
        Try
            Dim cmdTxt = getSQLiteTabelDefinition(connSQLite, tableName)
            cmdTxt = parseSQLiteCmdToTSqlCmd(cmdTxt)

            cmdTxt = cmdTxt.Replace("tblDB", "tblSQL")
            Dim tableName_TSql = tableName.Replace("tblDB", "tblSQL")
            Dim dropCmdtext = "IF OBJECT_ID('" & tableName_TSql & "') IS NOT NULL " & vbCrLf &
                "DROP TABLE " & tableName_TSql & ";"

            Using dropCmd As New SqlCommand(dropCmdtext, connSql)
                dropCmd.ExecuteNonQuery()
            End Using


            Using sqlCmd As New SqlCommand(cmdTxt, connSql)
                sqlCmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Module
