' Supporting logic for the planner grid: colour upkeep for the type tables, Excel export of the
' planner table, read-only and framework-time checks, and grid event handlers. Each database
' routine here opens its own connection from the active server settings and filters by
' lngActClientID. Grid data lives in Planer_DT_Grid, whose cells can hold display text followed by
' "|" and an id, while DicSpalten records which columns are shown. Export, error clearing and
' sorting all read or write that table. SetCheckRZ has to run before CheckRAZ for the stored
' setting to apply, because CheckRAZ only reads boolAllowCheckRZ.
Imports System.Data.SqlClient
Imports ValtaRel.EnumClass
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Threading
Imports System.Windows.Media.Effects
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

#Region "Rest"
    ''' <summary>
    ''' Fills missing HexFarbe values in one of three type tables, chosen by lngActDBObjectID: 77
    ''' works on tblFehlzeiten, 121 on tblArbeitszeitTyp and 130 on tblRahmenZeitTyp. Any other id
    ''' leaves the database untouched. Only rows whose HexFarbe is Null are rewritten, so running it
    ''' again changes nothing once every row has a value.
    ''' </summary>
    Private Sub CheckEmptyColors()
        Dim strSQL As String

        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' For tblFehlzeiten a single bad value counts for all rows. A Null, or a value without
            ' "#", sets every HexFarbe of the client to Null, so the loop below recomputes the
            ' whole palette, not just the bad row.
            If lngActDBObjectID = 77 Then
                Dim boolResetColors As Boolean = False
                strSQL = "SELECT Hexfarbe 
                FROM tblFehlzeiten
                WHERE ClientID=" & lngActClientID & ""

                Using cmd As SqlCommand = New SqlCommand(strSQL, cnn)
                    Using rst As SqlDataReader = cmd.ExecuteReader()
                        While rst.Read
                            If IsDBNull(rst(0)) Then
                                boolResetColors = True
                                Exit While
                            End If
                            If InStr(CStr(rst(0)), "#") = 0 Then
                                boolResetColors = True
                                Exit While
                            End If
                        End While
                    End Using
                End Using

                If boolResetColors Then
                    strSQL = "UPDATE tblFehlzeiten SET Hexfarbe = Null WHERE ClientID=" & lngActClientID & ""
                    SQL.ExecuteSQLString(strSQL, cnn, 0, Nothing)
                End If

                strSQL = "SELECT FehlzeitenID, Fehlzeiten, Kurzbez, Farbe, HexFarbe
                FROM tblFehlzeiten
                WHERE (((ClientID)=" & lngActClientID & ") AND ((HexFarbe) Is Null))"

                Using cmdFehlzeiten As SqlCommand = New SqlCommand(strSQL, cnn)
                    Using rstFehlzeiten As SqlDataReader = cmdFehlzeiten.ExecuteReader()
                        While rstFehlzeiten.Read
                            Dim strHexColor As String = ""
                            Dim dicValues As Dictionary(Of String, String)
                            ' Known short codes get fixed theme colours (U green, K red, Ü orange
                            ' and so on). Any other code converts the stored Farbe number with
                            ' GetHexFromAccess. That path needs Farbe to be a non-null number,
                            ' because CLng fails on DBNull.
                            Select Case rstFehlzeiten("Kurzbez")
                                Case "U"
                                    strHexColor = clsThememanager.Default_Green.ToString
                                Case "K"
                                    strHexColor = clsThememanager.Default_Red.ToString
                                Case "Ü"
                                    strHexColor = Me.FindResource("Default_Orange").ToString
                                Case "DB"
                                    strHexColor = Me.FindResource("Default_Blue_Light").ToString
                                Case "DBO"
                                    strHexColor = Me.FindResource("Default_Brown").ToString
                                Case "KO"
                                    strHexColor = Me.FindResource("Default_Lila").ToString
                                Case Else
                                    strHexColor = cyneren.base.Colors.GetHexFromAccess(CInt(CLng(rstFehlzeiten("Farbe"))))
                            End Select
                            ' The value goes in already wrapped in single quotes, so UpdateTable
                            ' receives it as SQL literal text and not as a raw string.
                            dicValues = New Dictionary(Of String, String) From {{"HexFarbe", "'" & strHexColor & "'"}}
                            SQL.UpdateTable("tblFehlzeiten", "FehlzeitenID", CLng(rstFehlzeiten("FehlzeitenID")), "", dicValues, cnn)
                        End While
                    End Using
                End Using
            End If

            If lngActDBObjectID = 121 Then
                strSQL = "SELECT TypID, Typ, Farbe, HexFarbe
                FROM tblArbeitszeitTyp
                WHERE (((ClientID)=" & lngActClientID & ") AND ((HexFarbe) Is Null))"

                Using cmdArbeitszeit As SqlCommand = New SqlCommand(strSQL, cnn)
                    Using rstArbeitszeit As SqlDataReader = cmdArbeitszeit.ExecuteReader()
                        While rstArbeitszeit.Read
                            ' The working-time and framework-time tables have no short-code table,
                            ' so every missing colour comes straight from the Farbe number.
                            Dim strHexColor As String = cyneren.base.Colors.GetHexFromAccess(CInt(CLng(rstArbeitszeit("Farbe"))))
                            Dim dicValues As Dictionary(Of String, String) = New Dictionary(Of String, String) From {{"HexFarbe", "'" & strHexColor & "'"}}
                            SQL.UpdateTable("tblArbeitszeitTyp", "TypID", CLng(rstArbeitszeit("TypID")), "", dicValues, cnn)
                        End While
                    End Using
                End Using
            End If

            If lngActDBObjectID = 130 Then
                strSQL = "SELECT TypID, Typ, Farbe, HexFarbe
                FROM tblRahmenZeitTyp
                WHERE (((ClientID)=" & lngActClientID & ") AND ((HexFarbe) Is Null))"

                Using cmdRahmenzeit As SqlCommand = New SqlCommand(strSQL, cnn)
                    Using rstRahmenzeit As SqlDataReader = cmdRahmenzeit.ExecuteReader()
                        While rstRahmenzeit.Read
                            Dim strHexColor As String = cyneren.base.Colors.GetHexFromAccess(CInt(CLng(rstRahmenzeit("Farbe"))))
                            Dim dicValues As Dictionary(Of String, String) = New Dictionary(Of String, String) From {{"HexFarbe", "'" & strHexColor & "'"}}
                            SQL.UpdateTable("tblRahmenZeitTyp", "TypID", CLng(rstRahmenzeit("TypID")), "", dicValues, cnn)
                        End While
                    End Using
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns leading padding so short values line up in the fixed-width planer cells. Length 0
    ''' gives four spaces, 1 gives three, 2 gives two, 4 gives one, and 5 or more gives none. At
    ''' length 3, a value containing ",", "." or "*" gets two spaces instead of one: "1,5" gives "
    ''' ", while "abc" gives " ".
    ''' </summary>
    Private Function GetSpace(ByVal Value As String) As String
        Dim strSpace As String = ""
        Select Case Len(Value)
            Case 0
                strSpace = "    "
            Case 1
                strSpace = "   "
            Case 2
                strSpace = "  "
            Case 3
                ' InStr returns a position, and zero means not found. Or combines the positions
                ' bitwise, and any non-zero result counts as True.
                If InStr(Value, ",") Or InStr(Value, ".") Or InStr(Value, "*") Then
                    strSpace = "  "
                Else
                    strSpace = " "
                End If
            Case 4
                strSpace = " "
            Case Else
                strSpace = ""
        End Select
        Return strSpace
    End Function

    Private Sub btnCloseCellInfo_Click(sender As Object, e As RoutedEventArgs)
        ' Unchecking cb_Info is how the info panel closes; DGMain_CellDoubleTapped opens it again
        ' by setting the same box.
        cb_Info.IsChecked = False
    End Sub

    ''' <summary>
    ''' Pads to two digits for building the ddMM part of a column name, for example 7 becomes "07"
    ''' and 12 stays "12".
    ''' </summary>
    Private Function AddLeadingZero(ByVal number As Integer) As String
        If number < 10 Then
            Return "0" & number.ToString()
        Else
            Return number.ToString
        End If
    End Function

    ''' <summary>
    ''' Picks white or black text for a background by weighted luminance (0.299 R + 0.587 G + 0.114
    ''' B) divided by 255. Pure red gives 76.2 / 255 = 0.299, below the 0.55 default, so the text is
    ''' white. Yellow (255,255,0) gives 0.886, so the text is black. Mid grey 128 gives 0.502, so
    ''' the text is still white.
    ''' </summary>
    Private Function GetReverseColor2(ByVal backBrush As SolidColorBrush, _
      Optional ByVal dblBrightness As Double = 0.55) As SolidColorBrush
        Dim c As Color = backBrush.Color
        Dim r As Integer = c.R
        Dim g As Integer = c.G
        Dim b As Integer = c.B

        Dim bw = 0.299 * r + 0.587 * g + 0.114 * b
        If (bw / 255 < dblBrightness) Then
            ' dunkle Hintergründe => weißer Fontcolor
            Return clsThememanager.White
        Else
            ' helle Hintergründe => schwarzer Fontcolor
            Return clsThememanager.Default_Black
        End If

    End Function

    ''' <summary>
    ''' Copies the visible planner columns into one 2-D object array and writes it to the Excel
    ''' range in a single assignment; the same array is also returned. A column listed in DicSpalten
    ''' with False is skipped and does not advance intColumn, so later columns move left. Columns
    ''' missing from DicSpalten are always exported.
    ''' </summary>
    Private Function PlanerToExcel(ByVal dt As DataTable, ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer, firstDTCol As Integer) As Object
        Dim xcellFrom As Microsoft.Office.Interop.Excel.Range = sheet.Cells(firstRow, firstCol)
        Dim xcellTo As Microsoft.Office.Interop.Excel.Range = sheet.Cells(lastRow, lastCol)
        Dim xrng As Microsoft.Office.Interop.Excel.Range = sheet.Range(xcellFrom, xcellTo)
        Dim intMaxColumns As Integer = lastCol
        Dim intColumn As Integer
        ' The array has one row per DataTable row and lastCol columns. Cells that are never filled
        ' stay Nothing and appear empty in Excel.
        Dim objArray(dt.Rows.Count - 1, intMaxColumns - 1) As Object
        For c As Integer = 0 To dt.Columns.Count - 1
            If DicSpalten.ContainsKey(dt.Columns(c).ColumnName) Then
                If DicSpalten(dt.Columns(c).ColumnName) Then
                    For r As Integer = 0 To dt.Rows.Count - 1
                        Try
                            ' Runs of three spaces, such as the padding in planner cells, are
                            ' removed and the rest is trimmed. Each cell has its own Try, so a
                            ' failing cell stays empty and the export goes on.
                            If InStr(Functions.Nz(dt.Rows(r)(c), ""), "*") > 0 Then
                                objArray(r, intColumn) = Trim(Replace(Functions.Nz(dt.Rows(r)(c), ""), "   ", ""))
                            Else
                                objArray(r, intColumn) = Trim(Replace(Functions.Nz(dt.Rows(r)(c), ""), "   ", ""))
                            End If
                        Catch
                        End Try
                    Next
                    intColumn = intColumn + 1
                End If
            Else
                For r As Integer = 0 To dt.Rows.Count - 1
                    Try
                        If InStr(Functions.Nz(dt.Rows(r)(c), ""), "*") > 0 Then
                            Dim x() As String
                            Dim strText As String
                            ' A starred cell that splits on "|" into exactly two parts is a
                            ' marker. A second part of "-2" exports as "Jub." and "-1" exports as
                            ' "Geb.". Starred text of any other shape is exported trimmed, like a
                            ' normal cell.
                            x = Split(dt.Rows(r)(c), "|")
                            If x.Length = 2 Then
                                If x(1) = "-2" Then
                                    strText = "Jub."
                                ElseIf x(1) = "-1" Then
                                    strText = "Geb."
                                End If
                            Else
                                strText = Trim(Replace(Functions.Nz(dt.Rows(r)(c), ""), "   ", ""))
                            End If
                            objArray(r, intColumn) = strText
                        Else
                            objArray(r, intColumn) = Trim(Replace(Functions.Nz(dt.Rows(r)(c), ""), "   ", ""))
                        End If
                    Catch
                    End Try
                Next
                intColumn = intColumn + 1
            End If
        Next
        xrng.Value = objArray
        Return objArray
    End Function

    ''' <summary>
    ''' Stopping and starting the timer restarts its countdown. Continued mouse movement therefore
    ''' keeps putting off the next RefreshTimer_Tick, and with it RefreshGrid.
    ''' </summary>
    Private Sub Gr_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If Not IsNothing(refreshTimer) Then
            refreshTimer.Stop()
            refreshTimer.Start()
        End If
    End Sub

    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs)
        RefreshGrid()
    End Sub

    ''' <summary>
    ''' Reads the client's boolArbinRAZberücksichtigen setting. Only a stored "false" (any casing)
    ''' changes anything, and it clears boolAllowCheckRZ. Any other value, or no row at all, leaves
    ''' the field as it was. Exit Sub still disposes the open reader and connection.
    ''' </summary>
    Private Sub SetCheckRZ()
        Dim strSQL As String

        strSQL = "SELECT FieldValue
        FROM tblFieldValue
        WHERE secondFieldValue = 'boolArbinRAZberücksichtigen' AND ClientID = " & lngActClientID & ""

        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(strSQL, cnn)
                Using rst As SqlDataReader = cmd.ExecuteReader()
                    While rst.Read
                        If Functions.Nz(rst("FieldValue"), "").ToString.ToLower = "false" Then
                            boolAllowCheckRZ = False
                            Exit Sub
                        End If
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns a warning text about framework working times; an empty string means nothing to
    ''' report. If the client has no tblRahmenzeitTypPersNr rows at all, it says none have been
    ''' created. Otherwise it checks whether the given PersNr has a row and warns if not. When
    ''' boolAllowCheckRZ is off, no query runs and the function ends without a Return, so the caller
    ''' gets Nothing.
    ''' </summary>
    Private Function CheckRAZ(ByVal PersNr As String) As String
        Dim sMessage As String = ""
        If boolAllowCheckRZ Then
            ' The query text goes into the shared Mod_Ressourcenmanager_Funktionen.strSQL, which
            ' overwrites whatever that module field held before.
            Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT TOP 1 tblRahmenzeitTypPersNr.ID
        FROM tblRahmenzeitTypPersNr
        WHERE tblRahmenzeitTypPersNr.ClientID = " & lngActClientID & "
        GROUP BY tblRahmenzeitTypPersNr.ID"

            Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As SqlCommand = New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, cnn)
                    Using rst As SqlDataReader = cmd.ExecuteReader()
                        If rst.HasRows Then
                            Dim strSQLAdd As String = "SELECT TOP 1 tblRahmenzeitTypPersNr.ID
                        FROM tblRahmenzeitTypPersNr
                        WHERE (((tblRahmenzeitTypPersNr.ClientID)=" & lngActClientID & "))
                        GROUP BY tblRahmenzeitTypPersNr.PersNr, tblRahmenzeitTypPersNr.ID
                        HAVING (((tblRahmenzeitTypPersNr.PersNr)=@PersNr))"

                            Using cmd2 As SqlCommand = New SqlCommand(strSQLAdd, cnn)
                                ' PersNr is passed as a parameter, and Nothing becomes an empty
                                ' string, which matches no person and so produces the warning.
                                cmd2.Parameters.AddWithValue("@PersNr", If(PersNr, ""))
                                Using rst2 As SqlDataReader = cmd2.ExecuteReader()
                                    If Not rst2.HasRows Then
                                        sMessage = "Bei den gebuchten Personen wurde noch keine Rahmenarbeitszeit hinterlegt!" & vbNewLine _
                                    & "Bitte denken Sie daran, Rahmenarbeitszeiten für die entsprechenden Personen anzulegen."
                                    End If
                                End Using
                            End Using
                        Else
                            sMessage = "Es wurde noch keine Rahmenarbeitszeit angelegt."
                        End If
                    End Using
                End Using
            End Using

            Return sMessage
        End If
    End Function


#End Region
#Region "Buttons"

    Private Sub btnShowWarnings_Click(sender As Object, e As RoutedEventArgs)
        ' Shows the planner warnings subpage in the lock-screen overlay for the active module.
        Mod_LockScreen.SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Allgemein/SubPage_PlanerWarnings.xaml", True)

    End Sub
    ''' <summary>
    ''' Decides whether bookings are blocked by checking three conditions in order; the first one
    ''' that fails supplies the banner text. The shown year must be the current business year or the
    ''' next one, so for current year Y, Y-1 or Y+2 is read-only. No working-time type may be hidden
    ''' in lstInvisibleTypIDs. The module must not be opened read-only.
    ''' </summary>
    Private Sub SetReadOnly()
        Dim errorMessage As String = ""
        If lngYear < lngActYear Or lngYear > lngActYear + 1 Then
            boolReadOnly = True

            errorMessage = "Buchungen sind nicht möglich, da Sie sich zurzeit in einem anderen Geschäftsjahr befinden!"
        Else
            boolReadOnly = False
        End If
        If Not boolReadOnly Then
            If lstInvisibleTypIDs.Count > 0 Then
                boolReadOnly = True
                errorMessage = "Buchungen sind nicht möglich, da nicht alle Arbeitszeitmodelle eingeblendet sind!"
            Else
                boolReadOnly = False
            End If
        End If
        If Not boolReadOnly Then
            If Mod_Funktionen.CheckIsModulLesend Then
                boolReadOnly = True
                errorMessage = "Buchungen sind nicht möglich, da Sie nicht über ausreichende Berechtigungen verfügen!"
            Else
                boolReadOnly = False
            End If
        End If
        If boolReadOnly Then
            Me.TeBloReadOnly.Text = errorMessage
            Me.brdReadOnly.Visibility = Windows.Visibility.Visible
        Else
            Me.brdReadOnly.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Returns the smallest Year in tblYear. MIN always yields exactly one row, so the loop assigns
    ''' once.
    ''' </summary>
    Private Function GetMinYear() As Long
        Dim MinYear As Long
        Using cnnYears As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand("SELECT MIN(Year) AS MinYear FROM tblYear", cnnYears)
                Using YearReader As SqlDataReader = cmd.ExecuteReader()
                    While YearReader.Read
                        MinYear = YearReader("MinYear")
                    End While
                End Using
            End Using
        End Using
        Return MinYear
    End Function
    Private Function GetMaxYear() As Long
        Dim MaxYear As Long
        Using cnnYears As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand("SELECT MAX(Year) AS MaxYear FROM tblYear", cnnYears)
                Using YearReader As SqlDataReader = cmd.ExecuteReader()
                    While YearReader.Read
                        MaxYear = YearReader("MaxYear")
                    End While
                End Using
            End Using
        End Using
        Return MaxYear
    End Function
    ''' <summary>
    ''' Toggles the optional fields and redraws the grid first. The icon and tooltip then describe
    ''' the next click: collapsed shows "aufklappen", expanded shows "zuklappen".
    ''' </summary>
    Private Sub btnOptional_Click(sender As Object, e As RoutedEventArgs)
        Me.boolDontShowOptionalFields = Not Me.boolDontShowOptionalFields
        RefreshGrid()
        If boolDontShowOptionalFields Then
            Me.ImgOptional.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/save_continue2_16px.png"))
            Me.btnOptional.ToolTip = "Optionale Felder aufklappen"
        Else
            Me.ImgOptional.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/save_continue3_16px.png"))
            Me.btnOptional.ToolTip = "Optionale Felder zuklappen"
        End If
    End Sub
    ''' <summary>
    ''' Date columns are named day + month + year. The first call scrolls to 31 December of the
    ''' shown year ("3112" &amp; lngYear). The second scrolls to today's day and month in the shown
    ''' year, for example the 5th of March gives "0503" &amp; lngYear, even when lngYear is not the
    ''' current year.
    ''' </summary>
    Private Sub TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ScrollInView(0, GetColumnIndex("3112" & lngYear))
        ScrollInView(0, GetColumnIndex(AddLeadingZero(Now.Day) & AddLeadingZero(Now.Month) & lngYear))
    End Sub

#End Region

#Region "TimeBuchung entfernen"
    Private Sub DGMain_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' The Delete key goes through the same DeleteBuchung path as the delete command, with no
        ' sender or event arguments.
        If e.Key.ToString = "Delete" Then
            DeleteBuchung(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Clears the error marks from the grid, and only acts when the error panel lists something. A
    ''' cell containing "-99" is a marked error cell whose id follows "|". If DicBuchungen knows
    ''' that id, the cell gets back its padded booking text, eight spaces, "|" and the id. Otherwise
    ''' the cell is emptied.
    ''' </summary>
    Private Sub btnDeleteAllCellInfo_Click(sender As Object, e As RoutedEventArgs)
        If SP_Errors.Children.Count <> 0 Then
            ResetDicBuchungen()
            For intRow As Integer = 0 To Planer_DT_Grid.Rows.Count - 1
                ' The upper bound can exceed the real column count when DicSpalten has more
                ' entries than lstFixColumns. The check below ends the inner loop at the last real
                ' column.
                For intCol As Integer = 0 To Planer_DT_Grid.Columns.Count - 1 + (DicSpalten.Count - lstFixColumns.Count)
                    Try
                        If intCol >= Planer_DT_Grid.Columns.Count Then
                            Exit For
                        End If
                        If Len(Planer_DT_Grid.Rows(intRow)(intCol).ToString) > 0 AndAlso InStr(CStr(Planer_DT_Grid.Rows(intRow)(intCol)), "-99") > 0 Then
                            Dim strID As String = Split(CStr(Planer_DT_Grid.Rows(intRow)(intCol)), "|")(1)
                            ' TryGetValue is used here only as a containment test; element 3 of
                            ' the stored entry is the text shown in the cell.
                            If DicBuchungen.TryGetValue(CLng(strID), Nothing) Then
                                Dim strSpace As String = GetSpace(DicBuchungen(CLng(strID))(3))
                                Planer_DT_Grid.Rows(intRow)(intCol) = strSpace & DicBuchungen(CLng(strID))(3) & "        |" & strID
                                ' The key joins the column name's part before "|" with the row's
                                ' first-column value, so birthday or jubilee marks for that person
                                ' and day can be restored after the cell text is rewritten.
                                Dim strKey As String = Split(Planer_DT_Grid.Columns(intCol).ColumnName, "|")(0) & "_" & Planer_DT_Grid.Rows(intRow)(0)
                                SetBirthdayOrJubileeAfterBooking(strKey, intRow, intCol, False)
                            Else
                                Planer_DT_Grid.Rows(intRow)(intCol) = ""
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next
            ' Once the grid cells are reset, the error panel is emptied and the info and error
            ' views are rebuilt from the current grid.
            SP_Errors.Children.Clear()
            SetInfo()
            SetErrors()
        End If
    End Sub

#End Region
    Private Sub DGMain_MouseUp(sender As Object, e As MouseButtonEventArgs)
        SetInfo()
    End Sub
    Private Sub DGMain_KeyUp(sender As Object, e As KeyEventArgs)
        SetInfo()
    End Sub
    Private Sub DGMain_SortColumnsChanged(sender As Object, e As GridSortColumnsChangedEventArgs)
        If e.AddedItems.Count > 0 Then
            ' Applies only the first sort column from the grid event to the DataView, adding "
            ' DESC" when descending. The resulting sort and the current row filter are saved in
            ' strOldSort and strOldRowFilter.
            Planer_DT_Grid.DefaultView.Sort = e.AddedItems(0).ColumnName & If(e.AddedItems(0).SortDirection = System.ComponentModel.ListSortDirection.Descending, " DESC", "")
        Else
            Planer_DT_Grid.DefaultView.Sort = ""
        End If
        strOldSort = Planer_DT_Grid.DefaultView.Sort
        strOldRowFilter = Planer_DT_Grid.DefaultView.RowFilter
        ' Reads the current scroll offsets and applies them again at once, so the view stays at
        ' the position it had when the sort changed.
        Dim dblHorizontalOffset As Double = DGMain_ScrollView.HorizontalOffset
        Dim dblVerticalOffset As Double = DGMain_ScrollView.VerticalOffset
        DGMain_ScrollView.ScrollToHorizontalOffset(dblHorizontalOffset)
        DGMain_ScrollView.ScrollToVerticalOffset(dblVerticalOffset)
    End Sub
    Private Sub DGMain_CellDoubleTapped(sender As Object, e As GridCellDoubleTappedEventArgs)
        If Not cb_Info.IsChecked Then
            ' Only cells in a column with a numeric mapping name (the day columns) open the info
            ' panel; name and fixed columns are ignored. If the panel is already open, the
            ' double-tap just switches to its first tab.
            If IsNumeric(DGMain.GetSelectedCells()(0).Column.MappingName) Then
                cb_Info.IsChecked = True
                TabControl_More.SelectedIndex = 0
                SetInfo()
            End If
        Else
            TabControl_More.SelectedIndex = 0
        End If
    End Sub
    Private Sub DGMain_ResizingColumns(sender As Object, e As ResizingColumnsEventArgs)
        ' Widths of 15 or less are refused, so a column cannot be collapsed.
        If e.Width <= 15 Then
            e.Cancel = True
            Exit Sub
        End If
        ' lstSearchFields is indexed in step with the grid columns; the matching search box takes
        ' the new width. intFixColumnWidths is rebuilt as the sum of all search box widths before
        ' the vertical borders are redrawn.
        CType(lstSearchFields(e.ColumnIndex), TextBox).Width = e.Width
        intFixColumnWidths = 0
        For i As Integer = 0 To lstSearchFields.Count - 1
            intFixColumnWidths = intFixColumnWidths + lstSearchFields(i).width
        Next
        setBorders_Vertical()
        boolChangeColumnWidths = True
    End Sub
    Private Sub UserControl_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Hiding the control while the main window is closed runs the same cleanup as unloading
        ' it.
        If e.NewValue = False AndAlso MainWindow_Global.IsClosed Then
            UserControl_Unloaded(Nothing, Nothing)
        End If
    End Sub
    Private Sub MI_OpenRahmenarbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the framework-time editor with object id 130, the same id CheckEmptyColors uses
        ' for tblRahmenZeitTyp.
        MakeFunction(130, "")
    End Sub
    Private Sub MI_OpenArbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the working-time editor with object id 121, the same id CheckEmptyColors uses for
        ' tblArbeitszeitTyp.
        MakeFunction(121, "")
    End Sub

End Class
