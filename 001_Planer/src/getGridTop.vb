' Loads the header columns of the planning grid from the calendar table for a date range and
' returns them column by column. The result is an ArrayList holding one ArrayList per selected
' field, with one value per result row. The grid mode picks the query: either one row per day, or
' one row per day and per active shift level of a client. Month and week columns are thinned out,
' so a repeated value shows only at the start of a run.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading


Module getGridTop
    ''' <summary>
    ''' dateStart and dateEnd bound the range inclusively. intClient filters shift data in mode 1
    ''' only. Connection settings and strKunde are variables declared outside this module.
    ''' </summary>
    Public Function getGrid_Top(ByRef intSchichtCount As Integer, ByVal dateStart As Date, ByVal dateEnd As Date, ByVal intGridMode As Integer, ByVal intClient As Integer) As ArrayList
        intSchichtCount = 0
        Dim strSql As String
        strSql = ""

        ' Dates reach the server as yyyy-MM-dd strings through parameters and are converted to
        ' DATETIME inside the query.
        Dim strStart As String = Format(dateStart, "yyyy-MM-dd")
        Dim strEnd As String = Format(dateEnd, "yyyy-MM-dd")
        ' For one customer name, the call waits two and a half seconds before querying.
        If strKunde = "Wasserverband Solnotor" Then
            Thread.Sleep(2500)
        End If

        Select Case intGridMode
            Case 0  'GridMode Date-DayName
                ' Eight columns, one row per day. The literal Platzhalter fills the shift column,
                ' and the trailing Date column is dropped again after reading.
                strSql = "SELECT     CONVERT(nvarchar(20), Date, 23) AS Datum, SUBSTRING(MonthName, 1, 3) AS MonthName, KW, " & _
                         "Format(Date, 'dd.MM ') AS Tag, 'Platzhalter' AS Schicht, DayName, Feiertag, Date" & vbLf & _
                         " FROM         tblKalenderdetails WHERE       tblKalenderdetails.Date  Between CONVERT(DATETIME, @Start, 102) AND CONVERT(DATETIME, @End, 102) " & vbLf & _
                         " ORDER BY Date"

            Case 1  'GridMode Date - SchichtLevel-Datum
                ' One row per day and per active shift level that has a short name. The inner
                ' UNION collects levels 1 to 4 whose SchichtAktiv flag is set for the client. The
                ' join takes each short name from tblFieldValue by matching the last character of
                ' its Group name to the level. The first column joins date and level, as
                ' yyyy-MM-dd|2. Two active levels over seven days give fourteen rows, ordered by
                ' date, then level.
                strSql = "SELECT CONVERT(nvarchar(20), tblKalenderdetails.Date, 23) + '|' + CONVERT(nvarchar(2),  Levels.Level, 23) as Dat, " & _
                    "SUBSTRING(tblKalenderdetails.MonthName, 1, 3), tblKalenderdetails.KW, Day(tblKalenderdetails.Date) As Tag, Levels.Kurz, " & vbTab & "tblKalenderdetails.DayName, " & _
                    " tblKalenderdetails.Feiertag" & vbLf & _
                    "                " & vbTab & "FROM tblKalenderdetails, (SELECT KomplettSchicht.Level, Kurzbez.Kurz" & vbLf & _
                    "                " & vbTab & "FROM (SELECT IIf([SchichtAktiv1]=1,1,'') AS [Level]" & vbLf & _
                    "                " & vbTab & "FROM tblSchichtBeschreib" & vbLf & _
                    "                " & vbTab & "WHERE (((tblSchichtBeschreib.ClientID)=@Client) AND ((tblSchichtBeschreib.SchichtAktiv1)=1))" & vbLf & _
                    "                " & vbTab & "GROUP BY IIf([SchichtAktiv1]=1,1,'')" & vbLf & _
                    "                " & vbTab & "UNION" & vbLf & _
                    "                " & vbTab & "SELECT IIf([SchichtAktiv2]=1,2,'') AS [Level]" & vbLf & _
                    "                " & vbTab & "FROM tblSchichtBeschreib" & vbLf & _
                    "                " & vbTab & "WHERE (((tblSchichtBeschreib.ClientID)=@Client) AND ((tblSchichtBeschreib.SchichtAktiv2)=1))" & vbLf & _
                    "                " & vbTab & "GROUP BY IIf([SchichtAktiv2]=1,2,'')" & vbLf & _
                    "                " & vbTab & "UNION" & vbLf & _
                    "                " & vbTab & "SELECT IIf([SchichtAktiv3]=1,3,'') AS [Level]" & vbLf & _
                    "                " & vbTab & "FROM tblSchichtBeschreib" & vbLf & _
                    "                " & vbTab & "WHERE (((tblSchichtBeschreib.ClientID)=@Client) AND ((tblSchichtBeschreib.SchichtAktiv3)=1))" & vbLf & _
                    "                " & vbTab & "GROUP BY IIf([SchichtAktiv3]=1,3,'')" & vbLf & _
                    "                " & vbTab & "UNION SELECT IIf([SchichtAktiv4]=1,4,'') AS [Level]" & vbLf & _
                    "                " & vbTab & "FROM tblSchichtBeschreib" & vbLf & _
                    "                " & vbTab & "WHERE (((tblSchichtBeschreib.ClientID)=@Client) AND ((tblSchichtBeschreib.SchichtAktiv4)=1))" & vbLf & _
                    "                " & vbTab & "GROUP BY IIf([SchichtAktiv4]=1,4,'')) AS KomplettSchicht INNER JOIN (SELECT Right([tblFieldValue].[Group],1) AS [Level], tblFieldValue.FieldValue AS Kurz" & vbLf & _
                    "                " & vbTab & "FROM tblFieldValue" & vbLf & _
                    "                " & vbTab & "WHERE (((tblFieldValue.FieldValue)<>'') AND ((tblFieldValue.[Group]) Like 'Schichtplaner_Schichtabkürzung%') AND ((tblFieldValue.ClientID)=@Client))) AS Kurzbez ON KomplettSchicht.Level = Kurzbez.Level) AS Levels" & vbLf & _
                    "                " & vbTab & "WHERE     (Date BETWEEN CONVERT(DATETIME, @Start, 102) AND CONVERT(DATETIME, @End, 102))" & vbLf & _
                    "                " & vbTab & "ORDER BY tblKalenderdetails.Date, Levels.Level"

            Case 2
            Case 3
            Case 4
            Case 5
            Case 6
            Case 7
            ' The query text is identical to mode 0.
            Case 8  'GridMode Date-DayName, changed timespan
                strSql = "SELECT     CONVERT(nvarchar(20), Date, 23) AS Datum, SUBSTRING(MonthName, 1, 3) AS MonthName, KW, " & _
                         "Format(Date, 'dd.MM ') AS Tag, 'Platzhalter' AS Schicht, DayName, Feiertag, Date" & vbLf & _
                         " FROM         tblKalenderdetails WHERE       tblKalenderdetails.Date  Between CONVERT(DATETIME, @Start, 102) AND CONVERT(DATETIME, @End, 102) " & vbLf & _
                         " ORDER BY Date"

        End Select

        ' Outer list: one inner list per column of the result set, in query order.
        Dim Entries As New ArrayList

        ' Opened before the Try, so a failed open leaves the function before Close is reached. The
        ' two-second timeout applies to opening the connection.
        Dim conn As New SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connection Timeout=2")
        conn.Open()
        Try
        Dim cmd As New SqlCommand(strSql, conn)
        cmd.Parameters.AddWithValue("@Start", strStart)
        cmd.Parameters.AddWithValue("@End", strEnd)
        cmd.Parameters.AddWithValue("@Client", intClient)

        Dim rd As SqlDataReader = cmd.ExecuteReader()
        ' Only sets the initial capacity of each column list. ArrayList grows past it, so it does
        ' not limit the number of rows.
        Dim intArrayCount As Integer = 20000 'so viele Sätze holt er maximal
        Dim intFieldCount As Integer = 0

        ' strTempKW holds the value last shown in a run. blnStartKW tells whether a run has begun
        ' in the current column.
        Dim strTempKW As String = ""
        Dim blnStartKW As Boolean = False

        ' The reader is forward-only, so each column is collected by reading every row, closing
        ' the reader and executing the query again. The query therefore runs once per column and
        ' once more after the last.
        For column As Integer = 0 To rd.FieldCount - 1
            Dim itemsList As New ArrayList(intArrayCount)
            Dim listAfterChange As New ArrayList
            While rd.Read()
                itemsList.Add(rd.GetValue(column))
            End While
            ' Columns 1 and 2 hold month name and calendar week. Within a run of equal values, the
            ' first is kept and later ones become empty strings, except that every 13th item of a
            ' run is shown again. A run of 15 equal weeks shows items 0 and 13.
            If column = 1 Or column = 2 Then
                Dim intCountRow As Integer = 0
                Dim intCount As Short = 0
                For Each itm As String In itemsList
                    If blnStartKW = False Then
                        strTempKW = itm
                        blnStartKW = True
                        listAfterChange.Add(itm)

                    ElseIf itm.Equals(strTempKW) Then
                        ' intCount counts blanks since the last shown value. After 12 blanks, the
                        ' value is repeated and the count restarts.
                        If intCount = 12 Then
                            intCount = 0
                            listAfterChange.Add(itm)
                        Else
                            intCount = intCount + 1
                            listAfterChange.Add("")
                        End If
                    Else
                        blnStartKW = True
                        intCount = 0
                        listAfterChange.Add(itm)
                        strTempKW = itm
                    End If
                    intCountRow = intCountRow + 1
                Next
                ' The reset makes the next column's first row always shown, whatever strTempKW
                ' still holds.
                blnStartKW = False
                itemsList.Clear()
                itemsList = listAfterChange
            End If

            rd.Close()

            Entries.Add(itemsList)
            ' Re-executed so the next column can read again from the first row.
            rd = cmd.ExecuteReader()
        Next
        Finally
        conn.Close()
        End Try
        ' Modes 0 and 8 select the extra Date column last. Removing it leaves seven columns, the
        ' same count as mode 1.
        If intGridMode = 0 Or intGridMode = 8 Then
            Entries.RemoveAt(Entries.Count - 1)
        End If
        Return Entries


    End Function

End Module
