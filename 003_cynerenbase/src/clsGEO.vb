''' <summary>
''' Runs set-based maintenance updates on SQL Server spatial and coordinate columns through a
''' connection the caller supplies. The updates flip polygons whose ring order makes them cover
''' almost the whole globe, build geography points from stored X/Y integers, and copy X/Y into order
''' rows from joined tables; a stored procedure answers whether a point lies in an area.
''' UpdateMissingGeography_Auftraege reads X and Y, so running the SetGPS methods before it lets
''' newly copied coordinates reach Geography in the same pass. Most methods swallow exceptions, so a
''' failed update is invisible to the caller.
''' </summary>
Public Class clsGEO
    Public Shared Sub CheckAndReorientGeotypes(ByVal Tablename As String, ByVal TableField As String, ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Try
            ' Doubling each closing bracket keeps a name that contains ] inside its bracketed
            ' identifier when it is spliced into the statement text; the schema is always dbo.
            Dim SafeTable As String = Replace(Tablename, "]", "]]")
            Dim SafeField As String = Replace(TableField, "]", "]]")
            ' Only polygons whose reversed ring covers the rest of the globe (area above 10^12 square
            ' metres) are flipped, so correctly oriented shapes stay as they are.
            Dim SQL = "UPDATE dbo.[" & SafeTable & "] SET [" & SafeField & "] = [" & SafeField & "].MakeValid().ReorientObject()" & vbNewLine &
            "            WHERE [" & SafeField & "] IS NOT NULL AND [" & SafeField & "].STGeometryType() IN ('Polygon','MultiPolygon') AND [" & SafeField & "].STArea() > 1000000000000"

            Using SQLCommand As New System.Data.SqlClient.SqlCommand(SQL, SQLConn)
                SQLCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub RepairDamagedPolygons(ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Try
            ' Uses the same area threshold as CheckAndReorientGeotypes, but only on
            ' tblTelePOI.POIGeography, only on rows whose geomString starts with '5', and with
            ' ReorientObject applied before MakeValid.
            Dim SQL As String = "UPDATE dbo.tblTelePOI SET POIGeography = POIGeography.ReorientObject().MakeValid()" & vbNewLine &
            "            WHERE POIGeography IS NOT NULL AND LEFT(geomString, 1) = '5' AND POIGeography.STArea() > 1000000000000"

            Using SQLCommand As New System.Data.SqlClient.SqlCommand(SQL, SQLConn)
                SQLCommand.ExecuteNonQuery()
            End Using

        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub FillGeography(ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Try
            ' The whole fill happens inside the fillGeography stored procedure, and any error it
            ' raises is discarded here.
            cyneren.base.SQL.ExecuteSQLString("EXECUTE [fillGeography]", SQLConn, 0, Nothing)
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub UpdateMissingGeography_Auftraege(ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Try
            ' X becomes the latitude argument and Y the longitude argument of geography::Point
            ' with SRID 4326, reversing the 6000000 scaling that SetGPSFromMKAuftraege applies;
            ' for example, X = 288600000 gives latitude 48.1. Only rows that have both coordinates
            ' and no Geography yet are filled.
            Dim SQL As String = "UPDATE tblAuftragsErinnerung" & vbNewLine &
            "            SET Geography = geography::Point(X / 6000000.0, Y / 6000000.0, 4326)" & vbNewLine &
            "            WHERE Geography IS NULL AND X IS NOT NULL AND Y IS NOT NULL"
            Using SQLCommand As New System.Data.SqlClient.SqlCommand(SQL, SQLConn)
                SQLCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub SetGPSFromMKAuftraege(ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Dim SQL As String
        ' Breite scaled by 6000000 goes to X and Laenge to Y, so Breite 48.1 is stored as X =
        ' 288600000. A row is changed only while its X and Y are both null and the linked
        ' tblObject has positive Laenge and Breite, so zero or negative object coordinates are not
        ' copied.
        SQL = "UPDATE tblAuftragserinnerung" & vbNewLine &
        "        SET tblAuftragserinnerung.Y = [Laenge]*6000000, tblAuftragserinnerung.X = [Breite]*6000000" & vbNewLine &
        "        FROM tblAuftragserinnerung INNER JOIN tblObjectKontrolle ON tblAuftragserinnerung.AuftragsErinnID = tblObjectKontrolle.AuftragsErinnID INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID   " & vbNewLine &
        "        WHERE (((tblAuftragserinnerung.Y) Is Null) AND ((tblAuftragserinnerung.X) Is Null) AND ((tblObject.Laenge)>0) AND ((tblObject.Breite)>0))"
        Using SQLCommand As New System.Data.SqlClient.SqlCommand(SQL, SQLConn)
            Try
                SQLCommand.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End Using
    End Sub
    Public Shared Sub SetGPSFromSKAuftraege(ByVal SQLConn As System.Data.SqlClient.SqlConnection)
        Dim SQL As String
        ' Copies X and Y unchanged from tblTeleGPS, matched on TeleEinsatzID = TeleGPSID, into
        ' orders that still lack both coordinates. The inner join on tblFieldValue keeps only rows
        ' whose Status has an entry in the Auftragsstatus group.
        SQL = "UPDATE tblAuftragserinnerung" & vbNewLine &
        "        SET X = tblTeleGPS.X, Y = tblTeleGPS.Y" & vbNewLine &
        "        FROM tblAuftragserinnerung INNER JOIN tblTeleGPS ON tblAuftragserinnerung.TeleEinsatzID = tblTeleGPS.TeleGPSID INNER JOIN tblFieldValue ON tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity" & vbNewLine &
        "        WHERE (NOT (tblTeleGPS.X IS NULL)) AND (NOT (tblTeleGPS.Y IS NULL)) AND (tblFieldValue.[Group] = N'Auftragsstatus') AND (NOT (tblTeleGPS.TeleGPSID IS NULL)) AND (tblAuftragserinnerung.X IS NULL) AND (tblAuftragserinnerung.Y IS NULL)"
        ' Unlike the other methods, this one has no Try, so a database error propagates to the
        ' caller.
        Dim SQLCommand As New System.Data.SqlClient.SqlCommand(SQL, SQLConn)
        SQLCommand.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Prüft ob ein Punkt innerhalb einer Geography-Spalte liegt
    ''' </summary>
    ''' <param name="latitude">Breitengrad</param>
    ''' <param name="longitude">Längengrad</param>
    ''' <param name="Tablename">Tabellenname</param>
    ''' <param name="Columnname">Spaltenname</param>
    ''' <param name="SQLConn">SQL Datenbankverbindung</param>
    ''' <returns>True wenn der Punkt in einem gültigen Geography-Bereich liegt, sonst false</returns>
    Public Shared Function IsPointInArea(ByVal latitude As Double, ByVal longitude As Double, ByVal Tablename As String, ByVal Columnname As String, ByVal SQLConn As System.Data.SqlClient.SqlConnection) As Boolean
        Try
            ' Table and column names reach dbo.Geo_IsPointInArea as 128-character NVarChar
            ' parameters rather than being spliced into text, and the point test itself happens
            ' inside that procedure.
            Using Command As New System.Data.SqlClient.SqlCommand("dbo.Geo_IsPointInArea", SQLConn)
                Command.CommandType = CommandType.StoredProcedure
                Command.Parameters.Add("@Latitude", SqlDbType.Float).Value = latitude
                Command.Parameters.Add("@Longitude", SqlDbType.Float).Value = longitude
                Command.Parameters.Add("@TableName", SqlDbType.NVarChar, 128).Value = Tablename
                Command.Parameters.Add("@GeographyColumn", SqlDbType.NVarChar, 128).Value = Columnname

                Dim result = Command.ExecuteScalar()

                ' A missing or NULL result counts as not inside.
                If result Is Nothing OrElse result Is DBNull.Value Then
                    Return False
                End If

                ' Only a scalar that converts to exactly 1 yields True, so 0, 2 or any other
                ' number yields False. A value that cannot be converted throws into the Catch
                ' below.
                Dim val As Integer = Convert.ToInt32(result)
                Return (val = 1)
            End Using
        Catch ex As Exception
            ' Any failure, such as a connection or procedure error, reports the point as outside,
            ' so callers cannot tell an error from a negative answer.
            Return False
        End Try
    End Function

End Class
