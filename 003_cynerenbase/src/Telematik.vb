' Stores telematics POIs and reads sensor and damage data in SQL Server through SqlClient
' connections that callers pass in. WritePOI and WritePOIThreadSafe each pick a TelePOIID and then
' insert linked rows into tblTelePOI, tblTelePOIDetail, tblTelePOIOSM (with a random negative
' OSMID from GetNewOSMID), "tbl NK Abschnitte" and tblTelePOINKGueltig. UpdateGeography later
' turns the stored geomString text into geography values and buffer areas. WritePOIThreadSafe
' draws IDs from the descending sequence TelePOIID_down, creating it on first use just as
' PrepareDB_POI does, and removes partly written rows through DeleteBrokenValues when a later
' insert fails. LoadSensorik_NEW fills a DataTable ordered by TeleGPSID and Gerätegruppe, and
' GetSensorik_NEW and GetTeleGPSIDForSensorik both depend on that row order. WritePOI,
' UpdateGeography and GetStramotSchaden open a closed connection and note that they must close it,
' while the other database methods use the connection as it is given.
Imports System.Threading

''' <summary>
''' Has only Shared members and no fields, so all state lives in the database and in the connection
''' each caller passes.
''' </summary>
Public Class Telematik
    ''' <summary>
    ''' Returns the TeleGPSID values of the rows whose GeräteGrID is referenced by the row carrying
    ''' the given TeleGPSID, searching DT backwards from that row. The result is "" when nothing
    ''' matches and "0" when an exception was caught.
    ''' </summary>
    Public Shared Function GetTeleGPSIDForSensorik(TeleGPSID As Long, DT As DataTable) As String
        Dim strReturn As String = ""

        Try
            Dim blnCheck As Boolean

            ' Rows are scanned in table order, so the backwards search below only sees rows at or
            ' above the current one and depends on how DT was sorted.
            For i = 0 To DT.Rows.Count - 1
                ' The IsDBNull guard keeps rows with a NULL TeleGPSID out of the comparison.
                If Not IsDBNull(DT.Rows(i)!TeleGPSID) AndAlso DT.Rows(i)!TeleGPSID = TeleGPSID Then
                    ' TeleRefGeräteGruppen holds GeräteGrID values separated by "|". Several
                    ' values take this branch and a single value takes the Else branch.
                    Dim TeleRefGeräteGruppen As String() = Split(DT.Rows(i)!TeleRefGeräteGruppen, "|")
                    If TeleRefGeräteGruppen.Length > 1 Then
                        blnCheck = False
                        For j = 0 To TeleRefGeräteGruppen.Length - 1
                            ' z runs from 0 to i, so rows i, i-1, ... 0 are checked with the
                            ' current row first. Exit For leaves only this z loop, so each group
                            ' adds at most one ID per matching row. Example: row 3 refers to
                            ' "7|9", row 2 has GeräteGrID 9 and TeleGPSID 48, and row 1 has 7 and
                            ' TeleGPSID 47. Group 7 adds 47 and group 9 then adds 48, giving
                            ' "47,48". A group listed twice is added twice.
                            For z = 0 To i
                                Select Case Nz(DT.Rows(i - z)!GeräteGrID, 0)
                                    Case TeleRefGeräteGruppen(j)
                                        If Len(strReturn) > 0 Then
                                            strReturn &= "," & DT.Rows(i - z)!TeleGPSID
                                        Else
                                            strReturn = DT.Rows(i - z)!TeleGPSID
                                        End If
                                        Exit For
                                End Select
                            Next
                        Next
                    Else
                        ' With a single group the found ID overwrites strReturn instead of being
                        ' appended, and blnCheck lets the check below end the row scan once an ID
                        ' is found.
                        blnCheck = True
                        For z = 0 To i
                            Select Case Nz(DT.Rows(i - z)!GeräteGrID, 0)
                                Case TeleRefGeräteGruppen(0)
                                    strReturn = DT.Rows(i - z)!TeleGPSID
                                    Exit For
                            End Select
                        Next
                    End If
                    ' Only a single-group match that produced an ID stops the outer loop. With
                    ' several groups, IDs keep accumulating over all later rows with the same
                    ' TeleGPSID.
                    If Len(strReturn) > 0 And blnCheck Then
                        Exit For
                    End If
                End If
            Next
        Catch
            ' Any exception, such as a column missing from DT, yields "0" and discards the IDs
            ' collected so far.
            strReturn = "0"
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Konkatiert die Abschnittsbezeichnungen.
    ''' </summary>
    ''' <param name="strKlasse">Abschnittsbezeichnung (Klasse)</param>
    ''' <param name="strZwischen">Ortsbezeichnung (Zwischen)</param>
    ''' <param name="strNKAbschnitt">Knoten Abschnitt (NK-Abschnitt)</param>
    ''' <returns>Konkatierter Abschnittsbezeichnung</returns>
    Public Shared Function ConcatAbschnitt(strKlasse As String, Optional ByVal strZwischen As String = "", Optional ByVal strNKAbschnitt As String = "") As String
        ' The Trim from Microsoft.VisualBasic returns "" for Nothing, so omitted or Nothing parts
        ' become empty text.
        Dim strC_Klasse = Trim(strKlasse)
        Dim strC_Zwischen = Trim(strZwischen)
        Dim strC_NKAbschnitt = Trim(strNKAbschnitt)

        ' Without a class the whole label is empty, even when the other two parts are given.
        If String.IsNullOrEmpty(strC_Klasse) Then
            Return ""

        Else
            ' Parts are joined by one space and then two spaces, even when they are empty.
            ' Example: ("K 12", "Nord", "(-41)") gives "K 12 Nord  (-41)", and ("K 12") alone
            ' gives "K 12" followed by three spaces.
            Dim strErgebnis As String = strC_Klasse & " " & strC_Zwischen & "  " & strC_NKAbschnitt

            Return strErgebnis
        End If
    End Function

    ''' <summary>
    ''' Bereitet für die POI´s Werte vor, da hier der Import synchron erfolgt. Dies ist wegen der OSM-Datenmenge und Pufferung der Daten notwendig.
    ''' </summary>
    Public Shared Sub PrepareDB_POI(intClientID As Integer, Conn_SQL As SqlClient.SqlConnection)
        Dim lngCounter As Integer, sqlString As String
        Try
            ' A result of 0 from the sequence query is read as "TelePOIID_down does not exist yet"
            ' and starts the creation branch.
            lngCounter = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
            If lngCounter = 0 Then
                ' The sequence starts one below the smallest existing TelePOIID, so it counts down
                ' into unused values. Example: a smallest ID of -41 gives a start of -42, and the
                ' first NEXT VALUE returns -42.
                lngCounter = GetSingleIntFromSQL("SELECT TOP(1) TelePOIID -1 FROM dbo.tblTelePOI ORDER BY TelePOIID ASC", Conn_SQL, 0)

                '' Könnte passieren, dass es für kurze Zeit leer ist.
                If lngCounter = 0 Then lngCounter = -2

                ' INCREMENT BY -1 with MINVALUE -2147483647 lets the sequence run down to one
                ' above Int32.MinValue. The start value goes into the statement as an integer
                ' literal.
                sqlString = "CREATE SEQUENCE TelePOIID_down AS INTEGER START WITH " & lngCounter & " INCREMENT BY -1 MINVALUE -2147483647"
                ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)

                ' The first value is drawn right away, so the sequence both exists and has started
                ' when the method moves on.
                lngCounter = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
            End If
        Catch thsEx As Exception
            ' Any failure above, for instance CREATE SEQUENCE failing because another caller has
            ' just created the sequence, is answered by a 250 ms pause and one more read. An
            ' exception from that read leaves the method.
            Thread.Sleep(250)
            lngCounter = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
        End Try

        'Klasse füllen damit die POIs zugeordnet werden können
        Try
            ' Each of the six class letters gets a Klasse row for this client and the current
            ' year. They are sent as one batch of IF NOT EXISTS ... INSERT statements, so repeated
            ' calls add nothing, while a new year adds a fresh set. The year comes from
            ' CURRENT_TIMESTAMP on the server.
            Dim lstKlasse As New List(Of String) From {
                "G", "L", "K", "B", "A", "R"
                }
            ' sqlString is reset because it can still hold the CREATE SEQUENCE text from the
            ' branch above.
            sqlString = ""
            For Each itm In lstKlasse
                sqlString &= "IF NOT EXISTS(SELECT [KlasseID] FROM [dbo].[Klasse] WHERE [Klasse] = '" & itm & "' "
                sqlString &= "AND [Year] = YEAR(CURRENT_TIMESTAMP) AND [ClientID] = " & intClientID & ") "
                sqlString &= "INSERT INTO [dbo].[Klasse]([Kunde], [Haushalt], [ClientID], [HausNr], [Sortierung], [Klasse], [Year]) "
                ' The letter is stored as both Kunde and Klasse, Haushalt and Sortierung take
                ' their column defaults, and HausNr is NULL.
                sqlString &= "VALUES('" & itm & "', DEFAULT, " & intClientID & ", NULL, DEFAULT, '" & itm & "', YEAR(CURRENT_TIMESTAMP)); "
            Next
            ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)
        Catch thsEx As Exception
            ' A failure is shown in a message box and not passed on, so the caller continues
            ' without the Klasse rows.
            MsgBox("tblKlasse konnte nicht gefüllt werden. " & thsEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every POI with MaxKM -999 and POITypID 2, which is the marking WritePOIThreadSafe
    ''' gives to geometry type 2, together with its tblTelePOIOSM rows, inside one transaction.
    ''' BeginTransaction needs an open connection. Any error rolls both deletes back and is
    ''' swallowed, so the caller cannot tell success from failure.
    ''' </summary>
    Public Shared Sub deleteOldResidentials(Conn_SQL As SqlClient.SqlConnection)
        Using trans = Conn_SQL.BeginTransaction
            Try
                ' The OSM rows go first because their subquery finds the POIs through tblTelePOI.
                ' Deleting the POIs first would leave those OSM rows behind.
                Dim sql As String = "DELETE FROM [dbo].[tblTelePOIOSM] "
                sql &= "WHERE [TelePOIID] IN "
                sql &= "( "
                sql &= "Select [TelePOIID] "
                sql &= " From [dbo].[tblTelePOI] "
                sql &= "Where [MaxKM] = -999 "
                sql &= "And [POITypID] = 2 "
                sql &= ");"
                ' Both statements run inside trans, so a failure in the second also undoes the
                ' first.
                ExecuteSQLString(sql, Conn_SQL, 0, trans)


                sql = "DELETE FROM [dbo].[tblTelePOI] WHERE [MaxKM] = -999 AND [POITypID] = 2"
                ExecuteSQLString(sql, Conn_SQL, 0, trans)
                trans.Commit()
            Catch ex As Exception
                trans.Rollback()

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Schreibt die POIs in die Datenbank, syncrhonisiert, damit Konflikte vermieden werden.
    ''' </summary>
    Public Shared Function WritePOIThreadSafe(strName As String, lngGeomArt As Long, strGeomString As String, intLongitudeMin As Integer, intLongitudeMax As Integer, intLatitudeMin As Integer,
                                intLatitudeMax As Integer, strStrassenKlasse As String, lngBaulast As Long, intBaulastID As Integer, datGueltigkeit As Date, dblPuffermeter As Double,
                                intClientID As Integer, Conn_SQL As SqlClient.SqlConnection, Optional intMaxKM As Integer = 0) As Integer

        ' Writes one POI with its linked rows and reports the outcome as a code. 0 is success and
        ' 1 means the ID was 0. 2 and 9 mean the POI row was not written or threw, and 3 means
        ' building the POI insert failed. 4/10 refer to the detail row, 5/11 to the OSM row, 6/12
        ' to the section row, 7/13 to the validity link, and 8 means no section ID was found.
        ' Codes 4–7 and 10–13 first remove this POI's rows through DeleteBrokenValues, and codes 9
        ' to 13 also log the exception with the SQL text.
        Dim dicTablePOI As New Dictionary(Of String, String), dicTablePOIDetailTyp As New Dictionary(Of String, String), dicTableNKAbschnitte As New Dictionary(Of String, String)
        Dim POI_ID As Integer, OSMID As Integer, sqlString As String, NKA_ID As Integer
        ' The name loses all single and double quotes, while class and geometry text have their
        ' single quotes doubled. All three are embedded in SQL string literals below.
        strName = Replace(strName, "'", "")
        strName = Replace(strName, """", "")
        strName = Trim(strName)
        strStrassenKlasse = Replace(strStrassenKlasse, "'", "''")
        strGeomString = Replace(strGeomString, "'", "''")

        Try
            ' Same get-or-create logic as PrepareDB_POI. A 0 means the sequence is missing, so it
            ' is created one below the smallest TelePOIID, or at -2 when that gives 0. A failure
            ' waits 250 ms and reads the sequence again.
            POI_ID = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
            If POI_ID = 0 Then

                POI_ID = GetSingleIntFromSQL("SELECT TOP(1) TelePOIID -1 FROM dbo.tblTelePOI ORDER BY TelePOIID ASC", Conn_SQL, 0)

                '' Könnte passieren, dass es für kurze Zeit leer ist.
                If POI_ID = 0 Then POI_ID = -2

                sqlString = "CREATE SEQUENCE TelePOIID_down AS INTEGER START WITH " & POI_ID & " INCREMENT BY -1 MINVALUE -2147483647"
                ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)

                POI_ID = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
            End If
        Catch thsEx As Exception
            Thread.Sleep(250)
            POI_ID = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
        End Try

        ' A sequence value can already be taken, for example by IDs WritePOI computes from the
        ' table, so values are drawn until one is not in tblTelePOI. The check returns the ID
        ' itself when it exists, which is non-zero.
        sqlString = "SELECT [TelePOIID] FROM [dbo].[tblTelePOI] WHERE [TelePOIID] = " & POI_ID.ToString
        While GetSingleIntFromSQL(sqlString, Conn_SQL, 0) <> 0
            ' Aktuellen Z-Wert uminkrementieren
            POI_ID = GetSingleIntFromSQL("SELECT NEXT VALUE FOR [dbo].TelePOIID_down", Conn_SQL, 0)
            sqlString = "SELECT [TelePOIID] FROM [dbo].[tblTelePOI] WHERE [TelePOIID] = " & POI_ID.ToString
        End While


        '' Keine Ahnung warum aber wenn der Wert 0 ist,
        '' kann es zwar geschrieben werden, aber man kommt später nicht mehr dran.
        '' dies sollte so einfach umgangen werden, da so der 0 übersprungen wird,
        '' aber der für einen kritischen Fehler sorgte.

        If POI_ID = 0 Then Return 1

        ' gueltigAb is formatted once and reused for the POI row and the validity link row, so
        ' both carry the same text.
        Dim gueltigAb = Functions.FormatDateToSQLDateTime(datGueltigkeit)

        Try
            ' Dictionary values are raw SQL literal text: strings carry their own quotes and
            ' numbers are converted to text implicitly.
            dicTablePOI.Add("TelePOIID", POI_ID)
            dicTablePOI.Add("POIName", "'" & strName & "'")
            dicTablePOI.Add("POITypID", lngGeomArt)
            dicTablePOI.Add("geomString", "'" & strGeomString & "'")
            dicTablePOI.Add("bisKM", 0)
            dicTablePOI.Add("LongitudeMin", intLongitudeMin)
            dicTablePOI.Add("LongitudeMax", intLongitudeMax)
            dicTablePOI.Add("LatitudeMin", intLatitudeMin)
            dicTablePOI.Add("LatitudeMax", intLatitudeMax)
            dicTablePOI.Add("GueltigAb", "'" & gueltigAb & "'")

            ' Type 2 gets no StrassenKlasse column and MaxKM -999, exactly what
            ' deleteOldResidentials later selects. Other types store the class and the caller's
            ' intMaxKM, which is 0 when omitted.
            If lngGeomArt = 2 Then
                '' MaxKm-Werte -999 sind Anliegergeschwindigkeitsbegrenzungen. 30km/h maximal --> Keine Strassenklasse, geschwindigkeiten nach StVO
                dicTablePOI.Add("MaxKM", -999)

            Else
                dicTablePOI.Add("StrassenKlasse", "'" & strStrassenKlasse & "'")
                dicTablePOI.Add("MaxKM", intMaxKM)

            End If

            dicTablePOI.Add("Abschnitt", "''")
            dicTablePOI.Add("VonStation", 0)
            dicTablePOI.Add("BisStation", 0)

            ' Puffermeter is written only when positive and is formatted with the invariant
            ' culture, so 2.2 becomes "2.2". Under a German culture it would read "2,2", which is
            ' not a single numeric literal in the VALUES list.
            If dblPuffermeter > 0 Then
                dicTablePOI.Add("Puffermeter", dblPuffermeter.ToString(Globalization.CultureInfo.InvariantCulture))
            End If

            sqlString = GetInsertIntoString("tblTelePOI", dicTablePOI)

            Try
                ' A statement affecting no rows returns 2, and an exception is logged with the SQL
                ' text and returns 9. Neither needs cleanup because no POI row was written.
                If ExecuteSQLString_rowsAffected(sqlString, Conn_SQL, 0) = 0 Then Return 2

            Catch ex As Exception
                Log.WriteLog(DateTime.Now.ToString & " | " & ex.Message & " | " & sqlString, "")
                Return 9
            End Try
        Catch ex As Exception
            Return 3

        End Try


        ' Only geometry type 1 gets a detail row. Its type comes from the caller's intBaulastID
        ' and lngBaulast is stored as quoted text.
        If lngGeomArt = 1 Then

            ' Baulastnummer hinzufügen
            dicTablePOIDetailTyp.Add("TelePOIDetailTypID", intBaulastID)

            dicTablePOIDetailTyp.Add("TelePOIID", POI_ID)
            dicTablePOIDetailTyp.Add("VonStation", 0)
            dicTablePOIDetailTyp.Add("BisStation", 0)
            dicTablePOIDetailTyp.Add("POIDetail", "'" & lngBaulast & "'")

            sqlString = GetInsertIntoString("tblTelePOIDetail", dicTablePOIDetailTyp)

            Try
                If ExecuteSQLString_rowsAffected(sqlString, Conn_SQL, 0) = 0 Then
                    ' From here on, a failed step removes every row already written for POI_ID
                    ' through DeleteBrokenValues before returning its code.
                    DeleteBrokenValues(POI_ID, Conn_SQL)
                    Return 4
                End If
            Catch ex As Exception
                DeleteBrokenValues(POI_ID, Conn_SQL)
                Log.WriteLog(DateTime.Now.ToString & " | " & ex.Message & " | " & sqlString, "")
                Return 10
            End Try
        End If

        ' GetNewOSMID returns a random negative value that had no row in tblTelePOIOSM when it
        ' checked.
        OSMID = GetNewOSMID(Conn_SQL)

        '' Problem: Werte im oberen Bereich sind nicht für eine neue Sequence verfügbar!!!
        '' Die neue Sequence vergibt die Werte 1 - 100 und hebt damit die Werte aus der Datenbank auf
        sqlString = "INSERT INTO dbo.tblTelePOIOSM(OSMID, TelePOIID) VALUES(N'" & OSMID & "', " & POI_ID & ")"

        Try
            If ExecuteSQLString_rowsAffected(sqlString, Conn_SQL, 0) = 0 Then
                DeleteBrokenValues(POI_ID, Conn_SQL)
                Return 5
            End If
        Catch ex As Exception
            DeleteBrokenValues(POI_ID, Conn_SQL)
            Log.WriteLog(DateTime.Now.ToString & " | " & ex.Message & " | " & sqlString, "")
            Return 11
        End Try

        ' Type 1 POIs also get a section row whose SchnittID holds POI_ID as text. That key is how
        ' the new NKAbschnittID is found below and how DeleteBrokenValues finds the row.
        If lngGeomArt = 1 Then

            dicTableNKAbschnitte.Add("Klasse", "'" & strStrassenKlasse & "'")
            dicTableNKAbschnitte.Add("Straße", "'" & strStrassenKlasse & "'") ' StrassenKlasse eintragen --> noch Besser als POI´s nach StrNr. suchen und eintragen
            dicTableNKAbschnitte.Add("Zwischen", "'" & strName & "'")
            dicTableNKAbschnitte.Add("NK-Abschnitt", "'(" & POI_ID & ")'")
            ' Example: class "K 12", name "Nord" and POI_ID -41 give NK-Abschnitt "(-41)" and
            ' Abschnitt "K 12 Nord  (-41)".
            dicTableNKAbschnitte.Add("Abschnitt", "'" & ConcatAbschnitt(strStrassenKlasse, strName, "(" & POI_ID & ")") & "'") ' Objektbezeichnung eintragen: Klasse + Ortlage + "(" & POI_ID & ")"
            dicTableNKAbschnitte.Add("Sonstiges", "''")
            dicTableNKAbschnitte.Add("KntAbschnittvon", "''")
            dicTableNKAbschnitte.Add("KntAbschnittbis", "''")
            dicTableNKAbschnitte.Add("kmvon", 0)
            dicTableNKAbschnitte.Add("kmbis", 0)
            dicTableNKAbschnitte.Add("VonBetrKM", 0)
            dicTableNKAbschnitte.Add("bisBetrKM", 0)
            dicTableNKAbschnitte.Add("SchnittID", "'" & POI_ID & "'")
            dicTableNKAbschnitte.Add("Menge", 0)
            dicTableNKAbschnitte.Add("Einheit", "'KM'") ' KM setzen
            dicTableNKAbschnitte.Add("ClientID", intClientID)
            dicTableNKAbschnitte.Add("AllgemeinPos", 0) 'False
            dicTableNKAbschnitte.Add("IsDeleted", 0) 'False
            dicTableNKAbschnitte.Add("Timestamp", "'" & FormatDateToSQLDate(Now()) & "'")
            dicTableNKAbschnitte.Add("User", "'ValtaRel'")
            dicTableNKAbschnitte.Add("aufnehmen", 0)

            sqlString = GetInsertIntoString("tbl NK Abschnitte", dicTableNKAbschnitte)

            Try
                If ExecuteSQLString_rowsAffected(sqlString, Conn_SQL, 0) = 0 Then
                    DeleteBrokenValues(POI_ID, Conn_SQL)
                    Return 6
                End If
            Catch ex As Exception
                DeleteBrokenValues(POI_ID, Conn_SQL)
                Log.WriteLog(DateTime.Now.ToString & " | " & ex.Message & " | " & sqlString, "")
                Return 12
            End Try


            ' The new section is looked up by SchnittID, and 0 means none was found. The validity
            ' link below is still written with NKAbschnittID 0, and code 8 is then returned
            ' without cleanup.
            NKA_ID = GetSingleIntFromSQL("SELECT [NKAbschnittID] FROM [dbo].[tbl NK Abschnitte] WHERE [SchnittID] = '" & POI_ID.ToString & "'", Conn_SQL, 0)

            sqlString = "INSERT INTO tblTelePOINKGueltig ( TelePOIID, GueltigAb, NKAbschnittID )"
            sqlString &= " SELECT " & POI_ID & ", '" & gueltigAb & "', " & NKA_ID

            Try
                If ExecuteSQLString_rowsAffected(sqlString, Conn_SQL, 0) = 0 Then
                    DeleteBrokenValues(POI_ID, Conn_SQL)
                    Return 7
                End If
            Catch ex As Exception
                DeleteBrokenValues(POI_ID, Conn_SQL)
                Log.WriteLog(DateTime.Now.ToString & " | " & ex.Message & " | " & sqlString, "")
                Return 13
            End Try

            ' A section that was found is made to reference itself through RefNKAbschnID.
            If NKA_ID = 0 Then
                Return 8

            Else
                ' nach Teleupdate muss bleiben!
                ExecuteSQLString("UPDATE [dbo].[tbl NK Abschnitte] SET [RefNKAbschnID] = " & NKA_ID & " WHERE [NKAbschnittID] = " & NKA_ID & "", Conn_SQL, 0, Nothing)

            End If

        End If

        ' 0 is reached for every geometry type. Types other than 1 end after the OSM row.
        Return 0

    End Function

    ''' <summary>
    ''' Deletes everything written for one POI from the five related tables in one parameterized
    ''' batch. Tables without matching rows stay unchanged, so it can follow a failure at any step.
    ''' Section rows are matched through SchnittID, where the POI ID is stored as text.
    ''' </summary>
    Private Shared Sub DeleteBrokenValues(intTelePOIID As Integer, ConnSQL As SqlClient.SqlConnection)
        Dim sqlString As String, dicParameter As New Dictionary(Of String, Object)
        sqlString = " DELETE FROM [dbo].[tblTelePOI] WHERE [TelePOIID] = @TelePOIID; "
        sqlString &= "DELETE FROM [dbo].[tblTelePOIDetail] WHERE [TelePOIID] = @TelePOIID; "
        sqlString &= "DELETE FROM [dbo].[tblTelePOIOSM] WHERE [TelePOIID] = @TelePOIID; "
        sqlString &= "DELETE FROM [dbo].[tbl NK Abschnitte] WHERE [SchnittID] = @TelePOIID; "
        sqlString &= "DELETE FROM [dbo].[tblTelePOINKGueltig] WHERE [TelePOIID] = @TelePOIID; "

        dicParameter.Add("@TelePOIID", intTelePOIID)

        ExecuteSQLString_parameterized(sqlString, dicParameter, ConnSQL, 0)
    End Sub

    ''' <summary>
    ''' Writes one POI with its detail, OSM, section and validity rows and returns the new
    ''' NKAbschnittID. It returns 0 when the connection cannot be opened or the section insert gives
    ''' no ID. With boolEditPOI the POI gets an ID above the current maximum plus tblTeleCustomerPOI
    ''' rows; otherwise it gets an ID below the current minimum. Unlike WritePOIThreadSafe, it works
    ''' without the sequence and writes detail and section rows whatever the geometry type.
    ''' </summary>
    Public Shared Function WritePOI(strName As String, lngGeomArt As Long, strGeomString As String, intLongitudeMin As Integer, intLongitudeMax As Integer, intLatitudeMin As Integer,
                                intLatitudeMax As Integer, strStrassenKlasse As String, lngBaulast As Long, datGueltigkeit As Date, dblPuffermeter As Double,
                                intClientID As Integer, Conn_SQL As SqlClient.SqlConnection, Optional boolEditPOI As Boolean = True, Optional intMaxKM As Integer = 0, Optional lstParentPoiIDs As List(Of String) = Nothing, Optional NKAbschnitt As String = "", Optional Username As String = "", Optional boolWriteFromValtaRel As Boolean = False) As Integer

        Dim dicTablePOI As New Dictionary(Of String, String), dicTablePOIDetailTyp As New Dictionary(Of String, String), dicTableNKAbschnitte As New Dictionary(Of String, String)
        Dim POI_ID As Integer, OSMID As Integer, sqlString As String
        Dim blnCloseConn As Boolean

        ' A closed connection is opened here and blnCloseConn records it. If opening fails the
        ' method returns 0 at once.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnCloseConn = True
            Catch
                Return 0
            End Try
        End If

        ' Same quoting as WritePOIThreadSafe, extended to NKAbschnitt and Username, which are also
        ' embedded in SQL literals.
        strName = Replace(strName, "'", "")
        strName = Replace(strName, """", "")
        strName = Trim(strName)
        strStrassenKlasse = Replace(strStrassenKlasse, "'", "''")
        strGeomString = Replace(strGeomString, "'", "''")
        NKAbschnitt = Replace(NKAbschnitt, "'", "''")
        Username = Replace(Username, "'", "''")

        If boolEditPOI Then

            ' Ablaufdatum setzen, so dass die Baulasten nicht überschrieben werden
            POI_ID = GetSingleIntFromSQL("SELECT TOP(1) TelePOIID +1 FROM dbo.tblTelePOI ORDER BY TelePOIID DESC", Conn_SQL, 0)

            ' Takes one above the largest ID, and a result below 0 is replaced by 2. Example:
            ' largest 17 gives 18, and largest -3 gives -2, which becomes 2.
            If POI_ID < 0 Then POI_ID = 2

        Else
            ' Takes one below the smallest ID, so smallest -41 gives -42, and a result of 0
            ' becomes -2.
            POI_ID = GetSingleIntFromSQL("SELECT TOP(1) TelePOIID -1 FROM dbo.tblTelePOI ORDER BY TelePOIID ASC", Conn_SQL, 0)

            '' Könnte passieren, dass es für kurze Zeit leer ist.
            If POI_ID = 0 Then POI_ID = -2

        End If


        ' OSMID is drawn before any insert and used for the tblTelePOIOSM row further down.
        OSMID = GetNewOSMID(Conn_SQL)

        Dim NK_ID As Integer
        Dim gueltigAb = Functions.FormatDateToSQLDateTime(datGueltigkeit)

        dicTablePOI.Add("TelePOIID", POI_ID)
        dicTablePOI.Add("POIName", "'" & strName & "'")
        dicTablePOI.Add("POITypID", lngGeomArt)
        dicTablePOI.Add("geomString", "'" & strGeomString & "'")
        dicTablePOI.Add("bisKM", 0)
        dicTablePOI.Add("LongitudeMin", intLongitudeMin)
        dicTablePOI.Add("LongitudeMax", intLongitudeMax)
        dicTablePOI.Add("LatitudeMin", intLatitudeMin)
        dicTablePOI.Add("LatitudeMax", intLatitudeMax)
        dicTablePOI.Add("GueltigAb", "'" & gueltigAb & "'")
        dicTablePOI.Add("StrassenKlasse", "'" & strStrassenKlasse & "'")
        dicTablePOI.Add("Abschnitt", "''")
        dicTablePOI.Add("VonStation", 0)
        dicTablePOI.Add("BisStation", 0)

        If dblPuffermeter > 0 Then
            dicTablePOI.Add("Puffermeter", dblPuffermeter.ToString(Globalization.CultureInfo.InvariantCulture))
        End If

        ' MaxKM is the caller's value for every geometry type, with no -999 marking as in
        ' WritePOIThreadSafe.
        dicTablePOI.Add("MaxKM", intMaxKM)

        InsertInto("tblTelePOI", dicTablePOI, Conn_SQL)


        ' Edited POIs get one tblTeleCustomerPOI row per parent ID, or one row with a NULL parent
        ' when lstParentPoiIDs is Nothing. An empty list writes no row.
        If boolEditPOI Then
            If lstParentPoiIDs Is Nothing Then
                sqlString = "INSERT INTO [dbo].[tblTeleCustomerPOI]([teleCustomerPoiId], [teleParentPoiId])"
                sqlString &= " VALUES(" & POI_ID & ", " & "NULL);"
                ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)
            Else
                For Each itm In lstParentPoiIDs
                    Dim dicParameter As New Dictionary(Of String, Object)
                    sqlString = "INSERT INTO [dbo].[tblTeleCustomerPOI]([teleCustomerPoiId], [teleParentPoiId])"
                    sqlString &= " VALUES(@teleCustomerPoiId, @teleParentPoiId);"
                    dicParameter.Add("@teleCustomerPoiId", POI_ID)
                    dicParameter.Add("@teleParentPoiId", itm)
                    ExecuteSQLString_parameterized(sqlString, dicParameter, Conn_SQL, 0)
                Next
            End If
        End If

        ' When the BaulastNummer type ID comes back as 0, tblTelePOIDetailTyp is truncated and
        ' refilled with VonKilometer, BisKilometer and BaulastNummer, and the lookup is repeated.
        ' CDbl is used because the dictionary holds the ID as text.
        dicTablePOIDetailTyp.Add("TelePOIDetailTypID", GetSingleIntFromSQL("SELECT TelePOIDetailTypID FROM dbo.tblTelePOIDetailTyp WHERE TelePOIDetailTyp = 'BaulastNummer'", Conn_SQL, 0))
        If CDbl(dicTablePOIDetailTyp.Item("TelePOIDetailTypID")) = 0 Then
            ExecuteSQLString("TRUNCATE TABLE dbo.tblTelePOIDetailTyp", Conn_SQL, 0, Nothing)
            '' Problem: Werte im oberen Bereich sind nicht für eine neue Sequence verfügbar!!!
            '' Die neue Sequence vergibt die Werte 1 - 100 und hebt damit die Werte aus der Datenbank auf
            sqlString = "INSERT INTO dbo.tblTelePOIDetailTyp(TelePOIDetailTyp, Type)"
            sqlString &= " VALUES(N'VonKilometer', N'Long'), (N'BisKilometer', N'Long'), (N'BaulastNummer', N'Long');"
            ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)

            dicTablePOIDetailTyp.Item("TelePOIDetailTypID") = GetSingleIntFromSQL("SELECT TelePOIDetailTypID FROM dbo.tblTelePOIDetailTyp WHERE TelePOIDetailTyp = 'BaulastNummer'", Conn_SQL, 0)

        End If


        dicTablePOIDetailTyp.Add("TelePOIID", POI_ID)
        dicTablePOIDetailTyp.Add("VonStation", 0)
        dicTablePOIDetailTyp.Add("BisStation", 0)
        dicTablePOIDetailTyp.Add("POIDetail", "'" & lngBaulast & "'")


        ' The detail row is written here for every geometry type, not only type 1.
        InsertInto("tblTelePOIDetail", dicTablePOIDetailTyp, Conn_SQL)


        '' Problem: Werte im oberen Bereich sind nicht für eine neue Sequence verfügbar!!!
        '' Die neue Sequence vergibt die Werte 1 - 100 und hebt damit die Werte aus der Datenbank auf
        sqlString = "INSERT INTO dbo.tblTelePOIOSM(OSMID, TelePOIID) VALUES(N'" & OSMID & "', " & POI_ID & ")"

        ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)

        ' The section row matches the one in WritePOIThreadSafe except for the NK-Abschnitt text
        ' and the User value set below.
        dicTableNKAbschnitte.Add("Klasse", "'" & strStrassenKlasse & "'")


        dicTableNKAbschnitte.Add("Straße", "'" & strStrassenKlasse & "'") ' StrassenKlasse eintragen --> noch Besser als POI´s nach StrNr. suchen und eintragen
        dicTableNKAbschnitte.Add("Zwischen", "'" & strName & "'")

        ' Rows written from ValtaRel keep the supplied NK-Abschnitt text. Otherwise "(POI_ID)"
        ' is used.
        If boolWriteFromValtaRel Then

            dicTableNKAbschnitte.Add("NK-Abschnitt", "'" & NKAbschnitt & "'")

            ' Example: class "K 12", name "Nord" and NKAbschnitt "A1" give Abschnitt "K 12 Nord
            ' A1".
            dicTableNKAbschnitte.Add("Abschnitt", "'" & ConcatAbschnitt(strStrassenKlasse, strName, NKAbschnitt) & "'")

        Else
            dicTableNKAbschnitte.Add("NK-Abschnitt", "'(" & POI_ID & ")'")

            dicTableNKAbschnitte.Add("Abschnitt", "'" & ConcatAbschnitt(strStrassenKlasse, strName, "(" & POI_ID & ")") & "'") ' Objektbezeichnung eintragen: Klasse + Ortlage + "(" & POI_ID & ")"

        End If

        dicTableNKAbschnitte.Add("Sonstiges", "''")
        dicTableNKAbschnitte.Add("KntAbschnittvon", "''")
        dicTableNKAbschnitte.Add("KntAbschnittbis", "''")
        dicTableNKAbschnitte.Add("kmvon", 0)
        dicTableNKAbschnitte.Add("kmbis", 0)
        dicTableNKAbschnitte.Add("VonBetrKM", 0)
        dicTableNKAbschnitte.Add("bisBetrKM", 0)
        dicTableNKAbschnitte.Add("SchnittID", "'" & POI_ID & "'")
        dicTableNKAbschnitte.Add("Menge", 0)
        dicTableNKAbschnitte.Add("Einheit", "'KM'") ' KM setzen
        dicTableNKAbschnitte.Add("ClientID", intClientID)
        dicTableNKAbschnitte.Add("AllgemeinPos", 0) 'False
        dicTableNKAbschnitte.Add("IsDeleted", 0) 'False
        dicTableNKAbschnitte.Add("Timestamp", "'" & FormatDateToSQLDate(Now()) & "'")
        ' An empty Username is stored as 'ValtaRel'.
        If Len(Username) = 0 Then
            dicTableNKAbschnitte.Add("User", "'ValtaRel'")
        Else
            dicTableNKAbschnitte.Add("User", "'" & Username & "'")
        End If
        dicTableNKAbschnitte.Add("aufnehmen", 0)

        ' The result is used as the NKAbschnittID of the new row, and 0 is treated as failure.
        NK_ID = InsertIntoWithResult("tbl NK Abschnitte", dicTableNKAbschnitte, Conn_SQL)

        If NK_ID = 0 Then
            ' False converts to the Integer 0. The POI, detail and OSM rows written above remain
            ' in place.
            Return False ' Bei Null gab es einen Fehler
        Else
            '' nach Teleupdate muss bleiben, sonst funktionieren die Anliegerstrassen nicht mehr in Aufmass!
            ExecuteSQLString("UPDATE [dbo].[tbl NK Abschnitte] SET [RefNKAbschnID] = " & NK_ID & " WHERE [NKAbschnittID] = " & NK_ID & "", Conn_SQL, 0, Nothing)

            ' The validity link reuses gueltigAb, and fillGeography runs after every successful
            ' write.
            sqlString = "INSERT INTO tblTelePOINKGueltig ( TelePOIID, GueltigAb, NKAbschnittID )"
            sqlString &= " SELECT " & POI_ID & ", '" & gueltigAb & "', " & NK_ID

            ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)

            '' WIE ES AUCH IMMER ZUSTANDE KOMMT: DIE GEO-TABELLEN WERDEN AN FLEXI ÜBERTRAGEN; STICHWORT: GEO-COLUMNS FASELN AM SERVER!
            '' => BIS DAHER WERDEN DIE ALLE TABELLEN ALS SIGNAL EINFACH NEU GERECHNET.
            '' => FUNKTIONIERT AUCH  - OBWOHL NEGATIVE, SIEHE UP - !!!

            ExecuteSQLString("EXECUTE [fillGeography]", Conn_SQL, 0, Nothing)

            ' The connection is closed only if it was opened here, and only on this path.
            If blnCloseConn Then Conn_SQL.Close()

            ' The caller receives the section ID, not the POI ID.
            Return NK_ID

        End If

    End Function


    ''' <summary>
    ''' Gibt eine Zufallszahl zurück, die bisher noch nicht in Cyneren Base vergeben wurde.
    ''' </summary>
    Private Shared Function GetNewOSMID(Conn_SQL As SqlClient.SqlConnection) As Integer

        ' Candidates are drawn until one has no row in tblTelePOIOSM. OSMID is compared as a
        ' string literal, the same form used when it is inserted.
        Dim rndNumber As New Random, rndID As Integer, intResult As Integer

        ' The upper bound of Random.Next is exclusive, so rndID lies between -2,147,483,648 and
        ' -1,000,000,001.
        rndID = rndNumber.Next(Int32.MinValue, -1000000000)
        intResult = GetSingleIntFromSQL("SELECT TelePOIOSMID FROM dbo.tblTelePOIOSM WHERE OSMID = '" & rndID & "'", Conn_SQL, 0)

        While intResult <> 0
            rndID = rndNumber.Next(Int32.MinValue, -1000000000)
            intResult = GetSingleIntFromSQL("SELECT TelePOIOSMID FROM dbo.tblTelePOIOSM WHERE OSMID = '" & rndID & "'", Conn_SQL, 0)
        End While

        Return rndID

    End Function

    ''' <summary>
    ''' Berechnet die für SQL notwendigen Werte der POI (Geography) auf.
    ''' </summary>
    Public Shared Sub UpdateGeography(Conn_SQL As SqlClient.SqlConnection, boolOverwrite As Boolean, Optional dblPufferMeter As Double = 0, Optional intTelePOIID As Integer = 0)

        ' Builds geography values from geomString for the selected POIs through the temp table
        ' #tempgeo, sets buffer widths and buffer areas, and clears geographies that fail
        ' validation. With boolOverwrite all selected rows are rewritten; otherwise only rows
        ' still NULL are. intTelePOIID 0 selects all POIs.
        Dim sql As String, sqlVals As String, sqlValsFinal As String, sqlFormat As String, arrGeo() As String, intCounter As Integer, blnCloseConn As Boolean

        ' #tempgeo is a session temp table, so creating, filling, joining and dropping it must all
        ' happen on this one open connection.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnCloseConn = True
            Catch
                Exit Sub
            End Try
        End If

        ExecuteSQLString("CREATE TABLE #tempgeo (ID INTEGER, Geo GEOGRAPHY)", Conn_SQL, 0, Nothing)

        sqlValsFinal = ""
        sqlFormat = "INSERT INTO #tempgeo(ID, Geo)VALUES"
        intCounter = 0

        If boolOverwrite Then
            sql = "SELECT TelePOIID, geomString FROM tblTelePOI"
            If intTelePOIID <> 0 Then
                sql &= " WHERE TelePOIID = " & intTelePOIID.ToString
            End If
        Else
            sql = "SELECT TelePOIID, geomString FROM tblTelePOI WHERE POIGeography IS NULL"
            If intTelePOIID <> 0 Then
                sql &= " AND TelePOIID = " & intTelePOIID.ToString
            End If
        End If


        Dim cmd As SqlClient.SqlCommand, sqlReader As SqlClient.SqlDataReader

        cmd = New SqlClient.SqlCommand(sql, Conn_SQL)
        ' Further commands run on Conn_SQL while this reader is still open. SqlClient allows that
        ' only when MultipleActiveResultSets is enabled in the connection string.
        sqlReader = cmd.ExecuteReader

        While sqlReader.Read()

            arrGeo = sqlReader.Item(1).ToString.Split("|"c)

            ' The first character of the first element selects the type: 3 builds a LINESTRING, 5
            ' a POLYGON, and anything else marks the row as Error so it is skipped. The first four
            ' characters of that element are then cut, leaving the value that opens the first
            ' pair.
            If arrGeo(0).Substring(0, 1) = 3 Then
                sqlVals = "geography::STLineFromText ('LINESTRING("
            ElseIf arrGeo(0).Substring(0, 1) = 5 Then
                sqlVals = "geography::STPolyFromText ('POLYGON(("
            Else
                sqlVals = "Error"
            End If
            arrGeo(0) = Right(arrGeo(0), Len(arrGeo(0)) - 4)

            ' Even positions get a trailing space and odd positions a trailing comma, pairing the
            ' values into WKT points. Example: values a, b, c, d followed by an empty element
            ' (geomString ending in "|") give "a b,c d, ". The two characters cut below then leave
            ' "a b,c d".
            For i = 0 To arrGeo.Length - 1

                If i Mod 2 = 0 Then
                    sqlVals &= arrGeo(i) & " "
                Else
                    sqlVals &= arrGeo(i) & ","
                End If

            Next

            sqlVals = Left(sqlVals, Len(sqlVals) - 2)

            ' The closing brackets match the opening ones: "((" for polygons and "(" for lines.
            ' 4326 is the WGS 84 SRID. Text that still starts with "Error" has no bracket and
            ' stays an error.
            If InStr(sqlVals, "((") > 0 Then
                sqlVals &= "))', 4326)"

            ElseIf InStr(sqlVals, "(") > 0 Then
                sqlVals &= ")', 4326)"

            Else
                sqlVals = "Error"
            End If

            If Not sqlVals.Contains("Error") Then
                ' Rows are collected as "(ID,geography::...)" tuples and flushed every 1000 rows,
                ' the most one INSERT ... VALUES list accepts in SQL Server.
                sqlValsFinal &= "(" & sqlReader.Item(0) & "," & sqlVals & "),"

                intCounter += 1

                If intCounter = 1000 Then

                    ' The trailing comma is removed before the batch is sent.
                    sqlValsFinal = Left(sqlValsFinal, Len(sqlValsFinal) - 1)
                    sql = sqlFormat & sqlValsFinal
                    ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

                    sqlValsFinal = ""
                    sqlFormat = "INSERT INTO #tempgeo(ID, Geo)VALUES"
                    intCounter = 0

                End If
            End If

        End While

        ' Rows left over after the last full batch of 1000 are written here.
        If Len(sqlValsFinal) > 0 Then 'Ich gebe es nicht auf - letzter hoffnungsvoller Test!!!
            sqlValsFinal = Left(sqlValsFinal, Len(sqlValsFinal) - 1)
            sql = sqlFormat & sqlValsFinal
            ExecuteSQLString(sql, Conn_SQL, 0, Nothing)
        End If

        ' The geographies are copied from #tempgeo into tblTelePOI by ID. Without boolOverwrite,
        ' only rows still NULL are filled.
        sql = "UPDATE POI"
        sql &= " SET POI.POIGeography=temp.Geo"
        sql &= " FROM dbo.tblTelePOI AS POI"
        sql &= " INNER JOIN #tempgeo AS temp ON POI.TelePOIID=temp.ID "
        If Not boolOverwrite Then
            sql &= " WHERE POI.POIGeography is null"
        End If
        ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

        sql = "DROP TABLE #tempgeo" 'Maby we need to drop it here
        ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

        '' Buffer Meter setzen. Fix für 6m und 2,2m.
        If dblPufferMeter > 0 Then
            ' Both updates write the same dblPufferMeter, split by MaxKM at 80. Rows whose MaxKM
            ' is NULL match neither condition and keep their value. Without boolOverwrite, only
            ' rows with a NULL or 0 buffer change.
            sql = "UPDATE tblTelePOI SET tblTelePOI.PufferMeter = " & dblPufferMeter.ToString(Globalization.CultureInfo.InvariantCulture) & ""
            sql &= " WHERE (((tblTelePOI.MaxKM)>=80))"
            If Not boolOverwrite Then
                sql &= " AND (PufferMeter is null or PufferMeter=0)"
            End If
            If intTelePOIID <> 0 Then
                sql &= " AND TelePOIID = " & intTelePOIID.ToString
            End If
            ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

            sql = "UPDATE tblTelePOI SET tblTelePOI.PufferMeter = " & dblPufferMeter.ToString(Globalization.CultureInfo.InvariantCulture) & ""
            sql &= " WHERE (((tblTelePOI.MaxKM)<80))"
            If Not boolOverwrite Then
                sql &= " AND (PufferMeter is null or PufferMeter=0)"
            End If
            If intTelePOIID <> 0 Then
                sql &= " AND TelePOIID = " & intTelePOIID.ToString
            End If
            ExecuteSQLString(sql, Conn_SQL, 0, Nothing)
        End If


        ' Runs over the whole table regardless of intTelePOIID. Any geography whose
        ' IsValidDetailed text is not exactly '24400: Gültig' loses both POIGeography and
        ' POIGeographyArea.
        sql = "UPDATE dbo.tblTelePOI SET POIGeography = NULL,POIGeographyArea = NULL WHERE POIGeography.IsValidDetailed() <> '24400: Gültig'"
        ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

        sql = "UPDATE tblTelePOI"
        ' The area buffers each geography by its row's PufferMeter with tolerance 0.5, taken as
        ' absolute because the third argument is 0. Only type 1 POIs that have a geography get an
        ' area.
        sql &= " SET POIGeographyArea = POIGeography.BufferWithTolerance(PufferMeter, 0.5,0)"
        sql &= " FROM tblTelePOI"
        sql &= " WHERE tblTelePOI.POITypID = 1 and POIGeography is not NULL"
        If Not boolOverwrite Then
            sql &= "  AND POIGeographyArea is null"
        End If
        If intTelePOIID <> 0 Then
            sql &= " AND TelePOIID = " & intTelePOIID.ToString
        End If

        ExecuteSQLString(sql, Conn_SQL, 0, Nothing)

        ' The connection is closed only if this method opened it.
        If blnCloseConn Then Conn_SQL.Close()

    End Sub

    ''' <summary>
    ''' Fills GeographyPoint from the integer-scaled x and y columns of tblTeleGPS, either for all
    ''' rows or only where it is still NULL.
    ''' </summary>
    Public Shared Sub UpdateGeographyTeleGPS(boolOverwrite As Boolean, Conn_SQL As SqlClient.SqlConnection)

        If boolOverwrite Then
            ' The divisor 6000000.0 is a decimal literal, so T-SQL does not truncate as in integer
            ' division. geography::Point takes latitude, longitude and SRID in that order, so x is
            ' passed as latitude and y as longitude.
            ExecuteSQLString("UPDATE tblTeleGPS SET GeographyPoint = geography::Point(x/6000000.0, y/6000000.0, 4326)", Conn_SQL, 0, Nothing)
        Else
            ExecuteSQLString("UPDATE tblTeleGPS SET GeographyPoint = geography::Point(x/6000000.0, y/6000000.0, 4326) where GeographyPoint is null", Conn_SQL, 0, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Spalte löschen und wieder erstellen. Problem aufgrund der Datencorrupt bei der alten Version.
    ''' </summary>
    Public Shared Sub RemakeGeoColumn(strTable As String, strColumn As String, Conn_SQL As SqlClient.SqlConnection)
        '' Spalte löschen und neu erstellen, da es scheinbar durch die OSMDaten fest zur Datencorruption kam.
        Dim sqlString As String
        ' Drops and re-adds the column as an empty GEOGRAPHY column, so every value in it is lost
        ' until something like UpdateGeography fills it again. Table and column names go into the
        ' statement as given, and errors end in a message box.
        sqlString = "ALTER TABLE " & strTable & " DROP COLUMN " & strColumn & ";"
        sqlString &= "ALTER TABLE " & strTable & " ADD " & strColumn & " GEOGRAPHY"
        Try
            ExecuteSQLString(sqlString, Conn_SQL, 0, Nothing)
        Catch ex As Exception
            MsgBox("Fehler beim aktualisieren der Tabelle " & strTable & ". " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Gibt die Stramotschäden als Liste zurück.
    ''' </summary>
    Public Shared Function GetStramotSchaden(TeleEinsatzID As Long, TeleGPSID As Long, Conn_SQL As SqlClient.SqlConnection) As List(Of String)
        ' Returns one pipe-separated text per damage row for the GPS point and deployment. It
        ' returns Nothing when the connection cannot be opened or the query fails.
        Dim lstStramot As New List(Of String)
        Dim sqlString As String

        Dim blnClose As Boolean

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnClose = True
            Catch
                Return Nothing
            End Try
        End If

        ' Einsatztyp is the constant 'Dokumentation' and Geschwindigkeit the constant 0, so these
        ' fields are the same on every line.
        sqlString = "SELECT vw_TeleSchaeden.VonSchadenZeit, 'Dokumentation' AS Einsatztyp, vw_TeleSchaeden.Ortsbezeichnung, vw_TeleSchaeden.StationsBereich 
        ,0 AS Geschwindigkeit, vw_TeleSchaeden.Höhe, vw_TeleSchaeden.Gruppe0, vw_TeleSchaeden.Gruppe1, vw_TeleSchaeden.Gruppe2, vw_TeleSchaeden.Gruppe3, vw_TeleSchaeden.Gruppe4, vw_TeleSchaeden.Gruppe5,vw_TeleSchaeden.TeleBemerkung
        FROM vw_TeleSchaeden
        WHERE TeleGPSID=@TeleGPSID AND TeleEinsatzID=@TeleEinsatzID"

        Using cmd As New SqlClient.SqlCommand(sqlString, Conn_SQL)
            cmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
            cmd.Parameters.AddWithValue("@TeleEinsatzID", TeleEinsatzID)

            Try
                Using sqlReader = cmd.ExecuteReader()
                    While sqlReader.Read()
                        ' Thirteen fields are joined by "|" in the SELECT order. A "|" inside a
                        ' value would shift the later fields for anyone splitting the text by
                        ' position.
                        lstStramot.Add(sqlReader!VonSchadenZeit & "|" & sqlReader!Einsatztyp & "|" & sqlReader!Ortsbezeichnung & "|" & sqlReader!StationsBereich & "|" & sqlReader!Geschwindigkeit & "|" & sqlReader!Höhe & "|" & sqlReader!Gruppe0 & "|" & sqlReader!Gruppe1 & "|" & sqlReader!Gruppe2 & "|" & sqlReader!Gruppe3 & "|" & sqlReader!Gruppe4 & "|" & sqlReader!Gruppe5 & "|" & sqlReader!TeleBemerkung)
                    End While
                End Using
            Catch ex As Exception
                ' The Finally block still runs on this Return, so a connection opened here is
                ' closed on failure too.
                Return Nothing
            Finally
                If blnClose Then
                    Conn_SQL.Close()
                End If
            End Try

            Return lstStramot

        End Using

    End Function


    ''' <summary>
    ''' Findet je nach TeleEinsatzID und AuftragsErinnerungsID die korrekte TeleGPSID.
    ''' </summary>
    Public Shared Function GetTeleGPSIDFromAuftrag(TeleEinsatzID As Long, AuftragsErinnID As Long, Conn_SQL As SqlClient.SqlConnection) As Long
        ' Returns TeleGPSID from the first matching row of vw_TeleSchaeden. It returns 0 when
        ' there is no row, the value is NULL, or any error occurs. The connection is not opened
        ' here, and on a closed one ExecuteReader throws and the result stays 0.
        Dim sqlString As String
        Dim result As Long = 0

        sqlString = "SELECT * FROM vw_TeleSchaeden WHERE AuftragsErinnID=@AuftragsErinnID AND TeleEinsatzID=@TeleEinsatzID"

        Using cmd As New SqlClient.SqlCommand(sqlString, Conn_SQL)
            cmd.Parameters.AddWithValue("@TeleEinsatzID", TeleEinsatzID)
            cmd.Parameters.AddWithValue("@AuftragsErinnID", AuftragsErinnID)

            Try
                Using sqlReader = cmd.ExecuteReader()
                    If sqlReader.Read() Then
                        result = Nz(sqlReader!TeleGPSID, 0)

                    End If
                End Using
            Catch ex As Exception

            End Try
        End Using

        Return result
    End Function


    ''' <summary>
    ''' Finde und gib die korrekte TeleEinsatzID zu einer POI zurück.
    ''' </summary>
    Public Shared Function GetTeleEinsatzIDFromTeleGPSID(TeleGPSID As Long, Conn_SQL As SqlClient.SqlConnection) As Long
        ' Same pattern for tblTeleGPS: returns the first row's TeleEinsatzID, or 0 for no row, a
        ' NULL value or any error. The connection must already be open.
        Dim sqlString As String
        Dim result As Long = 0



        sqlString = "SELECT TeleEinsatzID FROM tblTeleGPS WHERE TeleGPSID=@TeleGPSID"

        Using cmd As New SqlClient.SqlCommand(sqlString, Conn_SQL)
            cmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)

            Try
                Using sqlReader = cmd.ExecuteReader()
                    If sqlReader.Read() Then
                        result = Nz(sqlReader!TeleEinsatzID, 0)

                    End If
                End Using
            Catch ex As Exception

            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Runs one batch that collects the user's TeleEinsatzIDs from tmptblFlexiFilterIDUser,
    ''' executes tele_getSensorDataByGpsId with them, and reads #tele_getSensorDataByGpsIdResults
    ''' ordered by TeleGPSID and Gerätegruppe. GetSensorik_NEW relies on that order to group lines
    ''' under one heading per device group, and GetTeleGPSIDForSensorik searches backwards through
    ''' it.
    ''' </summary>
    Public Shared Function LoadSensorik_NEW(
    ByVal DTTableName As String,
    ByVal UserID As Long,
    ByVal Conn_SQL As SqlClient.SqlConnection) As DataTable

        Dim DTTbl As New DataTable With {.TableName = DTTableName}

        Dim SQL = ""

        ' The temp table takes the shape of the table type through SELECT INTO from a freshly
        ' declared, empty variable. Any rows read at the end therefore come from the procedure
        ' call.
        SQL &= vbCrLf & vbCrLf & "DECLARE @tmpRes tblt_tele_getSensorDataByGpsIdResult"
        SQL &= vbCrLf & "DROP TABLE IF EXISTS #tele_getSensorDataByGpsIdResults;"
        SQL &= vbCrLf & "SELECT * INTO #tele_getSensorDataByGpsIdResults FROM @tmpRes;"

        ' UserID is concatenated into the DECLARE as a number.
        SQL &= vbCrLf & vbCrLf & vbCrLf & "DECLARE @userId INT = " & UserID & "
            DECLARE @teleEinsatzIds [dbo].[tblt_teleEinsatzIds];

            INSERT INTO @teleEinsatzIds (TeleEinsatzID)
            SELECT FlexiFilterPK FROM tmptblFlexiFilterIDUser WHERE UserID = @userId;

            EXECUTE [dbo].[tele_getSensorDataByGpsId] 
            @teleEinsatzIds;

            SELECT * FROM #tele_getSensorDataByGpsIdResults
            ORDER BY
             TeleGPSID, Gerätegruppe"

        Try
            Using cmd As New SqlClient.SqlCommand(SQL, Conn_SQL)
                Using Reader = cmd.ExecuteReader
                    ' The table is replaced here and named DT_EinsatzSensorik, so the DTTableName
                    ' name survives only when the query fails.
                    DTTbl = New DataTable With {.TableName = "DT_EinsatzSensorik"}
                    With DTTbl
                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraints while Load reads the rows.
                        .BeginLoadData()
                        .Load(Reader)
                        .EndLoadData()
                    End With
                End Using
            End Using
        Catch ex As Exception
            ' Errors are shown in a message box, and the empty table named DTTableName is
            ' returned.
            MsgBox(ex.Message)
        End Try

        Return DTTbl

    End Function

    ''' <summary>
    ''' Builds display text for one TeleGPSID from the rows in DT. A heading "Trenner GROUP Trenner"
    ''' appears whenever the device group changes, followed by one "Beschreibung: value [unit]" line
    ''' per sensor, with a blank line between groups. Exceptions are swallowed, and the text built
    ''' so far is returned.
    ''' </summary>
    Public Shared Function GetSensorik_NEW(
    ByVal DT As DataTable,
    ByVal TeleGPSID As Long,
    Optional ByVal Trenner As String = "▪",
    Optional ByVal Einsatztyp As String = "") As String

        Dim sb As New System.Text.StringBuilder

        Try
            ' Prüfen, ob Tabelle gefüllt ist
            If DT Is Nothing Then
            Else
                ' Datensätze selektieren
                Dim dtRows() As DataRow = DT.Select("TeleGPSID = " & TeleGPSID.ToString)
                ' Prüfen, ob Datensätze für TeleGPSID gefunden worden sind
                If dtRows IsNot Nothing AndAlso dtRows.Length > 0 Then
                    ' strTemp holds the previous row's device group. Only adjacent rows are
                    ' compared, so rows of one group that are not next to each other get a second
                    ' heading.
                    Dim strTemp As String = ""
                    Dim intCounter As Integer = 0
                    ' Datensätze durchlaufen
                    For Each dtRow As DataRow In dtRows
                        ' Sensoren ohne Geräte überspringen (optional)
                        ' Wichtig: Keine ID = 0 --> Sensor ohne Geräte setzen wir auf 0
                        If Nz(dtRow!GeräteGrID, 0) = 0 Then
                        Else
                            ' Definiere DBNullable Variablen zuerst global und frage im Detail dann ggf. ab und überschreibe Variable
                            Dim lngTeleEinsatzTypID As Integer = Nz(dtRow!TeleEinsatzTypID, 0)
                            ' NULL fields are read as 0 or "", so the comparisons below need no
                            ' DBNull checks.
                            Dim strGerätegruppe As String = Nz(dtRow!Gerätegruppe, "")
                            Dim strKennzeichen As String = Nz(dtRow!Kennzeichen, "")
                            Dim strBeschreibung As String = Nz(dtRow!Beschreibung, "")
                            ' Pflug von Aufmass (Telematik ?!?) ausschliessen
                            If lngTeleEinsatzTypID = 2 AndAlso strGerätegruppe = "Pflug" Then
                                Continue For
                            End If
                            ' Gerätegruppe füllen, falls leer und Kennzeichen leer
                            If strGerätegruppe = "" AndAlso strKennzeichen = "" Then
                                ' A row with neither group nor Kennzeichen is listed under
                                ' "Unbekanntes Gerät", while a row with only a Kennzeichen keeps
                                ' an empty group name.
                                strGerätegruppe = "Unbekanntes Gerät"
                            End If
                            ' Werte für Sensordaten aufbereiten
                            Dim strSensordaten As String = ""
                            Dim strSensordaten_Unit As String = ""
                            Dim strSensorWertInterpretation As String = Nz(dtRow!SensorWertInterpretation, "")
                            ' Status rows put the interpretation where the unit goes and print no
                            ' value, so an interpretation "aktiv" gives "Status:  aktiv" with two
                            ' spaces. Other rows print the interpretation alone if present,
                            ' otherwise SensorWert plus Einheit, e.g. "Temperatur: 3 °C".
                            If strBeschreibung = "Status" Then
                                strSensordaten_Unit = strSensorWertInterpretation
                            Else
                                If Not strSensorWertInterpretation = "" Then
                                    strSensordaten = strSensorWertInterpretation
                                Else
                                    strSensordaten = Nz(dtRow!SensorWert, "")
                                    strSensordaten_Unit = Nz(dtRow!Einheit, "")
                                End If
                            End If
                            ' Text bilden
                            Dim strTextNext As String = strBeschreibung & ": " & strSensordaten
                            If Not strSensordaten_Unit = "" Then
                                strTextNext &= " " & strSensordaten_Unit
                            End If
                            ' Trenner und Gerätename hinzufügen, sofern neuer Gerätenname dran ist
                            If strTemp <> strGerätegruppe Then
                                ' Trim removes the outer spaces, so an empty Trenner yields just
                                ' the upper-case group name, while the default gives e.g. "▪
                                ' STREUER ▪". Two AppendLine calls end the previous line and add a
                                ' blank one before every heading except the first.
                                Dim strTrenner As String = (Trenner & " " & strGerätegruppe.ToUpper & " " & Trenner).Trim
                                If intCounter > 0 Then
                                    sb.AppendLine()
                                    sb.AppendLine()
                                End If
                                sb.AppendLine(strTrenner)
                                sb.Append(strTextNext)
                            Else
                                If intCounter > 0 Then
                                    ' Inside a group, a line break goes before each further line,
                                    ' so the text does not end with a newline.
                                    sb.AppendLine()
                                End If
                                sb.Append(strTextNext)
                            End If
                            strTemp = strGerätegruppe
                            intCounter += 1
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try

        ' Falls keine Sensoren vorhanden sind, "Status: aktiv" eintragen
        If sb.Length = 0 AndAlso Not Einsatztyp = "" AndAlso Einsatztyp.IndexOf("kontroll", StringComparison.OrdinalIgnoreCase) < 0 Then
            ' The fallback applies only when no text was built and Einsatztyp is given without
            ' "kontroll" in any letter case. For Einsatztyp "Räumen" it returns "▪ RÄUMEN ▪" and a
            ' line "Status:  aktiv" with two spaces.
            Return Trenner & " " & Einsatztyp.ToUpper & " " & Trenner & vbNewLine & "Status: " & " aktiv"
        Else
            Return sb.ToString()
        End If

    End Function

    ''' <summary>
    ''' Runs the stored procedure on an already open connection. Any error, including one from a
    ''' closed connection, is swallowed.
    ''' </summary>
    Public Shared Sub UpdateTeleEinsatz_AliasStreets(Conn_SQL As SqlClient.SqlConnection)
        Try
            '' Die Alias-Strasse ggf. berichtigen und aktualisieren.

            Dim SQL = "EXEC tele_update_tblTeleEinsatz_setStreetStringWithAliasForUnprocessedIds"

            Using cmd As New SqlClient.SqlCommand(SQL, Conn_SQL)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' führt Prozedur zur Aktualisierung fehlender Auftragscodes durch
    ''' </summary>
    ''' <param name="SQLConn"></param>
    Public Shared Sub UpdateTele_ProbNr(SQLConn As SqlClient.SqlConnection)
        ' Runs the stored procedure once on an already open connection, and failures are ignored
        ' without notice.
        Try
            Dim SQL = "EXECUTE [dbo].[Tele_Check_MissingProbNr]"

            Using Cmd As New SqlClient.SqlCommand(SQL, SQLConn)
                Cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' führt Prozedur zur Aktualisierung fehlender Materiallieferzeiten (NZ-Abschnitte) durch
    ''' </summary>
    Public Shared Sub UpdateTele_NZ(Year As Long, ClientID As Long, SQLConn As SqlClient.SqlConnection)
        Try

            ' The procedure's @ClientID and @Year parameters are bound by name to command
            ' parameters of the same names, both passed as Long. Errors are swallowed.
            Dim SQL = "EXECUTE dbo.tele_Check_NZAbschnitt @ClientID = @ClientID, @Year =@Year"
            Using Cmd As New SqlClient.SqlCommand(SQL, SQLConn)
                Cmd.Parameters.AddWithValue("@Year", Year)
                Cmd.Parameters.AddWithValue("@ClientID", ClientID)
                Cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception

        End Try

    End Sub

End Class
