' Context-menu commands that act on whichever main page is active in the global page dictionary.
' The page is looked up by the Flexi module name when the active module is "Flexi", and by the
' active DB object ID otherwise. Most commands forward to that page, its Flexi control or its data
' grid, or open a subpage by its pack URI. fctShowInGalriTix turns selected records into marker
' rows in tblGISKartenInfos, checks whether the external viewer is still registered and running,
' writes an Open or Update parameter row, and starts the viewer when it is not running. The larger
' commands share the global client ID, user and SQL connection settings, and each opens its own
' SQL Server connections.
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

''' <summary>
''' Stateless dispatcher: every command reads the current module, page and client from globals at
''' call time, so it must run only after a main page has been registered under the key in use.
''' </summary>
Public Class ClsDynamicContextMenu
    Private ReadOnly strModul As String

    Public Sub OpenDGSettings()
        ' Opens the Flexi settings page over the current module through the lock-screen switch.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_FlexiSettings.xaml", True)
    End Sub

    Public Sub fctCreateKatasterExcelvorlage()
        ' Forwards to the Kataster Excel template writer and adds nothing of its own.
        CreateKatasterExcelvorlage()
    End Sub

    Public Sub fctReadKatasterExcelvorlage()
        ' Forwards to the Kataster Excel template reader.
        ReadKatasterExcelvorlage()
    End Sub

    Public Sub fctSelectAllFlexiRows()
        Dim dg As DataGrid
        ' In the Flexi module the page is keyed by the Flexi module name; in every other module it
        ' is keyed by the active DB object ID. The commands below use the same choice.
        If strActModul = "Flexi" Then
            dg = DicMainPages.Item(strActFlexiModul).getUC_Flexi.GetDGMain
        Else
            dg = DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain
        End If
        ' Selects every row the grid holds, not only the visible ones, so later commands that read
        ' SelectedItems work on the full set.
        dg.SelectAll()
    End Sub

    Public Sub AddToMerkliste()
        Dim uc As UC_Flexi = DicMainPages.Item(lngActDBObjectID).getUC_Flexi
        ' The drop-down text is read from the page of the active DB object ID even in the Flexi
        ' module. Rows can be added only while that page shows the Flexi view; any other view gets
        ' a red status message and nothing changes.
        If uc.DDB_Flexi.Content <> "Aktuelle Ansicht: Flexi" Then
            ShowStatusInfo("Datensatz konnte nicht hinzugefügt werden!", "Red", 2, False)
            Exit Sub
        End If
        Dim dg As DataGrid
        Dim lstMerkliste As List(Of Long)
        If strActModul = "Flexi" Then
            dg = DicMainPages.Item(strActFlexiModul).getUC_Flexi.GetDGMain
            lstMerkliste = DicMainPages.Item(strActFlexiModul).MainPagePropertys.lstMerkliste
        Else
            dg = DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain
            lstMerkliste = DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lstMerkliste
        End If
        ' The record ID column is named by strTableIDField of the active DB object page, while the
        ' rows and the list come from the page chosen above. An ID that is already listed is
        ' skipped, so the list holds each ID once and repeated adds do not change the count.
        For i = 0 To dg.SelectedItems.Count - 1
            Dim lngTableID As Long = CLng(dg.SelectedItems(i)(DicMainPages.Item(lngActDBObjectID).MainPagePropertys.strTableIDField))
            If Not lstMerkliste.Contains(lngTableID) Then
                lstMerkliste.Add(lngTableID)
            End If
        Next
        ' Counts above one use the N0 format, which adds the culture's group separator, so 1234
        ' appears as "1,234" or "1.234". A count of 0 or 1 is shown plain.
        If lstMerkliste.Count > 1 Then
            uc.CreateLabel_Merkliste(lstMerkliste.Count.ToString("N0") & "")
        Else
            uc.CreateLabel_Merkliste(lstMerkliste.Count & "")
        End If
        ' The wording is singular or plural by the number of selected rows, not by how many IDs
        ' were actually new.
        If dg.SelectedItems.Count > 1 Then
            ShowStatusInfo("Datensätze hinzugefügt", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz hinzugefügt", "Green", 1, False)
        End If
    End Sub

    Public Sub RemoveFromMerkliste()
        ' Any exception from removal is discarded, so a failure shows no message and leaves the
        ' list unchanged.
        Try
            DicMainPages.Item(lngActDBObjectID).getUC_Flexi.RemoveFromMerkliste()
        Catch ex As Exception
        End Try

    End Sub

    Public Sub DeleteDGRow()
        ' Deletion is handled by the page itself, chosen by the same module rule.
        If strActModul = "Flexi" Then
            DicMainPages.Item(strActFlexiModul).DeleteFlexiRow()
        Else
            DicMainPages.Item(lngActDBObjectID).DeleteFlexiRow()
        End If
    End Sub

    Public Sub OpenTelematikPath()
        ' Explorer opens only for an existing folder. A missing or empty path does nothing and
        ' shows no message.
        If IO.Directory.Exists(strActTelematikPath) Then
            Process.Start("explorer.exe", strActTelematikPath)
        End If
    End Sub

    Public Sub CopyDGRow()
        Try
            If strActModul = "Flexi" Then
                ' SelectedIndex is -1 when no row is selected, so copying happens only with a
                ' selection. Errors are discarded, like in RemoveFromMerkliste.
                If DicMainPages.Item(strActFlexiModul).getUC_Flexi.GetDGMain.SelectedIndex >= 0 Then
                    DicMainPages.Item(strActFlexiModul).CopyFlexiRow()
                End If
            Else
                If DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain.SelectedIndex >= 0 Then
                    DicMainPages.Item(lngActDBObjectID).CopyFlexiRow()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SourceToExcel()
        ' Hands the whole Flexi control to the export helper, which reads its grid and settings.
        ExportFlexiToExcelHelper(DicMainPages.Item(lngActDBObjectID).getUC_Flexi)
    End Sub

    Public Sub CreateWWExcelReport()
        ' The report is built by the page; this only triggers it.
        DicMainPages.Item(lngActDBObjectID).SetWWAbrechnung()
    End Sub

    Public Sub OpenTourReihenfolge()
        ' Opens the tour-order subpage over the current module.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Tourenzuweisung/SubPage_Tourenzuweisung_Sort.xaml", True)
    End Sub

    Public Sub ChangeStatus_Prueftermine(StatusID As String)
        ' The status ID is passed on as text and is not checked here.
        DicMainPages.Item(lngActDBObjectID).ChangeStatus(StatusID)
    End Sub

    Public Sub FuncKostenaufstellung()
        If strActModul = "Flexi" Then
            ' Calls the page's click handler directly with Nothing as sender and event args, so
            ' that handler must not read either of them.
            DicMainPages.Item(strActFlexiModul).MenuItem_Kostenaufstellung_Click(Nothing, Nothing)
        Else
            DicMainPages.Item(lngActDBObjectID).MenuItem_Kostenaufstellung_Click(Nothing, Nothing)
        End If
    End Sub

    Public Sub FuncAusgabeschein()
        If strActModul = "Flexi" Then
            ' Same direct handler call as for the cost listing, with no sender and no event args.
            DicMainPages.Item(strActFlexiModul).MenuItem_Ausgabeschein_Click(Nothing, Nothing)
        Else
            DicMainPages.Item(lngActDBObjectID).MenuItem_Ausgabeschein_Click(Nothing, Nothing)
        End If
    End Sub

    Public Sub FuncExcel()
        ' Uses the active DB object page even in the Flexi module.
        DicMainPages.Item(lngActDBObjectID).ExcelExport()
    End Sub

    Public Sub fctShowInGalriTix(strParameter As String)
        ' strParameter has the form "Modul,ID". An ID of 0 means the grid selection is shown; any
        ' other value shows that single record, so "Aufträge,42" gives one marker with the key
        ' "Auftrag 42". A value without a comma has no index 1, and the call throws.
        Dim Modul As String = Split(strParameter, ",")(0)
        Dim Parameter As Long = Split(strParameter, ",")(1)

        Dim GISModul As String
        Dim TitlePrefix As String
        Dim MarkerColor As String
        Dim MarkerSize As Byte
        Dim MarkerArt As Long
        Dim Opacity As Byte
        ' Set when the selection is above the branch's limit. Then markers are merged: the
        ' statements use the module name as the title, and only one feature key (the module name)
        ' goes to the viewer.
        Dim OverMaxMarkers As Boolean
        Dim strSQLString As String

        ' Later holds the feature keys joined with "|", which are sent to the viewer as its Values
        ' parameter.
        Dim strFeaturesToChange As String = ""

        SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)

        ' True only if the viewer is registered as open for this client and user and a
        ' GalriTix.exe process also exists.
        Dim boolOpenedShell As Boolean
        Dim strPath As String = OpenModulFile("GalriTix")
        ' Len returns 0 for a missing module file path, which counts as False, so the whole method
        ' then does nothing without a message.
        If Len(strPath) Then
            ' The grid always comes from the active DB object page, even in the Flexi module.
            Dim dg As DataGrid = DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain
            ' Branches are tested in order and match by substring. The Telematik branch below skips
            ' Modul text that contains "Telematik Straßenzuweisung", which has its own branch.
            If InStr(1, Modul, "Kataster") > 0 Then
                ' Kataster accepts any number of records and merges markers above 100000.
                If dg.SelectedItems.Count > 100000 Then
                    MsgBox("Sie haben mehr als 100000 Datensätze ausgewählt." & vbNewLine & "Die Objekte werden für eine performante Anzeige zusammengefasst.", , )
                    OverMaxMarkers = True
                End If
                GISModul = "Kataster"
                TitlePrefix = ""
                MarkerColor = "gray"
                MarkerSize = 15
                MarkerArt = 1
                Opacity = 100
            ElseIf InStr(1, Modul, "Telematik") > 0 AndAlso InStr(1, Modul, "Telematik Straßenzuweisung") = 0 Then
                ' Limits for Telematik: 1 to 15 records are shown one by one, 16 to 50 are merged
                ' after a notice, and more than 50 are refused. So 30 selected records are merged,
                ' and 51 end the method.
                If dg.SelectedItems.Count > 15 Then
                    If dg.SelectedItems.Count > 50 Then
                        MsgBox("Sie haben die maximale Ansicht von Einsätzen überschritten." & vbNewLine & "Wählen Sie nicht mehr als 50 Einsätze gleichzeitig aus.", , )
                        Exit Sub
                    Else
                        MsgBox("Sie haben mehr als 15 Datensätze ausgewählt." & vbNewLine & "Die Objekte werden für eine performante Anzeige zusammengefasst.", , )
                        OverMaxMarkers = True
                    End If
                End If
                GISModul = "Telematik"
                TitlePrefix = "Einsatz "
                MarkerColor = "gray"
                MarkerSize = 10
                MarkerArt = 1
                Opacity = 100
            ElseIf InStr(1, Modul, "Stramot") > 0 Then
                ' Stramot has the same 15/50 limits and maps to GISModul "Telematik", so its
                ' records are read from tblTeleEinsatz like Telematik records.
                If dg.SelectedItems.Count > 15 Then
                    If dg.SelectedItems.Count > 50 Then
                        MsgBox("Sie haben die maximale Ansicht von Einsätzen überschritten." & vbNewLine & "Wählen Sie nicht mehr als 50 Einsätze gleichzeitig aus.", , )
                        Exit Sub
                    Else
                        MsgBox("Sie haben mehr als 15 Datensätze ausgewählt." & vbNewLine & "Die Objekte werden für eine performante Anzeige zusammengefasst.", , )
                        OverMaxMarkers = True
                    End If
                End If
                GISModul = "Telematik"
                TitlePrefix = "Einsatz "
                MarkerColor = "gray"
                MarkerSize = 10
                MarkerArt = 1
                Opacity = 100
            ElseIf InStr(1, Modul, "Telematik Straßenzuweisung") > 0 Then
                ' This branch is reached only because the Telematik branch excludes this text.
                ' Above 3000 records markers are merged, and the records are sections whose POIs
                ' are shown.
                If dg.SelectedItems.Count > 3000 Then
                    MsgBox("Sie haben mehr als 3000 Datensätze ausgewählt." & vbNewLine & "Die Objekte werden für eine performante Anzeige zusammengefasst.", , )
                    OverMaxMarkers = True
                End If
                GISModul = "TelePOI"
                TitlePrefix = ""
                MarkerColor = "red"
                MarkerSize = 3
                MarkerArt = 2
                Opacity = 100
            ElseIf InStr(1, Modul, "Aufträge") > 0 Then
                ' The limit applies only to a grid selection; a single record given by ID never
                ' counts as too many.
                If Parameter = 0 Then
                    If dg.SelectedItems.Count > 500 Then
                        MsgBox("Sie haben mehr als 500 Datensätze ausgewählt." & vbNewLine & "Die Objekte werden für eine performante Anzeige zusammengefasst.", , )
                        OverMaxMarkers = True
                    End If
                End If
                GISModul = "Aufträge"
                TitlePrefix = "Auftrag "
                MarkerColor = "red"
                MarkerSize = 15
                MarkerArt = 1
                Opacity = 100
            Else
                ' Any other module text is refused before any database work.
                MsgBox("Dieses Modul ist nicht für GalriTix vorbereitet.")
                Exit Sub
            End If
            Dim strDatasets As String = ""
            Dim dicFeaturesToChange As New Dictionary(Of String, String)

            ' Slots 0 to 100, so 101 batches at most. Each slot holds one comma-separated ID list
            ' for one IN clause; the first empty slot ends the insert loop.
            Dim strMarkerInfos(100) As String
            ' Batch size is counted in IDs, not characters. The counter is checked before it is
            ' increased, so the first batch closes at 12002 IDs and later ones at 12001. For
            ' example, 30000 IDs give batches of 12002, 12001 and 5997.
            Dim lngMaxLenMarkerInfos As Long = 12000

            Dim lngCountDatasets As Long
            Dim lngCountMarkerInfos As Long
            If Parameter = 0 Then

                Dim objActItem As Object
                ' Starts at 0, so without an ObjectArt column the key falls back to the first
                ' column of the row.
                Dim lngKey As Integer

                Dim ActDRV As DataRowView
                For Each objActItem In dg.SelectedItems
                    ActDRV = CType(objActItem, DataRowView)

                    ' Merged display needs a single key, the module name, however many rows there
                    ' are.
                    If OverMaxMarkers Then
                        If Not dicFeaturesToChange.ContainsKey(GISModul) Then
                            dicFeaturesToChange.Add(GISModul, CStr(0))
                        End If
                    ElseIf GISModul = "TelePOI" Then
                        ' For single TelePOI markers only the column position is read; no feature
                        ' key is added.
                        lngKey = ActDRV.Row.Table.Columns("ObjectArt").Ordinal
                    Else
                        ' Otherwise the key is the prefix plus the ObjectArt value, or the first
                        ' column if there is no ObjectArt column. For Telematik that gives
                        ' "Einsatz 17", which matches the title the insert writes for record 17.
                        ' Keys that are already present are not added again.
                        If Not IsNothing(ActDRV.Row.Table.Columns("ObjectArt")) Then
                            lngKey = ActDRV.Row.Table.Columns("ObjectArt").Ordinal
                        End If
                        If Not dicFeaturesToChange.ContainsKey(TitlePrefix & ActDRV.Row.ItemArray(lngKey)) Then
                            dicFeaturesToChange.Add(TitlePrefix & ActDRV.Row.ItemArray(lngKey), CStr(0))
                        End If
                    End If

                    ' The first column of every selected row is taken as the record ID for the IN
                    ' list.
                    strDatasets = strDatasets & ActDRV.Row.ItemArray(0) & ","

                    ' When the counter is above the limit, the trailing comma is cut off, the
                    ' batch is stored in the next slot, and collection starts again.
                    If lngCountMarkerInfos > lngMaxLenMarkerInfos Then
                        strDatasets = Left(strDatasets, Len(strDatasets) - 1)
                        strMarkerInfos(lngCountDatasets) = strDatasets
                        lngCountMarkerInfos = 0
                        strDatasets = ""
                        lngCountDatasets = lngCountDatasets + 1
                    End If

                    lngCountMarkerInfos = lngCountMarkerInfos + 1
                Next

            Else
                ' A single record gives one key, such as "Auftrag 42", and a one-ID list, "42,".
                dicFeaturesToChange.Add(TitlePrefix & Parameter, CStr(0))
                strDatasets = Parameter & ","
            End If

            ' Stores the last, partly filled batch without its trailing comma. If the last row
            ' just filled a batch, the string is empty and nothing more is stored.
            If Len(strDatasets) > 0 Then
                strDatasets = Left(strDatasets, Len(strDatasets) - 1)
                strMarkerInfos(lngCountDatasets) = strDatasets
            End If


            ' The Kataster statements read the active module, in the Flexi view the module shown
            ' there. Example: "Kataster-X" becomes the group filter "X|ObjectArt".
            Dim strKatasterModul As String = If(strActModul = "Flexi", strActFlexiModul, strActModul)

            ' The Windows user name with quotes doubled, so it can sit inside the SQL literals
            ' below and in the shell parameter filters.
            Dim strUserSQL As String = Replace(Environ("Username"), "'", "''")

            ' One INSERT per stored batch, stopping at the first empty slot.
            For lngMarkerInfoCounter As Long = 0 To UBound(strMarkerInfos)
                If Len(strMarkerInfos(lngMarkerInfoCounter)) = 0 Then
                    Exit For
                End If
                If GISModul = "Telematik" Then
                    If OverMaxMarkers Then
                        ' Merged Telematik markers all get the module name as title, so the viewer
                        ' groups them under the single key sent for this case.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                                        " SELECT '' AS MarkerInfos, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblTeleEinsatz.TeleEinsatzID, " & lngActClientID & " AS ClientID, '' AS Breitengrad, " & MarkerSize & " AS MarkerSize, TeleEinsatzID AS TipText, " & Opacity & " AS Opacity, '' AS Längengrad, " & MarkerArt & " AS MarkerArt, '" & GISModul & "' AS Title, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr2, getDate() AS Ausdr3, 'private' AS Ausdr4" &
                                        " FROM tblTeleEinsatz" &
                                        " WHERE (((tblTeleEinsatz.TeleEinsatzID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    Else
                        ' Single Telematik markers are titled "Einsatz <ID>", the same text as the
                        ' feature keys collected from the grid.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                                        " SELECT '' AS MarkerInfos, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblTeleEinsatz.TeleEinsatzID, " & lngActClientID & " AS ClientID, '' AS Breitengrad, " & MarkerSize & " AS MarkerSize, TeleEinsatzID AS TipText, " & Opacity & " AS Opacity, '' AS Längengrad, " & MarkerArt & " AS MarkerArt, 'Einsatz ' + convert(nvarchar,Teleeinsatzid) AS Title, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr2, getDate() AS Ausdr3, 'private' AS Ausdr4" &
                                        " FROM tblTeleEinsatz" &
                                        " WHERE (((tblTeleEinsatz.TeleEinsatzID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    End If
                ElseIf GISModul = "TelePOI" Then
                    If OverMaxMarkers Then
                        ' For TelePOI the batch holds section IDs (NKAbschnittID), not POI IDs.
                        ' Every POI valid for those sections through tblTelePOINKGueltig becomes
                        ' one row per join match.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
            " SELECT '' AS MarkerInfos, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblTelePOI.TelePOIID AS ForeignKey, " & lngActClientID & " AS ClientID, '' AS Breitengrad, " & MarkerSize & " AS MarkerSize, tblTelePOI.TelePOIID AS TipText, " & Opacity & " AS Opacity, '' AS Längengrad, " & MarkerArt & " AS MarkerArt, '" & GISModul & "' AS Titel, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr1, getdate() AS Ausdr2, 'private' AS Ausdr3" &
                        " FROM (tblTelePOI INNER JOIN tblTelePOINKGueltig ON tblTelePOI.TelePOIID = tblTelePOINKGueltig.TelePOIID) INNER JOIN [tbl NK Abschnitte] ON tblTelePOINKGueltig.NKAbschnittID = [tbl NK Abschnitte].NKAbschnittID" &
                        " WHERE ((([tbl NK Abschnitte].NKAbschnittID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    Else
                        ' Single POI markers are titled with the POI name followed by its ID in
                        ' brackets.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
            " SELECT '' AS MarkerInfos, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblTelePOI.TelePOIID AS ForeignKey, " & lngActClientID & " AS ClientID, '' AS Breitengrad, " & MarkerSize & " AS MarkerSize, tblTelePOI.TelePOIID AS TipText, " & Opacity & " AS Opacity, '' AS Längengrad, " & MarkerArt & " AS MarkerArt, [POIName] + ' (' + convert(nvarchar,tblTelePOI.TelePOIID) + ')' AS Titel, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr1, getdate() AS Ausdr2, 'private' AS Ausdr3" &
                    " FROM (tblTelePOI INNER JOIN tblTelePOINKGueltig ON tblTelePOI.TelePOIID = tblTelePOINKGueltig.TelePOIID) INNER JOIN [tbl NK Abschnitte] ON tblTelePOINKGueltig.NKAbschnittID = [tbl NK Abschnitte].NKAbschnittID" &
                        " WHERE ((([tbl NK Abschnitte].NKAbschnittID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    End If
                ElseIf GISModul = "Kataster" Then
                    If OverMaxMarkers Then
                        ' Kataster rows take color, position and type from the object data. The
                        ' color falls back to the default when secondfieldvalue is NULL. Size is
                        ' 15 without a GPS string and MarkerSize otherwise. MarkerArt falls back
                        ' to 1 without a GPS string and to 2 with one. Only field values of the
                        ' active client and of the group "<module>|ObjectArt" join.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                " SELECT '' AS MarkerInfo, iif(secondfieldvalue IS NULL,'" & MarkerColor & "',secondfieldvalue) as MarkerColor, tblObject.GPSString, tblObject.ObjectID, tblFieldValue.ClientID, tblObject.Breite, iif(gpsstring is null,15," & MarkerSize & "), tblFieldValue.FieldValue, " & Opacity & " AS Ausdr3, tblObject.Laenge, IIf([MarkerArt] Is Null,IIf([GPSString] Is Null,1,2),[MarkerArt]) AS Ausdr4, '" & GISModul & "', '" & GISModul & "' AS Ausdr5, '" & strUserSQL & "' AS Ausdr6, getDate() AS Ausdr7, 'private' AS Ausdr8 FROM tblFieldValue INNER JOIN tblObject ON tblFieldValue.FieldIdentity = tblObject.ObjectArtID" &
                " WHERE (((tblObject.ObjectID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")) AND ((tblFieldValue.ClientID)=" & lngActClientID & ") AND ((tblFieldValue.[Group])='" & Replace(Replace(strKatasterModul, "Kataster-", ""), "'", "''") & "|ObjectArt'))"
                    Else
                        ' Same statement as the merged case, but the title is the field value of
                        ' the object type, so markers are grouped by type.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                " SELECT '' AS MarkerInfo, iif(secondfieldvalue IS NULL,'" & MarkerColor & "',secondfieldvalue) as MarkerColor, tblObject.GPSString, tblObject.ObjectID, tblFieldValue.ClientID, tblObject.Breite, iif(gpsstring is null,15," & MarkerSize & "), tblFieldValue.FieldValue, " & Opacity & " AS Ausdr3, tblObject.Laenge, IIf([MarkerArt] Is Null,IIf([GPSString] Is Null,1,2),[MarkerArt]) AS Ausdr4, tblFieldValue.FieldValue, '" & GISModul & "' AS Ausdr5, '" & strUserSQL & "' AS Ausdr6, getDate() AS Ausdr7, 'private' AS Ausdr8 FROM tblFieldValue INNER JOIN tblObject ON tblFieldValue.FieldIdentity = tblObject.ObjectArtID" &
                " WHERE (((tblObject.ObjectID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")) AND ((tblFieldValue.ClientID)=" & lngActClientID & ") AND ((tblFieldValue.[Group])='" & Replace(Replace(strKatasterModul, "Kataster-", ""), "'", "''") & "|ObjectArt'))"
                    End If
                ElseIf GISModul = "Aufträge" Then
                    If OverMaxMarkers Then
                        ' Order coordinates come from X and Y of tblAuftragserinnerung and may be
                        ' NULL; the follow-up statements below handle those rows.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                        " SELECT '' AS MarkerInfo, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblAuftragserinnerung.AuftragsErinnID, " & lngActClientID & " AS ClientID, tblAuftragserinnerung.X, " & MarkerSize & " AS MarkerSize, AuftragsErinnID AS TipText, " & Opacity & " AS Opacity, tblAuftragserinnerung.Y, " & MarkerArt & " AS MarkerArt, '" & GISModul & "' AS Ausdr1, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr2, getDate() AS Ausdr3, 'private' AS Ausdr4" &
                        " FROM tblAuftragserinnerung" &
                        " WHERE (((tblAuftragserinnerung.AuftragsErinnID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    Else
                        ' Single order markers are titled "Auftrag <ID>", which matches the keys
                        ' collected from the grid.
                        strSQLString = "INSERT INTO tblGISKartenInfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, opacity, Laengengrad, MarkerArt, Title, Modul, [User], [Timestamp], [State] )" &
                        " SELECT '' AS MarkerInfo, '" & MarkerColor & "' AS MarkerColor, '' AS GPSString, tblAuftragserinnerung.AuftragsErinnID, " & lngActClientID & " AS ClientID, tblAuftragserinnerung.X, " & MarkerSize & " AS MarkerSize, AuftragsErinnID AS TipText, " & Opacity & " AS Opacity, tblAuftragserinnerung.Y, " & MarkerArt & " AS MarkerArt, 'Auftrag ' + convert(nvarchar,[AuftragsErinnID]) AS Ausdr1, '" & GISModul & "' AS Modul, '" & strUserSQL & "' AS Ausdr2, getDate() AS Ausdr3, 'private' AS Ausdr4" &
                        " FROM tblAuftragserinnerung" &
                        " WHERE (((tblAuftragserinnerung.AuftragsErinnID) In (" & strMarkerInfos(lngMarkerInfoCounter) & ")))"
                    End If
                End If
                ' GISModul always matches one of the four branches here, so a statement is always
                ' built. Each batch uses its own connection.
                If Len(strSQLString) > 0 Then
                    Using connAtlas As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Try
                            ExecuteSQLString(strSQLString, connAtlas, 0, Nothing)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    End Using
                End If
            Next
            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Order rows are post-processed in a fixed order: color by status, then missing
                ' coordinates filled from telematics GPS, then rows still without coordinates
                ' removed. Deleting before the fill would drop rows the GPS fallback could have
                ' placed. These statements are not limited to the rows inserted by this call.
                If GISModul = "Aufträge" Then
                    ' The color is thirdFieldValue of the "Auftragsstatus" entry that matches the
                    ' order's status for the same client.
                    strSQLString = "UPDATE tblGISKartenInfos SET MarkerColor = [thirdFieldValue] FROM tblGISKartenInfos LEFT JOIN tblAuftragserinnerung ON tblGISKartenInfos.ForeignKey = tblAuftragserinnerung.AuftragsErinnID LEFT JOIN tblFieldValue ON (tblAuftragserinnerung.ClientID = tblFieldValue.ClientID) AND (tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity)"
                    strSQLString = strSQLString & " WHERE (((tblGISKartenInfos.Modul)='Aufträge') AND ((tblFieldValue.[Group])='Auftragsstatus'))"
                    Try
                        ExecuteSQLString(strSQLString, conn, 0, Nothing)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    ' Only rows with both coordinates NULL get the GPS position, linked through
                    ' the order's TeleEinsatzID.
                    strSQLString = "UPDATE tblGISKartenInfos SET Breitengrad = [tblTeleGPS].[X], Laengengrad = [tblTeleGPS].[Y] FROM tblGISKartenInfos INNER JOIN (tblAuftragserinnerung LEFT JOIN tblTeleGPS ON tblAuftragserinnerung.TeleEinsatzID = tblTeleGPS.TeleGPSID) ON tblGISKartenInfos.ForeignKey = tblAuftragserinnerung.AuftragsErinnID"
                    strSQLString = strSQLString & " WHERE (((tblGISKartenInfos.Breitengrad) Is Null) AND ((tblGISKartenInfos.Laengengrad) Is Null))"
                    Try
                        ExecuteSQLString(strSQLString, conn, 0, Nothing)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    ' Rows that still have no position cannot be drawn, so they are deleted.
                    strSQLString = "DELETE"
                    strSQLString = strSQLString & " FROM tblGISKartenInfos"
                    strSQLString = strSQLString & " WHERE (((tblGISKartenInfos.Modul)='Aufträge') AND ((tblGISKartenInfos.Breitengrad) Is Null) AND ((tblGISKartenInfos.Laengengrad) Is Null))"
                    Try
                        ExecuteSQLString(strSQLString, conn, 0, Nothing)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If

                'Check ob Shell geöffnet ist
                strSQLString = "SELECT tblGISShellParameter.Parameter"
                ' Finds the registration row that a previous call wrote for this client and user.
                strSQLString = strSQLString & " FROM tblGISShellParameter"
                strSQLString = strSQLString & " WHERE (((tblGISShellParameter.Parameter)='GalriTix_Open') AND ((tblGISShellParameter.ClientID)=" & lngActClientID & ") AND ((tblGISShellParameter.[User])='" & strUserSQL & "'))"

                Dim cmdShellOffen As SqlCommand
                ' The reader is closed before the connection's Using block ends.
                cmdShellOffen = New SqlCommand(strSQLString, conn)

                Dim rdrShellOffen As SqlDataReader
                rdrShellOffen = cmdShellOffen.ExecuteReader()

                ' One tblGISShellParameter row per client and user with "GalriTix_Open" marks
                ' the viewer as registered open.
                If rdrShellOffen.HasRows Then
                    ' Registration alone does not decide: the running process is checked below.
                    boolOpenedShell = True
                Else
                    boolOpenedShell = False
                End If
                rdrShellOffen.Close()
            End Using

            ' A registration with no running viewer process is stale.
            If boolOpenedShell Then
                Dim strProzess As String = "GalriTix.exe"
                Dim strComputer As String = "."
                Dim bIsProcessID As Boolean
                Dim bRetVal As Boolean

                ' Queries WMI on the local machine ("."). bIsProcessID is never set, so the
                ' process is looked up by name, and any running GalriTix.exe counts regardless
                ' of which user started it.
                If GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2").ExecQuery("SELECT * FROM Win32_Process  WHERE " & IIf(bIsProcessID = False, "Name", "ProcessID") & " = '" & strProzess & "'").count > 0 Then
                    bRetVal = True
                Else
                    bRetVal = False
                End If

                ' With no process, the stale registration row is deleted and the viewer is treated
                ' as closed, so it is started again below.
                If Not bRetVal Then
                    strSQLString = "DELETE  FROM tblGISShellParameter"
                    strSQLString = strSQLString & " WHERE (((tblGISShellParameter.Parameter)='GalriTix_Open') AND ((tblGISShellParameter.ClientID)=" & lngActClientID & ") AND ((tblGISShellParameter.[User])='" & strUserSQL & "'))"

                    Using connDeleteOpenGalriTix As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Try
                            ExecuteSQLString(strSQLString, connDeleteOpenGalriTix, 0, Nothing)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    End Using

                    boolOpenedShell = False
                End If

            End If

            'Ausgabeparameter einsetzen
            Dim strActGalriTixParameter As String
            ' A closed viewer receives "GalriTix_Open" and is started below. An open one
            ' receives "GalriTix_Update" and is not started again.
            If Not boolOpenedShell Then
                ' Both parameter values go to the same table; only the process start below depends
                ' on this choice.
                strActGalriTixParameter = "GalriTix_Open"
            Else
                strActGalriTixParameter = "GalriTix_Update"
            End If


            ' Joins the keys in insertion order with "|". For example, "Einsatz 17" and "Einsatz
            ' 18" become "Einsatz 17|Einsatz 18" after the trailing separator is cut off.
            For lngDicEntry As Long = 0 To dicFeaturesToChange.Count - 1
                strFeaturesToChange = strFeaturesToChange & dicFeaturesToChange.Keys(lngDicEntry) & "|" & ""
            Next

            ' An empty dictionary gives an empty string, which is left as it is.
            If Len(strFeaturesToChange) > 0 Then
                strFeaturesToChange = Left(strFeaturesToChange, Len(strFeaturesToChange) - 1)
            End If

            ' Values are passed as ready-made SQL literals. Text is quoted, ClientID is not, and
            ' Timestamp uses the culture-independent SQL form of Now.
            Dim dicParameters As New Dictionary(Of String, String) From {
                {"Parameter", "'" & strActGalriTixParameter & "'"},
                {"Values", "'" & Replace(strFeaturesToChange, "'", "''") & "'"},
                {"User", "'" & strUserSQL & "'"},
                {"ClientID", lngActClientID},
                {"Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'"}
            }

            ' One new parameter row per call, written after the markers so the viewer finds them
            ' when it reads the row.
            Using connParameter As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                InsertInto("tblGISShellParameter", dicParameters, connParameter)
            End Using

            If Not boolOpenedShell Then
                ' The viewer gets the client ID as its only command-line argument; the Long is
                ' converted to text for the call.
                Process.Start(strPath, lngActClientID)
            End If
        End If

    End Sub

    Public Sub FZ_RecalcPreise()
        ' Same page method as the one Pers_RecalcPreise calls.
        DicMainPages.Item(lngActDBObjectID).OpenRecalcPreise
    End Sub

    Public Sub FZ_ChangePreise()
        ' Same page method as the one Pers_ChangePreise calls.
        DicMainPages.Item(lngActDBObjectID).OpenChangePreise()
    End Sub


    Public Sub Pers_RecalcPreise()
        ' Forwards to the page's price recalculation dialog.
        DicMainPages.Item(lngActDBObjectID).OpenRecalcPreise()
    End Sub

    Public Sub Pers_ChangePreise()
        ' Forwards to the page's price change dialog.
        DicMainPages.Item(lngActDBObjectID).OpenChangePreise()
    End Sub

    Public Sub ChangeEinsatzStatus()
        ' Opens the assignment status subpage over the current module.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/SubPage_Einsatzstatus.xaml", True)
    End Sub

    ''' <summary>
    ''' Lets the user draw a shape on the map, collects the IDs of records inside its WGS84
    ''' envelope, and opens the street filter page with those IDs. Requires the map to be allowed
    ''' and the GIS check to pass at level 3.
    ''' </summary>
    Public Async Sub GetTelePOIStrassen()
        Dim UC As UC_Map

        If boolAllowUC_Map Then
            If Await CheckGIS(lngActGISVersion, 3) Then
                ' The resize cursor shows that the map is waiting for a drawing.
                MainWindow_Global.Cursor = System.Windows.Input.Cursors.SizeNWSE

                Dim lstSelectedArgs As New List(Of Long)
                UC = DicMainPages.Item(lngActDBObjectID).GetUC_Map()
                ' A sketch that is already running is cancelled first, so it does not hold the
                ' editor when the new StartAsync begins.
                If Not UC.myMapView.SketchEditor Is Nothing Then
                    If UC.myMapView.SketchEditor.IsEnabled Then
                        If Not UC.myMapView.SketchEditor.CancelCommand Is Nothing AndAlso UC.myMapView.SketchEditor.CancelCommand.CanExecute(Nothing) Then
                            UC.myMapView.SketchEditor.CancelCommand.Execute(Nothing)
                        End If
                    End If
                End If
                ' Leaves sketch mode; the loading overlay is switched off separately where it was on.
                Dim ResetSketchUI = Sub()
                                        ' Restores the normal map frame, hides the sketch bar,
                                        ' shows the map settings again and resets the cursor.
                                        UC.brdMap.BorderThickness = New Thickness(0)
                                        UC.brd_SketchSave.Visibility = Visibility.Collapsed
                                        UC.brdMapSettings.Visibility = Visibility.Visible
                                        MainWindow_Global.Cursor = System.Windows.Input.Cursors.Arrow
                                    End Sub
                Try
                    ' Sketch mode: thick border and sketch bar visible, with its save button
                    ' hidden because the sketch is used only for selection.
                    UC.brdMapSettings.Visibility = Visibility.Collapsed
                    UC.brdMap.BorderThickness = New Thickness(10)
                    UC.brd_SketchSave.Visibility = Visibility.Visible
                    UC.btnSketchSave_Save.Visibility = Visibility.Collapsed
                    Dim geoPolygon As Esri.ArcGISRuntime.Geometry.Geometry
                    ' Waits until the user finishes or cancels the drawing. A cancelled drawing
                    ' returns Nothing or raises TaskCanceledException; both are handled.
                    geoPolygon = Await UC.myMapView.SketchEditor.StartAsync(SketchCreationMode.Arrow, False)
                    If geoPolygon Is Nothing Then
                        ResetSketchUI()
                        Exit Sub
                    End If
                    UC.SetUCMap_Loading(True)
                    ' Only the rectangular WGS84 bounds of the drawing are used for the search,
                    ' not its exact outline.
                    Dim envGeom As Envelope = UC.GetRectEnvelopeWgs84(geoPolygon)

                    Dim POIInformations As UC_Map.SearchPOIInformations = New UC_Map.SearchPOIInformations
                    ' The page sets which kinds of location data (XY, geo string, geo type) its
                    ' records have.
                    POIInformations = DicMainPages.Item(lngActDBObjectID).Set_clsPOIInformations(POIInformations)

                    If POIInformations.HasXY Then
                        ' Each available source adds its matches to the same list.
                        UC.FillList_XY(POIInformations, lstSelectedArgs, envGeom)
                    End If

                    If POIInformations.HasGeostring Then
                        UC.FillList_Geostring(POIInformations, lstSelectedArgs, envGeom)
                    End If

                    If POIInformations.HasGeotype Then
                        UC.FillList_GeoType(POIInformations, lstSelectedArgs, envGeom)
                    End If

                    ' The list is handed to the next page through the global argument object, so
                    ' it must be set before the page is opened.
                    ObjActOpenArgsObject = lstSelectedArgs
                    SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/Einsatzmanager/SubPage_Einsatzmanager_Strassenfilter2.xaml", True)

                    ' Without persistent sketching the editor is stopped, so the map does not stay
                    ' in drawing mode.
                    If Not UC.boolUseSketchEditor Then
                        If UC.myMapView.SketchEditor.IsEnabled Then
                            UC.myMapView.SketchEditor.Stop()
                            If Not UC.myMapView.SketchEditor.CancelCommand Is Nothing AndAlso UC.myMapView.SketchEditor.CancelCommand.CanExecute(Nothing) Then

                                UC.myMapView.SketchEditor.CancelCommand.Execute(Nothing)
                            End If
                        End If
                    End If
                    ResetSketchUI()
                    UC.SetUCMap_Loading(False)
                Catch ex As Exception
                    ' A sketch cancelled by a new one leaves the map to that one; a cancelled sketch
                    ' needs no message.
                    If TypeOf ex Is TaskCanceledException AndAlso UC.myMapView.SketchEditor.CancelCommand.CanExecute(Nothing) Then Exit Sub
                    ResetSketchUI()
                    UC.SetUCMap_Loading(False)
                    If Not TypeOf ex Is TaskCanceledException Then MsgBox(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deactivates the selected objects, or reactivates them while the page shows deactivated
    ''' records (boolShowDelete), after a confirmation worded for one or several objects.
    ''' </summary>
    Public Async Sub DeleteObject()
        Dim dg As DataGrid
        If strActModul = "Flexi" Then
            dg = DicMainPages.Item(strActFlexiModul).getUC_Flexi.GetDGMain
        Else
            dg = DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain
        End If
        ' The confirmation title and text depend on the mode and on whether more than one row is
        ' selected; answering "Nein" ends the method with no change.
        If DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolShowDelete = False Then
            If dg.SelectedItems.Count > 1 Then
                If Not Await ShowMessageBox(CurrentWindow, "Objekte deaktivieren", "Möchten Sie die markierten Objekte wirklich deaktivieren?", "Ja", "Nein", "", "", 0) Then
                    Exit Sub
                End If
            Else
                If Not Await ShowMessageBox(CurrentWindow, "Objekt deaktivieren", "Möchten Sie das markierte Objekt wirklich deaktivieren?", "Ja", "Nein", "", "", 0) Then
                    Exit Sub
                End If
            End If
        Else
            If dg.SelectedItems.Count > 1 Then
                If Not Await ShowMessageBox(CurrentWindow, "Objekte aktivieren", "Möchten Sie die markierten Objekte wirklich aktivieren?", "Ja", "Nein", "", "", 0) Then
                    Exit Sub
                End If
            Else
                If Not Await ShowMessageBox(CurrentWindow, "Objekt aktivieren", "Möchten Sie das markierte Objekt wirklich aktivieren?", "Ja", "Nein", "", "", 0) Then
                    Exit Sub
                End If
            End If
        End If
        Dim lngFlexiDSObjectID As Long
        For i = 0 To dg.SelectedItems.Count - 1
            ' Every selected row needs an ObjectID column.
            lngFlexiDSObjectID = dg.SelectedItems(i)("ObjectID")
            If DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolShowDelete = False Then
                ' Each row gets a newly created connection, which is passed to the Kataster call.
                Kataster.DeleteObject(lngFlexiDSObjectID, lngActUserID, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            Else
                Kataster.RestoreObject(lngFlexiDSObjectID, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            End If
        Next

        ' The grid is rebuilt once, after all rows are processed.
        DicMainPages.Item(lngActDBObjectID).getUC_Flexi.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID)

        ' In the deactivated view, the drop-down click handler is called with a menu item carrying
        ' that view's header, so the grid shows the deactivated records again after the rebuild.
        If DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolShowDelete Then
            Dim ucFlexi As UC_Flexi = DicMainPages.Item(lngActDBObjectID).getUC_Flexi
            Dim mi As New MenuItem
            mi.Header = "Deaktivierte Datensätze"
            ucFlexi.DDB_Flexi_Click(mi, Nothing)
        End If

        ' The status text is singular whatever the number of processed objects.
        If DicMainPages.Item(lngActDBObjectID).MainPagePropertys.boolShowDelete = False Then
            ShowStatusInfo("Objekt wurde deaktiviert", "Green", 1, False)
        Else
            ShowStatusInfo("Objekt wurde aktiviert", "Green", 1, False)
        End If
    End Sub

    Public Async Sub CreateShapefiles()
        ' Shapefile export requires GIS level 2; the check shows nothing here if it fails.
        Dim GISVersionCheck As Task(Of Boolean) = CheckGIS(lngActGISVersion, 2)
        If Not Await GISVersionCheck Then
            Exit Sub
        End If

        ' Exports the rows of the active page's grid.
        ExportShape(DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain, "")
    End Sub

    Public Async Sub SetGeoDataFromAdressData()
        ' Geocoding needs GIS level 3, one level more than the shapefile export.
        Dim GISVersionCheck As Task(Of Boolean) = CheckGIS(lngActGISVersion, 3)
        If Not Await GISVersionCheck Then
            Exit Sub
        End If

        DicMainPages.Item(lngActDBObjectID).SetGeoData()
    End Sub

    Public Async Sub ChangeTeleBemerkung()
        ' A remark can be added to only one assignment. With more than one row selected, a notice
        ' is shown; with zero or one row, the remark page opens.
        If DicMainPages.Item(lngActDBObjectID).MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Dim dblck As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Zu viele Einsätze markiert", "Es darf immer nur bei einem Einsatz eine Bemerkung hinzugefügt werden.", "Ok", "", "", "", 0)

            Await dblck
        Else
            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/Einsatzmanager/SubPage_Einsatzmanager_TeleBemerkung.xaml",
                                            True)
        End If
    End Sub

    ''' <summary>
    ''' Sets the web order permission (AuftrSpecial) to State for every selected person after a
    ''' confirmation.
    ''' </summary>
    Public Async Sub Pers_SetAuftragsBerechtigung(State As String)

        Dim dg As DataGrid

        Dim dblck As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Webauftragsberechtigung ändern", "Möchten Sie die Webauftragsberechtigung für die selektierten Datensätze nun ändern?", "Ja", "Nein", "", "", 0)
        If Not Await dblck Then
            Exit Sub
        Else
            dg = DicMainPages.Item(lngActDBObjectID).getUC_Flexi.GetDGMain
        End If

        ' No grid means nothing to update.
        If IsNothing(dg) Then
            Exit Sub
        End If

        ' One connection serves all updates. Each update is parameterized, so State and the ID are
        ' not embedded in the SQL.
        Using connAtlas As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            For lngDGRow = 0 To dg.SelectedItems.Count - 1
                ' The detail rows are matched by personnel number, client and year, so every
                ' detail row of the selected person with those values is updated.
                Dim strSqlString As String = "UPDATE tblPersonaldetails
                SET AuftrSpecial = @State
                FROM tblPersonaldetails INNER JOIN
                [tbl Personaldaten] ON tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.Year = [tbl Personaldaten].Year
                WHERE ([tbl Personaldaten].PersID = @PersID)"

                Using cmd As New SqlCommand(strSqlString, connAtlas)
                    cmd.Parameters.AddWithValue("@State", State)
                    ' The ID value is taken from the column named by strTableIDField, and
                    ' AddWithValue infers the parameter type from it.
                    cmd.Parameters.AddWithValue("@PersID", dg.SelectedItems(lngDGRow)(DicMainPages.Item(lngActDBObjectID).MainPagePropertys.strTableIDField))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The completion message appears even when no row was selected.
        dblck = ShowMessageBox(MainWindow_Global, "Fertig", "Funktion wurde ausgeführt.", "Ok", "", "", "", 0)
        Await dblck
    End Sub

    Public Async Sub RestoreDataset()
        Dim blnShowToolBarItem As Boolean = True
        ' Any exception from Restore, also one raised inside an existing restore, is reported as a
        ' missing function.
        Try
            DicMainPages.Item(lngActDBObjectID).Restore()
        Catch ex As Exception
            blnShowToolBarItem = False
        End Try
        If Not blnShowToolBarItem Then
            Dim dblck As Task(Of Boolean) = ShowMessageBox(MainWindow_Global, "Funktion nicht vorhanden", "Die Funktion die Sie ausführen möchten wurde nicht gefunden.", "Ok", "", "", "", 0)
            Await dblck
        End If
    End Sub

    ''' <summary>
    ''' Writes a pipe-separated file of Kataster check values not exported before, then records
    ''' their check IDs in tblSchnittJournal under "Kataster|&lt;name&gt;" so the next export skips
    ''' them.
    ''' </summary>
    Public Async Sub CreateExport_CSV()
        Dim lngChanges As Long
        Dim strError As String = ""
        Dim strActSchnittName As String = DicMainPages.Item(lngActDBObjectID).strActKatasterShortName

        Dim dlg As New System.Windows.Forms.SaveFileDialog()

        '...und Filter für die Dateiendung definieren
        dlg.Filter = "CSV-Dateien (*.csv)|*.csv"
        ' The default file name has the Kataster short name and the current date and time, with
        ' dots and colons replaced by underscores because Windows does not allow colons in file
        ' names. The date parts follow the current culture.
        dlg.FileName = "Export_Kataster_" & strActSchnittName & "_" & Replace(Now.ToShortDateString(), ".", "_") & "_" & Replace(Now.ToLongTimeString(), ":", "_")

        'Den Filter auswählen, der initial gezeigt wird (optiona);
        'bei 0 wird erste Eintrag ausgewählt...
        dlg.FilterIndex = 0

        ' Cancelling the dialog ends the method with no file and no journal change.
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            SetLoadingMainWindow(True, "CSV-Datei wird erstellt...", 30, False, 0, True)

            Using connAtlas As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Try
                    Dim strFilePath As String = dlg.FileName
                    ' False overwrites an existing file at the chosen path.
                    Using sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strFilePath, False)

                    ' The short name is used inside SQL literals below, so its quotes are doubled.
                    Dim strSchnittNameSQL As String = Replace(strActSchnittName, "'", "''")

                    ' The LEFT JOIN against the journal, filtered for Gebucht.SonstLong Is Null,
                    ' keeps only check records whose ObjectKontrollID is not yet journaled for
                    ' this Kataster and client.
                    Dim sql As String = "SELECT tblObject.ObjectID, tblObject.externObjectID, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.LabelCaption, tblObjectKontrolle.Generation, tblObjectKontrolle.KontrollDatum, tblObjectKontrollDetail.Value
                FROM ((tblObjectServerKontrollField INNER JOIN ((tblObjectKontrollDetail INNER JOIN tblObjectKontrollRelation ON tblObjectKontrollDetail.ObjectKontrollDetailID = tblObjectKontrollRelation.ObjectkontrollDetailID) INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID) ON tblObjectServerKontrollField.ObjectKontrollFieldID = tblObjectKontrollDetail.ObjectKontrollFieldID) INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID) LEFT JOIN (SELECT tblSchnittJournal.SonstLong
                FROM tblSchnittJournal
                WHERE (((tblSchnittJournal.ExternAnwendung)='Kataster|" & strSchnittNameSQL & "')))  AS Gebucht ON tblObjectKontrolle.ObjectKontrollID = Gebucht.SonstLong
                WHERE (((tblObjectServerKontrollField.KatasterName)='" & strSchnittNameSQL & "') AND ((tblObjectServerKontrollField.ClientID)=" & lngActClientID & ") AND ((Gebucht.SonstLong) Is Null))"

                    Using cmd As SqlCommand = New SqlCommand(sql, connAtlas)
                        Using reader As SqlDataReader = cmd.ExecuteReader()

                            Dim lngObjectID, lngFieldID, lngExternObjectID, lngGeneration As Long
                            Dim strFieldName As String
                            Dim dtmKontrollDatum As Date
                            Dim strValue As String

                            While reader.Read()
                                ' Columns are read by position in the order of the SELECT list
                                ' above.
                                lngObjectID = CLng(reader.GetValue(0))
                                lngExternObjectID = CLng(reader.GetValue(1))
                                lngFieldID = CLng(reader.GetValue(2))
                                strFieldName = CStr(reader.GetValue(3))
                                lngGeneration = CLng(reader.GetValue(4))
                                dtmKontrollDatum = CDate(reader.GetValue(5))
                                ' Line breaks are removed from the value so that each record stays
                                ' on one line of the file.
                                strValue = Trim(
                                    Replace(
                                        Replace(Nz(reader.GetValue(6), Nothing), vbLf, ""), vbCr, ""))
                                ' One line per value: object ID, external ID, field ID, label,
                                ' generation, check date in the current culture's format, and
                                ' value.
                                sw.WriteLine(lngObjectID & "|" & lngExternObjectID & "|" & lngFieldID & "|" & strFieldName & "|" & lngGeneration & "|" & dtmKontrollDatum & "|" & strValue)
                                lngChanges = lngChanges + 1
                            End While

                            ' The file is closed before the journal step, so it is complete and
                            ' can be deleted if nothing was written.
                            sw.Close()

                        End Using
                    End Using
                    If lngChanges > 0 Then
                        ' Runs only after the file is written, with the same filter, grouped so
                        ' each ObjectKontrollID is journaled once. Running it before the read
                        ' would make the anti-join exclude every record.
                        sql = "INSERT INTO tblSchnittJournal ( SonstLong, ExternAnwendung, [Timestamp], [User] )
                    SELECT tblObjectKontrolle.ObjectKontrollID, 'Kataster|" & strSchnittNameSQL & "' , CURRENT_TIMESTAMP, '" & Replace(strActUsername, "'", "''") & "'
                    FROM (tblObjectServerKontrollField INNER JOIN ((tblObjectKontrollDetail INNER JOIN tblObjectKontrollRelation ON tblObjectKontrollDetail.ObjectKontrollDetailID = tblObjectKontrollRelation.ObjectkontrollDetailID) INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID) ON tblObjectServerKontrollField.ObjectKontrollFieldID = tblObjectKontrollDetail.ObjectKontrollFieldID) LEFT JOIN (SELECT tblSchnittJournal.SonstLong
                    FROM tblSchnittJournal
                    WHERE (((tblSchnittJournal.ExternAnwendung)='Kataster|" & strSchnittNameSQL & "')))  AS Gebucht ON tblObjectKontrolle.ObjectKontrollID = Gebucht.SonstLong
                    WHERE (((tblObjectServerKontrollField.KatasterName)='" & strSchnittNameSQL & "') AND ((tblObjectServerKontrollField.ClientID)=" & lngActClientID & ") AND ((Gebucht.SonstLong) Is Null))
                    GROUP BY tblObjectKontrolle.ObjectKontrollID"

                        Try
                            ExecuteSQLString(sql, connAtlas, 0, Nothing)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Else
                        ' With no new values the empty file is deleted, and the user is told
                        ' nothing was created.
                        System.IO.File.Delete(strFilePath)
                    End If
                    End Using

                Catch ex As Exception
                    ' The error is shown after the loading overlay is closed, which the Finally
                    ' block always does.
                    strError = ex.Message
                Finally
                    SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
                End Try
            End Using

            ' Three outcomes: success with the number of written lines, no changes, or the
            ' captured error text.
            If Len(strError) = 0 Then
                If lngChanges > 0 Then
                    Await ShowMessageBox(CurrentWindow, "CSV-Datei erfolgreich erstellt", "Das Erstellen der CSV-Datei war erfolgreich." & vbCrLf & "Es wurden " & lngChanges & " Änderungen erkannt.", "Ok", "", "", "", 0)
                Else
                    Await ShowMessageBox(CurrentWindow, "Keine Änderungen gefunden", "Es konnten keine Änderungen zum vorherigen Export gefunden werden." & vbCrLf & "Eine CSV-Datei wurde daher nicht erstellt.", "Ok", "", "", "", 0)
                End If
            Else
                Await ShowMessageBox(CurrentWindow, "Fehler beim Erstellen", strError, "Ok", "", "", "", 0)
            End If
        End If
    End Sub
End Class
