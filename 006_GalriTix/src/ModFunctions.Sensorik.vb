' Loads telematics sensor data for deployment points into the shared table DT_EinsatzSensorik and
' renders the info panel for one GPS point into SP_TeleInfo. LoadTelePoiInfo reads
' DT_EinsatzSensorik to find sensor text or related GPS point IDs, so LoadSensorik has to run
' first. Both methods choose between a route through Telematik helpers and a direct SQL route, and
' boolUseNewProc switches between them. GetInParameterNames turns a comma-separated ID string into
' numbered SqlParameters so the direct queries can use IN lists. The direct queries run on a
' conn_SQL connection declared outside these methods, while the user lookups open their own
' short-lived connection.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Windows.Threading
Imports System.Threading.Timer
Imports cyneren.base.DataOperation
Imports cyneren.base

Partial Friend Module ModFunctions

#Region "Declarations..."

#End Region ' Declarations...


#Region "Sensorik für Einsatzpunkte"

    ''' <summary>
    ''' Replaces DT_EinsatzSensorik with sensor rows for the current user's filtered deployments;
    ''' TeleEinsatzIDs is a comma-separated list used only on the direct SQL route when no user ID
    ''' is found.
    ''' </summary>
    Sub LoadSensorik(TeleEinsatzIDs As String)

        ' Zero marks that no user could be resolved; it selects the fallback query that filters by
        ' TeleEinsatzIDs instead of the user's filter table.
        Dim lngActUserID As Long = 0

        Dim comm As SqlCommand, strSQL As String
        Dim rd As SqlDataReader
        Dim lstParams As New List(Of SqlParameter)

        If boolUseNewProc = True Then

            ' On this route a fresh connection serves both the user lookup and the Telematik load,
            ' and the Using block disposes it afterwards.
            Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strServer,
                                                                  strDatabase, strUser, strPassword, 5, True, True, Nothing, -1)

                lngActUserID = GetValues.GetUserID(Environment.UserName, lngActClientID, sqlConn)
                DT_EinsatzSensorik = Telematik.LoadSensorik_NEW("DT_EinsatzSensorik", lngActUserID, sqlConn)

            End Using

        Else

            ' If the lookup throws, the exception is swallowed, lngActUserID stays 0 and strSQL is
            ' still unset, so the fallback below builds the query.
            Try
                Using conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strServer,
                                                                              strDatabase, strUser, strPassword, 5, True, True, Nothing, -1)
                    lngActUserID = GetValues.GetUserID(Environment.UserName, lngActClientID, conn_SQL)
                End Using

                ' SensorWert becomes the Streustoff name for sensors 10 to 12, the text 'aktiv'
                ' for sensor 171 with value 2, and the raw value as text otherwise; GeräteGrID is
                ' the vehicle's group only when a sensor row exists and the device is active, else
                ' 0.
                strSQL = "SELECT tblTeleGPS.TeleGPSID, tblTeleGPSGeraet.Aktiv, tblTeleSensorStatic.Beschreibung, " &
                "IIF(tblTeleSensorStatic.TeleSensorID=10 Or tblTeleSensorStatic.TeleSensorID=11 " &
                "OR tblTeleSensorStatic.TeleSensorID=12,tblTeleStreustoffe.TeleStreustoffbezeichnung, " &
                "IIF(tblTeleSensorStatic.TeleSensorID=171 AND tblTeleSensorWert.SensorWert = 2,'aktiv',cast(tblTeleSensorWert.SensorWert As NVARCHAR(20))))  As SensorWert, " &
                "tblTeleSensorStatic.Einheit, tblGerätegruppe_1.Gerätegruppe, tblFahrzeugeundGeräte.Kennzeichen, " & "
                    tblTeleGPS.TeleEinsatzTypID, IIF(IsNull(tblTeleSensorStatic.TeleSensorID,0) >0 AND IsNull(tblTeleGPSGeraet.Aktiv,0) = 1,tblFahrzeugeundGeräte.GeräteGrID,0) As GeräteGrID, tblGerätegruppe.TeleRefGeräteGruppen
                    FROM tblFahrzeugeundGeräte RIGHT OUTER JOIN tblTeleEinsatz LEFT OUTER JOIN tblTeleGPS INNER JOIN tmptblFlexiFilterIDUser ON tblTeleGPS.TeleEinsatzID = tmptblFlexiFilterIDUser.FlexiFilterPK INNER JOIN tblGerätegruppe ON tblTeleGPS.TeleEinsatzTypID = tblGerätegruppe.TeleEinsatzTypID ON tblTeleEinsatz.ClientID = tblGerätegruppe.ClientID AND tblTeleEinsatz.TeleEinsatzID = tblTeleGPS.TeleEinsatzID LEFT OUTER JOIN tblTeleGPSGeraet ON tblTeleGPS.TeleGPSID = tblTeleGPSGeraet.TeleGPSID ON tblFahrzeugeundGeräte.FuGID = tblTeleGPSGeraet.FuGID LEFT OUTER JOIN tblTeleStreustoffe RIGHT OUTER JOIN tblTeleSensorWert ON tblTeleStreustoffe.TeleStreustoffFlagNr = tblTeleSensorWert.SensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID LEFT OUTER JOIN tblTeleSensorStatic ON tblTeleSensorWert.TeleSensorID = tblTeleSensorStatic.TeleSensorID LEFT OUTER JOIN tblGerätegruppe AS tblGerätegruppe_1 ON tblFahrzeugeundGeräte.GeräteGrID = tblGerätegruppe_1.GeräteGrID
                    WHERE (tmptblFlexiFilterIDUser.UserID = " & lngActUserID & ")
                    ORDER BY tblTeleGPS.TeleGPSID"

            Catch ex As Exception

            End Try

            ' Also reached when the user lookup failed, which guarantees strSQL is assigned before
            ' the command is built.
            If lngActUserID = 0 Then

                ' Same column list, but restricted to the given deployment IDs through named
                ' parameters; only this query fills lstParams, so the user-filter query runs with
                ' an empty parameter list.
                strSQL = "SELECT tblTeleGPS.TeleGPSID, tblTeleGPSGeraet.Aktiv, tblTeleSensorStatic.Beschreibung, " &
                "IIF(tblTeleSensorStatic.TeleSensorID=10 Or tblTeleSensorStatic.TeleSensorID=11 " &
                "OR tblTeleSensorStatic.TeleSensorID=12,tblTeleStreustoffe.TeleStreustoffbezeichnung, " &
                "IIF(tblTeleSensorStatic.TeleSensorID=171 AND tblTeleSensorWert.SensorWert = 2,'aktiv',cast(tblTeleSensorWert.SensorWert As NVARCHAR(20))))  As SensorWert, " &
                "tblTeleSensorStatic.Einheit, tblGerätegruppe_1.Gerätegruppe, tblFahrzeugeundGeräte.Kennzeichen, tblTeleGPS.TeleEinsatzTypID, " &
                "IIF(IsNull(tblTeleSensorStatic.TeleSensorID,0) >0 AND IsNull(tblTeleGPSGeraet.Aktiv,0) = 1,tblFahrzeugeundGeräte.GeräteGrID,0) As " &
                "GeräteGrID, tblGerätegruppe.TeleRefGeräteGruppen    
                    FROM tblFahrzeugeundGeräte RIGHT OUTER JOIN tblTeleEinsatz LEFT OUTER JOIN tblTeleGPS " &
                " INNER JOIN tblGerätegruppe ON tblTeleGPS.TeleEinsatzTypID = tblGerätegruppe.TeleEinsatzTypID " &
                "ON tblTeleEinsatz.ClientID = tblGerätegruppe.ClientID AND tblTeleEinsatz.TeleEinsatzID = tblTeleGPS.TeleEinsatzID LEFT OUTER JOIN tblTeleGPSGeraet ON tblTeleGPS.TeleGPSID = tblTeleGPSGeraet.TeleGPSID ON tblFahrzeugeundGeräte.FuGID = " &
                "tblTeleGPSGeraet.FuGID LEFT OUTER JOIN tblTeleStreustoffe RIGHT OUTER JOIN tblTeleSensorWert ON tblTeleStreustoffe.TeleStreustoffFlagNr = " &
                "tblTeleSensorWert.SensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID LEFT OUTER JOIN tblTeleSensorStatic ON " &
                "tblTeleSensorWert.TeleSensorID = tblTeleSensorStatic.TeleSensorID LEFT OUTER JOIN tblGerätegruppe AS tblGerätegruppe_1 ON " &
                "tblFahrzeugeundGeräte.GeräteGrID = tblGerätegruppe_1.GeräteGrID   
                    WHERE tblTeleEinsatz.TeleEinsatzID IN (" & GetInParameterNames(TeleEinsatzIDs, "TeleEinsatzID", lstParams) & ")
                    ORDER BY tblTeleGPS.TeleGPSID"
            End If

            Try
                ' conn_SQL here is not the Using variable above, which is out of scope and
                ' disposed; it names the connection declared outside this method, which must
                ' already be open.
                comm = New SqlCommand(strSQL, conn_SQL)
                comm.Parameters.AddRange(lstParams.ToArray())
                rd = comm.ExecuteReader()
                ' The table is replaced only after the reader opened; if the query throws, the
                ' exception is swallowed and DT_EinsatzSensorik keeps its previous contents.
                DT_EinsatzSensorik = New DataTable With {.TableName = "DT_EinsatzSensorik"}
                ' BeginLoadData suspends notifications, index maintenance and constraints while
                ' Load copies all reader rows.
                DT_EinsatzSensorik.BeginLoadData()
                DT_EinsatzSensorik.Load(rd)
                DT_EinsatzSensorik.EndLoadData()

            Catch ex As Exception

            Finally
                ' rd stays Nothing when ExecuteReader threw, hence the check before closing.
                If rd IsNot Nothing Then rd.Close()
            End Try


        End If

    End Sub

    Private Function GetInParameterNames(strIDs As String, strPrefix As String, lstParams As List(Of SqlParameter)) As String

        Dim lstNames As New List(Of String)

        ' Appending "" turns Nothing into an empty string; Split then returns one empty item, so
        ' even empty input produces one parameter with an empty value.
        For Each strID As String In Split(strIDs & "", ",")
            ' Names are numbered from 0 by the count in this call's own list, so each call starts
            ' again at 0 for its prefix.
            Dim strName As String = "@" & strPrefix & lstNames.Count
            lstParams.Add(New SqlParameter(strName, Trim(strID)))
            lstNames.Add(strName)
        Next

        Return Join(lstNames.ToArray(), ",")

    End Function

    ''' <summary>
    ''' Fills SP_TeleInfo with the fields and sensor data of one GPS point; Update selects whether a
    ''' new panel is built and attached or the existing panel is cleared and refilled.
    ''' </summary>
    Sub LoadTelePoiInfo(TeleGPSID As Long, Update As Boolean)

        Dim i As Integer, j As Integer
        Dim strWert As String, dblWert As Double

        Dim spTeleInfoTemp As New StackPanel


        Dim strInfoCSV() As String, lngTeleEinsatzID As Long
        Dim lstInfoSensorTyp As New List(Of String), lstInfoSensorAlarm As New List(Of String)
        Dim lstInfoSensor As New List(Of String), lstInfoWert As New List(Of String)
        Dim lstUnit As New List(Of String)
        Dim comm As SqlCommand, strSQL As String
        Dim rd As SqlDataReader
        Dim lstParams As New List(Of SqlParameter)

        Dim boolIsSchadpunkt As Boolean
        Dim strTeleGPSIDS As String
        Dim strSensorik As String = ""

        ' With Update a new empty panel replaces SP_TeleInfo and is attached to SP_PoiInfo at the
        ' end; otherwise the current panel is emptied and refilled in place.
        If Update = True Then
            SP_TeleInfo = spTeleInfoTemp
        Else
            SP_TeleInfo.Children.Clear()
        End If

        ' The point's info is a pipe-separated record; its last field is the Schadpunkt flag, read
        ' with CBool.
        strInfoCSV = Split(DicTeleInfo(TeleGPSID), "|")
        boolIsSchadpunkt = CBool(strInfoCSV(strInfoCSV.Count - 1))

        If boolUseNewProc = True And boolIsSchadpunkt = False Then

            ' Builds the sensor text from the already loaded DT_EinsatzSensorik; Schadpunkte skip
            ' this and keep an empty text.
            strSensorik = Telematik.GetSensorik_NEW(DT_EinsatzSensorik, TeleGPSID, "▪", "")

        End If

        ' For a Schadpunkt the deployment ID sits in the second-to-last field, for other points in
        ' field 14.
        If boolIsSchadpunkt = True Then lngTeleEinsatzID = strInfoCSV(strInfoCSV.Count - 2) _
                                                Else lngTeleEinsatzID = strInfoCSV(14)

        ' For a Schadpunkt the query fetches the first later GPS point of the same deployment
        ' whose sensor 158 value matches a catalog entry of group 5, plus any remark stored under
        ' sensor 159 for that deployment.
        If boolIsSchadpunkt = True Then

            '_____________________________________________________________________________

            strSQL = "SELECT TOP 1 tblTeleGPSGeraet.TeleGPSID, tblTeleKatalog.Kurzname, Bemerk.TeleBemerkung
            FROM ((tblTeleGPSGeraet LEFT JOIN (SELECT tblTeleGPSGeraet.TeleGPSID, tblTeleBemerkungen.TeleBemerkung 
            FROM ((tblTeleGPSGeraet INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleGPS ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID) INNER JOIN tblTeleBemerkungen ON tblTeleSensorWert.SensorWert = tblTeleBemerkungen.TeleBemerkID 
            WHERE (((tblTeleSensorWert.TeleSensorID)=159) AND ((tblTeleGPS.TeleEinsatzID)= @TeleEinsatzID)))  AS Bemerk ON tblTeleGPSGeraet.TeleGPSID = Bemerk.TeleGPSID) INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleKatalog ON tblTeleSensorWert.SensorWert = tblTeleKatalog.TeleKatalogID
            WHERE (((tblTeleGPSGeraet.TeleGPSID)>" & TeleGPSID & ") AND ((tblTeleSensorWert.TeleSensorID)=158) AND ((tblTeleKatalog.TeleKatalogGruppeID)=5) AND ((tblTeleGPSGeraet.TeleGPSID) IN (SELECT tblTeleGPS.TeleGPSID FROM tblTeleGPS WHERE tblTeleGPS.TeleEinsatzID=@TeleEinsatzID)))
            ORDER BY tblTeleGPSGeraet.TeleGPSID"
            ' One parameter serves both uses of @TeleEinsatzID in the query, since SQL Server
            ' resolves repeated references by name.
            lstParams.Add(New SqlParameter("@TeleEinsatzID", strInfoCSV(strInfoCSV.Count - 2)))

        Else

            ' Collects the GPS point IDs whose sensor rows belong to this point, as a
            ' comma-separated string taken from DT_EinsatzSensorik.
            strTeleGPSIDS = Telematik.GetTeleGPSIDForSensorik(TeleGPSID, DT_EinsatzSensorik)

            ' An empty result becomes "0", so the IN list gets a numeric value instead of one
            ' empty parameter.
            If Len(strTeleGPSIDS & "") = 0 Then strTeleGPSIDS = "0"

            ' Umrechnung is used below as the divisor that scales each numeric sensor value.
            strSQL = "SELECT Kennzeichen,Gerätegruppe, Beschreibung, SensorWert, Einheit, Umrechnung
            FROM vw_TeleEinsatzPunktSensorDaten
            WHERE TeleEinsatzID=" & lngTeleEinsatzID & " and TeleGPSID In (" & GetInParameterNames(strTeleGPSIDS, "TeleGPSID", lstParams) & ")"

        End If


        ' Runs on the conn_SQL connection declared outside this method, which must be open at this
        ' point.
        comm = New SqlCommand(strSQL, conn_SQL)
        comm.Parameters.AddRange(lstParams.ToArray())

        ' ExecuteReader sits outside the Try, so a query failure leaves this method without
        ' reaching the Finally below.
        rd = comm.ExecuteReader()

        Try
        Do While rd.Read

            If boolIsSchadpunkt = True Then

                ' Only Stramot records add entries; for other Schadpunkte rows are read but
                ' ignored, leaving lstInfoSensor empty and suppressing the sensor section.
                If strInfoCSV(10) = "Stramot" Then


                    lstInfoSensor.Add(rd.GetValue(0))
                    ' Fields 12 to 16, the catalog short name and the remark are joined by line
                    ' breaks; the last line, the remark, is left out of the bullet list and shown
                    ' under "Beschreibung" instead.
                    lstInfoSensorTyp.Add(strInfoCSV(12) & vbCrLf & strInfoCSV(13) & vbCrLf & strInfoCSV(14) & vbCrLf & strInfoCSV(15) & vbCrLf & strInfoCSV(16) & vbCrLf & rd.GetValue(1) & vbCrLf & Nz(rd.GetValue(2)))
                    lstInfoSensorAlarm.Add(Nz(rd.GetValue(2)))
                    lstInfoWert.Add("")
                    lstUnit.Add("")


                    ' --- stramot --- per punkt aktuelle daten aus schadstelle

                    Dim lstSchadstelle As List(Of String) = Telematik.GetStramotSchaden(lngTeleEinsatzID, TeleGPSID, conn_SQL)
                    ' Fields 8 and 4 are overwritten with the current damage-site data before the
                    ' display loop prints them as Abschnitt and station.
                    If lstSchadstelle IsNot Nothing AndAlso lstSchadstelle.Count > 0 Then

                        strInfoCSV(8) = Split(lstSchadstelle(0), "|")(2)
                        strInfoCSV(4) = Split(lstSchadstelle(0), "|")(3)

                    End If

                End If
            Else

                ' A missing conversion factor defaults to 1, so the value is shown unscaled.
                dblWert = Nz(rd.GetValue(5), 1)

                ' Rows with value "0" are skipped unless their unit is "C°", so a zero temperature
                ' still appears.
                If Nz(rd.GetValue(4), "0") <> "C°" And rd.GetValue(3) = "0" Then Continue Do

                lstInfoSensor.Add(rd.GetValue(0))
                lstInfoSensorTyp.Add(rd.GetValue(1))
                lstInfoSensorAlarm.Add(rd.GetValue(2))

                ' Status rows with value "2" show "Aktiv" in the unit slot and an empty value.
                If rd.GetValue(2) = "Status" Then

                    If rd.GetValue(3) = "2" Then
                        lstInfoWert.Add("") : lstUnit.Add("Aktiv")
                    Else
                        ' The value is divided by the conversion factor, e.g. "250" with
                        ' Umrechnung 10 shows 25.
                        lstInfoWert.Add(rd.GetValue(3) / dblWert)
                        lstUnit.Add(Nz(rd.GetValue(4)))
                    End If
                Else

                    ' Non-numeric values such as Streustoff names are shown as they are, without
                    ' scaling.
                    If IsNumeric(rd.GetValue(3)) Then
                        lstInfoWert.Add(rd.GetValue(3) / dblWert)
                    Else
                        lstInfoWert.Add(rd.GetValue(3))
                    End If

                    lstUnit.Add(Nz(rd.GetValue(4)))

                End If
            End If
        Loop

        Finally
            ' Closes the reader even if a row fails to convert, so conn_SQL can run the next
            ' command.
            rd.Close()
        End Try

        j = 0
        ' j is increased with i on every pass, so each Case picks a position in the record; the
        ' resulting order on the panel is 0, 1, 2, 3, 6, 8, 9.
        For i = 0 To strInfoCSV.Count - 1

            Dim tbTxt As New TextBlock
            Select Case j

                Case 0 : strWert = "Zeitstempel"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak) :
                    tbTxt.Inlines.Add(strInfoCSV(0)) : tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, -5, 0, 5)

                Case 1 : strWert = "Einsatztyp"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak) :
                        tbTxt.Inlines.Add(strInfoCSV(1)) : tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    ' The square after the type name takes its colour from
                    ' DicTeleEinsatzTypColors, looked up by the type text in field 1.
                    tbTxt.Inlines.Add(" ■") : tbTxt.Inlines.LastInline.Foreground = DicTeleEinsatzTypColors(strInfoCSV(1))
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                Case 9 : strWert = "Höhe"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak)
                    ' Schadpunkt heights are divided by 100, e.g. 1234 is shown as 12.34 m; other
                    ' points show the value unchanged.
                    Dim lngWert As Long = Functions.Nz(strInfoCSV(2), 0)
                    If boolIsSchadpunkt = True Then
                        tbTxt.Inlines.Add(lngWert / 100 & " m")
                    Else
                        tbTxt.Inlines.Add(lngWert & " m")
                    End If
                    tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                Case 8 : strWert = "Geschwindigkeit"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak)
                    Dim dblTempo As Double = Functions.Nz(strInfoCSV(3), 0)
                    If boolIsSchadpunkt = True Then
                        ' Schadpunkt speeds are multiplied by 0.00036, e.g. 10000 gives 3.6 km/h;
                        ' other points are only rounded to two decimals.
                        tbTxt.Inlines.Add(Math.Round(dblTempo * 0.00036, 2) & " km/h")
                    Else
                        tbTxt.Inlines.Add(Math.Round(dblTempo, 2) & " km/h")
                    End If
                    tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                ' The label comes from the main window, and the value is field 4, which the
                ' Stramot branch may have replaced.
                Case 6 : strWert = Member_MainWindows.Stationierungsbezeichnung
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak) :
                    tbTxt.Inlines.Add(strInfoCSV(4)) : tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                Case 2 : strWert = "Straße"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak) :
                        tbTxt.Inlines.Add(strInfoCSV(6) & " " & strInfoCSV(7)) : tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                Case 3 : strWert = "Abschnitt"
                    tbTxt.Inlines.Add(strWert) : tbTxt.Inlines.Add(New LineBreak) :
                    tbTxt.Inlines.Add(strInfoCSV(8)) : tbTxt.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    tbTxt.Margin = New Thickness(0, 0, 0, 5)

                Case Else

            End Select

            ' Positions handled by Case Else leave the TextBlock empty, so only labelled fields
            ' are added.
            If Len(tbTxt.Text & "") > 0 Then

                tbTxt.Foreground = Colors.Default_Black : tbTxt.FontSize = 12 : SP_TeleInfo.Children.Add(tbTxt)

            End If

            j += 1

        Next i

        Dim tbTextBlock As New TextBlock

        If boolIsSchadpunkt = True Then
            tbTextBlock.Text = "Schadpunkt"
        Else
            tbTextBlock.Text = "Sensorik"
        End If

        tbTextBlock.FontWeight = FontWeights.SemiBold : tbTextBlock.Foreground = Colors.Default_Black
        tbTextBlock.FontSize = 12
        tbTextBlock.Margin = New Thickness(0, 0, 0, 0)
        ' The section header appears only when at least one sensor or Schadpunkt entry was
        ' collected.
        If lstInfoSensor.Count > 0 Then SP_TeleInfo.Children.Add(tbTextBlock)

        '_________________________sensordaten hinzufuegen

        If boolUseNewProc = True Then

            Dim tbHeaderSensorik As New TextBlock With {.Text = "Sensorik", .Foreground = Colors.Default_Black, .FontSize = 12,
                                                  .FontWeight = FontWeights.SemiBold}

            ' Avoids a second "Sensorik" header when the one above was already added for a
            ' non-Schadpunkt with sensor rows.
            If boolIsSchadpunkt = True Or lstInfoSensor.Count = 0 Then SP_TeleInfo.Children.Add(tbHeaderSensorik)

            ' Added even when empty; for a Schadpunkt strSensorik stays "" because GetSensorik_NEW
            ' was not called.
            Dim tbSensorik As New TextBlock With {.Text = strSensorik, .Foreground = Colors.Default_Black, .FontSize = 12}
            SP_TeleInfo.Children.Add(tbSensorik)

        Else

            ' Holds the previous row's key so that consecutive rows with the same key share one
            ' bullet heading.
            Dim strHelp As String = ""

            For i = 0 To lstInfoSensor.Count - 1

                Dim tbSensorTyp As New TextBlock With {.Foreground = Colors.Default_Black, .FontSize = 12}

                ' Only adjacent equal keys are grouped, so the grouping follows the order in which
                ' the rows were read.
                If strHelp <> lstInfoSensor(i) Then

                    If boolIsSchadpunkt = True Then
                        ' The loop stops before the last line, the remark, which appears below
                        ' under "Beschreibung"; each bullet line ends with a line break.
                        For j = 0 To Split(lstInfoSensorTyp(i), vbCrLf).Count - 2
                            tbSensorTyp.Text = tbSensorTyp.Text & "● " & Split(lstInfoSensorTyp(i), vbCrLf)(j)
                            If j < Split(lstInfoSensorTyp(i), vbCrLf).Count - 1 Then tbSensorTyp.Text = tbSensorTyp.Text & vbCrLf
                        Next j
                    Else
                        tbSensorTyp.Text = "● " & lstInfoSensorTyp(i)
                    End If

                    SP_TeleInfo.Children.Add(tbSensorTyp)

                    tbSensorTyp = New TextBlock : tbSensorTyp.TextWrapping = TextWrapping.Wrap
                    tbSensorTyp.Foreground = Colors.Default_Black

                    If boolIsSchadpunkt = True Then

                        Dim tbHeaderSensor As New TextBlock With {.Text = "Beschreibung", .FontWeight = FontWeights.SemiBold,
                                                          .Foreground = Colors.Default_Black}
                        SP_TeleInfo.Children.Add(tbHeaderSensor)
                        tbSensorTyp.Text = lstInfoSensorAlarm(i)
                        SP_TeleInfo.Children.Add(tbSensorTyp)

                    Else

                        ' The 11-unit left margin indents the value line under its bullet heading.
                        tbSensorTyp.Margin = New Thickness(11, 0, 0, 0)
                        tbSensorTyp.Text = lstInfoSensorAlarm(i) & ": " & lstInfoWert(i) & lstUnit(i)
                        SP_TeleInfo.Children.Add(tbSensorTyp)

                    End If


                Else

                    ' Later rows of the same group add only an indented value line with no new
                    ' bullet.
                    tbSensorTyp = New TextBlock With {.Text = lstInfoSensorAlarm(i) & ": " & lstInfoWert(i) &
                                                  lstUnit(i), .Margin = New Thickness(11, 0, 0, 0),
                                .Foreground = Colors.Default_Black, .FontSize = 12}
                    SP_TeleInfo.Children.Add(tbSensorTyp)

                End If

                strHelp = lstInfoSensor(i)

            Next i

        End If

        ' Only a newly built panel is attached here; without Update the existing panel was
        ' refilled where it already is.
        If Update = True Then Member_MainWindows.SP_PoiInfo.Children.Add(SP_TeleInfo)


    End Sub

#End Region

End Module
