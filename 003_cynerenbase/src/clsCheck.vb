Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Checks for the login and for folder permissions. Passwords are never compared here: they are
''' stored by the procedure PW_set (see SetValues.SetLoginPassword) and checked by PW_login_adv,
''' which returns the UserID for a valid user name and password and no row otherwise. The SQL
''' members expect an open connection.
''' </summary>
Public Class clsCheck

    ''' <summary>
    ''' True when the folder exists and a probe file can be created in it and deleted again.
    ''' </summary>
    Public Shared Function CheckBerechtigungen(ByVal strPath As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(strPath) OrElse Not Directory.Exists(strPath) Then Return False
            Dim tmp As String = Path.Combine(strPath, "cyneren_check_" & Guid.NewGuid().ToString("N") & ".tmp")
            Using fs As New FileStream(tmp, FileMode.CreateNew, FileAccess.Write, FileShare.None)
            End Using
            File.Delete(tmp)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the UserID for a valid user name and password, else -1 (also on any error).
    ''' </summary>
    Public Shared Function CheckLogin(ByVal Username As String, ByVal Password As String, ByVal Conn_SQL As SqlConnection) As Long
        Dim strSQL As String = "EXECUTE [dbo].[PW_login_adv] @strNTUser = @User, @strPassword = @PW"
        Try
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.AddWithValue("@User", Username & "")
                cmd.Parameters.AddWithValue("@PW", Password & "")
                Dim result = cmd.ExecuteScalar()
                If IsNumeric(result) Then Return CLng(result)
            End Using
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' True when a user of that name, not flagged as deleted, has access to the client.
    ''' </summary>
    Public Shared Function CheckUsername(ByVal Username As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlConnection) As Boolean
        Dim strSQL As String = "SELECT tblUser.UserID
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (tblUser.NTUser = @Username) AND (tblUserClientAccess.ClientID = @ClientID) AND (tblUser.isDeleted = 0)"
        Using cmd As New SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@Username", Username & "")
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                Return rdr.HasRows
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the UserID of the user, not flagged as deleted, whose personnel details of the year
    ''' hold this PIN (RepPin) and who has access to the client; else -1. An empty PIN gives -1.
    ''' </summary>
    Public Shared Function CheckPIN(ByVal PIN As String, ByVal Year As Long, ByVal ClientID As Long, ByVal Conn_SQL As SqlConnection) As Long
        If Len(PIN) = 0 Then Return -1
        Dim strSQL As String = "SELECT tblUser.UserID
        FROM (tblUser INNER JOIN tblPersonaldetails ON tblUser.NTUser = tblPersonaldetails.NTUser) INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (tblPersonaldetails.Year = @Year) AND (tblPersonaldetails.RepPin = @Pin) AND (tblUserClientAccess.ClientID = @ClientID) AND (tblUser.isDeleted = 0)"
        Using cmd As New SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@Pin", PIN)
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then Return CLng(Functions.Nz(rdr.GetValue(0), -1))
            End Using
        End Using
        Return -1
    End Function

End Class
