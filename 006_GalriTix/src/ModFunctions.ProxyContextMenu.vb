' Gathers helpers for the main window: it loads a brush color per EinsatzTyp from SQL Server into
' a shared dictionary, clears the current user's session parameter rows and private map-info rows,
' and formats matching sensor rows of a DataTable into grouped display text. It also syncs the
' proxy setting between the application's .config file and a stored per-user value, and it handles
' clicks on the POI context-menu entries. The procedures share module-level state declared
' elsewhere, such as connection settings, the open connection conn_SQL, lngActClientID and the POI
' checkbox lists. ReadProxy may save the config and restart the process. The context-menu handler
' drives map overlays and the legend through CheckKarteninfos, LoadKarteninfos and UpdateLegende.
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports cyneren.Base
Imports GalriTix.ModGlobals
Imports GalriTix.ModUpdateThings
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Media
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Tasks.Offline
Imports Esri.ArcGISRuntime.Portal
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI.Controls
Imports Microsoft.Win32
Imports Esri.ArcGISRuntime.Security

Imports System.Windows.Documents
Imports System.Windows.Controls.Primitives
Imports System.Windows.Automation.Peers
Imports System.Windows.Media.Effects
Imports System.Xml
Imports GalriTix.ModFunctions
Imports GalriTix.ModGraphics
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports System.Data.OleDb
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalyst
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.UI
Imports DotSpatial.Projections
Imports System.Windows.Controls.ToolTip
Imports System.Xml.XPath
Imports Esri.ArcGISRuntime.Ogc
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Charts
Imports LiveCharts.Dtos
Imports LiveCharts.Defaults
Imports DotSpatial.Data
Imports DotSpatial.Topology
Imports ControlzEx.Standard
Imports MahApps.Metro.IconPacks

Partial Module ModFunctions

#Region "Variablen"

#End Region

    ''' <summary>
    ''' Opens its own connection instead of using conn_SQL, reads every EinsatzTyp with its color
    ''' text and adds one SolidColorBrush per type to DicTeleEinsatzTypColors. Keys already present
    ''' are kept, so a repeated type or a second call never overwrites an entry.
    ''' </summary>
    Public Sub FillTeleEinsatzTypColors()

        Dim conn As SqlConnection = SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True, Nothing, -1)
        conn.Open()
        Dim strsqlcmd = "SELECT EinsatzTyp, EinsatzTypColor
        FROM tblTeleEinsatzTypStatic"
        Dim cmd2 As SqlCommand = New SqlCommand(strsqlcmd, conn)
        Dim reader As SqlDataReader = cmd2.ExecuteReader()
        Do While reader.Read()
            ' Nz turns a null color into an empty string, so null and blank colors both take the
            ' fallback branch below.
            Dim strColor As String = Nz(reader.GetValue(1), "")
            If Len(If(strColor, "")) > 0 Then
                ' BrushConverter accepts WPF color text such as "#FF0000" or a named color; text
                ' it cannot parse throws and ends the load.
                If Not DicTeleEinsatzTypColors.ContainsKey(reader.GetValue(0)) Then DicTeleEinsatzTypColors.Add(reader.GetValue(0), DirectCast(New BrushConverter().ConvertFrom(strColor), SolidColorBrush))
            Else
                ' A type without a color gets a fixed fallback brush, so every type read ends up
                ' with a dictionary entry.
                If Not DicTeleEinsatzTypColors.ContainsKey(reader.GetValue(0)) Then DicTeleEinsatzTypColors.Add(reader.GetValue(0), DirectCast(New BrushConverter().ConvertFrom("#737373"), SolidColorBrush))
            End If
        Loop
        reader.Close()
        conn.Close()
    End Sub

    ''' <summary>
    ''' Runs three parameterized deletes on the shared conn_SQL, which must already be open. Each is
    ''' limited to the current Windows user and lngActClientID: the GalriTix_Open rows, the
    ''' GalriTix_Update rows, then the user's private map-info rows.
    ''' </summary>
    Public Sub DeleteCynerenParameter()
        Dim strSQL As String
        strSQL = "DELETE FROM tblGISShellParameter
                WHERE [Parameter] = 'GalriTix_Open' AND [USER] = @User AND ClientID = @ClientID"
        Dim cmd2 As SqlCommand = New SqlCommand(strSQL, conn_SQL)
        cmd2.Parameters.AddWithValue("@User", Environment.UserName)
        cmd2.Parameters.AddWithValue("@ClientID", lngActClientID)
        cmd2.ExecuteNonQuery()

        strSQL = "DELETE FROM tblGISShellParameter
                WHERE [Parameter] = 'GalriTix_Update' AND [USER] = @User AND ClientID = @ClientID"
        cmd2 = New SqlCommand(strSQL, conn_SQL)
        cmd2.Parameters.AddWithValue("@User", Environment.UserName)
        cmd2.Parameters.AddWithValue("@ClientID", lngActClientID)
        cmd2.ExecuteNonQuery()

        strSQL = "DELETE FROM tblGISKarteninfos
                WHERE State = 'private' AND [USER] = @User AND ClientID = @ClientID"
        cmd2 = New SqlCommand(strSQL, conn_SQL)
        cmd2.Parameters.AddWithValue("@User", Environment.UserName)
        cmd2.Parameters.AddWithValue("@ClientID", lngActClientID)
        cmd2.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Builds display text from the rows of DT whose TeleGPSID matches, in the order
    ''' DataTable.Select returns them. A "▪▪▪ group ▪▪▪" heading starts whenever Gerätegruppe
    ''' differs from the previous kept row, with a blank line before every heading except the first.
    ''' Each kept row adds "Beschreibung: value unit". Returns an empty string when DT is Nothing.
    ''' </summary>
    Public Function GetSensorik_NEW(ByVal DT As DataTable, TeleGPSID As Long) As String
        Dim strSensorik As String = ""
        Dim strSensorik_temp As String
        If IsNothing(DT) Then Return strSensorik

        ' The ID is concatenated into the filter expression; for example, 42 gives "TeleGPSID =
        ' 42".
        Dim Dr() As DataRow = DT.Select("TeleGPSID = " & TeleGPSID & "")
        Dim lstKennzeichen As New List(Of String)
        Dim lstGeräteGruppe As New List(Of String)
        Dim lstBeschreibung As New List(Of String)
        Dim lstSensorWert As New List(Of String)
        Dim lstEinheit As New List(Of String)
        Dim i As Long = 0

        Dim strSensorik_text As String = ""

        ' The parallel lists are indexed by i, which counts only kept rows, so index i always
        ' refers to the row just added.
        For Each DR1 As DataRow In Dr
            ' Keine Sensorik für einen Einsatz, der durch "Privat" aufgremacht wurde
            If DR1.Item("TeleEinsatzTypID") = 0 Then
                strSensorik = ""
                Exit For
            End If
            ' Nullwerte nur bei "C°" anzeigen
            If Nz(DR1.Item("Einheit"), "0") <> "C°" And DR1.Item("SensorWert") = "0" Then Continue For

            ' Keine Pflüge bei Einsatzart "Verlegung" anzeigen
            If DR1.Item("TeleEinsatzTypID") = 2 Then
                If DR1.Item("Gerätegruppe") = "Pflug" Then Continue For
            End If

            lstKennzeichen.Add(DR1.Item("Kennzeichen"))
            lstGeräteGruppe.Add(DR1.Item("Gerätegruppe"))
            lstBeschreibung.Add(DR1.Item("Beschreibung"))
            ' Bei Status nur die Interpretation anzeigen
            If DR1.Item("Beschreibung") = "Status" Then
                lstSensorWert.Add("")
                lstEinheit.Add(Nz(DR1.Item("SensorWertInterpretation"), Nothing))
            Else
                ' A non-empty interpretation replaces the raw value and blanks the unit. For
                ' example, SensorWert 1 with interpretation "on" prints "Beschreibung: on "
                ' instead of the number.
                If (Len(Nz(DR1.Item("SensorWertInterpretation"), Nothing)) > 0) Then
                    lstSensorWert.Add(DR1.Item("SensorWertInterpretation"))
                    lstEinheit.Add("")
                Else
                    lstSensorWert.Add(DR1.Item("SensorWert"))
                    lstEinheit.Add(Nz(DR1.Item("Einheit"), Nothing))
                End If
            End If

            If i = 0 Then
                ' On the first kept row strSensorik_temp is still Nothing, which compares unequal
                ' to any non-empty group, so the text starts with a heading.
                If strSensorik_temp <> lstGeräteGruppe.Item(i) Then
                    strSensorik_text = "▪▪▪ " & lstGeräteGruppe.Item(i) & " ▪▪▪" & vbCrLf & lstBeschreibung.Item(i) & ": " & lstSensorWert.Item(i) & " " & lstEinheit.Item(i)
                Else
                    strSensorik_text = lstBeschreibung.Item(i) & ": " & lstSensorWert.Item(i) & " " & lstEinheit.Item(i)
                End If
            Else
                If strSensorik_temp <> lstGeräteGruppe.Item(i) Then
                    strSensorik_text = strSensorik_text & vbCrLf & vbCrLf & "▪▪▪ " & lstGeräteGruppe.Item(i) & " ▪▪▪" & vbCrLf & lstBeschreibung.Item(i) & ": " & lstSensorWert.Item(i) & " " & lstEinheit.Item(i)
                Else
                    strSensorik_text = strSensorik_text & vbCrLf & lstBeschreibung.Item(i) & ": " & lstSensorWert.Item(i) & " " & lstEinheit.Item(i)
                End If
            End If
            ' Remembers the group so the next row can tell whether it needs a heading. For
            ' example, groups A, A, B give heading A, two lines, a blank line, heading B, then one
            ' line.
            strSensorik_temp = lstGeräteGruppe.Item(i)
            i = i + 1
        Next

        strSensorik = strSensorik_text
        Return strSensorik
    End Function

    ''' <summary>
    ''' Reads the proxy settings from the running executable's .config file in
    ''' strActApplicationPath. If the system.net section exists, it compares that address with the
    ''' value stored for this user, client and machine under "GalriTix|Proxyserver". When the stored
    ''' address differs, it is saved through SaveProxy and the application restarts.
    ''' boolProxyRestart is reset at the start and set True only on that path.
    ''' </summary>
    Public Async Sub ReadProxy()
        boolProxyRestart = False
        Dim configFile As String = strActApplicationPath & AppDomain.CurrentDomain.FriendlyName & ".config"

        If Not File.Exists(configFile) Then
            MsgBox("Die " & AppDomain.CurrentDomain.FriendlyName & ".config-Datei wurde nicht gefunden!")
            Exit Sub
        Else
            Dim ConfDoc As XmlDocument = New XmlDocument
            Try
                ConfDoc.Load(configFile)
            Catch ex As Exception
                MessageBox.Show("Fehler beim Anlegen des Nutzers")
                Exit Sub
            End Try
            Dim found As Boolean = False
            Try
                ' Only the first attribute of each node is checked. A child of system.net whose
                ' first attribute is "enabled" sets boolUseProxy from its text by implicit
                ' conversion. A grandchild whose first attribute is "proxyaddress" sets
                ' strActProxyServer. Exceptions during the walk are caught, and values read so far
                ' are kept.
                For Each xNode In ConfDoc.DocumentElement.ChildNodes
                    If xNode.Name.ToLower = "system.net" Then
                        found = True
                        For Each xcNode In xNode.ChildNodes
                            If xcNode.Attributes IsNot Nothing AndAlso xcNode.Attributes.Count > 0 AndAlso xcNode.Attributes(0).name.tolower = "enabled" Then boolUseProxy = (xcNode.Attributes(0).value)
                            For Each xccNode In xcNode.childnodes
                                If xccNode.Attributes Is Nothing OrElse xccNode.Attributes.Count = 0 Then Continue For
                                If xccNode.Attributes(0).name.tolower = "proxyaddress" Then strActProxyServer = (xccNode.Attributes(0).value)
                            Next
                        Next
                    End If
                Next
            Catch ex As Exception

            End Try

            If Not found Then
                ' The missing-entries message is not shown for the "cyneren" domain.
                If Not Environment.UserDomainName.ToLower = "cyneren" Then
                    MsgBox("Die Eintragungen für Proxy wurden nicht gefunden!")
                End If
                ' Suche Proxy in tblGISShellparameter
            Else
                Dim conn As SqlConnection = SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True, Nothing, -1)
                conn.Open()
                ' tmp(0) is used as the proxy address and tmp(4) as the on/off flag. An empty
                ' result leaves the values from the config file unchanged.
                Dim tmp = GetFieldValue(Environment.UserName, "", lngActClientID, -1, "", "GalriTix|Proxyserver", Environment.MachineName, "", conn)
                conn.Close()
                If tmp.Count > 0 Then
                    If Not tmp(0) = strActProxyServer Then
                        strActProxyServer = tmp(0)
                        boolUseProxy = tmp(4)
                        If SaveProxy() Then
                            boolProxyRestart = True
                            ' Restart starts a new instance of the process, and Shutdown then ends
                            ' the current WPF application.
                            System.Windows.Forms.Application.Restart()
                            Application.Current.Shutdown()
                        End If
                    End If
                End If

            End If
        End If

    End Sub
#Region "POI-Steuerung"
    ''' <summary>
    ''' Handles a click on a POI context-menu entry; the sender is a StackPanel. Its Tag holds the
    ''' action before the first "|" and, for deletions, the entry title after it. For example,
    ''' "löschen|Parking" selects the delete branch for the title "Parking".
    ''' </summary>
    Private Async Sub ActionContextMenu(sender As Object, e As MouseButtonEventArgs)
        Dim strSQL As String
        Dim cmd As New SqlCommand
        Dim stp As StackPanel = sender
        ' The first TextBlock shows "lädt...", and DoEvents lets the window repaint before the
        ' synchronous work below occupies the UI thread.
        For Each child In stp.Children
            If child.GetType.Name = "TextBlock" Then DirectCast(child, TextBlock).Text = "lädt..." : System.Windows.Forms.Application.DoEvents() : Exit For
        Next
        System.Windows.Forms.Application.DoEvents()

        Select Case Split(sender.tag, "|")(0)
            Case "alle POI's aktivieren"
                ' CheckKarteninfos runs once for each box that gets checked here; boxes already
                ' checked are left untouched.
                For i = 0 To lstCheckboxes.Count - 1
                    If Not lstCheckboxes(i).IsChecked Then
                        lstCheckboxes(i).IsChecked = True
                        CheckKarteninfos(lstCheckboxes(i), Nothing)
                    End If
                Next
            Case "alle POI's deaktivieren"
                ' boolRemoveAllPOIs stays True during the loop but is cleared just before the
                ' CheckKarteninfos call for the last index, so only that call runs with it False.
                ' If the last box was already unchecked, every call sees True. The flag is reset
                ' after the loop in every case.
                boolRemoveAllPOIs = True
                For i = 0 To lstCheckboxes.Count - 1
                    If lstCheckboxes(i).IsChecked Then
                        ' The tag is removed from lstCheckedKarteninfos before the box is
                        ' unchecked and CheckKarteninfos is called.
                        If lstCheckedKarteninfos.Contains(lstCheckboxes(i).Tag) Then lstCheckedKarteninfos.Remove(lstCheckboxes(i).Tag)
                        lstCheckboxes(i).IsChecked = False
                        If i >= lstCheckboxes.Count - 1 Then boolRemoveAllPOIs = False
                        CheckKarteninfos(lstCheckboxes(i), Nothing)
                    End If
                Next
                boolRemoveAllPOIs = False
                UpdateLegende()
                ' 17.07.2020: Wenn alle ausgeschaltet werden, werden auch alle aktiven Threads gelöscht.
                lstActiveThreads.Clear()

            Case "POI-Einstellungen"

            Case "löschen"
                ' The dialog focuses "Nein" by default and skips its animations. Only an explicit
                ' negative answer leaves the handler.
                Dim mySettings = New MetroDialogSettings()
                mySettings.AffirmativeButtonText = "Ja"
                mySettings.NegativeButtonText = "Nein"
                mySettings.DefaultButtonFocus = MessageDialogResult.Negative
                mySettings.AnimateHide = False
                mySettings.AnimateShow = False
                Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, Replace(sender.tag, "löschen|", "") & " löschen", "Möchten Sie " & Replace(sender.tag, "löschen|", "") & " wirklich löschen?", MessageDialogStyle.AffirmativeAndNegative, mySettings)
                If result = MessageDialogResult.Negative Then Exit Sub
                ' This deletes the rows the entry lists: this title in this client, own or public.
                strSQL = "DELETE FROM tblGISKarteninfos
                WHERE Title=@Title AND ClientID = @ClientID AND ([User] = @User OR State = 'public')"

                ' Uses the shared conn_SQL, which must already be open.
                cmd = New SqlCommand(strSQL, conn_SQL)
                cmd.Parameters.AddWithValue("@Title", Split(sender.tag, "|")(1))
                cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                cmd.Parameters.AddWithValue("@User", Environment.UserName)
                cmd.ExecuteNonQuery()
                Dim lst As New List(Of GraphicsOverlay)
                ' Matching overlays are collected first and removed afterwards, so
                ' GraphicsOverlays is not changed while it is being enumerated. Every overlay with
                ' that id is removed, not just the first.
                For Each gl In Member_Page_Gmap.myMapView.GraphicsOverlays
                    If gl.Id = "Karteninfo_" & Split(sender.tag, "|")(1) Then lst.Add(gl)
                Next
                For i = 0 To lst.Count - 1
                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(lst(i))
                Next
                ' After the delete, the drive and POI-info flyouts are closed, the drive timer is
                ' stopped if it exists, and the time-span symbols are removed.
                Member_MainWindows.FlyoutDrive.IsOpen = False
                Member_MainWindows.FlyoutPoiInfo.IsOpen = False
                If Not IsNothing(TimerDrive) Then TimerDrive.Stop()
                RemoveTimeSpanSymbols(False)

                lstCheckedKarteninfos.Remove(Split(sender.tag, "|")(1))
                ' boolTimerChangeSource is True only while LoadKarteninfos rebuilds the remaining
                ' entries; the legend is refreshed afterwards.
                boolTimerChangeSource = True
                LoadKarteninfos()
                boolTimerChangeSource = False
                UpdateLegende()
        End Select
    End Sub

#End Region


End Module
