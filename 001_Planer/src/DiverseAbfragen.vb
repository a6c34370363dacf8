' Runs small lookups and commands against the planner's SQL Server database. Each lookup builds a
' connection with MakeNewConnection and a query from module-level settings such as intPARClient
' and intShownYear, passing caller-supplied text as parameters. It reads the reader's result and
' disposes the connection in a Finally block. Most lookups catch every exception and return a
' fallback value (empty string, False or -1), so callers cannot tell a failed query from a missing
' row. ExecuteSQLString and GetSQLDataReader work on a connection the caller passes in; they open
' it only when needed and close it only if they opened it themselves.
Imports System.Data.SqlClient
Module DiverseAbfragen

    ''' <summary>
    ''' Returns an unopened connection built from the module-level server, database, user and
    ''' password values, with a connect timeout of 999 seconds; the caller opens and disposes it.
    ''' </summary>
    Public Function MakeNewConnection() As SqlConnection

        Return New SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connect Timeout=999")

    End Function

    ''' <summary>
    ''' Returns the first column of the first row of tblCynerenClientActual. Returns "" when the
    ''' table is empty or the query fails.
    ''' </summary>
    Public Function GetKundeFromSQL() As String
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        GetKundeFromSQL = ""

        strSQL = "SELECT CynerenKunde FROM dbo.tblCynerenClientActual"
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)

        Try
            Conn_SQL.Open()

            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                ' Only the first row is read, and the value is converted to String implicitly; a
                ' NULL value cannot be converted, so it ends in the Catch block and yields "".
                GetKundeFromSQL = DR_SQL(0)
            Else
                GetKundeFromSQL = ""
            End If

        Catch ex As Exception

            GetKundeFromSQL = ""
        Finally
            Conn_SQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Reports whether the current client's 'ppdiffbuchen' setting in tblFieldValue is set: True
    ''' for any first-row value other than 0, False for 0, for no row, or for any error.
    ''' </summary>
    Public Function CheckDiffBuchen() As Boolean
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        CheckDiffBuchen = False

        strSQL = "SELECT FieldValue FROM dbo.tblFieldValue WHERE [Group] = 'ppdiffbuchen' AND ClientID = " & intPARClient
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)

        Try
            Conn_SQL.Open()

            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                ' The comparison is late-bound, so a text value such as "1" is compared as the
                ' number 1 and gives True, while "0" gives False; text that is not numeric throws
                ' and the Catch block returns False.
                If DR_SQL(0) = 0 Then
                    CheckDiffBuchen = False
                Else
                    CheckDiffBuchen = True
                End If
            Else
                CheckDiffBuchen = False
            End If

        Catch ex As Exception

            CheckDiffBuchen = False
        Finally
            Conn_SQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Counts the absence entries with FehlzeitenID 1 that the given personnel number has in
    ''' intShownYear for the current client.
    ''' </summary>
    Public Function GetKTageJahr(strPersNr As String) As Integer
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        GetKTageJahr = -1

        strSQL = "SELECT COUNT(FehlzeitenID)
                    FROM dbo.[tbl Leistungsbereiche]
                        INNER JOIN dbo.tblFehlzeiten
                            ON [tbl Leistungsbereiche].ClientID = tblFehlzeiten.ClientID
                                AND Besonderheiten = FehlzeitenID
                        INNER JOIN dbo.[tbl Nachkalkulation]
                            INNER JOIN dbo.[tbl Nachk Personal]
                                ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]
                            ON [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year
                                AND [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID
                                AND [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr
                    WHERE (FehlzeitenID = 1)
                            AND ([tbl Nachkalkulation].ClientID = " & intPARClient & ")
                            AND (YEAR(Datum) = " & intShownYear & ")
                    GROUP BY Name
                    HAVING (Name = @PersNr);"

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        ' If(…, "") turns a Nothing argument into an empty string, because AddWithValue needs a
        ' value to send; the same guard is used for every parameter in this module.
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strPersNr, ""))

        Try
            Conn_SQL.Open()

            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                GetKTageJahr = DR_SQL(0)
            Else
                GetKTageJahr = 0
            End If

        Catch ex As Exception

            ' -1 marks a failed query, so callers can tell it apart from a real count of 0.
            GetKTageJahr = -1
        Finally
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks the database function Check_Lohn_Erledigt about the current client, the module-level
    ''' strSavedPersNr and the given date, and returns the opposite of its answer; no row or an
    ''' error gives False.
    ''' </summary>
    Public Function CheckLohnAbgerechnet(aktDate As Date) As Boolean
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strReturn As String = ""

        Dim strMonth As String = MonthName(Month(aktDate), False)
        Dim strYear As String = Year(aktDate)
        ' The date is written into the SQL text in the form produced by
        ' Functions.FormatDateToSQLDate; the personnel number goes in as a parameter.
        strSQL = "SELECT [dbo].[Check_Lohn_Erledigt](" & intPARClient & ",@PersNr,'" & Functions.FormatDateToSQLDate(aktDate) & "')"
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strSavedPersNr, ""))
        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                Dim boolResult As Boolean = DR_SQL.GetValue(0)

                If boolResult = False Then
                    strReturn = True
                Else
                    strReturn = False
                End If
            Else
                strReturn = False
            End If

        Catch ex As Exception
            strReturn = False
        Finally
            ' Setting the result in Finally gives every path, including the Catch block, its value
            ' before the connection is disposed.
            CheckLohnAbgerechnet = strReturn
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' True only when the person's running vacation total in vw_TagesSalden on 31 December of the
    ''' server's current year is below zero; no row or an error gives False.
    ''' </summary>
    Public Function CheckNegativeUrlaub(strPersNr As String) As Boolean
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strReturn As Boolean = False

        ' The year comes from CURRENT_TIMESTAMP on the server, not from intShownYear, so the check
        ' always looks at the current calendar year.
        strSQL = "SELECT [lfdUrlaubSumme]
FROM [dbo].[vw_TagesSalden]
WHERE [PersNr] = @PersNr
      AND [Date] = DATEFROMPARTS(YEAR(CURRENT_TIMESTAMP), 12, 31);
"
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strPersNr, ""))
        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                If DR_SQL(0) < 0 Then
                    strReturn = True
                End If
            Else
                strReturn = False
            End If

        Catch ex As Exception
            strReturn = False
        Finally
            CheckNegativeUrlaub = strReturn
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same check as CheckNegativeUrlaub, applied to the running overtime total on 31 December of
    ''' the server's current year.
    ''' </summary>
    Public Function CheckNegativeUeSTD(strPersNr As String) As Boolean
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strReturn As Boolean = False

        strSQL = "Select [lfdÜStdSumme]
From [dbo].[vw_TagesSalden]
Where [PersNr] = @PersNr
      And [Date] = DATEFROMPARTS(Year(CURRENT_TIMESTAMP), 12, 31);"
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strPersNr, ""))
        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                If DR_SQL(0) < 0 Then
                    strReturn = True
                End If
            Else
                strReturn = False
            End If

        Catch ex As Exception
            strReturn = False
        Finally
            CheckNegativeUeSTD = strReturn
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Finds the UserID whose NTUser equals the Windows login name of the running process and whose
    ''' LastClientID is the current client; -1 when there is no row or the query fails.
    ''' </summary>
    Public Function GetUserIDByNTUser() As Integer
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        GetUserIDByNTUser = -1

        ' The client number is quoted as a text literal and compared with LastClientID in SQL.
        strSQL = "Select UserID From tblUser Where NTUser = @NTUser AND LastClientID = '" & intPARClient & "'"
        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@NTUser", If(Environment.UserName, ""))

        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                ' With several matching users, only the first row returned is used.
                GetUserIDByNTUser = DR_SQL.GetValue(0)
            End If

        Catch ex As Exception
            GetUserIDByNTUser = -1
        Finally
            Conn_SQL.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Maps a personnel number to a UserID by joining tblPersonaldetails to tblUser on NTUser,
    ''' restricted to the current client and to Date.Now.Year rather than intShownYear; -1 when
    ''' nothing matches or on error.
    ''' </summary>
    Public Function GetUserIDByPersNr(strParPersNr As String) As Integer
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        GetUserIDByPersNr = -1

        strSQL = "SELECT        tblUser.UserID
                    FROM            tblUser INNER JOIN
                                             tblPersonaldetails ON tblUser.NTUser = tblPersonaldetails.NTUser
                    WHERE        (tblPersonaldetails.ClientID = '" & intPARClient & "') AND (tblPersonaldetails.Year = '" & Date.Now.Year & "') AND (tblPersonaldetails.[Pers Nr] = @PersNr)"

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strParPersNr, ""))

        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                GetUserIDByPersNr = DR_SQL.GetValue(0)
            End If

        Catch ex As Exception
            GetUserIDByPersNr = -1
        Finally
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the sheet number (Blatt Nr) for a person on a date in intShownYear, searching in two
    ''' steps; "-1" means no sheet was found or the lookup failed.
    ''' </summary>
    Public Function GetBlattNrAtDate(strParPersNr As String, strDate As String) As String
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strReturn As String = ""

        ' The first search keeps only Leistungsbereiche rows whose Besonderheiten is set and is
        ' not 7, and takes the newest row by TimeStamp.
        strSQL = "SELECT TOP (1) [tbl Nachkalkulation].[Blatt Nr]"
        strSQL = strSQL & " FROM [tbl Nachkalkulation]"
        strSQL = strSQL & " INNER JOIN [tbl Leistungsbereiche]"
        strSQL = strSQL & " ON [tbl Nachkalkulation].ProbNr = [tbl Leistungsbereiche].ProbNr"
        strSQL = strSQL & " INNER JOIN dbo.[tbl Nachk Personal]"
        strSQL = strSQL & " ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]"
        strSQL = strSQL & " WHERE ([tbl Nachk Personal].Name = @PersNr)"
        strSQL = strSQL & " AND ([tbl Nachkalkulation].ClientID = '" & intPARClient & "')"
        strSQL = strSQL & " AND ([tbl Nachkalkulation].Year = '" & intShownYear & "')"
        strSQL = strSQL & " AND ([tbl Nachkalkulation].Datum = @Datum)"
        strSQL = strSQL & " AND ([tbl Leistungsbereiche].Year = '" & intShownYear & "')"
        strSQL = strSQL & " AND ([tbl Leistungsbereiche].ClientID = '" & intPARClient & "')"
        strSQL = strSQL & " AND ([tbl Leistungsbereiche].Besonderheiten IS NOT NULL)"
        strSQL = strSQL & " AND ([tbl Leistungsbereiche].[Besonderheiten] <> 7)"
        strSQL = strSQL & " ORDER BY [tbl Nachkalkulation].TimeStamp DESC;"

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strParPersNr, ""))
        Command_SQL.Parameters.AddWithValue("@Datum", If(strDate, ""))

        Try
            Conn_SQL.Open()
            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                DR_SQL.Read()
                strReturn = DR_SQL.GetValue(0)
            Else
                strReturn = -1
            End If
            DR_SQL.Close()
            ' The fallback search drops the Besonderheiten filter and picks the row with the
            ' latest [tbl Nachk Personal].von.
            If strReturn = -1 Then
                strSQL = "SELECT TOP (1) [tbl Nachkalkulation].[Blatt Nr]"
                strSQL = strSQL & " FROM [tbl Nachkalkulation]"
                strSQL = strSQL & " INNER JOIN [tbl Leistungsbereiche]"
                strSQL = strSQL & " ON [tbl Nachkalkulation].ProbNr = [tbl Leistungsbereiche].ProbNr"
                strSQL = strSQL & " INNER JOIN dbo.[tbl Nachk Personal]"
                strSQL = strSQL & " ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]"
                ' GetSingleStringFromSQL takes only SQL text, so here the values are written into
                ' the string with single quotes doubled, and the N prefix keeps the personnel
                ' number as Unicode text.
                strSQL = strSQL & " WHERE ([tbl Nachk Personal].Name = N'" & Replace(strParPersNr, "'", "''") & "')"
                strSQL = strSQL & " AND ([tbl Nachkalkulation].ClientID = '" & intPARClient & "')"
                strSQL = strSQL & " AND ([tbl Nachkalkulation].Year = '" & intShownYear & "')"
                strSQL = strSQL & " AND ([tbl Nachkalkulation].Datum = '" & Replace(strDate, "'", "''") & "')"
                strSQL = strSQL & " AND ([tbl Leistungsbereiche].Year = '" & intShownYear & "')"
                strSQL = strSQL & " AND ([tbl Leistungsbereiche].ClientID = '" & intPARClient & "')"
                strSQL = strSQL & " ORDER BY [tbl Nachk Personal].von DESC;"
                strReturn = GetSingleStringFromSQL(strSQL)
                ' An empty result is turned into "-1", so callers check for a single not-found
                ' value.
                If strReturn = "" Then
                    strReturn = -1
                End If
            End If

        Catch ex As Exception
            strReturn = -1
        Finally
            GetBlattNrAtDate = strReturn
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Only calls RefreshTblOptionals.
    ''' </summary>
    Public Sub CheckTblOptionals()
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strAddSQL As String = ""
        Call RefreshTblOptionals()
    End Sub

    ''' <summary>
    ''' True when the current client has a 'Lohnschalter' row with secondFieldValue
    ''' 'boolMinusZeitkonto' whose FieldValue is 'true' in any letter case; only the existence of
    ''' the row is checked.
    ''' </summary>
    Public Function CheckMinusZeitkonto() As Boolean
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        strSQL = "SELECT *"
        strSQL = strSQL & " FROM dbo.tblFieldValue"
        strSQL = strSQL & " WHERE [Group] = 'Lohnschalter'"
        strSQL = strSQL & " AND ClientID = " & intPARClient & ""
        strSQL = strSQL & " AND secondFieldValue = 'boolMinusZeitkonto'"
        ' LOWER makes "True" and "TRUE" match as well, while a value such as "1" does not match
        ' and gives False.
        strSQL = strSQL & "  AND LOWER(FieldValue) = 'true';"

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)

        Try
            Conn_SQL.Open()

            DR_SQL = Command_SQL.ExecuteReader()

            If DR_SQL.HasRows Then
                DR_SQL.Read()
                CheckMinusZeitkonto = True
            Else
                CheckMinusZeitkonto = False
            End If


        Catch ex As Exception
            CheckMinusZeitkonto = False
        Finally
            Conn_SQL.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs a non-query command on the caller's connection. If the connection was closed it is
    ''' opened here and disposed afterwards; a connection the caller had open stays open. Errors
    ''' appear in a message box and are not thrown again.
    ''' </summary>
    Public Sub ExecuteSQLString(strSQL As String, ConnSQL As SqlConnection)
        ' True means the caller supplied an open connection; the value becomes False once this
        ' method has opened the connection and is then responsible for disposing it.
        Dim blnConnOpend As Boolean = True
        Try

            ' Only the Closed state leads to opening; in any other state the command runs on the
            ' connection as it is.
            If ConnSQL.State.ToString() = "Closed" Then
                ConnSQL.Open()
                blnConnOpend = False
            End If
            Using sqlcmd As New SqlCommand(strSQL, ConnSQL)
                sqlcmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If blnConnOpend = False Then
                ConnSQL.Dispose()
            End If

        End Try

    End Sub
    Public Function CheckTBExists(strVon As String, strBis As String, strPersNr As String) As String
        Dim Conn_SQL As SqlConnection = MakeNewConnection()
        Dim strSQL As String
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader

        Dim strReturn As String = ""
        strSQL = "SELECT DISTINCT"
        ' Style 104 gives dd.mm.yyyy text, and DISTINCT leaves one entry per day even when there
        ' are several sheets on that day.
        strSQL = strSQL & " (CONVERT(CHAR(10), [NK].[Datum], 104))"
        strSQL = strSQL & " FROM [dbo].[tbl Nachkalkulation] AS [NK]"
        strSQL = strSQL & " INNER JOIN [dbo].[tbl Nachk Personal] AS [NKP]"
        strSQL = strSQL & " ON [NKP].[Blatt Nr] = [NK].[Blatt Nr]"
        strSQL = strSQL & " WHERE [NK].[Datum] >= @Von"
        strSQL = strSQL & " AND [NK].[Datum] <= @Bis"
        strSQL = strSQL & " AND [NK].[ClientID] = " & intPARClient & ""
        strSQL = strSQL & " AND [NKP].[Name] = @PersNr"
        strSQL = strSQL & " AND [dbo].[isFehlZeitOrRB]([NK].[ProbNr], [NK].[ClientID], [NK].[Year]) = 0;"

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)
        ' The bounds are sent as text, and SQL Server converts them to the type of the Datum
        ' column, so they must be in a date format the server can parse.
        Command_SQL.Parameters.AddWithValue("@Von", If(strVon, ""))
        Command_SQL.Parameters.AddWithValue("@Bis", If(strBis, ""))
        Command_SQL.Parameters.AddWithValue("@PersNr", If(strPersNr, ""))

        Try
            Conn_SQL.Open()

            DR_SQL = Command_SQL.ExecuteReader()
            If DR_SQL.HasRows Then
                Do While DR_SQL.Read()
                    strReturn = strReturn & DR_SQL.GetValue(0) & ", "
                Loop
                ' Removes the trailing ", ": two rows build "A, B, ", and cutting the last two
                ' characters gives "A, B".
                strReturn = strReturn.Substring(0, strReturn.Length - 2)
            End If


        Catch ex As Exception
            ' On error the method returns the text "False", which callers must tell apart from a
            ' list of dates.
            strReturn = False
        Finally
            CheckTBExists = strReturn
            Conn_SQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the given SQL, or Nothing if opening the connection or running
    ''' the query fails.
    ''' </summary>
    Public Function GetSQLDataReader(strSQL As String, Conn_SQL As SqlConnection, Optional Timeout As Integer = 0) As SqlDataReader
        Dim Command_SQL As SqlCommand
        Dim DR_SQL As SqlDataReader = Nothing
        Dim blnConOpen As Boolean

        ' When this method opens the connection, the reader uses CommandBehavior.CloseConnection,
        ' so closing the reader also closes the connection. A connection that was already open
        ' stays with the caller.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnConOpen = True
            Catch
                ' Exit Function here returns Nothing, the default value of the function result.
                Exit Function
            End Try
        End If

        Command_SQL = New SqlCommand(strSQL, Conn_SQL)

        ' A timeout of 0 or less keeps the command's default timeout.
        If Timeout > 0 Then Command_SQL.CommandTimeout = Timeout
        Try
            DR_SQL = If(blnConOpen, Command_SQL.ExecuteReader(CommandBehavior.CloseConnection), Command_SQL.ExecuteReader())
            Command_SQL.Dispose()
        Catch ex As Exception
        Finally
            ' If this method opened the connection and no reader was created, it disposes the
            ' connection itself, because no reader exists to close it.
            If blnConOpen AndAlso DR_SQL Is Nothing Then
                Conn_SQL.Dispose()
            End If

        End Try

        GetSQLDataReader = DR_SQL
    End Function


End Module
