' Handles the year selection for the statistics view and runs a one-time cleanup, per client, of
' the salutation and name columns in tblKunden. FillAndUpdateAnrede runs a fixed chain of UPDATE
' statements on one connection, all filtered by the shared lngActClientID. The chain strips line
' breaks, derives Anrede from the Name text, normalises abbreviations, strips prefixes from
' Vorname, folds other salutations into Name, rebuilds Name for persons, and strips quote
' characters. The order matters because later statements filter on Anrede values set by earlier
' ones. CreateTempTableAfterSwitch copies the client's customer rows into a separate table, but
' only if that table does not exist yet.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Symbology
Imports LiveCharts.Helpers
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports Microsoft.VisualBasic.FileIO
Imports Syncfusion
Imports Syncfusion.Data
Imports Syncfusion.Windows.Shared
Imports cyneren.base

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page


    ''' <summary>
    ''' Acts as a single-choice menu: every item in DDB_Jahre is unchecked, and only the clicked
    ''' item ends up checked. The part of the sender's Tag before the first "|" becomes the selected
    ''' value. It is shown in the button caption and stored in DDB_Jahre.Tag. For example, Tag "A|B"
    ''' gives the caption "Jahr: A " and the Tag "A". A Tag without "|" is used whole.
    ''' </summary>
    Private Sub DDB_Years_Click(sender As Object, e As RoutedEventArgs)

        ' Items and sender are used late-bound (ischecked, tag), so this only works while late
        ' binding is allowed in this file.
        For x As Integer = 0 To DDB_Jahre.Items.Count - 1

            DDB_Jahre.Items(x).ischecked = False

        Next

        DDB_Jahre.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "
        DDB_Jahre.Tag = Split(sender.tag, "|")(0)
        sender.ischecked = True

        ' SetStatistik is queued on the dispatcher rather than called directly, so it runs after
        ' this handler returns, when the new caption, Tag and check state are already in place.
        Me.Dispatcher.InvokeAsync(Sub() SetStatistik())

    End Sub

    Private Sub FillAndUpdateAnrede()

        ' Any exception, from the connection or from any statement, only shows a message box.
        ' There is no transaction, so updates already executed stay in the table. The "executed"
        ' marker written at the end is then missing, so the next call runs the whole chain again.
        Try
            Dim strSqL As String = ""
            ' A single connection serves every UPDATE and every field-value lookup and insert
            ' below, and the Using block disposes it at the end.
            Using CN As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Runs at most once per client. Any stored "executed" entry for this client in
                ' ValtaRel_KundenAnredeSwitch ends the method before any update.
                If cyneren.base.Functions.GetFieldValue("", "executed", lngActClientID, "", "", "ValtaRel_KundenAnredeSwitch", "", "", CN).Count > 0 Then
                    Exit Sub
                End If

                ' CR+LF is replaced before the lone CR and LF, and no space is inserted in its
                ' place. For example, "Max" CR LF "Meier" becomes "MaxMeier". Only rows that
                ' contain a line break in either column are touched.
                strSqL = "UPDATE tblKunden
                SET Nachname = REPLACE(REPLACE(REPLACE(Nachname, CHAR(13)+CHAR(10), ''), CHAR(13), ''), CHAR(10), ''),
                Vorname = REPLACE(REPLACE(REPLACE(Vorname , CHAR(13)+CHAR(10), ''), CHAR(13), ''), CHAR(10), '')
                WHERE ClientID = @ClientID AND (Nachname LIKE '%' + CHAR(10) + '%' OR Nachname LIKE '%' + CHAR(13) + '%' OR Vorname  LIKE '%' + CHAR(10) + '%' OR Vorname  LIKE '%' + CHAR(13) + '%')"
                ' StrSql, strSql and strSqL are one variable, because Visual Basic names are
                ' case-insensitive.
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Gives the combined company label to rows with a NULL or blank Anrede whose Name
                ' contains a "zu Händen" form. The CI_AI collation ignores case and accents, so
                ' "Z.HD." matches as well. The two "z h" patterns need a non-letter (or the start
                ' of the text) around the letters, so "z h" inside a word is not matched. This
                ' step runs before the Herr/Frau steps, so such a Name stays out of those steps
                ' even if it contains "Frau" or "Herr".
                strSqL = "UPDATE k
                SET Anrede = N'Firma / Verein / Sonstiges'
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                AND (k.Anrede IS NULL OR LTRIM(RTRIM(k.Anrede)) = N'')
                AND (
                       k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z.hd.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z. hd.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%zhd.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%zhd%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z hd%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z.hd:%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%zu handen%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%zu händen%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z.h.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z. h.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%zh.%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%[^a-z]z h[^a-z]%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'z h[^a-z]%'
                    OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%z.h:%'
                );"
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Only rows with Anrede IS NULL are considered. Blank strings stay blank until the
                ' step at 111 turns them into NULL. The word must be bounded by a space, comma,
                ' period or parenthesis, or stand at the start of the text. So "Herrn Max Meier"
                ' matches, while "Herrmann" does not.
                strSqL = "UPDATE k
                      SET Anrede = N'Herr'
                      FROM dbo.tblKunden k
                      WHERE k.ClientID = @ClientID
                        AND k.Anrede IS NULL
                        AND (k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%[ ,.(]herr[ ,.).]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%[ ,.(]herrn[ ,.).]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'herr[ ,.).]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'herrn[ ,.).]%');"
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' This runs after the Herr step. A Name containing both words therefore keeps
                ' Herr, because this step needs Anrede still NULL. The short form "fr" needs a
                ' following space, period or ")", so "Fr. Meier" matches but "Friedrich" does not.
                strSqL = "UPDATE k
                      SET Anrede = N'Frau'
                      FROM dbo.tblKunden k
                      WHERE k.ClientID = @ClientID
                        AND k.Anrede IS NULL
                        AND (k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%[ ,.(]frau[ ,.).]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'%[ ,.(]fr[ .)]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'frau[ ,.).]%'
                          OR k.[Name] COLLATE Latin1_General_CI_AI LIKE N'fr[ .)]%');"
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Turns empty and whitespace-only salutations into NULL. The later IN and NOT IN
                ' tests then treat them as having no salutation, and the fold step at 206 leaves
                ' them alone.
                strSqL = "UPDATE dbo.tblKunden
                SET Anrede = NULL
                WHERE ClientID = @ClientID AND LTRIM(RTRIM(ISNULL(Anrede,N''))) = N'';"
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Normalises abbreviations stored in Anrede itself. Thanks to CI_AI, "hr." and
                ' "HERRN" also match. The two steps that follow only act on the exact values Herr
                ' and Frau, so they depend on this normalisation.
                strSqL = "UPDATE k
                      SET Anrede = N'Herr'
                      FROM dbo.tblKunden k
                      WHERE k.ClientID = @ClientID
                        AND k.Anrede IS NOT NULL AND LTRIM(RTRIM(k.Anrede)) <> N''
                        AND k.Anrede COLLATE Latin1_General_CI_AI IN (N'Herrn', N'Hr', N'Hr.', N'Herr.');"
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                strSqL = "UPDATE k
                      SET Anrede = N'Frau'
                      FROM dbo.tblKunden k
                      WHERE k.ClientID = @ClientID
                        AND k.Anrede IS NOT NULL AND LTRIM(RTRIM(k.Anrede)) <> N''
                        AND k.Anrede COLLATE Latin1_General_CI_AI IN (N'Fr', N'Fr.');"
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Each SUBSTRING starts one past the prefix length, and LTRIM then removes any
                ' spaces that remain. For example, "Hr.  Max" becomes "  Max" and then "Max".
                ' "Herr %" needs a space right after Herr, so "Herrn Max" is handled only by the
                ' first WHEN. 4000 is used as an upper bound for the rest of the string.
                strSqL = "UPDATE k
                SET Vorname = LTRIM(
                  CASE 
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Herrn %' THEN SUBSTRING(k.Vorname, 7, 4000)  -- 'Herrn ' (6 Zeichen) entfernen
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Herr %'  THEN SUBSTRING(k.Vorname, 6, 4000)  -- 'Herr '  (5 Zeichen)
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Hr.%'    THEN SUBSTRING(k.Vorname, 4, 4000)  -- 'Hr.'   (3) + LTRIM
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Hr %'    THEN SUBSTRING(k.Vorname, 4, 4000)  -- 'Hr '   (3)
                    ELSE k.Vorname
                  END)
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                AND k.Anrede = N'Herr'
                AND k.Vorname IS NOT NULL AND LTRIM(RTRIM(k.Vorname)) <> N'';"
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' This mirrors the Herr step. For example, "Fr.Anna" becomes "Anna" and "Frau
                ' Anna" becomes "Anna". Rows whose Vorname has no prefix keep it unchanged through
                ' the ELSE branch.
                strSqL = "UPDATE k
                SET Vorname = LTRIM(
                  CASE 
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Frau %' THEN SUBSTRING(k.Vorname, 6, 4000)  -- 'Frau ' (5)
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Fr.%'   THEN SUBSTRING(k.Vorname, 4, 4000)  -- 'Fr.'  (3) + LTRIM
                    WHEN k.Vorname COLLATE Latin1_General_CI_AI LIKE N'Fr %'   THEN SUBSTRING(k.Vorname, 4, 4000)  -- 'Fr '  (3)
                    ELSE k.Vorname
                  END)
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                AND k.Anrede = N'Frau'
                AND k.Vorname IS NOT NULL AND LTRIM(RTRIM(k.Vorname)) <> N'';"
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Matches only the separate values Firma, Verein and Sonstiges, not the combined
                ' label set at 57. Those rows keep their columns. NULLIF with CONCAT_WS skips
                ' empty parts, so there are no double spaces. For example, Anrede "Verein",
                ' Vorname NULL, Nachname "Sport" and Name "e.V." give "Verein Sport e.V.". The
                ' result is cut to 255 characters, and the three source columns are then cleared.
                strSqL = "UPDATE k
                SET
                    Name = LEFT(
                        LTRIM(RTRIM(
                            CONCAT_WS(N' ',
                                NULLIF(LTRIM(RTRIM(k.Anrede)),   N''),
                                NULLIF(LTRIM(RTRIM(k.Vorname)),  N''),
                                NULLIF(LTRIM(RTRIM(k.Nachname)), N''),
                                NULLIF(LTRIM(RTRIM(k.Name)),     N'')
                            )
                        )),
                        255
                    ),
                    Anrede = NULL,
                    Vorname = NULL,
                    Nachname = NULL
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                  AND k.Anrede COLLATE Latin1_General_CI_AI IN (
                        N'Firma',
                        N'Firma.',
                        N'Verein',
                        N'Verein.',
                        N'Sonstiges'
                  );"
                Using CMD As New SqlCommand(StrSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' The CASE condition repeats the WHERE clause, so every updated row takes the
                ' concatenating branch. After this step, Anrede holds only Herr, Frau, the
                ' combined label or NULL.
                strSqL = "UPDATE k
                SET Name = CASE 
                    WHEN LTRIM(RTRIM(ISNULL(k.Anrede,N''))) <> N'' 
                         AND k.Anrede COLLATE Latin1_General_CI_AI NOT IN (N'Herr', N'Frau', N'Firma / Verein / Sonstiges')
                    THEN LEFT(LTRIM(RTRIM(CONCAT_WS(N' ',
                                NULLIF(LTRIM(RTRIM(k.Anrede)),   N''),
                                NULLIF(LTRIM(RTRIM(k.Vorname)),  N''),
                                NULLIF(LTRIM(RTRIM(k.Nachname)), N''),
                                NULLIF(LTRIM(RTRIM(k.Name)),     N'')
                            ))), 255)
                    ELSE k.Name
                END,
                Anrede   = NULL,
                Vorname  = NULL,
                NachName = NULL
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                  AND LTRIM(RTRIM(ISNULL(k.Anrede,N''))) <> N''
                  AND k.Anrede COLLATE Latin1_General_CI_AI NOT IN (N'Herr', N'Frau', N'Firma / Verein / Sonstiges');"
                ' Every other salutation is put in front of Name. Vorname and Nachname are copied
                ' into Name before they are cleared.
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Applies to Herr/Frau rows whose Name has none of the "zu Händen" forms used at
                ' 57. Name is rebuilt from Vorname, NachName and Adresszusatz, and its old text is
                ' dropped. Commas become spaces, and double spaces are collapsed twice. For
                ' example, "Max", "Meier", "Haus 2, OG" gives "Max Meier Haus 2 OG". When all
                ' three are empty, Name and Vorname both become "?". Otherwise Vorname is kept.
                strSqL = "UPDATE k
                SET
                    [Name] = CASE
                        WHEN NULLIF(LTRIM(RTRIM(CONCAT_WS(N' ',
                            NULLIF(LTRIM(RTRIM(k.Vorname)),     N''),
                            NULLIF(LTRIM(RTRIM(k.NachName)),    N''),
                            NULLIF(LTRIM(RTRIM(k.Adresszusatz)),N'')
                        ))), N'') IS NULL
                        THEN N'?'
                        ELSE LTRIM(RTRIM(
                            REPLACE(REPLACE(REPLACE(
                                CONCAT_WS(N' ',
                                    NULLIF(LTRIM(RTRIM(k.Vorname)),     N''),
                                    NULLIF(LTRIM(RTRIM(k.NachName)),    N''),
                                    NULLIF(LTRIM(RTRIM(k.Adresszusatz)),N'')
                                ),
                                N',', N' '), N'  ', N' '), N'  ', N' ')
                        ))
                    END,
                    Vorname = CASE
                        WHEN NULLIF(LTRIM(RTRIM(CONCAT_WS(N' ',
                            NULLIF(LTRIM(RTRIM(k.Vorname)),     N''),
                            NULLIF(LTRIM(RTRIM(k.NachName)),    N''),
                            NULLIF(LTRIM(RTRIM(k.Adresszusatz)),N'')
                        ))), N'') IS NULL
                        THEN N'?'
                        ELSE k.Vorname
                    END
                FROM dbo.tblKunden k
                WHERE k.ClientID = @ClientID
                AND k.Anrede IN (N'Herr', N'Frau')
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z.hd.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z. hd.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%zhd.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%zhd%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z hd%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z.hd:%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%zu handen%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%zu händen%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z.h.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z. h.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%zh.%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%[^a-z]z h[^a-z]%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'z h[^a-z]%'
                AND k.[Name] COLLATE Latin1_General_CI_AI NOT LIKE N'%z.h:%'"
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using


                'Strings bereinigen

                strSqL = "UPDATE dbo.tblKunden
SET
Vorname = LTRIM(RTRIM(
    REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(
    Vorname , '''', ''), '""', ''), '`', ''), '´´', ''), '´', ''), CHAR(9), ' '), '  ', ' ')
)),
Nachname = LTRIM(RTRIM(
    REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(
    Nachname , '''', ''), '""', ''), '`', ''), '´´', ''), '´', ''), CHAR(9), ' '), '  ', ' ')
)),
[Name] = LTRIM(RTRIM(
    REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(
    [Name] , '''', ''), '""', ''), '`', ''), '´´', ''), '´', ''), CHAR(9), ' '), '  ', ' ')
)),
Anrede = LTRIM(RTRIM(
    REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(
    Anrede , '''', ''), '""', ''), '`', ''), '´´', ''), '´', ''), CHAR(9), ' '), '  ', ' ')
))
WHERE ClientID = @ClientID
AND (
    Vorname  LIKE '%''%' OR
    Nachname LIKE '%''%' OR
    [Name]   LIKE '%''%' OR
    Anrede   LIKE '%''%' OR

    Vorname  LIKE '%""%' OR
    Nachname LIKE '%""%' OR
    [Name]   LIKE '%""%' OR
    Anrede   LIKE '%""%' OR

    Vorname  LIKE '%`%' OR
    Nachname LIKE '%`%' OR
    [Name]   LIKE '%`%' OR
    Anrede   LIKE '%`%' OR

    Vorname  LIKE '%´%' OR
    Nachname LIKE '%´%' OR
    [Name]   LIKE '%´%' OR
    Anrede   LIKE '%´%' OR

    Vorname  LIKE '%´´%' OR 
    Nachname LIKE '%´´%' OR
    [Name]   LIKE '%´´%' OR
    Anrede   LIKE '%´´%' OR

    Vorname  LIKE '%``%' OR 
    Nachname LIKE '%``%' OR
    [Name]   LIKE '%``%' OR
    Anrede   LIKE '%``%' OR

    Vorname  LIKE '%' + CHAR(9) + '%' OR
    Nachname LIKE '%' + CHAR(9) + '%' OR
    [Name]   LIKE '%' + CHAR(9) + '%' OR
    Anrede   LIKE '%' + CHAR(9) + '%'
);"
                ' Removes single quotes (written doubled in the literal), double quotes, backticks
                ' and acute accents, and turns tabs into spaces. One pass of double-space
                ' collapsing follows, then a trim. Only rows where some column contains one of
                ' these characters are selected, but all four columns of such a row are processed.
                ' NULL columns stay NULL, because REPLACE on NULL yields NULL.
                Using CMD As New SqlCommand(strSql, CN)
                    CMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    CMD.ExecuteNonQuery()
                End Using

                ' Adds the salutation types to tblFieldValue only when they are missing, so
                ' repeated runs create no duplicates. Herr gets the third value "M" and Frau gets
                ' "W". The string values carry their own single quotes, while ClientID is passed
                ' without quotes.
                If cyneren.base.Functions.GetFieldValue("", "Herr", lngActClientID, "", "", "ValtaRel_Anredetyp", "", "", CN).Count = 0 Then


                    Dim dicData As New Dictionary(Of String, String)
                    dicData.Add("Group", "'ValtaRel_Anredetyp'")
                    dicData.Add("FieldValue", "'Herr'")
                    dicData.Add("thirdFieldValue", "'M'")
                    dicData.Add("ClientID", lngActClientID)
                    cyneren.base.SQL.InsertInto("tblFieldValue", dicData, CN)

                End If

                If cyneren.base.Functions.GetFieldValue("", "Frau", lngActClientID, "", "", "ValtaRel_Anredetyp", "", "", CN).Count = 0 Then


                    Dim dicData As New Dictionary(Of String, String)
                    dicData.Add("Group", "'ValtaRel_Anredetyp'")
                    dicData.Add("FieldValue", "'Frau'")
                    dicData.Add("thirdFieldValue", "'W'")
                    dicData.Add("ClientID", lngActClientID)
                    cyneren.base.SQL.InsertInto("tblFieldValue", dicData, CN)

                End If

                ' The combined label is added without a third value, unlike Herr and Frau.
                If cyneren.base.Functions.GetFieldValue("", "Firma / Verein / Sonstiges", lngActClientID, "", "", "ValtaRel_Anredetyp", "", "", CN).Count = 0 Then


                    Dim dicData As New Dictionary(Of String, String)
                    dicData.Add("Group", "'ValtaRel_Anredetyp'")
                    dicData.Add("FieldValue", "'Firma / Verein / Sonstiges'")
                    dicData.Add("ClientID", lngActClientID)
                    cyneren.base.SQL.InsertInto("tblFieldValue", dicData, CN)

                End If

                ' The marker is written last, so it exists only after every statement above has
                ' succeeded. The check at the start of the method then ends every later call for
                ' this client.
                cyneren.base.Functions.SetFieldValue(Now, "executed", lngActClientID, "", "", "ValtaRel_KundenAnredeSwitch", "", "", CN)

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' SELECT INTO creates a permanent table ('U' means a user table) from the listed columns of
    ''' the current client's rows. It does this only if the table does not exist yet. After the
    ''' first call, later calls do nothing, even for a different client, so the table keeps that
    ''' first snapshot. There is no Try here, so connection and SQL errors reach the caller.
    ''' </summary>
    Private Sub CreateTempTableAfterSwitch()
        Dim StrSql As String = "IF OBJECT_ID('tmptblKunden_AltDaten', 'U') IS NULL
        BEGIN
        SELECT [tblKunden].[Kundennummer],
        [tblKunden].[Anrede],
        [tblKunden].[Vorname],
        [tblKunden].[NachName],
        [tblKunden].[Name],
        [tblKunden].[Straße],
        [tblKunden].[PLZ und Ort],
        [tblKunden].[Adresszusatz], 
        [tblKunden].[Telefon],
        [tblKunden].[Fax],
        [tblKunden].[Mail],
        [tblKunden].[Bemerkungen],
        [tblKunden].[Debitor],
        [tblKunden].[IBAN],
        [tblKunden].[BankKonto],
        [tblKunden].[BIC],
        [tblKunden].[BankLZ], 
        [tblKunden].[FriedGeburtsdatum],
        [tblKunden].[ClientID],
        [tblKunden].[FriedGeburtsname],
        [tblKunden].[FriedVerwandt],
        [tblKunden].[FriedGeburtsort],
        [tblKunden].[UnterscheidID],
        [tblKunden].[Einwohnerzahl],
        [tblKunden].[UserLizenzen],
        [tblKunden].[Mandaten],
        [tblKunden].[EinfachKM],
        [tblKunden].[LeitwegID],
        [tblKunden].[IsDeleted],
        [tblKunden].[Geography],
        [tblKunden].[Username],
        [tblKunden].[Timestamp]
        INTO tmptblKunden_AltDaten
        FROM [dbo].[tblKunden] 
        WHERE [tblKunden].[ClientID] = @ClientID
        END
        "
        Using CN As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)

            Using CMD As New SqlCommand(StrSql, CN)
                ' The table-existence check sits inside the same batch as the copy, so one
                ' ExecuteNonQuery either creates and fills the table or does nothing.
                CMD.Parameters.AddWithValue("@ClientID", lngActClientID)
                CMD.ExecuteNonQuery()
            End Using
        End Using

    End Sub

End Class
