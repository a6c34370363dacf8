' Manages road-section records and imports road and land-use geometry from OpenStreetMap extracts.
' On startup it normalises section rows in the database, fills geography columns and wires the
' combo boxes. Grid selection loads one section into the fields; combo handlers then keep the
' customer (Kunde) in step with the assigned reference place (Referenzort). Saving writes either
' an edited field across every selected grid row or one new POI, checking for duplicates first.
' The map import runs in a fixed order: find the states the sketched rectangle touches, download
' their extracts, filter ways by the checked highway types, write them as POIs, then rebuild
' geographies.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI.Controls

Imports ValtaRel.cyneren.base

''' <summary>
''' Page class whose startup work runs in Page_Initialized; most other members react to grid
''' selection, combo changes or buttons, and share state through MainPagePropertys.
''' </summary>
Public Class MainPage_Strassenzuweisung

    ' ImportedPoi class for storing POI data with geometry
    Private Class ImportedPoi
        ''' <summary>
        ''' For streets, ReadArea fills this with an open polyline, PoiTyp 1, Puffermeter 8 and the
        ''' speed from maxspeed. For land use, it fills a closed ring stored as a polyline, PoiTyp
        ''' 2, Puffermeter 0 and Geschwindigkeit -999.
        ''' </summary>
        Public Property Geometry As Esri.ArcGISRuntime.Geometry.Polyline
        Public Property FullName As String = ""
        Public Property RefName As String = ""
        Public Property Klasse As String = ""
        Public Property Geschwindigkeit As Integer = 0
        Public Property Puffermeter As Integer = 0
        Public Property Datum As Date
        ''' <summary>
        ''' 1 marks a street and 2 marks land use; WriteSinglePoi uses the value 2 to choose the
        ''' polygon prefix in MakeGeomString.
        ''' </summary>
        Public Property PoiTyp As Integer = 1
    End Class

    '######################################################################################################################################################################################
    '######################################################################################################################################################################################
    '######################################################################################################################################################################################
    ' =====================================================================
    '  MainPagePropertys
    ' =====================================================================
    '
    ' Hier werden alle für die Records wichtigen Variablen,
    ' wie ID, OLD_ID, Tabellen und Feldnamen definiert.
    ' In diesem Modul wird der Record gesucht, um es in den Flexi anzuzeigen und zu markieren.
    ' IDField ist der Name der Cyneren-Datenbank-Tabelle ( z.B. Fahrzeug_ID).

    Public MainPagePropertys As New clsMainPagePropertys(79) With {.lngSourceID = 23, .lngAreaID = 0, .strTableIDField = "NKAbschnittID", .ObjPage = Me}

    ''' <summary>
    ''' Set by the Puffermeter checkbox, and reset to False on initialisation in admin mode.
    ''' </summary>
    Public boolShowPuffermeter As Boolean

    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Result of the last validation, or the duplicate message. btnSaveAndNext_Click reads it after
    ''' the save to decide whether to open a new empty record, so an empty value means the save
    ''' passed both checks.
    ''' </summary>
    Private strCheckBeforeSave As String = ""
    ''' <summary>
    ''' These three combos are taken from the user controls in ExecStartUpProcedures; any code that
    ''' reads them before that call finds Nothing.
    ''' </summary>
    Private cboKlasse As ComboBox
    Private cboReferenzOrt As ComboBox
    Private cboKunde As ComboBox

    ''' <summary>
    ''' Last Kunde the user chose by hand. SearchKundeFromRefNKID falls back to it when the
    ''' reference place does not supply a customer.
    ''' </summary>
    Private lngOldKundeID As Long

    ''' <summary>
    ''' Set True around code that assigns cboKunde.SelectedValue, so cboKunde_SelectionChanged does
    ''' not treat that assignment as a user choice.
    ''' </summary>
    Private boolIgnoreKundeSelectionChanged As Boolean

    Private ReadOnly GeofabrikLink As String =
    "https://download.geofabrik.de/europe/germany/"
    ''' <summary>
    ''' The download URL and the local file name are both built as state name plus this suffix, so a
    ''' state's local files and its URL share one naming scheme.
    ''' </summary>
    Private ReadOnly PbfFileString As String = "-latest.osm.pbf"
    Private ReadOnly PolyFileString As String = ".poly"

    ''' <summary>
    ''' Every download lands here; ReadArea looks up the .pbf files in the same folder, and the
    ''' import may delete the whole folder afterwards.
    ''' </summary>
    Private ReadOnly DownloadDirectory As String =
    IO.Path.Combine(strActApplicationTempPath, "Geofabrik_Bundeslaender")
    ''' <summary>
    ''' Filled by LoadBundeslaenderFeatures with polygon features only, and cleared each time that
    ''' method runs.
    ''' </summary>
    Private BundeslaenderFeatures As New List(Of Feature)
    ''' <summary>
    ''' Stays Nothing until SetDynamicFilter runs; while it is Nothing, DynamicDataFilter rejects
    ''' every way.
    ''' </summary>
    Private DicHighwayTypes As Dictionary(Of String, Boolean)


    ''' <summary>
    ''' Non-admin users get the buffer panel, the New button and the map drawing tools disabled.
    ''' Startup database work runs before PageLoadStartParameter, so the grid loads rows that have
    ''' already been normalised.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)

        If Not boolAdminMode Then
            SP_Puffermeter.IsEnabled = False
            SP_Puffermeter.Opacity = 0.7
            btnNew.IsEnabled = False
            UC_Map.MI_DrawPoint.IsEnabled = False
            UC_Map.MI_DrawLine.IsEnabled = False
            UC_Map.MI_DrawPolygon.IsEnabled = False
        Else
            boolShowPuffermeter = False
            chk_ShowPuffermeter.IsChecked = False
            btnNew.IsEnabled = True
        End If

        ' The loading overlay stays up for the whole synchronous startup and is removed after the
        ' page parameters are loaded.
        SetLoadingMainWindow(True, "Geographien werden berechnet...", 30, False, 0, True)

        ExecStartUpProcedures()

        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub

    ''' <summary>
    ''' Runs the database normalisation steps on one connection. The combo wiring comes after the
    ''' outer Try, so the combos and their handlers are attached even if every database step fails.
    ''' </summary>
    Private Sub ExecStartUpProcedures()
        Try

            Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Dim strSQL As String

                ' 1. Startup Procedure -> RefNKID = NKID
                '    Referenzorte werden immer als NKID-Linien abgebildet und haben keine andere Hierachie, so kann der Linien-Grossseite für die Abtastung genutzt werden
                Try

                    ' Step 1: any of this client's rows with RefNKAbschnID 0 is made to reference
                    ' itself. Later code treats a row whose RefNKAbschnID equals its own ID as a
                    ' standalone place. A failure in this step is swallowed so the steps that
                    ' follow still run.
                    strSQL = "UPDATE dbo.[tbl NK Abschnitte]
                        SET RefNKAbschnID = NKAbschnittID
                        WHERE RefNKAbschnID = 0 AND ClientID=@ClientID"


                    Using SQLCommand As New SqlCommand(strSQL, SQLConn)

                        SQLCommand.Parameters.AddWithValue("@ClientID", lngActClientID)

                        SQLCommand.ExecuteNonQuery()

                    End Using

                Catch ex As Exception

                End Try


                ' 2. Startup Procedure -> Kunde der NKs an die Kunden der vorhandenen Linien (OrtsNK = Referenzort/NKID) anpassen
                CheckMatchNKAndUpdateKunde(SQLConn)


                clsGEO.FillGeography(SQLConn)

                ' Runs once per client. If no "executed" marker is stored for the client under
                ' this key, the four geography columns are reoriented and damaged polygons
                ' repaired; then the current time is stored so later starts skip this block.
                If GetFieldValue("", "executed", CStr(lngActClientID), "", "", "ValtaRel_SetNKPOIGeographys", "", "", SQLConn).Count = 0 Then

                    clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeography", SQLConn)
                    clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeographyArea", SQLConn)

                    clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeography", SQLConn)
                    clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeographyArea", SQLConn)

                    clsGEO.RepairDamagedPolygons(SQLConn)


                    SetFieldValue(Now, "executed", CStr(lngActClientID), "", "", "ValtaRel_SetNKPOIGeographys", "", "", SQLConn)
                End If

            End Using


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        '############# MainPage Gemeinsame Joins ##################

        cboReferenzOrt = UC_ZugewiesenerOrt.Content.children(0)
        ' Each combo is the first child of its user control's content. The ReferenzOrt and Kunde
        ' handlers are attached right after, which couples the customer combo to reference-place
        ' changes from then on.
        cboKlasse = UC_Klasse.Content.children(0)
        cboKunde = UC_Kunde.Content.children(0)

        AddHandler cboReferenzOrt.SelectionChanged, AddressOf cboReferenzOrt_SelectionChanged
        AddHandler cboKunde.SelectionChanged, AddressOf cboKunde_SelectionChanged

    End Sub
    ''' <summary>
    ''' Copies Kunde from the referenced row into every row that points to another row.
    ''' Self-referencing rows are left alone, and so are rows whose target has no positive Kunde.
    ''' Example: row 7 has RefNKAbschnID 3 and row 3 has Kunde 12; if row 7's Kunde is NULL (read as
    ''' 0), it becomes 12. The statement has no ClientID filter. It runs at startup and each time
    ''' the page is hidden.
    ''' </summary>
    Private Sub CheckMatchNKAndUpdateKunde(SQLConn As SqlConnection)
        Try
            strSQL = "UPDATE nk
                SET nk.[Kunde] = CynerenOrt.[Kunde]
                FROM [dbo].[tbl NK Abschnitte] AS nk INNER JOIN [dbo].[tbl NK Abschnitte] AS CynerenOrt ON CynerenOrt.NKAbschnittID = nk.[RefNKAbschnID]
                WHERE nk.[RefNKAbschnID] <> nk.[NKAbschnittID] AND CynerenOrt.[Kunde] > 0 AND CynerenOrt.[Kunde] <> ISNULL(nk.[Kunde], 0);"

            Using SQLCommand As New SqlCommand(strSQL, SQLConn)

                SQLCommand.ExecuteNonQuery()

            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only real user selections update lngOldKundeID. An empty selection converts to 0 through
    ''' CType.
    ''' </summary>
    Public Sub cboKunde_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If boolIgnoreKundeSelectionChanged Then
            ' Schutz: programmatische Änderung
        Else
            ' echte User-Auswahl
            lngOldKundeID = CType(cboKunde.SelectedValue, Long)
        End If
    End Sub

    Public Sub cboReferenzOrt_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Every change of the reference place, including one made by SetZuweisung, re-derives the
        ' customer and whether the customer combo stays editable.
        SearchKundeFromRefNKID()
    End Sub

    Public Sub SetPageSettings()
        Call LoadPageSettings(strActModul)
    End Sub


    ''' <summary>
    ''' GROUP BY with the NULL filter yields each distinct street class once, sorted, so the class
    ''' combo offers only classes already present in tblTelePOI.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)

        Dim strSQL As String

        ' Linien -> StrassenKlasse
        strSQL = "SELECT tblTelePOI.StrassenKlasse
        FROM tblTelePOI
        GROUP BY tblTelePOI.StrassenKlasse
        HAVING (((tblTelePOI.StrassenKlasse) IS NOT NULL))
        ORDER BY tblTelePOI.StrassenKlasse;"

        Call SetComboSource(cboKlasse, strSQL, "StrassenKlasse|Text", "StrassenKlasse", "StrassenKlasse", SQLConn)

        ' Referenz-Ortsabschnitt

        SetComboSource_NKAbschnitte(cboReferenzOrt, "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, SQLConn)

        ' Kunde

        SetComboSource_Kunden(cboKunde, "Name|Text", "Name", "Kundennummer", lngActClientID, SQLConn)

    End Sub


    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' When the page is shown, the shared visible-handling runs. When it is hidden, customers
        ' are synced again from reference places, so edits made on this page reach the dependent
        ' rows.
        If CType(e.NewValue, Boolean) Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)

        Else
            Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                CheckMatchNKAndUpdateKunde(SQLConn)

            End Using
        End If

    End Sub

    Public Sub CopyFlexiRow()


    End Sub

    Public Async Sub DeleteFlexiRow()

    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ' Returns without action when the New button is hidden, so a click while hidden cannot
        ' enter new-record mode.
        If btnNew.Visibility = Visibility.Collapsed Then Exit Sub

        MainPagePropertys.boolNew = True
        SetFields_ToNew(Me, False, Nothing, Me.MTC, MainPagePropertys.DGFlexi)
        ' In new mode only the class panel is usable; reference place, customer and map are
        ' disabled and dimmed until the record is saved or the edit is aborted.
        SetFieldsStrassenzuweisung(True)

        UC_Klasse.Content.children(0).focus()

        'wird nur angezeigt wenn befüllt
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        ' Save-and-next is hidden for a new record, so a new record takes a plain save.
        btnSaveAndNext.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' ToNew True enables only the class panel at full opacity and dims the other three to 0.7.
    ''' False reverses this. The same flag drives both IsEnabled and Opacity, so the two always
    ''' agree.
    ''' </summary>
    Private Sub SetFieldsStrassenzuweisung(ToNew As Boolean)
        If ToNew Then
            SP_Klasse.Opacity = 1
            SP_ZugewiesenerOrt.Opacity = 0.7
            SP_Kunde.Opacity = 0.7
            UC_Map.Opacity = 0.7
        Else
            SP_Klasse.Opacity = 0.7
            SP_ZugewiesenerOrt.Opacity = 1
            SP_Kunde.Opacity = 1
            UC_Map.Opacity = 1
        End If

        SP_Klasse.IsEnabled = ToNew
        SP_ZugewiesenerOrt.IsEnabled = Not ToNew
        SP_Kunde.IsEnabled = Not ToNew
        UC_Map.IsEnabled = Not ToNew
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        ' The confirmation dialog appears only when changes are pending; with an empty change
        ' list, abort resets at once.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) Then Exit Sub
        End If

        SetFieldsStrassenzuweisung(False)
        ' Passing lngOldID lets the save-button helper return to the record that was selected
        ' before editing began.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)

    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveWithoutLockScreen()
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        ' The flag tells SaveWithoutLockScreen to keep the locked fields in the change list; that
        ' method clears the flag when validation or the duplicate check fails, and again at the
        ' end.
        MainPagePropertys.boolSaveAndNext = True

        Await SaveWithoutLockScreen()

        ' An empty strCheckBeforeSave means the save passed validation and the duplicate check, so
        ' a fresh empty record is opened for the next entry.
        If Len(strCheckBeforeSave) = 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If

    End Sub

    ''' <summary>
    ''' Validates the form, checks for duplicates, then writes in one of two modes. An existing
    ''' record writes each changed field to every selected grid row; a new record writes one POI
    ''' through Telematik.WritePOI. Both modes finish by refreshing alias streets, resetting the
    ''' change list and rebuilding the grid. Validation and duplicate failures return before the
    ''' loading overlay is shown, so nothing is written.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task

        Dim lngNewID As Long
        Dim lngRefNKAbschnID As Long
        Dim lngKunde As Long

        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Return
        End If

        ' Dublettenprüfung
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim boolDublette As Boolean

            ' When editing, the current record's own ID is excluded, so saving a record unchanged
            ' does not count as a duplicate of itself; a new record passes 0 and is compared with
            ' all rows.
            If Not MainPagePropertys.boolNew Then
                boolDublette = CheckDublette(Trim(CStr(Nz(UC_Klasse.Content.children(0).selectedValue, Nothing))),
                                             Trim(CStr(Nz(UC_Zwischen.Content.children(0).text, Nothing))),
                                             Trim(CStr(Nz(UC_NKAbschnitt.Content.children(0).text, Nothing))),
                                             SQLConn, CInt(MainPagePropertys.lngActID))
            Else
                boolDublette = CheckDublette(Trim(CStr(Nz(UC_Klasse.Content.children(0).selectedValue, Nothing))),
                                             Trim(CStr(Nz(UC_Zwischen.Content.children(0).text, Nothing))),
                                             Trim(CStr(Nz(UC_NKAbschnitt.Content.children(0).text, Nothing))),
                                             SQLConn, 0)
            End If

            If boolDublette Then
                strCheckBeforeSave = "Das Speichern würde zu einem doppelten Datensatz führen." & vbCrLf & "Vorgang wird abgebrochen."
                MainPagePropertys.boolSaveAndNext = False
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
                Return
            End If

        End Using

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            If Not MainPagePropertys.boolNew Then

                lngNewID = MainPagePropertys.lngActID

                For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1

                    ' The changed control's field is identified by the title text in the first
                    ' child of the stack panel three parents up, so these Case labels must match
                    ' the titles shown on the page exactly.
                    Select Case CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_Text

                        Case "Ort"
                            Dim strZwischen As String = Trim(CStr(Nz(UC_Zwischen.Content.children(0).text, Nothing)))

                            ' The edit is applied to every selected grid row, so one save can
                            ' update many sections at once.
                            For j As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                                Dim lngNKID As Long = CLng(MainPagePropertys.DGFlexi.SelectedItems(j)(MainPagePropertys.strTableIDField))

                                Dim dicValues As New Dictionary(Of String, String)
                                If Len(strZwischen) > 0 Then
                                    ' UpdateTable receives preformatted SQL literals. Single
                                    ' quotes are doubled and the text is wrapped in quotes, so
                                    ' O'Brien becomes 'O''Brien'; an empty entry becomes NULL.
                                    dicValues.Add("Zwischen", "'" & strZwischen.Replace("'", "''") & "'")
                                Else
                                    dicValues.Add("Zwischen", "NULL")
                                End If
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)

                                ' GetAbschnittText runs after the Zwischen update on the same
                                ' connection, so the rebuilt Abschnitt text already includes the
                                ' new value.
                                Dim strAbschnitt As String = GetAbschnittText(CInt(lngNKID), SQLConn)
                                dicValues = New Dictionary(Of String, String)
                                dicValues.Add("Abschnitt", "'" & strAbschnitt.Replace("'", "''") & "'")
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)
                            Next

                        Case "Ortsdetail"
                            Dim strNKAbschnitt As String = Trim(CStr(Nz(UC_NKAbschnitt.Content.children(0).text, Nothing)))

                            For j As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                                Dim lngNKID As Long = CLng(MainPagePropertys.DGFlexi.SelectedItems(j)(MainPagePropertys.strTableIDField))

                                Dim dicValues As New Dictionary(Of String, String)
                                If Len(strNKAbschnitt) > 0 Then
                                    dicValues.Add("NK-Abschnitt", "'" & strNKAbschnitt.Replace("'", "''") & "'")
                                Else
                                    dicValues.Add("NK-Abschnitt", "NULL")
                                End If
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)

                                Dim strAbschnitt As String = GetAbschnittText(CInt(lngNKID), SQLConn)
                                dicValues = New Dictionary(Of String, String)
                                dicValues.Add("Abschnitt", "'" & strAbschnitt.Replace("'", "''") & "'")
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)
                            Next

                        Case "Referenzort"
                            ' With no reference place chosen, lngRefNKAbschnID stays 0 and each
                            ' row is made to reference itself, matching the self-reference rule
                            ' applied at startup.
                            If Len(UC_ZugewiesenerOrt.Content.children(0).text & vbNullString) > 0 Then
                                lngRefNKAbschnID = CLng(UC_ZugewiesenerOrt.Content.children(0).selectedValue)
                            End If

                            For j As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                                Dim lngNKID As Long = CLng(MainPagePropertys.DGFlexi.SelectedItems(j)(MainPagePropertys.strTableIDField))

                                Dim dicValues As New Dictionary(Of String, String)
                                If lngRefNKAbschnID > 0 Then
                                    dicValues.Add("RefNKAbschnID", CStr(lngRefNKAbschnID))
                                Else
                                    dicValues.Add("RefNKAbschnID", CStr(lngNKID))
                                End If
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)
                            Next

                        Case "Kunde"
                            ' With no customer chosen, lngKunde stays 0, which is written as NULL.
                            If Len(UC_Kunde.Content.children(0).text & vbNullString) > 0 Then
                                lngKunde = CLng(UC_Kunde.Content.children(0).selectedValue)
                            End If

                            For j As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                                Dim lngNKID As Long = CLng(MainPagePropertys.DGFlexi.SelectedItems(j)(MainPagePropertys.strTableIDField))

                                Dim dicValues As New Dictionary(Of String, String)
                                If lngKunde > 0 Then
                                    dicValues.Add("Kunde", CStr(lngKunde))
                                Else
                                    dicValues.Add("Kunde", "NULL")
                                End If
                                SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKID, "", dicValues, SQLConn)

                                ' Kunde auch am Referenzort setzen
                                Dim lngRefID As Long = CLng(Nz(UC_ZugewiesenerOrt.Content.children(0).selectedvalue, Nothing))

                                ' The customer is also written to the reference place, unless no
                                ' place is chosen or the row is its own reference. This keeps the
                                ' place's Kunde consistent for later CheckMatchNKAndUpdateKunde
                                ' runs.
                                If lngRefID > 0 AndAlso lngRefID <> lngNKID Then
                                    dicValues = New Dictionary(Of String, String)
                                    If lngKunde > 0 Then
                                        dicValues.Add("Kunde", CStr(lngKunde))
                                    Else
                                        dicValues.Add("Kunde", "NULL")
                                    End If
                                    SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngRefID, "", dicValues, SQLConn)
                                End If
                            Next

                        Case "Puffermeter"
                            For j As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1

                                ' The buffer belongs to the POI row, so SaveData targets
                                ' tblTelePOI using the grid's SchnittID column rather than the
                                ' section ID.
                                lngNewID = SaveData("tblTelePOI", "TelePOIID", CLng(MainPagePropertys.DGFlexi.SelectedItems(j)("SchnittID")), MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

                                ' After the new buffer distance is stored, the area geography is
                                ' rebuilt as the line geography buffered by PufferMeter with
                                ' tolerance 0.5. This applies only to POITypID 1 rows that have a
                                ' line geography.
                                SQL.ExecuteSQLString("UPDATE tblTelePOI
                                    SET tblTelePOI.POIGeographyArea =tblTelePOI.POIGeography.BufferWithTolerance(tblTelePOI.PufferMeter,0.5,0)
                                    FROM tblTelePOI
                                    WHERE tblTelePOI.TelePOIID = " & CLng(MainPagePropertys.DGFlexi.SelectedItems(j)("SchnittID")) & " AND tblTelePOI.POITypID = 1 AND POIGeography IS NOT NULL", SQLConn, 0, Nothing)
                            Next

                    End Select

                Next

            Else

                ' An empty buffer field becomes 0 through Nz before CDbl. If WritePOI throws,
                ' lngNewID stays 0 and the save is later reported as not saved.
                Dim strZwischen As String = CStr(Nz(UC_Zwischen.Content.children(0).text, Nothing))
                Dim strKlasse As String = CStr(UC_Klasse.Content.children(0).selectedValue)
                Dim dblPuffermeter As Double = CDbl(Nz(UC_Puffermeter.Content.children(0).text, 0))
                Dim strNKAbschnitt As String = CStr(Nz(UC_NKAbschnitt.Content.children(0).text, Nothing))

                Try
                    lngNewID = Telematik.WritePOI(strZwischen, 1, "", 0, 0, 0, 0, strKlasse, 1, Now.Date, dblPuffermeter, CInt(lngActClientID), SQLConn, True, 0, Nothing, strNKAbschnitt, strActUsername, True)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                SetFieldsStrassenzuweisung(False)

            End If

            ' Runs after both the edit and the new-record paths, on the same connection as the
            ' writes.
            Telematik.UpdateTeleEinsatz_AliasStreets(SQLConn)

        End Using

        ' Save-and-next seeds the change list with the locked fields so they carry over to the
        ' next record; a plain save empties the list.
        If MainPagePropertys.boolSaveAndNext Then
            Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For k As Integer = 0 To lstLockFields.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstLockFields(k))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        MainPagePropertys.boolNew = False

        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ' A positive ID rebuilds the grid focused on that record with a green status. Otherwise
        ' the grid is rebuilt at the current selected index and a red status is shown.
        If lngNewID > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngNewID, -1, 0, False)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If

        MainPagePropertys.boolSaveAndNext = False

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

    End Function

    ''' <summary>
    ''' boolAllowChanges is True only while the selected row is loaded into the fields and combos,
    ''' and is reset at the end. The row's ID becomes both the current and the old ID.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)


        MainPagePropertys.boolAllowChanges = True


        If Not MainPagePropertys.boolDontAllowSelectionChange AndAlso Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

            MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
            MainPagePropertys.lngOldID = MainPagePropertys.lngActID

            SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "tbl NK Abschnitte", True)

            ' Karte suchend und nach Flexiauswahl
            If Not UC_Map.boolDontMakeView Then

                UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")

            End If

            ' SetZuweisung runs first; its combo assignment can fire
            ' cboReferenzOrt_SelectionChanged. SetKunde then sets the record's stored customer and
            ' the editability of the combo last.
            SetZuweisung()
            SetKunde()

            ' lngOldKundeID is captured after both combos are settled, so later fallbacks in
            ' SearchKundeFromRefNKID start from this record's customer.
            lngOldKundeID = CType(cboKunde.SelectedValue, Long)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub


    ''' <summary>
    ''' Selects the current record's stored reference place in the combo. If no row is found, the
    ''' combo is left unchanged.
    ''' </summary>
    Private Sub SetZuweisung()
        Dim strSQL As String

        strSQL = "SELECT [tbl NK Abschnitte].RefNKAbschnID
            FROM [tbl NK Abschnitte]
            WHERE [tbl NK Abschnitte].NKAbschnittID = @NKAbschnittID;"


        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SQLCommand As New SqlCommand(strSQL, SQLConn)

                SQLCommand.Parameters.AddWithValue("@NKAbschnittID", MainPagePropertys.lngActID)

                Using SQLReader = SQLCommand.ExecuteReader

                    If SQLReader.Read Then

                        Dim lngRefNKAbschnittID As Long = Nz(SQLReader("RefNKAbschnID"), Nothing)

                        CType(UC_ZugewiesenerOrt.Content.children(0), ComboBox).SelectedValue = lngRefNKAbschnittID

                    End If

                End Using

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Works out the customer from the selected reference place. If some row referencing that place
    ''' has a positive Kunde, that value is forced and the combo is locked. Otherwise the current
    ''' record's own Kunde is used, but a customer the user picked earlier (lngOldKundeID &gt; 0)
    ''' wins. Example: the place yields 0, the record has Kunde 5 and the user picked 9, so 9 is
    ''' shown.
    ''' </summary>
    Private Sub SearchKundeFromRefNKID()
        Dim boolKundeDirect As Boolean

        Dim strSQLSearchKundeFromRefNKID As String
        Dim SQLConn As SqlConnection

        ' Matches every row that references the chosen place, including the place itself once it
        ' references itself; only the first row the reader returns is used, and the query has no
        ' ORDER BY.
        strSQLSearchKundeFromRefNKID = "SELECT Kunde FROM dbo.[tbl NK Abschnitte] WHERE RefNKAbschnID=@RefNKAbschnittID"


        SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        Try
            Using SQLCommand As New SqlCommand(strSQLSearchKundeFromRefNKID, SQLConn)

                ' With nothing selected, 0 is sent, which matches only rows whose RefNKAbschnID is
                ' 0.
                SQLCommand.Parameters.AddWithValue("@RefNKAbschnittID", Nz(cboReferenzOrt.SelectedValue, 0))

                Using SQLReader = SQLCommand.ExecuteReader

                    If SQLReader.Read Then

                        Dim lngKunde As Long = Nz(SQLReader("Kunde"), Nothing)

                        If lngKunde > 0 Then boolKundeDirect = True

                        ' The ignore flag surrounds the programmatic assignment, so lngOldKundeID
                        ' keeps the user's last choice.
                        boolIgnoreKundeSelectionChanged = True
                        cboKunde.SelectedValue = lngKunde
                        boolIgnoreKundeSelectionChanged = False

                    End If

                End Using

            End Using

            If boolKundeDirect Then
                ' Kundenauswahl abhängig vom Referenzort!
                UC_InfoKunde.Visibility = Visibility.Visible

            Else
                ' Kunde ist selbstständig Artikel
                UC_InfoKunde.Visibility = Visibility.Collapsed
                strSQLSearchKundeFromRefNKID = "SELECT [tbl NK Abschnitte].Kunde 
                          FROM [tbl NK Abschnitte]
                          WHERE [tbl NK Abschnitte].NKAbschnittID = @NKAbschnittID;"


                Using SQLCommand As New SqlCommand(strSQLSearchKundeFromRefNKID, SQLConn)

                    SQLCommand.Parameters.AddWithValue("@NKAbschnittID", MainPagePropertys.lngActID)

                    Using SQLReader = SQLCommand.ExecuteReader

                        If SQLReader.Read Then

                            Dim lngKunde As Long = Nz(SQLReader("Kunde"), Nothing)
                            boolIgnoreKundeSelectionChanged = True
                            ' Record Kunde 5 with no earlier user choice shows 5. Record Kunde 0
                            ' shows lngOldKundeID, which may itself be 0.
                            If lngKunde > 0 Then
                                If lngOldKundeID > 0 Then
                                    cboKunde.SelectedValue = lngOldKundeID
                                Else
                                    cboKunde.SelectedValue = lngKunde
                                End If
                            Else
                                cboKunde.SelectedValue = lngOldKundeID
                            End If

                            boolIgnoreKundeSelectionChanged = False
                        End If

                    End Using

                End Using

            End If

            'Kunde kann nur durch Kundenabhängigkeit weitergeben verändert bzw. willkürlich gewählt werden
            UC_Kunde.IsEnabled = Not (boolKundeDirect)

        Finally
            ' The connection is created outside a Using block, so it is disposed here on every
            ' exit path, including exceptions from the queries.
            If Not SQLConn Is Nothing Then
                SQLConn.Dispose()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Shows the record's stored customer, then asks the database whether that customer is
    ''' inherited. It is inherited when the row references a different row whose Kunde is not empty.
    ''' An inherited customer shows the info marker and disables the customer combo.
    ''' </summary>
    Private Sub SetKunde()
        Dim strSQL As String

        strSQL = "SELECT [tbl NK Abschnitte].Kunde 
            FROM [tbl NK Abschnitte]
            WHERE [tbl NK Abschnitte].NKAbschnittID = @NKAbschnittID;"


        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SQLCommand As New SqlCommand(strSQL, SQLConn)

                SQLCommand.Parameters.AddWithValue("@NKAbschnittID", MainPagePropertys.lngActID)

                Using SQLReader = SQLCommand.ExecuteReader

                    If SQLReader.Read Then

                        Dim lngKunde As Long = Nz(SQLReader("Kunde"), Nothing)
                        ' This assignment is not guarded by boolIgnoreKundeSelectionChanged, so it
                        ' also updates lngOldKundeID through cboKunde_SelectionChanged.
                        cboKunde.SelectedValue = lngKunde

                    End If

                End Using

            End Using


            '############### Kundenabhängige Ortszuweisung bzw. KundenLiniezuweisung #######################
            Dim boolKundeDirect As Boolean

            ' The LEFT JOIN keeps the row when its reference target is missing; t2.Kunde is then
            ' NULL and the result is 0. A self-referencing row also yields 0 through the first
            ' condition.
            strSQL = "    SELECT
        CASE 
            WHEN t1.RefNKAbschnID <> t1.NKAbschnittID
                 AND t2.Kunde IS NOT NULL
                 AND t2.Kunde <> ''
            THEN CAST(1 AS BIT)
            ELSE CAST(0 AS BIT)
        END AS Ergebnis
    FROM
        [tbl NK Abschnitte] t1
    LEFT JOIN
        [tbl NK Abschnitte] t2
        ON t1.RefNKAbschnID = t2.NKAbschnittID
    WHERE
        t1.NKAbschnittID = @NKAbschnittID;"

            Using SQLCommand = New SqlCommand(strSQL, SQLConn)

                SQLCommand.Parameters.AddWithValue("@NKAbschnittID", MainPagePropertys.lngActID)

                Using SQLReader = SQLCommand.ExecuteReader

                    If SQLReader.Read Then

                        boolKundeDirect = Nz(SQLReader("Ergebnis"), Nothing)

                    End If

                End Using

            End Using

            If boolKundeDirect Then
                ' Kundenauswahl abhängig vom Referenzort!
                UC_InfoKunde.Visibility = Visibility.Visible

            Else
                ' Kunde ist selbstständig Artikel
                UC_InfoKunde.Visibility = Visibility.Collapsed
            End If

            'Kunde kann nur durch Kundenabhängigkeit weitergeben verändert bzw. willkürlich gewählt werden
            UC_Kunde.IsEnabled = Not (boolKundeDirect)
        End Using
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Function GetSchnittID() As Long

        ' An empty field becomes 0; otherwise the field text is converted to Long by the implicit
        ' return conversion.
        Return Nz(UC_SchnittID.Content.children(0).text, 0)

    End Function


    Private Sub chk_ShowPuffermeter_Click(sender As Object, e As RoutedEventArgs)
        If chk_ShowPuffermeter.IsChecked Then
            boolShowPuffermeter = True

        Else
            boolShowPuffermeter = False

        End If

        ' The flag is updated before the current record is refocused in the grid.
        UC_Flexi.SetFocusonID(MainPagePropertys.lngActID, 0, "", True)
    End Sub


    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Public Sub RefreshPage()

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' boolAllowChanges is True only while the combo sources are reloaded.
            MainPagePropertys.boolAllowChanges = True

            SetComboboxen(SQLConn)

            MainPagePropertys.boolAllowChanges = False

        End Using

    End Sub


    ' Rufen Sie diese Funktion auf, um den Abschnittstext zu erhalten
    Public Function GetAbschnittText(NKAbschnittID As Integer, SQLConn As SqlConnection) As String
        ' Builds the display text as class, one space, Zwischen, two spaces, NK-Abschnitt, with
        ' each NULL read as empty. Example: B, Hauptstr, Nord gives "B Hauptstr  Nord". If the ID
        ' is not found, the result is an empty string.
        Dim Abschnitt As String = ""
        Dim strSQL As String = "
            SELECT Klasse, Zwischen, [NK-Abschnitt]
            FROM [tbl NK Abschnitte]
            WHERE NKAbschnittID = @NKAbschnittID"

        Using SQLCommand As New SqlCommand(strSQL, SQLConn)
            SQLCommand.Parameters.AddWithValue("@NKAbschnittID", NKAbschnittID)
            Using rdr As SqlDataReader = SQLCommand.ExecuteReader()
                If rdr.Read() Then
                    Dim klasse As String = If(rdr("Klasse") IsNot DBNull.Value, rdr("Klasse").ToString(), "")
                    Dim zwischen As String = If(rdr("Zwischen") IsNot DBNull.Value, rdr("Zwischen").ToString(), "")
                    Dim nkAbschnitt As String = If(rdr("NK-Abschnitt") IsNot DBNull.Value, rdr("NK-Abschnitt").ToString(), "")
                    Abschnitt = klasse & " " & zwischen & "  " & nkAbschnitt
                End If
            End Using
        End Using
        Return Abschnitt
    End Function

    Private Function CheckDublette(strKlasse As String, strZwischen As String, strNKAbschnitt As String, SQLConn As SqlConnection, Optional intNKAbschnittID As Integer = 0) As Boolean
        ' ISNULL lets an empty form field match a NULL column, because trimmed empty input arrives
        ' as an empty string. The search is limited to the current client.
        Dim strSQL As String = "SELECT TOP 1 NKAbschnittID FROM [tbl NK Abschnitte] WHERE ISNULL([Klasse], '') = @Klasse AND ISNULL([Zwischen], '') = @Zwischen AND ISNULL([NK-Abschnitt], '') = @NKAbschnitt AND [ClientID] = @ClientID "
        ' The self-exclusion clause and its parameter are added under the same condition, so the
        ' SQL text and the parameters stay in step.
        If intNKAbschnittID > 0 Then
            strSQL = strSQL + "AND [NKAbschnittID] <> @NKAbschnittID "
        End If
        strSQL = strSQL + ";"
        Using dupCmd As New SqlCommand(strSQL, SQLConn)
            dupCmd.Parameters.Add("@Klasse", SqlDbType.NVarChar).Value = strKlasse
            dupCmd.Parameters.Add("@Zwischen", SqlDbType.NVarChar).Value = strZwischen
            dupCmd.Parameters.Add("@NKAbschnitt", SqlDbType.NVarChar).Value = strNKAbschnitt
            dupCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            If intNKAbschnittID > 0 Then
                dupCmd.Parameters.Add("@NKAbschnittID", SqlDbType.Int).Value = intNKAbschnittID
            End If
            Using dupReader As SqlDataReader = dupCmd.ExecuteReader()
                ' HasRows is enough, since TOP 1 returns at most one matching row.
                CheckDublette = dupReader.HasRows
            End Using
        End Using
    End Function

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ExportShape(CType(DicMainPages(lngActDBObjectID).getUC_Flexi.GetDGMain, DataGrid), "")
    End Sub

    Public Function Set_clsPOIInformations(clsInfos As UC_Map.SearchPOIInformations)

        ' The map search is set to read a stored geography column (POIGeography in tblTelePOI)
        ' rather than X/Y or a geometry string. SchnittID is the special ID field, and the same
        ' object is returned.
        clsInfos.HasXY = False
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = False

        clsInfos.strMainTable = "tblTelePOI"
        clsInfos.strMainIDField = "TelePOIID"
        clsInfos.strTableField_Y = ""
        clsInfos.strTableField_X = ""
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = "POIGeography"

        clsInfos.strMainIDFieldSpecial = "SchnittID"

        Return clsInfos
    End Function

    ' Dynamischer Datenfilter
    Private Sub SetDynamicFilter()

        ' Dictionary initialisieren
        DicHighwayTypes = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        ' Kombinierte Liste aller höheren Einstellungen
        DicHighwayTypes.Add("motorway", Me.UC_motorway.UC_IsChecked)
        ' Rebuilt on every import from the current checkbox states. The keys are OSM highway tag
        ' values, and the comparer ignores case. Only a key whose box is checked lets
        ' DynamicDataFilter accept a way of that type.
        DicHighwayTypes.Add("motorway_link", Me.UC_motorway_link.UC_IsChecked)
        DicHighwayTypes.Add("trunk", Me.UC_trunk.UC_IsChecked)
        DicHighwayTypes.Add("trunk_link", Me.UC_trunk_link.UC_IsChecked)
        DicHighwayTypes.Add("primary", Me.UC_primary.UC_IsChecked)
        DicHighwayTypes.Add("primary_link", Me.UC_primary_link.UC_IsChecked)
        DicHighwayTypes.Add("secondary", Me.UC_secondary.UC_IsChecked)
        DicHighwayTypes.Add("secondary_link", Me.UC_secondary_link.UC_IsChecked)
        DicHighwayTypes.Add("tertiary", Me.UC_tertiary.UC_IsChecked)
        DicHighwayTypes.Add("tertiary_link", Me.UC_tertiary_link.UC_IsChecked)
        DicHighwayTypes.Add("unclassified", Me.UC_unclassified.UC_IsChecked)
        DicHighwayTypes.Add("residential", Me.UC_residential.UC_IsChecked)
        DicHighwayTypes.Add("living_street", Me.UC_living_street.UC_IsChecked)
        DicHighwayTypes.Add("service", Me.UC_service.UC_IsChecked)
        DicHighwayTypes.Add("road", Me.UC_road.UC_IsChecked)
        DicHighwayTypes.Add("track", Me.UC_track.UC_IsChecked)
        DicHighwayTypes.Add("path", Me.UC_path.UC_IsChecked)
        DicHighwayTypes.Add("footway", Me.UC_footway.UC_IsChecked)
        DicHighwayTypes.Add("cycleway", Me.UC_cycleway.UC_IsChecked)
        DicHighwayTypes.Add("bridleway", Me.UC_bridleway.UC_IsChecked)
        DicHighwayTypes.Add("pedestrian", Me.UC_pedestrian.UC_IsChecked)
        DicHighwayTypes.Add("steps", Me.UC_steps.UC_IsChecked)
        DicHighwayTypes.Add("corridor", Me.UC_corridor.UC_IsChecked)
        DicHighwayTypes.Add("busway", Me.UC_busway.UC_IsChecked)
        DicHighwayTypes.Add("construction", Me.UC_construction.UC_IsChecked)
        DicHighwayTypes.Add("proposed", Me.UC_proposed.UC_IsChecked)
        DicHighwayTypes.Add("raceway", Me.UC_raceway.UC_IsChecked)
        DicHighwayTypes.Add("escape", Me.UC_escape.UC_IsChecked)
        DicHighwayTypes.Add("rest_area", Me.UC_rest_area.UC_IsChecked)
        DicHighwayTypes.Add("services", Me.UC_services.UC_IsChecked)
        DicHighwayTypes.Add("via_ferrata", Me.UC_via_ferrata.UC_IsChecked)
    End Sub

    ' MapView-Download Procedures
    Public Async Sub ReadAndWriteNewMap(MyMap As MapView, UCMap As UC_Map)

        ' The outer Finally clears the loading overlay on every exit, including the early Exit Sub
        ' paths. The inner Catch reports any failure in the sequence and ends the import.
        Try
            Try
                SetLoadingMainWindowMini(True, "Bundesländer werden ermittelt...", 30, True)

                ' The sketch is projected to WGS84 because the envelope, the state search and the
                ' OSM filter all work in longitude and latitude.
                Dim geoSketch As Geometry = GeometryEngine.Project(MyMap.SketchEditor.Geometry, SpatialReferences.Wgs84)

                If geoSketch Is Nothing Then Exit Sub

                Dim rectEnvelope As Envelope = UCMap.GetRectEnvelopeWgs84(geoSketch)

                LoadBundeslaenderFeatures()

                ' The envelope sides are passed as left, top, right, bottom;
                ' GetBundeslaenderInRectangle and ReadAreaAndWrite rely on this argument order.
                Dim dicBundeslaender As Dictionary(Of String, Feature) = GetBundeslaenderInRectangle(rectEnvelope.XMin, rectEnvelope.YMax, rectEnvelope.XMax, rectEnvelope.YMin)

                ' No intersecting state, or a missing boundary shapefile, yields an empty
                ' dictionary and ends the import here.
                If dicBundeslaender.Count = 0 Then
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Nichts gefunden!", "Ok", "", "", "", 0)
                    Exit Sub
                End If

                SetLoadingMainWindowMini(True, "Bundesländer werden heruntergeladen...", 30, True)

                Dim boolDownloadNew As Boolean = False

                For Each strBundesland In dicBundeslaender.Keys

                    Dim strPbfPath As String = IO.Path.Combine(DownloadDirectory, strBundesland & PbfFileString)
                    Dim strPolyPath As String = IO.Path.Combine(DownloadDirectory, strBundesland & PolyFileString)

                    ' One existing file for any state triggers a single prompt; the loop then
                    ' exits, so the answer applies to every state in this import.
                    If File.Exists(strPbfPath) OrElse File.Exists(strPolyPath) Then

                        MainWindow_Global.Cursor = System.Windows.Input.Cursors.Arrow

                        If Await ShowMessageBox(CurrentWindow, "Downloaddateien vorhanden", "Es wurden bereits Downloaddateien für die Karte gefunden." & vbCrLf & "Möchten Sie die Dateien dennoch erneut herunterladen?", "Ja", "Nein", "", "", 0) Then
                            boolDownloadNew = True
                        End If

                        System.Windows.Forms.Application.DoEvents()
                        Exit For

                    End If

                Next

                ' Runs before SetDynamicFilter and ReadAreaAndWrite, so every file the download
                ' obtained is on disk before it is read.
                DownloadData(dicBundeslaender.Keys, boolDownloadNew)

                SetDynamicFilter()

                ReadAreaAndWrite(dicBundeslaender, rectEnvelope.XMin, rectEnvelope.YMax, rectEnvelope.XMax, rectEnvelope.YMin)

                ' Temporäre Downloaddateien löschen
                Try
                    If Directory.Exists(DownloadDirectory) Then

                        MainWindow_Global.Cursor = System.Windows.Input.Cursors.Arrow

                        ' The local extracts can be removed after the import; the written database
                        ' rows are not affected.
                        If Await ShowMessageBox(CurrentWindow, "Daten löschen", "Sollen die temporären Kartendaten wieder gelöscht werden?" & vbCrLf & "Die Daten in der Datenbank bleiben bestehen.", "Ja", "Nein", "", "", 0) Then
                            Directory.Delete(DownloadDirectory, True)
                        End If

                    End If
                Catch
                End Try

                RefreshUCFlexi(Nothing, Nothing)

                Await ShowMessageBox(CurrentWindow, "Kartenimport abgeschlossen", "Der Kartenimport wurde erfolgreich abgeschlossen.", "Ok", "", "", "", 0)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        Finally
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds an envelope from the rectangle and projects it into each boundary feature's spatial
    ''' reference before testing intersection. A state touched by the rectangle is returned once
    ''' under its download name; if two features map to the same name, the first one is kept.
    ''' </summary>
    Private Function GetBundeslaenderInRectangle(left As Double, top As Double, right As Double, bottom As Double) As Dictionary(Of String, Esri.ArcGISRuntime.Data.Feature)
        Dim resultFeatures As New Dictionary(Of String, Esri.ArcGISRuntime.Data.Feature)
        Dim rectEnvelope As New Envelope(left, bottom, right, top, SpatialReferences.Wgs84)

        For Each blFeature In BundeslaenderFeatures
            If blFeature.Geometry IsNot Nothing Then
                Dim featureGeom As Geometry = GeometryEngine.Project(rectEnvelope, blFeature.Geometry.SpatialReference)
                If GeometryEngine.Intersects(blFeature.Geometry, featureGeom) Then
                    Dim shapeName As String = CStr(blFeature.Attributes("shapeName"))
                    Dim geofabrikName As String = GetGeofabrikBundeslandName(shapeName)
                    If Not String.IsNullOrWhiteSpace(geofabrikName) AndAlso Not resultFeatures.ContainsKey(geofabrikName) Then
                        resultFeatures.Add(geofabrikName, blFeature)
                    End If
                End If
            End If
        Next
        Return resultFeatures
    End Function
    Private Function GetGeofabrikBundeslandName(shapeName As String) As String
        If String.IsNullOrWhiteSpace(shapeName) Then Return ""
        Dim name As String = shapeName.Trim().ToLower()
        ' Lower-casing, umlaut replacement and removal of NUL characters let German and English
        ' spellings reach the same Case. Example: "Bavaria " becomes "bavaria" and maps to
        ' "bayern".
        name = name.Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue").Replace("ß", "ss").Replace(Chr(0), "").Trim()
        Select Case name
            Case "baden-wuerttemberg" : Return "baden-wuerttemberg"
            Case "bayern", "bavaria" : Return "bayern"
            Case "berlin" : Return "berlin"
            Case "brandenburg" : Return "brandenburg"
            Case "bremen" : Return "bremen"
            Case "hamburg" : Return "hamburg"
            Case "hessen", "hesse" : Return "hessen"
            Case "mecklenburg-vorpommern" : Return "mecklenburg-vorpommern"
            Case "niedersachsen", "lower saxony"
                Return "niedersachsen"
            Case "nordrhein-westfalen", "north rhine-westphalia"
                Return "nordrhein-westfalen"
            Case "rheinland-pfalz", "rhineland-palatinate"
                Return "rheinland-pfalz"
            Case "saarland" : Return "saarland"
            Case "sachsen", "saxony" : Return "sachsen"
            Case "sachsen-anhalt", "saxony-anhalt"
                Return "sachsen-anhalt"
            Case "schleswig-holstein" : Return "schleswig-holstein"
            Case "thueringen", "thuringia", "thüringen", "thuringen"
                Return "thueringen"
            ' An unrecognised name is returned normalised and is still used as the download file
            ' name.
            Case Else : Return name
        End Select
    End Function
    ''' <summary>
    ''' Loads the state boundary shapefile synchronously, blocking on LoadAsync and on the query
    ''' result. Only polygon features are kept. On a missing file or an error, a message is shown
    ''' and the list is left empty.
    ''' </summary>
    Private Sub LoadBundeslaenderFeatures()
        BundeslaenderFeatures.Clear()

        Dim shapefilePath As String = GetShapefilePath()
        If Not File.Exists(shapefilePath) Then
            MessageBox.Show("Datei nicht gefunden: " & shapefilePath)
            Exit Sub
        End If

        Try
            Dim table As New ShapefileFeatureTable(shapefilePath)
            table.LoadAsync().Wait() ' synchron laden

            ' Query aller Features
            Dim queryParams As New QueryParameters() With {.WhereClause = "1=1"}
            Dim queryTask = table.QueryFeaturesAsync(queryParams)
            Dim queryResult = queryTask.Result

            For Each blFeature In queryResult
                ' Handelt es sich um eine Fläche?
                If blFeature.Geometry IsNot Nothing AndAlso
                   blFeature.Geometry.GeometryType = GeometryType.Polygon Then

                    BundeslaenderFeatures.Add(blFeature)
                End If
            Next

            table.Close()

        Catch ex As AggregateException
            ' Wait and Result wrap failures in an AggregateException, so the inner message is
            ' shown.
            MessageBox.Show("Fehler: " & ex.InnerException.Message)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message)

        End Try

    End Sub

    Private Function GetShapefilePath() As String
        Dim basePath As String = AppDomain.CurrentDomain.BaseDirectory
        ' The boundary file is looked up in a states folder under the application's base
        ' directory.
        Return Path.Combine(basePath, "states", "geoBoundaries-DEU-ADM1.shp")
    End Function
    ''' <summary>
    ''' Ensures the download folder exists, then gets both the .pbf and the .poly file for each
    ''' state. Example: for bayern, the names are bayern-latest.osm.pbf and bayern.poly, appended to
    ''' the base download address. With DownloadNew False, only missing files are fetched.
    ''' </summary>
    Private Sub DownloadData(bundeslandNamen As IEnumerable(Of String), DownloadNew As Boolean)

        If Not Directory.Exists(DownloadDirectory) Then
            Directory.CreateDirectory(DownloadDirectory)
        End If

        For Each bl In bundeslandNamen

            Dim pbfPath As String = IO.Path.Combine(DownloadDirectory, bl & PbfFileString)
            Dim polyPath As String = IO.Path.Combine(DownloadDirectory, bl & PolyFileString)

            Dim pbfUrl As String = GeofabrikLink & bl & PbfFileString
            Dim polyUrl As String = GeofabrikLink & bl & PolyFileString

            If DownloadNew Then
                ' immer neu herunterladen
                DownloadFile(pbfUrl, pbfPath)
                DownloadFile(polyUrl, polyPath)

            Else
                If Not IO.File.Exists(pbfPath) Then
                    DownloadFile(pbfUrl, pbfPath)
                End If

                If Not IO.File.Exists(polyPath) Then
                    DownloadFile(polyUrl, polyPath)
                End If

            End If

        Next

    End Sub
    ''' <summary>
    ''' Up to three attempts. The loop ends after the first attempt unless the server answers 502,
    ''' 503 or 504, in which case it waits 3000 × attempt ms (3 s, then 6 s) and retries. Every
    ''' failure deletes the partial file and shows a message instead of throwing, so the import
    ''' continues without that file.
    ''' </summary>
    Private Sub DownloadFile(url As String, destination As String)
        Dim maxRetries As Integer = 3
        For attempt As Integer = 1 To maxRetries
            Try
                ' An existing file is deleted first, so a stale copy never survives a new
                ' download.
                If File.Exists(destination) Then
                    File.Delete(destination)
                End If
                Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                req.Method = "GET"
                ' Both the connect/response timeout and the stream read/write timeout are raised
                ' to five minutes.
                req.Timeout = 5 * 60 * 1000 ' 5 Minuten Timeout statt Default 100 Sekunden
                req.ReadWriteTimeout = 5 * 60 * 1000
                req.UserAgent = "TELNOREL Downloader"
                Using response As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
                    Using responseStream As Stream = response.GetResponseStream()
                        Using outStream As New FileStream(destination, FileMode.Create, FileAccess.Write)
                            responseStream.CopyTo(outStream)
                        End Using
                    End Using
                End Using
            Catch ex As WebException
                If File.Exists(destination) Then
                    Try
                        File.Delete(destination)
                    Catch
                    End Try
                End If
                Dim errResponse As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                If errResponse IsNot Nothing Then
                    If errResponse.StatusCode = HttpStatusCode.BadGateway OrElse
                       errResponse.StatusCode = HttpStatusCode.ServiceUnavailable OrElse
                       errResponse.StatusCode = HttpStatusCode.GatewayTimeout Then
                        If attempt < maxRetries Then
                            System.Threading.Thread.Sleep(3000 * attempt)
                            Continue For
                        End If
                    End If
                End If
                MessageBox.Show("Fehler beim Download:" & Environment.NewLine & url & Environment.NewLine & ex.Status.ToString() & Environment.NewLine & If(errResponse IsNot Nothing, "HTTP " & CInt(errResponse.StatusCode).ToString() & " - " & errResponse.StatusDescription, ex.Message), "Downloadfehler")
            Catch ex As Exception
                If File.Exists(destination) Then
                    Try
                        File.Delete(destination)
                    Catch
                    End Try
                End If
                MessageBox.Show("Fehler beim Download:" & Environment.NewLine & url & Environment.NewLine & ex.Message, "Downloadfehler")
            End Try
            Exit For
        Next
    End Sub
    ''' <summary>
    ''' Reads the area once, then writes streets and land use one after the other. Geography
    ''' filling, reorientation, polygon repair and a statistics update run only after all rows are
    ''' inserted.
    ''' </summary>
    Private Sub ReadAreaAndWrite(bNames As Dictionary(Of String, Feature), left As Double, top As Double, right As Double, bottom As Double)
        SetLoadingMainWindowMini(True, "Bereichsdaten werden gelesen...", 30, True)

        Dim result = ReadArea(bNames, left, top, right, bottom)

        SetLoadingMainWindowMini(True, "Straßen werden importiert...", 30, True)

        WriteImportedPois(result.Item1)

        SetLoadingMainWindowMini(True, "LandUse wird importiert...", 30, True)

        WriteImportedPois(result.Item2)

        SetLoadingMainWindowMini(True, "Geographien werden erneuert...", 30, True)

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Geography neu erstellen für X, Y
            clsGEO.FillGeography(SQLConn)

            ' Zusätzliche Geography muss importiert werden, Telepoigeography-Area muss um die Pufferwerte katalogisiert werden.
            clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeography", SQLConn)
            clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeographyArea", SQLConn)

            clsGEO.RepairDamagedPolygons(SQLConn)

            ' StatsUpdatge at the End
            SQL.ExecuteSQLString("exec sp_updatestats", SQLConn, 0, Nothing)

        End Using

    End Sub

    ' New Version for direct import of shapes.
    Private Function ReadArea(bNames As Dictionary(Of String, Feature), left As Double, top As Double, right As Double, bottom As Double) As (List(Of ImportedPoi), List(Of ImportedPoi))

        ' Streets and land use are collected in separate lists so ReadAreaAndWrite can write them
        ' in two labelled steps.
        Dim listImportedPois As New List(Of ImportedPoi)
        Dim listImportedLandUse As New List(Of ImportedPoi)

        Dim areaEnvelope As New Envelope(left, bottom, right, top, SpatialReferences.Wgs84)
        ' One timestamp is shared by every POI from this import.
        Dim importDate As DateTime = DateAndTime.Now

        For Each bl In bNames

            Dim pbfPath As String = IO.Path.Combine(DownloadDirectory, bl.Key & PbfFileString)

            ' A state whose .pbf failed to download is skipped here.
            If File.Exists(pbfPath) Then

                Using fs As New System.IO.FileStream(pbfPath, IO.FileMode.Open, IO.FileAccess.Read)

                    ' FilterBox limits the stream to the rectangle. ToComplete turns the filtered
                    ' stream into complete objects, so each way carries its node coordinates.
                    Dim s = OsmSharp.Streams.OsmStreamExtensions.ToComplete(OsmSharp.Streams.OsmStreamExtensions.FilterBox(New OsmSharp.Streams.PBFOsmStreamSource(fs), left, top, right, bottom, True))

                    For Each element In s

                        If element IsNot Nothing AndAlso
                                   element.Type = OsmSharp.OsmGeoType.Way Then

                            Dim way = CType(element, OsmSharp.Complete.CompleteWay)

                            If way.Tags IsNot Nothing AndAlso way.Tags.Count <> 0 Then

                                ' A way tagged landuse takes the land-use path even when it also
                                ' has a highway tag.
                                Dim boolIsLandUse As Boolean = way.Tags.ContainsKey("landuse")

                                If boolIsLandUse OrElse DynamicDataFilter(element) Then

                                    If way.Nodes IsNot Nothing AndAlso way.Nodes.Count >= 2 Then

                                        ' A way counts as closed only when it has at least four
                                        ' nodes and its first and last node IDs match. Example: A,
                                        ' B, C, A is closed; A, B, A is not.
                                        Dim boolIsClosed As Boolean = If(way.Nodes.Count >= 4, (way.Nodes.First.Id = way.Nodes.Last.Id), False)


                                        ' Land use is kept only when closed; streets are kept
                                        ' whether open or closed.
                                        If Not boolIsLandUse OrElse boolIsClosed Then
                                            ' Geometrie erstellen
                                            Dim points As New List(Of MapPoint)(way.Nodes.Count)

                                            For Each node In way.Nodes
                                                ' X is longitude and Y is latitude, in WGS84.
                                                points.Add(New MapPoint(node.Longitude.Value, node.Latitude.Value, SpatialReferences.Wgs84))
                                            Next

                                            Dim wayLine As New Polyline(points)

                                            ' Prüfen, ob Geometrie in der Bounding-Box liegt
                                            If GeometryEngine.Intersects(areaEnvelope, wayLine) Then

                                                If boolIsLandUse Then

                                                    listImportedLandUse.Add(New ImportedPoi With {
                                                        .Geometry = wayLine,
                                                        .FullName = way.Tags.Item("landuse"),
                                                        .RefName = "",
                                                        .Klasse = "",
                                                        .Geschwindigkeit = -999,
                                                        .Puffermeter = 0,
                                                        .Datum = importDate,
                                                        .PoiTyp = 2
                                                    })

                                                Else

                                                    ' NAME extrahieren
                                                    Dim strFullName As String
                                                    strFullName = If(way.Tags.ContainsKey("name"), way.Tags.Item("name"), "")

                                                    ' FIRST LETTER VON REF als Klasse
                                                    Dim strKlasse As String = ""
                                                    Dim strRefVal As String = ""

                                                    If way.Tags.ContainsKey("ref") Then

                                                        strRefVal = way.Tags.Item("ref").Trim()

                                                        ' The first character of ref, upper-cased, becomes
                                                        ' the class. Example: ref "a 5" gives "A". Without a
                                                        ' ref, the class stays empty and WriteSinglePoi
                                                        ' stores "G" instead.
                                                        If strRefVal.Length > 0 Then strKlasse = strRefVal.Substring(0, 1).ToUpper()

                                                    End If

                                                    ' Wenn kein Straßenname vorhanden ist, wird die REF als Name verwendet
                                                    If strFullName = "" AndAlso strRefVal <> "" Then
                                                        strFullName = strRefVal

                                                    End If


                                                    'MAXSPEED extrahieren
                                                    Dim intGeschwindigkeit As Integer = 0
                                                    ' Only a numeric maxspeed is used: "50" gives 50,
                                                    ' while "50 mph" or "none" leave 0.
                                                    If way.Tags.ContainsKey("maxspeed") AndAlso IsNumeric(way.Tags.Item("maxspeed")) Then
                                                        intGeschwindigkeit = CType(way.Tags.Item("maxspeed"), Integer)

                                                    End If

                                                    listImportedPois.Add(New ImportedPoi With {
                                                        .Geometry = wayLine,
                                                        .FullName = strFullName,
                                                        .RefName = "",
                                                        .Klasse = strKlasse,
                                                        .Geschwindigkeit = intGeschwindigkeit,
                                                        .Puffermeter = 8, ' An dieser Stelle im Sinne der Validierung damit die Layer auftauchen werden.
                                                        .Datum = importDate,
                                                        .PoiTyp = 1
                                                    })
                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If
                    Next
                End Using
            End If

        Next

        Return (listImportedPois, listImportedLandUse)

    End Function

    ''' <summary>
    ''' Finds the first tag whose trimmed key is highway, ignoring case, and lower-cases its value.
    ''' The way is accepted only if that value is a key in DicHighwayTypes and its box is checked. A
    ''' missing tag, a blank value, an unknown type or an unbuilt dictionary all return False.
    ''' </summary>
    Private Function DynamicDataFilter(osmGeo As OsmSharp.Complete.CompleteOsmGeo) As Boolean

        If osmGeo Is Nothing OrElse osmGeo.Tags Is Nothing OrElse DicHighwayTypes Is Nothing Then
            Return False
        End If

        Dim strHighwayType As String = ""

        ' "highway"-Key identifizieren
        For Each tag As OsmSharp.Tags.Tag In osmGeo.Tags
            If tag.Key IsNot Nothing AndAlso tag.Key.Trim().ToLower() = "highway" Then
                strHighwayType = tag.Value.Trim().ToLower()
                Exit For
            End If
        Next

        If String.IsNullOrWhiteSpace(strHighwayType) Then Return False

        ' Prüfen, ob der Highway-Typ aktiviert ist
        Return DicHighwayTypes.ContainsKey(strHighwayType) AndAlso DicHighwayTypes(strHighwayType) = True

    End Function

    ''' <summary>
    ''' The list is materialised once and an empty list returns early. All POIs are then written on
    ''' one connection, and the detail type ID is looked up only once.
    ''' </summary>
    Private Sub WriteImportedPois(pois As IEnumerable(Of ImportedPoi))
        If pois Is Nothing Then Exit Sub
        Dim poiList As List(Of ImportedPoi) = pois.ToList()
        If poiList.Count = 0 Then Exit Sub

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim baulastID As Integer = GetSingleIntFromSQL("SELECT TelePOIDetailTypID FROM dbo.tblTelePOIDetailTyp WHERE TelePOIDetailTyp = 'BaulastNummer'", SQLConn, 0)

            ' Write pois.
            For Each poi In poiList
                WriteSinglePoi(poi, SQLConn, baulastID)
            Next

        End Using

    End Sub

    ''' <summary>
    ''' Geometry is required; without it nothing is written. The POI gets the geometry string, a
    ''' bounding box scaled to integers, its name cut to 50 characters and class "G" when blank.
    ''' </summary>
    Private Sub WriteSinglePoi(poi As ImportedPoi, sqlConnection As SqlConnection, baulastID As Integer)

        If poi Is Nothing OrElse poi.Geometry Is Nothing Then Exit Sub

        ' Use geometry extent for X/Y coordinates converted to integers in a specific scale
        Dim env As Envelope = poi.Geometry.Extent

        ' Half a unit is subtracted from the minimum and added to the maximum before rounding,
        ' which pushes the box outward. Example: a value of 8.1234567 scales to 48740740.2; the
        ' minimum rounds to 48740740 and the maximum to 48740741.
        Dim lngX1 As Long = Math.Round(env.XMin * 6000000 - 0.5)
        Dim lngX2 As Long = Math.Round(env.XMax * 6000000 + 0.5)
        Dim lngY1 As Long = Math.Round(env.YMin * 6000000 - 0.5)
        Dim lngY2 As Long = Math.Round(env.YMax * 6000000 + 0.5)

        ' Convert the geometry to a string representation
        Dim strGeo As String = MakeGeomString(poi.Geometry, (poi.PoiTyp = 2))

        ' Use default values for reference name, class, and layer name
        Dim strFullName As String = If(poi.FullName, "")
        strFullName = strFullName.Substring(0, Math.Min(50, strFullName.Length))

        Dim strKlasse As String = If(String.IsNullOrWhiteSpace(poi.Klasse), "G", poi.Klasse)

        Dim dblPufferMeter As Double = poi.Puffermeter

        Telematik.WritePOIThreadSafe(strFullName, poi.PoiTyp, strGeo, lngX1, lngX2, lngY1, lngY2, strKlasse, 1, baulastID, poi.Datum, dblPufferMeter, lngActClientID, sqlConnection, poi.Geschwindigkeit)

    End Sub
    ''' <summary>
    ''' Writes a prefix, 5;0; for polygons or 3;0; for lines, then every point as X|Y| using
    ''' invariant-culture numbers so the decimal separator is always a dot. Example: points (8.1,
    ''' 49.2) and (8.2, 49.3) give "3;0;8.1|49.2|8.2|49.3|", with a trailing pipe.
    ''' </summary>
    Private Function MakeGeomString(wayLine As Polyline, isPolygon As Boolean) As String
        ' Enhanced format: "Type;SubType;X1|Y1|X2|Y2|..."
        Dim sb As New Text.StringBuilder(256)

        If isPolygon Then
            sb.Append("5;0;")
        Else
            sb.Append("3;0;")
        End If

        ' The points of all parts are joined into one sequence; no separator marks where a part
        ' ends.
        For Each part In wayLine.Parts
            For Each mapPt In part.Points
                sb.Append(mapPt.X.ToString(Globalization.CultureInfo.InvariantCulture))
                sb.Append("|")
                sb.Append(mapPt.Y.ToString(Globalization.CultureInfo.InvariantCulture))
                sb.Append("|")
            Next
        Next

        Return sb.ToString()
    End Function

End Class
