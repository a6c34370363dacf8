' Shows and edits the recorded work entries of one person on one day from the planner grid, then
' writes the corrected times back to the database. Page_Initialized finds the booking ID either
' from the selected grid day cell or from strActOpenArgs, looks it up in the planner's
' DicBuchungen, shows the day's work and frame times, and builds one editable row panel per entry
' in SPMain. btnSave_Click reads those panels back by child position and by the pipe-separated Tag
' written during initialization, so both methods must keep the same layout. After saving, the
' planner data is reloaded and Abort leaves the page.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid


Public Class SubPage_Zeiterfassung_Korrektur
    Private ByteStatus As Byte = 0 'Gibt den Status des Suchvorganges in den Datenbankzeiten an: 1 = eigenes Suchfeld suchen, 2 = durchsuchbare Listen (Kunde, Ort, Detailart) suchen
    Private TxtSearch As TextBox 'Das Textfeld, das gerade bearbeitet wird bzw. auf das die Eingabe angewendet werden soll
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer 'Timer für den Datenbankzugrif, damit bei jeder Eingabeänderung nicht auf die SQL-Datenbank zugegriffen wird, sondern nur nach einer gewissen kurzen Zeit (1 Sekunde)

    '##################################################################################################################################################
    '##################################################################################################################################################
    '################################################################ "GLOBALE" DEKLARATIONEN #########################################################
    '##################################################################################################################################################
    '##################################################################################################################################################

    Public boolRefreshMainObject As Boolean = False

    ''' <summary>
    ''' Fills the page for one booking; with an empty strActOpenArgs the ID comes from the grid
    ''' selection, otherwise from the open arguments.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim MainObject As UC_PlanerGrid = DicMainPages(lngActDBObjectID).getUC_Planer

        Dim lngID As Long
        Dim strSQL As String = ""
        Dim strBuchungsDaten As List(Of String)

        ' With several selected day cells the loop keeps overwriting lngID, so the last day cell
        ' in selection order decides.
        If Len(strActOpenArgs) = 0 Then
            '********************************************************************** ID aus dem Grid holen ***************************************************
            '---------------------------------------------------------------------------------------------------------------------------------------------------------
            For i = 0 To MainObject.DGMain.GetSelectedCells.Count - 1
                Dim G As GridCellInfo = MainObject.DGMain.GetSelectedCells(i)
                If G.IsDataRowCell Then
                    'ID holen
                    Dim strBuchID As String = CType(DirectCast(MainObject.DGMain.GetSelectedCells(i).RowData, DataRowView).Row.ItemArray(0), String)

                    'Gridinhalt der Zelle holen
                    Dim objZelle As Object = MainObject.DGMain.View.GetPropertyAccessProvider.GetValue(G.RowData, CType(G.Column, GridColumn).MappingName)
                    ' Day columns are named ddMMyyyy; a cell of another column (e.g. the name) is skipped.
                    Dim dteZelle As Date
                    If Not Date.TryParseExact(CType(G.Column, GridColumn).MappingName, "ddMMyyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dteZelle) Then Continue For

                    ' 1. Bei leeren Zellen abbrechen
                    If Len(objZelle.ToString) = 0 Then Exit Sub

                    ' The booking ID is the last pipe-separated part of the cell text, e.g.
                    ' "x|y|123" gives 123.
                    lngID = Split(CType(objZelle, String), "|")(Split(CType(objZelle, String), "|").Count - 1)
                End If
            Next i
        Else
            ' strActOpenArgs is cleared after use, so the next opening reads the grid selection
            ' again.
            lngID = CType(strActOpenArgs, Long)
            strActOpenArgs = ""
        End If


        ' Only IDs the planner has loaded into DicBuchungen can be shown; element 0 of the stored
        ' list is the date and element 1 the personnel number.
        If MainObject.DicBuchungen.ContainsKey(lngID) = False Then
            MsgBox("ID in DicBuchungen nicht gefunden!") : Exit Sub
        End If
        strBuchungsDaten = MainObject.DicBuchungen.Item(lngID)

        IV_ID.Text = lngID
        IV_PersID.Text = strBuchungsDaten(1)
        IV_Dat.Text = strBuchungsDaten(0)

        ' Clearing first keeps a repeated initialization from stacking a second set of row panels.
        SPMain.Children.Clear()

        ' One connection serves all three queries; each reader is closed by its Using block before
        ' the next command runs.
        Using ActSQLConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim defContenctDate As Date = CType(strBuchungsDaten(0), Date)

            ' Takes the part of the long date before the first comma, which is the weekday in
            ' cultures whose long date starts with it, and appends the short date.
            Dat.Text = Split(defContenctDate.ToLongDateString, ",", -1, CompareMethod.Binary)(0) + ", " + defContenctDate.ToShortDateString
            Dim objPerson As Object = GetValues.GetPersName(strBuchungsDaten(1), lngActYear, lngActClientID, ActSQLConnection)
            Person.Text = objPerson

            ' The _HHMM columns turn decimal hours into h:mm, e.g. 7.75 gives 7 and
            ' RIGHT('0'+'45',2) = "45", so "7:45"; 0.5 gives "0:30".
            strSQL = "SELECT FORMAT(vw_Arbeitszeiten.UhrzeitVon, 'HH:mm') AS Von_Uhrzeit,
            FORMAT(vw_Arbeitszeiten.UhrzeitBis, 'HH:mm') AS Bis_Uhrzeit,
            vw_Arbeitszeiten.NettoStd,
	        CONCAT(CONVERT(INT, vw_Arbeitszeiten.NettoStd), ':', RIGHT('0' + CONVERT(NVARCHAR(2), CONVERT(INT, (vw_Arbeitszeiten.NettoStd- CONVERT(INT, vw_Arbeitszeiten.NettoStd)) * 60)), 2)) AS Std_HHMM,
            vw_Arbeitszeiten.Pause,
	        CONCAT(CONVERT(INT, vw_Arbeitszeiten.Pause), ':', RIGHT('0' + CONVERT(NVARCHAR(2), CONVERT(INT, (vw_Arbeitszeiten.Pause- CONVERT(INT, vw_Arbeitszeiten.Pause)) * 60)), 2)) AS Pause_HHMM
            FROM dbo.vw_Arbeitszeiten
            WHERE vw_Arbeitszeiten.Date = @Datum AND vw_Arbeitszeiten.PersNr = @PersNr"

            Using commandGetAZ As New SqlClient.SqlCommand(strSQL, ActSQLConnection)
                commandGetAZ.Parameters.AddWithValue("@Datum", If(FormatDateToSQLDate(defContenctDate), ""))
                commandGetAZ.Parameters.AddWithValue("@PersNr", If(strBuchungsDaten(1), ""))
                Using readerGetAZ As SqlDataReader = commandGetAZ.ExecuteReader
                    ' If several rows come back, the last one stays in TeBloAZ; with no row the
                    ' text block keeps its previous text.
                    While readerGetAZ.Read
                        ' Produces text like "08:00 - 16:30 = 8 Std. (0.5 Std. Pause)".
                        TeBloAZ.Text = readerGetAZ.Item("Von_Uhrzeit") & " - " & readerGetAZ.Item("Bis_Uhrzeit") & " = " & readerGetAZ.Item("NettoStd") & " Std. (" & readerGetAZ.Item("Pause") & " Std. Pause)"
                    End While
                End Using
            End Using

            ' Reads the frame time assigned to the person for that date through the type table;
            ' again the last row wins.
            strSQL = "SELECT
            FORMAT(UhrzeitVon, 'HH:mm') AS Von_Uhrzeit,
            FORMAT(UhrzeitBis, 'HH:mm') AS Bis_Uhrzeit
            FROM dbo.tblRahmenzeitTypPersNr INNER JOIN dbo.tblRahmenZeitTyp ON tblRahmenZeitTyp.TypID = tblRahmenzeitTypPersNr.TypID 
            WHERE tblRahmenzeitTypPersNr.Datum = @Datum AND tblRahmenzeitTypPersNr.PersNr = @PersNr"

            Using commandGetRAZ As New SqlClient.SqlCommand(strSQL, ActSQLConnection)
                commandGetRAZ.Parameters.AddWithValue("@Datum", If(FormatDateToSQLDate(defContenctDate), ""))
                commandGetRAZ.Parameters.AddWithValue("@PersNr", If(strBuchungsDaten(1), ""))
                Using readerGetRAZ As SqlDataReader = commandGetRAZ.ExecuteReader
                    While readerGetRAZ.Read
                        TeBloRAZ.Text = readerGetRAZ.Item("Von_Uhrzeit") & " - " & readerGetRAZ.Item("Bis_Uhrzeit")
                    End While
                End Using
            End Using

            ' Lists the person's entries for the date and current client, keeping rows whose
            ' Besonderheiten is NULL (treated as 0) and dropping those with 7. Pause is
            ' returnDeciStd(von, bis) minus Std, rounded to two places, e.g. 8.5 − 8 = 0.5. The
            ' correction subquery attaches a log text only where a correction's new time equals
            ' the entry's start time on the same day.
            strSQL = "
            SELECT [tbl Nachk Personal].[Blatt Nr], [tbl Nachk Personal].ID, [tbl Nachk Personal].Name, CONCAT([tbl Personaldaten].Name,', ', [tbl Personaldaten].Vorname) AS VorNachname,
	        tblFehlzeiten.Kurzbez AS Fehlz, CONVERT(NVARCHAR(5),dbo.[tbl Nachk Personal].von,108) AS Von, CONVERT(NVARCHAR(5),dbo.[tbl Nachk Personal].bis,108) AS Bis,
            [tbl Nachk Personal].Std, ROUND(dbo.returnDeciStd(von,bis) -[tbl Nachk Personal].Std,2) AS [Pause], CONVERT(NVARCHAR(10),dbo.[tbl Nachk Personal].oldvon,108) AS PZEVon,
            CONVERT(NVARCHAR(10),dbo.[tbl Nachk Personal].oldbis,108) AS PZEBis, KorrekturLog
            FROM dbo.[tbl Nachkalkulation]
            INNER JOIN dbo.[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
	        INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = [tbl Nachkalkulation].ClientID AND [tbl Personaldaten].[Pers Nr] = [tbl Nachk Personal].Name AND [tbl Personaldaten].Year = [tbl Nachkalkulation].Year
	        INNER JOIN  dbo.tblPersonaldetails ON tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.Year = [tbl Personaldaten].Year
	        INNER JOIN  dbo.[tbl Leistungsbereiche] ON [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year AND [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr AND [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID
	        LEFT JOIN dbo.tblFehlzeiten ON tblFehlzeiten.ClientID = [tbl Leistungsbereiche].ClientID AND dbo.tblFehlzeiten.FehlzeitenID = [tbl Leistungsbereiche].Besonderheiten
	        LEFT JOIN (SELECT CAST(tblPZEKorrektur.NewDateTime AS DATE) AS PZEKorrekturDatum, tblPersonaldetails.[Pers Nr], tblPersonaldetails.ClientID, tblPZEKorrektur.OldKennung, tblPZEKorrektur.OldDateTime, tblPZEKorrektur.NewDateTime
			,CONCAT('Korrigiert von ', tblPZEKorrektur.ChangeUser, ' am ', FORMAT(tblPZEKorrektur.ChangeTime,'dd.MM.yyyy HH:mm:ss'), ' von urspünglich ', FORMAT(tblPZEKorrektur.OldDateTime,'dd.MM.yyyy HH:mm:ss'), ' zu neu ', FORMAT(tblPZEKorrektur.NewDateTime,'dd.MM.yyyy HH:mm:ss'),'!') AS KorrekturLog
			FROM dbo.tblPZEKorrektur INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.Transponder = tblPZEKorrektur.Transponder AND tblPersonaldetails.Year = YEAR(tblPZEKorrektur.NewDateTime)) AS PZE_Korrektur 
			ON PZE_Korrektur.ClientID = [tbl Nachkalkulation].ClientID 
			AND [tbl Nachk Personal].Name = PZE_Korrektur.[Pers Nr] 
			AND CAST([tbl Nachkalkulation].Datum AS DATE) = PZE_Korrektur.PZEKorrekturDatum
			AND CAST(PZE_Korrektur.NewDateTime AS TIME) = CAST(dbo.[tbl Nachk Personal].von AS TIME) 
            WHERE [tbl Nachkalkulation].ClientID = " & lngActClientID & " AND [tbl Nachkalkulation].Datum = @Datum AND [tbl Nachk Personal].[Name]=@PersNr AND ISNULL([tbl Leistungsbereiche].Besonderheiten,0) <>7
            ORDER BY [tbl Personaldaten].Name, [tbl Personaldaten].Vorname"

            Using Command As New SqlClient.SqlCommand(strSQL, ActSQLConnection)
                Command.Parameters.AddWithValue("@Datum", If(FormatDateToSQLDate(defContenctDate), ""))
                Command.Parameters.AddWithValue("@PersNr", If(strBuchungsDaten(1), ""))
                Using Reader As SqlDataReader = Command.ExecuteReader
                    While Reader.Read

                        Dim H As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0)}
                        ' Tag layout is BlattNr|Von|Bis|Date|ID|Name; btnSave_Click reads parts 0,
                        ' 3, 4 and 5 by position, so the order must not change.
                        H.Tag = Reader.Item("Blatt Nr") & "|" & Reader.Item("Von") & "|" & Reader.Item("Bis") & "|" & FormatDateToSQLDate(defContenctDate) & "|" & Reader.Item("ID") & "|" & Reader.Item("Name")

                        ' Child order of H matters: start panel at 0 and end panel at 1, each with
                        ' its time picker at child 1, which is where btnSave_Click looks for them.
                        Dim SPVon As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(10), .Width = 90}
                        Dim TBTVon As New UC_TextblockTitle With {.UC_Text = "Von"}
                        Dim UC_TPVon As New UC_TimePicker With {.UC_CheckChanges = False}
                        ' The picker is seeded with the "HH:mm" string from CONVERT(..., 108);
                        ' change checking is off so loading does not count as an edit.
                        UC_TPVon.Content.children(0).selecteddatetime = Reader.Item("Von")
                        SPVon.Children.Add(TBTVon)
                        SPVon.Children.Add(UC_TPVon)
                        H.Children.Add(SPVon)

                        Dim SPBis As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(10), .Width = 90}
                        Dim TBTBis As New UC_TextblockTitle With {.UC_Text = "Bis"}
                        Dim UC_TPBis As New UC_TimePicker With {.UC_CheckChanges = False}
                        UC_TPBis.Content.children(0).selecteddatetime = Reader.Item("Bis")
                        SPBis.Children.Add(TBTBis)
                        SPBis.Children.Add(UC_TPBis)
                        H.Children.Add(SPBis)

                        Dim SPPause As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(10), .Width = 90}
                        Dim TBTPause As New UC_TextblockTitle With {.UC_Text = "Pause"}
                        ' Pause is limited to 0 to 10 in steps of 1.
                        Dim UC_TBUDPause As New UC_TextboxNumericUpDown With {.UC_Value = Reader.Item("Pause"), .UC_CheckChanges = False, .UC_ValueMaximum = 10, .UC_Interval = 1, .UC_ValueMinimum = 0}
                        SPPause.Children.Add(TBTPause)
                        SPPause.Children.Add(UC_TBUDPause)
                        H.Children.Add(SPPause)

                        Dim SPStunden As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(10), .Width = 90}
                        Dim TBTStunden As New UC_TextblockTitle With {.UC_Text = "Stunden"}
                        Dim UC_TBL As New UC_TextboxLabel
                        ' Shows the stored Std value; it is not edited here.
                        UC_TBL.Content.children(0).Text = Reader.Item("Std")
                        SPStunden.Children.Add(TBTStunden)
                        SPStunden.Children.Add(UC_TBL)
                        H.Children.Add(SPStunden)

                        ' FindResource throws if the style key is not in the application
                        ' resources.
                        Dim btn As New Button With {.Style = CType(Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header"), Style), .VerticalContentAlignment = VerticalAlignment.Center}
                        btn.Content = New TextBlock With {.Text = "X", .Margin = New Thickness(0, 14, 0, 0), .TextAlignment = TextAlignment.Center, .VerticalAlignment = VerticalAlignment.Center, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Red}

                        H.Children.Add(btn)
                        SPMain.Children.Add(H)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Releases the lock screen for the current module and this page's source; btnSave_Click also
    ''' calls it to leave the page after saving.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Recolours the control through SetMTCForecolor on every selection change.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As Syncfusion.UI.Xaml.Grid.SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Shows or hides the loading overlay.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean)
        If Show Then
            brdLoading.Visibility = Visibility.Visible
            ' Four short sleeps with message pumping (about 20 ms) let the overlay render before
            ' the caller blocks the UI thread.
            For i As Integer = 0 To 3
                System.Threading.Thread.Sleep(5) : System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Writes each row panel's start and end times back, recomputes the entry's hours, runs the
    ''' sheet and day calculations, then reloads the planner.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim MainObject As UC_PlanerGrid = DicMainPages(lngActDBObjectID).getUC_Planer
        '**************************************************************** Reguläre Buchung ****************************************************************
        '--------------------------------------------------------------------------------------------------------------------------------------------------------

        Using ActSQLConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Every child of SPMain is taken to be a row panel built in Page_Initialized; the
            ' casts below depend on that layout.
            For i As Integer = 0 To SPMain.Children.Count - 1 Step 1
                Dim SP As StackPanel = SPMain.Children(i)
                Dim VonChangedTime As String = CType(CType(CType(SP.Children(0), StackPanel).Children(1), UC_TimePicker).Content.children(0).selecteddatetime, String)
                Dim BisChangedTime As String = CType(CType(CType(SP.Children(1), StackPanel).Children(1), UC_TimePicker).Content.children(0).selecteddatetime, String)

                ' Sheet number, date, entry ID and personnel number come from the Tag, not from
                ' the controls.
                Dim strBlattNr As String = Split(CType(SP.Tag, String), "|")(0)
                ' The time is prefixed with the base date 18991230, so von and bis store a time of
                ' day on that fixed date rather than on the booking date.
                Dim strVon As String = "18991230 " & VonChangedTime & ".000"
                Dim strBis As String = "18991230 " & BisChangedTime & ".000"
                Dim strDatum As String = Split(CType(SP.Tag, String), "|")(3)
                Dim strID As Long = Split(CType(SP.Tag, String), "|")(4)

                Dim strPersNr As String = Split(CType(SP.Tag, String), "|")(5)

                Dim datVon As Date = CType(VonChangedTime, Date)
                ' Hours are recomputed as end minus start in decimal hours; the Pause field is not
                ' part of this calculation.
                Dim persStd As Double = GetValues.GetDeziStunden(CType(BisChangedTime, Date) - datVon, 4)

                ' The comma replacement keeps the number a valid SQL literal under a decimal-comma
                ' culture, e.g. 7,5 becomes 7.5; quotes in the time strings are doubled.
                ExecuteSQLString(" UPDATE [dbo].[tbl Nachk Personal]
                SET von = '" + Replace(strVon, "'", "''") + "' , bis = '" + Replace(strBis, "'", "''") + "' ,[tbl Nachk Personal].Std = " & Replace(persStd, ",", ".") & "
                FROM dbo.[tbl Nachk Personal]
                WHERE [tbl Nachk Personal].ID = " & strID & "", ActSQLConnection, 0, Nothing)
                ' Runs after the row update, so the sheet procedure works with the new times.
                ExecuteSQLString("EXECUTE [dbo].[updateNachkEntry] @PARintBlattNr = " & strBlattNr & "", ActSQLConnection, 0, Nothing)
                ' Recalculates the person's day for the current client once the entry and sheet
                ' are updated.
                ExecuteSQLString("EXECUTE [dbo].[Lohn_TagBerechnen] @strPersNR ='" & Replace(strPersNr, "'", "''") & "', @dateDatum ='" & Replace(strDatum, "'", "''") & "', @intClientID = " & lngActClientID & "", ActSQLConnection, 0, Nothing)
            Next
        End Using

        'Dictionary löschen und Daten neu heraussuchen
        MainObject.ResetDicBuchungen()

        ' The dictionary is reset first, so reloading rebuilds the planner and DicBuchungen from
        ' the saved values; LoadData adds a row per person, so the grid's rows are cleared before.
        MainObject.GetPlanerDT.Rows.Clear()
        ' Rebuilds the grid and DicBuchungen from the database, which now holds the saved values.
        MainObject.LoadData(Nothing)
        MainObject.SetInfo()

        ' Leaves the page the same way as cancelling.
        Abort(Nothing, Nothing)
    End Sub
End Class
