' Builds the left-hand person grid of the planner by choosing a SQL query for the requested grid
' mode, running it, and returning its columns as one ArrayList per column. Column display
' descriptors go into the caller's arrayDataINfoREF list. Before any query runs,
' UpdateFixedOptionals copies current-year person data into the client's tblOptionals table.
' IncludeVerwaltung decides whether the Verwaltung group stays in the optionals query. The sort
' helpers bracket the user's sort column and limit the direction to Asc or Desc.
Imports System.Data.SqlClient
Module getGridLeft

    ''' <summary>
    ''' Returns column-major data: element i of the result is the list of all row values of query
    ''' column i, in reader order. arrayDataINfoREF is cleared and then gets one pipe-separated
    ''' descriptor per column, so both lists have the same length. Any load error shows a message
    ''' and ends the process with exit code 1.
    ''' </summary>
    Function getGrid_Left(ByRef arrayDataINfoREF As ArrayList, intBusYear As Integer, intGridMode As Integer, intClient As Integer) As ArrayList

        arrayDataINfoREF.Clear()

        'intGRIDMODE: DefineModusForGrid:: 0 Personenliste
        'intGRIDMODE: DefineModusForGrid:: 1 Personentabelle
        'intGRIDMODE: DefineModusForGrid:: 2 Arbeitszeitenliste   Moordatenliste
        'intGRIDMODE: DefineModusForGrid:: 3 Summentabellen
        'intGRIDMODE: DefineModusForGrid:: 4 Anwesenheitsliste oder extendedPersonengrid Grid
        'intGRIDMODE: DefineModusForGrid:: 5 extendedAnwesenheitGrid Grid Feiertage Kinderzuschlag
        'intGRIDMODE: DefineModusForGrid:: 6 extendedAnwesenheitGrid Detail
        'intGRIDMODE: DefineModusForGrid:: 7 Personentabelle ERwerb Erzieher
        'intGRIDMODE: DefineModusForGrid:: 8 Antragliste

        Dim strSQL, strLastDay As String
        Dim strGridSQL As String = ""
        Dim cmd As SqlCommand
        Dim dtr As SqlDataReader
        strLastDay = Format(Date.Today, "yyyyMMdd")
        Dim cnSQL As SqlConnection = New SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connect Timeout=7")
        ' Runs first so that the tblOptionals_ rows read by modes 0 and 8 carry the current-year
        ' names, Kolonne and group values.
        UpdateFixedOptionals()

        'MODUSDEPENDING GRIDDS

        Select Case intGridMode
            Case 0
                If strKunde = "Stadt Garrovio" Then
                    Functions.FillWithYear()
                End If
                ' IncludeVerwaltung reads its setting for intPARClient, not for the intClient
                ' argument used in the table name.
                If IncludeVerwaltung() Then
                    strGridSQL = "Select * From tblOptionals_" & intClient
                Else
                    strGridSQL = "Select * From tblOptionals_" & intClient & " where Gruppe " & Chr(60) & Chr(62) & "'Verwaltung'"
                End If
                'JOIN WITH BinKolonne
                If boolKolonneOnly And strPARPersNr <> "-9999-" Then
                    Dim strKolonne As String
                    strKolonne = Functions.GetSingleStringFromSQL("SELECT KolID FROM dbo.tblPersonaldetails WHERE [Pers Nr] = '" & Replace(strPARPersNr, "'", "''") & "' AND Year=YEAR(CURRENT_TIMESTAMP)")
                    ' An empty result means the person or their Kolonne was not found. The planner
                    ' cannot continue, so the process exits.
                    If strKolonne = "" Then
                        MessageBox.Show("Fehler beim Laden der Personen und Optionalen Felder. Planer wird geschlossen. (Falsche Pers Nr oder keine Kolonne)")
                        cnSQL.Close()
                        Environment.Exit(1)
                    End If
                    ' Stores the resolved Kolonne in globKolID; mode 8 resolves the same value
                    ' without storing it.
                    globKolID = strKolonne
                    ' The case-sensitive Contains matches the lowercase "where" written above, so
                    ' the Kolonne filter joins an existing Gruppe filter with "and" instead of
                    ' starting a second WHERE.
                    If strGridSQL.Contains("where") Then strGridSQL &= " and " Else strGridSQL &= " where "
                    strGridSQL &= "[Pers Nr] in (SELECT [tbl Personaldaten].[Pers Nr]"
                    strGridSQL &= " FROM dbo.[tbl Personaldaten]"
                    strGridSQL &= " INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.ClientID=[tbl Personaldaten].ClientID And tblPersonaldetails.[Pers Nr]=[tbl Personaldaten].[Pers Nr] And tblPersonaldetails.Year=[tbl Personaldaten].Year"
                    ' KolID is appended without quotes, so it is compared as a number.
                    strGridSQL &= " WHERE tblPersonaldetails.Year=YEAR(CURRENT_TIMESTAMP)And KolID=" & strKolonne & ")"
                End If
                ' Falls back to sorting by name when the column is empty or either setting is
                ' numeric. For example, column "Kolonne" with direction "desc" gives " Order by
                ' [Kolonne] Desc, Name Asc". Name is the tie-breaker except when Name itself is
                ' the sort column.
                If strSortColumn = "" Or IsNumeric(strSortColumn) Or IsNumeric(strSortDirection) Then
                    strGridSQL &= " Order by Name Asc"
                Else
                    If strSortColumn = "Name" Then
                        strGridSQL &= " Order by " & QuoteSortColumn(strSortColumn) & " " & NormalizeSortDirection(strSortDirection)
                    Else
                        strGridSQL &= " Order by " & QuoteSortColumn(strSortColumn) & " " & NormalizeSortDirection(strSortDirection) & ", Name Asc"
                    End If
                End If
            Case 1
                ' Each alias is itself a grid descriptor in the same pipe format that the loop
                ' below writes for other modes. Rows come from intBusYear rather than the current
                ' year, and persons in the 'Außer Dienst' group are dropped by HAVING.
                strGridSQL = "SELECT [tbl Personaldaten].[Pers Nr] AS [V|0|Left|PersNr|String|Nday]," &
                      " [tbl Personaldaten].[Name] + '  ' + [Vorname] AS [V|100|Left|Mitarbeiter|String|Nday]," &
                      " tblBetriebszweige.NameVorname AS [O|100|Left|Betriebszweig|String|Nday]," &
                      " tblPersonalKolonne.Kolonne AS [O|100|Left|Kolonne|String|Nday]," &
                      " tblPersonaldetails.Kostenstelle AS [O|100|Left|Kostenstelle|String|Nday]," &
                      " tblPersonaldetails.Tätigkeit AS [O|100|Left|Tätigkeit|String|Nday]," &
                      " tblPersonaldetails.Kennzeichen AS [O|100|Left|Fahrzeug|String|Nday]," &
                      " tblVerwFachbereiche.VerwFachberBeschreib AS [O|100|Left|WD-Gebiet|String|Nday]
        FROM ([tbl Personaldaten] INNER JOIN (tblPersonalKolonne RIGHT JOIN (tblBetriebszweige RIGHT JOIN tblPersonaldetails ON tblBetriebszweige.BetriebsID = tblPersonaldetails.BetriebsID) ON tblPersonalKolonne.KolID = tblPersonaldetails.KolID) ON ([tbl Personaldaten].ClientID = tblPersonaldetails.ClientID) AND (tblPersonaldetails.Year = [tbl Personaldaten].Year) AND ([tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr])) LEFT JOIN tblVerwFachbereiche ON tblPersonaldetails.VerwFachberID = tblVerwFachbereiche.VerwFachberID
        WHERE ((([tbl Personaldaten].Löschen)=0) AND ((tblPersonaldetails.Year)=" & intBusYear & ") AND ((tblPersonaldetails.ClientID)=" & intClient & "))
        GROUP BY [tbl Personaldaten].[Pers Nr], [tbl Personaldaten].[Name] + '  ' + [Vorname], tblBetriebszweige.NameVorname, tblPersonalKolonne.Kolonne, tblPersonaldetails.Kostenstelle, tblPersonaldetails.Tätigkeit, tblPersonaldetails.Kennzeichen, tblVerwFachbereiche.VerwFachberBeschreib, tblPersonaldetails.Personengruppe
        HAVING (((tblPersonaldetails.Personengruppe)<>'Außer Dienst'))
        ORDER BY tblPersonaldetails.Personengruppe;"
            'not necessary for the Planer
            Case 2
            Case 3
            Case 4
            Case 5
            Case 6
            Case 7
            Case 8  ' Antragliste
                If IncludeVerwaltung() Then
                    strGridSQL = "Select * From tblOptionals_" & intClient
                Else
                    strGridSQL = "Select * From tblOptionals_" & intClient & " where Gruppe " & Chr(60) & Chr(62) & "'Verwaltung'"
                End If
                'JOIN WITH BinKolonne
                If boolAntragKolonne And strPARPersNr <> "-9999-" Then
                    Dim strKolonne As String
                    strKolonne = Functions.GetSingleStringFromSQL("SELECT KolID FROM dbo.tblPersonaldetails WHERE [Pers Nr] = '" & Replace(strPARPersNr, "'", "''") & "' AND Year=YEAR(CURRENT_TIMESTAMP)")
                    If strKolonne = "" Then
                        MessageBox.Show("Fehler beim Laden der Personen und Optionalen Felder. Planer wird geschlossen. (Falsche Pers Nr oder keine Kolonne)")
                        cnSQL.Close()
                        Environment.Exit(1)
                    End If
                    If strGridSQL.Contains("where") Then strGridSQL &= " and " Else strGridSQL &= " where "
                    strGridSQL &= "[Pers Nr] in (SELECT [tbl Personaldaten].[Pers Nr]"
                    strGridSQL &= " FROM dbo.[tbl Personaldaten]"
                    strGridSQL &= " INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.ClientID=[tbl Personaldaten].ClientID And tblPersonaldetails.[Pers Nr]=[tbl Personaldaten].[Pers Nr] And tblPersonaldetails.Year=[tbl Personaldaten].Year"
                    strGridSQL &= " WHERE tblPersonaldetails.Year=YEAR(CURRENT_TIMESTAMP)And KolID=" & strKolonne & ")"
                End If
                strGridSQL &= " Order by Name Asc"
        End Select

        'END MODUSDEPENDING GRIDDS

        Dim arrayNames As New ArrayList
        Dim arrayValues As New ArrayList
        Try
            cmd = New SqlCommand(strGridSQL, cnSQL)
            cnSQL.Open()
            dtr = cmd.ExecuteReader()
            ' Builds one value list and one descriptor per result column. Columns whose names
            ' contain "Jahr", "Date" or "UrlMax" are typed Int32; all others are typed String.
            For t = 0 To dtr.FieldCount - 1
                Dim arrayValue As New ArrayList
                arrayValues.Add(arrayValue)
                If dtr.GetName(t).Contains("Jahr") Or dtr.GetName(t).Contains("Date") Or dtr.GetName(t).Contains("UrlMax") Then
                    arrayDataINfoREF.Add("O|90|Center|" & dtr.GetName(t) & "|Int32|Nday")
                Else
                    arrayDataINfoREF.Add("O|90|Center|" & dtr.GetName(t) & "|String|Nday")
                End If
            Next
            ' Assumes the first two result columns are the person number and the name. Their
            ' descriptors are replaced with fixed widths 50 and 203 and with the D and V flags. A
            ' result with fewer than two columns fails here and goes to the Catch.
            arrayDataINfoREF(0) = "D|50|Left|Pers Nr|String|Nday"
            arrayDataINfoREF(1) = "V|203|Left|Name|String|Nday"
            If dtr.HasRows Then
                While dtr.Read() = True
                    For i = 0 To dtr.FieldCount - 1
                        ' Database NULLs become 0 in every column, including columns typed String.
                        If IsDBNull(dtr.Item(i)) Then
                            arrayValues(i).add(0)
                        Else
                            arrayValues(i).add(dtr.Item(i))
                        End If
                    Next
                End While
            End If
            dtr.Close()
            cnSQL.Close()

        Catch ex As Exception
            MessageBox.Show("Fehler beim Laden der Personen und Optionalen Felder. Planer wird geschlossen." & ex.Message)
            cnSQL.Close()
            Environment.Exit(1)
        End Try


        ' In the request list only the current person's row keeps values beyond the first three
        ' columns. Column 0 is searched for strPARPersNr; if it is not found, rowcounter stays 0
        ' and row 0 keeps its values. Example: with three rows and the person at index 1, columns
        ' 3 onward are set to "" in rows 0 and 2.
        If intGridMode = 8 Then
            Dim rowcounter As Integer
            For i = 0 To arrayValues(0).count - 1
                If arrayValues(0)(i) = strPARPersNr Then rowcounter = i : Exit For
            Next
            For s = 3 To arrayValues.Count - 1
                For z = 0 To arrayValues(0).count - 1
                    If z = rowcounter Then Continue For
                    arrayValues(s)(z) = ""
                Next
            Next
        End If
        Return arrayValues

    End Function
    ''' <summary>
    ''' Turns a column name into a bracketed SQL identifier. An existing outer pair of brackets is
    ''' removed and its doubled "]]" is undone first, so a name is never wrapped twice. Examples:
    ''' "[Tätigkeit]" becomes "[Tätigkeit]", "a]b" becomes "[a]]b]", and Nothing becomes "[]".
    ''' </summary>
    Private Function QuoteSortColumn(strColumn As String) As String
        Dim strName As String = If(strColumn, "").Trim()
        If strName.Length >= 2 AndAlso strName.StartsWith("[") AndAlso strName.EndsWith("]") Then
            strName = strName.Substring(1, strName.Length - 2).Replace("]]", "]")
        End If
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function
    ''' <summary>
    ''' An empty direction returns "", which leaves ascending as the SQL default. "asc" and "desc"
    ''' in any letter case come back as "Asc" or "Desc", and any other text becomes "Asc".
    ''' </summary>
    Private Function NormalizeSortDirection(strDirection As String) As String
        Dim strDir As String = If(strDirection, "").Trim()
        If strDir = "" Then Return ""
        If String.Equals(strDir, "Asc", StringComparison.OrdinalIgnoreCase) Then Return "Asc"
        If String.Equals(strDir, "Desc", StringComparison.OrdinalIgnoreCase) Then Return "Desc"
        Return "Asc"
    End Function
    ''' <summary>
    ''' Is True only when the first FieldValue row for group 'Planer|includeVerwaltung' and client
    ''' intPARClient converts to the integer 1. No row, a value that does not convert, or any
    ''' database error leaves intAnsatz at -1, which gives False.
    ''' </summary>
    Private Function IncludeVerwaltung() As Boolean
        Dim cnSQL As SqlConnection = DiverseAbfragen.MakeNewConnection()
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim dtr As SqlDataReader
        Dim intAnsatz As Integer = -1

        strSQL = "SELECT FieldValue
FROM dbo.tblFieldValue
WHERE [Group] = 'Planer|includeVerwaltung'
      AND ClientID = " & intPARClient & ";"

        cmd = New SqlCommand(strSQL, cnSQL)
        Try
            cnSQL.Open()
            dtr = cmd.ExecuteReader()
            If dtr.HasRows Then
                dtr.Read()
                intAnsatz = dtr.GetValue(0)
            End If
        Catch ex As Exception
            intAnsatz = -1
        Finally
            ' The return value is set in Finally, so it is decided even when the Catch has run.
            ' The connection is disposed on both paths.
            If intAnsatz = 1 Then
                IncludeVerwaltung = True
            Else
                IncludeVerwaltung = False
            End If
            cnSQL.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Copies name, Kolonne, Betriebszweig, Tätigkeit, Kostenstelle, Gruppe, Kommentar and
    ''' WD_Gebiet from the current calendar year's personal data into tblOptionals_ of intPARClient.
    ''' Rows are matched by Pers Nr. Rows without a match, such as persons marked 'Außer Dienst' or
    ''' Löschen, keep their old values.
    ''' </summary>
    Private Sub UpdateFixedOptionals()

        Dim cnMySQL As SqlConnection = DiverseAbfragen.MakeNewConnection()
        Dim strSQL As String
        Dim cm As SqlCommand
        Dim da As New SqlDataAdapter
        strSQL = "UPDATE t1
SET t1.Name = t2.Name,
    t1.Kolonne = t2.Kolonne,
    t1.Betriebszweig = t2.Betriebszweig,
    t1.Tätigkeit = t2.Tätigkeit,
    t1.Kostenstelle = t2.Kostenstelle,
    t1.Gruppe = t2.Gruppe,
    t1.Kommentar = t2.Kommentar,
    t1.WD_Gebiet = t2.WD_Gebiet
FROM dbo.tblOptionals_" & intPARClient & " t1
    INNER JOIN
    (
        SELECT Pers.[Pers Nr],
               Pers.Name + ' ' + Pers.Vorname AS Name,
               PersKol.Kolonne,
               BetrZweig.NameVorname AS Betriebszweig,
               PersDet.Tätigkeit,
               PersDet.Kostenstelle,
               PersDet.Personengruppe AS Gruppe,
               PersDet.Kommentar,
               VerwFachb.VerwFachberBeschreib AS WD_Gebiet
        FROM dbo.[tbl Personaldaten] AS Pers
            INNER JOIN dbo.tblPersonaldetails AS PersDet
                ON PersDet.[Pers Nr] = Pers.[Pers Nr]
                   AND PersDet.ClientID = Pers.ClientID
                   AND PersDet.Year = Pers.Year
            LEFT JOIN dbo.tblBetriebszweige AS BetrZweig
                ON PersDet.BetriebsID = BetrZweig.BetriebsID
                   AND BetrZweig.ClientID = Pers.ClientID
            LEFT JOIN dbo.tblPersonalKolonne AS PersKol
                ON PersDet.KolID = PersKol.KolID
                   AND PersKol.ClientID = Pers.ClientID
            LEFT JOIN dbo.tblVerwFachbereiche AS VerwFachb
                ON VerwFachb.VerwFachberID = PersDet.VerwFachberID
                   AND VerwFachb.ClientID = Pers.ClientID
        WHERE (
                  ((PersDet.Personengruppe) <> 'Außer Dienst')
                  AND ((Pers.Löschen) = 'False')
                  AND ((Pers.ClientID) = " & intPARClient & ")
                  AND ((Pers.Year) = " & Date.Now.Year & ")
                  AND ((PersDet.Year) = " & Date.Now.Year & ")
                  AND ((PersDet.ClientID) = " & intPARClient & ")
              )
    ) AS t2
        ON t2.[Pers Nr] = t1.[Pers Nr];"

        cm = New SqlCommand(strSQL, cnMySQL)
        ' The adapter only holds the command. The UPDATE runs directly through ExecuteNonQuery
        ' below.
        da.UpdateCommand = cm

        Try
            cnMySQL.Open()
            ' Any failure is ignored, and the grid then loads whatever tblOptionals_ already
            ' holds.
            da.UpdateCommand.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            cnMySQL.Dispose()
        End Try

    End Sub

End Module
