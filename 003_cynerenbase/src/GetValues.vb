' Static lookup helpers that read single values from the program's SQL Server database, plus a few
' from a SQLite object catalog, the Windows registry and plain string or number conversions.
' Almost every database method builds one SELECT, runs it on a connection the caller supplies,
' reads only the first row and returns a neutral value (empty string, 0 or -1) when no row comes
' back. The methods that run their own commands do not open the connection, so it must already be
' open, except GetClientID, which opens and disposes it itself. Some lookups are delegated to the
' SQL and Functions helpers. getWegegeldID chains several lookups, including GetKunde, and
' GetApplicationTitle writes a default back when nothing is stored.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Public Class GetValues
    Public Shared Function GetBackendPathFromTable(strActBackendPath As String, Conn_SQL As SqlConnection) As String

        ' The passed path is the fallback: it is returned unchanged when the table has no row, the
        ' column is empty or the query throws.
        Dim result As String = strActBackendPath

        Try
            Dim sql As String =
            "SELECT Backendpfad FROM tblDinobClientActual"

            Using cmd As New SqlCommand(sql, Conn_SQL)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    ' Only the first row is read; any further rows of tblDinobClientActual are
                    ' ignored.
                    If rdr.Read() Then
                        Dim path As String = Functions.Nz(rdr("Backendpfad"), Nothing)
                        ' Len returns 0 for Nothing as well as for an empty string, so only a
                        ' non-empty value replaces the default.
                        If Len(path) > 0 Then result = path
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Im Fehlerfall einfach Default-Backendpfad zurückgeben
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Reads the stored default order text for a client and database object through
    ''' Functions.GetFieldValue and returns the first entry, or an empty string when the list is
    ''' empty or the lookup throws.
    ''' </summary>
    Public Shared Function GetDefaultOrderText(lngClientID As Long, DBObjectID As Long, Conn_SQL As SqlConnection) As String

        Dim strReturn As String = ""
        Try
            Dim paths As List(Of String)
            ' The caller's connection stays open, so it can still be used after this call.
            paths = Functions.GetFieldValue("", "", lngClientID, DBObjectID, "", "ValtaRel_DefaultOrderText", "", "", Conn_SQL)
            If paths.Count > 0 Then
                strReturn = paths(0)
            End If
        Catch ex As Exception

        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Looks up a client's description by its numeric ID; the ID is concatenated into the statement
    ''' and the single-value read is left to SQL.GetSingleStringFromSQL.
    ''' </summary>
    Public Shared Function GetClientName(lngClientID As Long, Conn_SQL As SqlConnection) As String
        Dim strSQL As String = "SELECT ClientDescription FROM dbo.tblClient WHERE ClientID = " & lngClientID
        Return SQL.GetSingleStringFromSQL(strSQL, Conn_SQL, 0)
    End Function

    ''' <summary>
    ''' Maps a German month name to its number, ignoring case with an ordinal comparison: "mai"
    ''' gives 5 and "MÄRZ" gives 3. Abbreviations or other spellings such as "Maerz" match nothing
    ''' and give -1.
    ''' </summary>
    Public Shared Function GetMonthStringToNumber(ByVal monthString As String) As Integer

        Dim monthNames As String() = {"Januar", "Februar", "März", "April", "Mai", "Juni", "Juli", "August", "September", "Oktober", "November", "Dezember"}

        For i As Integer = 0 To monthNames.Length - 1
            If String.Equals(monthNames(i), monthString, StringComparison.OrdinalIgnoreCase) Then
                ' The array index is zero-based, so the found index plus one is the calendar
                ' month, e.g. index 11 for Dezember gives 12.
                Return i + 1
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Finds the FuGID for a Kennzeichen value within one client and year; the result comes back as
    ''' a string, not a number.
    ''' </summary>
    Public Shared Function GetFuGID(strKennzeichen As String, lngClientID As Long, lngYear As Long, Conn_SQL As SqlConnection) As String
        ' Single quotes in the Kennzeichen are doubled so the value stays one SQL string literal,
        ' e.g. O'X becomes O''X.
        Dim strSQL As String = "SELECT FuGID FROM tblFahrzeugeundGeräte WHERE ClientID = " & lngClientID & " AND Year=" & lngYear & " AND Kennzeichen='" & Replace(strKennzeichen, "'", "''") & "'"
        Return SQL.GetSingleStringFromSQL(strSQL, Conn_SQL, 0)
    End Function

    ''' <summary>
    ''' Reverse of GetFuGID: reads the Kennzeichen stored for one FugID, with no client or year
    ''' filter.
    ''' </summary>
    Public Shared Function GetKennzeichen(FuGID As Long, Conn_SQL As SqlConnection) As String
        Return SQL.GetSingleStringFromSQL("SELECT Kennzeichen FROM tblFahrzeugeundGeräte WHERE FugID=" & FuGID & "", Conn_SQL, 0)
    End Function

    ''' <summary>
    ''' Reads the Fahrzeugbeschreibung column for one FugID through SQL.GetSingleStringFromSQL.
    ''' </summary>
    Public Shared Function GetFahrzeugbeschreibung(FuGID As Long, Conn_SQL As SqlConnection, Optional ReturnAlsoBeschreibung As Boolean = False) As String
        Return SQL.GetSingleStringFromSQL("SELECT Fahrzeugbeschreibung FROM tblFahrzeugeundGeräte WHERE FugID=" & FuGID & "", Conn_SQL, 0)
    End Function

    ''' <summary>
    ''' Converts a time span into decimal hours rounded to Rounding places (two by default): 1 h 20
    ''' min is 80 / 60 = 1.3333… and returns 1.33, while 1 h 45 min returns 1.75. Math.Round on a
    ''' Double rounds midpoints to the even digit, and any exception yields 0.
    ''' </summary>
    Public Shared Function GetDeziStunden(span As TimeSpan, Optional Rounding As Integer = 2) As Decimal

        Try
            Dim hide As Decimal = CDec(Math.Round(span.TotalMinutes / 60, Rounding))
            Return hide
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reads Bundesland from tblDinobClientActual without a filter, the same table that
    ''' GetBackendPathFromTable and GetKunde read.
    ''' </summary>
    Public Shared Function GetClientBundesland(Conn_SQL As SqlConnection) As String
        Return SQL.GetSingleStringFromSQL("SELECT Bundesland FROM tblDinobClientActual",
                                         Conn_SQL, 0)
    End Function

    ''' <summary>
    ''' Resolves a client name to its ClientID, taking the row with the lowest FirstYear when
    ''' several rows share the name, and returns 0 when none matches or anything fails.
    ''' </summary>
    Public Shared Function GetClientID(ByVal strClientName As String, Conn_SQL As SqlClient.SqlConnection) As Integer
        Dim strReturn As String = ""
        Dim strSQL As String = "SELECT TOP (1) ClientID FROM dbo.tblClient WHERE Client = @Client ORDER BY FirstYear"
        Dim cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
        ' A Nothing name is sent as an empty string rather than as a null parameter value.
        cmd.Parameters.AddWithValue("@Client", If(strClientName, ""))
        Dim rdr As SqlClient.SqlDataReader
        Try
            ' This method opens the connection itself, so it expects a closed one; opening a
            ' connection that is already open throws, and the Catch turns that into 0.
            Conn_SQL.Open()
            rdr = cmd.ExecuteReader
            If rdr.HasRows Then
                rdr.Read()
                ' The value is held in a String and only converted by CInt in Finally, e.g.
                ' ClientID 12 becomes "12" and then 12.
                strReturn = rdr(0)
            Else
                strReturn = 0
            End If
        Catch ex As Exception
            strReturn = 0
        Finally
            ' Assigning to the function name in Finally sets the return value on every path,
            ' including after an exception.
            GetClientID = CInt(strReturn)
            ' The connection is disposed here in every case, so the caller cannot use it again
            ' after this call.
            Conn_SQL.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Reads DinobKunde from the first row of tblDinobClientActual; with no row the result is an
    ''' empty string. Unlike GetBackendPathFromTable, it lets exceptions reach the caller.
    ''' </summary>
    Public Shared Function GetKunde(Conn_SQL As SqlConnection) As String

        Dim strReturn As String = ""

        Dim strSQL As String = "SELECT DinobKunde
        FROM tblDinobClientActual"

        Using cmd As New SqlCommand(strSQL, Conn_SQL)

            Using rdr As SqlDataReader = cmd.ExecuteReader
                If rdr.Read Then
                    strReturn = rdr.GetValue(0)
                End If
            End Using

        End Using

        Return CType(strReturn, String)

    End Function

    ''' <summary>
    ''' Returns NameVorname for a PersNr within one year and client; PersNr goes in as a parameter,
    ''' while year and client ID are concatenated as numbers.
    ''' </summary>
    Public Shared Function GetPersName(
        ByVal PersNr As String, lngYear As Long, lngClientID As Long,
        Conn_SQL As SqlClient.SqlConnection) As String
        Dim strSQL As String
        Dim strReturn As String = ""
        strSQL = "SELECT vw_Personaldaten.NameVorname
        FROM vw_Personaldaten
        WHERE vw_Personaldaten.PersNr=@PersNr AND Year=" & lngYear & " AND ClientID=" & lngClientID & ""
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@PersNr", If(PersNr, ""))
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    ' Functions.Nz is given "" as the replacement value for the name column.
                    strReturn = Functions.Nz(rdr.GetValue(0), "")
                End If
            End Using
        End Using
        Return strReturn
    End Function

    ''' <summary>
    ''' Maps a UserID to its PersID in vw_Personaldaten for one client and year; 0 means no matching
    ''' row.
    ''' </summary>
    Public Shared Function GetPersID(UserID As Long, ClientID As Long, Year As Long,
                                     Conn_SQL As SqlClient.SqlConnection) As Long
        Dim lngReturn As Long = 0
        Dim strSQL As String = "SELECT PersID FROM vw_Personaldaten WHERE UserID=" & UserID & " and Year=" & Year & " and ClientID=" & ClientID & ""
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using
        GetPersID = lngReturn
    End Function
    ''' <summary>
    ''' Performs the same lookup as GetPersID but is keyed by PersNr, which is passed as a
    ''' parameter; returns 0 when nothing matches.
    ''' </summary>
    Public Shared Function GetPersIDFromPersNr(PersNr As String, ClientID As Long, Year As Long,
                                               Conn_SQL As SqlClient.SqlConnection) As Long
        Dim lngReturn As Long = 0
        Dim strSQL As String =
            "SELECT PersID FROM vw_Personaldaten WHERE PersNr=@PersNr and Year=" & Year & " and ClientID=" & ClientID & ""

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@PersNr", If(PersNr, ""))

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using

        End Using

        Return lngReturn
    End Function


    ''' <summary>
    ''' Returns the PersNr for a UserID in one client and year, or an empty string when there is no
    ''' row.
    ''' </summary>
    Public Shared Function GetPersNr(UserID As Long, ClientID As Long, Year As Long,
                                     Conn_SQL As SqlConnection) As String
        Dim strReturn As String = ""
        Dim strSQL As String = "SELECT PersNr FROM vw_Personaldaten WHERE UserID=" & UserID & " and Year=" & Year & " and ClientID=" & ClientID & ""
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    strReturn = CStr(rdr.GetValue(0))
                End If
            End Using
        End Using

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the NTUser login for a UserID in one client and year; all three keys are parameters,
    ''' with client and year typed as Int.
    ''' </summary>
    Public Shared Function GetPersNTUser(UserID As Long, ClientID As Long, Year As Long,
                                         Conn_SQL As SqlConnection) As String
        Dim strReturn As String = ""
        Dim strSQL As String =
            "SELECT NTUser FROM vw_Personaldaten WHERE UserID=@UserID and Year=@Year and ClientID=@ClientID"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)

            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year
            cmd.Parameters.AddWithValue("@UserID", UserID)

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                If rdr.Read Then
                    strReturn = CStr(rdr.GetValue(0))
                End If

            End Using

        End Using

        Return strReturn

    End Function

    ''' <summary>
    ''' Performs the same parameterised lookup as GetPersNTUser but reads NameVorname instead.
    ''' </summary>
    Public Shared Function GetPersNameVorname(UserID As Long, ClientID As Long, Year As Long,
                                              Conn_SQL As SqlConnection) As String
        Dim strReturn As String = ""
        Dim strSQL As String =
            "SELECT NameVorname FROM vw_Personaldaten WHERE UserID=@UserID AND Year=@Year AND ClientID=@ClientID"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)

            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year
            cmd.Parameters.AddWithValue("@UserID", UserID)

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                If rdr.Read Then
                    strReturn = CStr(rdr.GetValue(0))
                End If

            End Using

        End Using

        Return strReturn

    End Function

    ''' <summary>
    ''' Overload of GetPersNr keyed only by PersID, so no client or year filter applies; returns an
    ''' empty string when the ID is unknown.
    ''' </summary>
    Public Shared Function GetPersNr(PersID As Long, Conn_SQL As SqlClient.SqlConnection) As String
        Dim strSQL As String
        Dim strReturn As String = ""
        strSQL =
            "SELECT vw_Personaldaten.PersNr
        FROM vw_Personaldaten
        WHERE (((vw_Personaldaten.PersID)=@PersID))"
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@PersID", PersID)

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    strReturn = CStr(rdr.GetValue(0))
                End If
            End Using
        End Using
        Return strReturn
    End Function

    ''' <summary>
    ''' Maps a STRABS_NR to its NKAbschnittID for a client; returns 0 when none exists.
    ''' </summary>
    Public Shared Function GetNKAbschnittsIDByStrabsNr(StrabsNr As String, ClientID As Long,
                                                       Conn_SQL As SqlConnection) As Long
        Dim lngReturn As Long = 0
        Dim strSQL As String = "SELECT NKAbschnittID FROM [tbl NK Abschnitte] WHERE STRABS_NR=@StrabsNr AND ClientID=" & ClientID & ""
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@StrabsNr", If(StrabsNr, ""))
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using
        Return lngReturn
    End Function
    ''' <summary>
    ''' Maps a ProbNr to its LBID in [tbl Leistungsbereiche] for one client and year; returns 0 when
    ''' none exists.
    ''' </summary>
    Public Shared Function GetLBIDByProbNr(ProbNr As String, ClientID As Long, Year As Long,
                                           Conn_SQL As SqlConnection) As Long
        Dim lngReturn As Long = 0
        Dim strSQL As String = "SELECT LBID FROM [tbl Leistungsbereiche] WHERE ProbNr=@ProbNr AND Year=" & Year & " AND ClientID=" & ClientID & ""
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@ProbNr", If(ProbNr, ""))
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using
        Return lngReturn
    End Function

    ''' <summary>
    ''' Counts a client's object notes and returns the count as text, e.g. 12 notes give "12". COUNT
    ''' always yields one row, so a client without notes gives "0".
    ''' </summary>
    Public Shared Function GetObjectNotesCount(lngClientID As Long, Conn_SQL As SqlConnection) As String
        Dim lngReturn As Long = 0
        Dim strSQL As String =
            "SELECT COUNT(ObjectNotesID) AS Expr1
        FROM tblObjectNotes
        WHERE (ClientID = @ClientID)"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using

        Return CStr(lngReturn)
    End Function

    ''' <summary>
    ''' Finds the UserID for a login name only when that user has an access row for the client; a
    ''' user without access to the client gives 0.
    ''' </summary>
    Public Shared Function GetUserID(strUsername As String, lngClientID As Long, Conn_SQL As SqlConnection) As Long

        Dim lngReturn As Long = 0

        Dim strSQL As String =
            "SELECT tblUserClientAccess.UserID
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (tblUser.NTUser = @Username) AND (tblUserClientAccess.ClientID = @ClientID)"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID
            cmd.Parameters.AddWithValue("@Username", strUsername)

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using

        Return lngReturn
    End Function

    ''' <summary>
    ''' Builds initials from a user name. It splits at spaces first, otherwise at dots, and takes
    ''' the upper-cased first letter of the first two parts. "ab cd" and "ab.cd" both give "AC",
    ''' "abc" gives "A", and any third part is ignored.
    ''' </summary>
    Public Shared Function GetUserKuerzel(Username As String) As String

        Dim strReturn As String

        Dim arr() As String = Split(Username, " ")
        Dim Pers As String = ""

        ' Two consecutive spaces produce an empty second part, so "ab  cd" gives only "A".
        If arr.Length > 1 Then
            strReturn = Left(arr(0), 1).ToUpper & Left(arr(1), 1).ToUpper
        Else
            ' Reached only when there was no space, so a name containing both separators is always
            ' split at spaces.
            arr = Split(Username, ".")

            If arr.Length > 1 Then
                strReturn = Left(arr(0), 1).ToUpper & Left(arr(1), 1).ToUpper
            Else
                strReturn = Left(arr(0), 1).ToUpper
            End If

        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the NTUser of a UserID from tblUser, or an empty string when the ID is unknown.
    ''' </summary>
    Public Shared Function GetNTUser(lngUserID As Long, Conn_SQL As SqlConnection) As String
        Dim strReturn As String = ""
        Dim strSQL As String =
            "SELECT tblUser.NTUser
        FROM tblUser
        WHERE (UserID = @UserID)"
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@UserID", lngUserID)
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    strReturn = CType(rdr.GetValue(0), String)
                End If
            End Using
        End Using
        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the ID of the tblUserClientAccess row linking a user to a client, or 0 when the user
    ''' has no access to that client.
    ''' </summary>
    Public Shared Function GetUserClientAccessID(UserID As Long, lngClientID As Long, Conn_SQL As SqlConnection) As Long
        Dim lngReturn As Long = 0
        Dim strSQL As String =
            "SELECT tblUserClientAccess.UserClientAccessID
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        WHERE (tblUser.UserID = @UserID) AND (tblUserClientAccess.ClientID = @ClientID)"
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            cmd.Parameters.AddWithValue("@UserID", UserID)
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    lngReturn = CLng(rdr.GetValue(0))
                End If
            End Using
        End Using

        Return lngReturn
    End Function

    ''' <summary>
    ''' Returns the application title stored for a client, defaulting to "DINOB".
    ''' </summary>
    Public Shared Function GetApplicationTitle(ClientID As Long, Conn_SQL As SqlConnection) As String
        Dim strReturn As String = "DINOB"

        Dim lstStrReturn = Functions.GetFieldValue("", "", ClientID, "", "", "ValtaRel_ApplicationTitle", "", "", Conn_SQL)

        If lstStrReturn.Count > 0 Then
            strReturn = lstStrReturn(0)
        Else
            ' When nothing is stored, the default is written back through Functions.SetFieldValue,
            ' so later calls find a stored value instead of writing again.
            Functions.SetFieldValue("", strReturn, ClientID, "", "", "ValtaRel_ApplicationTitle", "", "", Conn_SQL)
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Chooses a client for a user: first the LastClientID stored in tblUser, otherwise a client
    ''' the user has access to, otherwise -1.
    ''' </summary>
    Public Shared Function GetClientIDByUserID(UserID As Long, Conn_SQL As SqlConnection) As Long

        Dim lngReturn As Long = -1

        Dim strSQL As String = "SELECT LastClientID FROM tblUser WHERE UserID=@UserID"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)

            cmd.Parameters.AddWithValue("@UserID", UserID)

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                If rdr.Read Then
                    ' -1 means "not found". A missing user row, a null LastClientID (passed to Nz
                    ' with -1 as replacement) and a stored -1 all lead to the fallback below.
                    lngReturn = CLng(Functions.Nz(rdr("LastClientID"), -1))
                End If

            End Using

        End Using

        If lngReturn = -1 Then

            ' The fallback uses the first access row the reader returns; the query sets no order
            ' among several such rows.
            strSQL = "SELECT ClientID FROM tblUserClientAccess WHERE UserID=@UserID"

            Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)

                cmd.Parameters.AddWithValue("@UserID", UserID)

                Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                    If rdr.Read Then
                        lngReturn = CLng(Functions.Nz(rdr("ClientID"), -1))
                    End If

                End Using

            End Using

        End If

        Return lngReturn

    End Function

    ''' <summary>
    ''' Finds the LastClientID of the non-deleted user whose personnel record for the given year
    ''' carries this RepPin, matching user and personnel data by NTUser; returns -1 when none
    ''' matches.
    ''' </summary>
    Public Shared Function GetClientIDByPIN(PIN As String, Year As Long, Conn_SQL As SqlConnection) As Long

        Dim lngReturn As Long = -1

        Dim strSQL As String =
            "SELECT tblUser.LastClientID
        FROM tblUser INNER JOIN tblPersonaldetails ON tblUser.NTUser = tblPersonaldetails.NTUser
        WHERE (((tblPersonaldetails.Year)=@Year) AND ((tblPersonaldetails.RepPin)=@Pin) AND ((tblUser.isDeleted)=0))"

        Using cmd As New SqlClient.SqlCommand(strSQL, Conn_SQL)

            cmd.Parameters.AddWithValue("@Pin", PIN)
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year

            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                If rdr.Read Then
                    lngReturn = CLng(Functions.Nz(rdr("LastClientID"), -1))
                End If

            End Using

        End Using

        Return lngReturn

    End Function

    ''' <summary>
    ''' Binds to the frontend database in the given folder as a COM object through
    ''' Marshal.BindToMoniker. It tries dinob_Fe.accdb, then .accde, then .mde, and uses the first
    ''' file that exists.
    ''' </summary>
    Public Shared Function GetAccessObject(ByVal strFrontendPath As String) As Object
        Dim objAccess As Object = Nothing
        Dim strReturn As String = strFrontendPath
        Try
            'accdb
            If (IO.File.Exists(strReturn & "\dinob_Fe.accdb")) Then
                objAccess = Marshal.BindToMoniker(strReturn & "\dinob_Fe.accdb")
                Return objAccess
            End If
            'accde
            If (IO.File.Exists(strReturn & "\dinob_Fe.accde")) Then
                objAccess = Marshal.BindToMoniker(strReturn & "\dinob_Fe.accde")
                Return objAccess
            End If
            'mde
            If (IO.File.Exists(strReturn & "\dinob_Fe.mde")) Then
                objAccess = Marshal.BindToMoniker(strReturn & "\dinob_Fe.mde")
            End If
        Catch ex As Exception
        End Try
        ' Nothing is returned when none of the three files exists or binding throws.
        Return objAccess
    End Function

    ''' <summary>
    ''' Decides which WegegeldID to book for a person on a date and ProbNr, returning 0 whenever
    ''' none may be booked.
    ''' </summary>
    Public Shared Function getWegegeldID(
        intPersID As Integer,
        intClientID As Integer,
        datDate As Date,
        strProbNr As String,
        Conn_SQL As SqlConnection) As Integer

        Dim strSQL As String = "SELECT [Pers Nr] FROM [dbo].[tbl Personaldaten] WHERE [PersID] = " & intPersID & ""
        ' PersNr is fetched through the integer helper and converted to text, e.g. 1042 becomes
        ' "1042" for the string comparisons below.
        Dim strPersNr As String = CStr(SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0))

        strSQL = "SELECT [WegegeldID]"
        strSQL += " FROM [dbo].[tblWegegeldPersonal]"
        strSQL += " WHERE [Pers Nr] = '" & strPersNr & "'"
        strSQL += " AND [ClientID] = " & intClientID & ";"

        ' The person's WegegeldID for this client; a value of 0 or less means none is set, and the
        ' method then returns 0.
        Dim intWegeId As Integer = SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0)

        If intWegeId > 0 Then
            'Gesonderte Regeln für diesen Kunden:
            If GetKunde(Conn_SQL) = "Landkreis Privovia" Then
                If strProbNr = "14" Or strProbNr = "27" Then
                    Return 0
                End If
            End If

            ' Checks that the ProbNr exists for this client in the year of datDate and that its
            ' Besonderheit is neither of Typ 'Fehlzeit' nor ID 7. The LEFT JOIN together with the
            ' IS NULL branches lets a ProbNr without any Besonderheit pass. IF EXISTS yields
            ' exactly 1 or 0.
            strSQL = "IF EXISTS"
            strSQL += " (SELECT [ProbNr]"
            strSQL += " FROM [dbo].[tbl Leistungsbereiche]"
            strSQL += " LEFT JOIN [tblBesonderheiten]"
            strSQL += " ON ([tbl Leistungsbereiche].[ClientID] = [tblBesonderheiten].[ClientID])"
            strSQL += " AND ([tbl Leistungsbereiche].[Besonderheiten] = [tblBesonderheiten].[BesonderheitenID])"
            strSQL += " WHERE [tbl Leistungsbereiche].[ProbNr] = '" & Replace(strProbNr, "'", "''") & "'"
            strSQL += " AND ([tblBesonderheiten].[Typ] <> 'Fehlzeit'"
            strSQL += " OR [tblBesonderheiten].[Typ] IS NULL)"
            strSQL += " AND ([tblBesonderheiten].[BesonderheitenID] <> 7"
            strSQL += " OR ([tblBesonderheiten].[BesonderheitenID]) IS NULL)"
            strSQL += " AND [tbl Leistungsbereiche].[ClientID] = " & intClientID
            strSQL += " AND [tbl Leistungsbereiche].[Year] = YEAR('" & Functions.FormatDateToSQLDate(datDate) & "'))"
            strSQL += " SELECT 1; ELSE SELECT 0;"

            If SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0) = 1 Then
                ' Looks for a WegegeldID already booked for this person on the same date in any
                ' sheet of the client; [Name] in [tbl Nachk Personal] is compared with the PersNr
                ' text.
                strSQL = "SELECT [tbl Nachk Personal].[WegegeldID]"
                strSQL += " FROM [tbl Nachkalkulation]"
                strSQL += " INNER JOIN [tbl Nachk Personal]"
                strSQL += " ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]"
                strSQL += " WHERE [tbl Nachk Personal].[WegegeldID] > 0"
                strSQL += " AND [tbl Nachkalkulation].[Datum] = '" & Functions.FormatDateToSQLDate(datDate) & "'"
                strSQL += " AND [tbl Nachk Personal].[Name] = '" & strPersNr & "'"
                strSQL += " AND [tbl Nachkalkulation].[ClientID] = " & intClientID & ";"

                Dim intExistingWegeId As Integer = SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0)

                ' Worked case: PersNr 1042 with WegegeldID 5 and a qualifying ProbNr gets 5 on the
                ' first sheet of a day. Once a sheet for that day holds a WegegeldID for 1042,
                ' later calls for the same date return 0.
                If intExistingWegeId > 0 Then
                    Return 0 ' Doppeltes Wegegeld vermeiden
                Else
                    Return intWegeId
                End If
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Formats a number with the current culture's group separator and no decimals, e.g. 1234567.4
    ''' gives "1.234.567" under German settings and "1,234,567" under US English. On an exception,
    ''' the number is returned through implicit conversion to String.
    ''' </summary>
    Public Shared Function GetThousendPoint(Value As Double) As String
        Try
            Return Value.ToString("N0")
        Catch ex As Exception
            Return Value
        End Try
    End Function

    ''' <summary>
    ''' Reads ObjectTitle for a DBObjectID from the SQLite catalog. The function has no As clause,
    ''' so its declared type is Object although it returns a String, which is empty when the ID is
    ''' unknown.
    ''' </summary>
    Public Shared Function GetObjectTitle(DBObjectID As Long, Conn_SQLite As SQLiteConnection)
        Dim strReturn As String = ""
        Dim strSQL As String =
            "SELECT ObjectTitle
        FROM tblDBObject
        WHERE (((DBObjectID)=@ObjectID))"
        Using cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            cmd.Parameters.AddWithValue("@ObjectID", DBObjectID)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    strReturn = CType(Functions.Nz(rdr("ObjectTitle"), ""), String)
                End If
            End Using
        End Using
        Return strReturn
    End Function

    ''' <summary>
    ''' Performs the same SQLite lookup as GetObjectTitle but reads ObjectMenuDescription.
    ''' </summary>
    Public Shared Function GetObjectMenuDescription(DBObjectID As Long, Conn_SQLite As SQLiteConnection)
        Dim strReturn As String = ""
        Dim strSQL As String =
            "SELECT ObjectMenuDescription
        FROM tblDBObject
        WHERE (((DBObjectID)=@ObjectID))"
        Using cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            cmd.Parameters.AddWithValue("@ObjectID", DBObjectID)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    strReturn = CType(Functions.Nz(rdr("ObjectMenuDescription"), ""), String)
                End If
            End Using
        End Using
        Return strReturn
    End Function

    ''' <summary>
    ''' Describes the Windows version from the registry as "&lt;ProductName&gt; (Build:
    ''' &lt;CurrentBuild&gt;)". It falls back to Environment.OSVersion.VersionString when the key
    ''' cannot be opened or reading throws.
    ''' </summary>
    Public Shared Function GetWindowsVersion() As String
        Try
            Using rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion")
            If rkey IsNot Nothing Then
                Dim productName As String = rkey.GetValue("ProductName", "Unbekannt").ToString()
                Dim releaseId As String = rkey.GetValue("ReleaseId", "").ToString()
                Dim build As String = rkey.GetValue("CurrentBuild", "").ToString()

                ' Seit Windows 11 steht in ProductName noch "Windows 10"
                ' daher müssen wir uns den build-Code näher anschauen
                Dim buildNumber As Integer = 0
                ' Example: CurrentBuild 22631 gives "Windows 11 (Build: 22631)", while 19045 or a
                ' non-numeric build keeps the ProductName from the registry.
                If Integer.TryParse(build, buildNumber) AndAlso CInt(build) >= 22000 Then
                    productName = "Windows 11"
                End If
                ' Rückgabewert mit Build-Nummer formatieren
                Return $"{productName} (Build: {build})"
            End If
            End Using

            ' Falls etwaig nicht das Richtige gefunden wurde
        Catch ex As Exception
            ' Im Fehlerfall haben wir wahrscheinlich etwaig nicht die entsprechenden rechte um auf den Rechner zuzugreifen, oder
            ' der einsetzende Systemadministrator hat die BasisSW angepasst und es funktioniert dann etwaig nicht mehr richtig
            ' in diesem Sinne der kleinste gemeinsame Nenner
            Return Environment.OSVersion.VersionString
        End Try
        ' Reached only when the registry key could not be opened and OpenSubKey returned Nothing.
        Return Environment.OSVersion.VersionString
    End Function

End Class
