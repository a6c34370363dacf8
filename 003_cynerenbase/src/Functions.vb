' Shared helper routines for a desktop database client. They substitute values for Null or empty
' input, format dates for SQL and for German display, test files and network folders with a time
' limit, and find, read and rewrite ini settings. They also read and write rows of tblFieldValue
' and look up permissions. The tblFieldValue methods follow one pattern: each non-empty optional
' argument becomes an AND condition, text is quoted with doubled apostrophes, and numbers pass
' through SqlInteger. The connection is opened only when its state is Closed, and then closed
' again, so callers may pass it open or closed. ReadIni and WriteIniValue normalise keys the same
' way, so a value written by one is found by the other.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Functions

    ''' <summary>
    ''' Hand-off fields between FileExistsWithTimeOut_OLD and its worker thread. The caller sets the
    ''' path fields and resets m_Exists before starting the thread, and the worker (CallFileExists
    ''' or CallDirectoryExists) writes the result back into m_Exists. Being Shared, one set of
    ''' fields serves every call.
    ''' </summary>
    Private Shared m_File As String = String.Empty
    Private Shared m_Directory As String = String.Empty
    Private Shared m_Exists As Boolean = False
    ''' <summary>
    ''' Holds the worker thread most recently started by FileExistsWithTimeOut_OLD; it is aborted
    ''' after the timed wait.
    ''' </summary>
    Private Shared m_Thread As System.Threading.Thread

    ' Gibt einen Wert zurück oder ein Ersatzwert. Prüft zuerst auf NULL und leere Zeichenketten
    Public Shared Function Nz(Value As Object, Optional DefaultValue As Object = Nothing) As Object

        ' Nothing, DBNull and a zero-length string all count as missing, so Nz("", "x") returns
        ' "x" and Nz(DBNull.Value, "") returns "". Any other value is returned unchanged as
        ' Object; callers such as GetFieldValue rely on implicit conversion to String.
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Len(Value) = 0 Then
            Nz = DefaultValue
        Else
            Nz = Value
        End If

    End Function

    ' Überprüfe, ob Datei vorhanden ist
    Public Shared Function FileExistsFast(ByVal Path As Object, ByVal File As Object) As Boolean

        ' Any exception, such as a missing folder, an invalid pattern or denied access, ends in
        ' this False.
        Dim errorReturn As Boolean = False

        Try
            ' Both arguments are Object and are converted implicitly to String for the blank
            ' check, so Nothing or whitespace in either one gives False without touching the disk.
            If String.IsNullOrWhiteSpace(Path) OrElse String.IsNullOrWhiteSpace(File) Then
                Return False
            End If
            ' File is used as a search pattern, so wildcards such as "*.xlsx" work; Any stops at
            ' the first match instead of listing the whole folder.
            FileExistsFast = Directory.EnumerateFiles(Path, File).Any
        Catch
            Return errorReturn
        End Try

    End Function

    ''' <summary>
    ''' Returns True when BackendPath is reachable and, on request, when a file can be written next
    ''' to it; every failure, including a timeout or an exception, yields False.
    ''' </summary>
    Public Shared Function CheckBackend(BackendPath As String, Optional boolCheckAuthorizion As Boolean = False) As Boolean

        Try
            'Exists Datei
            If String.IsNullOrWhiteSpace(BackendPath) Then Return False
            ' The empty first argument makes FileExistsWithTimeOut test BackendPath as a
            ' directory, waiting at most 5000 ms, so an unreachable network share returns False
            ' instead of blocking the caller.
            If Not FileExistsWithTimeOut("", BackendPath, 5000) Then
                Return False
            End If
            ' Without the authorisation check, reachability alone is enough.
            If Not boolCheckAuthorizion Then Return True

            'Prüfen, ob man die Datei auch nutzen darf
            Dim folder As String = Path.GetDirectoryName(BackendPath)
            ' When the parent folder cannot be determined or does not exist, no write test is made
            ' and the result stays True.
            If String.IsNullOrWhiteSpace(folder) OrElse Not Directory.Exists(folder) Then
                Return True
            End If
            ' Probe name = last path segment + "_tmp_" + a GUID in "N" format (32 hex digits, no
            ' hyphens), e.g. "\\srv\data\Backend" gives "\\srv\data\Backend_tmp_<32 hex>.tmp" in
            ' "\\srv\data". The GUID keeps parallel callers from colliding.
            Dim tmp As String = Path.Combine(folder, Path.GetFileName(BackendPath) & "_tmp_" & Guid.NewGuid().ToString("N") & ".tmp")
            Try
                ' CreateNew fails if the name exists. Creating and at once closing an empty file
                ' proves write permission in the folder, and the probe is deleted straight away.
                ' An error from either creation or deletion returns False.
                Using fs As New FileStream(tmp, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                End Using
                File.Delete(tmp)
                Return True
            Catch
                Return False
            End Try
        Catch
        End Try

        ' Reached only when the outer Try throws.
        Return False

    End Function

    ''' <summary>
    ''' True only for text in exactly "dd.MM.yyyy" form with two-digit day and month, whose year is
    ''' at least FirstYear. A one-digit day or month fails, and with the default a year before 2000
    ''' fails. Nothing makes TryParseExact return False.
    ''' </summary>
    Public Shared Function IsDateCyneren(inputDate As String, Optional FirstYear As Long = 2000) As Boolean
        Dim parsedDate As DateTime

        Try
            If DateTime.TryParseExact(inputDate, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
                If parsedDate.Year >= FirstYear Then
                    Return True
                End If
            End If
            Return False
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Turns date text into the unseparated yyyyMMdd form; empty or unparsable text gives "".
    ''' </summary>
    Public Shared Function FormatStringToSQLDate(dateD As String) As String
        Dim FormatToSQLDate As String = ""
        'Datum eintrag überprüfen und Formatieren
        If Len(dateD) > 0 Then
            ' IsDate and the implicit conversion below both read the text under the current
            ' culture, so under German settings "dd.MM.yyyy" input is understood and comes out as
            ' yyyyMMdd.
            If IsDate(dateD) Then
                Dim dateTmp As Date = dateD
                FormatToSQLDate = Format(dateTmp, "yyyyMMdd")
            End If
        End If

        Return FormatToSQLDate
    End Function

    ''' <summary>
    ''' yyyyMMdd carries no separators, which SQL Server reads the same whatever its language or
    ''' date-format setting.
    ''' </summary>
    Public Shared Function FormatDateToSQLDate(dateD As Date) As String
        Dim FormatToSQLDate As String = ""
        'Datum eintrag überprüfen und Formatieren
        FormatToSQLDate = Format(dateD, "yyyyMMdd")

        Return FormatToSQLDate
    End Function

    ''' <summary>
    ''' Adds the time with a 24-hour clock after a single space; the date part keeps the unseparated
    ''' yyyyMMdd form.
    ''' </summary>
    Public Shared Function FormatDateToSQLDateTime(dateD As Date) As String
        Dim FormatToSQLDate As String = ""
        'Datum eintrag überprüfen und Formatieren
        FormatToSQLDate = Format(dateD, "yyyyMMdd HH:mm:ss")

        Return FormatToSQLDate
    End Function

    ''' <summary>
    ''' Produces the same dd.MM.yyyy pattern that IsDateCyneren accepts, so its output passes that
    ''' check whenever the year is at least FirstYear.
    ''' </summary>
    Public Shared Function FormatDateToGermanDate(dateD As Date) As String
        Dim FormatToGermanDate As String = ""
        'Datum eintrag überprüfen und Formatieren
        FormatToGermanDate = Format(dateD, "dd.MM.yyyy")

        Return FormatToGermanDate
    End Function

    ' Prüft, ob der EndDate >= als der Startdate
    Public Shared Function Date_CheckVonBis(VonDatum As Date, BisDatum As Date) As Boolean
        Try
            'Abfragen ob das BisDatum größer bzw. gleich VonDatum
            If BisDatum < VonDatum Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ' Prüft, ob ein Jahr bereits in tblYear angelegt ist
    Public Shared Function IsYearExists(Year As Long, SQLConn As SqlConnection) As Boolean
        ' Any row for the year is enough; the reader only checks HasRows and never reads a value.
        IsYearExists = False
        Dim boolOpenAnyway As Boolean = True

        ' Only the Closed state triggers Open; boolOpenAnyway records that the caller already had
        ' it open, so the connection is left as it was found.
        If SQLConn.State.ToString = "Closed" Then
            boolOpenAnyway = False
            SQLConn.Open()
        End If

        Dim strSQL As String = "SELECT [Year] from tblYear
        WHERE [Year]=@Year"
        Using cmd As New SqlCommand(strSQL, SQLConn)

            ' Year is a Long but the parameter is declared Int, so values outside the Int range
            ' fail when the command runs.
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year

            Using rdr As SqlDataReader = cmd.ExecuteReader()
                If rdr.HasRows() Then
                    IsYearExists = True
                End If
            End Using
        End Using

        'Verbindung zu Ende schließen
        If Not boolOpenAnyway Then
            ' Runs after the Using blocks have disposed the reader and command, so the connection
            ' closes with nothing still attached to it.
            SQLConn.Close()
        End If
    End Function

    ''' <summary>
    ''' Treats each subfolder name of strArchivePath as a year and deletes, with all contents, every
    ''' folder older than last year. In year Y, folders Y-1, Y and later stay, and Y-2 and earlier
    ''' go.
    ''' </summary>
    Public Shared Sub DeleteOldArchiveFiles(strArchivePath As String)
        Try
            If Directory.Exists(strArchivePath) Then
                Dim strDirs() As String = Directory.GetDirectories(strArchivePath)
                Dim strPath As String
                For Each strPath In strDirs

                    ' InStrRev is 1-based, so Mid from the position after the last backslash
                    ' yields the folder's own name, e.g. "\\srv\arch\2019" gives "2019".
                    Dim intLastBackslash As Integer = InStrRev(strPath, "\")
                    ' The name is converted implicitly to Long. A non-numeric folder name throws,
                    ' and the outer Try then ends the loop, so later folders are not checked.
                    Dim lngYear As Long = Mid(strPath, intLastBackslash + 1)

                    If lngYear < (Now.Year() - 1) Then
                        Directory.Delete(strPath, True)
                    End If
                Next
            End If
        Catch
            ' do nothing
        End Try

    End Sub

    Public Shared Function ReplaceLinebreaks(ByVal Value As String) As String
        Dim strReturn As String = ""
        Try
            ' CRLF is replaced first so a Windows line break becomes one space rather than two.
            ' Lone LF, lone CR and tab then become single spaces too. A Nothing Value throws
            ' inside the Try, and the result is "".
            strReturn = Value.Replace(Chr(13) & Chr(10), " ").Replace(Chr(10), " ").Replace(Chr(13), " ").Replace(Chr(9), " ")
        Catch
            ' do nothing
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Sets one column of tblFieldValue on every row matching all non-empty filter arguments. The
    ''' filters are FieldValueID when above 0 and the eight column arguments when non-empty.
    ''' UpdateValue is written as text or, with boolIsLongValue, as a whole number. Exceptions from
    ''' SqlInteger, SqlColumnName or the database are not caught here.
    ''' </summary>
    Public Shared Sub UpdateFieldValue(Optional ByVal FieldValueID As Long = 0, Optional ByVal secondFieldValue As String = "", Optional ByVal FieldValue As String = "", Optional ByVal lngClientID As String = "", Optional ByVal FieldIdentity As String = "", Optional ByVal isDeleted As String = "", Optional ByVal Group As String = "", Optional thirdFieldValue As String = "", Optional fourthFieldValue As String = "", Optional ByVal UpdateColumn As String = "", Optional ByVal UpdateValue As String = "", Optional boolIsLongValue As Boolean = False, Optional ByVal SQLConn As SqlClient.SqlConnection = Nothing)
        Dim strWhere As String = ""

        ' FieldValueID uses 0 as "not given", so only positive IDs become a condition.
        If FieldValueID > 0 Then
            ' Each condition adds " AND " only when strWhere already holds text. With FieldValueID
            ' 7 and Group "A" this gives " FieldValueID = 7 AND [Group] = 'A'".
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= " FieldValueID = " & FieldValueID & ""
        End If

        If Len(secondFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            ' Text filters are enclosed in apostrophes with each inner apostrophe doubled, e.g.
            ' "O'Neil" becomes 'O''Neil'.
            strWhere &= " secondFieldValue = '" & Replace(secondFieldValue, "'", "''") & "'"
        End If

        If Len(FieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "FieldValue = '" & Replace(FieldValue, "'", "''") & "'"
        End If

        If Len(lngClientID & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            ' lngClientID is a String here; SqlInteger accepts only an optional sign and digits
            ' and throws FormatException on anything else, before the connection is touched.
            strWhere &= "ClientID = " & SqlInteger(lngClientID) & ""
        End If

        If Len(FieldIdentity & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "FieldIdentity = " & SqlInteger(FieldIdentity) & ""
        End If

        If Len(isDeleted & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "isDeleted = " & SqlInteger(isDeleted) & ""
        End If

        If Len(Group & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            ' Group is bracketed because it is a reserved word in SQL.
            strWhere &= "[Group] = '" & Replace(Group, "'", "''") & "'"
        End If

        If Len(thirdFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "thirdFieldValue = '" & Replace(thirdFieldValue, "'", "''") & "'"
        End If

        If Len(fourthFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "fourthFieldValue = '" & Replace(fourthFieldValue, "'", "''") & "'"
        End If

        'Database opn und reader
        Dim boolOpenAnyway As Boolean = True

        ' Opened only when Closed, so a caller's open connection, and any transaction on it, stays
        ' in use.
        If SQLConn.State.ToString = "Closed" Then
            boolOpenAnyway = False
            SQLConn.Open()
        End If

        Dim sqlstrUpdate As String = ""
        ' Chooses the literal form of the new value: quoted text with doubled apostrophes, or a
        ' bare number from SqlInteger. UpdateColumn "FieldValue" with "A'B" gives SET [FieldValue]
        ' = 'A''B'.
        If Not boolIsLongValue Then
            sqlstrUpdate = "UPDATE tblFieldValue SET " & SqlColumnName(UpdateColumn) & " = '" & Replace(UpdateValue, "'", "''") & "'
            FROM tblFieldValue
            WHERE " & strWhere
        Else
            sqlstrUpdate = "UPDATE tblFieldValue SET " & SqlColumnName(UpdateColumn) & " = " & SqlInteger(UpdateValue) & "
            FROM tblFieldValue
            WHERE " & strWhere
        End If

        ' The finished statement and the connection are handed to SQL.ExecuteSQLString.
        SQL.ExecuteSQLString(sqlstrUpdate, SQLConn, 0, Nothing)

        ' Closes only a connection this method opened itself.
        If Not boolOpenAnyway Then
            If Not boolOpenAnyway Then SQLConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row of tblFieldValue matching all non-empty filter arguments, with the filter
    ''' rules of UpdateFieldValue; more arguments narrow the set, fewer widen it.
    ''' </summary>
    Public Shared Sub DeleteFieldValue(Optional ByVal FieldValueID As Long = 0, Optional ByVal secondFieldValue As String = "", Optional ByVal FieldValue As String = "", Optional ByVal lngClientID As String = "", Optional ByVal FieldIdentity As String = "", Optional ByVal isDeleted As String = "", Optional ByVal Group As String = "", Optional thirdFieldValue As String = "", Optional fourthFieldValue As String = "", Optional ByVal SQLConn As SqlClient.SqlConnection = Nothing)
        Dim strWhere As String = ""

        If FieldValueID > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= " FieldValueID = " & FieldValueID & ""
        End If

        If Len(secondFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= " secondFieldValue = '" & Replace(secondFieldValue, "'", "''") & "'"
        End If

        If Len(FieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "FieldValue = '" & Replace(FieldValue, "'", "''") & "'"
        End If

        If Len(lngClientID & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "ClientID = " & SqlInteger(lngClientID) & ""
        End If

        If Len(FieldIdentity & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "FieldIdentity = " & SqlInteger(FieldIdentity) & ""
        End If

        If Len(isDeleted & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "isDeleted = " & SqlInteger(isDeleted) & ""
        End If

        If Len(Group & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "[Group] = '" & Replace(Group, "'", "''") & "'"
        End If

        If Len(thirdFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "thirdFieldValue = '" & Replace(thirdFieldValue, "'", "''") & "'"
        End If

        If Len(fourthFieldValue & "") > 0 Then
            If Len(strWhere & "") > 0 Then strWhere &= " AND "
            strWhere &= "fourthFieldValue = '" & Replace(fourthFieldValue, "'", "''") & "'"
        End If

        'Database opn und reader
        Dim boolOpenAnyway As Boolean = True

        If SQLConn.State.ToString = "Closed" Then
            boolOpenAnyway = False
            SQLConn.Open()
        End If

        ' All matching rows are removed, not only the first.
        Dim strSQLDelelte As String = "DELETE
        FROM tblFieldValue
        WHERE " & strWhere

        SQL.ExecuteSQLString(strSQLDelelte, SQLConn, 0, Nothing)

        ' A connection the caller passed open stays open.
        If Not boolOpenAnyway Then SQLConn.Close()
    End Sub

    ' Fügt ein Wert mit übergebenen Parametern in die tblFieldValue ein, welche als Hilfe beim Programmieren z.B. in einem Programm benötigt wird
    Public Shared Sub SetFieldValue(Optional ByVal secondFieldValue As String = "", Optional ByVal FieldValue As String = "", Optional ByVal lngClientID As String = "", Optional ByVal FieldIdentity As String = "", Optional ByVal isDeleted As String = "", Optional ByVal Group As String = "", Optional thirdFieldValue As String = "", Optional fourthFieldValue As String = "", Optional ByVal SQLConn As SqlClient.SqlConnection = Nothing)

        ' Maps column names to ready-made SQL literals: text quoted with doubled apostrophes,
        ' numbers as SqlInteger output. Only non-empty arguments get an entry, so other columns
        ' are left to the table's defaults.
        Dim dictParam As New Dictionary(Of String, String)

        Dim boolOpenAnyway As Boolean = True
        ' Opened here, before the values are converted, so the later SqlInteger checks run with
        ' the connection already open.
        If SQLConn.State.ToString = "Closed" Then
            boolOpenAnyway = False
            SQLConn.Open()
        End If

        If Len(secondFieldValue & "") > 0 Then dictParam.Add("secondFieldValue", "'" & Replace(secondFieldValue, "'", "''") & "'")
        If Len(FieldValue & "") > 0 Then dictParam.Add("FieldValue", "'" & Replace(FieldValue, "'", "''") & "'")
        ' The key is the column name ClientID, while the argument is named lngClientID.
        If Len(lngClientID & "") > 0 Then dictParam.Add("ClientID", SqlInteger(lngClientID))
        If Len(FieldIdentity & "") > 0 Then dictParam.Add("FieldIdentity", SqlInteger(FieldIdentity))
        If Len(isDeleted & "") > 0 Then dictParam.Add("isDeleted", SqlInteger(isDeleted))
        If Len(Group & "") > 0 Then dictParam.Add("Group", "'" & Replace(Group, "'", "''") & "'")
        If Len(thirdFieldValue & "") > 0 Then dictParam.Add("thirdFieldValue", "'" & Replace(thirdFieldValue, "'", "''") & "'")
        If Len(fourthFieldValue & "") > 0 Then dictParam.Add("fourthFieldValue", "'" & Replace(fourthFieldValue, "'", "''") & "'")

        'Neu anlegen
        If dictParam.Count > 0 Then
            Call SQL.InsertInto("tblFieldValue", dictParam, SQLConn)
        End If

        If Not boolOpenAnyway Then SQLConn.Close()

    End Sub

    ' Holt die FieldValue bzw. Hilfe für die Programmierung aus der Datenbank.
    ' Der Wert wird ignoriert und zurückgegeben auf welcher Position die Gewünschte FieldValue sich gefunden wird
    ' 0=FieldValue, 1=FieldValueID, 2=ClientID, 3=isDeleted, 4=FieldIdentity, 5=secondFieldValue, 6=Group, 7=thirdFieldValue, 8=fourthFieldValue
    Public Shared Function GetFieldValue(Optional ByVal secondFieldValue As String = "", Optional ByVal FieldValue As String = "", Optional ByVal lngClientID As String = "", Optional ByVal FieldIdentity As String = "", Optional ByVal isDeleted As String = "", Optional ByVal Group As String = "", Optional thirdFieldValue As String = "", Optional fourthFieldValue As String = "", Optional ByVal SQLConn As SqlClient.SqlConnection = Nothing) As List(Of String)

        ' One flat list holding nine strings per matching row, in the column order of the comment
        ' above, so row r's FieldValueID sits at index r*9+1. Two rows give 18 entries, and the
        ' second row's ClientID is at index 11.
        Dim liststrData As New List(Of String)

        ' Any exception, whether a malformed number in SqlInteger, a SQL error or a failed open,
        ' ends the method quietly and returns the rows collected so far, possibly none.
        Try
            Dim strWhere As String = ""
            If Len(secondFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= " secondFieldValue = '" & Replace(secondFieldValue, "'", "''") & "'"
            End If

            If Len(FieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "FieldValue = '" & Replace(FieldValue, "'", "''") & "'"
            End If

            If Len(lngClientID & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "ClientID = " & SqlInteger(lngClientID) & ""
            End If

            If Len(FieldIdentity & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "FieldIdentity = " & SqlInteger(FieldIdentity) & ""
            End If

            If Len(isDeleted & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "isDeleted = " & SqlInteger(isDeleted) & ""
            End If

            If Len(Group & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "[Group] = '" & Replace(Group, "'", "''") & "'"
            End If

            If Len(thirdFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "thirdFieldValue = '" & Replace(thirdFieldValue, "'", "''") & "'"
            End If

            If Len(fourthFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "fourthFieldValue = '" & Replace(fourthFieldValue, "'", "''") & "'"
            End If

            'Database opn und reader
            Dim boolOpenAnyway As Boolean = True

            ' Opened only when Closed; the matching Close follows the reader loop.
            If SQLConn.State.ToString = "Closed" Then
                boolOpenAnyway = False
                SQLConn.Open()
            End If

            Dim strSQL As String = "SELECT tblFieldValue.FieldValue, tblFieldValue.FieldValueID, tblFieldValue.ClientID, tblFieldValue.isDeleted, tblFieldValue.FieldIdentity, tblFieldValue.secondFieldValue, tblFieldValue.[Group], tblFieldValue.thirdFieldValue, tblFieldValue.fourthFieldValue
            FROM tblFieldValue
            WHERE " & strWhere
            Using sqlcmdCheck As New SqlCommand(strSQL, SQLConn)
                Using reader = sqlcmdCheck.ExecuteReader
                    Do While reader.Read
                        ' Nz with "" turns NULL columns into empty strings, so every row adds all
                        ' nine entries and the stride of nine holds.
                        liststrData.Add(Nz(reader.GetValue(0), ""))
                        liststrData.Add(Nz(reader.GetValue(1), ""))
                        liststrData.Add(Nz(reader.GetValue(2), ""))
                        liststrData.Add(Nz(reader.GetValue(3), ""))
                        liststrData.Add(Nz(reader.GetValue(4), ""))
                        liststrData.Add(Nz(reader.GetValue(5), ""))
                        liststrData.Add(Nz(reader.GetValue(6), ""))
                        liststrData.Add(Nz(reader.GetValue(7), ""))
                        liststrData.Add(Nz(reader.GetValue(8), ""))
                    Loop
                End Using
            End Using

            'Database close
            If Not boolOpenAnyway Then SQLConn.Close()

        Catch ex As Exception
        End Try

        Return liststrData

    End Function

    ' Holt die FieldValue bzw. Hilfe für die Programmierung aus der Datenbank.
    ' Es können mehre Werte zurückgegeben werden, daher ist alles in einer list of lists gepackt. Ansonsten das gleiche nur für Einstellungen
    'Neu 25.09.2021
    Public Shared Function GetFieldValue_Settings(Optional ByVal secondFieldValue As String = "", Optional ByVal FieldValue As String = "", Optional ByVal lngClientID As String = "", Optional ByVal FieldIdentity As String = "", Optional ByVal isDeleted As String = "", Optional ByVal Group As String = "", Optional thirdFieldValue As String = "", Optional fourthFieldValue As String = "", Optional ByVal SQLConn As SqlClient.SqlConnection = Nothing) As List(Of List(Of String))
        ' Returns one inner list of nine strings per matching row, in the same column order as
        ' GetFieldValue, so liststrData(r)(1) is row r's FieldValueID.
        Dim strWhere As String = ""
        Dim liststrData As New List(Of List(Of String))

        ' Errors are swallowed the same way as in GetFieldValue; an empty outer list means no row
        ' or a failure.
        Try
            If Len(secondFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= " secondFieldValue = '" & Replace(secondFieldValue, "'", "''") & "'"
            End If

            If Len(FieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "FieldValue = '" & Replace(FieldValue, "'", "''") & "'"
            End If

            If Len(lngClientID & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "ClientID = " & SqlInteger(lngClientID) & ""
            End If

            If Len(FieldIdentity & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "FieldIdentity = " & SqlInteger(FieldIdentity) & ""
            End If

            If Len(isDeleted & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "isDeleted = " & SqlInteger(isDeleted) & ""
            End If

            If Len(Group & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "[Group] = '" & Replace(Group, "'", "''") & "'"
            End If

            If Len(thirdFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "thirdFieldValue = '" & Replace(thirdFieldValue, "'", "''") & "'"
            End If

            If Len(fourthFieldValue & "") > 0 Then
                If Len(strWhere & "") > 0 Then strWhere &= " AND "
                strWhere &= "fourthFieldValue = '" & Replace(fourthFieldValue, "'", "''") & "'"
            End If

            'Database opn und reader
            Dim boolOpenAnyway As Boolean = True

            ' Only a Closed connection is opened, and it is closed again after the loop.
            If SQLConn.State.ToString = "Closed" Then
                boolOpenAnyway = False
                SQLConn.Open()
            End If

            Dim strSQL As String = "SELECT tblFieldValue.FieldValue, tblFieldValue.FieldValueID, tblFieldValue.ClientID, tblFieldValue.isDeleted, tblFieldValue.FieldIdentity, tblFieldValue.secondFieldValue, tblFieldValue.[Group], tblFieldValue.thirdFieldValue, tblFieldValue.fourthFieldValue
        FROM tblFieldValue
        WHERE " & strWhere
            Using sqlcmdCheck As New SqlCommand(strSQL, SQLConn)
                Using reader = sqlcmdCheck.ExecuteReader
                    Do While reader.Read
                        ' A new list for each row keeps rows apart; reusing one instance would
                        ' make every entry point to the same data.
                        Dim intermediaryList As New List(Of String)

                        intermediaryList.Add(Nz(reader.GetValue(0), ""))
                        intermediaryList.Add(Nz(reader.GetValue(1), ""))
                        intermediaryList.Add(Nz(reader.GetValue(2), ""))
                        intermediaryList.Add(Nz(reader.GetValue(3), ""))
                        intermediaryList.Add(Nz(reader.GetValue(4), ""))
                        intermediaryList.Add(Nz(reader.GetValue(5), ""))
                        intermediaryList.Add(Nz(reader.GetValue(6), ""))
                        intermediaryList.Add(Nz(reader.GetValue(7), ""))
                        intermediaryList.Add(Nz(reader.GetValue(8), ""))

                        liststrData.Add(intermediaryList)
                    Loop
                End Using
            End Using

            'Database close
            If Not boolOpenAnyway Then SQLConn.Close()

        Catch ex As Exception
        End Try

        Return liststrData
    End Function

    ''' <summary>
    ''' Same order as ReadIni but only for Config.ini and cyneren.ini. The last level is returned
    ''' without an existence check. For C:\A\B\C\bin it tries bin\Config.ini, then C:\A\B\C\,
    ''' C:\A\B\ and C:\A\ for cyneren.ini. Near a drive root, GetParent returns Nothing and the
    ''' call throws.
    ''' </summary>
    Public Shared Function GetIniPath(BaseDirectory As String) As String
        ' Unlike ReadIni, only Config.ini and the parent-folder ini name are tried, so a folder
        ' holding only tb.ini, mk.ini or sk.ini still gets the great-grandparent path back.
        If File.Exists(BaseDirectory & "\Config.ini") Then
            Return BaseDirectory & "\Config.ini"
        ElseIf File.Exists(Directory.GetParent(BaseDirectory).ToString & "\cyneren.ini") Then
            Return Directory.GetParent(BaseDirectory).ToString & "\cyneren.ini"
        ElseIf File.Exists(Directory.GetParent(Directory.GetParent(BaseDirectory).ToString).ToString & "\cyneren.ini") Then
            Return Directory.GetParent(Directory.GetParent(BaseDirectory).ToString).ToString & "\cyneren.ini"
        Else
            Return Directory.GetParent(Directory.GetParent(Directory.GetParent(BaseDirectory).ToString).ToString).ToString & "\cyneren.ini"
        End If
    End Function

    ' Liest die Path-Angaben aus der cyneren.ini aus und fügt sie in ein Dictionary ein
    Public Shared Function ReadIni(ByVal strBaseDirectory As String) As Dictionary(Of String, String)

        ' Search order: Config.ini in the base folder, then cyneren.ini, tb.ini, mk.ini and
        ' sk.ini, each in the parent, grandparent and great-grandparent folder. The first hit
        ' wins; with none, an empty dictionary is returned.
        Dim dictReturn As New Dictionary(Of String, String)

        ' Stays "" when nothing is found, which makes the read below skip and return an empty
        ' dictionary.
        Dim strFinalFile As String
        If File.Exists(strBaseDirectory & "\Config.ini") Then
            strFinalFile = strBaseDirectory & "\Config.ini"
        Else
            If File.Exists(Directory.GetParent(strBaseDirectory).ToString & "\cyneren.ini") Then
                strFinalFile = Directory.GetParent(strBaseDirectory).ToString & "\cyneren.ini"
            ElseIf File.Exists(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\cyneren.ini") Then
                strFinalFile = Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\cyneren.ini"
            Else
                strFinalFile = Directory.GetParent(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\cyneren.ini"
                ' The deepest level is checked here, and "" marks "not found" so the next file
                ' name is tried.
                If Not File.Exists(strFinalFile) Then
                    strFinalFile = ""
                End If
            End If

            ' Each later name is tried only while no earlier file has been found, so the first hit
            ' in the order of the comment above wins.
            If Len(strFinalFile) = 0 Then
                If File.Exists(Directory.GetParent(strBaseDirectory).ToString & "\tb.ini") Then
                    strFinalFile = Directory.GetParent(strBaseDirectory).ToString & "\tb.ini"
                ElseIf File.Exists(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\tb.ini") Then
                    strFinalFile = Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\tb.ini"
                Else
                    strFinalFile = Directory.GetParent(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\tb.ini"
                    If Not File.Exists(strFinalFile) Then
                        strFinalFile = ""
                    End If
                End If
            End If

            If Len(strFinalFile) = 0 Then
                If File.Exists(Directory.GetParent(strBaseDirectory).ToString & "\mk.ini") Then
                    strFinalFile = Directory.GetParent(strBaseDirectory).ToString & "\mk.ini"
                ElseIf File.Exists(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\mk.ini") Then
                    strFinalFile = Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\mk.ini"
                Else
                    strFinalFile = Directory.GetParent(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\mk.ini"
                    If Not File.Exists(strFinalFile) Then
                        strFinalFile = ""
                    End If
                End If
            End If

            If Len(strFinalFile) = 0 Then
                If File.Exists(Directory.GetParent(strBaseDirectory).ToString & "\sk.ini") Then
                    strFinalFile = Directory.GetParent(strBaseDirectory).ToString & "\sk.ini"
                ElseIf File.Exists(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\sk.ini") Then
                    strFinalFile = Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString & "\sk.ini"
                Else
                    strFinalFile = Directory.GetParent(Directory.GetParent(Directory.GetParent(strBaseDirectory).ToString).ToString).ToString & "\sk.ini"
                    If Not File.Exists(strFinalFile) Then
                        strFinalFile = ""
                    End If
                End If
            End If

        End If

        ' With no file found, the empty dictionary is returned, and even "templatepath" is absent.
        If Len(strFinalFile) > 0 Then

            Try
                Dim lines() As String = File.ReadAllLines(strFinalFile)

                'Datei öffnen und Klientname nachschauen
                For Each strLine As String In lines
                    ' The whole line is lower-cased, so values such as server, database and paths
                    ' come back in lower case as well.
                    Dim clearline As String = strLine.ToString.ToLower
                    ' Removes one space on each side of "=". "Server = x" becomes "server=x", but
                    ' with two spaces before "=" one stays, the prefix test below fails and the
                    ' line is ignored.
                    clearline = Replace(Replace(clearline, " =", "=", , , CompareMethod.Binary), "= ", "=", , , CompareMethod.Binary)
                    ' The hyphenated spellings are merged into the same keys as the unhyphenated
                    ' ones.
                    clearline = Replace(clearline, "backend-pfad", "backendpfad")
                    clearline = Replace(clearline, "frontend-pfad", "frontendpfad")
                    ' Keys are matched by prefix and the value is everything after "=". A key
                    ' appearing twice makes Dictionary.Add throw ArgumentException, which the
                    ' FileNotFoundException handler does not catch, so it reaches the caller.
                    If Left(clearline, 7) = "server=" Then dictReturn.Add("server", clearline.Substring(7))
                    If Left(clearline, 9) = "database=" Then dictReturn.Add("database", clearline.Substring(9))
                    If Left(clearline, 12) = "backendpfad=" Then
                        Dim strReturn As String = clearline.Substring(12)
                        ' The backend path gets a trailing backslash but no environment-variable
                        ' expansion.
                        strReturn = AddBackslash(strReturn)
                        dictReturn.Add("backendpfad", strReturn)
                    End If
                    If Left(clearline, 13) = "frontendpfad=" Then
                        Dim strReturn As String = clearline.Substring(13)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        strReturn = AddBackslash(strReturn)
                        dictReturn.Add("frontendpfad", strReturn)
                    End If

                    If Left(clearline, 18) = "frontendbasispfad=" Then
                        Dim strReturn As String = clearline.Substring(18)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        strReturn = AddBackslash(strReturn)
                        dictReturn.Add("frontendbasispfad", strReturn)
                    End If

                    ' clientid, istablet, touchmode, openmaximized and checkpin are expanded but
                    ' kept as plain strings, with no backslash added.
                    If Left(clearline, 9) = "clientid=" Then
                        Dim strReturn As String = clearline.Substring(9)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        dictReturn.Add("clientid", strReturn)
                    End If
                    If Left(clearline, 9) = "istablet=" Then
                        Dim strReturn As String = clearline.Substring(9)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        dictReturn.Add("istablet", strReturn)
                    End If
                    If Left(clearline, 10) = "touchmode=" Then
                        Dim strReturn As String = clearline.Substring(10)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        dictReturn.Add("touchmode", strReturn)
                    End If

                    If Left(clearline, 14) = "openmaximized=" Then
                        Dim strReturn As String = clearline.Substring(14)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        dictReturn.Add("openmaximized", strReturn)
                    End If

                    If Left(clearline, 9) = "checkpin=" Then
                        Dim strReturn As String = clearline.Substring(9)
                        'ersetztabenv-Variablen
                        strReturn = Environment.ExpandEnvironmentVariables(strReturn)
                        dictReturn.Add("checkpin", strReturn)
                    End If
                Next

                ' The folder of the ini found: "C:\App\cyneren.ini" gives "C:\App\ExcelReports\".
                dictReturn.Add("templatepath", Left(strFinalFile, InStrRev(strFinalFile, "\")) & "ExcelReports\")
            Catch ex As System.IO.FileNotFoundException
                ' Only a file that vanished between the existence check and the read returns
                ' Nothing; other IO errors propagate. Callers must handle both Nothing and an
                ' empty dictionary.
                Return Nothing
            End Try

        End If

        Return dictReturn

    End Function

    ' Schreibt einen Wert in eine INI-Datei (in-place).
    ' Erwartet die vollständige Dateipfadangabe(IniPath), die Schlüsselbezeichnung und den zu schreibenden Wert
    'Neu 07.10.2025 - Kompatibel zu ReadIni
    Public Shared Sub WriteIniValue(IniPath As String, key As String, value As String)
        ' The key is normalised like ReadIni's lines: trimmed, lower-cased and with hyphenated
        ' path keys merged. The value is written as given, and ReadIni lower-cases it when
        ' reading.
        If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentException("key darf nicht leer sein.")

        ' keys auf einheitliches Format bringen (analog zu deinem Einlese-Code)
        key = key.Trim().ToLowerInvariant()
        key = key.Replace("backend-pfad", "backendpfad").Replace("frontend-pfad", "frontendpfad")

        ' A blank path gives FileNotFoundException; a path to a missing file fails inside
        ' ReadAllLines instead.
        If String.IsNullOrWhiteSpace(IniPath) Then
            Throw New FileNotFoundException("Keine Ini-Datei gefunden (Config.ini/cyneren.ini/tb.ini/mk.ini/sk.ini).")
        End If

        ' --- Datei komplett einlesen ---
        Dim lines As List(Of String) = New List(Of String)(IO.File.ReadAllLines(IniPath, System.Text.Encoding.UTF8))

        Dim replaced As Boolean = False
        Dim i As Integer

        ' --- Suchen, ob der Key bereits existiert ---
        For i = 0 To lines.Count - 1
            Dim raw As String = lines(i)
            Dim trimmed As String = raw.Trim()

            ' Blank lines and lines starting with ";" or "#" are never matched or changed.
            If trimmed.Length = 0 Then Continue For
            If trimmed.StartsWith(";") OrElse trimmed.StartsWith("#") Then Continue For

            Dim idx As Integer = trimmed.IndexOf("="c)
            ' Lines without "=", or starting with it, such as section headers, are skipped.
            If idx <= 0 Then Continue For

            Dim lk As String = trimmed.Substring(0, idx).Trim().ToLowerInvariant()

            ' Gleiche Normalisierung wie beim Einlesen
            lk = lk.Replace("backend-pfad", "backendpfad").Replace("frontend-pfad", "frontendpfad")

            If lk = key Then
                ' The line is rewritten as "key=value" with the normalised lower-case key and no
                ' spaces around "=". Only the first matching line changes, and later duplicates
                ' remain.
                lines(i) = String.Format("{0}={1}", key, value)
                replaced = True
                ' Keine weitere Bearbeitung nötig
                Exit For
            End If
        Next

        ' --- Wenn nicht vorhanden, neuen Eintrag anhängen ---
        If Not replaced Then
            ' A new key is appended at the end of the file, whatever sections it contains.
            lines.Add(String.Format("{0}={1}", key, value))
        End If

        ' --- Datei überschreiben in-place ---
        Dim tempFile As String = IniPath & ".tmp"
        ' The new content goes to a ".tmp" file beside the ini and is copied over the original
        ' with overwrite, then the temp file is deleted. Encoding.UTF8 writes a byte-order mark,
        ' which ReadAllLines in ReadIni detects and strips, so the first key still matches.
        System.IO.File.WriteAllLines(tempFile, lines, System.Text.Encoding.UTF8)
        System.IO.File.Copy(tempFile, IniPath, True)
        System.IO.File.Delete(tempFile)
    End Sub

    'Neu 25.09.2021 - Kompatibel zu ReadIni
    'Hinzufügen eines Backslashes bei Iniwerte
    Public Shared Function AddBackslash(strpath As String) As String
        ' Nothing and "" are returned unchanged; anything else ends with exactly one added
        ' backslash when it lacks one, e.g. "C:\Data" gives "C:\Data\".
        If Len(strpath & "") > 0 Then
            ' hinzufügen eines fehlenden Backslash am Ende
            If strpath.Substring(strpath.Length - 1, 1) = "\" Then
                Return strpath
            Else
                Return strpath & "\"
            End If
        Else
            Return strpath
        End If
    End Function

    'Gibt einen ganzzahligen Wert als SQL-Zahl zurück
    Private Shared Function SqlInteger(value As String) As String
        ' Surrounding spaces are trimmed, then only an optional leading sign and digits are
        ' accepted, e.g. " -12 " gives "-12". "1.5", "12a" or a number beyond Long throw
        ' FormatException or OverflowException, so only a number ever reaches the SQL text.
        Return Long.Parse(value.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    'Gibt einen Spaltennamen in eckigen Klammern zurück
    Private Shared Function SqlColumnName(name As String) As String
        ' One pair of outer brackets is removed and inner "]" doubled before wrapping, so
        ' "[Field]" and "Field" both give "[Field]" and "a]b" gives "[a]]b]".
        Dim strName As String = name.Trim()
        If strName.Length > 1 AndAlso strName.StartsWith("[") AndAlso strName.EndsWith("]") Then
            strName = strName.Substring(1, strName.Length - 2)
        End If
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    'Macht Updates, wenn nötig und angefordert
    Private Sub MakeUpdate(strBackendPath As String, strBasePath As String, strEXE As String, strParameter As String)
        Try
            ' strBackendPath must already end with a backslash for this path, since AddBackslash
            ' is applied only to the updater argument.
            Dim strFESubDir As String = strBackendPath & "Fe\Module\" & Replace(strEXE, ".exe", "") & "\"

            'Prüfen ob es die Datei im Fe überhaupt gibt
            If File.Exists(strFESubDir & strEXE) Then

                'Prüfen, ob aktuell
                If Not File.GetLastWriteTime(strFESubDir & strEXE) = File.GetLastWriteTime(strBasePath & strEXE) Then

                    'Prozess starten
                    Process.Start(strBasePath & "\" & "Cyneren_Update.exe", AddBackslash(strBackendPath) & "|" & strBasePath & ";" & strParameter)
                    'Beenden mit code 0
                    Environment.Exit(0)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Erstellt ein Ordner bzw. leert Ihn und alle Unterordner
    Public Shared Sub CreateAndClearDirectory(strDirectory As String)
        ' Creates the folder when missing, then deletes its files and subfolders but keeps the
        ' folder itself.
        Try
            'Ordner wenn nötig erstellen
            If Not Directory.Exists(strDirectory) Then Directory.CreateDirectory(strDirectory)

            'Ordner leeren
            For Each sFile As String In Directory.GetFiles(strDirectory)
                ' Each file and subfolder has its own Try, so a locked or read-only entry is
                ' skipped and the rest is still removed.
                Try
                    File.Delete(sFile)
                Catch ex As Exception
                End Try
            Next
            For Each sFile As String In Directory.GetDirectories(strDirectory)
                Try
                    Directory.Delete(sFile, True)
                Catch ex As Exception
                End Try
            Next
        Catch
            ' do nothing
        End Try
    End Sub

    ' Prüft, ob Eine Datei vorhanden ist
    Public Shared Function FileExistsWithTimeOut_OLD(strfile As String, strDirectory As String, timeOut As Integer) As Boolean

        ' Stops only when both arguments are at most one character long; otherwise a non-empty
        ' file takes precedence over the directory.
        If Len(strfile & "") <= 1 And Len(strDirectory & "") <= 1 Then
            Return False
        End If

        ' TimeOut to call the method with.  
        Try

            ' Wenn Datei zu prüfen ist
            m_File = strfile
            ' The shared fields must be set before Start, since the worker reads them when it
            ' runs.
            m_Directory = strDirectory
            m_Exists = False

            If Len(strfile & "") > 0 Then
                m_Thread = New Threading.Thread(AddressOf CallFileExists)
            ElseIf Len(strDirectory & "") > 0 Then
                m_Thread = New Threading.Thread(AddressOf CallDirectoryExists)
            End If

            ' Join waits at most timeOut ms. If the worker has not finished by then, m_Exists
            ' keeps the False set above and the thread is aborted.
            m_Thread.Start()
            m_Thread.Join(timeOut)
            m_Thread.Abort()

        Catch ex As Exception
        End Try

        ' Errors are swallowed, and the last value of the shared flag is returned.
        Return m_Exists

    End Function

    ' Prüft, Ob Netzwerklaufwerk unerreichbar, d.h. Offline ist
    ' 25.09.2022: Ersetzt die Methode FileExistsWithTimeOut_OLD() und überarbeitet
    Public Shared Function FileExistsWithTimeOut(strFile As String, strDirectory As String, timeOut As Integer) As Boolean

        ' Wenn nichts übergeben wurde
        If String.IsNullOrWhiteSpace(strFile) AndAlso String.IsNullOrWhiteSpace(strDirectory) Then
            ' Nothing to test counts as not existing.
            Return False
        End If

        ' Pfad und Typ bestimmen: Datei hat Vorrang, sonst Verzeichnis
        Dim pathToCheck As String = If(Not String.IsNullOrWhiteSpace(strFile), strFile, strDirectory)
        ' A non-blank file path is tested as a file; otherwise the directory path is tested as a
        ' folder.
        Dim isFile As Boolean = Not String.IsNullOrWhiteSpace(strFile)

        ' Timeout absichern (indirekt: immer positive Zeit)
        Dim waitMs As Integer = If(timeOut <= 0, 1, timeOut)

        Try
            ' In einem separaten Thread prüfen
            Dim checkTask = Task.Run(Function() As Boolean
                                         Try
                                             If isFile Then
                                                 Return File.Exists(pathToCheck)
                                             Else
                                                 Return Directory.Exists(pathToCheck)
                                             End If
                                         Catch
                                             ' Ungültige Pfade / keine Rechte => als nicht existent behandeln
                                             Return False
                                         End Try
                                     End Function)

            ' Wait(waitMs) returns False on timeout. A zero or negative timeOut was raised to 1 ms
            ' above, so such calls get practically no waiting time.
            If checkTask.Wait(waitMs) Then
                Return checkTask.Result
            Else
                ' Timeout erreicht -> Laufwerk als nicht erreichbar werten
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ' Prüft, ob eine Datei existiert
    Private Shared Sub CallFileExists()
        ' Runs on the worker thread of FileExistsWithTimeOut_OLD and reads m_File when it runs.
        ' FileExists returns False when the path names a directory.
        Dim b As Boolean = My.Computer.FileSystem.FileExists(m_File)
        m_Exists = b
    End Sub

    ' Prüft, ob ein Verzeichnis existiert
    Private Shared Sub CallDirectoryExists()
        Dim b As Boolean = My.Computer.FileSystem.DirectoryExists(m_Directory)
        m_Exists = b
    End Sub

    '*** Methode zum Überprüfen eines Strings nach Sonderzeichen ***
    'Note: Methode zur Überprüfung von Dateinamen
    Public Shared Function FindSonderzeichen(ByVal Value As String) As Boolean
        ' The "|" separators are part of the searched string, so a trailing "|" also counts as
        ' listed.
        Dim strRestricted_Characters As String = ",|.|?|!|-|²|³|@"

        If String.IsNullOrEmpty(Value) Then
            Return False
        End If

        ' Matches the final character only when it is neither a word character nor whitespace;
        ' otherwise Value is "".
        Dim lastChar As String = System.Text.RegularExpressions.Regex.Match(Value, "[^\w\s]$").Value

        ' String.Contains("") is True, so a value ending in a letter, digit or space returns
        ' False. True needs a trailing symbol outside the list: "Report#" gives True, "Report."
        ' gives False.
        If Not strRestricted_Characters.Contains(lastChar) Then
            Return True
        End If

        Return False

    End Function

    'Bei verwendung der Methode diese auf Trimmed-Strings anwenden
    'Beispiel: RemoveSonderzeichen(myString.Trim()) bzw. Trim/LTrim/RTrim
    Public Shared Function RemoveSonderzeichen(input As String, Optional erlaubteZeichen As String = "", Optional DeleteUmlaute As Boolean = False) As String
        'Note: Methode zur Entfernung von Sonderzeichen - Einsetzen von : RemoveSonderzeichen(Trim(myString)) / Dim result As String = stringOperations.RemoveSonderzeichen(myString), etc.
        Dim disallowedPattern As String = "[^a-zA-Z0-9 äüöÄÜÖ" & erlaubteZeichen & "]" ' Regex-Ausdruck für alle Sonderzeichen
        Dim regex As New System.Text.RegularExpressions.Regex(disallowedPattern) ' Regex-Objekt erstellen

        ' "ß" and accented letters such as "é" are outside the class and are removed here, so ß is
        ' dropped before RemoveUmlaute could turn it into "ss". A Nothing input makes
        ' Regex.Replace throw.
        Dim result As String = regex.Replace(input, "") ' Alle Sonderzeichen entfernen

        If DeleteUmlaute Then
            result = RemoveUmlaute(result)
        End If

        Return result
    End Function

    'Entfernt Umlaute aus dem String
    Public Shared Function RemoveUmlaute(input As String, Optional sentenceAware As Boolean = True) As String
        'Benötigt für Methode: RemoveSonderzeichen
        Dim result As String = input

        ' Zuerst ß ersetzen
        result = result.Replace("ß", "ss")

        If sentenceAware Then
            ' With sentenceAware, a capital umlaut at the very start, or after ".", "!" or "?"
            ' plus whitespace, becomes "Ae", "Oe" or "Ue". "Öl. Über" gives "Oel. Ueber".
            result = Regex.Replace(result, "^[ÄÖÜ]", Function(m) MapUmlautCapital(m.Value))
            result = Regex.Replace(result, "(?<=[\.!\?]\s+)[ÄÖÜ]", Function(m) MapUmlautCapital(m.Value))
        End If

        ' Dann Ä,Ö,Ü, ä,ö,ü ersetzen
        result = result.Replace("Ä", "ae").Replace("Ö", "oe").Replace("Ü", "ue")
        result = result.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue")
        Return result

    End Function

    'Benötigt für Methode: RemoveSonderzeichen
    Private Shared Function MapUmlautCapital(ch As String) As String
        ' Am Satzanfang ist das Gebräuchlichste: großes "AE", "OE", "UE"
        Select Case ch
            ' Only the first letter stays upper case, matching the sentence-start replacements
            ' above.
            Case "Ä" : Return "Ae"
            Case "Ö" : Return "Oe"
            Case "Ü" : Return "Ue"
            Case Else : Return ch
        End Select
    End Function

    'Gibt zurück, ob der Benutzer Berechtigungen auf eine Funktion bzw. Formula hat
    Public Shared Function CheckBenutzerberechtigung(UserID As Long, ObjectID As Long, SQLConn As SqlConnection) As Boolean

        ' Any row for the user and object grants access. The connection must already be open,
        ' since this method does not open it.
        Dim strSQL As String = "SELECT * FROM tblUserObjectAccess where UserID=@UserID AND ObjectID=@ObjectID"
        Using sqlcmdCheck As New SqlCommand(strSQL, SQLConn)
            'Parameters anhängen
            sqlcmdCheck.Parameters.AddWithValue("@UserID", UserID)
            ' AddWithValue infers BigInt from the Long arguments.
            sqlcmdCheck.Parameters.AddWithValue("@ObjectID", ObjectID)

            Using reader = sqlcmdCheck.ExecuteReader
                If reader.HasRows Then
                    Return True
                End If
            End Using
        End Using
        Return False
    End Function

    'Gibt zurück, ob der Benutzer Berechtigungen auf eine Funktion bzw. Formula hat
    Public Shared Function CheckBenutzerberechtigung2(ByVal CustomerID As Long, ByVal ObjectID As Long, ByVal ClientID As Long, SQLConn As SqlConnection) As Boolean

        ' Access is granted by any row matching customer, object and client together.
        Dim strSQL As String = "SELECT * 
        FROM dbo.tblSQLObjectCustomer
        WHERE tblSQLObjectCustomer.CustomerID = @CustomerID
	    AND tblSQLObjectCustomer.DBObjectID = @ObjectID
	    AND tblSQLObjectCustomer.ClientID = @ClientID"
        Using sqlcmdCheck As New SqlCommand(strSQL, SQLConn)
            'Parameters anhängen
            sqlcmdCheck.Parameters.AddWithValue("@CustomerID", CustomerID)
            sqlcmdCheck.Parameters.AddWithValue("@ObjectID", ObjectID)
            ' ClientID is declared Int, while the other two parameters take BigInt from
            ' AddWithValue.
            sqlcmdCheck.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID

            Using reader = sqlcmdCheck.ExecuteReader
                If reader.HasRows Then
                    Return True
                End If
            End Using
        End Using

        Return False
    End Function

    ' Gibt das Cyneren-Objekt zur gegebenen Formula zurück
    Public Shared Function GetCynerenObjectID(ByVal ObjectID As Long, SQLConn As SqlConnection) As Long
        ' Returns 0 when no row exists, the column is NULL or any error occurs; only the first row
        ' is read.
        GetCynerenObjectID = 0
        Try

            'Auslesen
            Dim strSQL As String = "SELECT CynerenObjectID FROM tblSQLObject WHERE DBObjectID=@DBObjectID"
            Using sqlcmd As New SqlCommand(strSQL, SQLConn)
                sqlcmd.Parameters.AddWithValue("@DBObjectID", ObjectID)

                Using reader = sqlcmd.ExecuteReader
                    If reader.Read Then
                        ' Nz maps NULL to 0, and the Object result is converted to Long on
                        ' assignment.
                        GetCynerenObjectID = Nz(reader.Item("CynerenObjectID"), 0)
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try

    End Function

    ' Alter Name (dinob) von GetCynerenObjectID
    Public Shared Function GetDinobObjectID(ByVal ObjectID As Long, SQLConn As SqlConnection) As Long
        ' Forwards both arguments and returns the result unchanged.
        Return GetCynerenObjectID(ObjectID, SQLConn)
    End Function

    'Gibt den String direkt zurück mit Tauschenden Punkten
    Public Shared Function GetThousandsPoints(Value As Double, Optional ZweiStellig As Boolean = False) As Object

        'Nachkommastellen?
        If Value.ToString.Contains(",") Then
            'Dezimalwerte
            Return Value.ToString("N2")
        Else
            'Dezimal oder 0 stellig
            If ZweiStellig Then Return Value.ToString("N2")
            Return Value.ToString("N0")
        End If

    End Function

    Public Shared Function IsLandBayern(SQLConn As SqlConnection) As Boolean
        Dim booReturn As Boolean = False

        ' TOP (1) without ORDER BY takes an arbitrary row when the table holds several. The
        ' connection must already be open.
        Dim strSQL As String = "SELECT TOP (1) CynerenKunde CynerenKunde FROM tblCynerenClientActual"
        Using sqlcmd As New SqlCommand(strSQL, SQLConn)
            Using reader = sqlcmd.ExecuteReader
                If reader.Read Then
                    Dim strCynerenKunde As String = Nz(reader.Item("CynerenKunde"), Nothing)
                    ' In VB, comparing a String with Nothing also treats "" as Nothing, so NULL
                    ' and empty both leave the result False; otherwise the name is compared
                    ' case-insensitively with one fixed value.
                    If Not strCynerenKunde = Nothing Then
                        If strCynerenKunde.ToLower = "land bayern" Then booReturn = True
                    End If
                End If
            End Using
        End Using

        Return booReturn
    End Function

    'Neu 05.11.2021
    'Prüft ob ein Jahreswechsel ansteht
    Public Shared Sub CheckMakeJahreswechsel(SQLConn As SqlConnection, Optional CheckToKW As Integer = 3)
        Try
            ' FirstFourDayWeek with Monday approximates ISO weeks. Early-January days that still
            ' fall in the previous year's last week return 52 or 53 and do not trigger the call.
            Dim intCurrentKW As Integer = CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(Now(), CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
            ' With the default of 3, the stored procedure runs on every call during weeks 1 to 3
            ' and on none later in the year.
            If intCurrentKW <= CheckToKW Then
                'Steht ein Jahreswechsel an
                Using command As New SqlClient.SqlCommand("Prepare_Year", SQLConn)
                    command.CommandType = System.Data.CommandType.StoredProcedure
                    command.Parameters.Add("@bitAutoChange", SqlDbType.Bit).Value = 1
                    command.ExecuteNonQuery()
                End Using

            End If
        Catch ex As Exception
            ' Errors are shown in a message box rather than passed to the caller, so execution
            ' continues afterwards.
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
