' ReloadCache rebuilds the lookup dictionaries behind the planning grid over one SQL connection.
' It loads column visibility and width settings stored per client, user and object, public and
' school holidays, birthdays and jubilees, type colors that depend on lngActDBObjectID, per-day
' calendar data and personnel names, then calls ResetDicBuchungen. The remaining methods use that
' cached state: MarkCells extends a cell selection across a date range picked in a popup, and
' SetBirthdayOrJubileeAfterBooking reapplies birthday and jubilee markers to a booked cell. The
' border methods place highlight lines over the grid, and the click handlers open other pages
' through SwitchLockScreen. Because ReloadCache clears every dictionary first, it must run before
' the other methods read them.
Imports MahApps.Metro.IconPacks
Imports MahApps.Metro.Controls
Imports System.Security.Cryptography
Imports Syncfusion.Windows.Tools.Controls
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.Grid
Imports System.Windows.Threading
Imports System.Text.RegularExpressions
Imports System.Runtime.Remoting
Imports ValtaRel.Mod_Global
Imports System.Net.Mail
Imports cyneren.base
Imports System.Windows
Imports System.Windows.Controls
Imports Syncfusion.UI.Xaml.TreeGrid
Imports Syncfusion.UI.Xaml.Grid.Helpers
Imports System.Data

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Each query fills its own dictionary and duplicate keys are mostly filtered with TryGetValue,
    ''' so the first row read for a key wins. Every reader is closed by its Using block before the
    ''' next command runs on the shared connection.
    ''' </summary>
    Public Sub ReloadCache()
        Dim lngBirthdayCount As Long = 0
        ' Clearing first is required because Dictionary.Add throws on an existing key, so a second
        ' reload would fail at its first Add without it.
        DicFehlzeiten.Clear()
        DicBGColors_Fehlzeiten.Clear()
        DicBGColors_Arbeitszeiten.Clear()
        DicBGColors_Rahmenarbeitszeiten.Clear()
        DicBGColors_Schichten.Clear()
        DicBGColors_Anträge.Clear()

        DicDates.Clear()
        DicBuchungen.Clear()

        DicSpalten.Clear()
        DicFireDays.Clear()
        DicHolidays.Clear()
        DicPersonal.Clear()
        DicBirthdays.Clear()
        DicJubilees.Clear()

        DicColumnWidths.Clear()
        DicVisibleTyps.Clear()
        ' Reset because both the stored-settings branch and the default branch below count visible
        ' columns into it.
        ByteVisibleSpalten = 0
        Dim strSQL As String

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Only the first stored value is used, in the form "Name=True|Kolonne=False|..." where
            ' each pair is split on "=". For example, "Name=True|Kolonne=False" adds Name→True and
            ' Kolonne→False and raises ByteVisibleSpalten to 1.
            Dim StrList As List(Of String) = Functions.GetFieldValue("Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", SQLConnection)
            If StrList.Count > 0 Then 'Verfügbare Spalten checken
                For i = 0 To Strings.Split(StrList(0), "|").Count - 1
                    Dim ColName As String = Strings.Split(Strings.Split(StrList(0), "|")(i), "=")(0)
                    ' The default branch stores "1" or "0", and VB's string-to-Boolean conversion
                    ' turns "1" into True and "0" into False, so both stored formats load.
                    Dim ColVisible As Boolean = Strings.Split(Strings.Split(StrList(0), "|")(i), "=")(1)
                    ' Column names must be unique in the stored string, since Add throws on a
                    ' repeated key.
                    DicSpalten.Add(ColName, ColVisible)
                    If ColVisible = True Then
                        ByteVisibleSpalten += 1
                    End If
                Next
            Else
                'Noch nicht definiert, dann default-Konfiguration speichern
                Dim strDestination As String = ""
                ' With no stored setting, the default is built from the DataTable's own columns,
                ' using only the part of each name before a "|".
                For i = 0 To Planer_DT_Grid.Columns.Count - 1
                    Dim ColVisible As Byte = 0
                    Dim NewColName As String = Strings.Split(Planer_DT_Grid.Columns(i).ColumnName, "|")(0)
                    ' Day columns have numeric names in ddMMyyyy form (for example "15032024", as
                    ' MarkCells parses them), so only the fixed descriptive columns enter the
                    ' setting.
                    If IsNumeric(NewColName) = False Then 'Spalten mit Tagesdatum ausklammern
                        If NewColName = "Name" Or
                            NewColName = "Kolonne" Or
                            NewColName = "Betriebszweig" Or
                            NewColName = "UTage_Max" Or
                            NewColName = "KTage_Jahr" Then
                            ColVisible = 1
                            ByteVisibleSpalten += 1
                        Else
                            ColVisible = 0
                        End If
                        ' Concatenating the Byte writes 1 or 0, giving for example
                        ' "Name=1|Kolonne=1|Abteilung=0|".
                        strDestination &= NewColName & "=" & ColVisible & "|"
                        DicSpalten.Add(NewColName, ColVisible)
                    End If
                Next
                ' Drops the trailing "|" that the loop leaves after the last pair.
                strDestination = Left(strDestination, Len(strDestination) - 1)
                ' Saving the default means the next reload takes the stored-settings branch above.
                Functions.SetFieldValue("Planer_Spaltenreihenfolge", strDestination, lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", SQLConnection)
            End If

            'Spaltenreihenfolge umsetzen
            SetSpaltenReihenfolge(Planer_DT_Grid, Planer_DT_Grid2)

            ' Widths use the same "Name=Value|..." format. Zero or negative widths become 120, so
            ' "Name=0|Kolonne=85" yields Name 120 and Kolonne 85, and the first entry for a
            ' repeated name is kept.
            Dim StrColWidthList As List(Of String) = Functions.GetFieldValue("Planer_Spaltenbreiten", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", SQLConnection)
            If StrColWidthList.Count > 0 Then 'Verfügbare Spalten checken
                For i As Integer = 0 To Strings.Split(StrColWidthList(0), "|").Count - 1
                    Dim ColName As String = Strings.Split(Strings.Split(StrColWidthList(0), "|")(i), "=")(0)
                    Dim ColWidth As Double = Strings.Split(Strings.Split(StrColWidthList(0), "|")(i), "=")(1)
                    If ColWidth <= 0 Then ColWidth = 120
                    Dim valueR As Double = 0
                    If Not DicColumnWidths.TryGetValue(ColName, valueR) Then
                        DicColumnWidths.Add(ColName, ColWidth)
                    End If
                Next
            End If

            '7) Feiertage
            strSQL = "SELECT tblKalenderdetails.Date, tblKalenderdetails.Feiertag
            From tblKalenderdetails
            WHERE (((tblKalenderdetails.KWYear)=@Year Or (tblKalenderdetails.KWYear)=@PrevYear))
            GROUP BY tblKalenderdetails.Date, tblKalenderdetails.Feiertag"
            ' Public holidays for the planning year and the year before, matched on KWYear. GROUP
            ' BY collapses repeated date and name pairs, and rows with a NULL Feiertag are
            ' skipped, so DicFireDays holds only dates that carry a holiday name.
            Using myCommand As New SqlCommand(strSQL, SQLConnection)
                myCommand.Parameters.AddWithValue("@Year", lngYear)
                myCommand.Parameters.AddWithValue("@PrevYear", lngYear - 1)
                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                    While myReader.Read()
                        Dim valueR As String = Nothing
                        If Not DicFireDays.TryGetValue(CDate(myReader("Date")), valueR) Then
                            If Not IsDBNull(myReader("Feiertag")) Then
                                DicFireDays.Add(CDate(myReader("Date")), CStr(myReader("Feiertag")))
                            End If
                        End If
                    End While
                End Using
            End Using

            '8) Ferien
            strSQL = "SELECT Ferien, FerienVon, FerienBis
            FROM tblHolidayCalendar
            WHERE (Bundesland = @Bundesland) AND (YEAR(FerienVon) = @NextYear OR YEAR(FerienVon) = @Year OR YEAR(FerienVon) = @PrevYear) AND (YEAR(FerienBis) = @NextYear OR YEAR(FerienBis) = @Year OR YEAR(FerienBis) = @PrevYear)"
            ' School holidays for the client's federal state. Both the start and the end must fall
            ' in the previous, current or next year, and each range is expanded into one entry per
            ' day.
            Using myCommand As New SqlCommand(strSQL, SQLConnection)
                myCommand.Parameters.AddWithValue("@Bundesland", strActClientBundesland)
                myCommand.Parameters.AddWithValue("@Year", lngYear)
                myCommand.Parameters.AddWithValue("@PrevYear", lngYear - 1)
                myCommand.Parameters.AddWithValue("@NextYear", lngYear + 1)
                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                    While (myReader.Read())
                        Dim FerienVon As Date = CDate(myReader("FerienVon"))
                        Dim FerienBis As Date = CDate(myReader("FerienBis"))
                        Dim diff As TimeSpan = FerienBis - FerienVon
                        ' TotalDays is a Double rounded into a Long. FerienVon 01.07.2024 to
                        ' FerienBis 05.07.2024 gives 4, so j runs 0 to 4 and adds five days.
                        Dim days As Long = diff.TotalDays
                        For j = 0 To days
                            Dim NewDate = FerienVon.AddDays(j)
                            ' When time parts make TotalDays round up, the last j would pass
                            ' FerienBis, and this check drops that extra day.
                            If NewDate <= FerienBis Then
                                Dim valueR As String = Nothing
                                ' Where two ranges overlap, the name of the range read first stays
                                ' on the shared days.
                                If Not DicHolidays.TryGetValue(NewDate, valueR) Then
                                    DicHolidays.Add(NewDate, CStr(myReader("Ferien")))
                                End If
                            End If
                        Next
                    End While
                End Using
            End Using

            'Abfrage der Geburtstage und Jubiläen
            If lngActDBObjectID <> 0 Then
                'Abfrage der Geburtstage
                strSQL = "SELECT tblPersonaldetails.[Pers Nr], CAST(DATEADD(YEAR, CAST(@Year - YEAR(tblPersonaldetails.Geburtstag) AS INT), tblPersonaldetails.Geburtstag) AS DATE) AS Datum,tblPersonaldetails.Geburtstag, [Year] - YEAR([Geburtstag]) AS [Alter]
                FROM dbo.tblPersonaldetails
                WHERE tblPersonaldetails.Year = @Year AND tblPersonaldetails.ClientID = @ClientID AND tblPersonaldetails.Geburtstag IS NOT NULL"
                ' Moves each birthday into the planning year; 29 February falls on 28 February in
                ' other years, e.g. 1980-03-15 with year 2024 gives 15.03.2024 and Alter
                ' 44.
                Using cmd As New SqlCommand(strSQL, SQLConnection)
                    ' The WHERE clause forces the table's Year column to equal @Year, so Alter is
                    ' the age reached in the planning year.
                    cmd.Parameters.AddWithValue("@Year", lngYear)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        ' An error while reading ends the loop but keeps the birthdays already
                        ' added, and the reload goes on with the jubilees.
                        Try
                            While rd.Read
                                Dim valueR As String = Nothing
                                ' The key joins the date text and the personnel number.
                                ' SetBirthdayOrJubileeAfterBooking looks keys up as
                                ' dd.MM.yyyy_PersNr, so the two match only when the date converts
                                ' to that text.
                                If Not DicBirthdays.TryGetValue(rd("Datum") & "_" & rd("Pers Nr"), valueR) Then
                                    ' The value packs number and age as "PersNr|Alter", for
                                    ' example "123|44".
                                    DicBirthdays.Add(rd("Datum") & "_" & rd("Pers Nr"), rd("Pers Nr") & "|" & rd("Alter"))
                                    lngBirthdayCount += 1
                                End If

                            End While
                        Catch ex As Exception

                        End Try

                    End Using
                End Using

                'Abfrage der Jubiläen
                strSQL = "SELECT tblPersonaldetails.[Pers Nr], CAST(DATEADD(YEAR, CAST(@Year - YEAR([beschäftigt seit]) AS INT), [beschäftigt seit]) AS DATE) AS Datum, tblPersonaldetails.[beschäftigt seit], @Year - YEAR([beschäftigt seit]) AS [Jubiläum]
                FROM dbo.tblPersonaldetails
                WHERE (Year = @Year) AND (ClientID = @ClientID) AND ([beschäftigt seit] IS NOT NULL) AND (@Year - YEAR([beschäftigt seit]) > 0)"
                ' Employment start dates are moved into the planning year, and only rows at least
                ' one year after the start are kept. A start of 01.06.2019 with year 2024 gives
                ' Datum 01.06.2024 and Jubiläum 5, stored as "PersNr|5".
                Using cmd As New SqlCommand(strSQL, SQLConnection)
                    cmd.Parameters.AddWithValue("@Year", lngYear)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        Try
                            While reader.Read
                                ' The date is read as text so the key has the same form as the
                                ' birthday keys and is found by the same lookup.
                                Dim Datum As String = CStr(reader("Datum"))
                                Dim PersNr As String = CStr(reader("Pers Nr"))
                                Dim Jub As String = CStr(reader("Jubiläum"))
                                Dim valueR As String = Nothing
                                If Not DicJubilees.TryGetValue(Datum & "_" & PersNr, valueR) Then
                                    DicJubilees.Add(Datum & "_" & PersNr, PersNr & "|" & Jub)
                                End If
                            End While
                        Catch ex As Exception

                        End Try

                    End Using
                End Using

            End If


            ' Only one of the three type branches (77, 121, 130) can match, so DicVisibleTyps is
            ' filled from a single type table per reload. Here DicFehlzeiten maps short name to id
            ' and DicVisibleTyps maps id to short name, and neither is guarded, so short names and
            ' ids must be unique per client.
            If lngActDBObjectID = 77 Then
                '8) Fehlzeiten
                strSQL = "SELECT Kurzbez,FehlzeitenID  FROM tblFehlzeiten WHERE ClientID=@ClientID"
                Using myCommand As New SqlCommand(strSQL, SQLConnection)
                    myCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            DicFehlzeiten.Add(CStr(myReader("Kurzbez")), CLng(myReader("FehlzeitenID")))
                            DicVisibleTyps.Add(CLng(myReader("FehlzeitenID")), CStr(myReader("Kurzbez")))
                        End While
                    End Using
                End Using

                '9) Hintergrundfarben für Fehlzeiten
                strSQL = "SELECT Kurzbez,Kurzbez,HexFarbe FROM tblFehlzeiten WHERE ClientID=@ClientID"
                ' Colors are keyed by short name, and a NULL HexFarbe gets a fixed fallback color
                ' string so every absence type has an entry.
                Using myCommand As New SqlCommand(strSQL, SQLConnection)
                    myCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            DicBGColors_Fehlzeiten.Add(CStr(myReader("Kurzbez")), CStr(If(Not IsDBNull(myReader("HexFarbe")), myReader("HexFarbe"), "#8e8e93")))
                        End While
                    End Using
                End Using
            End If

            ' Work-time type colors are keyed by TypID. The TryGetValue guard keeps the first row
            ' per id and keeps DicVisibleTyps from receiving a duplicate id.
            If lngActDBObjectID = 121 Then
                '10) Hintergrundfarben für Tätigkeitstypen
                strSQL = "SELECT TypID,Typ,HexFarbe  FROM tblArbeitszeitTyp WHERE ClientID=@ClientID"
                Using myCommand As New SqlCommand(strSQL, SQLConnection)
                    myCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            Dim valueR As String = Nothing
                            If Not DicBGColors_Arbeitszeiten.TryGetValue(CLng(myReader("TypID")), valueR) Then
                                DicBGColors_Arbeitszeiten.Add(CLng(myReader("TypID")), CStr(If(Not IsDBNull(myReader("HexFarbe")), myReader("HexFarbe"), "#8e8e93")))
                                DicVisibleTyps.Add(CLng(myReader("TypID")), CStr(myReader("Typ")))

                            End If
                        End While
                    End Using
                End Using
            End If

            ' Same pattern for frame-time types, with NULL colors again replaced by the fixed
            ' fallback.
            If lngActDBObjectID = 130 Then
                '11) Hintergrundfarben für Rahmenzeittypen
                strSQL = "SELECT TypID, Typ, HexFarbe  FROM tblRahmenZeitTyp WHERE ClientID=@ClientID"
                Using myCommand As New SqlCommand(strSQL, SQLConnection)
                    myCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            Dim valueR As String = Nothing
                            If Not DicBGColors_Rahmenarbeitszeiten.TryGetValue(CLng(myReader("TypID")), valueR) Then
                                DicBGColors_Rahmenarbeitszeiten.Add(CLng(myReader("TypID")), CStr(If(Not IsDBNull(myReader("HexFarbe")), myReader("HexFarbe"), "#8e8e93")))
                                DicVisibleTyps.Add(CLng(myReader("TypID")), CStr(myReader("Typ")))

                            End If
                        End While
                    End Using
                End Using
            End If

            '12)Datumswerte prüfen

            '------------------------------------------------
            'Abfrage der Tage und Abspeichern in Dictionary
            '------------------------------------------------
            strSQL = "SELECT * FROM tblKalenderdetails WHERE Year([Date]) = @Year"
            ' Each date maps to a list in fixed positions: 0 KW, 1 DayName, 2 Month, 3 Feiertag or
            ' "", 4 KWYear, 5 Quarter, 6 MonthName. Readers index by position, so the order must
            ' not change, and each date may appear only once because Add is not guarded.
            Using myCommand As New SqlCommand(strSQL, SQLConnection)
                myCommand.Parameters.AddWithValue("@Year", lngYear)
                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                    While (myReader.Read())
                        Dim valueList As New List(Of String)
                        valueList.Add(CStr(myReader("KW")))
                        valueList.Add(CStr(myReader("DayName")))
                        valueList.Add(CStr(myReader("Month")))
                        valueList.Add(If(Not IsDBNull(myReader("Feiertag")), myReader("Feiertag").ToString, ""))
                        valueList.Add(CStr(myReader("KWYear")))
                        valueList.Add(CStr(myReader("Quarter")))
                        valueList.Add(CStr(myReader("MonthName")))
                        DicDates.Add(CDate(myReader("Date")), valueList)
                    End While
                End Using
            End Using

            ' The view name comes from the view model and is built into the SQL text. A NULL
            ' PersNr or Name becomes "", and only the first name for each number is kept.
            Dim strView As String = Planer_ViewModel.strPlanerGridSource
            strSQL = "SELECT PersNr, [Name] FROM " & strView & ""
            Using myCommand As New SqlCommand(strSQL, SQLConnection)
                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                    While (myReader.Read())
                        Dim PersNr As String = CStr(If(Not IsDBNull(myReader("PersNr")), myReader("PersNr"), ""))
                        Dim valueR As String = Nothing
                        If Not DicPersonal.TryGetValue(PersNr, valueR) Then
                            DicPersonal.Add(CStr(PersNr), CStr(If(Not IsDBNull(myReader("Name")), myReader("Name"), "")))
                        End If
                    End While
                End Using
            End Using
            ' Runs last and inside the Using block, after all other dictionaries are rebuilt and
            ' while the connection is still open.
            ResetDicBuchungen()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the dictionary itself rather than a copy, so a caller sees the contents left by the
    ''' latest ReloadCache and any change it makes affects this control.
    ''' </summary>
    Public Function GetDicPersonal() As Dictionary(Of String, String)
        Return DicPersonal
    End Function

    ''' <summary>
    ''' Reacts only to the menu item headed "Zeitraum markieren". The first selected cell's column
    ''' name, in ddMMyyyy form, is passed as the start date through strActOpenArgs, so column
    ''' "15032024" becomes 15.03.2024.
    ''' </summary>
    Private Sub MarkCells(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'Clear Selection
        Me.DGMain.SelectedItems.Clear()
        If e.OriginalSource.header = "Zeitraum markieren" Then
            strActOpenArgs = "Zeitraum markieren|" & CDate(Date.ParseExact(DGMain.GetSelectedCells(0).Column.MappingName, "ddMMyyyy", Nothing))
            'Show Replace Popup Window
            Dim result As List(Of String) = LoadInputWindow(New SubPage_Planer_VonBisDate(), False)
            If Not IsNothing(result) Then
                'Give result from the window back to the grid
                Dim strStartCol As Integer = GetColumnIndex(Replace(result(0), ".", ""))
                Dim strEndCol As Integer = GetColumnIndex(Replace(result(1), ".", ""))
                intActColumnIndex = strStartCol
                Dim dicRows As New List(Of Long)
                ' Collects each data row touched by a day column once, since several selected
                ' cells can share a row.
                For i As Integer = 0 To DGMain.GetSelectedCells().Count - 1
                    Dim cell As GridCellInfo = DGMain.GetSelectedCells(i)
                    If IsNumeric(cell.Column.MappingName) AndAlso cell.IsDataRowCell Then
                        Dim rowIndex = GridIndexResolver.ResolveToRowIndex(DGMain, cell.RowData)
                        If Not dicRows.Contains(rowIndex) Then
                            dicRows.Add(rowIndex)
                        End If
                    End If
                Next

                For indexR As Integer = 0 To dicRows.Count - 1
                    ' The shared row and column index fields are updated inside the loop and
                    ' afterwards point at the last row and the start column.
                    intActRowIndex = CInt(dicRows(indexR))
                    intActColumnIndex = strStartCol
                    For indexC As Integer = strStartCol To strEndCol
                        Dim Row As Object = SelectionHelper.GetRecordAtRowIndex(DGMain, intActRowIndex)
                        Dim Col As GridColumn = DGMain.Columns(indexC)
                        ' Row indexes that resolve to no record are skipped, and only rows with a
                        ' record get cells selected from the start column to the end column.
                        If Not IsNothing(Row) Then
                            DGMain.SelectCell(Row, Col, True)
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A column key such as "15032024_123" is rewritten to "15.03.2024_123", the key form used by
    ''' DicBirthdays and DicJubilees. Left gives "15", Left(Mid(...,3),2) gives "03" and Right gives
    ''' "2024".
    ''' </summary>
    Private Sub SetBirthdayOrJubileeAfterBooking(ColName As String, RowIndex As Integer, ColumnIndex As Integer, boolDelete As Boolean)
        Dim strDatum As String = Strings.Split(ColName, "_")(0)
        Dim strPersNr As String = Strings.Split(ColName, "_")(1)
        Dim strTag As String = Left(strDatum, 2)
        ColName = strTag & "." & Left(Mid(strDatum, 3), 2) & "." & Right(strDatum, 4) & "_" & strPersNr
        Dim valueR As String = Nothing
        If DicBirthdays.TryGetValue(ColName, valueR) Then
            'Geburtstag (negativer Wert)
            Dim Err_msg As String = CheckAndSetBirthdayOrJubilee(-1, ColName, Me.Planer_DT_Grid.Columns(ColumnIndex), Me.Planer_DT_Grid.Rows(RowIndex), Me.Planer_DT_Grid.Rows(RowIndex)(ColumnIndex), DicBirthdays)
            ' A non-empty result replaces the cell value, and an empty one leaves the booking
            ' untouched.
            If Len(Err_msg) > 0 Then
                Me.Planer_DT_Grid.Rows(RowIndex)(ColumnIndex) = Err_msg
            End If
        End If
        ' Runs after the birthday check, so when a date is both, a jubilee message overwrites the
        ' birthday one.
        If DicJubilees.TryGetValue(ColName, valueR) Then
            'Jubiläum (negativer Wert)
            Dim Err_msg As String = CheckAndSetBirthdayOrJubilee(-2, ColName, Me.Planer_DT_Grid.Columns(ColumnIndex), Me.Planer_DT_Grid.Rows(RowIndex), Me.Planer_DT_Grid.Rows(RowIndex)(ColumnIndex), DicJubilees)
            If Len(Err_msg) > 0 Then
                Me.Planer_DT_Grid.Rows(RowIndex)(ColumnIndex) = Err_msg
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the vertical border at the right edge of the fixed columns and centers btnOptional on
    ''' it by subtracting half its width. With intFixColumnWidths 400 and a 30-pixel button, the
    ''' button's left margin is 385, and nothing moves when the width is 0 or less.
    ''' </summary>
    Private Sub setBorders_Vertical()
        If intFixColumnWidths > 0 Then
            Me.BrdVertical.Margin = New Thickness(intFixColumnWidths, 0, 0, 16)
            Me.btnOptional.Margin = New Thickness(intFixColumnWidths - (Me.btnOptional.ActualWidth / 2), 82.5, 0, 16)
            ' A z-index of 1 keeps the button drawn above the border and grid it overlaps.
            Panel.SetZIndex(Me.btnOptional, 1)
        End If
    End Sub

    ''' <summary>
    ''' The horizontal border follows the last data row among the selected cells, and if none of
    ''' them is a data row, selectedRow stays 0.
    ''' </summary>
    Private Sub SetBorders_All()
        setBorders_Vertical()
        Dim selectedRow As Integer
        If Me.DGMain.GetSelectedCells().Count > 0 Then
            For i As Integer = 0 To Me.DGMain.GetSelectedCells().Count - 1
                Dim cell As GridCellInfo = Me.DGMain.GetSelectedCells(i)
                If cell.IsDataRowCell Then
                    selectedRow = GridIndexResolver.ResolveToRowIndex(Me.DGMain, cell.RowData)
                End If
            Next
            ' For example, a header height of 40, row 5 and a row height of 25 give 40 + 125 + 3.5
            ' = 168.5, which CInt rounds to even, giving 168.
            Dim intTop As Integer = CInt(Sizes_ColHeaderHeight + (selectedRow * Sizes_ColHeight) + 3.5)
            Me.BrdHorizontal.Margin = New Thickness(0, intTop - Me.DGMain_ScrollView.VerticalOffset, 0, 0)
            ' Subtracting the scroll offset keeps the line on the row, and it is hidden once it
            ' would sit less than 100 pixels from the top.
            If intTop - Me.DGMain_ScrollView.VerticalOffset < 100 Then
                Me.BrdHorizontal.Visibility = Visibility.Collapsed
            Else
                Me.BrdHorizontal.Visibility = Visibility.Visible
            End If
        Else
            Me.BrdHorizontal.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Each of these handlers hands SwitchLockScreen the current module and a fixed page path, with
    ''' True as the third argument.
    ''' </summary>
    Private Sub Zeiterfassung_Wochensummen_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Zeiterfassung/SubPage_Zeiterfassung_Wochensummen.xaml", True)
    End Sub

    Private Sub Zeiterfassung_Tagesansicht_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Zeiterfassung/SubPage_Zeiterfassung_Tagesansicht.xaml", True)
    End Sub

    Private Sub Zeiterfassung_Korrektur_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Zeiterfassung/SubPage_Zeiterfassung_Korrektur.xaml", True)
    End Sub

    ''' <summary>
    ''' The two shared fields are set before the switch so they are already in place when
    ''' SwitchLockScreen loads the generic table editor.
    ''' </summary>
    Private Sub EditFehlzeiten_Click(sender As Object, e As RoutedEventArgs)
        byteOldIndex = 0
        strActEditControl = "dynamic_fehlzeiten"
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml", True)
    End Sub

End Class
