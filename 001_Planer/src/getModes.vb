''' <summary>
''' Loads the code table for one grid mode and returns it column by column: one ArrayList per result
''' field, each holding that field's value for every row. Get_Modes picks the query by mode, fills
''' those column lists and then calls FillListAntragIDs, which appends the absence types flagged
''' isAntragTyp to the shared ListAntragIDs and ListAntragShort lists. For mode 1 an extra column is
''' spliced in before the result is returned.
''' </summary>
Module getModes

    Public Function Get_Modes(ByVal intGridMode As Integer, ByVal intClient As Integer) As ArrayList
        Dim strSQL As String = ""

        ' Mode 0 reads absence types with a nonzero colour, mode 1 shift descriptions, mode 8 only
        ' absence types flagged isAntragTyp; every other mode leaves strSQL empty.
        Select Case intGridMode
            Case 0
                strSQL = "SELECT        FehlzeitenID, Fehlzeiten, Farbe, Kurzbez, bookEveryDay, ClientID
FROM            tblFehlzeiten
WHERE        (ClientID = " & intClient & ") AND Farbe != 0"

            Case 1
                strSQL = "Select  tblSchichtBeschreib.SchichtID, tblSchichtBeschreib.Schichtbeschreibung, tblSchichtBeschreib.Farbe, tblSchichtBeschreib.Kurzbez, tblSchichtBeschreib.ClientID
From tblSchichtBeschreib
Where (((tblSchichtBeschreib.ClientID) = " & intClient & "))"
            Case 2

            Case 3

            Case 4

            Case 5

            Case 6

            Case 7

            Case 8
                strSQL = "SELECT        FehlzeitenID, Fehlzeiten, Farbe, Kurzbez, bookEveryDay, ClientID
FROM            tblFehlzeiten
WHERE        (ClientID = " & intClient & ") AND Farbe != 0 AND isAntragTyp = 1"
        End Select
        Dim lstModes As ArrayList = New ArrayList
        Using ObjCon3 As SqlClient.SqlConnection = MakeNewConnection()
            ObjCon3.Open()
            Using drModes = GetSQLDataReader(strSQL, ObjCon3, 0)

                ' One list per column is created first so that each read appends a value at the
                ' same index, e.g. lstModes(3) gathers every Kurzbez.
                For i = 0 To drModes.FieldCount - 1
                    Dim lstDays As ArrayList
                    lstDays = New ArrayList
                    lstModes.Add(lstDays)
                Next

                Do While drModes.Read
                    For i = 0 To drModes.FieldCount - 1
                        lstModes(i).add(drModes.Item(i))
                    Next
                Loop
            End Using
        End Using
        ' Runs for every mode and appends without clearing the shared lists.
        FillListAntragIDs(intClient)

        If intGridMode = 1 Then
            'Hier muss zusätzlich die ad-hoc schicht bereitgestellt werden
            Dim lstSchichtdaten As New ArrayList
            For i As Integer = 0 To CType(lstModes(0), ArrayList).Count - 1
                lstSchichtdaten.Add(1)

            Next
            ' The list of 1s is inserted before the last column, so in mode 1 it sits at index 4,
            ' ahead of ClientID; with three shifts it is {1, 1, 1}.
            lstModes.Insert(lstModes.Count - 1, lstSchichtdaten)

        End If

        Return lstModes
    End Function
    Private Sub FillListAntragIDs(ByVal intClient As Integer)
        Dim strsql As String = "SELECT        FehlzeitenID, Kurzbez
        FROM            tblFehlzeiten
        WHERE        (ClientID = " & intClient & ") AND Farbe != 0 AND isAntragTyp = 1"
        Using ObjCon3 As SqlClient.SqlConnection = MakeNewConnection()
            ObjCon3.Open()
            Using drModes = GetSQLDataReader(strsql, ObjCon3, 0)
                Do While drModes.Read
                    'Listen bearbeiten
                    ListAntragIDs.Add(CInt(drModes(0)))
                    ListAntragShort.Add(CStr(drModes(1)))
                Loop
            End Using
        End Using

    End Sub
End Module
