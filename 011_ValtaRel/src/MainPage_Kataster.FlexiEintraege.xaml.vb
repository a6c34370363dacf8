Imports System.Data.SqlClient
Imports System.Data.SQLite

' CreateFlexiEinträge: called by Page_Initialized and SubPage_Kataster_Neu.
Partial Public Class MainPage_Kataster
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Gives the register's Flexi grid an entry in tblFlexiColumns (Base.db, copied to SQL Server by
    ''' BuildGrid) for every column of its view vw_Flexi&lt;short name&gt;_&lt;client&gt; that has none yet:
    ''' the register's own fields come and go with tblObjectServerKontrollField. The column name is the
    ''' caption; new entries are appended after the existing ones. The deleted-objects view
    ''' (boolShowDelete) has the same columns.
    ''' </summary>
    Public Sub CreateFlexiEinträge(Optional boolShowDelete As Boolean = False)
        Dim lngSourceID As Long = lngActSourceID
        Dim lstViewColumns As New List(Of String)
        Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand("SELECT * FROM [vw_Flexi" & strActKatasterShortName.Replace("]", "]]") & "_" & lngActClientID & "] WHERE 1=0", conSQL)
                Using rdr As SqlDataReader = cmd.ExecuteReader
                    For i As Integer = 0 To rdr.FieldCount - 1
                        lstViewColumns.Add(rdr.GetName(i))
                    Next
                End Using
            End Using
        End Using

        Using conLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Dim lstKnown As New List(Of String)
            Dim lngPosition As Long = 0
            Using cmd As New SQLiteCommand("SELECT ColumnName, OrderPosition FROM tblFlexiColumns WHERE FlexiSourceID=@Source", conLite)
                cmd.Parameters.AddWithValue("@Source", lngSourceID)
                Using rdr As SQLiteDataReader = cmd.ExecuteReader
                    While rdr.Read
                        lstKnown.Add(CStr(rdr("ColumnName")).ToLower)
                        lngPosition = Math.Max(lngPosition, CLng(rdr("OrderPosition")))
                    End While
                End Using
            End Using
            Dim lngNextColumnID As Long
            Using cmd As New SQLiteCommand("SELECT IFNULL(MAX(FlexiColumnID), 0) + 1 FROM tblFlexiColumns", conLite)
                lngNextColumnID = CLng(cmd.ExecuteScalar)
            End Using
            For Each strColumn As String In lstViewColumns
                If lstKnown.Contains(strColumn.ToLower) Then Continue For
                lngPosition += 1
                Using cmd As New SQLiteCommand("INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition) VALUES (@ID, @Source, @Name, @Name, 'Text', @Position)", conLite)
                    cmd.Parameters.AddWithValue("@ID", lngNextColumnID)
                    cmd.Parameters.AddWithValue("@Source", lngSourceID)
                    cmd.Parameters.AddWithValue("@Name", strColumn)
                    cmd.Parameters.AddWithValue("@Position", lngPosition)
                    cmd.ExecuteNonQuery()
                End Using
                lngNextColumnID += 1
            Next
        End Using
    End Sub
End Class
