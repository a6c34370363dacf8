Imports System.Data.SQLite
Imports System.Windows.Controls

''' <summary>
''' Shared helpers that run SQL against a caller-supplied SQLite connection; most of them expect
''' that connection to be open already, while SetSource opens it itself when needed.
''' </summary>
Public Class SQLite
    ''' <summary>
    ''' Dictionary keys become bracketed column names and values are pasted into the VALUES list
    ''' verbatim, so text values must arrive already quoted, e.g. {"Name":"'Anna'","Age":"3"} gives
    ''' INSERT INTO T( [Name], [Age]) VALUES ( 'Anna', 3).
    ''' </summary>
    Public Shared Sub InsertInto(Tablename As String, Dic As Dictionary(Of String, String), SQLiteConn As SQLiteConnection)
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim i As Integer
        ' Keys(i) and Values(i) enumerate the same dictionary in the same order, so each column
        ' stays paired with its value.
        For i = 0 To Dic.Count - 1
            s1 = s1 & " [" & Dic.Keys(i) & "],"
        Next i
        ' Drops the trailing comma; with an empty dictionary the length is -1 and Left throws.
        s1 = Left(s1, Len(s1) - 1)
        For i = 0 To Dic.Count - 1
            s2 = s2 & " " & Dic.Values(i) & ","
        Next i
        s2 = Left(s2, Len(s2) - 1)

        Dim strSQL As String
        strSQL = "INSERT INTO " & Tablename & "(" & s1 & ")
        VALUES (" & s2 & ")"
        Using cmd As New SQLiteCommand(strSQL, SQLiteConn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Looks up DBObjectID by menu name; if several rows match, the last one read wins, and it
    ''' returns 0 when none match.
    ''' </summary>
    Public Shared Function GetModulID(strModulname As String, SQLiteConn As SQLiteConnection) As Long
        Dim lngModuleID As Long = 0
        Dim strSQL As String = "SELECT DBObjectID FROM tblDBObjectMenu
        WHERE MenuName=@MenuName"

        Using CmdSQL As New SQLiteCommand(strSQL, SQLiteConn)
            ' A Nothing name is sent as an empty string rather than as NULL.
            CmdSQL.Parameters.AddWithValue("@MenuName", If(strModulname, ""))
            Using dr As SQLiteDataReader = CmdSQL.ExecuteReader()
                While dr.Read()
                    lngModuleID = CLng(dr.GetValue(0))
                End While
            End Using
        End Using
        Return lngModuleID
    End Function
    ''' <summary>
    ''' Reverse of GetModulID: maps an object ID to its menu entry ID, giving 0 when none exists.
    ''' </summary>
    Public Shared Function GetMenuID(ObjectID As Long, SQLiteConn As SQLiteConnection) As Long
        Dim lngMenuID As Long = 0
        Dim strSQL As String = "SELECT DBObjectMenuID FROM tblDBObjectMenu
        WHERE DBObjectID=" & ObjectID & ""

        Using CmdSQL As New SQLiteCommand(strSQL, SQLiteConn)
            Using dr As SQLiteDataReader = CmdSQL.ExecuteReader()
                While dr.Read()
                    lngMenuID = CLng(dr.GetValue(0))
                End While
            End Using
        End Using
        Return lngMenuID
    End Function
    Public Shared Function GetModulName(DBObjectID As Long, SQLiteConn As SQLiteConnection) As String
        Try
            ' NULLIF turns an empty MenuName into NULL, so COALESCE falls back to the object's
            ' ObjectTitle.
            Dim strSQL As String = "SELECT COALESCE( (SELECT NULLIF(MenuName, '') FROM tblDBObjectMenu WHERE DBObjectID = @id),  (SELECT ObjectTitle FROM tblDBObject WHERE DBObjectID = @id))"

            Using cmd As New SQLiteCommand(strSQL, SQLiteConn)
                cmd.Parameters.AddWithValue("@id", DBObjectID)
                Dim result = cmd.ExecuteScalar()
                ' ExecuteScalar yields Nothing when no row comes back and DBNull when both
                ' subqueries are NULL; both cases become "".
                Return If(result Is Nothing OrElse IsDBNull(result), "", result.ToString())
            End Using

        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds a breadcrumb of up to four ancestor menu names joined by " › ", outermost first; any
    ''' error yields "".
    ''' </summary>
    Public Shared Function GetMenuPath(DBObjectID As Long, SQLiteConn As SQLiteConnection) As String
        Dim strMenuPath As String = ""
        Try
            Dim strMenuName As String = ""
            Dim strSQL As String = "SELECT MenuName FROM tblDBObjectMenu
            WHERE DBObjectID=" & DBObjectID & ""
            Using CmdSQL As New SQLiteCommand(strSQL, SQLiteConn)
                Using dr As SQLiteDataReader = CmdSQL.ExecuteReader()
                    While dr.Read()
                        ' The item's own menu name is remembered so that the path loop can leave
                        ' it out.
                        strMenuName = Nz(dr.GetValue(0), "")
                    End While
                End Using
            End Using
            ' i counts from 4 down to 0, selecting the ancestor alias at depth i (0 is the item
            ' itself). For "Kunden" under "Stammdaten" under "Verwaltung", depths 4 and 3 return
            ' no name, depth 2 adds "Verwaltung", depth 1 adds "Stammdaten" and depth 0 is
            ' skipped, giving "Verwaltung › Stammdaten". Ancestors deeper than four levels are not
            ' reached.
            Dim i As Integer = 4
            Do
                Dim Table_From = "tblDBObjectMenu"
                If i > 0 Then
                    Table_From = "tblDBObjectMenu_" & i & ""
                End If
                strSQL = " SELECT tblDBObjectMenu.DBObjectID, " & Table_From & ".MenuName AS Menüstruktur
                FROM(((tblDBObjectMenu
                LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_1
                ON tblDBObjectMenu.DBObjectMenuParentID = tblDBObjectMenu_1.DBObjectMenuID)
                LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_2
                ON tblDBObjectMenu_1.DBObjectMenuParentID = tblDBObjectMenu_2.DBObjectMenuID)
                LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_3
                ON tblDBObjectMenu_2.DBObjectMenuParentID = tblDBObjectMenu_3.DBObjectMenuID)
                LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_4
                ON tblDBObjectMenu_3.DBObjectMenuParentID = tblDBObjectMenu_4.DBObjectMenuID
                WHERE tblDBObjectMenu.DBObjectID=" & DBObjectID & ""
                Using CmdSQL As New SQLiteCommand(strSQL, SQLiteConn)
                    Using dr As SQLiteDataReader = CmdSQL.ExecuteReader()
                        While dr.Read()
                            Dim strMN As String = Nz(dr.GetValue(1), "")
                            ' Empty names from unmatched LEFT JOIN levels are skipped; an ancestor
                            ' named like the item itself is skipped too.
                            If Len(strMN & "") > 0 Then
                                If strMN <> strMenuName Then
                                    strMenuPath = strMenuPath & strMN & " › "
                                End If

                            End If
                        End While
                    End Using
                End Using
                i -= 1
            Loop Until i < 0
            If Len(strMenuPath) > 0 Then
                ' Removes the final three-character " › " separator.
                strMenuPath = Left(strMenuPath, Len(strMenuPath) - 3)
            End If

        Catch ex As Exception
            strMenuPath = ""
        End Try
        Return strMenuPath
    End Function
    ''' <summary>
    ''' Rebinds a WPF ComboBox to the query result. A connection that this method opened itself is
    ''' closed again in Finally, while one opened by the caller stays open. Query errors are
    ''' swallowed.
    ''' </summary>
    Public Shared Sub SetSource(cbo As ComboBox, strSQL As String, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, Conn_SQLite As SQLiteConnection)
        Dim Object_Conn_SQLite_Opened As Boolean = False
        ' If the connection cannot be opened, the method returns silently and leaves the ComboBox
        ' untouched.
        If Conn_SQLite.State.ToString <> "Open" Then
            Try
                Conn_SQLite.Open()
                Object_Conn_SQLite_Opened = True
            Catch
                Exit Sub
            End Try
        End If

        Dim DT As DataTable
        Try
            Using CmdSQL As New SQLiteCommand(strSQL, Conn_SQLite)
                Using DR As SQLiteDataReader = CmdSQL.ExecuteReader
                    DT = New DataTable
                    DT.Load(DR)
                End Using
            End Using
            ' The current selection is captured before ItemsSource changes and reapplied
            ' afterwards by value.
            Dim SelectedValue = cbo.SelectedValue
            cbo.ItemsSource = DT.DefaultView
            cbo.Tag = Tag
            cbo.DisplayMemberPath = strDisplayMemberPath
            cbo.SelectedValuePath = strSelectedValuePath
            If Not IsNothing(SelectedValue) Then
                cbo.SelectedValue = SelectedValue
            End If
        Catch ex As Exception
        Finally
            If Object_Conn_SQLite_Opened = True Then
                Conn_SQLite.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns the ObjectType of the last matching row, or "" when there is none.
    ''' </summary>
    Public Shared Function GetDBObjectType(DBObjectID As Long, SQLiteConn As SQLiteConnection) As String
        Dim strDBObjectType As String = ""
        Dim strSQL As String = "SELECT ObjectType 
        FROM tblDBObject
        WHERE DBObjectID=" & DBObjectID & ""
        Using CmdSQL As New SQLiteCommand(strSQL, SQLiteConn)
            Using dr As SQLiteDataReader = CmdSQL.ExecuteReader()
                While dr.Read()
                    strDBObjectType = dr.GetValue(0)
                End While
            End Using
        End Using
        Return strDBObjectType
    End Function
    ''' <summary>
    ''' The Password part is appended only when a password is given. On any failure the message is
    ''' shown and whatever was created is returned: Nothing if construction failed, or a
    ''' still-closed connection if Open failed.
    ''' </summary>
    Public Shared Function MakeNewSQLiteConnection(strDatabasefile As String, Optional strPassword As String = "", Optional OpenSQLiteConnection As Boolean = False) As SQLiteConnection
        Dim SQLiteConn As SQLiteConnection = Nothing
        Try
            SQLiteConn = New SQLiteConnection("Data Source=" & strDatabasefile & If(String.IsNullOrEmpty(strPassword), "", ";Password=" & strPassword), True)
            If OpenSQLiteConnection = True Then SQLiteConn.Open()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return SQLiteConn
    End Function
End Class
