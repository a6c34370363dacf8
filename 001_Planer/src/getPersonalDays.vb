' Reads each person's birthday and employment start for grid mode 0 and returns them as one
' pipe-delimited string per row; modes 1 to 8 return an empty list without querying.
Imports System.Data.SqlClient
Module getPersonalDays
    Function get_PersonalDays(ByVal intBusYear As Integer, ByVal intGridMode As Integer, ByVal intClient As Integer) As ArrayList
        Dim strSQL As String = ""
        Dim intCount As Integer


        Dim arywochentage As ArrayList
        arywochentage = New ArrayList
        Dim strDateHeute As String = Format(Today, "yyyyMMdd")

        Select Case intGridMode
            Case 0
                ' Filters on the module-level intShownYear together with the client.
                strSQL = "select [Pers Nr],Geburtstag,[beschäftigt seit] from tblPersonaldetails where Year = " & intShownYear & " and ClientID = " & intClient
            Case 1
                strSQL = "SKIP"
            Case 2
                strSQL = "SKIP"
            Case 3
                strSQL = "SKIP"
            Case 4
                strSQL = "SKIP"
            Case 5
                strSQL = "SKIP"
            Case 6
                strSQL = "SKIP"
            Case 7
                strSQL = "SKIP"
            Case 8
                strSQL = "SKIP"


        End Select
        ' A mode outside 0 to 8 leaves strSQL empty and still reaches the query.
        If strSQL = "SKIP" Then
            Return arywochentage
        End If
        Try
            Using ObjCon3 As SqlConnection = MakeNewConnection()
                ObjCon3.Open()
                Using drGeburtstage = GetSQLDataReader(strSQL, ObjCon3, 0)
                    Do While drGeburtstage.Read
                        Dim strzeile As String = ""
                        For intCount = 0 To drGeburtstage.FieldCount - 1
                            ' Every field, the last included, is followed by a pipe, e.g.
                            ' "17|<birthday>|<start>|", so splitting gives a trailing empty entry.
                            strzeile = strzeile & drGeburtstage.Item(intCount) & "|"
                        Next

                        arywochentage.Add(strzeile)
                    Loop
                End Using

            End Using
        Catch ex As Exception
            ' On failure the user is told and the rows read so far are still returned.
            MessageBox.Show("Fehler beim lesen von Geburtstag und Jahrestag.")
        End Try
        Return arywochentage

    End Function
End Module
