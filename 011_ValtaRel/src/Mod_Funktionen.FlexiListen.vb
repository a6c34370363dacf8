' Helpers for the flexi lists and the current main page. They fill a country combo box from a
' session temp table and turn stored column names into the captions held in the local SQLite table
' tblFlexiColumns, both inside free message text and inside a flexi row filter that is then
' rewritten as readable German with dd.MM.yyyy dates. They also set the status of an order
' reminder, refresh the parts of the page open in DicMainPages, read the database size and server
' edition, and store the user's current year. A final pair tests whether a latitude/longitude
' point lies inside a WKT polygon, first repairing loosely written polygon text. Most of them read
' module-level state rather than parameters: the connection settings, strActSQLiteDatabase,
' lngActSourceID, lngActDBObjectID, lngActClientID/lngActUserID and the shared strSQL buffer.
Imports System.Globalization
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports ValtaRel.Functions
Imports ValtaRel.SetValues
Imports ValtaRel.LANG
Imports ValtaRel.SQL
Imports ValtaRel.Ressourcenmanager
Imports LiveCharts
Imports LiveCharts.Wpf
Imports Microsoft.SqlServer.Types
Imports Newtonsoft.Json
Imports Ressource_Manager.MapPage
Imports Ressource_Manager.Ressource_Manager
Imports Ressource_Manager.Timesheet

Partial Module Mod_Funktionen

#Region "GLoabale Variablen"

#End Region

#Region "Setzung/Übersetzung"

    ''' <summary>
    ''' A #-prefixed table is a local temp table that only this connection's session can see. The
    ''' create, the insert and the SetComboSource query must therefore all run on the same open
    ''' SQLConn. The table lasts until that session ends, so a second call on the same session runs
    ''' into the table that already exists.
    ''' </summary>
    Public Sub SetLänderkennung(cbo As ComboBox, SQLConn As SqlClient.SqlConnection)

        Dim SQL As String = "
            CREATE TABLE #TempCountries (
            CountryCode VARCHAR(5),
            CountryName VARCHAR(100));"

        Using Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, SQLConn)
            Command.ExecuteNonQuery()
        End Using

        ' The combo later sorts by CountryName, so the entry 'Deutschland' for DE falls under D
        ' among the English names.
        SQL = "
        INSERT INTO #TempCountries (CountryCode, CountryName)
        VALUES
        ('AD', 'Andorra'), ('AE', 'United Arab Emirates'), ('AF', 'Afghanistan'), ('AG', 'Antigua and Barbuda'), ('AI', 'Anguilla'), ('AL', 'Albania'),
        ('AM', 'Armenia'), ('AO', 'Angola'), ('AQ', 'Antarctica'),    ('AR', 'Argentina'),    ('AS', 'American Samoa'),    ('AT', 'Austria'),    ('AU', 'Australia'),
        ('AW', 'Aruba'),    ('AX', 'Åland Islands'),    ('AZ', 'Azerbaijan'),    ('BA', 'Bosnia and Herzegovina'),    ('BB', 'Barbados'),    ('BD', 'Bangladesh'),
        ('BE', 'Belgium'),    ('BF', 'Burkina Faso'),    ('BG', 'Bulgaria'),    ('BH', 'Bahrain'),    ('BI', 'Burundi'),    ('BJ', 'Benin'),    ('BL', 'Saint Barthélemy'),
        ('BM', 'Bermuda'),    ('BN', 'Brunei Darussalam'),    ('BO', 'Bolivia, Plurinational State of'),    ('BQ', 'Bonaire, Sint Eustatius and Saba'),
        ('BR', 'Brazil'),    ('BS', 'Bahamas'),    ('BT', 'Bhutan'),    ('BV', 'Bouvet Island'),    ('BW', 'Botswana'),    ('BY', 'Belarus'),    ('BZ', 'Belize'),
        ('CA', 'Canada'),    ('CC', 'Cocos (Keeling) Islands'),    ('CD', 'Congo, the Democratic Republic of the'),    ('CF', 'Central African Republic'),
        ('CG', 'Congo'),    ('CH', 'Switzerland'),    ('CI', 'Côte dIvoire'),    ('CK', 'Cook Islands'),    ('CL', 'Chile'),    ('CM', 'Cameroon'),    ('CN', 'China'),    ('CO', 'Colombia'),    ('CR', 'Costa Rica'),
        ('CU', 'Cuba'),    ('CV', 'Cabo Verde'),    ('CW', 'Curaçao'),    ('CX', 'Christmas Island'),    ('CY', 'Cyprus'),    ('CZ', 'Czechia'),
        ('DE', 'Deutschland'),    ('DJ', 'Djibouti'),    ('DK', 'Denmark'),    ('DM', 'Dominica'),    ('DO', 'Dominican Republic'),    ('DZ', 'Algeria'),
        ('EC', 'Ecuador'),    ('EE', 'Estonia'),    ('EG', 'Egypt'),    ('EH', 'Western Sahara'),    ('ER', 'Eritrea'),    ('ES', 'Spain'),
        ('ET', 'Ethiopia'),    ('FI', 'Finland'),    ('FJ', 'Fiji'),    ('FK', 'Falkland Islands (Malvinas)'),    ('FM', 'Micronesia, Federated States of'),
        ('FO', 'Faroe Islands'),    ('FR', 'France'),    ('GA', 'Gabon'),    ('GB', 'United Kingdom of Great Britain and Northern Ireland'),
        ('GD', 'Grenada'),    ('GE', 'Georgia'),    ('GF', 'French Guiana'),    ('GG', 'Guernsey'),    ('GH', 'Ghana'),
        ('GI', 'Gibraltar'),    ('GL', 'Greenland'),    ('GM', 'Gambia'),    ('GN', 'Guinea'),    ('GP', 'Guadeloupe'),    ('GQ', 'Equatorial Guinea'),
        ('GR', 'Greece'),    ('GS', 'South Georgia and the South Sandwich Islands'),    ('GT', 'Guatemala'),    ('GU', 'Guam'),    ('GW', 'Guinea-Bissau'),
        ('GY', 'Guyana'),    ('HK', 'Hong Kong'),    ('HM', 'Heard Island and McDonald Islands'),    ('HN', 'Honduras'),
        ('HR', 'Croatia'),    ('HT', 'Haiti'),    ('HU', 'Hungary'),    ('ID', 'Indonesia'),    ('IE', 'Ireland'),    ('IL', 'Israel'),    ('IM', 'Isle of Man'),
        ('IN', 'India'),    ('IO', 'British Indian Ocean Territory'),    ('IQ', 'Iraq'),    ('IR', 'Iran, Islamic Republic of'),    ('IS', 'Iceland'),
        ('IT', 'Italy'),    ('JE', 'Jersey'),    ('JM', 'Jamaica'),    ('JO', 'Jordan'),    ('JP', 'Japan'),    ('KE', 'Kenya'),    ('KG', 'Kyrgyzstan'),
        ('KH', 'Cambodia'),    ('KI', 'Kiribati'),    ('KM', 'Comoros'),    ('KN', 'Saint Kitts and Nevis'),    ('KP', 'Korea, Democratic Peoples Republic of'),
        ('KR', 'Korea, Republic of'),    ('KW', 'Kuwait'),    ('KY', 'Cayman Islands'),    ('KZ', 'Kazakhstan'),    ('LA', 'Lao People\s Democratic Republic'),
        ('LB', 'Lebanon'),    ('LC', 'Saint Lucia'),    ('LI', 'Liechtenstein'),    ('LK', 'Sri Lanka'),    ('LR', 'Liberia'),    ('LS', 'Lesotho'),
        ('LT', 'Lithuania'),    ('LU', 'Luxembourg'),    ('LV', 'Latvia'),    ('LY', 'Libya'),    ('MA', 'Morocco'),    ('MC', 'Monaco'),    ('MD', 'Moldova, Republic of'),
        ('ME', 'Montenegro'),    ('MF', 'Saint Martin (French part)'),    ('MG', 'Madagascar'),    ('MH', 'Marshall Islands'),    ('MK', 'Macedonia, the former Yugoslav Republic of'),
        ('ML', 'Mali'),    ('MM', 'Myanmar'),    ('MN', 'Mongolia'),    ('MO', 'Macao'),    ('MP', 'Northern Mariana Islands'),    ('MQ', 'Martinique'),
        ('MR', 'Mauritania'),    ('MS', 'Montserrat'),    ('MT', 'Malta'),    ('MU', 'Mauritius'),    ('MV', 'Maldives'),    ('MW', 'Malawi'),
        ('MX', 'Mexico'),    ('MY', 'Malaysia'),    ('MZ', 'Mozambique'),    ('NA', 'Namibia'),    ('NC', 'New Caledonia'),    ('NE', 'Niger'),
        ('NF', 'Norfolk Island'),    ('NG', 'Nigeria'),    ('NI', 'Nicaragua'),    ('NL', 'Netherlands'),    ('NO', 'Norway'),    ('NP', 'Nepal'),
        ('NR', 'Nauru'),    ('NU', 'Niue'),    ('NZ', 'New Zealand'),    ('OM', 'Oman'),    ('PA', 'Panama'),    ('PE', 'Peru'),    ('PF', 'French Polynesia'),
        ('PG', 'Papua New Guinea'),    ('PH', 'Philippines'),    ('PK', 'Pakistan'),    ('PL', 'Poland'),    ('PM', 'Saint Pierre and Miquelon'),
        ('PN', 'Pitcairn'),    ('PR', 'Puerto Rico'),    ('PS', 'Palestine, State of'),    ('PT', 'Portugal'),    ('PW', 'Palau'),    ('PY', 'Paraguay'),
        ('QA', 'Qatar'),    ('RE', 'Réunion'),    ('RO', 'Romania'),    ('RS', 'Serbia'),    ('RU', 'Russian Federation'),    ('RW', 'Rwanda'),
        ('SA', 'Saudi Arabia'),    ('SB', 'Solomon Islands'),    ('SC', 'Seychelles'),    ('SD', 'Sudan'),    ('SE', 'Sweden'),    ('SG', 'Singapore'),
        ('SH', 'Saint Helena, Ascension and Tristan da Cunha'),    ('SI', 'Slovenia'),    ('SJ', 'Svalbard and Jan Mayen'),    ('SK', 'Slovakia'),
        ('SL', 'Sierra Leone'),    ('SM', 'San Marino'),    ('SN', 'Senegal'),    ('SO', 'Somalia'),    ('SR', 'Suriname'),    ('SS', 'South Sudan'),
        ('ST', 'Sao Tome and Principe'),    ('SV', 'El Salvador'),    ('SX', 'Sint Maarten (Dutch part)'),    ('SY', 'Syrian Arab Republic'),
        ('SZ', 'Swaziland'),    ('TC', 'Turks and Caicos Islands'),    ('TD', 'Chad'),    ('TF', 'French Southern Territories'),    ('TG', 'Togo'),
        ('TH', 'Thailand'),    ('TJ', 'Tajikistan'),    ('TK', 'Tokelau'),    ('TL', 'Timor-Leste'),    ('TM', 'Turkmenistan'),    ('TN', 'Tunisia'),
        ('TO', 'Tonga'),    ('TR', 'Turkey'),    ('TT', 'Trinidad and Tobago'),    ('TV', 'Tuvalu'),    ('TW', 'Taiwan, Province of China'),
        ('TZ', 'Tanzania, United Republic of'),    ('UA', 'Ukraine'),    ('UG', 'Uganda'),    ('UM', 'United States Minor Outlying Islands'),
        ('US', 'United States of America'),    ('UY', 'Uruguay'),    ('UZ', 'Uzbekistan'),    ('VA', 'Holy See'),    ('VC', 'Saint Vincent and the Grenadines'),
        ('VE', 'Venezuela, Bolivarian Republic of'),    ('VG', 'Virgin Islands, British'),    ('VI', 'Virgin Islands, U.S.'),    ('VN', 'Viet Nam'),
        ('VU', 'Vanuatu'),    ('WF', 'Wallis and Futuna'),    ('WS', 'Samoa'),    ('YE', 'Yemen'),    ('YT', 'Mayotte'),
        ('ZA', 'South Africa'),    ('ZM', 'Zambia'),    ('ZW', 'Zimbabwe'),    ('1A', 'Kosovo'),    ('XI', 'United Kingdom (Northern Ireland)')"

        Using Command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, SQLConn)
            Command.ExecuteNonQuery()
        End Using

        ' The select runs on the same connection because #TempCountries exists only in this
        ' session. CountryName and CountryCode are the two columns the temp table holds.
        SetComboSource(cbo, "SELECT * FROM #TempCountries ORDER BY CountryName", "CountryName|Text", "CountryName", "CountryCode", SQLConn)

    End Sub


    ''' <summary>
    ''' Überprüft und optimiert die Nachricht durch das Ersetzen von Spalten durch ihre Beschreibungen.
    ''' </summary>
    ''' <param name="SourceID">Die ID der Quelle, von der die Spalten optimiert werden sollen.</param>
    ''' <param name="Column">Die Spalte, für die die Beschreibung abgerufen werden soll.</param>
    ''' <param name="Message">Die zu optimierende Nachricht.</param>
    ''' <returns>Eine optimierte Nachricht, bei der Spalten durch ihre Beschreibungen ersetzt wurden.</returns>
    Public Function CheckAndOptimizeMessageText(SourceID As Long, Column As String, Message As String) As String

        'Diese Funktion gleicht die Spalten in einer Nachricht ab, und wenn sie als Spalten erkannt werden, sucht sie nach ihrer Beschreibung und ersetzt sie durch diese Beschreibung. 
        'Zum Beispiel wird aus Strasse => Straße

        'SourceID gibt an, welcher Quelle die Spalte angehört, und Column gibt an, nach welcher Spalte in der Nachricht gesucht werden soll.

        'Die Funktion sucht ggf. die Beschriftung für die angefragte Spalte und ersetzt die Spalte in der Nachricht dadurch. Wenn keine Beschriftung gefunden wird, wird die Originalnachricht zurückgegeben.

        Dim strOutMessage As String = Message
        ' Stays empty when no caption row exists. Len("") and Len(Nothing) are both 0, so in
        ' either case the message comes back unchanged.
        Dim Descr As String = ""
        ' Lookups and matches use the bare name, so Column may arrive as "[Strasse]" or "Strasse".
        Dim Col As String = Column.Replace("[", "").Replace("]", "") 'Den Spaltennamen von den eckigen Klammern befreien.

        Dim strSQL = "SELECT ColumnCaption
        FROM tblFlexiColumns
        WHERE ColumnName=@ColumnName AND FlexiSourceID=@SourceID"

        ' Opens its own SQLite connection for each call, so the method needs no caller state apart
        ' from strActSQLiteDatabase.
        Using SQLiteConn = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using Command = New System.Data.SQLite.SQLiteCommand(strSQL, SQLiteConn)
                Command.Parameters.AddWithValue("@ColumnName", Col)
                Command.Parameters.AddWithValue("@SourceID", SourceID)
                Using Reader = Command.ExecuteReader
                    If Reader.Read = True Then
                        ' Only the first row is used. A NULL caption becomes Nothing, which the
                        ' length check below treats as "no caption".
                        Descr = Nz(Reader("ColumnCaption"), Nothing)
                    End If
                End Using
            End Using
        End Using

        ' For example, with Col "Strasse" and Descr "Straße", "[Strasse] fehlt, Strassen ok"
        ' becomes "'Straße' fehlt, Strassen ok". All three matched forms end up wrapped in single
        ' quotes.
        If Len(Descr) > 0 Then
            ' Bracketed, quoted and bare forms are replaced in one pass, so inserted captions are
            ' not scanned again and the bare name only counts as a whole word. The comparison
            ' is case-sensitive, so "strasse" is left alone.
            strOutMessage = Regex.Replace(strOutMessage, "\[" & Regex.Escape(Col) & "\]|'" & Regex.Escape(Col) & "'|(?<!\w)" & Regex.Escape(Col) & "(?!\w)", Function(m As Match) "'" & Descr & "'")

        End If

        Return strOutMessage

    End Function

    ''' <summary>
    ''' Status 5 marks the reminder as done: the current time goes into ErledigtAm and Erledigt is
    ''' set to 1. Any other status clears both fields again.
    ''' </summary>
    Public Sub UpdateAuftragsstatus(AuftragsErinnID As Long, Status As Long)

        Dim lngStatus As Long
        lngStatus = Status

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            If lngStatus = 5 Then
                Dim dicVal As New Dictionary(Of String, String)
                ' The Long is converted implicitly to String. The values in dicVal are SQL
                ' fragments, which is why the date below carries its own quotes.
                dicVal.Add("Status", lngStatus)
                dicVal.Add("ErledigtAm", "'" & FormatDateToSQLDate(Now) & "'")
                dicVal.Add("Erledigt", "1")
                UpdateTable("tblAuftragserinnerung", "AuftragsErinnID", AuftragsErinnID, "", dicVal, SQLConn)
            Else
                ' The statement is built by concatenation into the shared module-level strSQL.
                ' Only the two Long values are inserted into it.
                strSQL = "UPDATE [tblAuftragserinnerung] SET [Status] = " & lngStatus & ", [ErledigtAm] = Null, [Erledigt] = 0 
                WHERE [tblAuftragserinnerung].[AuftragsErinnID] = " & AuftragsErinnID & ""

                ' Only this branch shows errors in a message box. Exceptions from UpdateTable in
                ' the status-5 branch go back to the caller.
                Try
                    ExecuteSQLString(strSQL, SQLConn, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End Using

    End Sub


    ''' <summary>
    ''' Works on the page stored under lngActDBObjectID. By default the combo boxes and the flexi
    ''' list are refreshed; the page-specific refresh runs only on request.
    ''' </summary>
    Public Sub RefreshPageData(Optional RefreshComboboxen As Boolean = True, Optional RefreshFlexi As Boolean = True, Optional RefreshSpecial As Boolean = False)

        Try

            ' The connection is opened even when only the flexi list or the special refresh is
            ' requested, but only SetComboboxen uses it.
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Try
                    If RefreshComboboxen = True Then
                        ' The flag is raised only while the combo boxes are refilled. The Finally
                        ' block lowers it again even when SetComboboxen throws, so the page is not
                        ' left open to changes.
                        DicMainPages(lngActDBObjectID).MainPagePropertys.boolAllowChanges = True
                        Try
                            DicMainPages(lngActDBObjectID).SetComboboxen(SQLConn)
                        Finally
                            DicMainPages(lngActDBObjectID).MainPagePropertys.boolAllowChanges = False
                        End Try
                    End If
                Catch ex As Exception

                End Try

                ' Each refresh step has its own Try, so a failure in one step does not stop the
                ' next. All errors are silently ignored.
                Try
                    If RefreshFlexi = True Then
                        DicMainPages(lngActDBObjectID).GetUC_Flexi.RefreshUCFlexi()
                    End If
                Catch ex As Exception

                End Try

                Try
                    If RefreshSpecial = True Then
                        DicMainPages(lngActDBObjectID).RefreshPage()
                    End If
                Catch ex As Exception

                End Try


            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the size of the data files (type ROWS, so log files are not counted) of
    ''' strActDatabase, in gigabytes. The SQLConn may point to any database on the server because
    ''' the name is resolved with DB_ID.
    ''' </summary>
    Public Function GetSQLDBSize(SQLConn As SqlClient.SqlConnection) As Double

        Dim dblSize As Double = 0

        ' The size column counts 8 KB pages. For example, 131072 pages × 8 = 1048576 KB, / 1024 =
        ' 1024 MB, / 1024 = 1 GB. Casting to bigint before SUM keeps large page totals from
        ' overflowing int. If the database name is unknown, the GROUP BY yields no row and the
        ' function returns 0.
        Dim SQL As String = "SELECT SUM(CAST(size AS bigint)) * 8.0 / 1024 / 1024 AS SizeGB
        FROM sys.master_files
        WHERE database_id = DB_ID(@DatabaseName) AND type_desc = 'ROWS'
        GROUP BY database_id;"

        Using Command = New SqlClient.SqlCommand(SQL, SQLConn)
            Command.Parameters.Add("@DatabaseName", SqlDbType.NVarChar).Value = strActDatabase
            Using Reader = Command.ExecuteReader
                If Reader.Read = True Then
                    dblSize = Nz(Reader("SizeGB"), 0)
                End If
            End Using
        End Using

        Return dblSize

    End Function

    ''' <summary>
    ''' Returns "" if no row is read and Nothing if SERVERPROPERTY yields NULL.
    ''' </summary>
    Public Function GetSQLEdition(SQLConn As SqlClient.SqlConnection) As String

        Dim strEdition As String = ""

        Dim SQL As String = "SELECT SERVERPROPERTY('Edition') AS Edition"

        Using Command = New SqlClient.SqlCommand(SQL, SQLConn)
            Using Reader = Command.ExecuteReader
                If Reader.Read = True Then
                    strEdition = Nz(Reader("Edition"), Nothing)
                End If
            End Using
        End Using

        Return strEdition

    End Function

    Public Sub SetActYearInFieldValue(Year As Long, SQLConn As SqlClient.SqlConnection)


        Dim FieldName As List(Of String)
        Dim lngFieldValueID As Long

        ' The year is stored per client and user under "ValtaRel_CurrentUserYear". The first call
        ' inserts it and later calls update the existing entry.
        FieldName = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "ValtaRel_CurrentUserYear", "", "", SQLConn)

        If FieldName.Count = 0 Then
            SetFieldValue("", Year, lngActClientID, lngActUserID, "", "ValtaRel_CurrentUserYear", "", "", SQLConn)
        Else
            ' When an entry exists, its ID is taken from index 1 of the returned list, not index
            ' 0, and converted implicitly to Long.
            lngFieldValueID = FieldName(1)
            ' Only the FieldValue column is changed. The blank arguments leave the other parts of
            ' the entry alone.
            UpdateFieldValue(lngFieldValueID, "", "", "", "", "", "", "", "", "FieldValue", Year, False, SQLConn)
        End If

    End Sub

#End Region

#Region "FlexiListen"

    ''' <summary>
    ''' Builds a display text from the flexi list's row filter. The order matters: captions are
    ''' replaced first, while the [..] names are still intact, and dates are normalized last. If an
    ''' exception occurs, the text converted so far is returned.
    ''' </summary>
    Public Function GetUCFlexiFilter_GetFilter(UC As UC_Flexi) As String
        Dim rowFilter As String = ""

        Try
            rowFilter = UC.ViewRowFilter
            rowFilter = SetFieldCaption(rowFilter)
            ' The \s* on both sides absorbs the surrounding whitespace, so each keyword ends up
            ' with exactly one space on each side. IgnoreCase also catches "like" and "Like".
            rowFilter = Regex.Replace(rowFilter, "\s*\bLIKE\b\s*", " Wie ", RegexOptions.IgnoreCase)
            rowFilter = Regex.Replace(rowFilter, "\s*\bAND\b\s*", " und ", RegexOptions.IgnoreCase)
            rowFilter = Regex.Replace(rowFilter, "\s*\bOR\b\s*", " oder ", RegexOptions.IgnoreCase)
            ' These two steps strip the Convert call. For example, "Convert([PLZ], System.String)
            ' LIKE '1%'" becomes "([PLZ]) Wie '1%'".
            rowFilter = Regex.Replace(rowFilter, ", System\.String", "")
            rowFilter = Regex.Replace(rowFilter, "\bConvert\b", "", RegexOptions.IgnoreCase)
            rowFilter = GetUCFlexiFilter_NormalizeRowFilterDates(rowFilter)

        Catch ex As Exception

        End Try

        Return rowFilter

    End Function

    ''' <summary>
    ''' A null or blank filter, and any exception, leave the text as it was. Captions are looked up
    ''' under the global lngActSourceID, not under a source passed in.
    ''' </summary>
    Public Function SetFieldCaption(rowFilter As String) As String

        'Suche alle Spaltennamen in eckigen Klammern mit regex und ersetze sie durch ihre Spaltenbeschriftung

        Dim result As String = rowFilter

        Try

            Dim columnNames As New List(Of String)
            ' The lazy .*? makes "[A] = 1 AND [B] = 2" yield A and B as two matches instead of one
            ' match spanning from A to B.
            Dim pattern As String = "\[(.*?)\]"
            Dim Columnname As String = ""

            If String.IsNullOrWhiteSpace(rowFilter) Then
                Return result
            End If

            Dim matches As MatchCollection = Regex.Matches(rowFilter, pattern)

            Using SQLiteConn = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                ' One query runs per match, so a column named twice is looked up twice. The second
                ' lookup finds nothing left to replace.
                For Each columnMatch As Match In matches
                    ' Den Text in den eckigen Klammern extrahieren
                    Dim txt = columnMatch.Groups(1).Value
                    Dim neu As String = ""

                    strSQL = "SELECT ColumnCaption
                    FROM tblFlexiColumns
                    WHERE FlexiSourceID=@SourceID AND ColumnName=@ColumnName"

                    Using Command As System.Data.SQLite.SQLiteCommand = New System.Data.SQLite.SQLiteCommand(strSQL, SQLiteConn)
                        Command.Parameters.AddWithValue("@SourceID", lngActSourceID)
                        Command.Parameters.AddWithValue("@ColumnName", txt)

                        Using Reader As System.Data.SQLite.SQLiteDataReader = Command.ExecuteReader
                            ' If several caption rows exist, each one is applied in turn.
                            While Reader.Read
                                If IsDBNull(Reader!ColumnCaption) = False Then
                                    neu = Reader!ColumnCaption
                                    If txt <> neu Then
                                        ' This is a plain, case-sensitive substring replace over
                                        ' the whole result, not tied to the brackets. The brackets
                                        ' stay in place, and any other occurrence of the same text
                                        ' in the filter is replaced as well.
                                        result = Replace(result, txt, neu, , , vbBinaryCompare)
                                    End If
                                End If
                            End While
                        End Using
                    End Using

                Next
            End Using

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Normalisiert Datumswerte im RowFilter der UC_Flexi auf das Format dd.MM.yyyy.
    ''' </summary>
    Private Function GetUCFlexiFilter_NormalizeRowFilterDates(input As String) As String

        ' Matches ISO dates (yyyy-MM-dd) and day/month/year forms with ".", "/" or "-" and a 2–4
        ' digit year. Each may have a time and # delimiters, as used by DataView filters. For
        ' example, "#2024-03-15 00:00:00#" becomes "15.03.2024", dropping the time and the #.
        Try
            If String.IsNullOrWhiteSpace(input) Then
                Return input
            End If

            ' The (?<!\w) and (?!\w) guards stop a date from being cut out of a longer token such
            ' as an ID with digits in it.
            Dim pattern As String = "(?<!\w)#?\s*(" &
                "\d{4}-\d{2}-\d{2}" &
                "|\d{1,2}[./-]\d{1,2}[./-]\d{2,4}" &
                ")(?:\s+\d{1,2}:\d{2}(?::\d{2})?)?\s*#?(?!\w)"
            Dim dateRegex As New Regex(
                pattern,
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

            Dim culture As CultureInfo =
                System.Globalization.CultureInfo.GetCultureInfo("de-DE")

            Dim invariantCulture As CultureInfo =
                System.Globalization.CultureInfo.InvariantCulture

            Return dateRegex.Replace(input,
                Function(dateMatch)

                    Dim dtValue As DateTime
                    ' Parsing with de-DE reads "03/04/2024" as 3 April. A value that is not a
                    ' valid date, such as "31.02.2024", is left unchanged in the text.
                    If DateTime.TryParse(dateMatch.Value.Trim("#"c, " "c),
                                         culture,
                                         DateTimeStyles.AssumeLocal,
                                         dtValue) Then

                        ' Format konvertieren zu "dd.MM.yyyy"
                        Return dtValue.ToString("dd.MM.yyyy", invariantCulture)
                    End If

                    Return dateMatch.Value

                End Function)

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Point in Area"

    ''' <summary>
    ''' A ready-made geography takes precedence over areaText. Any failure, including an unusable
    ''' polygon, yields False, so the caller cannot tell "outside" apart from "invalid".
    ''' </summary>
    Public Function IsPointInArea(
                                    latitude As Double,
                                    longitude As Double,
                                    areaText As String,
                                    Optional areaGeography As SqlGeography = Nothing) As Boolean
        Try
            Dim area As SqlGeography = areaGeography
            If area Is Nothing OrElse area.IsNull Then
                If String.IsNullOrWhiteSpace(areaText) Then
                    Return False
                End If

                Dim wkt As String = areaText.Trim()
                Try
                    ' SRID 4326 is WGS 84. Text that SqlGeography rejects gets exactly one retry
                    ' after NormalizePolygonText.
                    area = SqlGeography.STGeomFromText(New SqlTypes.SqlChars(wkt), 4326)
                Catch
                    wkt = NormalizePolygonText(wkt)
                    area = SqlGeography.STGeomFromText(New SqlTypes.SqlChars(wkt), 4326)
                End Try
            End If

            ' SqlGeography.Point expects latitude first, then longitude.
            Dim geoPoint As SqlGeography = SqlGeography.Point(latitude, longitude, 4326)
            ' STIntersects also counts a point lying exactly on the polygon's edge as inside.
            Return geoPoint.STIntersects(area).IsTrue
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds a single-ring POLYGON from any text that holds numbers. The POLYGON keyword and all
    ''' parentheses are removed, so several rings are merged into one list.
    ''' </summary>
    Private Function NormalizePolygonText(input As String) As String

        ' Each number becomes one token. A decimal comma such as "10,5" therefore splits into two
        ' numbers, 10 and 5.
        Dim matches As MatchCollection = Regex.Matches(
                        input.Trim.ToUpperInvariant.Replace("POLYGON", "").Replace("(", " ").Replace(")", " "),
                        "[-+]?\d+(?:\.\d+)?(?:[eE][-+]?\d+)?")

        ' At least three points are needed, which means six numbers, and the numbers must form
        ' complete pairs. Otherwise the FormatException ends up as False in IsPointInArea.
        If matches.Count < 6 OrElse matches.Count Mod 2 <> 0 Then
            Throw New FormatException("Keine gültige Polygon-Koordinatenliste.")
        End If

        Dim points As New List(Of String)
        ' Consecutive numbers are paired in the order given and written with the invariant
        ' culture, so decimals always use ".".
        For i As Integer = 0 To matches.Count - 1 Step 2
            Dim x As Double = Double.Parse(matches(i).Value, System.Globalization.CultureInfo.InvariantCulture)
            Dim y As Double = Double.Parse(matches(i + 1).Value, System.Globalization.CultureInfo.InvariantCulture)
            points.Add(x.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & y.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next

        ' WKT rings must be closed. For example, "polygon(10 50, 11 50, 11 51)" becomes
        ' "POLYGON((10 50, 11 50, 11 51, 10 50))".
        If points(0) <> points(points.Count - 1) Then
            points.Add(points(0))
        End If

        Return "POLYGON((" & String.Join(", ", points) & "))"

    End Function

#End Region

End Module
