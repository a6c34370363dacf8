' Keeps register objects and their control history in SQL Server, with an OleDb path for an Access
' file in the next-visit and field-identity code. A control is one tblObjectKontrolle row tagged
' with a generation number. Its field values live in tblObjectKontrollDetail rows that are reused
' for an equal field and value, and tblObjectKontrollRelation links the two, with isActual marking
' each field's current link. Readers flatten their results into "column|value" strings for the
' caller to split. SaveKatasterKontrolle stores a next visit date supplied by its caller, which
' GetNextVisitDate can derive from filter rules, and CreateTaskFromKataster reads only controls of
' the object's current generation.
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Shared helpers for the object register. They create, soft-delete and restore objects, record
''' controls as generations with shared detail values, compute the next visit date and turn controls
''' into work orders. Most methods open Conn_SQL when it is closed, and close it again
''' only in that case.
''' </summary>
Public Class Kataster
    ''' <summary>
    ''' Inserts a new object at generation 1, with firstDate and NextVisitDate set to the server's
    ''' current time, deleteUserID 0 and empty Sonstiges and RowCheckSum. It returns the ObjectID
    ''' taken from the OUTPUT clause. Any exception from SQL.GetSingleLongFromSQL yields 0, so
    ''' callers read 0 as "no object created".
    ''' </summary>
    Public Overloads Shared Function CreateObject(ByVal lngExtObjID As Long, ByVal intObjArtID As Integer, ByVal lngNKAbschnittID As Long, ByVal intObjKatasterID As Integer, ByVal dblKilometer As Double, ByVal dblLaenge As Double, ByVal dblBreite As Double, ByVal GPSString As String, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim strSQL As String = "INSERT INTO dbo.tblObject(ActualGeneration, RowCheckSum, deleteDate, externObjectID, ObjectArtID, ObjectKatasterID, firstDate, NextVisitDate, "
        strSQL += " Sonstiges, Kilometer, Laenge, Breite, Hoch, NKAbschnittID, Rechts, deleteUserID, GPSString, MarkerArt)"
        strSQL += " OUTPUT Inserted.ObjectID"
        ' Double.ToString follows the current culture, so a German culture gives 12,5; replacing
        ' the comma yields 12.5, which SQL Server reads as a decimal literal. Only the GPS text is
        ' quoted, with its single quotes doubled. The IDs go in as bare digits.
        strSQL += " VALUES(1, N'', null, " & lngExtObjID & ", " & intObjArtID & ", " & intObjKatasterID & ", GETDATE(), " & _
        " GETDATE(), N'', " & Replace(dblKilometer.ToString, ",", ".") & ", " & Replace(dblLaenge.ToString, ",", ".") & ", " & _
        Replace(dblBreite.ToString, ",", ".") & ", null, " & lngNKAbschnittID & ", null, 0, '" & Replace(GPSString, "'", "''") & "', null);"
        Try
            Return SQL.GetSingleLongFromSQL(strSQL, Conn_SQL, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Soft delete: the row stays and records who deleted it and when. GetMaxExternObjectID and
    ''' GetMaxObjectID count only rows whose deleteUserID is null or 0, so a deleted object no
    ''' longer raises those maxima.
    ''' </summary>
    Public Overloads Shared Sub DeleteObject(ByVal lngObjectID As Long, ByVal lngUserID As Long, ByVal Conn_SQL As SqlClient.SqlConnection)
        SQL.ExecuteSQLString("UPDATE dbo.tblObject SET deleteUserID = " & lngUserID & ", deleteDate = GETDATE() WHERE ObjectID = " & lngObjectID & "", Conn_SQL, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Undoes DeleteObject by clearing deleteDate and writing deleteUserID 0, the same value
    ''' CreateObject gives a new object. The control history is not touched.
    ''' </summary>
    Public Overloads Shared Sub RestoreObject(ByVal lngObjectID As Long, ByVal Conn_SQL As SqlClient.SqlConnection)
        SQL.ExecuteSQLString("UPDATE dbo.tblObject SET deleteUserID = 0, deleteDate = Null WHERE ObjectID = " & lngObjectID & "", Conn_SQL, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Runs the stored procedure KatasterFlexi_Update for one object. The connection is closed
    ''' afterwards only when this method opened it. A connection that cannot be opened ends the call
    ''' without action.
    ''' </summary>
    Public Shared Sub RefreshKatasterFlexiTable(ByVal lngObjectID As Long, ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim closeNeeded As Boolean
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Exit Sub
            End Try
        End If
        ' Errors from the stored procedure end in the empty Catch, so the caller gets no sign of
        ' whether the flexi data was refreshed. The Finally still closes a connection opened
        ' above.
        Try
            Using cmDdlPeriod As New SqlCommand("KatasterFlexi_Update", Conn_SQL)
                ' The parameter name has to match the one declared by KatasterFlexi_Update. The
                ' object ID is passed as a Long.
                cmDdlPeriod.Parameters.AddWithValue("@intObjectID", lngObjectID)
                cmDdlPeriod.CommandType = CommandType.StoredProcedure
                cmDdlPeriod.ExecuteNonQuery()
            End Using
        Catch ex As Exception

        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Records one control in a fixed order: an optional generation bump, the control row, a
    ''' snapshot of the current active relations, one shared detail row and relation per changed
    ''' value, and finally the object's NextVisitDate. No transaction spans these steps. An
    ''' exception stops the remaining steps, and the Catch leaves the rows already written in place.
    ''' Each ListChangeValues entry has the form "FieldID|Value".
    ''' </summary>
    Public Overloads Shared Sub SaveKatasterKontrolle(ByVal lngObjectID As Long, ByVal lngObjectKontrollArtID As Long, ByVal datKontrollDate As Date, ByVal datNextKontrollDate As Date, ByVal strPersNr As String, ByVal ListChangeValues As List(Of String), _
                                  ByVal boolAddGeneration As Boolean, ByVal lngClientID As Long, ByVal lngUserID As Long, ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim closeNeeded As Boolean
        Dim strSQL As String
        Dim cmSelect As New SqlClient.SqlCommand
        ' A connection that cannot be opened ends the call before anything is written.
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
                cmSelect.Connection = Conn_SQL
            Catch ex As Exception
                Exit Sub
            End Try
        End If
        Try
            Dim lngGeneration As Long
            Dim lngObjectKontrolleID As Long
            Dim lngObjectKontrollDetailID As Long
            Dim oldGeneration As Long
            Dim oldObjectKontrollDetailID As Long
            Dim lngFieldID As Long
            Dim strFieldValue As String
            Dim dctOldFieldIdentities As Dictionary(Of Integer, (Integer, Integer))

            ' Incrementing through UPDATE with OUTPUT reads the new value in the same statement.
            ' Example: ActualGeneration 3 becomes 4, and the control is stored as generation 4.
            ' Without boolAddGeneration the object is left as it is and the control is written as
            ' generation 1, matching the ActualGeneration of 1 that CreateObject gives a new
            ' object.
            If boolAddGeneration Then
                strSQL = "UPDATE dbo.tblObject SET ActualGeneration = ActualGeneration +1 OUTPUT Inserted.ActualGeneration WHERE ObjectID = " & lngObjectID & ""
                lngGeneration = SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0)
            Else
                lngGeneration = 1
            End If

            ' The control row must exist first, because every relation inserted in the loop refers
            ' to its ObjectKontrollID.
            lngObjectKontrolleID = CreateObjectKontrolle(lngObjectID, lngObjectKontrollArtID, datKontrollDate, strPersNr, lngGeneration, lngClientID, lngUserID, Conn_SQL)
            ' The active relations are read once, before any new detail is inserted, so the
            ' relations created in the loop are never taken for old ones. When a field has several
            ' active rows, the last row read wins. An object without active rows yet (its first
            ' control) gives Nothing, read as no rows.
            dctOldFieldIdentities = New Dictionary(Of Integer, (Integer, Integer))
            strSQL = "SELECT ObjectKontrollFieldID, tblObjectKontrollRelation.ObjectkontrollDetailID, ObjectKontrollID FROM dbo.tblObjectKontrollDetail " &
                     "INNER JOIN dbo.tblObjectKontrollRelation ON tblObjectKontrollRelation.ObjectkontrollDetailID=tblObjectKontrollDetail.ObjectKontrollDetailID " &
                     "WHERE isActual=1 AND ObjectKontrollID IN (SELECT ObjectKontrollID FROM dbo.tblObjectKontrolle WHERE ObjectID=" & lngObjectID & ");"
            For Each tupDetail In If(SQL.GetValuesFromSQL(strSQL, Conn_SQL, 0), New List(Of Object))
                ' The key is the field ID. The tuple holds the active detail ID first and the ID
                ' of the control that detail belongs to second.
                dctOldFieldIdentities(tupDetail.itemArray(0)) = (tupDetail.itemArray(1), tupDetail.itemArray(2))
            Next
            ' Split cuts at every "|" and only the first two parts are used, so a value that
            ' itself contains "|" is stored only up to that character. An entry without "|" or
            ' with a non-numeric field ID throws, which ends the save in the Catch.
            For Each strEntry As String In ListChangeValues
                Dim ValueArray() As String = strEntry.Split("|")
                lngFieldID = ValueArray(0)
                strFieldValue = ValueArray(1)

                ' Despite their names, oldGeneration receives the old detail ID and
                ' oldObjectKontrollDetailID receives the old control ID.
                ' createObjectKontrollRelation takes the old control ID before the old detail ID,
                ' so the call below places each value where its UPDATE needs it. A field without
                ' an active row gets 0 and 0, which makes that method skip the UPDATE.
                If dctOldFieldIdentities.ContainsKey(lngFieldID) Then
                    oldGeneration = dctOldFieldIdentities.Item(lngFieldID).Item1
                    oldObjectKontrollDetailID = dctOldFieldIdentities.Item(lngFieldID).Item2
                Else
                    oldGeneration = 0
                    oldObjectKontrollDetailID = 0
                End If
                ' An equal field and value give back the existing detail row, so an unchanged
                ' value links the new control to the same detail ID as before.
                lngObjectKontrollDetailID = CreateObjectKontrollDetail(lngFieldID, strFieldValue, Conn_SQL)
                createObjectKontrollRelation(lngObjectKontrolleID, lngObjectKontrollDetailID, strPersNr, oldObjectKontrollDetailID, oldGeneration, Conn_SQL)
            Next

            ' The date is written as text produced by Functions.FormatDateToSQLDate. It is taken
            ' from the caller; nothing in this method computes it.
            strSQL = "UPDATE dbo.tblObject SET NextVisitDate = '" & Functions.FormatDateToSQLDate(datNextKontrollDate) & "' WHERE ObjectID = " & lngObjectID & ""
            SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)

        Catch ex As Exception

        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds one batch and sends it in a single ExecuteSQLString call. When an old control ID is
    ''' given, its link to the old detail is first set to isActual 0 and isMobile 0; then a new link
    ''' with isActual 1 and isMobile 0 is inserted. Example: old control 17 with detail 40 and new
    ''' control 25 with detail 41 give the UPDATE for (17, 40) followed by the INSERT of (25, 41).
    ''' </summary>
    Public Shared Sub createObjectKontrollRelation(ByVal lngObjectKonrollID As Long, ByVal lngObjectKontrollDetailID As Long _
         , ByVal strPersNr As String, ByVal lngOldObjectKontrollID As Long _
          , ByVal lngOldObjectKontrollDetailID As Long, ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim strSQL As String
        strSQL = ""
        ' With an old control ID of 0 there is nothing to retire, and only the INSERT runs. The
        ' leading space of the INSERT text keeps the batch valid in both cases.
        If Not lngOldObjectKontrollID = 0 Then
            strSQL = "UPDATE tblObjectKontrollRelation SET isActual = 0, isMobile = 0 WHERE ObjectKontrollID = " &
                       lngOldObjectKontrollID & " AND ObjectKontrollDetailID = " & lngOldObjectKontrollDetailID & ";"
        End If

        strSQL += " INSERT INTO [tblObjectKontrollRelation] (ObjectKontrollID, " &
                 "ObjectKontrollDetailID, isActual, isMobile) SELECT " & lngObjectKonrollID & " As ObjectKontrollID, " &
                 "" & lngObjectKontrollDetailID & " As ObjectKontrollDetailID, 1 AS isActual, 0 AS isMobile "

        SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Get-or-create for one field value. The IF EXISTS branch returns the ID of the existing row
    ''' with the same field and value; the ELSE branch inserts a row and returns its new ID through
    ''' OUTPUT. Either way the batch yields one ID column. Example: a second control that stores
    ''' "gut" for field 12 reuses the detail row the first one created.
    ''' </summary>
    Public Shared Function CreateObjectKontrollDetail(ByVal lngObjectKontrollFieldID As Long, ByVal strFieldValue As String, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        ' The quotes are doubled once, and the same escaped text is used in both comparisons and
        ' in the insert. A value containing an apostrophe therefore matches the row an earlier
        ' call stored for it.
        strFieldValue = Replace(strFieldValue, "'", "''")
        Dim strSQL As String = "IF EXISTS (SELECT ObjectKontrollDetailID FROM dbo.tblObjectKontrollDetail WHERE ObjectKontrollFieldID = " & lngObjectKontrollFieldID & " AND Value = '" & strFieldValue & "')"
        strSQL += " SELECT ObjectKontrollDetailID FROM dbo.tblObjectKontrollDetail WHERE ObjectKontrollFieldID = " & lngObjectKontrollFieldID & " AND Value = '" & strFieldValue & "'"
        strSQL += " ELSE"
        strSQL += " INSERT INTO dbo.tblObjectKontrollDetail(Value, ObjectKontrollFieldID)"
        strSQL += " OUTPUT Inserted.ObjectKontrollDetailID"
        strSQL += " VALUES(N'" & strFieldValue & "', " & lngObjectKontrollFieldID & ");"
        Return SQL.GetSingleLongFromSQL(strSQL, Conn_SQL, 0)
    End Function
    ''' <summary>
    ''' Chooses createUserID from strPersNr: "Ersterfassung" gives -1 and "Mobile" gives -2.
    ''' Anything else takes lngUserID or, when that is 0, the ID GetValues.GetUserID returns for the
    ''' account running the process. Example: strPersNr "0" with lngUserID 12 stores 12. The row
    ''' starts with fromMobile 0, AuftragsErinnID 0 and X and Y at 0.0, and CreateTaskFromKataster
    ''' later sets AuftragsErinnID. The new ObjectKontrollID comes back from the OUTPUT clause.
    ''' </summary>
    Public Shared Function CreateObjectKontrolle(ByVal lngObjectID As Long, ByVal lngObjectKontrollArtID As Long, ByVal datKontrolle As Date, ByVal strPersNr As String, ByVal lngGeneration As Long, ByVal lngClientID As Long, lngUserID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim lngOrigUserID As Long
        If strPersNr = "Ersterfassung" Then
            lngOrigUserID = -1
        ElseIf strPersNr = "Mobile" Then
            lngOrigUserID = -2
        Else
            If lngUserID = 0 Then
                lngOrigUserID = GetValues.GetUserID(System.Environment.UserName, lngClientID, Conn_SQL)
            Else
                lngOrigUserID = lngUserID
            End If
        End If

        Dim strSQL As String = "INSERT INTO dbo.tblObjectKontrolle(createDate, Generation, ObjectKontrollArtID, ObjectKontrollSonstiges, "
        strSQL += " KontrollDatum, ObjectID, createUserID, PersNr, fromMobile, AuftragsErinnID, Y, X)"
        strSQL += " OUTPUT Inserted.ObjectKontrollID"
        ' PersNr is stored as quoted text with its single quotes doubled. The control date goes
        ' through Functions.FormatDateToSQLDate, while createDate is the server's current time.
        strSQL += " VALUES(GETDATE(), " & lngGeneration & ", " & lngObjectKontrollArtID & ", " & _
        "N'', '" & Functions.FormatDateToSQLDate(datKontrolle) & "', " & _
        lngObjectID & ", " & lngOrigUserID & ", " & "'" & Replace(strPersNr, "'", "''") & "', 0, 0, 0.0, 0.0)"

        Return SQL.GetSingleLongFromSQL(strSQL, Conn_SQL, 0)
    End Function
    ''' <summary>
    ''' Returns the object's row from the per-client flexi view as "column|value" strings, followed
    ''' by one "MarkerArt|value" entry read from tblObject. If the view holds several rows for the
    ''' object, their columns follow one another in the list. Nothing comes back when the connection
    ''' cannot be opened or either query fails. An object absent from the view gives only the
    ''' MarkerArt entry, or an empty list when tblObject has no row either.
    ''' </summary>
    Public Overloads Shared Function GetSingleKatasterValues_ActGeneration(ByVal Katastername As String, ByVal ClientID As Long, ByVal ObjectID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As List(Of String)
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return Nothing
            End Try
        End If
        Dim strValueList As New List(Of String)
        Try
            ' The view name is built from the register name and client ID and bracketed through
            ' QuoteName, because an identifier cannot be passed as a parameter. Example: "Baum"
            ' and client 5 give [vw_FlexiBaum_5]. A name that matches no view makes ExecuteReader
            ' throw, and the outer Catch returns Nothing.
            Dim strSQL As String = "SELECT *
            FROM " & QuoteName("vw_Flexi" & Katastername & "_" & ClientID) & " WHERE ObjectID=@ObjectID"
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    While dr.Read
                        For i As Integer = 0 To dr.FieldCount - 1
                            strValueList.Add(dr.GetName(i) & "|" & dr.GetValue(i))
                        Next
                    End While
                End Using
            End Using
            ' The inner Catch also returns Nothing, so values already read from the view are
            ' discarded when the MarkerArt read fails.
            Try
                strSQL = "SELECT MarkerArt FROM tblObject WHERE ObjectID=@ObjectID"
                Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                    cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.Read Then
                            strValueList.Add(dr.GetName(0) & "|" & dr.GetValue(0))
                        End If
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try

            Return strValueList
        Catch ex As Exception
            Return Nothing
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Liest aus der tblObject die Spalte MarkerArt
    ''' des Objekts aus. Kann als Icon-Typ in der Kartenübersicht
    ''' verwendet werden.
    ''' </summary>
    ''' <param name="ObjectID"></param>
    ''' <param name="Conn_SQL"></param>
    ''' <returns></returns>
    Public Overloads Shared Function GetMarkerArt(ObjectID As Long, Conn_SQL As SqlClient.SqlConnection) As Object
        ' The default 1 is returned when the object has no row, when MarkerArt is null (through
        ' Functions.Nz) or on any exception. The connection is used as given, so it must already
        ' be open; a closed one throws inside the Try and also yields 1. A value outside the Byte
        ' range fails the conversion and leaves the default in place.
        Dim intMarkerArt As Byte = 1
        Try
            Dim strSQL As String = "SELECT MarkerArt FROM tblObject WHERE ObjectID=@ObjectID"
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        intMarkerArt = Functions.Nz(dr("MarkerArt"), 1)
                    End If
                End Using
            End Using
        Catch ex As Exception

        End Try
        Return intMarkerArt
    End Function
    ''' <summary>
    ''' Rebuilds the object as it stood at a given generation. The first query returns header data
    ''' for the control of exactly that generation, joined with sections, personnel of the control's
    ''' year and the two field-value lookups, all restricted to the client. The second query finds,
    ''' for each field, the highest generation up to the requested one in which the field was
    ''' linked, and reads that control's value. Example: field 12 set in generations 1 and 3 and
    ''' field 15 set only in 2 give, for generation 2, field 12 from generation 1 and field 15 from
    ''' generation 2.
    ''' </summary>
    Public Overloads Shared Function GetSingleKatasterValues_AllGeneration(ByVal Katastername As String, ByVal ClientID As Long, ByVal ObjectID As Long, ByVal Generation As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As List(Of String)
        Dim closeNeeded As Boolean = False
        Dim strValueList As New List(Of String)
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return Nothing
            End Try
        End If
        ' The column order here sets the output order. The field entries are inserted right after
        ' the deleteUserID column, and the later columns follow them.
        Dim strSQL As String = "SELECT obj.ObjectID, obj.externObjectID, Persdata.ClientID, nkA.Abschnitt, obj.ActualGeneration, obj.NextVisitDate, Kontrolle.Generation, Kontrolle.KontrollDatum, Persdata.Name+', '+Persdata.Vorname AS Name, FieldVKontrollArt.FieldValue AS KontrollArt, FieldVObjArt.FieldValue AS ObjectArt, obj.Kilometer, obj.deleteUserID, obj.Laenge, obj.Breite, obj.Rechts, obj.Hoch, obj.GPSString, obj.MarkerArt"
        strSQL += " FROM dbo.[tbl NK Abschnitte] AS nkA"
        strSQL += " INNER JOIN dbo.tblObjectKontrolle AS Kontrolle"
        strSQL += " INNER JOIN dbo.tblObject AS obj ON Kontrolle.ObjectID=obj.ObjectID ON nkA.NKAbschnittID=obj.NKAbschnittID"
        strSQL += " LEFT JOIN dbo.[tbl Personaldaten] AS Persdata ON Persdata.[Pers Nr]=Kontrolle.PersNr AND Persdata.Year=YEAR(Kontrolle.KontrollDatum)"
        strSQL += " INNER JOIN dbo.tblFieldValue AS FieldVKontrollArt ON Kontrolle.ObjectKontrollArtID=FieldVKontrollArt.FieldValueID"
        strSQL += " INNER JOIN dbo.tblFieldValue AS FieldVObjArt ON obj.ObjectArtID=FieldVObjArt.FieldIdentity"
        strSQL += " WHERE obj.ObjectID=@ObjectID AND Persdata.ClientID=@ClientID AND nkA.ClientID=@ClientID AND FieldVKontrollArt.ClientID=@ClientID AND FieldVObjArt.ClientID=@ClientID AND FieldVObjArt.[Group]='" & _
                        Replace(Katastername, "'", "''") & "|ObjectArt' AND Kontrolle.Generation=@Generation;"
        Dim strFieldsSQL As String = "SELECT tblObjectKontrollDetail.ObjectKontrollFieldID, tblObjectKontrollDetail.Value"
        strFieldsSQL += " FROM(SELECT MAX(tblObjectKontrolle.Generation) AS MaxGen, tblObjectKontrollDetail.ObjectKontrollFieldID"
        strFieldsSQL += " FROM dbo.tblObjectKontrolle"
        strFieldsSQL += " INNER JOIN dbo.tblObjectKontrollRelation ON tblObjectKontrollRelation.ObjectKontrollID=tblObjectKontrolle.ObjectKontrollID"
        strFieldsSQL += " INNER JOIN dbo.tblObjectKontrollDetail ON tblObjectKontrollDetail.ObjectKontrollDetailID=tblObjectKontrollRelation.ObjectkontrollDetailID"
        strFieldsSQL += " WHERE tblObjectKontrolle.ObjectID=@ObjectID AND tblObjectKontrolle.Generation<=@Generation"
        strFieldsSQL += " GROUP BY tblObjectKontrollDetail.ObjectKontrollFieldID) AS maxGenField"
        strFieldsSQL += " INNER JOIN dbo.tblObjectKontrolle ON maxGenField.MaxGen=Generation"
        strFieldsSQL += " INNER JOIN dbo.tblObjectKontrollRelation ON tblObjectKontrollRelation.ObjectKontrollID=tblObjectKontrolle.ObjectKontrollID"
        strFieldsSQL += " INNER JOIN dbo.tblObjectKontrollDetail ON tblObjectKontrollDetail.ObjectKontrollDetailID=tblObjectKontrollRelation.ObjectkontrollDetailID AND tblObjectKontrollDetail.ObjectKontrollFieldID=maxGenField.ObjectKontrollFieldID"
        strFieldsSQL += " WHERE tblObjectKontrolle.ObjectID=@ObjectID"
        strFieldsSQL += " ORDER BY maxGenField.ObjectKontrollFieldID;"
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim drFields As SqlClient.SqlDataReader = Nothing
        Try
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                cm.Parameters.AddWithValue("@Generation", Generation)
                ' Both readers stay open on the same connection at once. SQL Server allows this
                ' only when the connection has MultipleActiveResultSets enabled; otherwise the
                ' second ExecuteReader throws and the method returns Nothing.
                dr = cm.ExecuteReader
            End Using
            Using cm As New SqlClient.SqlCommand(strFieldsSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                cm.Parameters.AddWithValue("@Generation", Generation)
                drFields = cm.ExecuteReader
            End Using
            ' Only the first header row is used. If no control has the requested generation, the
            ' list stays empty and the field values are never read.
            If dr.Read Then
                For i As Integer = 0 To dr.FieldCount - 1
                    strValueList.Add(dr.GetName(i) & "|" & dr.GetValue(i))
                    If dr.GetName(i) = "deleteUserID" Then
                        While drFields.Read
                            ' Boolean texts in German or English are shown as "nein" or "ja",
                            ' nulls become empty and other values pass through. Every key gets the
                            ' prefix "ID". Example: field 7 holding "Wahr" gives "ID7|ja".
                            Dim strDeleted As String = Functions.Nz(drFields.GetValue(1), "")
                            If strDeleted = "Falsch" Or strDeleted = "False" Then
                                strValueList.Add("ID" & drFields.GetValue(0) & "|nein")
                            ElseIf strDeleted = "Wahr" Or strDeleted = "True" Then
                                strValueList.Add("ID" & drFields.GetValue(0) & "|ja")
                            Else
                                strValueList.Add("ID" & drFields.GetValue(0) & "|" & strDeleted)
                            End If
                        End While
                    End If
                Next
            End If
            dr.Close()
            drFields.Close()
            Return strValueList

        Catch ex As Exception
            Return Nothing
        Finally
            If dr IsNot Nothing Then dr.Close()
            If drFields IsNot Nothing Then drFields.Close()
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns every row of the client's flexi view, each extended with the position and marker
    ''' columns of tblObject, flattened into one list of "column|value" strings. Each row adds
    ''' FieldCount entries in column order, so the caller must cut the list into rows by that count.
    ''' The LEFT OUTER JOIN keeps view rows whose object is absent from tblObject, with empty extra
    ''' columns.
    ''' </summary>
    Public Overloads Shared Function GetAllKatasterValues_ActGeneration(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As List(Of String)
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return Nothing
            End Try
        End If
        Dim strFlexiView As String = QuoteName("vw_Flexi" & Katastername & "_" & ClientID)
        ' The bracketed view name is computed once and used for the column list, the FROM clause
        ' and the join condition.
        Dim strSQL As String = "SELECT " & strFlexiView & ".*, tblObject.Laenge, tblObject.Breite, tblObject.Rechts, tblObject.Hoch, tblObject.GPSString, tblObject.MarkerArt
        FROM " & strFlexiView & " LEFT OUTER JOIN
        tblObject ON " & strFlexiView & ".ObjectID = tblObject.ObjectID"
        Try
            Dim strValueList As New List(Of String)
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    While dr.Read
                        For i As Integer = 0 To dr.FieldCount - 1
                            strValueList.Add(dr.GetName(i) & "|" & dr.GetValue(i))
                        Next
                    End While
                End Using
            End Using
            Return strValueList
        Catch

        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
        ' Reached only through the Catch, since a successful read returns inside the Try. Nothing
        ' signals a failed query.
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the ObjectKatasterID of the register whose kontroll fields carry this name for the
    ''' client, or 0 when nothing matches or the query fails. GROUP BY folds the many field rows of
    ''' one register into one row. If the name belongs to several registers, the query has no ORDER
    ''' BY, so which row comes first is not fixed.
    ''' </summary>
    Public Overloads Shared Function GetObjectKatasterID(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT tblObjectKataster.ObjectKatasterStandardID, tblObjectKataster.ObjectKatasterID
        FROM tblObjectServerKontrollField INNER JOIN tblObjectKataster ON (tblObjectServerKontrollField.ClientID = tblObjectKataster.ClientID) AND (tblObjectServerKontrollField.ObjectKatasterStandardID = tblObjectKataster.ObjectKatasterStandardID)
        WHERE (((tblObjectServerKontrollField.KatasterName)=@Katastername) AND ((tblObjectServerKontrollField.ClientID)=@ClientID))
        GROUP BY tblObjectKataster.ObjectKatasterStandardID, tblObjectKataster.ObjectKatasterID"
        Try
            Dim lngObjectKatasterID As Long
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@Katastername", Katastername)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngObjectKatasterID = dr.GetValue(1)
                    End If
                End Using
            End Using
            Return lngObjectKatasterID
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs the same query as GetObjectKatasterID but returns the first column, the
    ''' ObjectKatasterStandardID. The same rules for 0 and for row order apply.
    ''' </summary>
    Public Overloads Shared Function GetObjectKatasterStandardID(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT tblObjectKataster.ObjectKatasterStandardID, tblObjectKataster.ObjectKatasterID
        FROM tblObjectServerKontrollField INNER JOIN tblObjectKataster ON (tblObjectServerKontrollField.ClientID = tblObjectKataster.ClientID) AND (tblObjectServerKontrollField.ObjectKatasterStandardID = tblObjectKataster.ObjectKatasterStandardID)
        WHERE (((tblObjectServerKontrollField.KatasterName)=@Katastername) AND ((tblObjectServerKontrollField.ClientID)=@ClientID))
        GROUP BY tblObjectKataster.ObjectKatasterStandardID, tblObjectKataster.ObjectKatasterID"
        Try
            Dim lngObjectKatasterID As Long
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@Katastername", Katastername)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngObjectKatasterID = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return lngObjectKatasterID
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Creates a placeholder object for a register and gives it an initial control. It takes the
    ''' smallest object type identity from group "&lt;name&gt;|ObjectArt", any non-deleted section
    ''' of the client and all-zero coordinates. It then optionally marks the object deleted and
    ''' stores a first control of the kind named "Ersterfassung" from group
    ''' "Kataster_&lt;name&gt;|Kontrollart". The queries run on SQLConn as given, so it must already
    ''' be open. KatasterStandardID reaches the ObjectKatasterID column through CreateObject.
    ''' </summary>
    Public Overloads Shared Sub AddDummyObject(ByVal KatasterStandardID As Long, ByVal strKatastername As String, ByVal ClientID As Long, ByVal UserID As Long, ByVal boolSetDelete As Boolean, SQLConn As SqlClient.SqlConnection)
        Dim strSQL As String = "Select MIN(FieldIdentity) as MinFromFieldIdentity
        FROM tblFieldValue
        WHERE ClientID = @ClientID AND [Group] = @Group"
        Dim lngObjArtID As Integer
        Using cm As New SqlCommand(strSQL, SQLConn)
            cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            cm.Parameters.AddWithValue("@Group", strKatastername & "|ObjectArt")
            Using dr As SqlDataReader = cm.ExecuteReader
                If dr.Read Then
                    ' MIN over no matching rows yields null, which Functions.Nz turns into 0. A
                    ' register without object types therefore still gets an object, with
                    ' ObjectArtID 0.
                    lngObjArtID = Functions.Nz(dr("MinFromFieldIdentity"), 0)
                End If
            End Using

        End Using
        ' TOP 1 without ORDER BY picks some non-deleted section, with no fixed choice. When there
        ' is none, the ID stays 0.
        strSQL = "Select TOP 1 NKAbschnittID
        FROM vw_NKAbschnitte
        WHERE ClientID = @ClientID AND IsDeleted = 0"
        Dim lngNKAbschnittID As Long
        Using cm As New SqlCommand(strSQL, SQLConn)
            cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            Using dr As SqlDataReader = cm.ExecuteReader
                If dr.Read Then
                    lngNKAbschnittID = dr("NKAbschnittID")
                End If
            End Using
        End Using
        ' The external ID, kilometre, length and width are 0 and the GPS text is empty. When
        ' CreateObject fails it returns 0, and the steps below then run with ObjectID 0.
        Dim lngObjectID As Long = CreateObject(0, lngObjArtID, lngNKAbschnittID, KatasterStandardID, 0, 0, 0, "", SQLConn)
        If boolSetDelete Then
            Dim UpdateDict As New Dictionary(Of String, String)
            ' Sets the same two fields DeleteObject sets, through SQL.UpdateTable on the row found
            ' by ObjectID. The timestamp comes from the client's clock (Now) rather than
            ' GETDATE().
            UpdateDict.Add("deleteDate", "'" & Functions.FormatDateToSQLDateTime(Now) & "'")
            UpdateDict.Add("deleteUserID", UserID)
            SQL.UpdateTable("tblObject", "ObjectID", lngObjectID, "", UpdateDict, SQLConn)
        End If
        Dim lngObjectKontrollArtID As Long
        strSQL = "Select FieldValueID 
        FROM tblFieldValue
        WHERE ClientID = @ClientID AND [Group] = @Group AND FieldValue='Ersterfassung'"
        Using cm As New SqlCommand(strSQL, SQLConn)
            cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            cm.Parameters.AddWithValue("@Group", "Kataster_" & strKatastername & "|Kontrollart")
            Using dr As SqlDataReader = cm.ExecuteReader
                If dr.Read Then
                    ' With no match the kind ID stays 0, and the control is still stored with that
                    ' value.
                    lngObjectKontrollArtID = dr("FieldValueID")
                End If
            End Using
        End Using
        ' PersNr "0" is neither "Ersterfassung" nor "Mobile", so CreateObjectKontrolle records
        ' UserID, or the process account's ID when UserID is 0. boolAddGeneration False writes
        ' generation 1, matching the new object's ActualGeneration. Both the control date and the
        ' next visit date are today.
        SaveKatasterKontrolle(lngObjectID, lngObjectKontrollArtID, Now.Date, Now.Date, "0", Nothing, False, ClientID, UserID, SQLConn)
    End Sub
    ''' <summary>
    ''' Returns the display text of one control kind of the register, or an empty string when the ID
    ''' is not in that group. On an open or query failure the Integer 0 is returned, which Visual
    ''' Basic converts to the String "0", so callers see "0" in those cases.
    ''' </summary>
    Public Overloads Shared Function GetKontrollart(ByVal Katastername As String, ByVal ClientID As Long, ByVal KontrollartID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As String
        Dim closeNeeded As Boolean = False
        Dim strKontrollart As String = ""
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        ' The register name is spliced into the group literal with its quotes doubled, while the
        ' client and kind IDs are parameters. Example: register "Baum" searches group
        ' 'Kataster_Baum|Kontrollart'.
        Dim strSQL As String = "SELECT FieldValueID, FieldValue
        FROM tblFieldValue
        WHERE [Group]='Kataster_" & Replace(Katastername, "'", "''") & "|Kontrollart' AND ClientID=@ClientID AND FieldValueID=@FieldValueID
        GROUP BY FieldValueID, FieldValue
        ORDER BY FieldValue"
        Try
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                cm.Parameters.AddWithValue("@FieldValueID", KontrollartID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        strKontrollart = dr.GetValue(1)
                    End If
                End Using
            End Using
            Return strKontrollart
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Finds the ID of the kind whose text is "Ersterfassung" in the register's control-kind group.
    ''' A result of 0 means no such entry, a closed connection that would not open, or a failed
    ''' query. If several IDs carry that text, the first row read wins.
    ''' </summary>
    Public Overloads Shared Function GetKontrollart_Ersterfassung(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim lngID As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT FieldValueID, FieldValue
        FROM tblFieldValue
        WHERE [Group]='Kataster_" & Replace(Katastername, "'", "''") & "|Kontrollart' AND ClientID=@ClientID AND FieldValue='Ersterfassung'
        GROUP BY FieldValueID, FieldValue
        ORDER BY FieldValue"
        Try
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngID = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return lngID
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns True when at least one kontroll field row of this register and client has
    ''' OwnEObjectID 1, the same flag RecalculateExternObjectIDs tests. Returning from inside the
    ''' Using blocks still runs the Finally, so a connection opened here is closed. False also
    ''' covers open and query failures.
    ''' </summary>
    Public Overloads Shared Function GetIsOwnObjectID(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Boolean
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return False
            End Try
        End If
        Dim strSQL As String = "SELECT OwnEObjectID
        FROM tblObjectServerKontrollField
        WHERE (ClientID = " & ClientID & ") AND (KatasterName = N'" & Replace(Katastername, "'", "''") & "') AND (OwnEObjectID = 1)"
        Try
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.HasRows Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        Catch
            Return False
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Proposes the next external ID: the highest externObjectID among non-deleted objects of the
    ''' register, plus 1. Example: a maximum of 41 gives 42. A register with no such objects
    ''' produces no group and so no row, giving 1. If all these objects have a null externObjectID,
    ''' the null cannot be converted to Long, the Catch runs and the result is 0, as for any
    ''' failure.
    ''' </summary>
    Public Overloads Shared Function GetMaxExternObjectID(ByVal lngObjectKasterID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT Max(tblObject.externObjectID) AS MaxvonexternObjectID
        FROM tblObject
        WHERE ((tblObject.deleteUserID) Is Null Or (tblObject.deleteUserID)=0)
        GROUP BY tblObject.ObjectKatasterID
        HAVING (((tblObject.ObjectKatasterID)=@ObjectKatasterID))"
        Try
            Dim lngID As Long
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKasterID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngID = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return lngID + 1
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Applies the scheme of GetMaxExternObjectID to ObjectID: the maximum ObjectID of non-deleted
    ''' objects in the register plus 1, 1 when there are none, and 0 on failure. CreateObject does
    ''' not supply an ObjectID, so the number computed here is not what an insert uses.
    ''' </summary>
    Public Overloads Shared Function GetMaxObjectID(ByVal lngObjectKasterID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT Max(tblObject.ObjectID) AS MaxvonObjectID
        FROM tblObject
        WHERE ((tblObject.deleteUserID) Is Null Or (tblObject.deleteUserID)=0)
        GROUP BY tblObject.ObjectKatasterID
        HAVING (((tblObject.ObjectKatasterID)=@ObjectKatasterID))"
        Try
            Dim lngID As Long
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKasterID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngID = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return lngID + 1
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads the colour entry (secondFieldValue) of the object type whose text equals Objectname in
    ''' the register's "&lt;name&gt;|ObjectArt" group. An empty string comes back on an open or
    ''' query failure. When no type matches, strColor is never assigned and Nothing is returned.
    ''' </summary>
    Public Overloads Shared Function GetObjectArtColor(ByVal Katastername As String, ByVal Objectname As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As String
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return ""
            End Try
        End If
        Dim strSQL As String = "SELECT secondFieldValue
        FROM tblFieldValue
        WHERE [Group]='" & Replace(Katastername, "'", "''") & "|ObjectArt' AND ClientID=@ClientID AND FieldValue=@FieldValue
        GROUP BY secondFieldValue"
        Try
            Dim strColor As String
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                cm.Parameters.AddWithValue("@FieldValue", Objectname)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        strColor = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return strColor
        Catch
            Return ""
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Access variant of GetMaxFieldIdentityObjectArt, working on tblFieldValue_MK over OleDb with
    ''' the client ID spliced into the text. The connection must already be open. MAX over an empty
    ''' group yields null, whose conversion to Long throws, so an empty group returns 0; a maximum
    ''' of 8 returns 9.
    ''' </summary>
    Public Overloads Shared Function GetMaxFieldIdentityObjectArt_MDB(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn As OleDb.OleDbConnection) As Long
        Dim lngID As Long
        Dim cm As OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim strSQL As String = "SELECT MAX(FieldIdentity) AS MaxvonFieldIdentity
        FROM tblFieldValue_MK
        WHERE [Group]='" & Replace(Katastername, "'", "''") & "|ObjectArt' AND ClientID=" & ClientID & ""
        cm = New OleDb.OleDbCommand(strSQL, Conn)
        Try
            dr = cm.ExecuteReader()
            ' An aggregate without GROUP BY returns exactly one row, so the loop body runs once.
            While dr.Read()
                lngID = dr.GetValue(0)
            End While
            dr.Close()
            cm.Dispose()
            Return lngID + 1
        Catch
            If dr IsNot Nothing Then dr.Close()
            cm.Dispose()
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the next free FieldIdentity for an object type of the register: MAX plus 1, so 8
    ''' gives 9. An empty group yields null, the conversion throws and 0 comes back, the same value
    ''' as for a closed connection that would not open.
    ''' </summary>
    Public Overloads Shared Function GetMaxFieldIdentityObjectArt(ByVal Katastername As String, ByVal ClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Return 0
            End Try
        End If
        Dim strSQL As String = "SELECT  MAX(FieldIdentity) AS MaxvonFieldIdentity
        FROM tblFieldValue
        WHERE [Group]='" & Replace(Katastername, "'", "''") & "|ObjectArt' AND ClientID=@ClientID"
        Try
            Dim lngID As Long
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        lngID = dr.GetValue(0)
                    End If
                End Using
            End Using
            Return lngID + 1
        Catch
            Return 0
        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns "Laenge|Breite" of the object, with null coordinates written as 0, or an empty
    ''' string when the object does not exist. There is neither a Try nor an opening step, so the
    ''' connection must be open and query errors reach the caller.
    ''' </summary>
    Public Overloads Shared Function GetGPSPositionFromObject(ByVal ObjectID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As String
        Dim strGPS As String = ""
        Dim strSQL As String = "SELECT Laenge, Breite
        FROM tblObject
        WHERE ObjectID=@ObjectID"
        Using cm As New SqlCommand(strSQL, Conn_SQL)
            cm.Parameters.AddWithValue("@ObjectID", ObjectID)
            Using dr As SqlDataReader = cm.ExecuteReader
                If dr.Read Then
                    strGPS = Functions.Nz(dr.GetValue(0), 0) & "|" & Functions.Nz(dr.GetValue(1), 0)
                End If
            End Using
        End Using
        Return strGPS
    End Function
    ''' <summary>
    ''' Turns the object's current control into a work order. It collects the field values of
    ''' controls whose generation equals ActualGeneration, builds one text from them, finds or
    ''' creates the category "&lt;register&gt;schäden", inserts a tblAuftragserinnerung row and
    ''' stores the new ID on the control. When the latest control generation is above 1, that
    ''' generation's photos and documents are attached through DragAndDrop.SaveMedia.
    ''' Auftraege.UpdateKostenstelle runs last. The new order ID is returned, or 0 when no order was
    ''' made.
    ''' </summary>
    Public Overloads Shared Function CreateTaskFromKataster(ByVal lngObjectID As Long, ByVal strKatastername As String, ByVal lngClientID As Long, ByVal lngUserID As Long, ByVal strUsername As String, ByVal strBackendPath As String, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Dim closeNeeded As Boolean = False
        Dim strQuery As String
        Dim strZustaendige As String
        Dim strAuftragsErinnDetails As String
        Dim strKatasterKategorie As String
        Dim strKatasterKategorieOl As String
        Dim strName As String
        Dim strStrassenID As String
        Dim strAuftraggeber As String
        Dim lngAuftragsErinnID As Long
        Dim ObjektName As String
        Dim datMerkDatum As Date
        Dim lngObjectKontrollID As Long
        Dim lngKatKontrID As Long
        Dim strSQL As String
        Dim strClientName As String
        Dim strPfad As String
        Dim objjpg As List(Of String)
        Dim strExt As String
        Dim intLoopCount As Integer = 0
        Dim lngGeneration As Long
        Dim cm As SqlCommand
        Dim strUnfallKM As Double = -1
        Dim lngKSID As Long = 0
        Dim strFirma As String
        Dim lngDokTyp As Long
        Dim datAuftragsdatum As Date
        Dim strKatNr As String = ""
        Dim dblLaenge As Double = 0
        Dim dblBreite As Double = 0
        Dim datum As String
        Dim betreiber As String
        Dim intLaenge As Long = 0
        Dim intBreite As Long = 0
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Exit Function
            End Try
        End If
        Try
            ' strZustaendige has no value yet at this point, so the NOT IN list is always the
            ' fixed literal set here. Further down, the same variable holds each row's field
            ' value.
            If strZustaendige = "" Then
                strZustaendige = "'xxxxxxx'"
            End If
            ' Column positions read below: 0 externObjectID, 1 object type text, 2 KontrollDatum,
            ' 3 KatasterKategorie, 4 LabelCaption, 5 detail Value, 6 Abschnitt, 7 Kilometer, 8
            ' PersNr, 10 ActualGeneration, 11 KatasterName, 12 ObjectKontrollID, 13 Laenge, 14
            ' Breite. Rows are sorted by category and then caption, which the category-prefix
            ' logic depends on.
            strSQL = "SELECT DISTINCT tblObject.externObjectID, tblFieldValue.FieldValue, tblObjectKontrolle.KontrollDatum, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectKontrollDetail.Value, [tbl NK Abschnitte].Abschnitt, tblObject.Kilometer, tblObjectKontrolle.PersNr, tblObjectServerKontrollField.ObjectGroup, tblObject.ActualGeneration, tblObjectServerKontrollField.KatasterName, tblObjectKontrolle.ObjectKontrollID, tblObject.Laenge, tblObject.Breite"
            strSQL += " FROM tblObjectServerKontrollField"
            strSQL += " INNER JOIN((((tblObjectKontrolle"
            strSQL += " INNER JOIN(tblObjectKontrollDetail"
            strSQL += " INNER JOIN tblObjectKontrollRelation ON tblObjectKontrollDetail.ObjectKontrollDetailID=tblObjectKontrollRelation.ObjectkontrollDetailID)ON tblObjectKontrolle.ObjectKontrollID=tblObjectKontrollRelation.ObjectKontrollID)"
            strSQL += " INNER JOIN tblObject ON(tblObjectKontrolle.Generation=tblObject.ActualGeneration)AND(tblObjectKontrolle.ObjectID=tblObject.ObjectID))"
            strSQL += " INNER JOIN tblFieldValue ON tblObject.ObjectArtID=tblFieldValue.FieldIdentity)"
            strSQL += " INNER JOIN [tbl NK Abschnitte] ON tblObject.NKAbschnittID=[tbl NK Abschnitte].NKAbschnittID)ON tblObjectServerKontrollField.ObjectKontrollFieldID=tblObjectKontrollDetail.ObjectKontrollFieldID"
            strSQL += " WHERE(((tblObjectServerKontrollField.KatasterKategorie) NOT IN (" & strZustaendige & "))AND((tblObjectServerKontrollField.ClientID)=" & lngClientID & ")AND((tblObject.ObjectID)=" & lngObjectID & ")AND((tblObjectKontrolle.ObjectID)=" & lngObjectID & ")AND((tblFieldValue.[Group])=[KatasterName]+'|ObjectArt'))"
            strSQL += " ORDER BY tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption;"

            Using cmStrasse As New SqlCommand(strSQL, Conn_SQL)
                Using drStrasse As SqlDataReader = cmStrasse.ExecuteReader
                    While drStrasse.Read
                        ' Because rows arrive sorted by category, comparing with the previous
                        ' row's category prints each category name once, before its first entry.
                        ' Example: rows (A, x), (A, y), (B, z) give the prefixes "A: ", none and
                        ' "B: ". On the first row the previous value is still Nothing, so the
                        ' prefix is set.
                        If strKatasterKategorieOl <> drStrasse.GetValue(3) Then
                            strKatasterKategorie = drStrasse.GetValue(3) & ": "
                        Else
                            strKatasterKategorie = ""
                        End If
                        ' Document type 4 is used for registers whose name contains "Unfall",
                        ' otherwise 3. From the second row on, the name tested is the one read
                        ' from the database at column 11.
                        If strKatastername.Contains("Unfall") Then
                            lngDokTyp = 4
                        Else
                            lngDokTyp = 3
                        End If
                        ' Header values come from the first row only, since they repeat on every
                        ' row of one object and generation. dblLaenge is filled from the Breite
                        ' column (14) and dblBreite from the Laenge column (13), and these go to X
                        ' and Y in that order below.
                        If intLoopCount = 0 Then
                            strName = drStrasse.GetValue(8)
                            strStrassenID = If(IsDBNull(drStrasse.GetValue(6)), "", drStrasse.GetValue(6))
                            strUnfallKM = If(IsDBNull(drStrasse.GetValue(7)), 0, drStrasse.GetValue(7))
                            strKatastername = drStrasse.GetValue(11)
                            strAuftraggeber = strKatastername & "|" & lngObjectID & "|" & drStrasse.GetValue(10)
                            ' ObjektName ("type (external ID) ") is put in front of the first
                            ' entry that produces text and then cleared, so it appears only once.
                            ObjektName = drStrasse.GetValue(1) & " (" & drStrasse.GetValue(0) & ") "
                            lngObjectKontrollID = drStrasse.GetValue(12)
                            strFirma = drStrasse.GetValue(0)
                            datMerkDatum = drStrasse.GetValue(2)
                            dblLaenge = If(IsDBNull(drStrasse.GetValue(14)), 0, drStrasse.GetValue(14))
                            dblBreite = If(IsDBNull(drStrasse.GetValue(13)), 0, drStrasse.GetValue(13))
                        End If

                        strKatNr = Replace(drStrasse.GetValue(4), "  ", " ")
                        strZustaendige = drStrasse.GetValue(5)

                        ' Each row adds at most one entry, and entries after the first are joined
                        ' with ", ". "Falsch" or "False" adds nothing, "Wahr" or "True" adds the
                        ' caption with its colons removed, any other non-empty value adds the
                        ' caption, a space and the value, and an empty value adds nothing.
                        ' Example: caption "Riss:" with "Wahr" gives "Riss", and caption "Tiefe:"
                        ' with "3 cm" gives "Tiefe: 3 cm".
                        If strAuftragsErinnDetails = "" Then
                            If strZustaendige = "Falsch" Or strZustaendige = "False" Then
                            ElseIf strZustaendige = "Wahr" Or strZustaendige = "True" Then
                                strAuftragsErinnDetails = ObjektName & strKatasterKategorie & Replace(strKatNr, ":", "")
                                ObjektName = ""
                            Else
                                If Not strZustaendige = "" Then
                                    strAuftragsErinnDetails = ObjektName & strKatasterKategorie & strKatNr & " " & strZustaendige
                                    ' Only in the first entry, the text "Unfall-Nr.: " followed by
                                    ' the external ID is removed.
                                    strAuftragsErinnDetails = Replace(strAuftragsErinnDetails, "Unfall-Nr.: " & strFirma, "")
                                    ObjektName = ""
                                End If
                            End If
                        Else
                            If strZustaendige = "Falsch" Or strZustaendige = "False" Then
                            ElseIf strZustaendige = "Wahr" Or strZustaendige = "True" Then
                                strAuftragsErinnDetails = strAuftragsErinnDetails & ", " & ObjektName & strKatasterKategorie & Replace(strKatNr, ":", "")
                                ObjektName = ""
                            Else
                                If Not strZustaendige = "" Then
                                    strAuftragsErinnDetails = strAuftragsErinnDetails & ", " & ObjektName & strKatasterKategorie & strKatNr & " " & strZustaendige
                                    ObjektName = ""
                                End If
                            End If
                        End If
                        strKatasterKategorieOl = drStrasse.GetValue(3)
                        intLoopCount += 1
                    End While
                End Using
            End Using
            ' Get-or-create of the order category named after the register plus "schäden" for the
            ' client, returning KatKontrID from the existing row or from OUTPUT. It runs even when
            ' no order text was built, so the category can exist without any order.
            strSQL = "IF EXISTS (SELECT *"
            strSQL += " FROM dbo.tblAuftragserinnerungKategorien"
            strSQL += " WHERE Bauwerk='" & Replace(strKatastername, "'", "''") & "schäden' AND ClientID=" & lngClientID & ")"
            strSQL += " SELECT KatKontrID"
            strSQL += " FROM dbo.tblAuftragserinnerungKategorien"
            strSQL += " WHERE Bauwerk='" & Replace(strKatastername, "'", "''") & "schäden' AND ClientID=" & lngClientID & ";"
            strSQL += " ELSE"
            strSQL += " INSERT INTO dbo.tblAuftragserinnerungKategorien(Bauwerk, ClientID)"
            strSQL += " OUTPUT Inserted.KatKontrID"
            strSQL += " VALUES(N'" & Replace(strKatastername, "'", "''") & "schäden', " & lngClientID & ");"
            lngKatKontrID = SQL.GetSingleIntFromSQL(strSQL, Conn_SQL, 0)
            ' No entry text means no order. The insert and the link below are skipped, and
            ' lngAuftragsErinnID stays 0, which also skips the file step and becomes the return
            ' value.
            If Not strAuftragsErinnDetails = "" Then
                ' strUnfallKM holds the object's kilometre (0 when null) and is formatted in the
                ' current culture, for example " (km 12,5)" under German settings.
                If Not strUnfallKM = -1 Then
                    strAuftragsErinnDetails = strAuftragsErinnDetails & " (km " & strUnfallKM & ")"
                End If
                strSQL = "INSERT INTO dbo.tblAuftragserinnerung(AuftragsDatum, ClientID, KatObjGen, Kategorie, Auftrag, Kostenträger, MerkDatum, Name, StraßenID, Status, UnfallKM, FreiAuftNr, X, Y)"
                strSQL += " OUTPUT Inserted.AuftragsErinnID"
                strSQL += " VALUES(@AuftragsDatum, @ClientID, @KatObjGen, @Kategorie, @Auftrag, @Kostenträger, @MerkDatum, @Name, @StraßenID, @status, @UnfallKM, @FreiAuftNr, @Laenge, @Breite);"
                Using cmMelder As New SqlCommand(strSQL, Conn_SQL)
                    ' AuftragsDatum is the control date as text from
                    ' Functions.FormatDateToGermanDate, while MerkDatum below is the current time.
                    ' The order starts with status 6.
                    cmMelder.Parameters.AddWithValue("@AuftragsDatum", Functions.FormatDateToGermanDate(datMerkDatum))
                    cmMelder.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID
                    cmMelder.Parameters.AddWithValue("@KatObjGen", strAuftraggeber)
                    cmMelder.Parameters.AddWithValue("@Kategorie", lngKatKontrID)
                    cmMelder.Parameters.AddWithValue("@Auftrag", strAuftragsErinnDetails)
                    ' Coordinates are stored only when both are positive. They are multiplied by
                    ' 6000000 and rounded to Long by CLng, and an overflow in CLng sets both to 0.
                    ' Example: 0.5 becomes 3000000.
                    If dblLaenge > 0 And dblBreite > 0 Then
                        Try
                            cmMelder.Parameters.AddWithValue("@Laenge", CLng(dblLaenge * 6000000))
                            cmMelder.Parameters.AddWithValue("@Breite", CLng(dblBreite * 6000000))
                        Catch
                            cmMelder.Parameters.AddWithValue("@Laenge", 0)
                            cmMelder.Parameters.AddWithValue("@Breite", 0)
                        End Try
                    Else
                        cmMelder.Parameters.AddWithValue("@Laenge", 0)
                        cmMelder.Parameters.AddWithValue("@Breite", 0)
                    End If
                    ' Kostenträger holds at most 254 characters. Longer text is cut back to the last ", "
                    ' within them, so no field entry is split unless the first one alone is longer. For example, if character 254 lies
                    ' inside the third entry, only the first two are kept.
                    If strAuftragsErinnDetails.Length > 254 AndAlso InStrRev(Left(strAuftragsErinnDetails, 254), ", ") > 1 Then
                        cmMelder.Parameters.AddWithValue("@Kostenträger", Left(Left(strAuftragsErinnDetails, 254), InStrRev(Left(strAuftragsErinnDetails, 254), ", ") - 1))
                    Else
                        cmMelder.Parameters.AddWithValue("@Kostenträger", Left(strAuftragsErinnDetails, 254))
                    End If
                    cmMelder.Parameters.AddWithValue("@MerkDatum", Now)
                    cmMelder.Parameters.AddWithValue("@Name", strName)
                    cmMelder.Parameters.AddWithValue("@StraßenID", strStrassenID)
                    cmMelder.Parameters.AddWithValue("@status", 6)
                    If strUnfallKM = -1 Then
                        cmMelder.Parameters.AddWithValue("@UnfallKM", Nothing)
                    Else
                        cmMelder.Parameters.AddWithValue("@UnfallKM", strUnfallKM)
                    End If
                    ' For two specific operator names returned by GetValues.GetKunde, the external
                    ' ID is laid out as "ab.cd/efg" from its first seven characters, so "1234567"
                    ' gives "12.34/567". For any other operator it is passed unchanged.
                    betreiber = GetValues.GetKunde(Conn_SQL)
                    If betreiber = "Amobil" Or betreiber = "A3 Services" Then
                        cmMelder.Parameters.AddWithValue("@FreiAuftNr", Left(strFirma, 2) & "." & Mid(strFirma, 3, 2) & "/" & Mid(strFirma, 5, 3))
                    Else
                        cmMelder.Parameters.AddWithValue("@FreiAuftNr", strFirma)
                    End If

                    ' The INSERT's OUTPUT clause comes back as a one-row result, which is why
                    ' ExecuteReader is used. Without a row, the ID is 0.
                    Using dr = cmMelder.ExecuteReader()
                        If dr.HasRows Then
                            dr.Read()
                            lngAuftragsErinnID = dr(0)
                        Else
                            lngAuftragsErinnID = 0
                        End If
                    End Using
                End Using
                ' Links the control taken from the first query row to the new order.
                strSQL = "UPDATE dbo.tblObjectKontrolle SET AuftragsErinnID = " & lngAuftragsErinnID & " WHERE ObjectKontrollID = " & lngObjectKontrollID & ""
                SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)
            End If
            ' A separate Try keeps a failure while attaching files from stopping
            ' UpdateKostenstelle. Files attached before the failure stay attached.
            Try
            If Not lngAuftragsErinnID <= 0 Then
                strClientName = GetValues.GetClientName(lngClientID, Conn_SQL)
                strClientName = Replace(strClientName, " ", "")
                ' The generation is read from the controls themselves, not from
                ' tblObject.ActualGeneration.
                strSQL = "SELECT Max(tblObjectKontrolle.Generation) AS MaxvonGeneration
                FROM tblObjectKontrolle
                GROUP BY tblObjectKontrolle.ObjectID
                HAVING (((tblObjectKontrolle.ObjectID)=" & lngObjectID & "))"
                Using cmG As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                    Using drG As SqlClient.SqlDataReader = cmG.ExecuteReader
                        If drG.Read Then
                            lngGeneration = drG.GetValue(0)
                        End If
                    End Using
                End Using
                ' Files are attached only from generation 2 on, so files of the first generation
                ' are not attached here.
                If lngGeneration > 1 Then
                    ' GROUP BY over path and type lists each folder of that generation once, even
                    ' when several controls share it.
                    strSQL = "SELECT tblObjectPhoto.relativPath, tblObjectPhoto.FileType
                    FROM tblObjectPhoto INNER JOIN tblObjectKontrolle ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID
                    GROUP BY tblObjectKontrolle.ObjectID, tblObjectKontrolle.Generation, tblObjectPhoto.FileType, tblObjectPhoto.relativPath
                    HAVING (((tblObjectKontrolle.ObjectID)=" & lngObjectID & ") AND ((tblObjectKontrolle.Generation)=" & lngGeneration & "))"
                    Using cmFiles As New SqlCommand(strSQL, Conn_SQL)
                        Using drFiles As SqlDataReader = cmFiles.ExecuteReader
                            While drFiles.Read
                                If drFiles.GetValue(1) = "Photo" Then
                                    strExt = "Bilder"

                                Else
                                    strExt = "Dokumente"
                                End If
                                ' The path is <backend>\KE\<client name without spaces>\Bilder or
                                ' Dokumente\<relativPath>\. A missing folder is skipped and the
                                ' remaining files are still copied.
                                strPfad = strBackendPath.TrimEnd("\") & "\KE\" & strClientName & "\" & strExt & "\" & drFiles.GetValue(0) & "\"
                                Dim di As New IO.DirectoryInfo(strPfad)
                                Dim aryFi As IO.FileInfo() = If(di.Exists, di.GetFiles(), New IO.FileInfo() {})
                                Dim fi As IO.FileInfo
                                For Each fi In aryFi
                                    If strExt = "Bilder" Then
                                        ' Of the pictures, only files whose name contains a
                                        ' capital "O" are attached, because Contains is
                                        ' case-sensitive. Every file in a documents folder is
                                        ' attached.
                                        If fi.Name.Contains("O") Then
                                            DragAndDrop.SaveMedia(lngDokTyp, lngAuftragsErinnID, "", strPfad & fi.Name, strBackendPath, lngClientID, lngUserID, strUsername, Conn_SQL, 0, 0, -1, 0, True)
                                        End If
                                    ElseIf strExt = "Dokumente" Then
                                        DragAndDrop.SaveMedia(lngDokTyp, lngAuftragsErinnID, "", strPfad & fi.Name, strBackendPath, lngClientID, lngUserID, strUsername, Conn_SQL, 0, 0, -1, 0, True)
                                    End If

                                Next
                            End While
                        End Using
                    End Using
                End If
            End If
            Catch
            End Try
            ' Runs whether or not an order was created.
            Auftraege.UpdateKostenstelle(lngClientID, Conn_SQL)
        Catch ex As Exception

        Finally
            If closeNeeded Then
                Conn_SQL.Close()
            End If
            ' Assigning the result in the Finally returns the ID reached so far, even after a
            ' swallowed exception. The Exit Function above leaves before this Try, with the
            ' default 0.
            CreateTaskFromKataster = lngAuftragsErinnID
        End Try
    End Function
    ''' <summary>
    ''' Computes the next visit date from filter rules. Closed kinds keep the control date.
    ''' Otherwise the object's flexi view row is copied into a temp table, the pending changes are
    ''' applied to the copy, each filter of the register is tested against it, and the offset of the
    ''' matching filter with the lowest Sort is added to the control date. With no match, the
    ''' register's default row (Sort -1) applies, or 365 days. A failure inside the Try returns the
    ''' control date.
    ''' </summary>
    Public Overloads Shared Function GetNextVisitDate(ByVal lngObjectKatasterID As Long, ByVal strKatasterName As String, ByVal lngClientID As Long,
                                                      ByVal datKontroll As Date, ByVal lngObjectID As Long,
                                                      ByVal ListChangeValues As List(Of String), strServer As String, strDatabase As String, strUser As String, strPassword As String,
                                                      Optional strKontrollart As String = "kontrolle") As Date
        Dim strSQL, strSQL2, strAdd As String
        Dim datNextVisit As Date = datKontroll
        Dim objsql As SqlClient.SqlConnection
        ' QuoteName brackets the view name, as in the readers above.
        Dim strFlexiTable As String = QuoteName("vw_Flexi" & strKatasterName & "_" & lngClientID)
        Dim intOffsetDays As Integer
        If lngObjectID = 0 Then

        End If
        ' InStr looks for the kind as a substring of the bracketed list, case-sensitively by
        ' default, so both "erledigt" and "[erledigt]" match. An empty kind matches too, because
        ' InStr returns the start position for an empty search string.
        If InStr(1, "[erledigt][behoben][gefällt][beseitigt]", strKontrollart) > 0 Then Return datKontroll

        ' A connection of its own is opened here, so #tmptblNVD, which exists only within that
        ' session, does not meet a table of the same name in the caller's session.
        objsql = SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 15, False, True, Nothing, -1)

        Try
            objsql.Open()

            ' SELECT INTO creates the temp table with the view's columns. An object ID with no
            ' view row, 0 included, leaves it empty, so no filter matches and the default offset
            ' applies.
            strSQL = "SELECT * INTO #tmptblNVD FROM " & strFlexiTable & " WHERE ObjectID = " & lngObjectID
            SQL.ExecuteSQLString(strSQL, objsql, 0, Nothing)

            If ListChangeValues.Count > 0 Then
                strSQL2 = "UPDATE #tmptblNVD SET "

                ' Boolean texts become "Ja" or "Nein", numeric keys address the column "ID<key>",
                ' other keys are used as column names, and every value is written as a quoted
                ' string. Example: "12|Wahr" gives [ID12] = 'Ja', and "Zustand|gut" gives
                ' [Zustand] = 'gut'. As in SaveKatasterKontrolle, only the first two "|" parts
                ' count.
                For Each strValue As String In ListChangeValues
                    Dim strFieldID As String = strValue.Split("|")(0)
                    Dim strFieldValue As String = strValue.Split("|")(1)
                    If strFieldValue = "Falsch" Or strFieldValue = "False" Then
                        strFieldValue = "Nein"
                    ElseIf strFieldValue = "Wahr" Or strFieldValue = "True" Then
                        strFieldValue = "Ja"
                    End If
                    strFieldValue = Replace(strFieldValue, "'", "''")
                    If IsNumeric(strFieldID) Then
                        strSQL2 = strSQL2 & QuoteName("ID" & strFieldID) & " = '" & strFieldValue & "', "
                    Else
                        strSQL2 = strSQL2 & QuoteName(strFieldID) & " = '" & strFieldValue & "', "
                    End If

                Next

                'Entferne die letzten 2 Zeichen(->', ')
                strSQL2 = Left(strSQL2, strSQL2.Length - 2)
                SQL.ExecuteSQLString(strSQL2, objsql, 0, Nothing)

            End If

            Dim ListIDs As String = ""
            strSQL = "SELECT FlexiFilterID, FilterComplete"
            strSQL += " FROM dbo.tblFlexiFilter"
            strSQL += " INNER JOIN dbo.tblObjectNextVisitOffsetDays ON FlexiFilterID=dbo.tblObjectNextVisitOffsetDays.ObjectFilterID"
            strSQL += " WHERE ObjectKatasterID=@ObjectKatasterID AND FilterComplete IS NOT NULL;"

            Using cm As New SqlClient.SqlCommand(strSQL, objsql)
                cm.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKatasterID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    While dr.Read
                        Dim FilterComplete As String = dr.GetValue(1)
                        ' Stored filters use * as a wildcard at the edges of string literals.
                        ' These are turned into % so LIKE works, for example '*abc*' becomes
                        ' '%abc%'.
                        FilterComplete = Replace(FilterComplete, "'*", "'%")
                        FilterComplete = Replace(FilterComplete, "*'", "%'")
                        ' Filters may be stored with a leading " AND". Removing those four
                        ' characters leaves " condition", whose leading space separates it from
                        ' "where". A filter stored without that prefix is appended directly.
                        If Left$(FilterComplete, 4) = " AND" Then
                            FilterComplete = FilterComplete.Substring(4)
                        End If
                        strSQL = "SELECT ObjectID FROM #tmptblNVD where" & FilterComplete
                        ' A filter counts as matched when its query returns a non-zero ObjectID.
                        ' The IDs of matched filters are gathered into a comma list.
                        If Not SQL.GetSingleIntFromSQL(strSQL, objsql, 0) = 0 Then
                            ListIDs = ListIDs & dr.GetValue(0) & ","
                        End If
                    End While
                End Using
            End Using

            ' Among the matched filters, the offset of the row with the lowest Sort wins. Example:
            ' if filters 3 and 8 match with Sort 2 and 1, filter 8's offset is used.
            If Not ListIDs = "" Then
                ListIDs = Left(ListIDs, ListIDs.Length - 1)
                strSQL = "SELECT TOP(1)NextVisitOffsetDays"
                strSQL += " FROM dbo.tblObjectNextVisitOffsetDays"
                strSQL += " WHERE ObjectKatasterID=" & lngObjectKatasterID & " AND ObjectFilterID IN (" & ListIDs & ")"
                strSQL += " ORDER BY Sort ASC;"
                intOffsetDays = SQL.GetSingleIntFromSQL(strSQL, objsql, 0)
                ' A negative offset keeps the date already stored on the object and skips the
                ' weekend adjustment below.
                If intOffsetDays < 0 Then
                    Return SQL.GetSingleDateFromSQL("SELECT NextVisitDate FROM dbo.tblObject WHERE ObjectID = " & lngObjectID & "", objsql, 0)
                End If
            Else
                ' The row with Sort -1 holds the register's default offset. When it is absent or
                ' 0, 365 days are used.
                strSQL = "SELECT NextVisitOffsetDays FROM dbo.tblObjectNextVisitOffsetDays WHERE Sort = -1 AND ObjectKatasterID = " & lngObjectKatasterID
                intOffsetDays = SQL.GetSingleIntFromSQL(strSQL, objsql, 0)
                If intOffsetDays = 0 Then intOffsetDays = 365
            End If

            ' With Sunday as the first day, DatePart gives 7 for Saturday and 1 for Sunday. A
            ' result on a Saturday moves back to Friday, and a result on a Sunday moves on to
            ' Monday. Example: offset 7 from a Sunday control lands on a Sunday and becomes
            ' Monday, while offset 1 from a Friday control lands on a Saturday and becomes Friday.
            datNextVisit = DateAdd("d", intOffsetDays, datKontroll)
            If DatePart("w", datNextVisit, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 7 Then
                datNextVisit = DateAdd("d", -1, datNextVisit)
            ElseIf DatePart("w", datNextVisit, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 1 Then
                datNextVisit = DateAdd("d", 1, datNextVisit)
            End If
        Catch ex As Exception

        Finally
            ' The connection is closed on every path through the Try, including the early Return.
            If objsql.State = ConnectionState.Open Then
                objsql.Close()
            End If
        End Try
        Return datNextVisit
    End Function
    ''' <summary>
    ''' Access counterpart of GetNextVisitDate, with the same filter, offset and weekend rules,
    ''' working on the _MK tables and view. It differs in three ways: object ID 0 returns the
    ''' current time, tmptblNVD is a regular table that is dropped before use and left in the file
    ''' afterwards, and Conn is replaced by a new connection to MDBFile. Because Conn is passed
    ''' ByVal, the caller's connection object is neither used nor closed.
    ''' </summary>
    Public Overloads Shared Function GetNextVisitDate_MDB(ByVal lngObjectKatasterID As Long, ByVal strKatasterName As String, ByVal lngClientID As Long,
                                                          ByVal datKontroll As Date, ByVal lngObjectID As Long,
                                                          ByVal ListChangeValues As List(Of String), MDBFile As String, Password As String, Conn As OleDb.OleDbConnection,
                                                          Optional strKontrollart As String = "kontrolle") As Date
        Dim strSQL, strSQL2, strAdd As String
        Dim datNextVisit As Date = datKontroll
        Dim cm As OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim strFlexiTable As String
        Dim intOffsetDays As Integer
        If lngObjectID = 0 Then
            Return Now
        End If
        ' Same kind test as in GetNextVisitDate, including the match on an empty kind.
        If InStr(1, "[erledigt][behoben][gefällt][beseitigt]", strKontrollart) > 0 Then Return datKontroll
        Conn = MDB.MakeNewMDBConnection(MDBFile, Password, False)
        Try
            ' QuoteNameMDB throws for a name containing a bracket. Inside this Try that ends in
            ' the Catch, and the control date is returned.
            strFlexiTable = QuoteNameMDB("vw_Flexi" & strKatasterName & "_" & lngClientID & "_MK")
            Conn.Open()

            Try
                ' The table can remain from an earlier call. Dropping it fails when it does not
                ' exist, and the empty Catch ignores that, so the SELECT INTO below can always
                ' create it afresh.
                cm = New OleDb.OleDbCommand("DROP TABLE [tmptblNVD]", Conn)
                cm.ExecuteNonQuery()
                cm.Dispose()
            Catch

            End Try

            MDB.ExecuteMDBString("SELECT * INTO tmptblNVD FROM " & strFlexiTable & " WHERE ObjectID = " & lngObjectID, Conn)

            If ListChangeValues.Count > 0 Then
                strSQL2 = "UPDATE tmptblNVD SET "

                For Each strValue As String In ListChangeValues
                    Dim strFieldID As String = strValue.Split("|")(0)
                    Dim strFieldValue As String = strValue.Split("|")(1)
                    If strFieldValue = "Falsch" Or strFieldValue = "False" Then
                        strFieldValue = "Nein"
                    ElseIf strFieldValue = "Wahr" Or strFieldValue = "True" Then
                        strFieldValue = "Ja"
                    End If
                    strFieldValue = Replace(strFieldValue, "'", "''")
                    If IsNumeric(strFieldID) Then
                        strSQL2 = strSQL2 & QuoteNameMDB("ID" & strFieldID) & " = '" & strFieldValue & "', "
                    Else
                        strSQL2 = strSQL2 & QuoteNameMDB(strFieldID) & " = '" & strFieldValue & "', "
                    End If

                Next

                'Entferne die letzten 2 Zeichen(->', ')
                strSQL2 = Left(strSQL2, strSQL2.Length - 2)
                MDB.ExecuteMDBString(strSQL2, Conn)

            End If

            Dim ListIDs As String = ""
            strSQL = "SELECT tblFlexiFilter_MK.FlexiFilterID, tblFlexiFilter_MK.FilterComplete
            FROM tblObjectNextVisitOffsetDays_MK INNER JOIN tblFlexiFilter_MK ON tblObjectNextVisitOffsetDays_MK.ObjectFilterID = tblFlexiFilter_MK.FlexiFilterID
            WHERE ((([ObjectKatasterID])=" & lngObjectKatasterID & ") AND ((tblFlexiFilter_MK.[FilterComplete]) Is Not Null))"
            cm = New OleDb.OleDbCommand(strSQL, Conn)

            dr = cm.ExecuteReader()
            While dr.Read
                Dim FilterComplete As String = dr.GetValue(1)
                FilterComplete = Replace(FilterComplete, "'*", "'%")
                FilterComplete = Replace(FilterComplete, "*'", "%'")
                If Left(FilterComplete, 4) = " AND" Then
                    FilterComplete = FilterComplete.Substring(4)
                End If
                strSQL = "SELECT ObjectID FROM tmptblNVD where" & FilterComplete
                If Not MDB.GetSingleIntFromSQL(strSQL, Conn) = 0 Then
                    ListIDs = ListIDs & dr.GetValue(0) & ","
                End If
            End While
            If Not ListIDs = "" Then
                ListIDs = Left(ListIDs, ListIDs.Length - 1)
                strSQL = "SELECT TOP 1 tblObjectNextVisitOffsetDays_MK.NextVisitOffsetDays"
                strSQL += " FROM tblObjectNextVisitOffsetDays_MK"
                strSQL += " WHERE ObjectKatasterID=" & lngObjectKatasterID & " AND ObjectFilterID IN (" & ListIDs & ")"
                strSQL += " ORDER BY Sort ASC"
                intOffsetDays = MDB.GetSingleIntFromSQL(strSQL, Conn)
                ' As in the SQL Server version, a negative offset returns the stored
                ' NextVisitDate, here from tblObject_MK, without the weekend adjustment.
                If intOffsetDays < 0 Then
                    Return MDB.GetSingleDateFromSQL("SELECT NextVisitDate FROM tblObject_MK WHERE ObjectID = " & lngObjectID & "", Conn)
                End If
            Else
                strSQL = "SELECT NextVisitOffsetDays FROM tblObjectNextVisitOffsetDays_MK WHERE Sort = -1 AND ObjectKatasterID = " & lngObjectKatasterID
                intOffsetDays = MDB.GetSingleIntFromSQL(strSQL, Conn)
                If intOffsetDays = 0 Then intOffsetDays = 365
            End If

            ' Applies the same shift as GetNextVisitDate: Saturday moves back to Friday and Sunday
            ' moves on to Monday.
            datNextVisit = DateAdd("d", intOffsetDays, datKontroll)
            If DatePart("w", datNextVisit, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 7 Then
                datNextVisit = DateAdd("d", -1, datNextVisit)
            ElseIf DatePart("w", datNextVisit, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 1 Then
                datNextVisit = DateAdd("d", 1, datNextVisit)
            End If
        Catch ex As Exception

        Finally
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
        End Try
        Return datNextVisit
    End Function
    ''' <summary>
    ''' Fills in missing external IDs for registers that use their own, then brings the control data
    ''' in line, in three statements whose order matters. First, objects with a null or 0
    ''' externObjectID receive their ObjectID. Next, a detail row is created for each field flagged
    ''' OwnEObjectID 1 and each external ID that has no detail row with that value yet. Last, those
    ''' details are linked to the object's control. Failures are absorbed, and statements that
    ''' already ran stay applied.
    ''' </summary>
    Public Shared Sub RecalculateExternObjectIDs(ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim closeNeeded As Boolean = False
        If Not Conn_SQL.State = ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                closeNeeded = True
            Catch
                Exit Sub
            End Try
        End If
        Try

            ' Only registers whose kontroll fields include OwnEObjectID 1 are touched. Objects
            ' that already have a non-zero external ID keep it.
            Dim strSQL As String = "UPDATE tblObject
            SET tblObject.externObjectID = [tblObject].[ObjectID]
            FROM (tblObjectKataster INNER JOIN tblObject ON tblObjectKataster.ObjectKatasterID = tblObject.ObjectKatasterID) INNER JOIN tblObjectServerKontrollField ON (tblObjectServerKontrollField.ObjectKatasterStandardID = tblObjectKataster.ObjectKatasterStandardID) AND (tblObjectKataster.ClientID = tblObjectServerKontrollField.ClientID) 
            WHERE (((tblObjectServerKontrollField.OwnEObjectID)=1) AND ((tblObject.externObjectID) Is Null Or (tblObject.externObjectID)=0))"
            SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)

            ' The RIGHT OUTER JOIN with the IS NULL test keeps only (field, external ID) pairs
            ' that have no matching detail row, so running it again inserts nothing new. The
            ' external ID is cast to varchar(20) so it can be compared with the text stored in
            ' Value.
            strSQL = "INSERT INTO tblObjectKontrollDetail ( ObjectKontrollFieldID, [Value] )
            SELECT AllEOID.ObjectKontrollFieldID, AllEOID.externObjectID
            FROM tblObjectKontrollDetail RIGHT OUTER JOIN (SELECT tblObjectServerKontrollField.ObjectKontrollFieldID, tblObject.externObjectID
            FROM tblObjectKataster INNER JOIN tblObject ON tblObjectKataster.ObjectKatasterID = tblObject.ObjectKatasterID INNER JOIN tblObjectServerKontrollField ON tblObjectKataster.ClientID = tblObjectServerKontrollField.ClientID AND tblObjectKataster.ObjectKatasterStandardID = tblObjectServerKontrollField.ObjectKatasterStandardID
            WHERE (tblObjectServerKontrollField.OwnEObjectID = 1)) AS AllEOID ON tblObjectKontrollDetail.Value = CAST(AllEOID.externObjectID AS varChar(20)) AND tblObjectKontrollDetail.ObjectKontrollFieldID = AllEOID.ObjectKontrollFieldID
            WHERE (tblObjectKontrollDetail.ObjectKontrollDetailID IS NULL)"
            SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)
            ' A link is added only where the group has exactly one control-detail pairing (HAVING
            ' COUNT = 1), meaning a single control and a single detail row, which MIN and MAX then
            ' return. The LEFT JOIN with IS NULL skips pairs already linked, so repeated runs add
            ' nothing. New links get isActual 1 and isMobile 0, as createObjectKontrollRelation
            ' writes them.
            strSQL = "INSERT INTO tblObjectKontrollRelation ( ObjectKontrollID, ObjectkontrollDetailID, isActual,isMobile )
            SELECT AllEOID.ObjectKontrollID, AllEOID.MaxOKDetID, 1, 0
            FROM (SELECT MIN(tblObjectKontrolle.ObjectKontrollID) AS ObjectKontrollID, MAX(tblObjectKontrollDetail.ObjectKontrollDetailID) AS MaxOKDetID, tblObject.ObjectID, tblObjectKontrollDetail.Value
            FROM tblObjectKataster INNER JOIN tblObject ON tblObjectKataster.ObjectKatasterID = tblObject.ObjectKatasterID INNER JOIN
            tblObjectServerKontrollField ON tblObjectKataster.ClientID = tblObjectServerKontrollField.ClientID AND tblObjectKataster.ObjectKatasterStandardID = tblObjectServerKontrollField.ObjectKatasterStandardID INNER JOIN
            tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID INNER JOIN
            tblObjectKontrollDetail ON tblObjectServerKontrollField.ObjectKontrollFieldID = tblObjectKontrollDetail.ObjectKontrollFieldID AND CAST(tblObject.externObjectID AS NVARChar(20)) = tblObjectKontrollDetail.Value
            WHERE (tblObjectServerKontrollField.OwnEObjectID = 1)
            GROUP BY tblObject.ObjectID, tblObjectKontrollDetail.Value
            HAVING (COUNT(tblObjectKontrolle.ObjectKontrollID) = 1)) AS AllEOID LEFT OUTER JOIN tblObjectKontrollRelation ON AllEOID.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID AND AllEOID.MaxOKDetID = tblObjectKontrollRelation.ObjectkontrollDetailID
            WHERE (tblObjectKontrollRelation.ObjectKontrollRelationID IS NULL)"
            SQL.ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)
        Catch ex As Exception

        Finally
            If closeNeeded = True Then
                Conn_SQL.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns the object's external ID without opening the connection. A missing row, a null value
    ''' or any exception leaves the function without an assigned result, which for Long is 0.
    ''' </summary>
    Public Overloads Shared Function GetExternObjectID(ByVal ObjectID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long
        Try
            Dim strSQL As String = "SELECT externObjectID FROM tblObject WHERE ObjectID=@ObjectID"
            Using cm As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                cm.Parameters.AddWithValue("@ObjectID", ObjectID)
                Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                    If dr.Read Then
                        Return dr("externObjectID")
                    End If
                End Using
            End Using
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Works like T-SQL QUOTENAME: it wraps the name in brackets and doubles each closing bracket,
    ''' so "a]b" becomes [a]]b] and the name cannot end the identifier early.
    ''' </summary>
    Private Shared Function QuoteName(ByVal strName As String) As String
        Return "[" & Replace(strName, "]", "]]") & "]"
    End Function
    ''' <summary>
    ''' For Access identifiers, a bracket inside the name is rejected with ArgumentException rather
    ''' than escaped. Any other name is only wrapped, so vw_FlexiBaum_5_MK becomes
    ''' [vw_FlexiBaum_5_MK].
    ''' </summary>
    Private Shared Function QuoteNameMDB(ByVal strName As String) As String
        If strName.IndexOfAny(New Char() {"["c, "]"c}) >= 0 Then
            Throw New ArgumentException("Invalid identifier: " & strName)
        End If
        Return "[" & strName & "]"
    End Function
End Class
