Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Media
Imports MahApps.Metro
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SQLite
Imports cyneren.base.Functions
Imports BaseFunctions = cyneren.base.Functions
Imports BaseSQL = cyneren.base.SQL
Imports BaseSQLite = cyneren.base.SQLite
Imports BaseGetBUValues = cyneren.base.GetBUValues
Imports BaseGetValues = cyneren.base.GetValues

''' <summary>
''' All import state lives in module-level fields shared by every caller. SetSchnittstelle fills the
''' interface settings, and SaveSchnittstelle then reads them while it clears and refills the
''' per-row dictionaries for each line, so the import steps see whatever the previous step left in
''' these fields.
''' </summary>
Module ModFunktionen

    ''' <summary>
    ''' Used together with strActSQLPassword for every SQL Server connection opened in this module;
    ''' ReadIni fills the password only when it is still empty.
    ''' </summary>
    Public strActSQLUser As String = "Dinob"
    Public strActSQLPassword As String
    Public strActIniPath As String
    Public strActFrontendPath As String
    Public strActBackendPath As String
    Public strActServer As String
    Public strActDatabase As String
    Public strActDriver As String
    Public strActSQLiteDatabase As String
    ''' <summary>
    ''' 0 means no client has been chosen yet. SetSchnittstelle may fill it from tblUser or with its
    ''' fallback value. The value is used in lookup filters, in the ClientID special field and as a
    ''' folder level of the archive path.
    ''' </summary>
    Public lngActClientID As Long
    ''' <summary>
    ''' Overwritten during SaveValues whenever a parent lookup table has a Year column. It takes the
    ''' year of the row's date value, and lngActYear is used instead when that value is missing or
    ''' not a date.
    ''' </summary>
    Public SSYear As Long
    ''' <summary>
    ''' Evaluated once when the module is first used, so a long-running process keeps the year it
    ''' started in. It is the default Year for special fields, parent lookups and CheckSonderfield.
    ''' </summary>
    Public lngActYear As Long = Now.Year

    Public lngActUserID As Long
    Public lngActSchnittstellenID As Long
    Public strActNTUser As String = System.Environment.UserName
    Public strActKunde As String
    Public strActBezeichnung As String = "unbekannt"
    Public strActArchivePath As String
    ''' <summary>
    ''' The fields from here down to boolDeleteSourceFileAfterSave are overwritten by
    ''' SetSchnittstelle from the tblDBSchnittstellen row of lngActSchnittstellenID and read by
    ''' SaveSchnittstelle.
    ''' </summary>
    Public strActPfad As String
    Public strActFormat As String
    Public boolActSpaltentitel As Boolean
    Public strActTrenner As String
    Public boolActExport As Boolean
    ''' <summary>
    ''' Lines whose running counter is below this value are skipped before data rows start.
    ''' </summary>
    Public intDataRowStart As Integer
    Public strEncodingType As String
    ''' <summary>
    ''' Number of lines at the end of the file that are never imported; the cutoff is the total line
    ''' count minus this value.
    ''' </summary>
    Public intDataRowEndingMinus As Integer
    ''' <summary>
    ''' Index of the split column whose date picks the archive year and month; a negative value
    ''' makes the archive path use the current date.
    ''' </summary>
    Public SpalteDatumArchivierung As Integer
    Public boolDeleteSourceFileAfterSave As Boolean
    ''' <summary>
    ''' Must be assigned before RefreshBorder, SetSchnittstelle or SaveSchnittstelle run, because
    ''' they use it without a Nothing check.
    ''' </summary>
    Public MainWindow_Global As MainWindow

    'Version der Datei auslesen wird beim Start in Register eingetragen
    Private ReadOnly Info As FileVersionInfo = FileVersionInfo.GetVersionInfo(String.Concat(AppDomain.CurrentDomain.BaseDirectory, AppDomain.CurrentDomain.FriendlyName))
    ''' <summary>
    ''' Holds the executable's file version string, read once from the running assembly's file in
    ''' the application base directory.
    ''' </summary>
    Public strActVersionsNumber As String = Info.FileVersion.ToString()

    ''' <summary>
    ''' Per-row map from ColumnID to the raw cell text. The DicSaveSpecials_* dictionaries below are
    ''' keyed by the same ColumnIDs and are added to, removed from and cleared together. SaveValues
    ''' reads them positionally with .Values(i) and relies on all of them listing their keys in the
    ''' same order.
    ''' </summary>
    Public DicSaveValues As New Dictionary(Of Long, String)
    Public DicSaveSpecials_Create As New Dictionary(Of Long, Boolean)
    Public DicSaveSpecials_IDVerbindung As New Dictionary(Of Long, Long)
    Public DicSaveSpecials_ZusammengesetzteSpalten As New Dictionary(Of Long, Long)
    Public DicSaveSpecials_Pflichtfeld As New Dictionary(Of Long, Boolean)
    Public DicSaveSpecials_IDVerbindungView As New Dictionary(Of Long, String)
    Public DicSaveSpecials_FehlerIgnorieren As New Dictionary(Of Long, Boolean)
    ''' <summary>
    ''' Holds column names, not IDs, of the row's duplicate-check columns;
    ''' GetCheckDuplicationsString builds its WHERE filter from them.
    ''' </summary>
    Public lstTableFieldsDuplikates As New List(Of String)
    Public DicSaveSpecials_SuchenErsetzen As New Dictionary(Of Long, String)
    Public DicSaveSpecials_Sonderfeld As New Dictionary(Of Long, Boolean)
    Public DicSaveSpecials_SkipWhenEmpty As New Dictionary(Of Long, Boolean)
    Public DicSaveSpecials_Format As New Dictionary(Of Long, String)
    ''' <summary>
    ''' One row of tblDBSchnittstellenDetail. It links a field position in the split line to a
    ''' target ColumnID and carries that column's processing flags. DuplikatColumnName is filled
    ''' only when Duplikatsprüfung is set.
    ''' </summary>
    Private Class SchnittstellenDetailDefinition
        Public Property ColumnID As Long
        Public Property Position As Integer
        Public Property Anlegen As Boolean
        Public Property ColumnIDVerbindung As Long
        Public Property ZusammengesetzteSpalten As Long
        Public Property Pflichtfeld As Boolean
        Public Property ColumnIDVerbindungView As String
        Public Property FehlerIgnorieren As Boolean
        Public Property SuchenErsetzen As String
        Public Property Duplikatsprüfung As Boolean
        Public Property Sonderfeld As Boolean
        Public Property SkipWhenEmpty As Boolean
        Public Property Format As String
        Public Property ParentSuchfeld As String
        Public Property ParentRueckgabefeld As String
        Public Property DuplikatColumnName As String
    End Class
    ''' <summary>
    ''' Detail definitions for one interface, kept for a whole run so FillDictionarys does not
    ''' re-query SQLite for every line. lngCachedSchnittstellenID is -1 when nothing is loaded.
    ''' </summary>
    Private ReadOnly LstSchnittstellenDetails As New List(Of SchnittstellenDetailDefinition)
    Private lngCachedSchnittstellenID As Long = -1
    ''' <summary>
    ''' Read-through caches for column name, column type and table name per ColumnID. They live
    ''' until ClearImportCaches, so metadata is fetched once per ColumnID per run.
    ''' </summary>
    Private ReadOnly DicCachedColumnNames As New Dictionary(Of Long, String)
    Private ReadOnly DicCachedColumnTypes As New Dictionary(Of Long, Byte)
    Private ReadOnly DicCachedTableNames As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Keyed by table name, ignoring case, so "tblX" and "TBLX" share one entry.
    ''' </summary>
    Private ReadOnly DicCachedTableSpecialFields As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly DicCachedPrimaryKeyFields As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Primary-key signatures already queued in LstSaveFinal during this run, so a file with
    ''' repeated key rows queues only the first of them.
    ''' </summary>
    Private ReadOnly HsPendingPrimaryKeys As New HashSet(Of String)(StringComparer.Ordinal)
    Public strSchnittstellentyp As String
    Public strSchnittstellenArt As String
    Public strSchnittstellenSource_QueryToText As String
    Public strSchnittstellenSource_QueryToSchnittjournal As String
    Public strSchnittstellenSource_QueryToCheck As String
    ''' <summary>
    ''' ParentSuchfeld is the column of the linked table matched against the cell, and
    ''' ParentRueckgabefeld is the column whose value replaces the cell when a match is found.
    ''' </summary>
    Private ReadOnly DicSaveSpecials_ParentSuchfeld As New Dictionary(Of Long, String)
    Private ReadOnly DicSaveSpecials_ParentRueckgabefeld As New Dictionary(Of Long, String)
    Public ByteColumnType_Zusammengesetzt As Byte
    ''' <summary>
    ''' Target column name of the composite value for the current row. It is set by the first
    ''' composite column SaveValues meets and reset to "" by ClearDictionaries.
    ''' </summary>
    Public strColumname_Zusammengesetzt As String = ""
    Public lstExtensions As New List(Of String)

    ''' <summary>
    ''' Distinct error messages of the current run. Any entry stops WritePendingInserts from being
    ''' called, and the run is then reported as not saved without archiving.
    ''' </summary>
    Public LstSaveErrors As New List(Of String)
    Public LstSaveDuplicates As New List(Of String)
    ''' <summary>
    ''' Queued insert statements, at most one per accepted row; SaveSchnittstelle shows its Count as
    ''' the number of saved records.
    ''' </summary>
    Public LstSaveFinal As New List(Of String)
    ''' <summary>
    ''' Reads the ini in the application base directory. Keys that are missing leave the previous
    ''' field values in place.
    ''' </summary>
    Sub ReadIni()
        Dim DicIni As Dictionary(Of String, String) = BaseFunctions.ReadIni(AppDomain.CurrentDomain.BaseDirectory)
        If DicIni.ContainsKey("server") Then
            strActServer = DicIni("server")
        End If

        If DicIni.ContainsKey("database") Then
            strActDatabase = DicIni("database")
        End If

        If DicIni.ContainsKey("backendpfad") Then
            strActBackendPath = DicIni("backendpfad")
        End If

        If DicIni.ContainsKey("frontendpfad") Then
            strActFrontendPath = DicIni("frontendpfad")
        End If

        ' Runs after backendpfad has been read because the password lookup takes
        ' strActBackendPath; it is skipped when a password is already set.
        If Len(strActSQLPassword) = 0 Then
            strActSQLPassword = BaseSQL.CheckSQLPassword(strActBackendPath)
        End If
    End Sub

    ''' <summary>
    ''' True only when the text contains ":" and no "." ("07:30" gives True, while a date with a
    ''' time such as "01.02.2020 07:30" gives False). Text with neither character falls through to
    ''' the default False.
    ''' </summary>
    Function IsTime(Value As String) As Boolean
        If InStr(Value, ":") > 0 Then
            If InStr(Value, ".") = 0 Then
                IsTime = True
            End If
        ElseIf InStr(Value, ".") > 0 Then
            IsTime = False
        End If
    End Function

    ''' <summary>
    ''' The percentage is Act*100/Max rounded by CLng; Act 1 and Max 3 give 33.33, shown as "33 %".
    ''' Max must not be 0, because 0/0 yields NaN and CLng then throws.
    ''' </summary>
    Sub RefreshBorder(Show As Boolean, Optional Act As Long = 0, Optional Max As Long = 100, Optional Title As String = "Daten werden eingelesen...")
        If Show Then
            'Fortschrittsanzeige initalisieren
            MainWindow_Global.brdLoading.Visibility = Visibility.Visible
            MainWindow_Global.PB_Loading.Value = CLng((Act * 100) / Max)
            MainWindow_Global.PB_Loading_Percent.Text = CStr(CLng((Act * 100) / Max)) & " %"
            MainWindow_Global.PB_Title.Text = Title
            ' The import loops run on the UI thread, so pumping pending window messages here lets
            ' the loading border repaint before the loop resumes.
            System.Windows.Forms.Application.DoEvents()
        Else
            'Fortschrittsanzeige-Rahmen ausblenden
            MainWindow_Global.brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Sends LstSaveFinal in batches, each inside its own transaction, so 250 statements go out as
    ''' 100, 100 and 50. A batch that fails is rolled back and its statements are re-run one by one
    ''' without a transaction. Messages from those single runs go to LstSaveErrors, which makes
    ''' SaveSchnittstelle report the run as not saved even though the statements that succeeded stay
    ''' written.
    ''' </summary>
    Private Sub WritePendingInserts(SQLConn As SqlConnection)
        If LstSaveFinal.Count = 0 Then Exit Sub

        Dim intIdx As Integer = 0
        Dim lngLastPercent As Long = -1

        RefreshBorder(True, 0, LstSaveFinal.Count, "Daten werden geschrieben...")

        While intIdx < LstSaveFinal.Count
            Dim intBatchSize As Integer = Math.Min(100, LstSaveFinal.Count - intIdx)
            Dim lstBatch As List(Of String) = LstSaveFinal.GetRange(intIdx, intBatchSize)
            ' Joining with ";" on its own line lets one ExecuteSQLString call run the whole batch
            ' as a single command text.
            Dim strBatch As String = String.Join(vbCrLf & ";" & vbCrLf, lstBatch)

            Dim boolSuccess As Boolean = False

            Using trans As SqlTransaction = SQLConn.BeginTransaction()
                Try
                    BaseSQL.ExecuteSQLString(strBatch, SQLConn, , trans)
                    trans.Commit()
                    boolSuccess = True
                Catch ex As Exception
                    ' The rollback has its own Try so that a rollback failure on a broken
                    ' transaction cannot stop the statement-by-statement fallback.
                    Try
                        trans.Rollback()
                    Catch
                    End Try
                End Try
            End Using

            ' The fallback runs each statement alone, so one bad row does not discard the other
            ' statements of its batch.
            If Not boolSuccess Then
                For Each strSQL As String In lstBatch
                    Try
                        BaseSQL.ExecuteSQLString(strSQL, SQLConn)
                    Catch ex As Exception
                        LstSaveErrors.Add(ex.Message)
                    End Try
                Next
            End If

            intIdx += intBatchSize
            ' The border is refreshed only when the whole percentage changes. With 250 statements
            ' the steps are 40, 80 and 100.
            Dim lngPercent As Long = CLng((intIdx * 100) / LstSaveFinal.Count)
            If lngPercent <> lngLastPercent Then
                RefreshBorder(True, intIdx, LstSaveFinal.Count, "Daten werden geschrieben...")
                lngLastPercent = lngPercent
            End If
        End While
    End Sub

    ''' <summary>
    ''' Resets every per-run cache, including the loaded interface details and the queued key
    ''' signatures, so the next run re-reads definitions and metadata from the databases.
    ''' </summary>
    Private Sub ClearImportCaches()
        LstSchnittstellenDetails.Clear()
        lngCachedSchnittstellenID = -1
        DicCachedColumnNames.Clear()
        DicCachedColumnTypes.Clear()
        DicCachedTableNames.Clear()
        DicCachedTableSpecialFields.Clear()
        DicCachedPrimaryKeyFields.Clear()
        HsPendingPrimaryKeys.Clear()
    End Sub

    ''' <summary>
    ''' On the first call for an ID the name comes from the base helper. Later calls reuse the
    ''' stored result, whatever the helper returned.
    ''' </summary>
    Private Function GetCachedColumnName(ColumnID As Long, SQLConn As SqlConnection) As String
        If Not DicCachedColumnNames.ContainsKey(ColumnID) Then
            DicCachedColumnNames.Add(ColumnID, BaseGetBUValues.GetBUColumnName_SQL(ColumnID, SQLConn))
        End If

        Return DicCachedColumnNames(ColumnID)
    End Function

    Private Function GetCachedColumnType(ColumnID As Long, SQLConn As SqlConnection) As Byte
        If Not DicCachedColumnTypes.ContainsKey(ColumnID) Then
            DicCachedColumnTypes.Add(ColumnID, BaseGetBUValues.GetBUColumnType_SQL(ColumnID, SQLConn))
        End If

        Return DicCachedColumnTypes(ColumnID)
    End Function

    Private Function GetCachedTableName(ColumnID As Long, SQLConn As SqlConnection) As String
        If Not DicCachedTableNames.ContainsKey(ColumnID) Then
            DicCachedTableNames.Add(ColumnID, BaseGetBUValues.GetBUTablename_SQL(ColumnID, SQLConn))
        End If

        Return DicCachedTableNames(ColumnID)
    End Function

    ''' <summary>
    ''' Returns which of the four housekeeping columns ClientID, Year, User and Timestamp exist in
    ''' the table, each with its SQL data type, for example ClientID → int and Timestamp → datetime.
    ''' A table without any of them yields an empty dictionary, which is cached as well.
    ''' </summary>
    Private Function GetCachedTableSpecialFields(Tablename As String, SQLConn As SqlConnection) As Dictionary(Of String, String)
        If DicCachedTableSpecialFields.ContainsKey(Tablename) Then Return DicCachedTableSpecialFields(Tablename)

        Dim Dic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim strSQL As String = "SELECT COLUMN_NAME, DATA_TYPE
        FROM INFORMATION_SCHEMA.COLUMNS
        WHERE [TABLE_NAME] = @Tablename
        AND [COLUMN_NAME] IN ('ClientID','Year','User','Timestamp')"

        Using cmd As New SqlCommand(strSQL, SQLConn)
            cmd.Parameters.AddWithValue("@Tablename", Tablename)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dic.Add(reader("COLUMN_NAME").ToString(), reader("DATA_TYPE").ToString())
                End While
            End Using
        End Using

        DicCachedTableSpecialFields.Add(Tablename, Dic)
        Return Dic
    End Function

    ''' <summary>
    ''' Returns the table's primary-key column names in key order. The list is empty when the table
    ''' has no primary key or OBJECT_ID cannot resolve the name, and that empty list is cached too.
    ''' </summary>
    Private Function GetCachedPrimaryKeyFields(Tablename As String, SQLConn As SqlConnection) As List(Of String)
        If DicCachedPrimaryKeyFields.ContainsKey(Tablename) Then Return DicCachedPrimaryKeyFields(Tablename)

        Dim LstPrimaryKeyFields As New List(Of String)
        Dim strSQL As String = "SELECT col.[name]
        FROM sys.indexes idx
        INNER JOIN sys.index_columns idxCol
            ON idx.[object_id] = idxCol.[object_id]
            AND idx.index_id = idxCol.index_id
        INNER JOIN sys.columns col
            ON idxCol.[object_id] = col.[object_id]
            AND idxCol.column_id = col.column_id
        WHERE idx.[object_id] = OBJECT_ID(@Tablename)
        AND idx.is_primary_key = 1
        ORDER BY idxCol.key_ordinal"

        Using cmd As New SqlCommand(strSQL, SQLConn)
            cmd.Parameters.AddWithValue("@Tablename", Tablename)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    LstPrimaryKeyFields.Add(reader("name").ToString())
                End While
            End Using
        End Using

        DicCachedPrimaryKeyFields.Add(Tablename, LstPrimaryKeyFields)
        Return LstPrimaryKeyFields
    End Function

    ''' <summary>
    ''' Returns False only when a row with the same table and key values was already queued in this
    ''' run. It returns True, so the row is allowed, when the table has no key or the row lacks a
    ''' key column. Values are compared as the SQL literals stored in Dic, so '5' and 5 count as
    ''' different.
    ''' </summary>
    Private Function TryRegisterPendingPrimaryKey(Tablename As String, Dic As Dictionary(Of String, String), LstPrimaryKeyFields As List(Of String)) As Boolean
        If LstPrimaryKeyFields.Count = 0 Then Return True

        Dim LstKeyParts As New List(Of String) From {Tablename}

        For Each strField As String In LstPrimaryKeyFields
            If Not Dic.ContainsKey(strField) Then Return True

            LstKeyParts.Add(strField)
            LstKeyParts.Add(Dic(strField))
        Next

        ' Table, field and value parts are joined with a NUL character so adjacent parts stay
        ' apart; table tblX with ID = 5 gives "tblX", "ID", "5" separated by NULs.
        Dim strPrimaryKeySig As String = String.Join(vbNullChar, LstKeyParts)
        Return HsPendingPrimaryKeys.Add(strPrimaryKeySig)
    End Function

    ''' <summary>
    ''' Wraps the plain insert in IF NOT EXISTS on the primary-key values. UPDLOCK with HOLDLOCK
    ''' keeps the checked key range locked until the surrounding transaction ends, so another writer
    ''' cannot insert the same key between the check and the insert. The values are the quoted
    ''' literals from Dic, so ID = 'A1' becomes [ID] = 'A1'.
    ''' </summary>
    Private Function GetInsertIfPrimaryKeyNotExistsString(Tablename As String, Dic As Dictionary(Of String, String), LstPrimaryKeyFields As List(Of String)) As String
        Dim strInsertSQL As String = BaseSQL.GetInsertIntoString(Tablename, Dic)

        ' Without key columns, or when a key column is absent from Dic, no existence check can be
        ' built, so the bare insert is returned.
        If LstPrimaryKeyFields.Count = 0 Then Return strInsertSQL

        Dim lstExistsFilter As New List(Of String)

        For Each strField As String In LstPrimaryKeyFields
            If Not Dic.ContainsKey(strField) Then Return strInsertSQL

            Dim strValue As String = Dic(strField)
            ' A literal NULL is written as IS NULL because "= NULL" never matches in SQL.
            If String.Equals(strValue.Trim(), "NULL", StringComparison.OrdinalIgnoreCase) Then
                lstExistsFilter.Add("[" & strField & "] IS NULL")
            Else
                lstExistsFilter.Add("[" & strField & "] = " & strValue)
            End If
        Next

        Dim strExistsCondition As String = String.Join(" AND ", lstExistsFilter)
        Return "IF NOT EXISTS (
            SELECT 1
            FROM [" & Tablename & "] WITH (UPDLOCK, HOLDLOCK)
            WHERE " & strExistsCondition & "
        )
        BEGIN
            " & strInsertSQL & "
        END"
    End Function

    ''' <summary>
    ''' Returns the trimmed text unchanged when it is NULL or parses as an invariant-culture number,
    ''' so "12.50" stays 12.50 and "1e3" stays 1e3. Anything else becomes a quoted string with
    ''' single quotes doubled: "1,5" becomes '1,5', because NumberStyles.Float allows no group
    ''' separators, and Nothing becomes ''.
    ''' </summary>
    Private Function GetNumericLiteral(Value As String) As String
        Dim strValue As String = If(Value, "").Trim()
        Dim decValue As Decimal
        If String.Equals(strValue, "NULL", StringComparison.OrdinalIgnoreCase) Then Return strValue
        If Decimal.TryParse(strValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, decValue) Then
            Return strValue
        End If
        Return "'" & Replace(If(Value, ""), "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Drops one ColumnID from every per-row dictionary at once, so the positional .Values(i) reads
    ''' in SaveValues stay aligned. ColumnID has no declared type.
    ''' </summary>
    Private Sub RemoveFromDictionary(ColumnID)
        DicSaveValues.Remove(ColumnID)
        DicSaveSpecials_Create.Remove(ColumnID)
        DicSaveSpecials_IDVerbindung.Remove(ColumnID)
        DicSaveSpecials_ZusammengesetzteSpalten.Remove(ColumnID)
        DicSaveSpecials_Pflichtfeld.Remove(ColumnID)
        DicSaveSpecials_IDVerbindungView.Remove(ColumnID)
        DicSaveSpecials_FehlerIgnorieren.Remove(ColumnID)
        lstTableFieldsDuplikates.Remove(ColumnID)
        DicSaveSpecials_SuchenErsetzen.Remove(ColumnID)
        DicSaveSpecials_Sonderfeld.Remove(ColumnID)
        DicSaveSpecials_SkipWhenEmpty.Remove(ColumnID)
        DicSaveSpecials_Format.Remove(ColumnID)
        DicSaveSpecials_ParentSuchfeld.Remove(ColumnID)
        DicSaveSpecials_ParentRueckgabefeld.Remove(ColumnID)
    End Sub

    ''' <summary>
    ''' Reads the interface's detail rows with a non-null ColumnID in Position order; Nz supplies
    ''' False, 0 or "" for null flags and texts. When the interface is already cached with at least
    ''' one detail, nothing is reloaded, while an interface with no details is queried again on
    ''' every call.
    ''' </summary>
    Private Sub LoadSchnittstellenDetails(SchnittstellenID As Long, Conn_SQLite As SQLiteConnection, SQLConn As SqlConnection)
        ' The Count check means an empty result is never treated as a cache hit.
        If lngCachedSchnittstellenID = SchnittstellenID AndAlso LstSchnittstellenDetails.Count > 0 Then Exit Sub

        LstSchnittstellenDetails.Clear()
        lngCachedSchnittstellenID = SchnittstellenID

        Dim strSQL As String = "SELECT * FROM tblDBSchnittstellenDetail
        WHERE SchnittstellenID=@SchnittstellenID AND ColumnID IS NOT NULL
        ORDER BY Position"

        Using cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            cmd.Parameters.AddWithValue("@SchnittstellenID", SchnittstellenID)
            Using RsSP As SQLiteDataReader = cmd.ExecuteReader()
                While RsSP.Read()
                    Dim objDetail As New SchnittstellenDetailDefinition With {
                        .ColumnID = CLng(RsSP("ColumnID")),
                        .Position = CInt(RsSP("Position")),
                        .Anlegen = CBool(Nz(RsSP("anlegen"), False)),
                        .ColumnIDVerbindung = CLng(Nz(RsSP("ColumnIDVerbindung"), 0)),
                        .ZusammengesetzteSpalten = CLng(Nz(RsSP("ZusammengesetzteSpalten"), 0)),
                        .Pflichtfeld = CBool(Nz(RsSP("Pflichtfeld"), False)),
                        .ColumnIDVerbindungView = Nz(RsSP("ColumnIDVerbindungView"), "").ToString,
                        .FehlerIgnorieren = CBool(Nz(RsSP("FehlerIgnorieren"), False)),
                        .SuchenErsetzen = Nz(RsSP("SuchenErsetzen"), "").ToString,
                        .Duplikatsprüfung = CBool(Nz(RsSP("Duplikatsprüfung"), False)),
                        .Sonderfeld = CBool(Nz(RsSP("Sonderfeld"), False)),
                        .SkipWhenEmpty = CBool(Nz(RsSP("SkipWhenEmpty"), False)),
                        .Format = Nz(RsSP("Format"), "").ToString,
                        .ParentSuchfeld = Nz(RsSP("ParentSuchfeld"), "").ToString,
                        .ParentRueckgabefeld = Nz(RsSP("ParentRueckgabefeld"), "").ToString
                    }

                    ' The duplicate-check column name is resolved here, once per run, through the
                    ' caller's connection or, if none was passed, a temporary one that is disposed
                    ' right after.
                    If objDetail.Duplikatsprüfung Then
                        If SQLConn IsNot Nothing Then
                            objDetail.DuplikatColumnName = GetCachedColumnName(objDetail.ColumnID, SQLConn)
                        Else
                            Using SQLConnNew As SqlConnection = BaseSQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                                objDetail.DuplikatColumnName = GetCachedColumnName(objDetail.ColumnID, SQLConnNew)
                            End Using
                        End If
                    End If

                    LstSchnittstellenDetails.Add(objDetail)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Copies parts(Position) of each detail into DicSaveValues under its ColumnID and mirrors
    ''' every flag into the parallel dictionaries. The dictionaries must be cleared first, because
    ''' Add throws on a ColumnID already present, and parts must reach every configured Position.
    ''' SaveSchnittstelle turns any exception here into a message and a process exit.
    ''' </summary>
    Sub FillDictionarys(SchnittstellenID As Long, parts As String(), Conn_SQLite As SQLiteConnection, Optional SQLConn As SqlConnection = Nothing)
        LoadSchnittstellenDetails(SchnittstellenID, Conn_SQLite, SQLConn)

        For Each objDetail As SchnittstellenDetailDefinition In LstSchnittstellenDetails
            ' A detail with ColumnID 0 and Format "h/km" adds nothing itself. Its cell decides
            ' which of two fixed ColumnIDs is removed from the row: "h" removes one, "km" the
            ' other, and any other text removes both. Only columns already added can be removed,
            ' meaning those at a smaller Position, because details arrive in Position order.
            If objDetail.ColumnID = 0 AndAlso objDetail.Format = "h/km" Then
                Select Case parts(objDetail.Position)
                    Case "h"
                        RemoveFromDictionary(2088389017)
                    Case "km"
                        RemoveFromDictionary(1329022712)
                    Case Else
                        RemoveFromDictionary(1329022712)
                        RemoveFromDictionary(2088389017)
                End Select
            Else
                DicSaveValues.Add(objDetail.ColumnID, parts(objDetail.Position))
                DicSaveSpecials_Create.Add(objDetail.ColumnID, objDetail.Anlegen)
                DicSaveSpecials_IDVerbindung.Add(objDetail.ColumnID, objDetail.ColumnIDVerbindung)
                DicSaveSpecials_ZusammengesetzteSpalten.Add(objDetail.ColumnID, objDetail.ZusammengesetzteSpalten)
                DicSaveSpecials_Pflichtfeld.Add(objDetail.ColumnID, objDetail.Pflichtfeld)
                DicSaveSpecials_IDVerbindungView.Add(objDetail.ColumnID, objDetail.ColumnIDVerbindungView)
                DicSaveSpecials_FehlerIgnorieren.Add(objDetail.ColumnID, objDetail.FehlerIgnorieren)
                DicSaveSpecials_SuchenErsetzen.Add(objDetail.ColumnID, objDetail.SuchenErsetzen)
                If objDetail.Duplikatsprüfung Then
                    ' The column name resolved in LoadSchnittstellenDetails is collected here, so
                    ' duplicate checks compare by column name.
                    lstTableFieldsDuplikates.Add(objDetail.DuplikatColumnName)
                End If
                DicSaveSpecials_Sonderfeld.Add(objDetail.ColumnID, objDetail.Sonderfeld)
                DicSaveSpecials_SkipWhenEmpty.Add(objDetail.ColumnID, objDetail.SkipWhenEmpty)
                DicSaveSpecials_Format.Add(objDetail.ColumnID, objDetail.Format)

                DicSaveSpecials_ParentSuchfeld.Add(objDetail.ColumnID, objDetail.ParentSuchfeld)
                DicSaveSpecials_ParentRueckgabefeld.Add(objDetail.ColumnID, objDetail.ParentRueckgabefeld)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the settings row of lngActSchnittstellenID from SQLite into the module fields and
    ''' shows its Bezeichnung in the window title. When no row matches, the fields keep their
    ''' previous values and the title shows the "unbekannt" default.
    ''' </summary>
    Sub SetSchnittstelle()
        ' These extensions are appended on every call of this method.
        lstExtensions.Add(".txt")
        lstExtensions.Add(".csv")
        lstExtensions.Add(".xml")
        lstExtensions.Add(".xlsx")
        lstExtensions.Add(".pdf")

        Using Conn_SQLite As SQLiteConnection = BaseSQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Dim strSQL As String = "SELECT * FROM tblDBSchnittstellen WHERE SchnittstellenID=@SchnittstellenID"
            Using CmdSP As New SQLiteCommand(strSQL, Conn_SQLite)
                CmdSP.Parameters.AddWithValue("@SchnittstellenID", lngActSchnittstellenID)
                Using RsSP As SQLiteDataReader = CmdSP.ExecuteReader()
                    While RsSP.Read()
                        strActBezeichnung = CStr(RsSP("Bezeichnung"))
                        ' CStr of Nothing gives Nothing, so a null Pfad, or a null Source_Query*
                        ' value below, leaves the field as Nothing rather than "".
                        strActPfad = CStr(Nz(RsSP("Pfad"), Nothing))
                        strActFormat = CStr(Nz(RsSP("Format"), ""))
                        boolActSpaltentitel = CBool(RsSP("Spaltentitel"))
                        strActTrenner = CStr(Nz(RsSP("Trenner"), ""))
                        boolActExport = CBool(RsSP("Export"))
                        intDataRowStart = CInt(RsSP("DatenreihenBeginn"))
                        strEncodingType = CStr(RsSP("EncodingType"))
                        intDataRowEndingMinus = CInt(RsSP("DatenreihenEndeMinus"))
                        SpalteDatumArchivierung = CInt(RsSP("SpalteDatumArchivierung"))
                        strSchnittstellentyp = CStr(RsSP("Typ"))
                        strSchnittstellenArt = CStr(RsSP("Art"))
                        strSchnittstellenSource_QueryToText = CStr(Nz(RsSP("Source_QueryToText"), Nothing))
                        strSchnittstellenSource_QueryToSchnittjournal = CStr(Nz(RsSP("Source_QueryToSchnittjournal"), Nothing))
                        strSchnittstellenSource_QueryToCheck = CStr(Nz(RsSP("Source_QueryToCheck"), Nothing))
                        ' A null DeleteSourceFileAfterSave counts as False, so the source file is
                        ' then kept after archiving.
                        boolDeleteSourceFileAfterSave = CBool(Nz(RsSP("DeleteSourceFileAfterSave"), 0))
                    End While
                End Using
            End Using
        End Using
        MainWindow_Global.TeBloSSTitle.Text = "Schnittstelle: " & strActBezeichnung

        If MainWindow_Global.boolFindParameter = False Or lngActClientID = 0 Then
            Using SQLConn As SqlConnection = BaseSQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' GetCommandLineArgs includes the executable as element 0, so Length <= 1 means
                ' the program was started without arguments. Only then is the user's last client
                ' read, and 1001001 is the fallback when none is stored.
                If lngActClientID = 0 AndAlso Environment.GetCommandLineArgs.Length <= 1 Then
                    Dim strSQL As String = "SELECT LastClientID FROM tblUser WHERE NTUser=@NTUser"
                    Using CmdUser As New SqlCommand(strSQL, SQLConn)
                        CmdUser.Parameters.AddWithValue("@NTUser", If(strActNTUser, ""))
                        Dim objClientID As Object = CmdUser.ExecuteScalar()
                        If objClientID IsNot Nothing AndAlso Not IsDBNull(objClientID) Then
                            lngActClientID = CLng(objClientID)
                        End If
                    End Using
                    If lngActClientID = 0 Then
                        lngActClientID = 1001001
                    End If
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Imports one delimited file. It resets the per-row dictionaries, caches, queue and errors,
    ''' reads every line with the configured encoding, skips header, leading and trailing rows, and
    ''' has SaveValues queue one insert per data line. Queued inserts are written only if no line
    ''' produced an error. The file is then archived, the frontend is refreshed per interface type,
    ''' and the result flyout is shown.
    ''' </summary>
    Sub SaveSchnittstelle(Pfad As String, SchnittstellenID As Long)
        Try
            Dim strArray As String()
            Dim lngRow As Integer = 0
            Dim enc As Text.Encoding = Nothing
            Dim lngLastPercent As Long = -1

            RefreshBorder(True, 0, 100, "Daten werden eingelesen...")

            'Dic leeren
            ClearDictionaries()
            ClearImportCaches()
            LstSaveFinal.Clear()

            LstSaveErrors.Clear()
            strActArchivePath = ""

            'SQLite-Conn öffnen
            Using Conn_SQLite As SQLiteConnection = BaseSQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", False)
                Conn_SQLite.Open()

                'SQL-Conn öffnen
                Using SQLConn As SqlConnection = BaseSQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    'Encoding auslesen
                    Select Case strEncodingType.ToUpper
                        Case "ASCII"
                            enc = Text.Encoding.ASCII
                        Case "UTF8"
                            enc = Text.Encoding.UTF8
                        Case "UTF32"
                            enc = Text.Encoding.UTF32
                        Case "DEFAULT"
                            enc = Text.Encoding.Default
                        Case Else
                            enc = Text.Encoding.Default
                    End Select

                    If boolActExport = False Then
                        If Len(strActTrenner) > 0 Then 'mit Trennzeichen

                            Dim lstAll As String() = System.IO.File.ReadAllLines(Pfad, enc)
                            Dim countAll As Integer = lstAll.Length
                            For Each text As String In lstAll
                                'Datenreihen berücksichtigen
                                If boolActSpaltentitel = True And lngRow = 0 Then
                                    lngRow += 1             'wenn Spaltentitel nicht berücksichtiget
                                ElseIf lngRow < intDataRowStart Then
                                    lngRow += 1
                                ElseIf lngRow >= countAll - intDataRowEndingMinus Then
                                    lngRow += 1
                                Else
                                    strArray = Split(text, strActTrenner)
                                    ' A line needs at least three fields and something other than
                                    ' separators and spaces. With ";" as separator, "a;b" (two
                                    ' fields) and ";;;" (empty once separators are removed) are
                                    ' both dropped.
                                    If strArray.Length > 2 AndAlso Len(Trim(Replace(text, strActTrenner, "")) & "") <> 0 Then 'sonst leere Zeile
                                        'Anführungszeichen entfernen
                                        For i As Integer = 0 To strArray.Length - 1
                                            ' Every double quote is removed, including ones inside
                                            ' values. Splitting has already happened, so a
                                            ' separator inside quotes still splits the field.
                                            strArray(i) = Replace(strArray(i), """", "")
                                        Next

                                        ' The archive folder is decided once per run, by the first
                                        ' imported line, as backend path, "Schnittstellen_Archiv",
                                        ' Bezeichnung, client ID, year and month name in the
                                        ' current culture, each followed by a backslash.
                                        ' strActBackendPath therefore has to end with a backslash.
                                        If Len(strActArchivePath) = 0 Then
                                            If SpalteDatumArchivierung >= 0 Then
                                                ' A SpalteDatumArchivierung beyond the line's field
                                                ' count throws IndexOutOfRange, which the outer
                                                ' handler reports.
                                                Dim strDate As String = Nz(strArray(SpalteDatumArchivierung), "")
                                                If IsDate(strDate) Then
                                                    strActArchivePath = strActBackendPath & "Schnittstellen_Archiv\" & strActBezeichnung & "\" & lngActClientID & "\" & CDate(strDate).Year & "\" & MonthName(Month(CDate(strDate))) & "\"
                                                Else
                                                    strActArchivePath = strActBackendPath & "Schnittstellen_Archiv\" & strActBezeichnung & "\" & lngActClientID & "\" & Now.Year & "\" & MonthName(Month(Now)) & "\"
                                                End If
                                            Else
                                                strActArchivePath = strActBackendPath & "Schnittstellen_Archiv\" & strActBezeichnung & "\" & lngActClientID & "\" & Now.Year & "\" & MonthName(Month(Now)) & "\"
                                            End If
                                        End If

                                        ' Any exception while filling the dictionaries shows a
                                        ' message and ends the process with exit code 1. Nothing
                                        ' queued so far is written, and the file is not archived.
                                        Try
                                            'Dictionary mit Inhalt füllen
                                            FillDictionarys(SchnittstellenID, strArray, Conn_SQLite, SQLConn)
                                        Catch ex As Exception
                                            MsgBox(ex.Message)
                                            Environment.Exit(1)
                                        End Try

                                        'Daten speichern
                                        SaveValues(SchnittstellenID, strActBezeichnung, Conn_SQLite, SQLConn)

                                        'Dic leeren
                                        ClearDictionaries()

                                        lngRow += 1     'Anz. durchlaufender Zeilen
                                        ' With 200 lines in the file, the 50th counted line gives
                                        ' 25 %.
                                        Dim lngPercent As Long = CLng((lngRow * 100) / countAll)

                                        If lngPercent <> lngLastPercent Then
                                            RefreshBorder(True, lngRow, countAll, "Daten werden eingelesen...")
                                            lngLastPercent = lngPercent
                                        End If

                                    End If
                                End If
                            Next

                            'Alle Änderungen aus dem Dictionary sequential in die Datenbank schreiben
                            If LstSaveErrors.Count = 0 Then
                                ' One error anywhere in the file keeps every queued insert unsent,
                                ' so a file is written completely or not at all at this stage.
                                WritePendingInserts(SQLConn)
                            Else
                                ' All collected messages are shown in one box, separated by blank
                                ' lines; lngRow is reused here as the loop counter.
                                Dim strError As String = ""
                                For lngRow = 0 To LstSaveErrors.Count - 1
                                    If lngRow = 0 Then
                                        strError = LstSaveErrors(lngRow)
                                    Else
                                        strError = strError & vbCrLf & vbCrLf & LstSaveErrors(lngRow)
                                    End If
                                Next
                                MsgBox(strError, , "Das Einlesen der Datei wurde abgebrochen!")
                            End If
                        Else
                            ' With an empty separator nothing is read, so LstSaveFinal stays empty
                            ' and the result flyout shows 0 records in orange.
                            MsgBox("Diese Funktionalität wurde noch nicht implementiert")
                        End If
                    End If
                End Using
            End Using

            RefreshBorder(True, 0, 100, "Daten werden archiviert...")

            'Daten archivieren
            If LstSaveErrors.Count = 0 Then
                ' Counts queued statements, not rows the server inserted; statements whose IF NOT
                ' EXISTS check found the key are still counted.
                MainWindow_Global.txtFlyout_InfoText.Text = LstSaveFinal.Count & " Datensätze gespeichert!"
                If LstSaveFinal.Count > 0 Then
                    MainWindow_Global.brdFlyout_InfoColor.Background = DirectCast(MainWindow_Global.FindResource("Default_Green"), Brush)
                    ' Archiving happens only when at least one insert was queued. That means at
                    ' least one line was processed, so strActArchivePath is set by then.
                    DoArchiv(Pfad)

                    ' Only the "Tanken" and "Rechnungen" types trigger a frontend refresh; other
                    ' types end after archiving.
                    Select Case strSchnittstellentyp
                        Case "Tanken"
                            RefreshBorder(True, 100, 100, "DINOB wird geöffnet...")
                            InteropRefreshTankliste()
                        Case "Rechnungen"
                            RefreshBorder(True, 100, 100, "DINOB wird geöffnet...")
                            InteropRefreshForm("frmRechnungenIntern")
                    End Select
                Else
                    MainWindow_Global.brdFlyout_InfoColor.Background = DirectCast(MainWindow_Global.FindResource("Default_Orange"), Brush)
                End If
            Else
                MainWindow_Global.txtFlyout_InfoText.Text = "Nicht gespeichert!"
                MainWindow_Global.brdFlyout_InfoColor.Background = DirectCast(MainWindow_Global.FindResource("Default_Red"), Brush)
            End If

            RefreshBorder(False, 0, 100, "Daten werden eingelesen...")

            MainWindow_Global.FlyoutHinweis.IsOpen = True

        Catch ex As Exception
            ' On an unexpected exception the loading border is hidden and the message shown, but
            ' the result flyout is not opened.
            RefreshBorder(False, 0, 100, "Daten werden eingelesen...")

            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that opens its own SQL connection for a single row; SaveSchnittstelle
    ''' calls the private overload with its shared connection instead.
    ''' </summary>
    Public Sub SaveValues(SchnittstellenID As Long, Schnittstellenname As String, Conn_SQLite As SQLiteConnection)
        Using SQLConn As SqlConnection = BaseSQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            SaveValues(SchnittstellenID, Schnittstellenname, Conn_SQLite, SQLConn)
        End Using
    End Sub

    ''' <summary>
    ''' Turns the current row's dictionaries into at most one queued insert. Each column passes, in
    ''' order, through the skip-empty and required checks, search/replace, the parent lookup,
    ''' composite building, the Sonderfeld lookup, formatting and conversion to an SQL literal.
    ''' Dic_ZusammengesetzteSpalten collects every column name with its literal, not only composite
    ''' ones.
    ''' </summary>
    Private Sub SaveValues(SchnittstellenID As Long, Schnittstellenname As String, Conn_SQLite As SQLiteConnection, SQLConn As SqlConnection)

        Dim strSQL As String
        Dim objSQLCmdSP As SqlCommand
        Dim objSQLRSSP As SqlDataReader
        Dim Dic_ZusammengesetzteSpalten As New Dictionary(Of String, String)
        Dim boolZusammengesetzteSpalte As Boolean

        'Kontrolle ob Daten in der Dic. vorhanden sind
        If DicSaveValues.Count = 0 Then Exit Sub

        Dim strTablename As String
        ' The whole row is inserted into the table of the first ColumnID, so all configured
        ' columns are expected to belong to that table.
        strTablename = GetCachedTableName(DicSaveValues.Keys(0), SQLConn)

        Try

            For i As Integer = 0 To DicSaveValues.Count - 1
                Dim lngFieldID As Long = DicSaveValues.Keys(i)
                Dim strColumname As String = GetCachedColumnName(lngFieldID, SQLConn)
                Dim bytColumnType As Byte = GetCachedColumnType(lngFieldID, SQLConn)

                If Len(DicSaveValues.Values(i) & "") = 0 Then
                    ' SkipWhenEmpty is read by position i, which matches lngFieldID only because
                    ' both dictionaries were filled in the same order. A skipped column is left
                    ' out of the insert entirely.
                    If DicSaveSpecials_SkipWhenEmpty.Values(i) = True Then GoTo NextLoop
                End If

                If DicSaveSpecials_Pflichtfeld.Item(lngFieldID) = True Then
                    ' One empty required field drops the row with an error. Because LstSaveErrors
                    ' is then non-empty, the whole file is refused later.
                    If Len(DicSaveValues.Values(i) & "") = 0 Then 'es gibt leere Pflichtfelder
                        LstSaveErrors.Add("Es gibt Pflichtfelder, die nicht gefüllt sind!")
                        Exit Sub
                    End If
                End If

                'SuchenErsetzen durchführen
                If Len(DicSaveSpecials_SuchenErsetzen.Item(lngFieldID)) > 0 Then
                    If Len(DicSaveValues.Item(lngFieldID) & "") > 0 Then
                        ' SuchenErsetzen holds "search|replace", so "Ltr|L" turns "50 Ltr" into
                        ' "50 L". Text without "|" makes index 1 throw, and the outer handler
                        ' records the message and drops the row.
                        Dim strSuchen As String = Split(DicSaveSpecials_SuchenErsetzen.Item(lngFieldID), "|")(0)
                        Dim strErsetzen As String = Split(DicSaveSpecials_SuchenErsetzen.Item(lngFieldID), "|")(1)
                        DicSaveValues(lngFieldID) = Replace(DicSaveValues.Item(lngFieldID), strSuchen, strErsetzen)
                    End If
                End If

                ' Empty cells of column type 10 become "0" before any further step.
                If bytColumnType = 10 Then
                    If Len(DicSaveValues.Values(i) & "") = 0 Then
                        DicSaveValues(lngFieldID) = "0"
                    End If
                End If

                'Liste in der OL-Table durchlaufen, ob schon Einträge vorhanden sind
                If DicSaveSpecials_IDVerbindung.Values(i) > 0 Then
                    ' The cell is a search value in a linked table. An IDVerbindung of 999999999
                    ' takes the table or view name from ColumnIDVerbindungView; any other value
                    ' resolves the table from that ColumnID.
                    Dim strConnTablename As String
                    If DicSaveSpecials_IDVerbindung.Values(i) = 999999999 Then
                        strConnTablename = DicSaveSpecials_IDVerbindungView.Values(i)
                    Else
                        strConnTablename = GetCachedTableName(DicSaveSpecials_IDVerbindung.Values(i), SQLConn)
                    End If
                    Dim strParentSuchfeld As String = ""
                    Dim strParentRueckgabefeld As String = ""
                    DicSaveSpecials_ParentSuchfeld.TryGetValue(lngFieldID, strParentSuchfeld)
                    DicSaveSpecials_ParentRueckgabefeld.TryGetValue(lngFieldID, strParentRueckgabefeld)

                    ' The query matches ParentSuchfeld against the cell value and adds ClientID
                    ' and Year filters only when the linked table has those columns. The Year
                    ' filter takes its year from the row's date column when it parses, otherwise
                    ' lngActYear.
                    strSQL = "SELECT * FROM [" & strConnTablename & "]"
                    Dim strAppendWhere As String = " WHERE [" & strParentSuchfeld & "]=@Suchwert"
                    Dim dicTableFields As Dictionary(Of String, String) = GetCachedTableSpecialFields(strConnTablename, SQLConn)
                    If dicTableFields.ContainsKey("ClientID") Then
                        strAppendWhere &= " AND [ClientID]=" & lngActClientID & ""
                    End If
                    If dicTableFields.ContainsKey("Year") Then
                        Try
                            SSYear = CDate(DicSaveValues(175963069)).Year
                            strAppendWhere &= " AND [Year]=" & SSYear & ""
                        Catch
                            strAppendWhere &= " AND [Year]=" & lngActYear & ""
                        End Try
                    End If

                    strSQL &= strAppendWhere
                    objSQLCmdSP = New SqlCommand(strSQL, SQLConn)
                    objSQLCmdSP.Parameters.AddWithValue("@Suchwert", If(DicSaveValues.Values(i), ""))
                    objSQLRSSP = objSQLCmdSP.ExecuteReader
                    'Wenn ja, diese Werte zurückschreiben und die entsprechende Spalte ändern (Dic vorher "leeren")
                    If objSQLRSSP.HasRows Then
                        Do While objSQLRSSP.Read
                            ' With several matches, the return field of the last row read wins.
                            ' The cell value is replaced by that foreign value for all later
                            ' steps.
                            DicSaveValues.Item(lngFieldID) = objSQLRSSP(strParentRueckgabefeld)
                        Loop
                    Else
                        objSQLRSSP.Close() 'ohne Zeile schließen, GoTo NextLoop überspringt das Close unten
                        'wenn nein
                        'schauen ob Datensätze gemacht werden sollen - Inhalt Spalte ändern
                        '        Ja -> Variablen in eigene Dics für SSpaltenID übergeben
                        '        Nein -> in SaveErrors-Feld melden
                        If DicSaveSpecials_Create.Values(i) = False Then
                            ' A missing master record without the create flag records one message
                            ' per distinct table, field and value, unless FehlerIgnorieren is set.
                            ' Either way GoTo skips the rest of this column, so it is left out of
                            ' the insert.
                            If DicSaveSpecials_FehlerIgnorieren.Values(i) = True OrElse LstSaveErrors.Contains("In den Stammdaten - " & strConnTablename & " ist das Feld " & strParentSuchfeld & " mit dem Wert " & DicSaveValues.Values(i) & " nicht vorhanden!") Then
                            Else
                                LstSaveErrors.Add("In den Stammdaten - " & strConnTablename & " ist das Feld " & strParentSuchfeld & " mit dem Wert " & DicSaveValues.Values(i) & " nicht vorhanden!")
                            End If
                            GoTo NextLoop
                        Else
                            'Sapltenwert in Stammdaten anlegen
                            If Len(DicSaveSpecials_Create.Keys(i)) > 0 Then
                                ' A new master record gets ParentSuchfeld set to the quoted cell
                                ' value plus the housekeeping columns of that table. Except for
                                ' tblKraftstoffe, the cell keeps its original text as the column
                                ' value.
                                Dim Dic_Stammdaten As New Dictionary(Of String, String)
                                Dic_Stammdaten.Add(strParentSuchfeld, "'" & Replace(DicSaveValues.Values(i), "'", "''") & "'")
                                Dic_Stammdaten = AddSpecialFields(strConnTablename, Dic_Stammdaten, SQLConn) ' zusätzliche Felder Ergänzen
                                'Behandlung, wenn VerbundView in der TextBox hinzugefügt werden soll
                                If strConnTablename = "tblKraftstoffe" Then 'SSpalte 568 - strParentSuchfeld = MatCode
                                    'Mit Sonderbehandlung
                                    Dim lngMatVerbindID As Long = 1
                                    ' The next MatVerbindID is MAX+1, or 1 when the table is empty
                                    ' (Nz gives 0); a current maximum of 41 gives 42. That number
                                    ' goes into the new master record and replaces the cell value.
                                    strSQL = "SELECT MAX(MatVerbindID) As MatVerbindID
                                FROM tblKraftstoffe"
                                    objSQLCmdSP = New SqlCommand(strSQL, SQLConn)
                                    objSQLRSSP = objSQLCmdSP.ExecuteReader
                                    If objSQLRSSP.Read() Then
                                        lngMatVerbindID = Nz(objSQLRSSP.GetValue(0), 0) + 1
                                    End If
                                    objSQLRSSP.Close()

                                    'MatVerbindID überprüfen
                                    Dic_Stammdaten.Add("MatVerbindID", lngMatVerbindID)
                                    DicSaveValues.Item(lngFieldID) = lngMatVerbindID
                                End If

                                ' This master-data insert is not queued in LstSaveFinal like the
                                ' row's own insert.
                                BaseSQL.InsertInto(strConnTablename, Dic_Stammdaten, SQLConn)
                            End If

                        End If
                    End If
                    objSQLRSSP.Close()
                End If

                boolZusammengesetzteSpalte = False
                ' A non-zero entry is the ColumnID of the composite target column. The first
                ' composite column of the row resolves the target name, and the joined value is
                ' built only once per row because of the ContainsKey check.
                If DicSaveSpecials_ZusammengesetzteSpalten.Values(i) <> 0 Then 'wenn Spalte DicSaveSpecials_ZusammengesetzteSpalten Eintrag != 0 ist wird Eintrag als -ID der ZielSpalte behandelt
                    If Len(strColumname_Zusammengesetzt & "") = 0 Then
                        strColumname_Zusammengesetzt = GetCachedColumnName(DicSaveSpecials_ZusammengesetzteSpalten.Values(i), SQLConn)
                        strColumname = strColumname_Zusammengesetzt
                        bytColumnType = GetCachedColumnType(lngFieldID, SQLConn)
                    End If
                    If Dic_ZusammengesetzteSpalten.ContainsKey(strColumname_Zusammengesetzt) = False Then
                        'Werte aufzeichnen bis Länge der zusammengesetzten Spalte erreicht ist dann abbrechen
                        Dim strValue As String = ""
                        ' Joins the non-empty cells of every composite column of the row in
                        ' dictionary order, so cells "A" and "B" give 'A - B'. Each "?" is
                        ' replaced by "ß" before joining.
                        For ii As Integer = 0 To DicSaveSpecials_ZusammengesetzteSpalten.Count - 1
                            If DicSaveSpecials_ZusammengesetzteSpalten.Values(ii) <> 0 Then
                                If Len(DicSaveValues.Values(ii) & "") > 0 Then
                                    strValue &= Replace(DicSaveValues.Values(ii), "?", "ß") & " - " 'hier muss ZusammengesetzteSpalten Feld MaxLen bedacht werden
                                End If
                            End If
                        Next
                        If Len(strValue) > 0 Then
                            ' Cuts the trailing " - " (three characters) left after the last part.
                            strValue = Left(strValue, Len(strValue) - 3)
                        End If
                        Dic_ZusammengesetzteSpalten.Add(strColumname, "'" & Replace(strValue, "'", "''") & "'")
                    End If
                    ' The flag keeps this column from also being added under its own name in the
                    ' type conversion below.
                    boolZusammengesetzteSpalte = True
                End If

                'Wenn Sonderfeld - Anpassungen
                If DicSaveSpecials_Sonderfeld.Values(i) Then
                    ' CheckSonderfield swaps the cell for an ID found by its first word. An empty
                    ' result leaves the cell unchanged and, unless FehlerIgnorieren is set,
                    ' records one message per distinct value.
                    Dim strSSValue As String = CheckSonderfield(strColumname, DicSaveValues.Values(i), SQLConn)
                    If Len(strSSValue) > 0 Then
                        DicSaveValues.Item(lngFieldID) = strSSValue
                    Else
                        If DicSaveSpecials_FehlerIgnorieren.Values(i) = True Then
                        Else
                            If DicSaveSpecials_FehlerIgnorieren.Values(i) = False Then
                                Dim strTablenameErrorMsg As String = ""
                                ' Only these three column names map to a table for the message;
                                ' any other name leaves the table text empty.
                                Select Case strColumname
                                    Case "SachkontoID"
                                        strTablenameErrorMsg = "tblVerwKostenstelle"
                                    Case "VerwHauhsID"
                                        strTablenameErrorMsg = "tblVerwKategorie"
                                    Case "VerwKostenstID"
                                        strTablenameErrorMsg = "tblVerwKostenstelle"
                                End Select
                                If LstSaveErrors.Contains("In den Stammdaten - " & strTablenameErrorMsg & " ist der Wert " & DicSaveValues.Values(i) & " nicht vorhanden!") Then
                                Else
                                    LstSaveErrors.Add("In den Stammdaten - " & strTablenameErrorMsg & " ist der Wert " & DicSaveValues.Values(i) & " nicht vorhanden!")

                                End If
                            End If
                        End If
                    End If
                End If

                If Len(DicSaveSpecials_Format.Values(i)) > 0 Then
                    ' SetFormat returns "" for any format it does not handle, so every Format
                    ' other than "YYMMDD" and "#,00" ends in a format error for non-empty setups.
                    Dim strfrmtValue As String = SetFormat(DicSaveSpecials_Format.Values(i), DicSaveValues.Values(i))
                    If Len(strfrmtValue) > 0 Then
                        DicSaveValues.Item(lngFieldID) = strfrmtValue
                    Else
                        If LstSaveErrors.Contains("Der Wert " & DicSaveValues.Values(i) & " aus der Spalte " & strColumname & " kann nicht formatiert werden werden!") Then
                        Else
                            LstSaveErrors.Add("Der Wert " & DicSaveValues.Values(i) & " aus der Spalte " & strColumname & " kann nicht formatiert werden werden!")
                        End If
                    End If
                End If

                If boolZusammengesetzteSpalte = False Then
                    Select Case bytColumnType
                        Case 1 'boolean
                            ' Text is lowercased and "true"/"wahr" become 1 and "false"/"falsch"
                            ' become 0. Anything else, such as "ja", reaches GetNumericLiteral and
                            ' is quoted as text.
                            Dim strTempValue As String = Replace(Replace(Replace(Replace(DicSaveValues.Values(i).ToLower, "true", "1"), "wahr", "1"), "false", "0"), "falsch", "0")
                            Dic_ZusammengesetzteSpalten.Add(strColumname, GetNumericLiteral(strTempValue))
                        Case 4, 7 'decimal/single
                            Dim strTempValue As String = DicSaveValues.Values(i)
                            ' Dots are removed as thousands separators and the comma becomes the
                            ' decimal point, so "1.234,56" becomes 1234.56. A "#,00" result such
                            ' as "123,45" arrives here as 123.45.
                            If InStr(strTempValue, ".") > 0 Then
                                strTempValue = Replace(strTempValue, ".", "")
                            End If
                            Dim strNumber As String = Nz(Replace(strTempValue, ",", "."), 0)
                            Dic_ZusammengesetzteSpalten.Add(strColumname, GetNumericLiteral(strNumber))
                        Case 8 'Date
                            Dim content As String = Replace(DicSaveValues.Values(i), "?", "ß")
                            ' Pure times are passed on as typed. Parsable dates are cut to their
                            ' date part and converted by FormatDateToSQLDate, and unparsable text
                            ' is quoted unchanged.
                            If IsTime(content) Then
                            Else
                                If IsDate(content) Then
                                    content = FormatDateToSQLDate(CDate(CDate(content).ToShortDateString))
                                End If
                            End If
                            Dic_ZusammengesetzteSpalten.Add(strColumname, "'" & Replace(content, "'", "''") & "'")
                        Case 3, 5, 6 'Spalte mit eine Hinweis versehen
                            ' Like the default text branch, "?" becomes "ß" and single quotes are
                            ' doubled for the literal.
                            Dic_ZusammengesetzteSpalten.Add(strColumname, "'" & Replace(Replace(DicSaveValues.Values(i), "?", "ß"), "'", "''") & "'")
                        Case Else 'Text
                            Dic_ZusammengesetzteSpalten.Add(strColumname, "'" & Replace(Replace(DicSaveValues.Values(i), "?", "ß"), "'", "''") & "'")
                    End Select
                End If
' Columns that jump here are left out of the insert entirely, so the database default or NULL
' applies to them.
NextLoop:
            Next
        Catch ex As Exception
            ' Called once per line, so every failing line shows its own message box before its row
            ' is dropped.
            MsgBox(ex.Message)
            LstSaveErrors.Add(ex.Message) 'Zeile nicht halb gefüllt speichern, Einlesen abbrechen
            Exit Sub
        End Try

        ' Housekeeping columns are added after all mapped columns. A mapped column already named
        ' ClientID, Year, User or Timestamp makes Dictionary.Add throw outside this method's Try.
        Dic_ZusammengesetzteSpalten = AddSpecialFields(strTablename, Dic_ZusammengesetzteSpalten, SQLConn)

        Select Case strSchnittstellentyp
            Case "Tanken"
                ' Tank interfaces also need the TanklagerID that belongs to this interface's name.
                CheckTanklager(Schnittstellenname, Dic_ZusammengesetzteSpalten, SQLConn)
        End Select

        ' A row is queued only if no matching row exists in the table by its duplicate-check
        ' columns and its primary key was not queued earlier in this run. Rows that fail either
        ' check are dropped without an error message.
        If GetCheckDuplicationsString(strTablename, Dic_ZusammengesetzteSpalten, lstTableFieldsDuplikates, SQLConn) = False Then
            Dim strInsertSQL As String = ""

            Dim lstPrimaryKeyFields As List(Of String) = GetCachedPrimaryKeyFields(strTablename, SQLConn)

            If TryRegisterPendingPrimaryKey(strTablename, Dic_ZusammengesetzteSpalten, lstPrimaryKeyFields) Then
                strInsertSQL = GetInsertIfPrimaryKeyNotExistsString(strTablename, Dic_ZusammengesetzteSpalten, lstPrimaryKeyFields)
                LstSaveFinal.Add(strInsertSQL)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up the TankLagerID whose Tanklager equals the interface name for the current client. A
    ''' positive ID is added as TanklagerID; a missing or non-positive one records a single error
    ''' message for the run.
    ''' </summary>
    Private Sub CheckTanklager(Schnittstellenname As String, DicTableFields As Dictionary(Of String, String), SQLConn As SqlConnection)
        Dim strSQL = "SELECT TankLagerID FROM tblTanklagerOrt
        WHERE Tanklager=@Tanklager AND ClientID=" & lngActClientID & ""
        Dim objSQLCmdSP As New SqlCommand(strSQL, SQLConn)
        objSQLCmdSP.Parameters.AddWithValue("@Tanklager", If(Schnittstellenname, ""))
        Dim objSQLRSSP As SqlDataReader = objSQLCmdSP.ExecuteReader
        If objSQLRSSP.HasRows Then
            Do While objSQLRSSP.Read
                If Nz(objSQLRSSP.GetValue(0), 0) > 0 Then
                    DicTableFields.Add("TanklagerID", objSQLRSSP.GetValue(0))
                Else
                    If LstSaveErrors.Contains("Das Tanklager '" & Schnittstellenname & "' wurde In der Datenbank noch nicht angelegt!") Then
                    Else
                        LstSaveErrors.Add("Das Tanklager '" & Schnittstellenname & "' wurde In der Datenbank noch nicht angelegt!")
                    End If
                End If
            Loop
        Else
            If LstSaveErrors.Contains("Das Tanklager '" & Schnittstellenname & "' wurde In der Datenbank noch nicht angelegt!") Then
            Else
                LstSaveErrors.Add("Das Tanklager '" & Schnittstellenname & "' wurde In der Datenbank noch nicht angelegt!")
            End If
        End If
        objSQLRSSP.Close()
    End Sub
    ''' <summary>
    ''' Creates the archive folder if needed and copies the source file there under its own name,
    ''' overwriting an earlier copy. It then deletes the source only when DeleteSourceFileAfterSave
    ''' is set.
    ''' </summary>
    Sub DoArchiv(Filename As String)
        If Not System.IO.Directory.Exists(strActArchivePath) Then
            System.IO.Directory.CreateDirectory(strActArchivePath)
        End If

        ' The file name is the text after the last backslash, so "\in\tank.csv" is copied as
        ' "tank.csv"; strActArchivePath must end with a backslash.
        System.IO.File.Copy(Filename, strActArchivePath & Right(Filename, Len(Filename) - InStrRev(Filename, "\")), True)

        If boolDeleteSourceFileAfterSave = True Then
            System.IO.File.Delete(Filename)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the table already holds a row whose duplicate-check columns equal this
    ''' row's literals. With an empty list it returns False without querying. Listed columns that
    ''' are absent from Dic are not part of the filter.
    ''' </summary>
    Function GetCheckDuplicationsString(Tablename As String, Dic As Dictionary(Of String, String), lstDuplikates As List(Of String), SQLConn As SqlConnection) As Boolean
        If lstDuplikates.Count = 0 Then
            GetCheckDuplicationsString = False
        Else
            Dim strSQL As String
            Dim RsSP As SqlDataReader
            Dim CmdSP As SqlCommand
            Dim boolDuplicateExists As Boolean
            Dim strAppendWhere As String = ""

            For i As Integer = 0 To Dic.Count - 1
                If lstDuplikates.Contains(Dic.Keys(i)) Then
                    ' Values are the literals already stored in Dic, so text compares as [KFZ] =
                    ' 'X' and numbers unquoted.
                    strAppendWhere = strAppendWhere & " [" & Dic.Keys(i) & "] = " & Dic.Values(i) & " AND "
                End If
            Next
            ' Removes the trailing " AND " (five characters) left after the last condition.
            strAppendWhere = Left(strAppendWhere, Len(strAppendWhere) - 5)

            strSQL = "SELECT * FROM [" & Tablename & "] WHERE (" & strAppendWhere & ")"
            CmdSP = New SqlCommand(strSQL, SQLConn)
            RsSP = CmdSP.ExecuteReader

            If RsSP.HasRows = True Then
                boolDuplicateExists = True
            Else
                boolDuplicateExists = False
            End If
            RsSP.Close()
            GetCheckDuplicationsString = boolDuplicateExists
        End If
    End Function

    ''' <summary>
    ''' Adds ClientID, Year, User and Timestamp to Dic when the table has those columns; nvarchar
    ''' and datetime values are quoted and others inserted bare. Dic is changed in place and
    ''' returned.
    ''' </summary>
    Function AddSpecialFields(strTablename As String, Dic As Dictionary(Of String, String), SQLConn As SqlConnection)
        'Spezialfelder übertragen
        Dim lngYear As Long = lngActYear
        Try
            If Dic.ContainsKey("Datum") Then
                ' Year is taken from the first four characters of the unquoted Datum literal,
                ' which works when the literal starts with a four-digit year. Otherwise CLng
                ' throws, the error is swallowed, and lngActYear stays.
                lngYear = CLng(Left(Replace(Dic("Datum"), "'", ""), 4))
            End If
        Catch ex As Exception

        End Try

        Dim lstSpecials As List(Of KeyValuePair(Of String, String))
        lstSpecials = New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("ClientID", lngActClientID.ToString),
            New KeyValuePair(Of String, String)("Year", lngYear.ToString),
            New KeyValuePair(Of String, String)("User", lngActUserID.ToString),
            New KeyValuePair(Of String, String)("Timestamp", Now.ToString)
        }
        Dim dicTableFields As Dictionary(Of String, String) = GetCachedTableSpecialFields(strTablename, SQLConn)

        For Each kvp In lstSpecials
            If dicTableFields.ContainsKey(kvp.Key) Then
                Select Case dicTableFields(kvp.Key).ToLower
                    Case "nvarchar", "datetime"
                        Dic.Add(kvp.Key, "'" & kvp.Value & "'")
                    Case Else
                        Dic.Add(kvp.Key, kvp.Value)
                End Select
            End If
        Next
        AddSpecialFields = Dic
    End Function

    ''' <summary>
    ''' Maps a code to an ID for SachkontoID, VerwHauhsID and VerwKostenstID, using the value's
    ''' first space-separated word, the current client and lngActYear. For example "4711 Büro" is
    ''' looked up as "4711". It returns "" for other field names or when nothing matches; with
    ''' several matches the last row read wins.
    ''' </summary>
    Function CheckSonderfield(FieldName As String, Value As String, SQLConn As SqlConnection) As String
        'Inhalt der Felder auf Sonderbehandlung checken
        Dim strSQL As String
        Dim strLookup As String
        Dim strGet As String

        CheckSonderfield = ""

        Select Case FieldName
            Case "SachkontoID"
                'Sachkonto muss noch rausgefunden werden
                strLookup = Nz(Split(Value, " ")(0), Nothing)   'auf das erste Wort reduzieren, damit nur die Kostenstellencode gefunden wird
                If Len(strLookup) > 0 Then
                    strGet = "VerwKostenstID"
                    ' SachkontoID and VerwKostenstID both read tblVerwKostenstelle and differ only
                    ' in the Art filter (2 here, 1 below).
                    strSQL = "SELECT tblVerwKostenstelle.VerwKostenstCode, tblVerwKostenstelle.VerwKostenstBeschreib, tblVerwKostenstelle.VerwKostenstID
                    FROM tblVerwKostenstelle
                    WHERE (((tblVerwKostenstelle.ClientID)=" & lngActClientID & ") AND ((tblVerwKostenstelle.Art)=2) AND ((tblVerwKostenstelle.Year)=" & lngActYear & ") AND ((tblVerwKostenstelle.VerwKostenstCode)=@Lookup))"
                    Using objSQLCmdSP As New SqlCommand(strSQL, SQLConn)
                        objSQLCmdSP.Parameters.AddWithValue("@Lookup", strLookup)
                        Using objSQLRSSP As SqlDataReader = objSQLCmdSP.ExecuteReader
                            Do While objSQLRSSP.Read()
                                CheckSonderfield = objSQLRSSP(strGet)
                            Loop
                        End Using
                    End Using
                End If
            Case "VerwHauhsID"
                'Hauhaltsuntergruppe muss noch rausgefunden werden
                strLookup = Nz(Split(Value, " ")(0), Nothing)   'auf das erste Wort reduzieren, damit nur die Kostenstellencode gefunden wird
                If Len(strLookup) > 0 Then
                    strGet = "VerwHauhsID"
                    strSQL = "SELECT tblVerwKategorie.VerwCode, tblVerwKategorie.VerwBeschreib, tblVerwKategorie.VerwHauhsID
                    FROM tblVerwKategorie
                    WHERE (((tblVerwKategorie.ClientID)=" & lngActClientID & ") AND ((tblVerwKategorie.Year)=" & lngActYear & ") AND ((tblVerwKategorie.VerwEbene)=4) AND ((tblVerwKategorie.VerwCode)=@Lookup))"
                    Using objSQLCmdSP As New SqlCommand(strSQL, SQLConn)
                        objSQLCmdSP.Parameters.AddWithValue("@Lookup", strLookup)
                        Using objSQLRSSP As SqlDataReader = objSQLCmdSP.ExecuteReader
                            Do While objSQLRSSP.Read
                                CheckSonderfield = objSQLRSSP(strGet)
                            Loop
                        End Using
                    End Using
                End If
            Case "VerwKostenstID"
                'Kostenstelle muss noch rausgefunden werden
                strLookup = Nz(Split(Value, " ")(0), Nothing)   'auf das erste Wort reduzieren, damit nur die Kostenstellencode gefunden wird
                If Len(strLookup) > 0 Then
                    strGet = "VerwKostenstID"
                    strSQL = "SELECT tblVerwKostenstelle.VerwKostenstCode, tblVerwKostenstelle.VerwKostenstBeschreib, tblVerwKostenstelle.VerwKostenstID
                    FROM tblVerwKostenstelle
                    WHERE (((tblVerwKostenstelle.ClientID)=" & lngActClientID & ") AND ((tblVerwKostenstelle.Year)=" & lngActYear & ") AND ((tblVerwKostenstelle.Art)=1) AND ((tblVerwKostenstelle.VerwKostenstCode)=@Lookup))"
                    Using objSQLCmdSP As New SqlCommand(strSQL, SQLConn)
                        objSQLCmdSP.Parameters.AddWithValue("@Lookup", strLookup)
                        Using objSQLRSSP As SqlDataReader = objSQLCmdSP.ExecuteReader
                            Do While objSQLRSSP.Read
                                CheckSonderfield = objSQLRSSP(strGet)
                            Loop
                        End Using
                    End Using
                End If
        End Select
    End Function

    ''' <summary>
    ''' "YYMMDD" takes two digits each for year, month and day and adds 2000 to the year. The result
    ''' is the date as CStr in the current culture; non-numeric parts make CInt throw, and
    ''' DateSerial rolls over out-of-range months and days. Any other format returns "".
    ''' </summary>
    Public Function SetFormat(Format As String, Value As String) As String
        'Z.B. YDMY -> YYMMDD mit 190826 in 2019.08.26 überführen

        SetFormat = ""
        Select Case Format
            Case "YYMMDD"
                Dim formattedDate As String = Value
                Dim year As Integer = 2000 + CInt(Mid(formattedDate, 1, 2))
                Dim month As Integer = CInt(Mid(formattedDate, 3, 2))
                Dim day As Integer = CInt(Mid(formattedDate, 5, 2))
                SetFormat = CStr(DateSerial(year, month, day))
            ' "#,00" treats the last two digits as decimals: "12345" gives "123,45", "7" gives
            ' "0,07", "-5" gives "-0,05" and "" gives "0,00".
            Case "#,00"
                Dim formattedNumber As String = Value
                formattedNumber = formattedNumber.Trim()
                Dim isNegative As Boolean = formattedNumber.StartsWith("-")
                If isNegative Then
                    formattedNumber = formattedNumber.Substring(1)
                End If

                If formattedNumber.Length >= 2 Then
                    SetFormat = formattedNumber.Substring(0, formattedNumber.Length - 2) & "," & formattedNumber.Substring(formattedNumber.Length - 2)
                Else
                    SetFormat = "0," & formattedNumber.PadLeft(2, "0"c)
                End If

                If isNegative Then
                    SetFormat = "-" & SetFormat
                End If

        End Select
    End Function

    ''' <summary>
    ''' Must run between rows, because FillDictionarys uses Add, which throws on a ColumnID left
    ''' over from the previous line. It also resets the composite target name so the next row
    ''' resolves its own.
    ''' </summary>
    Sub ClearDictionaries()
        DicSaveValues.Clear()

        DicSaveSpecials_Create.Clear()
        DicSaveSpecials_IDVerbindung.Clear()
        DicSaveSpecials_ZusammengesetzteSpalten.Clear()
        DicSaveSpecials_Pflichtfeld.Clear()
        DicSaveSpecials_IDVerbindungView.Clear()
        DicSaveSpecials_FehlerIgnorieren.Clear()
        DicSaveSpecials_SuchenErsetzen.Clear()

        lstTableFieldsDuplikates.Clear()

        DicSaveSpecials_Sonderfeld.Clear()
        DicSaveSpecials_SkipWhenEmpty.Clear()
        DicSaveSpecials_Format.Clear()

        DicSaveSpecials_ParentSuchfeld.Clear()
        DicSaveSpecials_ParentRueckgabefeld.Clear()

        strColumname_Zusammengesetzt = ""
    End Sub

    ''' <summary>
    ''' Gets the frontend object for strActFrontendPath and calls its Run with the procedure name
    ''' and arguments. Every exception is swallowed, so a failed refresh does not change the import
    ''' result.
    ''' </summary>
    Public Sub InteropRefreshTankliste()
        Dim objFrontend = BaseGetValues.GetAccessObject(strActFrontendPath)
        If objFrontend IsNot Nothing Then
            Try
                objFrontend.run("RefreshTankliste", "ValtaRel", lngActUserID)
            Catch ex As Exception
            Finally
                objFrontend = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same late-bound Run call as InteropRefreshTankliste, but it passes the form name to refresh.
    ''' </summary>
    Public Sub InteropRefreshForm(Formname As String)
        Dim objFrontend = BaseGetValues.GetAccessObject(strActFrontendPath)
        If objFrontend IsNot Nothing Then
            Try
                objFrontend.run("RefreshForm", Formname, lngActUserID)
            Catch ex As Exception
            Finally
                objFrontend = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows a dialog with one to four buttons and returns False only when Negative is pressed; any
    ''' other button returns True. Without a window it uses the application's main window, and
    ''' DirectCast throws if that is not a MetroWindow. A missing window or empty message or
    ''' affirmative text ends the function without a dialog, so the task yields False.
    ''' </summary>
    Public Async Function ShowMessageBox(MW As MahApps.Metro.Controls.MetroWindow, Title As String, MsgText As String, AffirmativeText As String, Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        '0 - Affirmative
        '1 - Negative
        '2 - FirstAuxiliary
        '3 - SecondAuxiliary

        If IsNothing(MW) Then MW = DirectCast(System.Windows.Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow)

        If IsNothing(MW) Or Len(MsgText & "") = 0 Or Len(AffirmativeText & "") = 0 Then Exit Function
        ' The last non-empty optional text sets the button count, so a second auxiliary text alone
        ' still selects the four-button style.
        Dim intStrength As Byte = 0

        Dim mySettings = New MetroDialogSettings() With {
        .AffirmativeButtonText = AffirmativeText,
        .AnimateHide = False,
        .AnimateShow = False
        }
        ' Values above 3 leave the dialog's default focus unchanged.
        Select Case DefaultButtonFocus
            Case 0
                mySettings.DefaultButtonFocus = MessageDialogResult.Affirmative
            Case 1
                mySettings.DefaultButtonFocus = MessageDialogResult.Negative
            Case 2
                mySettings.DefaultButtonFocus = MessageDialogResult.FirstAuxiliary
            Case 3
                mySettings.DefaultButtonFocus = MessageDialogResult.SecondAuxiliary
        End Select

        If Len(NegativeButtonText & "") > 0 Then
            mySettings.NegativeButtonText = NegativeButtonText
            intStrength = 1
        End If
        If Len(FirstAuxiliaryButtonText & "") > 0 Then
            mySettings.FirstAuxiliaryButtonText = FirstAuxiliaryButtonText
            intStrength = 2
        End If
        If Len(SecondAuxiliaryButtonText & "") > 0 Then
            mySettings.SecondAuxiliaryButtonText = SecondAuxiliaryButtonText
            intStrength = 3
        End If

        Select Case intStrength
            Case 1  '2 Antwortmöglichkeiten
                Dim x As MessageDialogResult = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegative, mySettings)
                Select Case x
                    Case MessageDialogResult.Negative
                        Return False
                    Case Else
                        Return True
                End Select
            Case 2  '3 Antwortmöglichkeiten
                Dim x As MessageDialogResult = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, mySettings)
                Select Case x
                    Case MessageDialogResult.Negative
                        Return False
                    Case Else
                        Return True
                End Select
            Case 3  '4 Antwortmöglichkeiten
                Dim x As MessageDialogResult = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegativeAndDoubleAuxiliary, mySettings)
                Select Case x
                    Case MessageDialogResult.Negative
                        Return False
                    Case Else
                        Return True
                End Select
            Case 0  'nur affirmative Antwortmöglichkeit
                Dim x As MessageDialogResult = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.Affirmative, mySettings)
                Select Case x
                    Case MessageDialogResult.Negative
                        Return False
                    Case Else
                        Return True
                End Select
        End Select

    End Function



End Module
