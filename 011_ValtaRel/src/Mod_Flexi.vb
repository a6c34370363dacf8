' Copies one Flexi source's column definitions from the local SQLite database into tblFlexiColumns
' on the SQL Server, and sums a column of the grid a Flexi control shows. The refresh first
' deletes the server rows for that source. It then reads the matching SQLite rows and inserts each
' one through SQL.InsertInto, all on one SqlTransaction. The sum reads the grid's current DataView
' and adds up the numeric cells of the named column.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports cyneren.base
Imports ValtaRel.Mod_Funktionen
Module Mod_Flexi
    Public Sub RefreshFlexiColumnsForSQL(ByVal FlexiSourceID As Long)
        Dim strSql As String
        Dim RecordDic As Dictionary(Of String, String)

        ' The delete and the inserts share one transaction, so a failure during the copy leaves
        ' this source's column definitions as they were (closing the connection rolls it back).
        Using Conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' Every command run on Conn has to be given TA because the connection has a pending
            ' local transaction, so the delete and each InsertInto call pass it.
            Dim TA As SqlTransaction = Conn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using ConnSQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                'Bereits löschen wir alle bereits vorhandenen Datensätze
                'Bleiben also so viele Datensätze aktuell, wie die Flexi hat
                strSql = "DELETE FROM tblFlexiColumns WHERE FlexiSourceID = @FlexiSourceID"
                Using Command As SqlCommand = New SqlCommand(strSql, Conn, TA)
                    Command.Parameters.AddWithValue("@FlexiSourceID", FlexiSourceID)
                    Command.ExecuteNonQuery()
                End Using

                ' The rows from SELECT * are read by position below. Columns 1 to 23 are mapped to
                ' names and column 0 is not copied, so the mapping depends on the SQLite table's
                ' column order.
                strSql = "SELECT * FROM tblFlexiColumns
                WHERE FlexiSourceID=@FlexiSourceID"

                Using Comm As SQLiteCommand = New SQLiteCommand(strSql, ConnSQLite)
                    Comm.Parameters.AddWithValue("@FlexiSourceID", FlexiSourceID)
                    Using Reader As SQLiteDataReader = Comm.ExecuteReader()
                        While Reader.Read
                            ' Text columns become quoted literals with embedded single quotes
                            ' doubled, so O'Neil becomes 'O''Neil'. A null text becomes '' through
                            ' the appended empty string. Boolean columns turn their True/False
                            ' text into -1/0, and numeric columns are passed on as they come.
                            RecordDic = New Dictionary(Of String, String) From {
                            {"ColumnName", "'" & Replace(Reader.GetValue(1) & "", "'", "''") & "'"},
                            {"MaxWidth", Reader.GetValue(2)},
                            {"OrderPosition", Reader.GetValue(3)},
                            {"Format", "'" & Replace(Functions.Nz(Reader.GetValue(4), Nothing) & "", "'", "''") & "'"},
                            {"DefaultWidth", Reader.GetValue(5)},
                            {"Foreground", "'" & Replace(Functions.Nz(Reader.GetValue(6), Nothing) & "", "'", "''") & "'"},
                            {"FlexiColumnID", Reader.GetValue(7)},
                            {"ColumnCaption", "'" & Replace(Reader.GetValue(8) & "", "'", "''") & "'"},
                            {"ColumnType", "'" & Replace(Reader.GetValue(9) & "", "'", "''") & "'"},
                            {"Check", Replace(Replace(Reader.GetValue(10), "False", "0"), "True", "-1")},
                            {"Show", Replace(Replace(Reader.GetValue(11), "False", "0"), "True", "-1")},
                            {"PrimaryKey", Replace(Replace(Reader.GetValue(12), "False", "0"), "True", "-1")},
                            {"Locked", Replace(Replace(Reader.GetValue(13), "False", "0"), "True", "-1")},
                            {"Visible", Replace(Replace(Reader.GetValue(14), "False", "0"), "True", "-1")},
                            {"MinWidth", Reader.GetValue(15)},
                            {"FontWeight", "'" & Replace(Functions.Nz(Reader.GetValue(16), Nothing) & "", "'", "''") & "'"},
                            {"FlexiSourceID", Reader.GetValue(17)},
                            {"ColumnAlignment", Reader.GetValue(18)},
                            {"FromTableName", "'" & Replace(Reader.GetValue(19) & "", "'", "''") & "'"},
                            {"Function", "'" & Replace(Reader.GetValue(20) & "", "'", "''") & "'"},
                            {"AllowChangeVisibility", Replace(Replace(Reader.GetValue(21), "False", "0"), "True", "-1")},
                            {"Formel", "'" & Replace(Reader.GetValue(22) & "", "'", "''") & "'"},
                            {"BUColumnID", Reader.GetValue(23)}
                        }
                            ' There is one insert per SQLite row, all inside TA. If no SQLite row
                            ' matches, the source has no server rows after the commit.
                            SQL.InsertInto("tblFlexiColumns", RecordDic, Conn, TA)
                        End While
                    End Using
                End Using
                ' This is reached only when the delete and every insert succeeded, so an exception
                ' before this point skips the commit.
                TA.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sum of one column over the rows the grid shows (its filtered view); cells that are not
    ''' numbers are skipped. Runs on a worker thread, so the view is fetched through the dispatcher.
    ''' </summary>
    Public Function GetFlexiSummen(UC As UC_Flexi, strColumnName As String) As Double
        ' Only fetching ItemsSource goes through the dispatcher, and the loop below enumerates the
        ' DataView on the calling thread. The view's row filter applies, so filtered-out rows are
        ' not summed.
        Dim DV As DataView = UC.Dispatcher.Invoke(Function() TryCast(UC.GetDGMain.ItemsSource, DataView))
        Dim dSumme As Double = 0
        ' A missing view or a missing column returns 0, which is the same result as a column whose
        ' cells sum to zero.
        If IsNothing(DV) OrElse Not DV.Table.Columns.Contains(strColumnName) Then Return 0
        For Each drv As DataRowView In DV
            Dim Value = drv(strColumnName)
            ' IsDate drops values that would read as dates, and DBNull and non-numeric text fail
            ' IsNumeric. For cells 2, DBNull, "x" and 3.5 the sum is 5.5.
            If IsNumeric(Value) AndAlso Not IsDate(Value) Then dSumme += CDbl(Value)
        Next
        Return dSumme
    End Function

End Module
