' Checks what the current customer is licensed for, using the shared login state: customer,
' server, database, credentials and client ID. GetActGISVersion reads the license level from the
' SQL Server object table and writes it into the shared version fields. Check_Kataster accepts a
' cadastre only if the local SQLite database links it to the customer and client and the SQL
' Server database also finds its object. Both functions open and dispose their own connections on
' each call.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports cyneren
Imports cyneren.base.Kataster
Imports cyneren.base.SQLite
Module Mod_Authorization
    Public Function GetActGISVersion() As Boolean
        ' One fixed customer name short-circuits to level 3 without touching the database.
        If strActKunde = "DorsatecTestkunde" Then
            strActGISVersion = "GalriTix|Pro"
            lngActGISVersion = 3
            Return True
        End If

        Try
            Using tmpSQLConnection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Try
                    '# Klärungs. 11.02.2021 2085 Es muss für das Login die GIS-Lizenz geprüft werden, nicht die Produktversion
                    Dim strSQLCheckVer As String =
                        "SELECT ObjectID
                    FROM tblKundenObjectServer
                    WHERE (ObjectID = 2147359792 OR ObjectID = 2147359793 OR ObjectID = 2147359794)"

                    Using tmpSQLCommand As SqlCommand = New SqlCommand(strSQLCheckVer, tmpSQLConnection)
                        Using tmpSQLReader As SqlDataReader = tmpSQLCommand.ExecuteReader

                            If tmpSQLReader.HasRows = True Then
                                ' Any returned row counts as licensed; when several of the three
                                ' IDs are present, the last row read decides the version fields.
                                GetActGISVersion = True

                                While tmpSQLReader.Read
                                    Select Case tmpSQLReader.GetValue(0)
                                        Case 2147359792
                                            strActGISVersion = "GalriTix|Lite"
                                            lngActGISVersion = 1
                                        Case 2147359793
                                            strActGISVersion = "GalriTix|Basic"
                                            lngActGISVersion = 2
                                        Case 2147359794
                                            strActGISVersion = "GalriTix|Pro"
                                            lngActGISVersion = 3
                                    End Select
                                End While
                            Else
                                Return False
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                End Try
            End Using
        Catch ex As Exception
        End Try

        ' Exceptions from connecting or querying are swallowed, so the result is whatever had been
        ' assigned by then: False if no row was reached, with the version fields left unchanged.
        Return GetActGISVersion
    End Function

    Public Function Check_Kataster(strKatastername As String) As Boolean
        'check if kataster is linked to user
        Using tmpSQLiteConnection As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)

            Dim tmpSelect As String
            tmpSelect = "SELECT tblDBObject.ObjectCodeDescription
            FROM (tblDBCustomer INNER JOIN tblDBObjectCustomer ON tblDBCustomer.CustomerID = tblDBObjectCustomer.CustomerID) INNER JOIN tblDBObject ON tblDBObjectCustomer.DBObjectID = tblDBObject.DBObjectID
            WHERE (((tblDBCustomer.Customer)=@Kunde) AND ((tblDBObjectCustomer.ClientID)=@ClientID) AND ((tblDBObject.ObjectCodeDescription) Like @Katastername))"

            Using tmpSQLiteCommand As SQLiteCommand = New SQLiteCommand(tmpSelect, tmpSQLiteConnection)
                ' If() replaces a Nothing customer name with an empty string for the parameter.
                tmpSQLiteCommand.Parameters.AddWithValue("@Kunde", If(strActKunde, ""))
                tmpSQLiteCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                ' The name must be the whole first argument of the stored call, e.g. "Kataster-Baum"
                ' matches "OpenPage(Kataster-Baum, ...)" but not "OpenPage(Kataster-Baumschule, ...)".
                ' A % or _ in the name itself acts as a wildcard.
                tmpSQLiteCommand.Parameters.AddWithValue("@Katastername", "%(" & strKatastername & ",%")
                Using tmpSQLiteReader As SQLiteDataReader = tmpSQLiteCommand.ExecuteReader
                    ' Only the existence of a matching row matters; the descriptions themselves
                    ' are never read.
                    If tmpSQLiteReader.HasRows = True Then
                        Check_Kataster = True
                    Else
                        Check_Kataster = False
                    End If
                End Using
            End Using
        End Using

        'check if kataster is in table tblObjects
        Using tmpSQLServerConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The object lookup gets the name without its "Kataster-" prefix, e.g. "Kataster-Baum"
            ' becomes "Baum". This second check runs even when the first one failed. It can only
            ' turn True into False, so both checks must pass for a True result.
            If GetObjectKatasterID(strKatastername.Replace("Kataster-", ""), lngActClientID, tmpSQLServerConnection) = Nothing Then
                Check_Kataster = False
            End If
        End Using

        Return Check_Kataster

    End Function
End Module
