' Turns a marked damage point into an order, filters the flexible grid to listed Einsatz IDs, and
' starts invoice generation through an interop object. CreateAuftragFromSchaden first asks for
' confirmation. It then gathers a personnel number, an order category, the start time, a location
' or section text, coordinates and the media paths shown in UC_Media, and passes them all to
' CreateAuftrag. After that it runs Auftrag_SK_Update and reloads the page. InteropWDRechnung
' places an InProgress marker for the client and user around the external "docTelematikRechnung"
' call and clears it in a Finally block.
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Symbology
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Esri.ArcGISRuntime.Portal
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Windows.Shapes
Imports Ellipse = System.Windows.Shapes.Ellipse
Imports Line = System.Windows.Shapes.Line
Imports Path = System.Windows.Shapes.Path
Imports Rectangle = System.Windows.Shapes.Rectangle
Imports System.Xml.Serialization
Imports System.IO
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Drawing
Imports Page = System.Windows.Controls.Page
Imports WpfImage = System.Windows.Controls.Image
Imports System.Windows.Media.TextFormatting
Imports ValtaRel.Mod_Funktionen
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime
Imports OsmSharp.Streams
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports Esri.ArcGISRuntime.Tasks
Imports Esri.ArcGISRuntime.UI.Editing
Imports Esri.ArcGISRuntime.UI.GeoAnalysis
Imports cyneren.base
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Effects
Imports System.ComponentModel.Design
Imports System.Diagnostics.Eventing
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.Security
Imports System.Security.Cryptography.X509Certificates
Imports LiveCharts.Wpf
Imports LiveCharts
Imports Syncfusion.Data.Extensions
Imports ValtaRel.Windows
Imports ValtaRel.UserControls
Imports System.Windows.Media.Animation.Animatable


Partial Public Class MainPage_Einsatzmanager
    Inherits Page

    Private Async Sub CreateAuftragFromSchaden(TeleGPSID As Long)
        ' A False answer cancels before any database work; the awaited dialog means nothing below
        ' runs until the user has answered.
        If Await ShowMessageBox(CurrentWindow, "Auftrag erstellen", "Möchten Sie zu dem markierten Schadpunkt wirklich einen Auftrag erstellen?", "Ja", "Nein") = False Then
            Exit Sub
        End If
        ' This single connection serves every query, the insert and the procedure call below, and
        ' is disposed when the method ends.
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strPersNr As String = ""
            ' The personnel number is found by taking the text between '(' and ')' in the Personal
            ' column, casting it to INT and matching it to RessourceNr; for example 'Name (42)'
            ' gives 42.
            Dim sqlStrPersNr As String = "SELECT p.PersNr
            FROM dbo.vw_TeleEinsatzDaten t
            JOIN dbo.vw_Personaldaten p
            ON p.RessourceNr = CAST(SUBSTRING(t.Personal,CHARINDEX('(', t.Personal) + 1,CHARINDEX(')', t.Personal) - CHARINDEX('(', t.Personal) - 1) AS INT)
            WHERE t.TeleEinsatzID = @TeleEinsatzID;"
            Using sqlCmd As New SqlClient.SqlCommand(sqlStrPersNr, SQLConn)
                ' This query is keyed on the currently loaded Einsatz
                ' (MainPagePropertys.lngActID), not on the TeleGPSID argument.
                sqlCmd.Parameters.AddWithValue("@TeleEinsatzID", MainPagePropertys.lngActID)
                Using sqlRead As SqlClient.SqlDataReader = sqlCmd.ExecuteReader
                    If sqlRead.Read Then
                        strPersNr = sqlRead("PersNr")
                    End If
                End Using
            End Using
            ' The message only informs the user; execution continues and the order is created with
            ' an empty personnel number.
            If Len(strPersNr) = 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Keine PersNr", "Ok", "", "", "")
            End If


            ' Looks up the client's category with Bauwerk 'SK'; if none exists, the ID stays 0 for
            ' now.
            Dim strSQL As String = "SELECT KatKontrID FROM tblAuftragserinnerungKategorien WHERE ClientID=@ClientID AND Bauwerk=@Bauwerk"
            Dim lngKategorieKontrolleBauwerkPunktID As Long = 0

            Using SQLCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@Bauwerk", "SK")
                Using sqlReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    ' When the client has no such category, one is inserted; the dictionary values
                    ' are SQL literals, so 'SK' carries its own quotes while the numeric client ID
                    ' does not.
                    If Not sqlReader.HasRows Then
                        Dim dicInsert As New Dictionary(Of String, String) From {
                            {"Bauwerk", "'SK'"},
                            {"ClientID", lngActClientID}
                        }
                        SQL.InsertInto("tblAuftragserinnerungKategorien", dicInsert, SQLConn)
                    Else
                        If sqlReader.Read Then
                            lngKategorieKontrolleBauwerkPunktID = sqlReader("KatKontrID")
                        End If
                    End If
                End Using
            End Using

            ' Re-reads the category after an insert so the new row's KatKontrID is used; if still
            ' nothing is found, 0 is passed on to CreateAuftrag.
            If lngKategorieKontrolleBauwerkPunktID = 0 Then
                strSQL = "SELECT KatKontrID FROM tblAuftragserinnerungKategorien WHERE ClientID=@ClientID AND Bauwerk=@Bauwerk"

                Using SQLCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCmd.Parameters.AddWithValue("@Bauwerk", "SK")
                    Using sqlReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                        If sqlReader.Read Then
                            lngKategorieKontrolleBauwerkPunktID = sqlReader("KatKontrID")
                        End If
                    End Using
                End Using
            End If

            Dim strVon As String = ""
            Dim dteVon As DateTime = Nothing
            Dim strOrtsbezeichnung As String
            Dim strGruppen As String = ""
            Dim strTMOnline As String = ""
            ' The damage record supplies the order start time and text, which is built by joining
            ' Gruppe0 to Gruppe5 with ' | '. For example, groups A and B with four empty ones give
            ' 'A | B |  |  |  | '.
            Using SQLCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand("SELECT * FROM vw_TeleSchaeden Where TeleGPSID=@TeleGPSID", SQLConn)
                SQLCmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                Using sqlreader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    If sqlreader.Read Then
                        dteVon = sqlreader("VonSchadenZeit")
                        strOrtsbezeichnung = Functions.Nz(sqlreader("Ortsbezeichnung"))
                        strGruppen = sqlreader("Gruppe0") & " | " & sqlreader("Gruppe1") & " | " & sqlreader("Gruppe2") & " | " & sqlreader("Gruppe3") & " | " & sqlreader("Gruppe4") & " | " & sqlreader("Gruppe5")
                        strTMOnline = Functions.Nz(sqlreader("TeleBemerkung"), "")
                        ' A non-empty TeleBemerkung is appended as one more ' | ' segment.
                        If Len(strTMOnline) > 0 Then
                            strGruppen = strGruppen & " | " & strTMOnline
                        End If
                    End If
                End Using
            End Using
            Dim strNKAbschnitt As String = ""
            ' Finds the section name through the sensor value stored for this GPS point: the
            ' tblTeleSensorWert row with TeleSensorID 185 holds an NKAbschnittID. The point must
            ' also belong to the current Einsatz.
            Dim strSQLAbschnitt As String = "SELECT [tbl NK Abschnitte].NKAbschnittID, [tbl NK Abschnitte].Abschnitt
            FROM [tbl NK Abschnitte]
            INNER JOIN ((tblTeleGPSGeraet INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID)
            INNER JOIN (tblTeleEinsatz INNER JOIN tblTeleGPS ON tblTeleEinsatz.TeleEinsatzID = tblTeleGPS.TeleEinsatzID) ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID) ON [tbl NK Abschnitte].NKAbschnittID = tblTeleSensorWert.SensorWert
            WHERE (((tblTeleSensorWert.TeleSensorID) = 185) AND ((tblTeleGPS.TeleGPSID) = @TeleGPSID) AND ((tblTeleEinsatz.TeleEinsatzID) = @EinsatzID));"
            Using sqlCMDAbschnitt As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLAbschnitt, SQLConn)
                sqlCMDAbschnitt.Parameters.AddWithValue("@EinsatzID", MainPagePropertys.lngActID)
                sqlCMDAbschnitt.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                sqlCMDAbschnitt.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using sqlReaderAbschnitt As SqlClient.SqlDataReader = sqlCMDAbschnitt.ExecuteReader
                    If sqlReaderAbschnitt.Read Then
                        ' A NULL section name leaves strNKAbschnitt empty, so the location text is
                        ' kept.
                        If Not sqlReaderAbschnitt.IsDBNull(sqlReaderAbschnitt.GetOrdinal("Abschnitt")) Then strNKAbschnitt = sqlReaderAbschnitt("Abschnitt")
                    End If
                End Using
            End Using
            ' A known section replaces the location text, so the order carries either a section or
            ' a location description.
            If Len(strNKAbschnitt) > 0 Then
                strOrtsbezeichnung = ""
            End If
            Dim dtlngX As Long
            Dim dtlngY As Long

            ' Reading the coordinates is optional: any error is swallowed and X and Y keep their
            ' default of 0.
            Try
                Using SQLCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand("SELECT X, Y FROM tblTeleGPS WHERE TeleGPSID=@TeleGPSID", SQLConn)
                    SQLCmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                    Using sqlreader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                        If sqlreader.Read Then
                            dtlngX = If(sqlreader("X"), 0)
                            dtlngY = If(sqlreader("Y"), 0)
                        End If
                    End Using
                End Using
            Catch ex As Exception
            End Try

            Dim lstMediaPaths As List(Of String)
            lstMediaPaths = New List(Of String)
            ' Each media entry is a '|'-separated string whose first part is the file path; only
            ' that part is passed on, for example 'C:\a.jpg|note' gives 'C:\a.jpg'.
            For i = 0 To UC_Media.lstMedia.Count - 1
                lstMediaPaths.Add(Split(UC_Media.lstMedia.Item(i), "|")(0))
            Next

            Dim lngNewAuftragID As Long

            ' CreateAuftrag returns the new order ID; a value above 0 is treated as success
            ' further down.
            lngNewAuftragID = CreateAuftrag(strPersNr, dteVon, Nothing, strGruppen, lngActClientID, 6, lngKategorieKontrolleBauwerkPunktID, 0, dtlngX, dtlngY, TeleGPSID, strOrtsbezeichnung, lstMediaPaths, strNKAbschnitt)

            ' The SK update procedure runs for the whole client even when order creation failed;
            ' its errors are shown in a message box but do not stop the status update.
            strSQL = "EXECUTE Auftrag_SK_Update @intClientID = @ClientID"
            Try
                Using sqlCMD As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, SQLConn)
                    sqlCMD.Parameters.AddWithValue("@ClientID", lngActClientID)
                    sqlCMD.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' On success, the damage info, the grid and the Einsatz are reloaded so that the new
            ' order becomes visible.
            If lngNewAuftragID > 0 Then
                FillSchadenInfo()
                RefreshFlexi()
                LoadEinsatz()
                ShowStatusInfo("Auftrag erfolgreich erstellt", "Green", 1)
            Else
                ShowStatusInfo("Auftrag konnte nicht erstellt werden!", "Red", 2)
            End If
        End Using
    End Sub

    Private Async Sub brdBrokenEinsatzIDs_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' A fresh DataView is built over the grid's full table, copying the current sort so the
        ' order the user chose survives the filter.
        Dim dtDv As New DataView With {
            .Table = UC_Flexi.GetDT(),
            .Sort = CType(UC_Flexi.GetDGMain.ItemsSource, DataView).Sort
        }
        If lstBrokenEinsatzIDs.Any Then
            'Plausibilitätspruefung
            Dim strFilterIDs As String = String.Join(" OR ", (lstBrokenEinsatzIDs.Select(Function(id) $"TeleEinsatzID = {id}")))
            dtDv.RowFilter = strFilterIDs
        End If
        ' With an empty list no filter is set, so assigning the view shows all rows again.
        UC_Flexi.GetDGMain.ItemsSource = dtDv
    End Sub


    Public Async Sub InteropWDRechnung()
        Dim intDokID As Integer
        Dim strSQLIDs As String = ""
        Dim objInterop As Object = GetAccessObject(strActFrontendPath)
        ' Without an interop object the method ends before the confirmation dialog is shown.
        If objInterop Is Nothing Then Exit Sub

        Dim ShowTeleMatikRechnung As Boolean = Await ShowMessageBox(CurrentWindow, "Winterdienstrechnungen", "Sollen die Rechnungen jetzt generiert werden?" & vbCrLf & "Beachten Sie eventuelle Hinweise und Meldungen im grünen DINOB.", "Ja", "Nein")
        If ShowTeleMatikRechnung = True Then

            ' Builds a comma-separated list of the selected rows' TeleEinsatzID values, for
            ' example '12,15,20'.
            For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                If strSQLIDs <> "" Then strSQLIDs = strSQLIDs & ","
                strSQLIDs = strSQLIDs & MainPagePropertys.DGFlexi.SelectedItems(i).row("TeleEinsatzID")
            Next

            Using sqlConn2 As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                ' Any existing InProgress value for this client, user and the
                ' ValtaRel_TelematikRechnung key is deleted before a new one is set.
                DeleteFieldValue(0, "InProgress", "", CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_TelematikRechnung", "", "", sqlConn2)

                SetFieldValue("InProgress", "", CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_TelematikRechnung", "", "", sqlConn2)

                ' The grid's ID values are written for the user before the procedure runs; this
                ' connection is closed at End Using, before the long interop call starts.
                WriteInFlexiFilterIDUser(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, sqlConn2)
            End Using

            Try
                Try
                    ' Errors from the procedure are shown. The Finally block still clears the
                    ' marker.
                    objInterop.run("docTelematikRechnung", False, True)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            Finally
                ' The interop reference is released here. A separate connection is opened only to
                ' remove the InProgress marker, so the marker is cleared whether or not the
                ' procedure threw.
                objInterop = Nothing
                Using sqlConn2 As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

                    DeleteFieldValue(0, "InProgress", "", CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_TelematikRechnung", "", "", sqlConn2)

                End Using
            End Try
        End If
    End Sub

End Class
