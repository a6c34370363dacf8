' Turns user search input into filter text. FlexiSearch builds a SQL Server WHERE clause: it looks
' up each column's data type over the given SqlConnection and passes that type, the operator and
' the text to CheckFilterOperator, which calls NumericLiteral for numeric comparisons. The
' CreateRowFilter methods build DataView RowFilter expressions from a list of late-bound search
' boxes. Each box supplies the column name and type in its Tag and the search terms in its Text.
' SearchDateSpecial turns short date input into a range clause over the column name [COL]. Each
' method builds its result in local variables, and no state is kept between calls.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Linq.Expressions
Imports System.Text.RegularExpressions


''' <summary>
''' Search has no fields and every member is Shared, so its methods can be called without an
''' instance and in any order.
''' </summary>
Public Class Search


    ''' <summary>
    ''' Erstellt ein Suchstring anhand des Filteroperators, Suchtextes, Suchfelds und Suchtype
    ''' </summary>
    ''' <param name="FilterOperator"></param>
    ''' <param name="Searchtext"></param>
    ''' <param name="SearchFieldname"></param>
    ''' <param name="strTableName"></param>
    ''' <param name="Conn_SQL"></param>
    ''' <returns></returns>
    Public Shared Function FlexiSearch(FilterOperator As String, Searchtext As String, SearchFieldname As String,
                                       strTableName As String, Conn_SQL As SqlConnection)
        ' For each listed column, FlexiSearch reads the column's SQL type, asks
        ' CheckFilterOperator for a condition and appends it. It returns "" when no column yields
        ' a condition, and Nothing when the connection cannot be opened. The function has no As
        ' clause, so callers receive an Object.
        Dim Type As String = ""
        Dim field As String = ""
        Dim operators As String = ""
        Dim sResult As String = ""
        ' The connection is opened only when it is not already open, and it stays open after the
        ' call. The caller keeps ownership of it.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
            Catch
                Return Nothing
            End Try
        End If
        Dim strSQL As String
        Dim strFieldname As String = ""
        ' SearchFieldname may list several columns separated by "|". Each column with a condition becomes its own
        ' bracketed clause. The first clause is prefixed with WHERE because sResult starts empty,
        ' and later ones are joined with OR. For "Name|Ort" the result is WHERE ([T].[Name] ...)
        ' OR ([T].[Ort] ...).
        For i = 0 To Split(SearchFieldname, "|").Count - 1
            strFieldname = Split(SearchFieldname, "|")(i)
            ' Closing brackets inside names are doubled so each name stays one bracketed
            ' identifier, e.g. table "A]B" gives "[A]]B]".
            field = "[" & Replace(strTableName, "]", "]]") & "].[" & Replace(strFieldname, "]", "]]") & "]"
            ' The lookup passes the raw, unescaped table and column names as parameters and reads
            ' only DATA_TYPE from the first row, e.g. "nvarchar". That type chooses the branch in
            ' CheckFilterOperator.
            strSQL = "SELECT DATA_TYPE AS Datatype
            FROM INFORMATION_SCHEMA.COLUMNS
            WHERE (TABLE_NAME = @TABLE_NAME) AND (COLUMN_NAME = @COLUMN_NAME)"
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                cmd.Parameters.AddWithValue("@TABLE_NAME", strTableName)
                cmd.Parameters.AddWithValue("@COLUMN_NAME", strFieldname)
                Using reader As SqlDataReader = cmd.ExecuteReader
                    If reader.Read Then
                        Type = reader.GetValue(0)
                    End If
                End Using
            End Using

            ' An empty condition means the column's type or the operator is not handled, so that
            ' column adds nothing to the clause.
            Dim sCondition As String = CheckFilterOperator(Type, Searchtext, FilterOperator)
            If sCondition = "" Then Continue For
            If InStr(sResult, "WHERE") > 0 Then
                operators = " AND "
            Else
                operators = " WHERE "
            End If
            If Len(sResult & "") > 0 Then
                sResult = sResult & " OR  (" & field & sCondition & ")"
            Else
                sResult = " " & operators & " (" & field & sCondition & ")"
            End If


        Next

        ' A non-empty result starts with a space followed by WHERE, e.g. "  WHERE  ([T].[Name]
        ' LIKE '%x%')", so it can be appended directly after a SELECT ... FROM.
        Return sResult

    End Function

    ''' <summary>
    ''' Erstellt aus dem Filteroperator, SuchText und Datentyp eine SQL Syntax
    ''' </summary>
    ''' <param name="Type"></param>
    ''' <param name="SearchText"></param>
    ''' <param name="FilterOperator"></param>
    ''' <returns></returns>
    Private Shared Function CheckFilterOperator(Type As String, SearchText As String, FilterOperator As String) As String
        ' The column's SQL type picks one of three groups: text, numeric or date/time. Within the
        ' group the operator is matched case-insensitively but is written out exactly as passed,
        ' e.g. "LIKE". An unknown type or operator leaves sResult as "", which FlexiSearch treats
        ' as "skip this column".
        Dim sResult As String = ""
        Select Case Type
            Case "nvarchar", "ntext", "varchar", "text", "nchar", "char"

                Select Case FilterOperator.ToLower
                    Case "like"
                        ' Single quotes are doubled so the value stays inside the literal, e.g.
                        ' like with O'Neil gives " like '%O''Neil%'".
                        sResult = " " & FilterOperator & " '%" & Replace(SearchText, "'", "''") & "%'"
                    Case ">", "<", "=", "<>"
                        sResult = " " & FilterOperator & " '" & Replace(SearchText, "'", "''") & "'"
                End Select
            Case "float", "int", "money", "bit", "binary", "decimal", "numeric", "bigint", "smallint", "tinyint", "real", "smallmoney"

                Select Case FilterOperator.ToLower

                    Case "like"
                        ' For numeric columns, LIKE still uses a quoted text pattern, the same as
                        ' for text columns.
                        sResult = " " & FilterOperator & " '%" & Replace(SearchText, "'", "''") & "%'"
                    Case ">", "<", "=", "<>"
                        ' The value goes through NumericLiteral, so ">" with "42" gives " > 42",
                        ' while ">" with "abc" gives " > 'abc'".
                        sResult = " " & FilterOperator & " " & NumericLiteral(SearchText) & ""
                End Select
            Case "datetime", "date", "datetime2", "smalldatetime"
                Select Case FilterOperator.ToLower
                    Case ">", "<", "=", "<>"
                        ' CDate throws on text it cannot parse. The Date is turned back into text
                        ' as dd/MM/yyyy HH:mm:ss, and CONVERT then reads it with style
                        ' 103, which puts the day first. LIKE is not handled for datetime, so it
                        ' yields "".
                        sResult = " " & FilterOperator & " CONVERT(DATETIME, '" & CDate(SearchText).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', 103)"
                End Select
        End Select
        Return sResult


    End Function

    ''' <summary>
    ''' Gibt eine Zahl bzw. ein Hex-Literal unverändert zurück, sonst ein SQL-Textliteral
    ''' </summary>
    ''' <param name="SearchText"></param>
    ''' <returns></returns>
    Private Shared Function NumericLiteral(SearchText As String) As String
        ' The text is trimmed only for the test. A Nothing input becomes "" through the
        ' concatenation.
        Dim sValue As String = Trim(SearchText & "")
        ' The first pattern accepts plain and signed decimals and exponents, e.g. "42", "-3.5",
        ' ".5", "1e3". The second accepts hex literals such as "0x1F". Because its digit part uses
        ' "*", it also accepts "0x" on its own.
        If Regex.IsMatch(sValue, "^[+-]?([0-9]+(\.[0-9]*)?|\.[0-9]+)([eE][+-]?[0-9]+)?\z") OrElse
            Regex.IsMatch(sValue, "^0[xX][0-9A-Fa-f]*\z") Then
            Return sValue
        End If
        ' Any other text, including "", becomes a quoted literal with doubled single quotes, e.g.
        ' "12,5" gives '12,5'. The untrimmed input is used here.
        Return "'" & Replace(SearchText & "", "'", "''") & "'"
    End Function

    ''' <summary>
    ''' erstellt aus einer Datumseingabe eine Klausel fuer den RowFilter
    ''' <para>Syntax i.f.: 01.2022 --> Januar 2022 | .03 --> März laufendes Jahr | 2022 --> ganzes Jahr</para>
    ''' </summary>
    ''' <param name="strPARSearchString">Sucheingabe</param>
    ''' <returns></returns>
    Public Shared Function SearchDateSpecial(ByVal strPARSearchString As String) As String
        ' The patterns are tried in a fixed order. The first match decides between a range clause
        ' over [COL], a short date string, or the input unchanged. Any exception, such as an
        ' invalid month or day, or empty input reaching Substring, is caught, and the input is
        ' returned unchanged.
        Dim strSearchString = strPARSearchString
        Dim strRESClause As String = strPARSearchString
        ' MonthYear matches "01.2022" or "1.2022". Month matches "d.m" or "dd.mm". YearOpt matches
        ' ".3" or ".12". Year matches four digits. MonthOpt matches "12" or "12.".
        Dim strRegexMonthYear As String = "(^[0-1][0-9]\.[0-9][0-9][0-9][0-9]$|^[1-9]\.[0-9][0-9][0-9][0-9]$)"
        Dim strRegexMonth As String = "^\d{1,2}\.\d{1,2}$"
        Dim strRegexYearOpt As String = "(^\.\d\d$|^\.\d$)"
        Dim strRegexYear As String = "^\d{4}$"
        Dim strRegexMonthOpt As String = "^\d{1,2}\.{0,1}$"
        Try
            ' A leading dot with one or two digits means a whole month of the current year. The
            ' range includes both its first and its last day.
            If Regex.Match(strSearchString, strRegexYearOpt).Success Then 'nur Moant im akt Jahr als .12
                strSearchString = Replace(strSearchString, ".", "")
                ' DaysInMonth gives the last day, e.g. ".02" gives 28, or 29 in a leap year. A
                ' value such as ".13" throws, and the catch returns the input.
                Dim fromDateYear As New Date(Now.Year, CInt(strSearchString), 1)
                Dim toDateYear As New Date(Now.Year, CInt(strSearchString), Date.DaysInMonth(fromDateYear.Year, fromDateYear.Month))
                ' The dates use MM/dd/yyyy between # signs, the RowFilter date literal form. For
                ' ".02" in year Y the result is "[COL] >= #02/01/Y# and [COL] <= #02/28/Y# ".
                strRESClause = "[COL]" & " >= #" & fromDateYear.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#" & " and " & "[COL]" & " <= #" & toDateYear.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "# "
                Return strRESClause
            ElseIf Regex.Match(strSearchString, strRegexMonthOpt).Success Then '12 12.
                ' One or two digits, optionally followed by a dot, mean a day of the current
                ' month. The result is a short date string in the current culture, not a clause. A
                ' day past the month's end throws, and the input is returned.
                strRESClause = New Date(Now.Year, Now.Month, CInt(Replace(strSearchString, ".", ""))).ToShortDateString
                Return strRESClause

            Else
                ' One leading dot and one trailing dot are removed, so ".01.2022." is then read as
                ' "01.2022". On empty input Substring throws, and the catch returns the input.
                If strSearchString.Substring(0, 1) = "." Then
                    strSearchString = strSearchString.Substring(1, strSearchString.Length - 1)
                End If
                If strSearchString.Substring(strSearchString.Length - 1, 1) = "." Then
                    strSearchString = strSearchString.Substring(0, strSearchString.Length - 1)
                End If
                ' The first alternative allows months 00 to 19. Values outside 1 to 12 make the
                ' Date constructor throw, and the input is returned.
                If Regex.Match(strSearchString, strRegexMonthYear).Success Then '01.2022
                    Dim fromDate As New Date(CInt(Split(strSearchString, ".")(1)), CInt(Split(strSearchString, ".")(0)), 1)
                    Dim toDate As New Date(CInt(Split(strSearchString, ".")(1)), CInt(Split(strSearchString, ".")(0)), Date.DaysInMonth(fromDate.Year, fromDate.Month))

                    strRESClause = "[COL]" & " >= #" & fromDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#" & " and " & "[COL]" & " <= #" & toDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "# "
                    Return strRESClause

                ElseIf Regex.Match(strSearchString, strRegexMonth).Success Then ' 02.21
                    ' The first part is the day and the second part is the month, in the current
                    ' year, e.g. "15.03" is the 15th of March. A second part above 12 throws, and
                    ' the input is returned.
                    strRESClause = New Date(Now.Year, CInt(Split(strSearchString, ".")(1)), CInt(Split(strSearchString, ".")(0))).ToShortDateString
                    Return strRESClause
                ElseIf Regex.Match(strSearchString, strRegexYear).Success Then
                    ' A four-digit year covers 1 January to 31 December inclusive. This branch
                    ' does not return early, so it reaches the final Return.
                    Dim fromDate As New Date(CInt(strSearchString), 1, 1)
                    Dim toDate As New Date(CInt(strSearchString), 12, 31)
                    strRESClause = "[COL]" & " >= #" & fromDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#" & " and " & "[COL]" & " <= #" & toDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "# "

                End If
            End If
        Catch ex As Exception
            strRESClause = strPARSearchString
        End Try
        ' Input that matches no pattern comes back unchanged.
        Return strRESClause
    End Function

    ''' <summary>
    ''' Behandlung e Search in derty View
    ''' </summary>
    ''' <param name="lstTBSearch"></param>
    ''' <returns></returns>
    Public Shared Function CreateRowFilterV2_OLD(lstTBSearch As List(Of Object)) As String
        ' Each search box with text adds one group of conditions in DataView RowFilter syntax (*
        ' wildcards, #MM/dd/yyyy# dates). Tag holds "field|type", optionally followed by
        ' "|joiner". Text holds terms separated by joiner words. The result is "" when every box
        ' is empty.
        Dim sResult As String = ""
        ' Any exception stops processing and is passed on to the caller.
        Try
            For i = 0 To lstTBSearch.Count - 1
                If Len(lstTBSearch(i).Text & Nothing) > 0 Then
                    ' Boxes after the first condition are joined by the Tag's third part, e.g. Tag
                    ' "Ort|Text|OR" puts "OR " before that box's group. Without a third part the
                    ' joiner is AND.
                    If sResult <> "" Then
                        'Falls ein custom Operator verwendet wird - e|Text|und
                        If Split(lstTBSearch(i).Tag, "|").Length > 2 Then
                            sResult = sResult & Split(lstTBSearch(i).Tag, "|")(2) & " "
                        Else
                            sResult = sResult & "AND " 'standard operator AND
                        End If
                    End If
                    Dim lstTokens As New ArrayList
                    Dim lstSearchItems As New ArrayList
                    Dim sTermStorage As String = ""
                    ' The text is lowercased and split on single spaces. Words that are not
                    ' joiners are collected into the current term. For example, "meier oder
                    ' müller" gives the terms "meier" and "müller" and the joiner " or ".
                    For Each sToken As String In Split(lstTBSearch(i).Text.ToLower, " ")
                        Select Case sToken
                            Case "and", "or", ";", "+", "und", "oder"
                                lstSearchItems.Add(Trim(sTermStorage))
                                sTermStorage = ""
                                ' The chained Replace calls map ";" and "oder" to or, and "+" and
                                ' "und" to and. "and" and "or" pass through unchanged.
                                Dim sOp = Replace(Replace(Replace(Replace(sToken, ";", " or "), "+", " and "), "und", " and "), "oder", " or ")
                                lstTokens.Add(sOp)
                            Case Else
                                sTermStorage = sTermStorage & sToken & " "
                        End Select
                    Next
                    ' Every joiner closed one term and this adds the last term, so the term count
                    ' is always one more than the joiner count.
                    lstSearchItems.Add(Trim(sTermStorage))
                    If lstSearchItems.Count <> (lstTokens.Count + 1) Then Return "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] < -999" 'Syntax Error
                    For j = 0 To lstSearchItems.Count - 1
                        ' The operator is however many of >, <, = and ! appear among the first two
                        ' characters. For example, ">=5" gives ">=", "<>x" gives "<>", "=!x" gives
                        ' "=!" and "<5" gives "<".
                        Dim intOperatorLength As Byte = Regex.Matches(Left(lstSearchItems(j), 2), "(\>|\<|\=|\!)").Count
                        Dim myOperator As String = Left(lstSearchItems(j), intOperatorLength)
                        ' Both Tag parts must exist. A Tag without "|" makes the index throw, and
                        ' the exception is passed on.
                        Dim strDataField As String = Split(lstTBSearch(i).Tag, "|")(0)
                        Dim strDataType As String = Split(lstTBSearch(i).Tag, "|")(1)

                        ' Because the text was lowercased, "Leer" and "NICHT LEER" also select the
                        ' NULL tests.
                        If lstSearchItems(j).ToLower = "leer" Then
                            sResult = sResult & "[" & strDataField & "] IS NULL "
                        ElseIf lstSearchItems(j).ToLower = "nicht leer" Then
                            sResult = sResult & "[" & strDataField & "] IS NOT NULL "
                        Else
                            If intOperatorLength = 0 Then '= sign
                                Select Case strDataType
                                    Case "Zahl", "Währung"
                                        ' A number without an operator is a contains-match on the
                                        ' column's text form, with dots turned into commas, e.g.
                                        ' "12.5" gives LIKE '*12,5*'.
                                        sResult = sResult & "Convert([" & strDataField & "], System.String) LIKE '*" & Replace(lstSearchItems(j), ".", ",") & "*' "

                                    Case "Datum"
                                        If lstSearchItems(j).Contains("[COL]") Then 'Enth Eintrag aus Quickpicker
                                            ' A term that contains [COL] is inserted as it stands,
                                            ' with [COL] replaced by the field name.
                                            sResult = sResult & Replace(lstSearchItems(j), "[COL]", strDataField) & " "
                                        Else
                                            If Not IsDate(lstSearchItems(j)) Then
                                                'e = 2022 (Warum hier und nicht mehr in der Clause Section ???)
                                                If Len(lstSearchItems(j)) = 4 AndAlso IsNumeric(lstSearchItems(j)) Then

                                                    ' A four-digit number such as "2022" covers that
                                                    ' whole year, including both end days.
                                                    sResult = sResult & "[" & strDataField & "] >= #01/01/" & lstSearchItems(j) & "# AND "
                                                    sResult = sResult & "[" & strDataField & "] <= #12/31/" & lstSearchItems(j) & "# "
                                                    'e = 12.22
                                                ElseIf Len(lstSearchItems(j)) = 5 Then
                                                    Dim strYear = Replace(lstSearchItems(j), ".", "")
                                                    sResult = sResult & "[" & strDataField & "] >= #01/01/" & strYear & "# AND "
                                                    sResult = sResult & "[" & strDataField & "] <= #12/31/" & strYear & "# "
                                                End If
                                            Else
                                                ' Text that IsDate accepts is converted with the
                                                ' current culture and compared for equality as
                                                ' #MM/dd/yyyy#.
                                                Dim myDate As Date = lstSearchItems(j)
                                                sResult = sResult & "[" & strDataField & "] = #" & myDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# "
                                            End If
                                        End If
                                    Case Else
                                        ' For other types, a term without an operator is a
                                        ' contains-match with doubled single quotes, e.g. "o'neil"
                                        ' gives LIKE '*o''neil*'.
                                        sResult = sResult & "[" & strDataField & "] LIKE '*" & Replace(lstSearchItems(j), "'", "''") & "*' "
                                End Select
                            Else
                                If strDataType = "Datum" Then
                                    ' The text after the operator is converted to Date with the
                                    ' current culture. If it is not a date, this throws, and the
                                    ' exception reaches the caller.
                                    Dim myDate As Date = lstSearchItems(j).Substring(myOperator.Length)
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " #" & myDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# "
                                ElseIf strDataType = "Zeit" Then
                                    Dim myTime As Date = lstSearchItems(j).Substring(myOperator.Length)
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " #" & myTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# "
                                ElseIf strDataType = "Zahl" Or strDataType = "Währung" Then
                                    ' Decimal commas become dots and the value is left unquoted,
                                    ' e.g. ">12,5" gives "[F] > 12.5 ".
                                    Dim strWert As String = Replace(lstSearchItems(j).Substring(myOperator.Length), ",", ".")
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " " & strWert & " "
                                Else
                                    ' "=!" means does not contain and "<>" means not equal. Both
                                    ' also let NULL values through, which a plain comparison would
                                    ' drop.
                                    If myOperator = "=!" Or myOperator = "<>" Then
                                        If myOperator = "=!" Then
                                            sResult = sResult & "([" & strDataField & "] NOT LIKE '*" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "*' OR [" & strDataField & "] IS NULL) "
                                        Else
                                            sResult = sResult & "([" & strDataField & "] <> '" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "' OR [" & strDataField & "] IS NULL) "
                                        End If
                                    Else
                                        ' Any other operator compares as quoted text, e.g. ">m"
                                        ' gives "[F] > 'm' ".
                                        sResult = sResult & "[" & strDataField & "] " & myOperator & " '" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "' "
                                    End If
                                End If
                            End If
                        End If
                        If j < lstTokens.Count Then
                            ' The joiner that followed term j in the text is placed after that
                            ' term's condition, which keeps the user's order.
                            sResult = sResult & Trim(lstTokens(j)) & " "
                        End If
                    Next
                End If
            Next
        Catch
            Throw
        End Try
        Return sResult
    End Function

    ''' <summary>
    '''  9.11.2023 Methode für Search Row Filter Binding Source
    ''' </summary>
    ''' <param name="lstTBSearch"></param>
    ''' <returns></returns>
    Public Shared Function CreateRowFilterV2(lstTBSearch As List(Of Object)) As String
        ' CreateRowFilterV2 splits terms, joins boxes and handles operators the same way as
        ' CreateRowFilterV2_OLD. It differs for Datum terms without an operator, which are parsed
        ' here into either a single day or a half-open period.
        Dim sResult As String = ""
        ' Any exception stops processing and is passed on to the caller.
        Try
            For i = 0 To lstTBSearch.Count - 1
                If Len(lstTBSearch(i).Text & Nothing) > 0 Then
                    If sResult <> "" Then
                        'Falls ein custom Operator verwendet wird - e|Text|und
                        If Split(lstTBSearch(i).Tag, "|").Length > 2 Then
                            sResult = sResult & Split(lstTBSearch(i).Tag, "|")(2) & " "
                        Else
                            sResult = sResult & "AND " 'standard operator AND
                        End If
                    End If
                    Dim lstTokens As New ArrayList
                    Dim lstSearchItems As New ArrayList
                    Dim sTermStorage As String = ""
                    For Each sToken As String In Split(lstTBSearch(i).Text.ToLower, " ")
                        Select Case sToken
                            Case "and", "or", ";", "+", "und", "oder"
                                lstSearchItems.Add(Trim(sTermStorage))
                                sTermStorage = ""
                                Dim sOp = Replace(Replace(Replace(Replace(sToken, ";", " or "), "+", " and "), "und", " and "), "oder", " or ")
                                lstTokens.Add(sOp)
                            Case Else
                                sTermStorage = sTermStorage & sToken & " "
                        End Select
                    Next
                    lstSearchItems.Add(Trim(sTermStorage))
                    If lstSearchItems.Count <> (lstTokens.Count + 1) Then Return "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] < -999" 'Syntax Error
                    For j = 0 To lstSearchItems.Count - 1
                        Dim intOperatorLength As Byte = Regex.Matches(Left(lstSearchItems(j), 2), "(\>|\<|\=|\!)").Count
                        Dim myOperator As String = Left(lstSearchItems(j), intOperatorLength)
                        Dim strDataField As String = Split(lstTBSearch(i).Tag, "|")(0)
                        Dim strDataType As String = Split(lstTBSearch(i).Tag, "|")(1)

                        If lstSearchItems(j).ToLower = "leer" Then
                            sResult = sResult & "[" & strDataField & "] IS NULL "
                        ElseIf lstSearchItems(j).ToLower = "nicht leer" Then
                            sResult = sResult & "[" & strDataField & "] IS NOT NULL "
                        Else
                            If intOperatorLength = 0 Then '= sign
                                Select Case strDataType
                                    Case "Zahl", "Währung"
                                        sResult = sResult & "Convert([" & strDataField & "], System.String) LIKE '*" & Replace(lstSearchItems(j), ".", ",") & "*' "

                                    Case "Datum"
                                        If lstSearchItems(j).Contains("[COL]") Then
                                            sResult = sResult & Replace(lstSearchItems(j), "[COL]", strDataField) & " "
                                        Else
                                            ' myTimeSpanD records whether a whole period was
                                            ' recognised. If not, myStartDateD is one exact day.
                                            Dim token = lstSearchItems(j).Trim()
                                            Dim myStartDateD As Date
                                            Dim myEndDateD As Date
                                            Dim myTimeSpanD As Boolean = False
                                            Dim dtCurrentYear As Integer = Date.Today.Year
                                            ' Four digits mean a whole year, e.g. "2024" runs from
                                            ' #01/01/2024# up to, but not including, #01/01/2025#.
                                            If System.Text.RegularExpressions.Regex.IsMatch(token, "^\d{4}$") Then
                                                Dim nYYYY = Integer.Parse(token)
                                                myTimeSpanD = True
                                                myStartDateD = New Date(nYYYY, 1, 1)
                                                myEndDateD = New Date(nYYYY + 1, 1, 1)
                                            Else

                                                ' "a.b" is read as month.year when b is 13 or more
                                                ' or has four digits. Otherwise it is day.month in
                                                ' the current year. So "3.24" is March 2024,
                                                ' "03.2024" is March 2024, and "1.12" is the 1st of
                                                ' December this year.
                                                Dim mDM = System.Text.RegularExpressions.Regex.Match(token, "^\s*(?<a>\d{1,2})\.(?<b>\d{1,4})\s*$")
                                                If mDM.Success Then
                                                    Dim g1 = Integer.Parse(mDM.Groups("a").Value)
                                                    Dim g2 = Integer.Parse(mDM.Groups("b").Value)
                                                    If (g2 >= 13) OrElse (mDM.Groups("b").Value.Length = 4) Then
                                                        Dim mo = g1
                                                        Dim y = g2
                                                        ' Two-digit years are taken as 2000 plus the value,
                                                        ' e.g. 24 becomes 2024.
                                                        If y < 100 Then y += 2000
                                                        ' An out-of-range month throws ArgumentException.
                                                        ' The outer Catch passes it on to the caller.
                                                        If mo < 1 OrElse mo > 12 Then Throw New ArgumentException("Ungültiger Monat: " & token)
                                                        myTimeSpanD = True
                                                        myStartDateD = New Date(y, mo, 1)
                                                        myEndDateD = myStartDateD.AddMonths(1)
                                                    Else
                                                        Dim mo = g2
                                                        Dim d = g1
                                                        If mo < 1 OrElse mo > 12 Then Throw New ArgumentException("Ungültiger Monat: " & token)
                                                        ' The day is checked against the month length in the
                                                        ' current year, so 29.2 is accepted only in a leap
                                                        ' year. An invalid value throws, and the outer Catch
                                                        ' passes the exception on to the caller.
                                                        Dim maxD = Date.DaysInMonth(dtCurrentYear, mo)
                                                        If d < 1 OrElse d > maxD Then Throw New ArgumentException("Ungültiger Tag: " & token)
                                                        myStartDateD = New Date(dtCurrentYear, mo, d)
                                                    End If
                                                Else
                                                    ' This pattern covers a month with an optional
                                                    ' leading or trailing dot and an optional year of 2
                                                    ' to 4 digits, e.g. ".3", "3.", "3" or ".3.24".
                                                    ' Without a year, the current year is used.
                                                    Dim mM = System.Text.RegularExpressions.Regex.Match(token, "^\s*\.?(?<m>\d{1,2})(?:\.(?<y>\d{2,4}))?\.?\s*$")
                                                    If mM.Success Then
                                                        Dim mo = Integer.Parse(mM.Groups("m").Value)
                                                        If mo < 1 OrElse mo > 12 Then Throw New ArgumentException("Ungültiger Monat: " & token)

                                                        Dim y = dtCurrentYear
                                                        If mM.Groups("y").Success Then
                                                            y = Integer.Parse(mM.Groups("y").Value)
                                                            If y < 100 Then y += 2000
                                                        End If

                                                        myTimeSpanD = True
                                                        myStartDateD = New Date(y, mo, 1)
                                                        myEndDateD = myStartDateD.AddMonths(1)
                                                    Else
                                                        ' Remaining text must be a full German-style date
                                                        ' such as "1.2.2024" or "01.02.24". Otherwise
                                                        ' ParseExact throws FormatException, which reaches
                                                        ' the caller.
                                                        myStartDateD = Date.ParseExact(token, New String() {"d.M.yyyy", "dd.MM.yyyy", "d.M.yy", "dd.MM.yy"}, Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None)
                                                    End If
                                                End If
                                            End If
                                            ' A period becomes start <= column < start of the next
                                            ' period, so times on the last day are included. A
                                            ' single day becomes an equality test.
                                            If myTimeSpanD Then
                                                sResult = sResult & "[" & strDataField & "] >= #" & myStartDateD.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# AND [" & strDataField & "] < #" & myEndDateD.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
                                            Else
                                                sResult = sResult & "[" & strDataField & "] = #" & myStartDateD.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
                                            End If
                                        End If
                                    Case Else
                                        sResult = sResult & "[" & strDataField & "] LIKE '*" & Replace(lstSearchItems(j), "'", "''") & "*' "
                                End Select
                            Else
                                If strDataType = "Datum" Then
                                    ' With an operator, the Date conversion and #MM/dd/yyyy# form
                                    ' are the same as in CreateRowFilterV2_OLD.
                                    Dim myDate As Date = lstSearchItems(j).Substring(intOperatorLength)
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " #" & myDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# "
                                ElseIf strDataType = "Zeit" Then
                                    Dim myTime As Date = lstSearchItems(j).Substring(myOperator.Length)
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " #" & myTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# "
                                ElseIf strDataType = "Zahl" Or strDataType = "Währung" Then
                                    Dim strWert As String = Replace(lstSearchItems(j).Substring(myOperator.Length), ",", ".")
                                    sResult = sResult & "[" & strDataField & "] " & myOperator & " " & strWert & " "
                                Else
                                    If myOperator = "=!" Or myOperator = "<>" Then
                                        If myOperator = "=!" Then
                                            sResult = sResult & "([" & strDataField & "] NOT LIKE '*" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "*' OR [" & strDataField & "] IS NULL) "
                                        Else
                                            sResult = sResult & "([" & strDataField & "] <> '" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "' OR [" & strDataField & "] IS NULL) "
                                        End If
                                    Else
                                        sResult = sResult & "[" & strDataField & "] " & myOperator & " '" & Replace(Trim(lstSearchItems(j).Substring(intOperatorLength)), "'", "''") & "' "
                                    End If
                                End If
                            End If
                        End If
                        If j < lstTokens.Count Then
                            sResult = sResult & Trim(lstTokens(j)) & " "
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Erstellt ein Such Filter für das RowFilter des binding Source des Search-in derty Views
    ''' </summary>
    ''' <param name="lstTBSearch">List of Object deklainiert als Listbox</param>
    Public Shared Function CreateRowFilter(lstTBSearch As List(Of Object)) As String
        ' Each box with text adds one condition, and conditions are always joined with AND. Tag
        ' holds "field|type". Compared values are always written as quoted text. Datum boxes whose
        ' text contains " and " or " or " are instead built into a grouped clause.
        Dim sOperator As String
        Dim sTerms, sResult As String
        sOperator = ""
        sResult = ""
        sTerms = ""
        Dim objOriginalTag As Object
        ' Each box runs in its own Try so that the Finally can restore a temporarily replaced Tag.
        For i = 0 To lstTBSearch.Count - 1
            Try
            If Len(lstTBSearch(i).Text & Nothing) > 0 Then
                ' A Filtergenerator item whose Tag is not a string gets the plain Tag
                ' "ColumnCaption|Text", so the Split calls below find a field and a type. objOriginalTag
                ' holds the original Tag for the write-back in the Finally below.
                If lstTBSearch(i).Tag.GetType.Name <> "String" And
                    lstTBSearch(i).name = "Filtergenerator" Then
                    If Not IsNothing(lstTBSearch(i).Tag) Then
                        objOriginalTag = lstTBSearch(i).Tag
                        lstTBSearch(i).Tag = "ColumnCaption|Text"
                    End If
                End If
                ' The spaces around the words mean that only separate words count, e.g. "sandra"
                ' does not trigger this branch.
                If InStr(lstTBSearch(i).Text.tolower, " and ") > 0 Or InStr(lstTBSearch(i).Text.tolower, " or ") > 0 Then
                    If Split(lstTBSearch(i).Tag, "|")(1) = "Datum" Then
                        Dim dbSet As String = ""
                        ' The text is split on ":", "/" and spaces. For example, ">= 01.01.2022
                        ' and <= 31.12.2022" gives operator, value, joiner, operator, value.
                        Dim searchTerms() As String = lstTBSearch(i).Text.tolower.Split({":"c, "/"c, " "c})
                        Dim sPrevious As String = sResult
                        sResult = ""
                        If searchTerms.Length < 3 Then Exit Function
                        For n As Integer = 0 To searchTerms.Length - 1
                            If searchTerms(n).Contains(">") Or searchTerms(n).Contains("<") Or searchTerms(n).Contains("=") Then
                                ' A part containing <, > or = is the operator, and the part after
                                ' it is its value.
                                sOperator = searchTerms(n)
                                ' An operator that is the last part has no value and is skipped.
                                If n + 1 >= searchTerms.Length Then Continue For
                                sTerms = searchTerms(n + 1)
                                If Len(sTerms & "") = 0 Then Continue For
                                If Len(sResult) > 0 Then
                                    sResult = sResult & " " & dbSet & " "
                                End If

                                ' For the example, this builds "[F] >= '01.01.2022' and [F] <=
                                ' '31.12.2022'", using the last seen and/or word as the joiner.
                                sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & sTerms & "'"
                            Else
                                If searchTerms(n).Contains("and") Or searchTerms(n).Contains("or") Then
                                    ' An and/or word is stored as the joiner and only takes effect
                                    ' when the next condition is added.
                                    dbSet = searchTerms(n)
                                Else
                                    If searchTerms(n) <> sTerms Then
                                        If Len(sResult) > 0 Then
                                            sResult = sResult & " " & dbSet & " "
                                        End If
                                        If Split(lstTBSearch(i).Tag, "|")(1) = "Zahl" Then
                                            sOperator = "LIKE"
                                            sResult = sResult & "Convert([" & Split(lstTBSearch(i).Tag, "|")(0) & "], System.String) " & sOperator & " '*" & sTerms & "*'"
                                        Else
                                            sOperator = "LIKE"
                                        End If
                                        sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & sTerms & "'"
                                    End If
                                End If
                            End If
                        Next
                        ' Conditions built before this box are kept, and this box's conditions are
                        ' added in parentheses with AND.
                        If Len(sPrevious) > 0 Then
                            sResult = sPrevious & If(Len(sResult) > 0, " AND (" & sResult & ")", "")
                        End If
                        Continue For
                    End If
                Else
                    If Split(lstTBSearch(i).Tag, "|")(1) = "Text" Then
                    End If
                End If

                ' The first space-separated word counts as an operator only if it is exactly <, >,
                ' <> or =, e.g. "> 100" gives "[F] > '100'".
                Dim strOperator As String = Split(lstTBSearch(i).Text, " ")(0)
                Select Case strOperator
                    Case "<", ">", "<>", "="
                        sOperator = Split(lstTBSearch(i).Text, " ")(0)
                        ' Replace removes every occurrence of the operator text, not only the
                        ' leading one, before trimming.
                        sTerms = Trim(Replace(lstTBSearch(i).Text, sOperator, ""))
                        ' A box holding only an operator adds no condition.
                        If Len(sTerms & "") = 0 Then Continue For
                        If Len(sResult) > 0 Then
                            sResult = sResult & " AND "
                        End If
                        sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & Replace(sTerms, "'", "''") & "'"
                    Case Else

                        ' Two-character operators written directly before the value, e.g. ">=100",
                        ' are handled here.
                        Select Case Left(lstTBSearch(i).Text, 2)
                            Case "<>"
                                sOperator = Left(lstTBSearch(i).Text, 2)
                                sTerms = Trim(Replace(lstTBSearch(i).Text, sOperator, ""))
                                If Len(sTerms & "") = 0 Then Continue For
                                If Len(sResult) > 0 Then
                                    sResult = sResult & " AND "
                                End If
                                sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & Replace(sTerms, "'", "''") & "'"
                                Continue For
                            Case ">="
                                sOperator = Left(lstTBSearch(i).Text, 2)
                                sTerms = Trim(Replace(lstTBSearch(i).Text, sOperator, ""))
                                If Len(sTerms & "") = 0 Then Continue For
                                If Len(sResult) > 0 Then
                                    sResult = sResult & " AND "
                                End If
                                sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & Replace(sTerms, "'", "''") & "'"
                                Continue For
                            Case "<="
                                sOperator = Left(lstTBSearch(i).Text, 2)
                                sTerms = Trim(Replace(lstTBSearch(i).Text, sOperator, ""))
                                If Len(sTerms & "") = 0 Then Continue For
                                If Len(sResult) > 0 Then
                                    sResult = sResult & " AND "
                                End If
                                sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & Replace(sTerms, "'", "''") & "'"
                                Continue For
                            Case Else
                                ' A single-character operator written directly before the value,
                                ' e.g. "<5", gives "[F] < '5'".
                                Dim y As String = Left(lstTBSearch(i).Text, 1)
                                Select Case y
                                    Case "<", ">", "="
                                        sOperator = Left(lstTBSearch(i).Text, 1)
                                        sTerms = Trim(Replace(lstTBSearch(i).Text, sOperator, ""))
                                        If Len(sTerms & "") = 0 Then Continue For
                                        If Len(sResult) > 0 Then
                                            sResult = sResult & " AND "
                                        End If
                                        sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '" & Replace(sTerms, "'", "''") & "'"
                                        Continue For
                                End Select

                                ' Without an operator the text is a contains-match. Zahl columns
                                ' are first converted to their text form.
                                If Split(lstTBSearch(i).Tag, "|")(1) = "Zahl" Then
                                    sOperator = "LIKE"
                                    sTerms = lstTBSearch(i).Text
                                    If Len(sResult) > 0 Then
                                        sResult = sResult & " AND "
                                    End If
                                    sResult = sResult & "Convert([" & Split(lstTBSearch(i).Tag, "|")(0) & "], System.String) " & sOperator & " '*" & sTerms & "*'"
                                Else
                                    sOperator = "LIKE"
                                    sTerms = lstTBSearch(i).Text
                                    If Len(sResult) > 0 Then
                                        sResult = sResult & " AND "
                                    End If

                                    sResult = sResult & "[" & Split(lstTBSearch(i).Tag, "|")(0) & "] " & sOperator & " '*" & Replace(sTerms, "'", "''") & "*'"
                                End If
                        End Select
                End Select
            End If
            Finally
            ' Runs also when the body is left with Continue For, so the original Tag is always back
            ' before the next box.
            If Not IsNothing(objOriginalTag) Then
                lstTBSearch(i).Tag = objOriginalTag
                objOriginalTag = Nothing
            End If
            End Try
        Next
        ' The accumulated conditions are returned. The result is "" when every box was empty or
        ' held only an operator.
        CreateRowFilter = sResult
    End Function


End Class
