' Backs a page that shows the jobs chosen in a user filter and, for one selected GPS point, a
' panel of rows describing that point. LoadEinsatzdaten fills the job table and may start a
' background thread that loads sensor data. SetPunktInfos rebuilds the point panel from
' DT_EinsatzPunktdaten and from lookup dictionaries filled by LoadStationsbereich, then calls
' GetSensorik to fill the sensor row. The boolStramot flag switches between two modes:
' damage-point mode, which reads damage details from the database, and sensor mode, which formats
' values from DT_EinsatzSensorik_NEW. Several fields hold the state of the last point shown, and
' other members of the class read them.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Partial Public Class MainPage_Einsatzmanager
    Inherits Page


    ''' <summary>
    ''' ID of the point the panel shows. SetPunktInfos sets it before it tests for zero, so a zero
    ''' ID is stored here too.
    ''' </summary>
    Public lngActTeleGPSID As Long
    ''' <summary>
    ''' Shown as the "Fahrzeug" row of the panel. It is read here but never assigned in this file.
    ''' </summary>
    Private strActKFZ As String
    ''' <summary>
    ''' Shown as the "Personal" row of the panel. It is read here but never assigned in this file.
    ''' </summary>
    Private strActPersonal As String
    ''' <summary>
    ''' Both text fields are reset to "" for each new point and filled only in damage-point mode by
    ''' GetSensorik. strActSchadbild holds the DTstramot(13) text, a "|", and the catalog short
    ''' name.
    ''' </summary>
    Private strActSchadbild As String
    Private strActBeschreibung As String
    ''' <summary>
    ''' Holds the Zeitstempel value of the last point whose row was found in DT_EinsatzPunktdaten.
    ''' </summary>
    Private strActSelectedTime As String
    ''' <summary>
    ''' Background thread that runs LoadSensorik. LoadEinsatzdaten replaces it on each call and
    ''' never joins it.
    ''' </summary>
    Private ThreadLoadSensorik As System.Threading.Thread

    ''' <summary>
    ''' Jobs in the current user's filter, rebuilt by each call to LoadEinsatzdaten.
    ''' </summary>
    Private DT_Einsatzdaten As DataTable
    ''' <summary>
    ''' Point rows of the job. SetPunktInfos finds a point here by TeleGPSID, and LoadEinsatzdaten
    ''' sizes the sliders from its row count. It must not be Nothing when SetPunktInfos is called
    ''' with a non-zero ID.
    ''' </summary>
    Public DT_EinsatzPunktdaten As DataTable
    ''' <summary>
    ''' Sensor table passed to GetSensorik_NEW in sensor mode. It is used only after
    ''' CheckAndLoadSensorik_NEW has run.
    ''' </summary>
    Private DT_EinsatzSensorik_NEW As DataTable
    ''' <summary>
    ''' True selects damage-point mode. This changes the panel rows, the media hints, the SQL used
    ''' in GetSensorik, and whether the sensor thread starts.
    ''' </summary>
    Public boolStramot As Boolean

#Region "LOAD DATA"

#Region "LOAD EINSATZDATEN"

    ''' <summary>
    ''' The job IDs come from tmptblFlexiFilterIDUser rows for the current user, with lngActUserID
    ''' written straight into the text. The GROUP BY lists every selected column, so it collapses
    ''' repeated rows into one. That happens, for example, when the filter table holds the same ID
    ''' twice for this user.
    ''' </summary>
    Private Sub LoadEinsatzdaten()
        Dim strSQL As String = "Select vw_TeleEinsatzDaten.TeleEinsatzID, vw_TeleEinsatzDaten.Datum, " &
                "vw_TeleEinsatzDaten.Von, vw_TeleEinsatzDaten.Bis, vw_TeleEinsatzDaten.Standz, vw_TeleEinsatzDaten.Dist, " &
                "vw_TeleEinsatzDaten.GesamtDauer, vw_TeleEinsatzDaten.Sole, vw_TeleEinsatzDaten.SolemengeInLiter, " &
                "vw_TeleEinsatzDaten.Salz, vw_TeleEinsatzDaten.Güte, vw_TeleEinsatzDaten.Geraete, vw_TeleEinsatzDaten.SonstGeometrien, " &
                "vw_TeleEinsatzDaten.Strassen, vw_TeleEinsatzDaten.Subunternehmer, vw_TeleEinsatzDaten.Personal, vw_TeleEinsatzDaten.Kennzeichen, " &
                "vw_TeleEinsatzDaten.Fahrzeugbeschreibung, vw_TeleEinsatzDaten.FzMedesNr, vw_TeleEinsatzDaten.InternStatus, vw_TeleEinsatzDaten.Dateiname, " &
                "vw_TeleEinsatzDaten.DauArchiveFile, vw_TeleEinsatzDaten.DauCreated, vw_TeleEinsatzDaten.DauExported, vw_TeleEinsatzDaten.DauReasonNotExported, " &
                "vw_TeleEinsatzDaten.TeleEinsatzTypID, vw_TeleEinsatzDaten.ClientDescription, vw_TeleEinsatzDaten.StellenNr, vw_TeleEinsatzDaten.ClientID, " &
                "vw_TeleEinsatzDaten.Year, vw_TeleEinsatzDaten.Baulast, vw_TeleEinsatzDaten.TeleVersionID, vw_TeleEinsatzDaten.SNMobilteil, " &
                "vw_TeleEinsatzDaten.ExportStatus, vw_TeleEinsatzDaten.CalcDist, vw_TeleEinsatzDaten.FUGID " &
                "FROM vw_TeleEinsatzDaten INNER JOIN tmptblFlexiFilterIDUser ON vw_TeleEinsatzDaten.TeleEinsatzID = tmptblFlexiFilterIDUser.FlexiFilterPK " &
                "WHERE (tmptblFlexiFilterIDUser.UserID = " & lngActUserID & ") " &
                "GROUP BY vw_TeleEinsatzDaten.TeleEinsatzID, vw_TeleEinsatzDaten.Datum, " &
                    "vw_TeleEinsatzDaten.Von, vw_TeleEinsatzDaten.Bis, vw_TeleEinsatzDaten.Standz, vw_TeleEinsatzDaten.Dist, " &
                    "vw_TeleEinsatzDaten.GesamtDauer, vw_TeleEinsatzDaten.Sole, vw_TeleEinsatzDaten.SolemengeInLiter, " &
                    "vw_TeleEinsatzDaten.Salz, vw_TeleEinsatzDaten.Güte, vw_TeleEinsatzDaten.Geraete, vw_TeleEinsatzDaten.SonstGeometrien, " &
                    "vw_TeleEinsatzDaten.Strassen, vw_TeleEinsatzDaten.Subunternehmer, vw_TeleEinsatzDaten.Personal, vw_TeleEinsatzDaten.Kennzeichen, " &
                    "vw_TeleEinsatzDaten.Fahrzeugbeschreibung, vw_TeleEinsatzDaten.FzMedesNr, vw_TeleEinsatzDaten.InternStatus, vw_TeleEinsatzDaten.Dateiname, " &
                    "vw_TeleEinsatzDaten.DauArchiveFile, vw_TeleEinsatzDaten.DauCreated, vw_TeleEinsatzDaten.DauExported, vw_TeleEinsatzDaten.DauReasonNotExported, " &
                    "vw_TeleEinsatzDaten.TeleEinsatzTypID, vw_TeleEinsatzDaten.ClientDescription, vw_TeleEinsatzDaten.StellenNr, vw_TeleEinsatzDaten.ClientID, " &
                    "vw_TeleEinsatzDaten.Year, vw_TeleEinsatzDaten.Baulast, vw_TeleEinsatzDaten.TeleVersionID, vw_TeleEinsatzDaten.SNMobilteil, " &
                    "vw_TeleEinsatzDaten.ExportStatus, vw_TeleEinsatzDaten.CalcDist, vw_TeleEinsatzDaten.FUGID " &
                "ORDER BY TeleEinsatzID"

        ' The connection, command and reader are all disposed when the block ends, and the reader
        ' is fully used up by Load before that.
        Using connection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, connection)
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' A new DataTable replaces the old one, so rows from an earlier filter do not
                    ' remain.
                    DT_Einsatzdaten = New DataTable With {.TableName = "DT_Einsatzdaten"}

                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' Load runs. EndLoadData turns them back on.
                    DT_Einsatzdaten.BeginLoadData()
                    DT_Einsatzdaten.Load(reader)
                    DT_Einsatzdaten.EndLoadData()
                End Using
            End Using
        End Using

        'Start new Thread to load Sensors 
        If (Not boolStramot) Then
            ' IsBackground lets the process end while sensor loading is still running. The thread
            ' is started only in sensor mode.
            ThreadLoadSensorik = New System.Threading.Thread(AddressOf LoadSensorik) With {.IsBackground = True}
            ThreadLoadSensorik.Start()
        End If

        ' Both sliders get the point count as their Maximum, and the drive slider goes back to 0.
        If (Not IsNothing(DT_EinsatzPunktdaten)) Then
            Try
                Slider_Drive.Maximum = DT_EinsatzPunktdaten.Rows.Count
                Slider_Drive.Value = 0
                Slider_Hoehenprofil.Maximum = DT_EinsatzPunktdaten.Rows.Count

                ' Reading Rows(0) throws when the table has no rows. The empty Catch swallows that
                ' error, so with zero rows both sliders end at Maximum 0 and the two time labels
                ' keep their old text.
                TeBlo_Start.Text = CDate(DT_EinsatzPunktdaten.Rows(0).Item("von")).ToLongTimeString
                TeBlo_Ende.Text = CDate(DT_EinsatzPunktdaten.Rows(0).Item("bis")).ToLongTimeString
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Entry point for ThreadLoadSensorik. It runs on the worker thread, not the UI thread.
    ''' </summary>
    Private Sub LoadSensorik()
        ' The mode flag is checked again here, and the work is also skipped when boolTerminal is
        ' set. CheckAndLoadSensorik_NEW is called again synchronously by GetSensorik in sensor
        ' mode.
        If (Not boolStramot And Not boolTerminal) Then CheckAndLoadSensorik_NEW()
    End Sub

#End Region 'LOAD EINSATZDATEN

#End Region 'LOAD DATA

#Region "SET SENSOR VALUES"

    ''' <summary>
    ''' Rebuilds the point panel for one GPS point. When boolTerminal is set the method does
    ''' nothing. When TeleGPSID is 0 it clears the panel and shows the no-data control.
    ''' </summary>
    Public Sub SetPunktInfos(ByVal TeleGPSID As Long)

        If (Not boolTerminal) Then
            ' In damage-point mode the media grid is turned off first. Adding media is then
            ' described as possible only for damage points, and the media block at the end of this
            ' method reloads media only for those points.
            If (boolStramot) Then
                UC_Media.GridMedia.IsEnabled = False
                UC_Media.SetSubLabel("Medien können nur bei Schadpunkten hinzugefügt werden.")
            Else
                UC_Media.SetSubLabel("Medien können über 'Hinzufügen', Drag and Drop oder das Kontextmenü zugeordnet werden.")
            End If

            ' The panel is cleared and the state is reset before the zero-ID check. Choosing "no
            ' point" therefore removes the old rows and still stores 0 in lngActTeleGPSID.
            SP_Sensorik.Children.Clear()
            lngActTeleGPSID = TeleGPSID
            strActSchadbild = ""
            strActBeschreibung = ""

            ' This panel is passed on to GetSensorik but is never added to the visible tree here.
            Dim SP_Beschreibung As StackPanel = New StackPanel With {
                .Margin = New Thickness(0, 0, 0, 10)
            }


            ' It stays "" when the point is not found. The media block at the end then treats the
            ' point as not a Dokumentation point.
            Dim strEinsatztyp As String = ""


            If (TeleGPSID = 0) Then
                UC_NoData_Sensorik.Visibility = Visibility.Visible
                Exit Sub
            Else
                UC_NoData_Sensorik.Visibility = Visibility.Collapsed
            End If

            ' With one job selected, the page-wide current ID is used. With several selected, the
            ' point may belong to any of them, so its job is looked up from the point ID through a
            ' short-lived connection.
            Dim lngActEinsatzID As Long = MainPagePropertys.lngActID

            If (MainPagePropertys.DGFlexi.SelectedItems.Count > 1) Then 'bei mehreren Einsätzen muss der Punkt-/Sensorikeinsatz aus dem diesem Punkt holen
                Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    lngActEinsatzID = cyneren.base.Telematik.GetTeleEinsatzIDFromTeleGPSID(TeleGPSID, SQLConn)
                End Using
            End If

            Dim DR As DataRow = Nothing
            ' Select takes a filter expression such as "TeleGPSID = 4711" and returns every
            ' matching row. Only the first is used. If nothing matches, no rows are added, and
            ' only the media block below still runs.
            Dim DRs As DataRow() = DT_EinsatzPunktdaten.Select("TeleGPSID = " & TeleGPSID)
            If (Not DRs Is Nothing) Then
                If (DRs.Length > 0) Then
                    DR = DRs(0)
                End If
            End If


            If (Not IsNothing(DR)) Then

                ' Each row is added to SP_Sensorik as it is built, so the order of Add calls sets
                ' the display order. The order is: job, personnel, vehicle, time, job type, road,
                ' optional place, station, speed, height, optional remarks, and last the sensor
                ' row.
                Dim UC_1 As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Einsatznummer",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_flag_24px.png",
                    .UC_Values = lngActEinsatzID,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_1)


                Dim UC_Personal As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Personal",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_driver_24px.png",
                    .UC_Values = strActPersonal,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_Personal)

                Dim UC_KFZ As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Fahrzeug",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_kfz_24px.png",
                    .UC_Values = strActKFZ,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_KFZ)


                Dim UC_Date As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Zeitstempel",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_time_24px.png",
                    .UC_Values = DR("Zeitstempel"),
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_Date)


                ' The color is looked up with the raw job type before the label may be renamed
                ' below. A "Dokumentation" point therefore shows the text "Schadpunkt" with the
                ' Dokumentation color.
                Dim UC_Einsatztyp As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Einsatztyp",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_einsatztyp_24px.png",
                    .UC_Values = DR("EinsatzTyp"),
                    .UC_EinsatzTypColor = DicTeleEinsatzTypColors(DR("EinsatzTyp")),
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                If (DR("EinsatzTyp") = "Dokumentation") Then
                    UC_Einsatztyp.UC_Values = "Schadpunkt"
                End If

                SP_Sensorik.Children.Add(UC_Einsatztyp)


                Dim UC_Strasse As UC_TeleSensordaten

                ' Abschnitt um Kommentar bereinigen
                Dim abschnitt As String = Functions.Nz(DR("Abschnitt"))
                ' Only in damage-point mode, and only outside admin mode, is the text cut at the
                ' first "(". InStr is 1-based, so "B 12 (Baustelle)" gives i = 6, keeps 5
                ' characters, and trims to "B 12". Admins see the full text.
                If (Not boolAdminMode And boolStramot) Then
                    Dim i As Integer = InStr(abschnitt, "(")
                    If (i > 0) Then
                        abschnitt = Trim(Left(abschnitt, i - 1))
                    End If
                End If

                UC_Strasse = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Straße / Abschnitt",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_street_24px.png",
                    .UC_Values = abschnitt,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_Strasse)

                If (boolStramot) Then
                    Dim UC_Schadort As UC_TeleSensordaten
                    ' The damage place comes from DicSchadort, which LoadStationsbereich fills. It
                    ' shows "-" when the point is missing.
                    UC_Schadort = New UC_TeleSensordaten With {
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_Title = "Schadort",
                            .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_sensor_24px.png",
                            .UC_Values = GetSchadort(TeleGPSID),
                            .HorizontalAlignment = HorizontalAlignment.Stretch
                        }
                    SP_Sensorik.Children.Add(UC_Schadort)
                End If


                ' The station range comes from DicStationsbereich and shows "-" when the point has
                ' no entry.
                Dim UC_km As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Station / Km (Bereich)",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_km_24px.png",
                    .UC_Values = GetStationsbereich(TeleGPSID),
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_km)


                ' AwayFromZero rounds midpoints up in size. A stored 47.125 becomes "47.13 km/h",
                ' where the default rounding to even would give 47.12.
                Dim UC_Speed As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Geschwindigkeit",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_kmh_24px.png",
                    .UC_Values = Math.Round(CDbl(DR("KMh")), 2, MidpointRounding.AwayFromZero) & " km/h",
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_Speed)


                Dim UC_HÖhe As UC_TeleSensordaten = New UC_TeleSensordaten With {
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_Title = "Höhe",
                    .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_altitude_24px.png",
                    .UC_Values = DR("HöheNN") & " m",
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                SP_Sensorik.Children.Add(UC_HÖhe)

                ' The sensor row is created with "-" first so GetSensorik can overwrite its value
                ' later. Damage-point mode gives it a different title and icon.
                Dim UC_Sensorik As UC_TeleSensordaten = New UC_TeleSensordaten With {
                        .Margin = New Thickness(0, 2.5, 0, 2.5),
                        .UC_Title = "Sensorik",
                        .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_sensor_24px.png",
                        .UC_Values = "-",
                        .HorizontalAlignment = HorizontalAlignment.Stretch
                    }

                ' It stays Nothing outside damage-point mode. GetSensorik touches it only in that
                ' mode, so passing Nothing is harmless there.
                Dim UC_Beschreibung As UC_TeleSensordaten
                If (boolStramot) Then
                    UC_Sensorik.UC_Title = "Schadpunkt"
                    UC_Sensorik.UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_schadpunkt_24px.png"
                    UC_Beschreibung = New UC_TeleSensordaten With {
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_Title = "Ergänzungen",
                            .UC_Media = "/ValtaRel;component/Medien/Icons/sensorik_description_24px.png",
                            .UC_Values = "-",
                            .HorizontalAlignment = HorizontalAlignment.Stretch
                        }
                    SP_Sensorik.Children.Add(UC_Beschreibung)
                End If


                ' Added after the optional remarks row, so the sensor or damage row is always last
                ' in the panel.
                SP_Sensorik.Children.Add(UC_Sensorik)

                ' The raw type, not the renamed "Schadpunkt" label, is kept. GetSensorik and the
                ' media block both compare against "Dokumentation".
                strEinsatztyp = DR("EinsatzTyp")
                strActSelectedTime = DR("Zeitstempel")

                GetSensorik(strEinsatztyp, TeleGPSID, SP_Beschreibung, UC_Sensorik, UC_Beschreibung)
            End If


            ' In damage-point mode, only Dokumentation points get a media search, along with the
            ' drag-and-drop hint. For every other point, including one not found, the media
            ' control is reset.
            If (boolStramot) Then
                If (strEinsatztyp = "Dokumentation") Then
                    UC_Media.SearchMedia(MainPagePropertys.lngAreaID, TeleGPSID, Nothing, TabControl_More, False, False, True)
                    UC_Media.SetSubLabel("Medien können über 'Hinzufügen', Drag and Drop oder das Kontextmenü zugeordnet werden.")
                Else
                    UC_Media.ResetMedia()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns "-" when the dictionary is Nothing, the key is missing, or the stored value is
    ''' Nothing. An empty string stored in the dictionary comes back as "" rather than "-".
    ''' </summary>
    Private Function GetStationsbereich(ByVal TeleGPS As Long) As String
        GetStationsbereich = "-"
        If (Not IsNothing(DicStationsbereich)) Then
            If (DicStationsbereich.ContainsKey(TeleGPS)) Then
                If (Not IsNothing(DicStationsbereich(TeleGPS))) Then
                    GetStationsbereich = DicStationsbereich(TeleGPS)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same lookup-with-"-" fallback as GetStationsbereich, but reads DicSchadort.
    ''' </summary>
    Private Function GetSchadort(ByVal TeleGPS As Long) As String
        GetSchadort = "-"
        If (Not IsNothing(DicSchadort)) Then
            If (DicSchadort.ContainsKey(TeleGPS)) Then
                If (Not IsNothing(DicSchadort(TeleGPS))) Then
                    GetSchadort = DicSchadort(TeleGPS)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds both per-point dictionaries for one job. Both must already exist, because Clear is
    ''' called on them directly.
    ''' </summary>
    Private Sub LoadStationsbereich(ByVal TeleEinsatzID As Long)
        DicStationsbereich.Clear()
        DicSchadort.Clear()
        ' The job ID is passed as a SQL parameter, unlike the string-built queries elsewhere in
        ' this file.
        Dim strSQL As String = "Select TeleGPSID, StationsBereich, Ortsbezeichnung FROM dbo.vw_TeleSchaeden WHERE TeleEinsatzID=@TeleEinsatzID"

        Using connection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, connection)
                command.Parameters.AddWithValue("@TeleEinsatzID", TeleEinsatzID)
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read
                        ' Only the first row for each TeleGPSID is kept in each dictionary. Later
                        ' rows with the same point are ignored, so the row order the view returns
                        ' decides which one wins.
                        If (Not DicStationsbereich.ContainsKey(CLng(reader("TeleGPSID")))) Then
                            DicStationsbereich.Add(CLng(reader("TeleGPSID")), CStr(cyneren.base.Functions.Nz(reader("StationsBereich"))))
                        End If
                        If (Not DicSchadort.ContainsKey(CLng(reader("TeleGPSID")))) Then
                            Dim str As String = CStr(cyneren.base.Functions.Nz(reader("Ortsbezeichnung")))
                            ' The place name is always cut at the first "(" here, with no admin or
                            ' mode check, and then trimmed. For example, " Brücke Nord (links)"
                            ' becomes "Brücke Nord".
                            Dim i As Integer = InStr(str, "(")
                            If (i > 0) Then
                                str = Left(str, i - 1)
                            End If
                            str = Trim(str)
                            If (Not DicSchadort.ContainsKey(CLng(reader("TeleGPSID")))) Then
                                DicSchadort.Add(CLng(reader("TeleGPSID")), str)
                            End If
                        End If
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Fills the value of UC_Sensorik, and in damage-point mode also UC_Beschreibung and the two
    ''' text fields. It opens its own connection for the whole call.
    ''' </summary>
    Private Sub GetSensorik(ByVal strEinsatztyp As String, ByVal TeleGPSID As Long, ByVal SP As StackPanel, ByVal UC_Sensorik As UC_TeleSensordaten, ByVal UC_Beschreibung As UC_TeleSensordaten)
        Dim alt_Beschreibung As String = ""

        Using sqlVerbindung As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim SQL As String
            If (boolStramot) Then
                ' The job is taken from the point itself, not from the page selection, so the
                ' subquery and the outer filter both stay within the point's own job.
                Dim lngPunktEinsatzID As Long = cyneren.base.Telematik.GetTeleEinsatzIDFromTeleGPSID(TeleGPSID, sqlVerbindung)

                ' TOP 1 with TeleGPSID greater than the selected ID, ordered ascending, picks the
                ' first later point of the same job that carries sensor 158 in catalog group 5. The LEFT JOIN
                ' keeps that point even when no sensor-159 remark exists, in which case
                ' TeleBemerkung is NULL. Column 1 is Kurzname and column 2 is the remark.
                SQL = "Select TOP 1 tblTeleGPSGeraet.TeleGPSID, tblTeleKatalog.Kurzname, Bemerk.TeleBemerkung
                FROM ((tblTeleGPSGeraet LEFT JOIN (SELECT tblTeleGPSGeraet.TeleGPSID, tblTeleBemerkungen.TeleBemerkung 
                FROM ((tblTeleGPSGeraet INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleGPS ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID) INNER JOIN tblTeleBemerkungen ON tblTeleSensorWert.SensorWert = tblTeleBemerkungen.TeleBemerkID 
                WHERE (((tblTeleSensorWert.TeleSensorID)=159) AND ((tblTeleGPS.TeleEinsatzID)= " & lngPunktEinsatzID & ")))  AS Bemerk ON tblTeleGPSGeraet.TeleGPSID = Bemerk.TeleGPSID) INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleKatalog ON tblTeleSensorWert.SensorWert = tblTeleKatalog.TeleKatalogID
                WHERE (((tblTeleGPSGeraet.TeleGPSID)>" & TeleGPSID & ") AND ((tblTeleSensorWert.TeleSensorID)=158) AND ((tblTeleKatalog.TeleKatalogGruppeID)=5) AND ((tblTeleGPSGeraet.TeleGPSID) IN (SELECT tblTeleGPS.TeleGPSID FROM tblTeleGPS WHERE tblTeleGPS.TeleEinsatzID=" & lngPunktEinsatzID & ")))
                ORDER BY tblTeleGPSGeraet.TeleGPSID"

                ' Because of TOP 1 the loop below runs at most once. With no matching later point,
                ' the sensor row shows "-".
                Using SQLcmd As SqlCommand = New SqlCommand(SQL, sqlVerbindung)
                    Using reader As SqlClient.SqlDataReader = SQLcmd.ExecuteReader

                        'EINGEFÜGT 20.03.2023
                        If (reader.HasRows) Then
                            Dim lngList As List(Of String) = New List(Of String)
                            Dim strList As List(Of String) = New List(Of String)
                            Dim lngSensorIDList As List(Of String) = New List(Of String)
                            Dim SensorValue As List(Of String) = New List(Of String)
                            Dim SensorValueInclSI As List(Of String) = New List(Of String)

                            Dim lng As Long
                            Dim SensorikString As String = ""


                            'Hier Abfrage
                            While reader.Read
                                If (boolStramot) Then
                                    ' DTstramot is the info list for the clicked point. The job
                                    ' must be a "Stramot" entry at index 11, or nothing is written
                                    ' to the two rows.
                                    Dim DTstramot As List(Of String) = DicTeleInfo_Neu(TeleGPSID)
                                    If (DTstramot(11) = "Stramot") Then
                                        ' Each damage entry is a "|"-separated string. When at
                                        ' least one exists, fields 2 and 3 of the first entry go
                                        ' into slots 8 and 6 of the info list, slot 9 is cleared,
                                        ' and the damage-image text is built from slot 13 plus the
                                        ' catalog short name.
                                        Dim list_schaden As List(Of String) = cyneren.base.Telematik.GetStramotSchaden(lngPunktEinsatzID, TeleGPSID, sqlVerbindung)

                                        If (Not IsNothing(list_schaden)) Then
                                            If (list_schaden.Count > 0) Then
                                                DTstramot(8) = Split(list_schaden(0), "|")(2)
                                                DTstramot(9) = ""
                                                DTstramot(6) = Split(list_schaden(0), "|")(3)
                                                strActSchadbild = DTstramot(13) & "|" & reader.GetValue(1)
                                            End If
                                        End If

                                        ' Slot 13 must hold at least five "|"-separated parts, or
                                        ' Split(...)(4) throws. For example, "A|B|C|D|E" with
                                        ' short name "X" is shown as six lines: A, B, C, D, E, X.
                                        UC_Sensorik.UC_Values = Split(DTstramot(13), "|")(0) & vbNewLine & Split(DTstramot(13), "|")(1) & vbNewLine & Split(DTstramot(13), "|")(2) & vbNewLine & Split(DTstramot(13), "|")(3) & vbNewLine & Split(DTstramot(13), "|")(4) & vbNewLine & reader.GetValue(1)
                                        ' The remark column is NULL when the LEFT JOIN found no
                                        ' sensor-159 remark. Both the remarks row and
                                        ' strActBeschreibung then get "-".
                                        UC_Beschreibung.UC_Values = cyneren.base.Functions.Nz(reader.GetValue(2), "-")
                                        strActBeschreibung = cyneren.base.Functions.Nz(reader.GetValue(2), "-")
                                    End If

                                Else
                                    Dim fakt As Double = CDbl(cyneren.base.Functions.Nz(reader.GetValue(5), 1))
                                    If (Not (cyneren.base.Functions.Nz(reader.GetValue(4), "0") <> "C°" And reader.GetValue(3) = "0")) Then


                                        lngList.Add(reader.GetValue(0))
                                        strList.Add(reader.GetValue(1))
                                        lngSensorIDList.Add(reader.GetValue(2))

                                        If (reader.GetValue(2) = "Status") Then
                                            If (reader.GetValue(3) = "2") Then
                                                SensorValue.Add("")
                                                SensorValueInclSI.Add("Aktiv")
                                            Else
                                                SensorValue.Add(reader.GetValue(3) / fakt)
                                                SensorValueInclSI.Add(cyneren.base.Functions.Nz(reader.GetValue(4)))
                                            End If
                                        Else
                                            If (IsNumeric(reader.GetValue(3))) Then
                                                SensorValue.Add(reader.GetValue(3) / fakt)
                                            Else
                                                SensorValue.Add(reader.GetValue(3))
                                            End If

                                            SensorValueInclSI.Add(cyneren.base.Functions.Nz(reader.GetValue(4)))
                                        End If

                                        If lng = 0 Then
                                            If Not alt_Beschreibung = strList(lng) Then
                                                'ANFANG
                                                SensorikString = "▪ " & strList(lng) & vbNewLine & lngSensorIDList(lng) & ": " & SensorValue(lng) & " " & SensorValueInclSI(lng)
                                            Else
                                                SensorikString = lngSensorIDList(lng) & ": " & SensorValue(lng) & " " & SensorValueInclSI(lng)
                                            End If
                                        Else
                                            If Not alt_Beschreibung = strList(lng) Then
                                                SensorikString = SensorikString & vbNewLine & vbNewLine & "▪ " & strList(lng) & vbNewLine & lngSensorIDList(lng) & ": " & SensorValue(lng) & " " & SensorValueInclSI(lng)
                                            Else
                                                SensorikString = SensorikString & vbNewLine & lngSensorIDList(lng) & ": " & SensorValue(lng) & " " & SensorValueInclSI(lng)
                                            End If
                                        End If

                                        alt_Beschreibung = strList(lng)
                                        lng = lng + 1
                                    End If
                                End If
                            End While

                            If (Not boolStramot) Then
                                UC_Sensorik.UC_Values = SensorikString
                            End If
                        Else
                            UC_Sensorik.UC_Values = "-"
                        End If
                    End Using
                End Using
            Else
                ' Sensor mode calls CheckAndLoadSensorik_NEW here so DT_EinsatzSensorik_NEW can be
                ' used right away. The background thread from LoadEinsatzdaten makes the same
                ' call.
                CheckAndLoadSensorik_NEW()

                ' GetSensorik_NEW formats the point's entries from the sensor table, using "▪" as
                ' the bullet. An empty result is shown as "-".
                Dim strSensorik As String = cyneren.base.Telematik.GetSensorik_NEW(DT_EinsatzSensorik_NEW, TeleGPSID, "▪", strEinsatztyp)
                If (strSensorik <> "") Then
                    UC_Sensorik.UC_Values = strSensorik
                Else
                    UC_Sensorik.UC_Values = "-"
                End If
            End If
        End Using

    End Sub

#End Region 'SET SENSOR VALUES

    Public Sub SetPageSettings()

    End Sub

#Region "CONTROL EVENTS"

    ''' <summary>
    ''' Runs only when the page becomes visible (NewValue True). Both branches of the mode check
    ''' make the same call with the shared MainPagePropertys.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then

            If boolStramot Then
                PageVisibleChange_ToVisible(MainPagePropertys)
            Else
                PageVisibleChange_ToVisible(MainPagePropertys)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the sender to SetMTCForecolor with Nothing as the second argument, so the forecolor
    ''' is updated after every selection change.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
    End Sub

#End Region

End Class
