' Shared application state for the map client, plus helpers that turn ArcGIS Runtime geometries
' into SQL Server geography expressions, write proxy settings to the application config file and
' the database, shut the application down, and load the current client's name. Most fields are
' plain globals that other code fills. conn_SQL, lngActClientID and the proxy fields are the state
' these helpers share. GetClient and the cleanup in CloseApplication use conn_SQL and expect it to
' be open already. SaveProxy instead opens its own connection from strServer, strDatabase and the
' module's login fields, and needs lngActClientID set first.
Imports Esri.ArcGISRuntime
Imports GalriTix.toolbox
Imports System.Drawing
Imports GalriTix.ModSQLFunctions
Imports System.Windows
Imports System.Security
Imports System.Threading.Thread
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Tasks
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports cyneren.base
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Types

Partial Module ModFunctions
    Public boolAdminMode As Boolean
    Public RBOpenMap As New System.Windows.Controls.RadioButton
    Public RB_OpenStreetMap As New System.Windows.Controls.RadioButton

    Public byteOldVersion As Byte
    Public strOldTitle As String
    Public boolOpen As Boolean
    Public UpdateTimeSpan As Boolean
    Public strActProxyServer As String
    Public strActProxyPort As String
    Public strActProxyUser As String
    Public strActProxyPassword As String
    Public boolUseProxy As Boolean
    Public boolProxyRestart As Boolean
    Public boolFlightMode As Boolean
    ''' <summary>
    ''' The adapters and tables below are declared without New, so each stays Nothing until some
    ''' code assigns it.
    ''' </summary>
    Public DataAdapter_GISKarteninfos As SqlDataAdapter
    Public DataTable_GISKarteninfos As DataTable
    Public DataAdapter_Legende As SqlDataAdapter
    Public DataTable_Legende As DataTable
    Public DataAdapter_Telematik As SqlDataAdapter
    Public DataTable_Telematik As DataTable
    Public DataAdapter_Tracking As SqlDataAdapter
    Public DataTable_Tracking As DataTable
    Public DataAdapter_Kataster As SqlDataAdapter
    Public DataTable_Kataster As DataTable
    Public DataAdapter_Aufträge As SqlDataAdapter
    Public DataTable_Aufträge As DataTable
    Public DataAdapter_TelePOI As SqlDataAdapter
    Public DataTable_TelePOI As DataTable
    Public ByteVersion As Byte
    Public boolClosed As Boolean
    Public ActBorderLock As System.Windows.Controls.Border
    Public ActBorderSmallCenter As System.Windows.Controls.Border
    Public ActFrameSmallCenter As System.Windows.Controls.Frame
    Public boolTeleReport_Altitude As Boolean
    Public boolUpdateParameter As Boolean
    Public strFlexiSearchText As String
    Public TimerChangeSource As System.Windows.Threading.DispatcherTimer
    Public boolTimerChangeSource As Boolean
    Public TV_Interact As System.Windows.Controls.TreeViewItem
    Public lstMappointsTeleGPS_Drive As List(Of Long)
    Public lstMappoints_Drive As List(Of Graphic)
    Public Counter_Drive As Long
    Public Counter_DriveGegenstueck As Long
    Public Counter_AllPoi As Long
    Public TimerDrive As System.Windows.Threading.DispatcherTimer
    Public boolSpeed As Boolean
    Public GraphicTimeSpan_Drive As Graphic
    Public GraphicTimeSpanOverlay_Drive As GraphicsOverlay
    Public TeBlo_Überschrift As System.Windows.Controls.TextBlock
    Public TeBlo_TipText As System.Windows.Controls.TextBlock
    Public TeBlo_Beschreibung As System.Windows.Controls.TextBlock
    Public SP_TeleInfo As System.Windows.Controls.StackPanel
    Public ActFoundOverlay As Object
    Public LastFoundOverlay As Object
    Public lngActTeleEinsatzID As Long
    Public lngActTeleGPSID As Long
    Public boolFoundPOI As Boolean
    Public boolShowTimeline As Boolean
    Public DT_EinsatzSensorik As DataTable
    Public TimerTrackingAutoload As System.Windows.Threading.DispatcherTimer
    Public TimerTrackingDrive As System.Windows.Threading.DispatcherTimer
    Public lstMappoints_TrackingDrive As List(Of Graphic)
    Public lstMappoints_TrackingSymbols As List(Of Graphic)
    Public Counter_TrackingFahrzeuge As Long
    Public Counter_TrackingAllPoi As Long
    Public Counter_TrackingMaxTogether As Long
    Public boolTracking As Boolean
    Public TimerLoadPOIs As System.Windows.Threading.DispatcherTimer
    Public ThreadLoadPOIs As System.Threading.Thread
    Public boolDoMeasure As Boolean
    Public FirstMesspunkt As MapPoint
    Public boolDrawPointOutline As Boolean
    Public boolLoadDynamicGraphics As Boolean
    Public boolDrawTextsymbol As Boolean
    Public boolAutoloadTracking As Boolean
    Public bool_AddPOI As Boolean
    Public bool_Measurement As Boolean
    Public byte_AddMarkerArt As Byte
    Public boolEditPOI As Boolean
    Public bool_Auswahl As Boolean
    Public boolCreateAbschnitt As Boolean
    Public dblActUID As Double
    Public lngActPoiID As Long
    Public brdActBorder As System.Windows.Controls.Border
    Public WMSSender As Object
    Public HtmlString As String
    Public strScreenshotSavePath As String
    Public Member_Page_TelematikStatistik_Kilometer As Page_TelematikStatistik_Kilometer
    Public Member_Page_TelematikStatistik_Stunden As Page_TelematikStatistik_Stunden
    Public Member_Page_Settings As Page_Settings
    Public Member_Page_Media As Page_Media
    Public Member_Page_Info As Page_Info
    Public Member_Page_CreateAbschnitt As Page_CreateAbschnitt
    Public lngActYear As Long
    Public lngActClientID As Long
    Public strActClient As String
    Public strActApplicationPath As String
    Public strActBackendPath As String
    Public strActFrontendPath As String
    Public strActBasemap As String
    Public strActGISVersion As String
    Public lngActGISVersion As Long
    Public boolGMapOnlyCache As Boolean
    Public boolDeveloperMode As Boolean
    Public boolIsTablet As Boolean
    Public conn_SQL As SqlConnection
    Public strDriver As String
    Public strServer As String
    Public strDatabase As String
    Public ActSelectedID As Long
    ''' <summary>
    ''' Starts at 10 when the module is initialized.
    ''' </summary>
    Public lngFlightSpeed As Long = 10
    ''' <summary>
    ''' Collections and overlays from here down are created with New when the module is initialized,
    ''' so they are never Nothing on first use.
    ''' </summary>
    Public lstCheckboxes As New List(Of System.Windows.Controls.CheckBox)
    Public DicLockObjects As New Dictionary(Of String, List(Of Object))
    Public boolFollow As Boolean = True
    Public lstLegende As New List(Of String)
    Public lstLegendeInvisibleObjects As New List(Of String)
    Public lstLegendenInfos As New List(Of String)
    Public DicTeleInfo As New Dictionary(Of Long, String)
    Public DicTeleInfoKatalog As New Dictionary(Of Long, String)
    Public AryMultiTeleGPSID As New ArrayList
    ''' <summary>
    ''' Graphics lists are grouped under a Long key, one list per key.
    ''' </summary>
    Public DicMappoints_TrackingDrive As New Dictionary(Of Long, List(Of Graphic))
    Public DicMappoints_TrackingSymbols As New Dictionary(Of Long, List(Of Graphic))
    Public DicTrackingInfo As New Dictionary(Of Long, String)
    Public lstActOverlay As New List(Of GraphicsOverlay)
    Public lstActiveThreads As New List(Of System.Threading.Thread)
    Public lstCboPois As New List(Of System.Windows.Controls.CheckBox)
    Public lstSegments As New List(Of Double)
    Public TimerMeasurement As New System.Windows.Threading.DispatcherTimer
    Public Graphic_Overlay As New GraphicsOverlay
    Public lstMapPoints As New List(Of MapPoint)
    ''' <summary>
    ''' Private, so only code inside this module can change the measurement points.
    ''' </summary>
    Private lstMapPoints_Measure As New List(Of MapPoint)
    Public DicTeleEinsatzTypColors As New Dictionary(Of String, System.Windows.Media.SolidColorBrush)
    Public boolAutoGenerateScreenshot As Boolean = False
    ''' <summary>
    ''' Read during module initialization; if GalriTix.exe is not in the base directory,
    ''' GetVersionInfo throws and the first use of this module fails.
    ''' </summary>
    Public AppInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppDomain.CurrentDomain.BaseDirectory & "GalriTix.exe")
    Public lstCheckedKarteninfos As New List(Of String)
    Private boolUseNewProc As Boolean = True

    ''' <summary>
    ''' Builds a geography constructor call with SRID 4326 as SQL text. It returns "" when the
    ''' geometry has no coordinates or any step throws. Only the first part of a polygon or polyline
    ''' is used.
    ''' </summary>
    Public Function CreateGeoType(ByVal Geo As Esri.ArcGISRuntime.Geometry.Geometry) As String

        Dim sqlgeo As New SqlGeography

        Dim myResult As String
        Dim strCoordinates As String = ""
        Dim strClosingPoint As String = ""

        ' The lowercased runtime class name decides both the coordinate loop and the WKT prefix.
        ' The expected values are "mappoint", "polygon" and "polyline".
        Dim Geotype As String = Geo.GetType.Name.ToLower

        Try
            If Not IsNothing(Geo) Then
                Dim aktPoint As MapPoint
                If Geotype <> "mappoint" Then
                    ' Walks the first part from its last point down to index 0, so vertices are
                    ' written in reverse order.
                    For cTeilGeo As Integer = CType(Geo, Multipart).Parts(0).PointCount - 1 To 0 Step -1
                        ' Each vertex is projected to WGS84 before output, so X and Y are
                        ' longitude and latitude, matching SRID 4326.
                        aktPoint = GeometryEngine.Project(CType(Geo, Multipart).Parts(0).Points(cTeilGeo), SpatialReferences.Wgs84)
                        ' Doubles become text in the current culture, so a value written as 8,5
                        ' becomes 8.5. Each value is followed by "|", which leaves a trailing
                        ' empty term after the split.
                        strCoordinates = strCoordinates & Replace(aktPoint.X, ",", ".") & "|" & Replace(aktPoint.Y, ",", ".") & "|"
                        ' True only on the first pass, at the highest index. That first written
                        ' vertex is kept and appended again for polygons, so the ring ends where
                        ' it starts.
                        If Geo.GetType.Name.ToLower = "polygon" And cTeilGeo = CType(Geo, Multipart).Parts(0).PointCount - 1 Then
                            strClosingPoint = Replace(aktPoint.X, ",", ".") & "|" & Replace(aktPoint.Y, ",", ".")
                        End If
                    Next
                Else
                    Dim aktmapPoint As MapPoint = GeometryEngine.Project(CType(Geo, MapPoint), SpatialReferences.Wgs84)
                    strCoordinates = strCoordinates & Replace(aktmapPoint.X, ",", ".") & "|" & Replace(aktmapPoint.Y, ",", ".") & "|"
                End If
            End If

            ' Returns "" when nothing was collected.
            If Len(strCoordinates) = 0 Then Return ""

            Select Case Geotype
                Case "mappoint"
                    myResult = "geography::STPointFromText ('POINT("
                Case "polygon"
                    myResult = "geography::STPolyFromText ('POLYGON(("
                    strCoordinates = strCoordinates & strClosingPoint & "|"
                Case "polyline"
                    myResult = "geography::STLineFromText ('LINESTRING("
            End Select

            ' Worked example: a point at X 8.5, Y 49.1 gives "8.5|49.1|", which splits into "8.5",
            ' "49.1" and "". Even terms get a trailing space and odd terms a comma, giving
            ' "POINT(8.5 49.1, ".
            Dim terms As String() = strCoordinates.Split("|")
            terms(0) = Right(terms(0), Len(terms(0)))

            For I As Integer = 0 To terms.Length - 1
                If I Mod 2 = 0 Then
                    myResult = myResult & terms(I) & " "
                Else
                    myResult = myResult & terms(I) & ","
                End If
            Next
            ' Removing the last two characters leaves "POINT(8.5 49.1". Below, that becomes
            ' "geography::STPointFromText ('POINT(8.5 49.1)', 4326)".
            myResult = Left(myResult, Len(myResult) - 2)
            ' Only the polygon prefix contains "((", so it gets two closing parentheses. Points
            ' and lines get one. "Error" is returned when no prefix was chosen.
            If InStr(myResult, "((") > 0 Then
                myResult = myResult & "))', 4326)"
            ElseIf InStr(myResult, "(") > 0 Then
                myResult = myResult & ")', 4326)"
            Else
                myResult = "Error"
            End If

        Catch ex As Exception
            ' Any exception, such as a failed cast to Multipart, yields "".
            Return ""
        End Try


        Return myResult

    End Function

    ''' <summary>
    ''' Returns True only when both the config file and the database row were written. Each early
    ''' exit returns False after showing a message. Exceptions from the database steps are not
    ''' caught here.
    ''' </summary>
    Public Function SaveProxy() As Boolean
        Dim boolReturn As Boolean = False
        ' The config file is named after the running app domain and lives in
        ' strActApplicationPath.
        Dim relPath As String = strActApplicationPath & AppDomain.CurrentDomain.FriendlyName & ".config"
        If Not File.Exists(relPath) Then
            MsgBox("Die " & AppDomain.CurrentDomain.FriendlyName & ".config-Datei wurde nicht gefunden!")
            Exit Function
        End If
        Dim xmlDoc As New Xml.XmlDocument
        Try
            xmlDoc.Load(relPath)
        Catch ex As Exception
            System.Windows.MessageBox.Show("Fehler beim Anlegen des Nutzers")
            Exit Function
        End Try

        Dim boolSystemNet As Boolean = False
        ' Only children of the system.net element are changed. If that element is missing, nothing
        ' is saved.
        For Each aNode In xmlDoc.DocumentElement.ChildNodes
            If aNode.Name.ToLower = "system.net" Then
                boolSystemNet = True
                For Each aTeil In aNode.ChildNodes
                    ' Only the first attribute of each node is checked. A node whose first
                    ' attribute is "enabled" gets "true" or "false" from boolUseProxy.
                    If aTeil.Attributes(0).name.tolower = "enabled" Then
                        aTeil.Attributes(0).value = boolUseProxy.ToString.ToLower
                    End If
                    For Each aSec In aTeil.childnodes
                        If aSec.Attributes(0).name.tolower = "proxyaddress" Then

                            ' An empty server is replaced with a placeholder address. The global
                            ' is overwritten too, so the placeholder is also what gets stored in
                            ' the database.
                            If Len(strActProxyServer) = 0 Then
                                strActProxyServer = "http://0.0.0.0:0"
                            End If

                            aSec.Attributes(0).value = strActProxyServer

                        End If
                    Next

                Next
            End If
        Next

        If Not boolSystemNet Then
            MsgBox("Die Eintragungen für Proxy wurden nicht gefunden!")
            Exit Function
        End If

        ' The file is saved before the database is touched, so a database failure still leaves the
        ' new config on disk.
        xmlDoc.Save(relPath)

        Dim aa As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True, Nothing, -1)
        aa.Open()

        ' Deleting first and then writing keeps one proxy row per client, user name and machine
        ' name.
        Dim cmdDelete As New SqlCommand("DELETE FROM tblFieldValue
            WHERE ClientID=@ClientID AND secondFieldValue=@UserName AND [Group]= 'GalriTix|Proxyserver' AND thirdFieldValue=@MachineName", aa)
        cmdDelete.Parameters.AddWithValue("@ClientID", lngActClientID)
        cmdDelete.Parameters.AddWithValue("@UserName", Environment.UserName)
        cmdDelete.Parameters.AddWithValue("@MachineName", Environment.MachineName)
        cmdDelete.ExecuteNonQuery()
        ' CLng on a Boolean gives -1 for True and 0 for False, so an enabled proxy is stored as
        ' -1.
        cyneren.base.Functions.SetFieldValue(Environment.UserName, strActProxyServer, lngActClientID, CLng(boolUseProxy), "", "GalriTix|Proxyserver", Environment.MachineName, "", aa)

        aa.Close()

        boolReturn = True

        Return boolReturn

    End Function
    ''' <summary>
    ''' Login used by SaveProxy to open its own database connection.
    ''' </summary>
    Public strUser As String = "gis_user"
    Public strPassword As String = "<db-password>"

    ''' <summary>
    ''' With save set, writes Variable into the node's text and returns it as a string. Otherwise it
    ''' returns the node's text with line breaks removed and outer spaces trimmed. Childnode is
    ''' late-bound, so any object with InnerText works.
    ''' </summary>
    Private Function CheckChildNodes(ByVal save As Boolean, Childnode As Object, Variable As Object) As String

        If save Then

            Childnode.InnerText = Variable

            Return CStr(Variable)

        Else

            Return Trim(Replace(Childnode.InnerText, vbNewLine, ""))

        End If

    End Function
    Public Sub CloseApplication()
        ' Set before any cleanup, so code that checks boolClosed sees the shutdown as early as
        ' possible.
        boolClosed = True

        Dim strSQL As String
        strSQL = "DROP Table tblFieldSettings"
        Dim SQLCommand As New SqlCommand(strSQL, conn_SQL)
        ' The table drop is attempted on every close, and any error is ignored, for example when
        ' the table does not exist.
        Try
            SQLCommand.ExecuteNonQuery()
        Catch
        End Try
        ' Parameter cleanup and closing happen only while the connection is open.
        If conn_SQL.State.ToString = "Open" Then
            DeleteCynerenParameter()

            conn_SQL.Close()
        End If

        ' Ends the WPF application after the database cleanup.
        System.Windows.Application.Current.Shutdown()

    End Sub
    ''' <summary>
    ''' Loads the description of client lngActClientID into strActClient. Needs conn_SQL open.
    ''' </summary>
    Public Sub GetClient()

        ' The ID is a Long, so only digits are spliced into the SQL text.
        Dim strActClientSQL As String = "SELECT tblClient.ClientDescription
        From tblClient
        WHERE (((tblClient.ClientID)=" & lngActClientID & "))"
        Dim cmd = New SqlClient.SqlCommand(strActClientSQL, conn_SQL)
        ' ExecuteScalar returns the first column of the first row, or Nothing when no client
        ' matches.
        strActClient = cmd.ExecuteScalar()

    End Sub
End Module
