' Builds a WPF page that lists records in a shared grid control and exports a billing workbook to
' Excel for the dates of the selected rows. Page_Initialized passes the page's controls,
' MainPagePropertys and TimerSetData to the shared PageLoadStartParameter setup. MainPagePropertys
' then carries the current record ID, the grid and the change flags between the handlers.
' SetWWAbrechnung turns the selected rows into a date range and a target folder. It then calls
' XlsWW_Brandenburg_LVAuswertung, which opens an Excel template through COM, fills two sheets from
' SQL Server queries and leaves the saved workbook open for the user.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Threading
Imports Microsoft.Office.Interop.Excel
Imports cyneren.base

''' <summary>
''' Interaktionslogik für MainPage_Aufmassübersicht.xaml
''' </summary>
Partial Public Class MainPage_Aufmassübersicht
    Inherits System.Windows.Controls.Page

    '#################################################################################  
    'Funktion: Variablen-Deklaration
    'Aufgabe:
    '---------------------------------------------------------------------------------
    'Parameter : 
    '---------------------------------------------------------------------------------
    'Funktions-Code:

    '###################################################################################

    Public MainPagePropertys As New clsMainPagePropertys(185) With {
                .lngSourceID = 47,
                .lngAreaID = 0,
            .strTableIDField = "LaufendeNr",
            .ObjPage = Me
                    }

    Private strSaveTablename As String = "tbl?" 'Window Save as von "FibuKalenderStandard"
    ''' <summary>
    ''' Shared with the page setup and with the selection handler, which arms it through
    ''' SetPagePrecedureTimer. GoSetData stops it whenever it is still enabled.
    ''' </summary>
    Private TimerSetData As DispatcherTimer = New DispatcherTimer With {.Tag = "Start"}

    Private Sub Page_Initialized(ByVal sender As Object, ByVal e As EventArgs)


        ' Runs the page's own start steps before the shared PageLoadStartParameter setup, so
        ' changes made there are in place when the setup reads the controls.
        ExecStartUpProcedures()

        Dim lngStartJumpid As Long = GetJumpToID(False)

        ' RefreshPage takes no parameters; VB's relaxed delegate conversion still lets it serve as
        ' the Click handler.
        AddHandler Me.btnRefresh.Click, AddressOf RefreshPage

        ' The Nothing arguments leave those control slots of the shared setup empty; this page has
        ' no map control, which matches GetUC_Map returning Nothing.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub ExecStartUpProcedures()
        'Eigene Startfunktionen und Eigenschaftsänderungen - die über dem jeweiligen PageLoadParameter ausgeführt werden

    End Sub

    Public Sub SetPageSettings()
        'Formatierung, Sichtbarkeit von Bedienelementen der Seite vorab anpassen, die vor dem PageLoadParameter geändert werden sollen
        LoadPageSettings(strActModul)
    End Sub
    Public Sub SetDeletePanel(boolState As Boolean)
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)
    End Sub

    Private Sub Page_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)

        ' NewValue arrives boxed, hence CBool. Only the change to visible runs the shared refresh;
        ' hiding the page does nothing.
        If CBool(e.NewValue) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub

    Public Sub btnNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        '###################################################################################
        'Funktion: btnNew_Click()
        'Aufgabe: Legt einen neuen Datensatz an
        '-----------------------------------------------------------------------------------
        'Parameter : 
        '-----------------------------------------------------------------------------------
        'Funktions-Code:

        '###################################################################################

    End Sub

    Public Sub CopyFlexiRow()

        ' The copy runs only while lstCheckChanges holds no entries; otherwise the method returns
        ' silently without any status message.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            ' Fills the page fields for the current lngActID after the new-record call, and
            ' boolCopy then marks the page state as a copy.
            Mod_Fields.SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If

    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        '###################################################################################  
        'Funktion: BtnSave_Click()
        'Aufgabe: Daten speichern mit Hilfe des AbrechnungsObjekts wird sofern noch nicht geschehen das native Objekt erstellt und abgespeichert
        '---------------------------------------------------------------------------------
        'Parameter : 
        '---------------------------------------------------------------------------------
        'Funktions-Code:
        SaveWithoutLockScreen()
        '###################################################################################
    End Sub


    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        '###################################################################################
        'Funktion: DGrid_Flexi_SelectionChanged()
        'Aufgabe: Reaktion auf Selektion eines Datensatzes im FlexiGrid
        '---------------------------------------------------------------------------------
        'Parameter : sender As Object, e As SelectionChangedEventArgs

        '---------------------------------------------------------------------------------
        'Funktions-Code:

        MainPagePropertys.boolAllowChanges = True

        ' When selection changes are blocked the whole reaction is skipped, but boolAllowChanges
        ' is still reset to False at the end.
        If MainPagePropertys.boolDontAllowSelectionChange <> True Then

            'Dieser Code ermöglicht die Übernahme von Feldern die sich unabhängig ihres Datentyps 
            'in DGFlexi auslesen lassen.
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' Reads the ID from the column named by strTableIDField (LaufendeNr), and lngOldID
                ' receives the same value.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                Mod_Fields.SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", False)

            End If
            ' Armed even when no row is selected, as long as selection changes are allowed.
            SetPagePrecedureTimer(TimerSetData)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub

    ''' <summary>
    ''' Gibt das lokale, auf der Seite befindliche <see cref="UC_Flexi"/> zurück. 
    ''' <remarks>
    ''' Hintergrund dieser Funktion ist, dass das global sichtbare Control <see cref="SPUserControls"/> irgendwie nicht funktioniert.
    ''' Evtl. muss dieses von Beginn &amp; entsprechend vor der Initialisierung in <see cref="MainPage_Aufmassübersicht"/> erstellt werden.
    ''' </remarks>
    ''' </summary>
    ''' <returns>UserControl der Seite</returns>
    Public Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        Return Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function


    Public Sub RefreshPage()
        Me.UC_Flexi.RefreshUCFlexi()
    End Sub


    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(lngActDBObjectID, "")
    End Sub

    ''' <summary>
    ''' DropDownButton Eventhandler
    ''' </summary>
    ''' <param name="sender">Referenz zum Ursprung des Aufrufs</param>
    ''' <param name="e">Parameter Eventhandler</param>
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        ' The sender is cast to the MahApps DropDownButton, so wiring this handler to any other
        ' control type would throw InvalidCastException.
        SetDDB_OwnNotes(CType(sender, MahApps.Metro.Controls.DropDownButton))
    End Sub

    '#################################################################################  
    'Funktion: btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
    'Aufgabe:  Prozedur zu einem neuen Datensatz navigieren
    '---------------------------------------------------------------------------------
    'Parameter : sender, e zur Aktivierung der Prozedur 
    '---------------------------------------------------------------------------------
    'Funktions-Code:


    Private Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
    End Sub


    Public Sub GoSetData(ByVal sender As Object, ByVal e As EventArgs)

        If TimerSetData.IsEnabled Then
            TimerSetData.Stop()
        End If
    End Sub

    Public Sub SetWWAbrechnung()
        Dim lstDays As New List(Of Date)
        Dim vonDate As Date, bisDate As Date

        ' Keeps each distinct Zeitraum value of the selected rows; every selected row must hold a
        ' date there. Example: rows dated the 3rd, 1st and 3rd of a month give a list of two
        ' dates, so vonDate is the 1st and bisDate the 3rd.
        For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            Dim dateActDate As Date = MainPagePropertys.DGFlexi.SelectedItems(i)("Zeitraum")
            If Not lstDays.Contains(dateActDate) Then
                lstDays.Add(dateActDate)
            End If
        Next
        ' With no selected rows nothing happens, and no dialog is shown.
        If lstDays.Count <> 0 Then
            vonDate = lstDays.Min
            bisDate = lstDays.Max

            ' With CheckFileExists off, the open dialog serves as a folder picker: only the
            ' directory of the chosen path is used further on.
            Using ofd As New System.Windows.Forms.OpenFileDialog
                ofd.Title = "Zielordner für Excel-Abrechnung auswählen"
                ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                ofd.CheckFileExists = False
                ofd.CheckPathExists = True

                ofd.FileName = $"WW_Brandenburg_Abrechnung_{lngActYear}_{DateTime.Now: yyyyMMdd_HHmm}.xlsx"

                If ofd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    Dim strSaveFoldername As String = Path.GetDirectoryName(ofd.FileName)
                    ' The final name is rebuilt from the folder, lngActYear and the current
                    ' yyyyMMdd_HHmm timestamp, so a file name typed by the user is replaced.
                    Dim strSavename As String = Path.Combine(strSaveFoldername, $"WW_Brandenburg_Abrechnung_{lngActYear}_{DateTime.Now:yyyyMMdd_HHmm}.xlsx")

                    SetLoadingMainWindowMini(True, "Exceldaten werden vorbereitet...", 30, True)

                    ' The export is an Async Sub and awaits only when the template is missing. On
                    ' the normal path it therefore finishes before the overlay is hidden; with a
                    ' missing template it returns at that Await and the overlay closes while the
                    ' message is still open.
                    XlsWW_Brandenburg_LVAuswertung(strActTemplatepath & "WW_Brandenb_Abrechnung.xltx", vonDate, bisDate, strSavename, strSaveFoldername)
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                End If

            End Using
        End If

    End Sub

    ''' <summary>
    ''' Builds a zero-based row-by-column array so Excel can take the whole block in a single Value2
    ''' assignment instead of one COM call per cell.
    ''' </summary>
    Private Shared Function DataTableTo2DArray(dt As System.Data.DataTable) As Object(,)
        ' Helper um von SQL einfach auf Excel zu übertragen
        Dim rowCount As Integer = dt.Rows.Count
        Dim colCount As Integer = dt.Columns.Count

        ' An empty table gives an upper bound of -1 and so a zero-length array; the only caller
        ' passes tables with at least one row.
        Dim arr(rowCount - 1, colCount - 1) As Object

        For r As Integer = 0 To rowCount - 1
            For c As Integer = 0 To colCount - 1
                Dim v = dt.Rows(r)(c)
                ' DBNull cannot be written through COM as-is; Nothing makes Excel leave the cell
                ' empty.
                arr(r, c) = If(v Is DBNull.Value, Nothing, v)
            Next
        Next

        Return arr
    End Function

    Private Shared Sub ReleaseCom(ByVal o As Object)
        ' Helper um die COM-Referenzen “korrekt” frei zu geben
        Try
            ' Decrements the COM wrapper's reference count. Any exception, for example from a
            ' non-COM object, is swallowed so the remaining releases in the Finally block still
            ' run.
            If o IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Catch
            ' ignore
        End Try
    End Sub

    Public Async Sub DeleteFlexiRow()
        ' Only a single selected row can be deactivated; with several selected, a notice is shown
        ' and nothing changes.
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then

            Await ShowMessageBox(CurrentWindow, "Massenlöschen",
                                  $"Massenlöschen ist zurzeit nicht möglich.{vbNewLine}Markieren Sie lediglich einen Datensatz, um diesen zu deaktivieren.",
                                  "Ok", "", "", "", 0)

        Else
            If Await ShowMessageBox(CurrentWindow, "Datensatz deaktivieren",
                                       "Soll dieser Datensatz wirklich deaktiviert werden?",
                                       "Ja",
                                       "Nein", "", "", 0) = True Then

                'Damit die gelöschte Zeile nicht erstmal aktiviert wird:
                Dim lnOldID As Long = MainPagePropertys.lngActID
                BtnSave_Click(Nothing, Nothing)
                Dim DGFlexi As DataGrid = UC_Flexi.GetDGMain
                ' Moving the selection can change lngActID to another row, which is why the old ID
                ' was captured before saving.
                If DGFlexi.Items.Count > 0 Then DGFlexi.SelectedIndex = 0
                'Merkliste ändern:
                If MainPagePropertys.lstMerkliste.Contains(lnOldID) = True Then
                    MainPagePropertys.lstMerkliste.Remove(lnOldID)
                    UC_Flexi.ReloadMerkliste()
                End If

                ShowStatusInfo("Datensatz deaktiviert", "Green", 1, False)
            End If

        End If

    End Sub

#Region "Changes map tabs handler"

#End Region

#Region "ToolBar handlers"

#End Region

    Private Async Sub BtnAbort_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        '###################################################################################
        'Funktion: Nicht speichern > Daten wiederherstellen
        'Aufgabe:   Die aktit Seite neu laden um geänderte Daten zu verwerfen
        '-----------------------------------------------------------------------------------
        'Parameter : 
        '-----------------------------------------------------------------------------------
        'Funktions-Code:

        '###################################################################################
    End Sub

    Private Async Sub btnPageSettings_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub SaveWithoutLockScreen()
        '----------------------------------------------------------------------------------
    End Sub

    Private Async Sub btnRestore_Click(sender As Object, e As RoutedEventArgs)
        ' Without a selected row there is nothing to restore, so the method returns before asking.
        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub

        If Await ShowMessageBox(CurrentWindow, "Objekt wiederherstellen", "Soll das selektierte Objekt wiederhergestellt werden?", "Ja", "Nein", "", "", 0) = True Then

            Dim clsSQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using clsSQLConn
                Dim dicUpdateFields As New Dictionary(Of String, String)

                ' Löschen = 0 clears the deletion flag on the row of tblFahrzeugeundGeräte whose
                ' FuGID equals lngActID. The Integer is converted to a String because the
                ' dictionary holds String values.
                dicUpdateFields.Add("Löschen", 0)

                SQL.UpdateTable("tblFahrzeugeundGeräte", "FuGID", MainPagePropertys.lngActID, "", dicUpdateFields, clsSQLConn)

            End Using
            ' The grid reloads after the connection has been disposed, so the list it shows
            ' already contains the update.
            RefreshUCFlexi(Nothing, Nothing)

        End If


    End Sub

    Public Async Sub Restore()
        ' Follows the same sequence as DeleteFlexiRow: capture the ID, save, select the first row
        ' and update lstMerkliste.
        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub

        If Await ShowMessageBox(CurrentWindow, "Datensatz aktivieren", "Soll der selektierte Datensatz aktiviert werden?", "Ja", "Nein", "", "", 0) = True Then
            'Damit die gelöschte Zeile nicht erstmal aktiviert wird:
            Dim lnOldID As Long = MainPagePropertys.lngActID
            BtnSave_Click(Nothing, Nothing)
            Dim DGFlexi As DataGrid = UC_Flexi.GetDGMain
            If DGFlexi.Items.Count > 0 Then DGFlexi.SelectedIndex = 0
            'Merkliste ändern:
            If MainPagePropertys.lstMerkliste.Contains(lnOldID) = True Then
                MainPagePropertys.lstMerkliste.Remove(lnOldID)
                UC_Flexi.ReloadMerkliste()
            End If

            ShowStatusInfo("Datensatz aktiviert", "Green", 1, False)

        End If

    End Sub

    Public Async Sub XlsWW_Brandenburg_LVAuswertung(ByVal templatePath As String, vonDate As Date, bisDate As Date, targetFile As String, SavePath As String)
        ' Wasser/Wege Brandenburg: XlsLeistungsverzeichnis wird um eine ShowDialog erweitert

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim xlWb As Workbook = Nothing
        Dim xlWsRechnungen As Worksheet = Nothing
        Dim xlWsVerrechnungssaetze As Worksheet = Nothing
        ' saved decides the cleanup. Once the workbook is saved and shown, Excel and its COM
        ' objects are left running for the user; otherwise Finally closes the workbook without
        ' saving, quits Excel and releases the objects.
        Dim saved = False

        Try
            ' Prüfen, ob Template überhaupt existiert
            If Not File.Exists(templatePath) Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Die Vorlage wurde nicht gefunden!", "Ok", "", "", "", 0)
                Exit Sub
            Else

                ' --- Excel starten ---
                xlApp = New Microsoft.Office.Interop.Excel.Application With {.DisplayAlerts = False, .Visible = False}

                xlWb = xlApp.Workbooks.Open(templatePath)
                ' Saving under the target name first leaves the template untouched; the later
                ' Save() writes to targetFile.
                xlWb.SaveAs(targetFile, XlFileFormat.xlOpenXMLWorkbook)

                ' A sheet name that is not in the template throws here, and the Catch shows the
                ' message.
                xlWsVerrechnungssaetze = xlWb.Worksheets("Verrechnungssätze")
                xlWsVerrechnungssaetze.Select()

                ' One connection serves the price update and every query that follows, and Using
                ' disposes it when the block ends.
                Using clsSQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                    If clsSQLConn.State <> ConnectionState.Open Then clsSQLConn.Open()

                    ' Copies each device's Preis into its group's GeraeteGruppenEuro for the
                    ' client and the year of vonDate. Prices of zero or less and groups that
                    ' already match are skipped. It runs before the loop below, so the loop reads
                    ' the updated group prices.
                    Dim setEUR As String =
                    "UPDATE gg SET gg.GeraeteGruppenEuro = fg.Preis
                FROM dbo.[tblFahrzeugeundGeräte] fg
                INNER JOIN dbo.[tblGerätegruppe] gg
                ON gg.GeräteGrID = fg.GeräteGrID AND gg.ClientID = fg.ClientID
                WHERE fg.ClientID = @ClientID AND fg.Year = @Year AND fg.Preis > 0 AND gg.GeraeteGruppenEuro <> fg.Preis;"

                    Using setEURCmd As New SqlClient.SqlCommand(setEUR, clsSQLConn)
                        setEURCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                        ' Only vonDate.Year is used, so a range crossing a year boundary is priced
                        ' with the start year.
                        setEURCmd.Parameters.AddWithValue("@Year", vonDate.Year)

                        setEURCmd.ExecuteNonQuery()
                    End Using


                    ' Walks rows 3 to 145 of Verrechnungssätze, reading the Einsatzart from column
                    ' E and stopping at the first blank cell. The price found for each row is
                    ' written to column F of that row.
                    For lngLoop As Integer = 3 To 145
                        Dim oEA = CType(xlWsVerrechnungssaetze.Cells(lngLoop, 5), Microsoft.Office.Interop.Excel.Range).Value2
                        Dim strEinsatzart As String = If(oEA Is Nothing, "", oEA.ToString)
                        If String.IsNullOrWhiteSpace(strEinsatzart) Then Exit For

                        ' The inner query keeps distinct pairs of Einsatzart and group price from
                        ' the year's post-calculation device records. ExecuteScalar returns the
                        ' first column of the first row, so when one Einsatzart has several prices
                        ' only one of them is written.
                        Dim getGeraete As String =
                    "SELECT Prep.GeraeteGruppenEuro
                    FROM (
                    SELECT gg.GerätegruppeEinsatzart AS GeraeTeGruppeEinsatzart, gg.GeraeteGruppenEuro
                    FROM dbo.[tbl Nachkalkulation] nk
                    INNER JOIN dbo.[tbl Nachk Geräte] nkg ON nkg.[Blatt Nr] = nk.[Blatt Nr]
                    INNER JOIN dbo.tblFahrzeugeundGeräte fg ON fg.Kennzeichen = nkg.Kennzeichen AND fg.Year = nk.Year AND fg.ClientID = nk.ClientID
                    INNER JOIN dbo.tblGerätegruppe gg ON gg.GeräteGrID = fg.GeräteGrID
                    WHERE nk.Year = @Year AND nk.ClientID = @ClientID
                    GROUP BY gg.GerätegruppeEinsatzart, gg.GeraeteGruppenEuro
                    ) AS Prep
                    WHERE Prep.GeraeTeGruppeEinsatzart = @EA;"

                        Using getGeraeteCmd As New SqlClient.SqlCommand(getGeraete, clsSQLConn)
                            getGeraeteCmd.Parameters.AddWithValue("@Year", vonDate.Year)
                            getGeraeteCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                            getGeraeteCmd.Parameters.AddWithValue("@EA", strEinsatzart)

                            Dim oEUR = getGeraeteCmd.ExecuteScalar()

                            ' When no row matches, column F keeps the template's value.
                            If oEUR IsNot Nothing AndAlso oEUR IsNot DBNull.Value Then
                                CType(xlWsVerrechnungssaetze.Cells(lngLoop, 6), Microsoft.Office.Interop.Excel.Range).Value2 = CDec(oEUR)
                            End If
                        End Using

                    Next

                    ' Distinct code and price pairs across all personnel details, without a client
                    ' or year filter; only the Euro value is used.
                    Dim getFachberaterVerwCode As String =
                    "SELECT vb.VerwFachberCode, pd.Euro
                FROM tblPersonaldetails pd
                INNER JOIN tblVerwFachbereiche vb ON pd.VerwFachberID = vb.VerwFachberID
                GROUP BY vb.VerwFachberCode, pd.Euro;"

                    Dim dtVerwFachbereicheEURO As New System.Data.DataTable

                    Using adFachberEURO As New SqlDataAdapter(getFachberaterVerwCode, clsSQLConn)
                        adFachberEURO.Fill(dtVerwFachbereicheEURO)
                    End Using

                    ' Writes each Euro into column C starting at row 3, in the order the rows
                    ' arrive; the query has no ORDER BY, so that order is not fixed.
                    Dim lngOffsetFarben = 3
                    For Each dtRow As DataRow In dtVerwFachbereicheEURO.Rows
                        CType(xlWsVerrechnungssaetze.Cells(lngOffsetFarben, 3), Microsoft.Office.Interop.Excel.Range).Value2 = dtRow("Euro")
                        lngOffsetFarben += 1
                    Next

                    ' The columns follow the Rechnungen sheet from A to Q. The NULL columns leave
                    ' Verrechnungssatz (M) and Gesamtpreis (O) empty for the formulas written
                    ' below. EPreis (N) is filled only for 'Sonst. Kosten' rows, from Eur or, when
                    ' Eur is NULL, from RechnKosten.
                    Dim getWWAbrechnungBrandenburg As String =
                    "SELECT  v.AuftragserinnID, v.VerwKostenstCode, v.LVPosition_A, v.LVPosition_B, v.Ort, v.Bemerkung, v.Zeitraum,
                NULL AS Kapazität, NULL AS Kapazitätseinheit, v.Abrechnungsgrundlage, v.Einheit, v.Menge, NULL AS Verrechnungssatz,
                CASE WHEN v.Abrechnungsgrundlage = 'Sonst. Kosten' THEN ISNULL(v.Eur, v.RechnKosten) ELSE NULL END AS EPreis,
                NULL AS Gesamtpreis, FORMAT(v.Zeitraum,'MMM') AS Mon, v.RechnNr
                FROM vw_LVKosten_Wasser_Brandenburg v
                WHERE v.Year = @Year AND v.ClientID = @ClientID AND v.Zeitraum BETWEEN @Von AND @Bis
                ORDER BY v.Zeitraum, v.LVPosition_B;"

                    Dim dtWWAbrechnungBrandenburg As New System.Data.DataTable

                    Using cmdWWAbrechnung As New SqlClient.SqlCommand(getWWAbrechnungBrandenburg, clsSQLConn)
                        cmdWWAbrechnung.Parameters.AddWithValue("@Year", vonDate.Year)
                        cmdWWAbrechnung.Parameters.AddWithValue("@ClientID", lngActClientID)
                        cmdWWAbrechnung.Parameters.AddWithValue("@Von", Functions.FormatDateToSQLDate(vonDate))
                        cmdWWAbrechnung.Parameters.AddWithValue("@Bis", Functions.FormatDateToSQLDate(bisDate))

                        Using adWWAbrechnung As New SqlDataAdapter(cmdWWAbrechnung)
                            adWWAbrechnung.Fill(dtWWAbrechnungBrandenburg)
                        End Using
                    End Using
                    xlWsRechnungen = xlWb.Worksheets("Rechnungen")
                    xlWsRechnungen.Select()

                    Dim lngOffset = 3                      ' Row + Header-Offset (Überschrift 1-2, erste Datenzeile = 3)
                    Dim lngStartInsertRow = 3 + 1          ' Neue Zellen werden eingefügt (also Format + Formeln)

                    If dtWWAbrechnungBrandenburg.Rows.Count > 0 Then
                        Dim rowCount As Integer = dtWWAbrechnungBrandenburg.Rows.Count

                        ' Rows einfügen (so entstehen neue Zeilen mit Format/Formeln aus der Vorzeile)
                        If rowCount > 1 Then xlWsRechnungen.Range($"A{lngStartInsertRow}:A{lngStartInsertRow + rowCount - 2}").EntireRow.Insert(XlInsertShiftDirection.xlShiftDown)

                        ' 2D-Array aus DataTable erzeugen
                        Dim arr = DataTableTo2DArray(dtWWAbrechnungBrandenburg)

                        ' Block in Excel schreiben (erste Datenzelle A3) – schnell!
                        ' .Resize(Zeilen, Spalten) sorgt dafür, dass die Größe passt.
                        xlWsRechnungen.Range($"A{lngOffset}").Resize(dtWWAbrechnungBrandenburg.Rows.Count, dtWWAbrechnungBrandenburg.Columns.Count).Value2 = arr

                        ' Scans column A upward from the sheet bottom. Anything the template has
                        ' in column A below the block therefore also extends the formula range.
                        Dim lastRow As Integer = CInt(xlWsRechnungen.Cells(xlWsRechnungen.Rows.Count, "A").End(XlDirection.xlUp).Row)
                        ' Verrechnungssatz setzen:
                        xlWsRechnungen.Range($"M{lngOffset}:M{lastRow}").FormulaR1C1 = "=IFERROR(VLOOKUP(RC[-3],'Nicht Löschen'!C9:C10,2,FALSE),""-"")"
                        ' EPreis
                        xlWsRechnungen.Range($"O{lngOffset}:O{lastRow}").FormulaLocal = "=RUNDEN(WENN(M3=""-"";L3*N3;L3*M3);2)"

                    End If

                End Using

                ' Writes to targetFile, because the earlier SaveAs moved the workbook there.
                xlWb.Save()

                xlApp.Visible = True
                ' Set last, so an exception anywhere before this point still triggers the full
                ' cleanup.
                saved = True

            End If

        Catch ex As Exception
            ' Errors are shown in a modal box; Finally then closes Excel because saved is still
            ' False.
            MsgBox(ex.Message)
        Finally
            If Not saved Then
                ' --- Bereinigung ---
                If xlWb IsNot Nothing Then xlWb.Close(False)
                If xlApp IsNot Nothing Then xlApp.Quit()

                ' The sheets are released before the workbook and the workbook before the
                ' application, and each call tolerates a reference that is still Nothing.
                ReleaseCom(xlWsRechnungen)
                ReleaseCom(xlWsVerrechnungssaetze)
                ReleaseCom(xlWb)
                ReleaseCom(xlApp)
            End If
        End Try

    End Sub
End Class
