''' <summary>
''' Builds one of several SQL queries from a grid mode, a date range and a client number, runs it,
''' and returns the result column by column for a planner grid. The dates are written as eight-digit
''' yyyyMMdd text. That text, the client and the shared intShownYear are spliced straight into the
''' SQL. The result is an ArrayList holding one ArrayList per result column, so a cell is read as
''' grid_Data(column)(row). Query errors are logged rather than raised. After the query, mode 8
''' overwrites the color and short label of every row whose name is not strPARPersNr.
''' </summary>
Module getGridData
    Public Function getGrid_Data(dateStart As Date, dateEnd As Date, intGridMode As Integer, intClient As Integer)
        Dim strStartDate As String = Format(dateStart, "yyyyMMdd")
        Dim strEndDate As String = Format(dateEnd, "yyyyMMdd")
        Dim strSQL As String
        Select Case intGridMode
            Case 0   'Abweichungen Ist/Soll
                ' The columns come back as Name, Dat, Farbe, Kurzbez, IstStd, SollStd and Diff.
                ' Diff treats a missing Ist or Soll as 0 and rounds to two places, so Ist 6 with
                ' Soll 8 gives -2, and Ist 7.5 with no Soll row gives 7.5. Both hour sources are
                ' left joins, so a base row with Besonderheiten not 0 is kept even when neither
                ' side matches.
                strSQL = "SELECT allgemein.Name,
       allgemein.Dat,
       allgemein.Farbe,
       allgemein.Kurzbez,
       Ist.IstStd,
       Soll.SollStd,
       ROUND((IIF((Ist.IstStd) IS NULL, 0, Ist.IstStd) - IIF((Soll.SollStd) IS NULL, 0, Soll.SollStd)), 2) AS Diff
FROM
(
    SELECT Besonderheiten AS bes,
           Name,
           Datum AS Dat,
           Farbe,
           Kurzbez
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
    WHERE (Besonderheiten <> 0)
          AND ([tbl Nachkalkulation].ClientID = " & intClient & ")
          AND (Datum
          BETWEEN CONVERT(DATETIME, '" & strStartDate & "', 102) AND CONVERT(DATETIME, '" & strEndDate & "', 102)
              )
) AS allgemein
    LEFT JOIN
    (
          SELECT [PersNr],[NettoStd] AS SollStd, [Date] AS Datum FROM [dbo].[vw_Arbeitszeiten]
        WHERE ([Date] >= '" & strStartDate & "')
              AND ([Date] <= '" & strEndDate & "')
              AND [ClientID] = '" & intClient & "'
              AND (Löschen = 0)
              AND [Year] = '" & intShownYear & "'
              AND (Date >= '" & strStartDate & "')
              AND (Date <= '" & strEndDate & "')
    ) AS Soll
        ON allgemein.Name = Soll.PersNr
           AND allgemein.Dat = Soll.Datum
    LEFT JOIN
    (
        SELECT Datum,
               Name,
               SUM(Std) AS IstStd,
               Besonderheiten
        FROM dbo.[tbl Nachk Personal]
            INNER JOIN dbo.[tbl Nachkalkulation]
                INNER JOIN dbo.[tbl Leistungsbereiche]
                    ON [tbl Nachkalkulation].Year = [tbl Leistungsbereiche].Year
                       AND [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID
                       AND [tbl Nachkalkulation].ProbNr = [tbl Leistungsbereiche].ProbNr
                ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
        WHERE (
                  Besonderheiten = 0
                  OR Besonderheiten <> 7
                  OR Besonderheiten IS NULL
              )
              AND ([tbl Nachkalkulation].Year = '" & intShownYear & "')
              AND ([tbl Nachkalkulation].ClientID = '" & intClient & "')
        GROUP BY Datum,
                 Name,
                 Besonderheiten
        HAVING (Datum >= '" & strStartDate & "')
               AND (Datum <= '" & strEndDate & "')
               AND (SUM(Std) > 0)
    ) AS Ist
        ON Ist.Name = allgemein.Name
           AND Ist.Datum = allgemein.Dat
           AND Ist.Besonderheiten = allgemein.bes 
    ORDER BY allgemein.NAME,allgemein.Dat; "
            Case 1  ' Layout = 3 (Schichtbelegung Monatsraster)
                ' Dat is the day as yyyy-mm-dd text (style 23), joined to the shift Level by a
                ' pipe. A Level 2 shift therefore gives a value shaped like yyyy-mm-dd|2, which
                ' keeps several shifts of one person on one day apart as separate keys.
                strSQL = "SELECT tblSchichtTermine.[Name], CONVERT(nvarchar(20), tblSchichtTermine.Tag, 23) + '|' + CONVERT(nvarchar(2),  tblSchichtTermine.Level) as Dat,  tblSchichtBeschreib.Farbe,  tblSchichtBeschreib.Kurzbez
        	FROM tblSchichtTermine INNER JOIN tblSchichtBeschreib ON (tblSchichtTermine.Schichtbeschreibung = tblSchichtBeschreib.SchichtID) AND (tblSchichtTermine.ClientID = tblSchichtBeschreib.ClientID)
        	WHERE tblSchichtTermine.Tag BETWEEN CONVERT(DATETIME, '" & strStartDate & "', 102) AND CONVERT(DATETIME, '" & strEndDate & "', 102) AND tblSchichtTermine.ClientID=" & intClient & " order by Name
        "
            Case 2
            Case 3
            Case 4
            Case 5  ' Layout =12 
            Case 6
            Case 7
            Case 8  ' Fehlzeiten /wenn kein Thema : "tbl Leistungsbereiche".Personal --> "tbl Leistungsbereiche"."Besonderheiten",
                ' Returns the same first four columns as mode 0 (Name, Dat, Farbe, Kurzbez)
                ' without hour figures. The loop after the query relies on Farbe and Kurzbez
                ' sitting at positions 2 and 3.
                strSQL = "SELECT     [tbl Nachk Personal].Name, [tbl Nachkalkulation].Datum AS Dat, tblFehlzeiten.Farbe, tblFehlzeiten.Kurzbez FROM         [tbl Leistungsbereiche] INNER JOIN tblFehlzeiten ON [tbl Leistungsbereiche].ClientID = tblFehlzeiten.ClientID AND [tbl Leistungsbereiche].Besonderheiten = tblFehlzeiten.FehlzeitenID INNER JOIN [tbl Nachkalkulation] INNER JOIN [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr] ON [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year AND   [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID AND [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr WHERE     ([tbl Leistungsbereiche].Besonderheiten <> 0) AND ([tbl Nachkalkulation].ClientID = " & intClient & ") AND ([tbl Nachkalkulation].Datum BETWEEN CONVERT(DATETIME,    '" & strStartDate & "', 102) AND CONVERT(DATETIME, '" & strEndDate & "', 102)) order by Name"
        End Select
        Dim grid_Data As New ArrayList()
        Try
            Using cn As SqlClient.SqlConnection = DiverseAbfragen.MakeNewConnection
                If cn Is Nothing Then Throw New Exception("MakeNewConnection returned Nothing")
                cn.Open()
                Using cmd As New SqlClient.SqlCommand(strSQL, cn)
                    ' Allows the query up to 120 seconds instead of the provider default.
                    cmd.CommandTimeout = 120
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        ' One empty list per column is created before any row is read, so a query
                        ' with no rows still returns FieldCount empty lists and the column indexes
                        ' stay valid.
                        For i As Integer = 0 To reader.FieldCount - 1
                            grid_Data.Add(New ArrayList())
                        Next
                        While reader.Read()
                            For i As Integer = 0 To reader.FieldCount - 1
                                ' Values are stored exactly as the reader returns them, so SQL
                                ' NULL arrives as DBNull rather than Nothing.
                                CType(grid_Data(i), ArrayList).Add(reader(i))
                            Next
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The exception is swallowed after the message and the SQL text are logged. The caller
            ' then gets whatever was collected: an empty list if the failure came before the
            ' columns were created, or partly filled columns if it came while reading.
            WriteToLog(ex.Message)
            WriteToLog(strSQL)
        End Try

        ' The Count check skips the rewrite when the query failed early and no columns exist.
        If intGridMode = 8 AndAlso grid_Data.Count > 0 Then
            For i As Integer = 0 To grid_Data(0).Count - 1
                ' Rows with a DBNull name are skipped and keep their own color and label.
                If Not IsDBNull(grid_Data(0)(i)) Then
                    If Not grid_Data(0)(i) = strPARPersNr Then
                        ' For a name other than strPARPersNr, the fixed HTML color is converted to
                        ' a Win32 color integer and replaces the row's Farbe, and Kurzbez becomes
                        ' a dash. With strPARPersNr set to A, rows named A keep their values and
                        ' rows named B are rewritten.
                        grid_Data(2)(i) = ColorTranslator.ToWin32(ColorTranslator.FromHtml("#ffb3b3"))
                        grid_Data(3)(i) = "-"
                    End If
                End If
            Next
        End If
        Return grid_Data
    End Function
End Module
