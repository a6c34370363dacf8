''' <summary>
''' Runs one of three lookup queries, chosen by intMode, for a date range and client, and returns
''' the rows column by column as one ArrayList per result column, as getGrid_Data does. The dates go
''' into the SQL as eight-digit yyyyMMdd text. Unlike getGrid_Data, no exception is caught here, so
''' a connection or query failure reaches the caller.
''' </summary>
Module getGridFreeDays
    Public Function getGrid_FreeDays(intMode As Integer, dateStart As Date, dateEnd As Date, intClient As Integer, intBusYear As Integer)
        Dim strStartDate As String = Format(dateStart, "yyyyMMdd")
        Dim strEndDate As String = Format(dateEnd, "yyyyMMdd")
        Dim strSQL As String
        Select Case intMode
            Case 0
                ' Returns the person number and the yyyy-mm-dd day text for each calendar day in
                ' range that has a matching tblArbeitszeitTypPersNr row and either no type (TypID
                ' null or 0) or a non-empty Feiertag entry.
                strSQL = "SELECT tblArbeitszeitTypPersNr.PersNr, CONVERT(nvarchar(20),tblKalenderdetails.Date, 23) FROM tblKalenderdetails INNER JOIN tblArbeitszeitTypPersNr ON tblKalenderdetails.Date = tblArbeitszeitTypPersNr.Datum WHERE (((tblKalenderdetails.Date) Between '" & strStartDate & "' And '" & strEndDate & "') AND ((tblArbeitszeitTypPersNr.TypID) Is Null Or (tblArbeitszeitTypPersNr.TypID)=0) AND ((tblArbeitszeitTypPersNr.Datum) Between '" & strStartDate & "' And '" & strEndDate & "')) OR (((tblKalenderdetails.Date) Between '" & strStartDate & "' And '" & strEndDate & "') AND ((tblKalenderdetails.Feiertag)<>'') AND ((tblArbeitszeitTypPersNr.Datum) Between '" & strStartDate & "' And '" & strEndDate & "')) ORDER BY PersNr,Date"
            Case 1
                ' Selects the same rows as mode 8 of getGrid_Data, but the date comes back as
                ' yyyy-mm-dd text and only Kurzbez is returned, without Farbe.
                strSQL = "SELECT     [tbl Nachk Personal].Name, CONVERT(nvarchar(20), [tbl Nachkalkulation].Datum, 23)  AS Dat,  tblFehlzeiten.Kurzbez
FROM         [tbl Leistungsbereiche] INNER JOIN
                      tblFehlzeiten ON [tbl Leistungsbereiche].ClientID = tblFehlzeiten.ClientID AND [tbl Leistungsbereiche].Besonderheiten = tblFehlzeiten.FehlzeitenID INNER JOIN
                      [tbl Nachkalkulation] INNER JOIN
                      [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr] ON [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year AND 
                      [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID AND [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr
WHERE     ([tbl Leistungsbereiche].Besonderheiten <> 0) AND ([tbl Nachkalkulation].ClientID = " & intClient & ") AND ([tbl Nachkalkulation].Datum BETWEEN CONVERT(DATETIME, 
                      '" & strStartDate & "', 102) AND CONVERT(DATETIME, '" & strEndDate & "', 102)) order by Name"
            Case 3
                strSQL = "SELECT        FehlzeitenID, Fehlzeiten, Farbe, Kurzbez, ClientID
FROM            tblFehlzeiten
WHERE        (ClientID = " & intClient & ") order by Name"
        End Select
        Dim grid_Data As New ArrayList()
        Using cn As SqlClient.SqlConnection = DiverseAbfragen.MakeNewConnection
            cn.Open()
            Using reader As SqlClient.SqlDataReader = DiverseAbfragen.GetSQLDataReader(strSQL, cn, 0)
                ' Columns are created before reading, so an empty result still yields one empty
                ' list per column.
                For i As Integer = 0 To reader.FieldCount - 1
                    Dim data As New ArrayList()
                    grid_Data.Add(data)
                Next
                While reader.Read()
                    For i As Integer = 0 To reader.FieldCount - 1
                        ' grid_Data(i) is typed Object, so Add is resolved late bound at run time.
                        grid_Data(i).add(reader(i))
                    Next
                End While
            End Using
        End Using
        Return grid_Data
    End Function
End Module
