' Builds the list of holiday days for the planning period held in dateStart and dateEnd. Each
' holiday period that overlaps that period and whose Bundesland matches the one stored for the
' current client is read. It is then expanded into one yyyy-MM-dd string per day, with both end
' days included.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

Module getHolidays

    Function get_Holidays()
        Dim strTemp As String
        ' The yyyyMMdd strings are placed directly into the SQL text and compared against
        ' FerienVon and FerienBis.
        Dim strDateStart As String = Format(dateStart, "yyyyMMdd")
        Dim strDateEnd As String = Format(dateEnd, "yyyyMMdd")

        ' A period is picked when its start or its end falls in the range, or when it spans the whole range.
        Dim strSqlHoliday As String = "select FerienVon,FerienBis from tblHolidayCalendar where ((FerienVon>= '" & strDateStart & "' AND FerienVon<='" & strDateEnd & "') OR (FerienBis<='" & strDateEnd & "' AND FerienBis>='" & strDateStart & "') OR (FerienVon<'" & strDateStart & "' AND FerienBis>'" & strDateEnd & "')) AND Bundesland LIKE (Select Bundesland from [tblCynerenClientActual]) ORDER BY FerienVon"

        Dim Entries As New ArrayList

        Try
            Dim intCount As Integer = 0
            Dim blnAlreadyBooked As Boolean = False
            Dim dateTemp_H As Date
            Dim dateT_1 As Date
            Dim dateT_2 As Date
            Using conn As SqlConnection = MakeNewConnection()
                conn.Open()
                Dim rdHoliday As SqlDataReader = GetSQLDataReader(strSqlHoliday, conn, 0)
                Using rdHoliday
                    If rdHoliday.HasRows Then
                        While rdHoliday.Read()
                            dateT_1 = CType(rdHoliday.GetValue(0), Date)
                            dateT_2 = CType(rdHoliday.GetValue(1), Date)
                            ' Days are not clipped to the planning period. A holiday from day D to
                            ' D+3 gives a DateDiff of 3 and four entries, and overlapping holidays
                            ' can add the same day twice.
                            Dim intDays As Long = DateDiff(DateInterval.Day, dateT_1, dateT_2)
                            For i As Long = 0 To intDays
                                dateTemp_H = dateT_1.AddDays(i)
                                strTemp = Format(dateTemp_H, "yyyy-MM-dd")
                                Entries.Add(strTemp)
                            Next
                        End While
                    End If
                End Using
            End Using
            Return Entries
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Ferienzeiten.")
            Return Entries
        End Try

    End Function

End Module
