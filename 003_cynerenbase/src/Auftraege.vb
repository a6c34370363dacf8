Imports System.Data.SqlClient

''' <summary>
''' Work orders (tblAuftragserinnerung). The order status is stored in Status as the FieldIdentity
''' of the client's tblFieldValue row of the group 'Auftragsstatus', whose FieldValue is the status
''' text. Each member opens Conn_SQL when it is closed and closes it again only in that case.
''' </summary>
Public Class Auftraege

    ''' <summary>
    ''' Returns the client's order statuses as "Status|ID" items (FieldValue|FieldIdentity), for
    ''' example "angenommen|2", ordered like SetValues.SetComboSource_Auftragsstatus.
    ''' </summary>
    Public Shared Function GetListAuftragsstatus(ByVal ClientID As Long, ByVal Conn_SQL As SqlConnection) As List(Of String)
        Dim lstReturn As New List(Of String)
        Dim weOpened As Boolean = False
        Dim strSQL As String = "SELECT tblFieldValue.FieldValue, tblFieldValue.FieldIdentity
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])='Auftragsstatus') AND ((tblFieldValue.ClientID)=@ClientID))
        ORDER BY tblFieldValue.FieldValue"
        Try
            If Conn_SQL.State = ConnectionState.Closed Then
                Conn_SQL.Open()
                weOpened = True
            End If
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read
                        lstReturn.Add(Functions.Nz(reader.GetValue(0), "") & "|" & Functions.Nz(reader.GetValue(1), 0))
                    End While
                End Using
            End Using
        Finally
            If weOpened Then Conn_SQL.Close()
        End Try
        Return lstReturn
    End Function

    ''' <summary>
    ''' Returns the status text of one order, or "" when the order or its status is not found.
    ''' </summary>
    Public Shared Function GetAuftragsstatus(ByVal AuftragsErinnID As Long, ByVal Conn_SQL As SqlConnection) As String
        Dim strReturn As String = ""
        Dim weOpened As Boolean = False
        Dim strSQL As String = "SELECT tblFieldValue.FieldValue
        FROM tblAuftragserinnerung INNER JOIN tblFieldValue ON tblAuftragserinnerung.ClientID = tblFieldValue.ClientID AND tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity
        WHERE (tblFieldValue.[Group] = 'Auftragsstatus') AND (tblAuftragserinnerung.AuftragsErinnID = @AuftragsErinnID)"
        Try
            If Conn_SQL.State = ConnectionState.Closed Then
                Conn_SQL.Open()
                weOpened = True
            End If
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.AddWithValue("@AuftragsErinnID", AuftragsErinnID)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then strReturn = Functions.Nz(reader.GetValue(0), "")
                End Using
            End Using
        Finally
            If weOpened Then Conn_SQL.Close()
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Gives the client's orders that have no cost centre yet (VerwKostenstID NULL or 0) the cost
    ''' centre of their section: the order's StraßenID holds the section name
    ''' ([tbl NK Abschnitte].Abschnitt), and the section row holds its cost centre in VerwKostStellID.
    ''' A cost centre chosen by hand is never overwritten.
    ''' </summary>
    Public Shared Sub UpdateKostenstelle(ByVal ClientID As Long, ByVal Conn_SQL As SqlConnection)
        Dim weOpened As Boolean = False
        Dim strSQL As String = "UPDATE tblAuftragserinnerung SET VerwKostenstID = [tbl NK Abschnitte].VerwKostStellID
        FROM tblAuftragserinnerung INNER JOIN [tbl NK Abschnitte] ON tblAuftragserinnerung.ClientID = [tbl NK Abschnitte].ClientID AND tblAuftragserinnerung.StraßenID = [tbl NK Abschnitte].Abschnitt
        WHERE (tblAuftragserinnerung.ClientID = @ClientID) AND (ISNULL(tblAuftragserinnerung.VerwKostenstID, 0) = 0) AND ([tbl NK Abschnitte].VerwKostStellID > 0) AND (ISNULL([tbl NK Abschnitte].IsDeleted, 0) = 0)"
        Try
            If Conn_SQL.State = ConnectionState.Closed Then
                Conn_SQL.Open()
                weOpened = True
            End If
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                cmd.ExecuteNonQuery()
            End Using
        Finally
            If weOpened Then Conn_SQL.Close()
        End Try
    End Sub

End Class
