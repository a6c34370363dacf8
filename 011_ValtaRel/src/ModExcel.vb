' Moves data between the application and Excel workbooks in both directions. Flexi grids and
' configured SQL exports are written through Excel interop when Excel is registered, or else
' through ClosedXML into a temporary .xlsx that opens with whatever program handles that
' extension; the two Helper methods choose the route. Column settings arrive either as
' FlexiColumnDetails objects or as pipe-joined strings whose twelfth field is the visibility flag,
' and the fill routines turn them into 2D arrays or cell-by-cell writes under a header row. The
' Kataster template builder writes a sheet whose rows 2 to 4 hold labels, field IDs and types, and
' the importer reads that layout back, checks staff and locations, creates missing lookup values
' and objects, and saves one control per data row. Two module fields carry column settings from an
' export method to the fill helpers it calls, so they must be set before those helpers run.
Imports ClosedXML.Excel
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports cyneren.base
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports cyneren.base.SQLite
Imports cyneren.base.Kataster

Module ModExcel
    ''' <summary>
    ''' Column settings of the Flexi being exported. ExportFlexiToExcel assigns it from its
    ''' argument, and FastDGSelectedToExcel and FastDtToExcel_OLD read it, so it has to be set
    ''' before either of them runs. It keeps its value after the export ends.
    ''' </summary>
    Private lstClsColSettings As List(Of FlexiColumnDetails)
    ''' <summary>
    ''' Pipe-joined column settings of the sheet ExportToExcel is building. It is replaced with a
    ''' new list for each source and passed to FastDtToExcel2. ExportToExcel_ClosedXml declares a
    ''' local of the same name and does not touch this field.
    ''' </summary>
    Private lstColSettings_Proc As List(Of String)


    ''' <summary>
    ''' Exportiert die markierten Zeilen eines WPF-DataGrid in ein Excel sheet.
    ''' </summary>
    ''' <param name="dg">Quelle der Exceldaten. Spalten müssen in den Flexi-Dateneinstellungen sichtbar geschaltet sein.</param>
    ''' <param name="sheet">Ziel sheet im Zielxls-Dokument.</param>
    ''' <param name="firstRow">erste Zeile um Daten einzutragen.</param>
    ''' <param name="firstCol">erste Spalte um Daten einzutragen</param>
    ''' <remarks>Die Anzahl der spalten wird aus Einstellungen übernommen.</remarks>
    Private Sub FastDGSelectedToExcel(ByVal dg As DataGrid, ByVal sheet As Excel.Worksheet, ByVal firstRow As Integer, ByVal firstCol As Integer)

        ' Nothing is written without a grid or without a selection. Only the selected rows are
        ' exported, in the order of SelectedItems.
        If dg Is Nothing OrElse dg.SelectedItems.Count = 0 Then Exit Sub
        ' This is the same Show-and-Visible filter the caller uses for the header row, so array
        ' column i lands under header column i + 1.
        Dim lstColumns = lstClsColSettings.Where(Function(c) c.Show AndAlso c.Visible).ToList
        If lstColumns.Count = 0 Then Exit Sub

        ' The first selected item supplies the table schema used to check column names and types.
        ' If it is not a DataRowView, the sheet is left untouched.
        Dim row = TryCast(dg.SelectedItems(0), DataRowView)
        If row Is Nothing Then Exit Sub

        Dim columns = row.Row.Table.Columns
        Dim lc = dg.SelectedItems.Count
        Dim lr = lstColumns.Count

        ' lc counts selected rows and lr counts exported columns, so the array is rows by columns.
        ' Example: 3 selected rows and 4 visible settings give arr(2, 3), which is twelve cells.
        Dim arr(lc - 1, lr - 1) As Object

        For i As Integer = 0 To lr - 1
            ' Settings may hold bracketed SQL names such as [Betrag], and the brackets are
            ' stripped so the name matches the DataTable column Betrag. A setting with no matching
            ' table column leaves its array column empty but keeps its position.
            Dim fieldname = lstColumns(i).ColumnName.Replace("[", "").Replace("]", "")
            If columns.Contains(fieldname) Then
                Dim isText = (columns(fieldname).DataType Is GetType(String))
                For y = 0 To lc - 1
                    Dim drv = TryCast(dg.SelectedItems(y), DataRowView)
                    ' An item that is not a DataRowView leaves its array row empty instead of
                    ' ending the whole export.
                    If drv Is Nothing Then Continue For
                    Dim t = Nz(drv.Row(fieldname), "")
                    ' Text columns holding numeric-looking strings get a leading apostrophe, which
                    ' Excel treats as a text marker. A value like 00123 therefore keeps its
                    ' leading zeros instead of becoming the number 123.
                    If isText AndAlso IsNumeric(t) Then
                        arr(y, i) = "'" & t
                    Else
                        arr(y, i) = t
                    End If
                Next
            End If
        Next

        ' The target rectangle matches the array exactly. Example: firstRow 6, firstCol 1, 3 rows
        ' and 4 columns give the range from row 6 column 1 to row 8 column 4.
        Dim zr = firstRow + lc - 1
        Dim zc = firstCol + lr - 1
        Dim firstCell = CType(sheet.Cells(firstRow, firstCol), Microsoft.Office.Interop.Excel.Range)
        Dim lastCell = CType(sheet.Cells(zr, zc), Microsoft.Office.Interop.Excel.Range)

        ' One COM call writes the whole array, which is much faster than setting cells one by one
        ' through interop.
        sheet.Range(firstCell, lastCell).Value = arr

    End Sub

    ''' <summary>
    ''' Fills a caller-given interop range with the rows of a DataTable, using the module field
    ''' lstClsColSettings to choose and order the columns. The array is sized by the number of
    ''' visible settings. A column index only advances when a setting's name is found in the table,
    ''' so an unmatched setting shifts later values one column to the left.
    ''' </summary>
    Private Sub FastDtToExcel_OLD(ByVal dt As DataTable, ByVal sheet As Excel.Worksheet, firstRow As Integer, firstCol As Integer, lastRow As Integer, lastCol As Integer, firstDTCol As Integer)

        Dim firstCell As Microsoft.Office.Interop.Excel.Range
        Dim lastCell As Microsoft.Office.Interop.Excel.Range
        Dim xlRange As Microsoft.Office.Interop.Excel.Range
        Dim numColumsToView As Integer
        Dim numColumsAdded As Integer

        firstCell = CType(sheet.Cells(firstRow, firstCol), Excel.Range)
        lastCell = CType(sheet.Cells(lastRow, lastCol), Excel.Range)
        xlRange = sheet.Range(firstCell, lastCell)

        ' The first pass only counts the Show-and-Visible settings to size the array; the second
        ' pass fills it.
        For coltv = 0 To lstClsColSettings.Count - 1
            If lstClsColSettings.Item(coltv).Show = True And lstClsColSettings.Item(coltv).Visible = True Then
                numColumsToView += 1
            End If
        Next

        Dim arrArr(dt.Rows.Count - 1, numColumsToView - 1) As Object

        For coltv = 0 To lstClsColSettings.Count - 1
            If lstClsColSettings.Item(coltv).Show = True And lstClsColSettings.Item(coltv).Visible = True Then
                For col = 0 To dt.Columns.Count - 1
                    ' Names are compared after stripping square brackets, so [Name] in the
                    ' settings matches Name in the table. Exit For stops at the first matching
                    ' table column.
                    If dt.Columns(col).ColumnName = Replace(Replace(lstClsColSettings.Item(coltv).ColumnName, "[", ""), "]", "", 1, -1) Then
                        For byrow = 0 To dt.Rows.Count - 1
                            Try
                                ' An error on a single cell is caught and that cell stays empty,
                                ' so one bad value does not stop the export. Numeric text in
                                ' string columns gets the apostrophe prefix so it stays text in
                                ' Excel.
                                If dt.Columns(col).DataType.Name = "String" And IsNumeric(Nz(dt.Rows(byrow)(col), "")) Then
                                    arrArr(byrow, numColumsAdded) = "'" & Nz(dt.Rows(byrow)(col), "")
                                Else
                                    arrArr(byrow, numColumsAdded) = Nz(dt.Rows(byrow)(col), "")
                                End If

                            Catch
                            End Try
                        Next
                        numColumsAdded += 1
                        Exit For
                    End If
                Next
            End If
        Next

        ' The range size comes from the caller's firstRow to lastRow and firstCol to lastCol, not
        ' from the array. The caller therefore has to pass bounds that match the row count times
        ' the visible column count.
        xlRange.Value = arrArr

    End Sub

    ''' <summary>
    ''' Performs the same fill as FastDtToExcel_OLD, but the settings arrive as pipe-joined strings
    ''' built in ExportToExcel, where field 0 is the column name and field 11 the visibility flag.
    ''' The full list may be passed, because visibility is filtered again here.
    ''' </summary>
    Private Sub FastDtToExcel2(ByVal dt As DataTable, ByVal sheet As Excel.Worksheet, ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer, ByVal firstDTCol As Integer, ByVal lst As List(Of String))

        Dim firstCell As Excel.Range = CType(sheet.Cells(firstRow, firstCol), Excel.Range)
        Dim lastCell As Excel.Range = CType(sheet.Cells(lastRow, lastCol), Excel.Range)
        Dim xlRange As Excel.Range = sheet.Range(firstCell, lastCell)
        Dim numColumsToView As Integer
        Dim numColumsAdded As Integer

        For i As Integer = 0 To lst.Count - 1
            ' CBool turns the text True or False into a Boolean. Any other text in field 11 raises
            ' an exception, which ends the whole call.
            If CBool(Split(lst(i), "|")(11)) Then numColumsToView += 1
        Next

        Dim arrArr(dt.Rows.Count - 1, numColumsToView - 1) As Object

        For i As Integer = 0 To lst.Count - 1
            If CBool(Split(lst(i), "|")(11)) Then
                For col = 0 To dt.Columns.Count - 1
                    ' Names must match exactly, without bracket stripping, unlike the
                    ' FlexiColumnDetails variants.
                    If dt.Columns(col).ColumnName = Split(lst(i), "|")(0) Then
                        For byrow = 0 To dt.Rows.Count - 1
                            Try
                                If dt.Columns(col).DataType.Name = "String" And IsNumeric(Nz(dt.Rows(byrow)(col), "")) Then
                                    arrArr(byrow, numColumsAdded) = "'" & Nz(dt.Rows(byrow)(col), "")
                                Else
                                    arrArr(byrow, numColumsAdded) = Nz(dt.Rows(byrow)(col), "")
                                End If

                            Catch
                            End Try
                        Next
                        numColumsAdded += 1
                        Exit For
                    End If
                Next
            End If
        Next

        xlRange.Value = arrArr

    End Sub


    ''' <summary>
    ''' Ein Excel Object aus dem Speicher freigeben.
    ''' </summary>
    ''' <param name="obj">Excel Object das freige geben werden soll.</param>
    ''' <remarks>Bitte Objekt nach Freigabe auf "nothing" setzen!</remarks>
    Public Sub ReleaseObject(ByVal obj As Object)

        ' ReleaseComObject lowers the reference count of the COM wrapper. Setting obj to Nothing
        ' here only changes the local copy of the ByVal parameter, which is why the caller must
        ' clear its own variable as the remark asks.
        Try
            If obj IsNot Nothing Then
                Marshal.ReleaseComObject(obj)
                obj = Nothing
            End If

        Catch ex As Exception
            obj = Nothing

        Finally
            ' Runs whether or not the release failed, collecting and finalizing pending wrappers
            ' before the call returns.
            GC.Collect()
            GC.WaitForPendingFinalizers()

        End Try

    End Sub

    ''' <summary>
    ''' Resolves a work location, given as group, place and detail text, to its NKAbschnittID for
    ''' the current client. When no row matches, the section is created through CreateArbeitsort.
    ''' Any exception is swallowed and the result is then 0, the default of Long.
    ''' </summary>
    Private Function CheckArbeitsort(ByVal Ortsgruppe As String, ByVal Ort As String, ByVal Ortsdetails As String, ByVal SQLConn As SqlConnection) As Long
        Dim lngNKAbschnittID As Long
        Try
            Dim SQL As String

            SQL = "SELECT NKAbschnittID FROM [tbl NK Abschnitte] WHERE ClientID=@ClientID AND Klasse=@Klasse AND Zwischen=@Zwischen AND [NK-Abschnitt]=@NKAbschnitt"

            Using cmdEx9 As New SqlCommand(SQL, SQLConn)
                cmdEx9.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                cmdEx9.Parameters.AddWithValue("@Klasse", Ortsgruppe)
                cmdEx9.Parameters.AddWithValue("@Zwischen", Ort)
                cmdEx9.Parameters.AddWithValue("@NKAbschnitt", Ortsdetails)

                Using dr As SqlDataReader = cmdEx9.ExecuteReader()
                    If dr.Read Then
                        lngNKAbschnittID = Nz(dr("NKAbschnittID"), Nothing)
                    Else
                        ' When no row matches on all four columns, the section is created and its
                        ' new ID returned. Later calls with the same three texts then find that
                        ' stored row.
                        lngNKAbschnittID = CreateArbeitsort(Ortsgruppe, Ort, Ortsdetails, SQLConn)
                    End If
                End Using
            End Using

        Catch ex As Exception
        End Try

        Return lngNKAbschnittID

    End Function

    ''' <summary>
    ''' Ensures a Klasse row exists for the group in the current client and year, then inserts the
    ''' section and returns its ID. On any exception it returns Nothing, which as a Long is 0.
    ''' </summary>
    Private Function CreateArbeitsort(Ortsgruppe As String, Ort As String, Ortsdetails As String, ByVal SQLConn As SqlConnection) As Long
        Try
            Dim lngNKAbschnittID As Long
            Dim SQL As String
            Dim fiels As Dictionary(Of String, String)

            'Erst schauen ob es den Auftraggeber gibt wenn nicht einen anlegen:
            SQL = "SELECT Klasse FROM Klasse WHERE Klasse=@Klasse AND ClientID=@ClientID AND Year=@Year"

            Using cmdEx9 As New SqlCommand(SQL, SQLConn)
                cmdEx9.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                cmdEx9.Parameters.Add("@Year", Data.SqlDbType.Int).Value = lngActYear
                cmdEx9.Parameters.AddWithValue("@Klasse", Ortsgruppe)

                Using dr As SqlDataReader = cmdEx9.ExecuteReader()
                    If Not dr.Read Then
                        ' InsertInto receives the values as ready SQL literals: texts are wrapped
                        ' in single quotes with embedded quotes doubled, and numbers stay
                        ' unquoted. Example: the group text A'B becomes 'A''B'. Klasse and Kunde
                        ' both take the group text.
                        fiels = New Dictionary(Of String, String) From {
                            {"Klasse", "'" & Replace(Ortsgruppe, "'", "''") & "'"},
                            {"Kunde", "'" & Replace(Ortsgruppe, "'", "''") & "'"},
                            {"Haushalt", 0},
                            {"ClientID", lngActClientID},
                            {"Year", lngActYear}
                        }
                        cyneren.base.SQL.InsertInto("Klasse", fiels, SQLConn)
                    End If
                End Using
            End Using

            fiels = New Dictionary(Of String, String)
            ' Abschnitt joins the three parts with one space and then two spaces, so Nord, Halle
            ' and Raum 3 give Nord Halle  Raum 3. Klasse, Zwischen and NK-Abschnitt keep the parts
            ' separately; these are the columns CheckArbeitsort searches.
            fiels.Add("Abschnitt", "'" & Replace(Ortsgruppe & " " & Ort & "  " & Ortsdetails, "'", "''") & "'")
            fiels.Add("NK-Abschnitt", "'" & Replace(Ortsdetails, "'", "''") & "'")
            fiels.Add("Zwischen", "'" & Replace(Ort, "'", "''") & "'")
            fiels.Add("Klasse", "'" & Replace(Ortsgruppe, "'", "''") & "'")
            ' Straße is filled with the group text as well.
            fiels.Add("Straße", "'" & Replace(Ortsgruppe, "'", "''") & "'")
            fiels.Add("Timestamp", "'" & FormatDateToSQLDate(Now) & "'")
            fiels.Add("ClientID", lngActClientID)
            fiels.Add("User", "'" & Replace(strActUsername, "'", "''") & "'")

            cyneren.base.SQL.InsertInto("tbl NK Abschnitte", fiels, SQLConn)

            ' The new ID is read back as the highest NKAbschnittID in the whole table right after
            ' the insert.
            lngNKAbschnittID = GetMaxID("[tbl NK Abschnitte]", "NKAbschnittID", SQLConn)

            Return lngNKAbschnittID

        Catch ex As Exception
            Return Nothing
        End Try

    End Function




    ''' <summary>
    ''' Exportiert Daten aus einer DataTable in ein ClosedXML-Worksheet.
    ''' </summary>
    ''' <param name="dt">Quelle der Exceldaten. Exportiert werden nur die übergebenen Spalteneinstellungen, deren Spalte in der Tabelle vorhanden ist.</param>
    ''' <param name="ws">Ziel sheet im Zielxls-Dokument.</param>
    ''' <param name="firstRow">erste Zeile um Daten einzutragen.</param>
    ''' <param name="firstCol">erste Spalte um Daten einzutragen</param>
    ''' <remarks>Interpretiert keine weiteren Metadaten über die Flexi-Dateneinstellungen hinaus.</remarks>
    Private Sub FastDtToExcel_ClosedXml(ByVal dt As DataTable, ByVal ws As IXLWorksheet, ByVal firstRow As Integer, ByVal firstCol As Integer, lstClsCurrentColumnSettings As List(Of FlexiColumnDetails))

        ' Nothing is written when the table has no rows or no settings are passed, so the header
        ' written by the caller stays without data.
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse lstClsCurrentColumnSettings Is Nothing OrElse lstClsCurrentColumnSettings.Count = 0 Then Exit Sub

        Dim r As Integer = firstRow

        For rowIndex As Integer = 0 To dt.Rows.Count - 1
            Dim c As Integer = firstCol

            For i As Integer = 0 To lstClsCurrentColumnSettings.Count - 1
                Dim colName As String = Replace(Replace(lstClsCurrentColumnSettings(i).ColumnName, "[", ""), "]", "")

                ' A column missing from the table gets no cell but still takes its column, so
                ' later values stay under the header ExportFlexiToExcel_ClosedXml writes for every
                ' passed setting.
                If dt.Columns.Contains(colName) Then
                    Try
                        Dim rawValue As Object = Nz(dt.Rows(rowIndex)(colName), "")
                        Dim cell = ws.Cell(r, c)

                        If rawValue Is Nothing Then
                            cell.Value = ""
                        Else
                            Dim strValue As String = rawValue.ToString()

                            Select Case True

                                ' Numeric-looking text in a string column is stored as text with
                                ' the @ number format, so a value like 00123 keeps its leading
                                ' zeros. This test runs before the ColumnType conversions.
                                Case dt.Columns(colName).DataType.Name = "String" AndAlso IsNumeric(strValue)
                                    cell.Style.NumberFormat.Format = "@"
                                    cell.Value = strValue

                                Case Else
                                    ' The Flexi column type decides the conversion. Datum and Zeit
                                    ' are parsed with DateTime.TryParse in the current culture,
                                    ' and Zahl with Decimal.TryParse, so Excel receives a real
                                    ' date or number. Text that does not parse is written as it
                                    ' stands. Example: a Zahl value of 12,50 under a German
                                    ' culture becomes the number 12.5.
                                    Select Case lstClsCurrentColumnSettings(i).ColumnType
                                        Case "Datum"
                                            Dim dtmValue As DateTime
                                            If DateTime.TryParse(strValue, dtmValue) Then
                                                cell.Value = dtmValue
                                            Else
                                                cell.Value = strValue
                                            End If

                                        Case "Zeit"
                                            Dim tmeValue As DateTime
                                            If DateTime.TryParse(strValue, tmeValue) Then
                                                cell.Value = tmeValue
                                            Else
                                                cell.Value = strValue
                                            End If

                                        Case "Zahl"
                                            Dim decValue As Decimal
                                            If Decimal.TryParse(strValue, decValue) Then
                                                cell.Value = decValue
                                            Else
                                                cell.Value = strValue
                                            End If

                                        Case Else
                                            cell.Value = strValue
                                    End Select
                            End Select
                        End If
                    Catch ex As Exception
                    End Try
                End If
                c += 1
            Next

            r += 1
        Next

    End Sub

    ''' <summary>
    ''' Writes DataTable rows into a ClosedXML sheet from startRow downward, always starting at
    ''' column 1, with one column per setting string whose field 11 is exactly True. Values are
    ''' written by their runtime type rather than by the configured ColumnType.
    ''' </summary>
    Private Sub FastDtToExcel2_ClosedXml(ByVal dt As DataTable, ByVal ws As IXLWorksheet, ByVal startRow As Integer, ByVal lst As List(Of String))
        Dim r As Integer = startRow

        For Each row As DataRow In dt.Rows
            Dim c As Integer = 1

            For i = 0 To lst.Count - 1
                ' This is a plain string comparison, so only the exact text True counts as
                ' visible. It must agree with the filter ExportToExcel_ClosedXml uses for the
                ' header row.
                If Split(lst(i), "|")(11) = "True" Then
                    Dim colName As String = Split(lst(i), "|")(0)

                    ' The column counter advances for each visible setting even when the table
                    ' lacks that column. Values therefore stay under their headers, and the
                    ' missing column stays blank.
                    If dt.Columns.Contains(colName) Then
                        Dim cell = ws.Cell(r, c)
                        Dim value = row(colName)

                        ' DBNull from the database is written as an empty cell.
                        If value Is Nothing OrElse IsDBNull(value) Then
                            cell.Value = ""
                        Else
                            Select Case True
                                Case TypeOf value Is String : cell.Value = CStr(value)
                                Case TypeOf value Is DateTime : cell.Value = CDate(value)
                                Case TypeOf value Is Boolean : cell.Value = CBool(value)
                                ' All integer types go in as Int64, and Decimal, Double and Single
                                ' go in as Double, so a Decimal with more significant digits than
                                ' a Double can hold loses the excess. TimeSpan and Guid are
                                ' written as text, and byte arrays as Base64 text.
                                Case TypeOf value Is Byte, TypeOf value Is Short, TypeOf value Is Integer, TypeOf value Is Long,
                                    TypeOf value Is SByte, TypeOf value Is UShort, TypeOf value Is UInteger, TypeOf value Is ULong
                                    cell.Value = Convert.ToInt64(value)
                                Case TypeOf value Is Decimal, TypeOf value Is Double, TypeOf value Is Single
                                    cell.Value = Convert.ToDouble(value)
                                Case TypeOf value Is TimeSpan : cell.Value = value.ToString()
                                Case TypeOf value Is Guid : cell.Value = value.ToString()
                                Case TypeOf value Is Byte() : cell.Value = Convert.ToBase64String(DirectCast(value, Byte()))
                                Case Else : cell.Value = value.ToString()
                            End Select
                        End If
                    End If
                    c += 1
                End If
            Next

            r += 1
        Next
    End Sub

    ''' <summary>
    ''' Excel rejects sheet names that contain any of : \ / ? * [ ] or are longer than 31
    ''' characters. Those characters are replaced by a hyphen and the result is cut to length.
    ''' Example: Soll/Ist [alt] becomes Soll-Ist -alt-. Blank input, or input that is blank after
    ''' trimming, yields Tabelle1.
    ''' </summary>
    Private Function MakeValidWorksheetName(ByVal name As String) As String
        If String.IsNullOrWhiteSpace(name) Then name = "Tabelle1"
        Dim inv = New Char() {CChar(":"), CChar("\"), CChar("/"), CChar("?"), CChar("*"), CChar("["), CChar("]")}
        For Each ch In inv
            name = name.Replace(ch, CChar("-"))
        Next
        name = name.Trim()
        If name.Length = 0 Then name = "Tabelle1"
        If name.Length > 31 Then name = name.Substring(0, 31)
        Return name
    End Function

    ''' <summary>
    ''' Replaces each character the file system rejects in file names with an underscore and trims
    ''' the result. Blank input yields Export.
    ''' </summary>
    Private Function MakeSafeFileName(ByVal fileName As String) As String
        If String.IsNullOrWhiteSpace(fileName) Then Return "Export"
        For Each ch In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(ch, CChar("_"))
        Next
        Return fileName.Trim()
    End Function

    ''' <summary>
    ''' Looks up the ProgID registered for .xlsx under HKEY_CLASSES_ROOT and returns True only if
    ''' that ProgID has a default open command. A missing key or value, or any exception while
    ''' reading, gives False.
    ''' </summary>
    Private Function CanOpenExcelFiles() As Boolean
        Try
            Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(".xlsx")
            If rk Is Nothing Then Return False

            Dim progId As Object = rk.GetValue("")
            If progId Is Nothing Then Return False

            Dim rk2 As RegistryKey = Registry.ClassesRoot.OpenSubKey(progId.ToString & "\shell\open\command")
            If rk2 Is Nothing Then Return False

            Return rk2.GetValue("") IsNot Nothing

        Catch
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Maps the first three letters of a control field name to the type text in row 4 of the
    ''' Kataster template: txt and lst give Text, and chk gives Ja/Nein. Any other prefix shows a
    ''' message box and falls back to Text, which is why the function is asynchronous. Names shorter
    ''' than three characters are compared as a whole.
    ''' </summary>
    Private Async Function GetTyp(Title As String) As Task(Of String)
        Select Case Left(Title, 3)
            Case "txt", "lst"
                Return "Text"
            Case "chk"
                Return "Ja/Nein"
            Case Else
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Unbekannter Typ: " & Left(Title, 3), "Ok", "", "", "", 0)
                Return "Text"
        End Select
    End Function

    ''' <summary>
    ''' Imports a filled-in Kataster template of the kind CreateKatasterExcelvorlage builds. The
    ''' whole first sheet is read into a list of rows. A first pass over the data rows checks staff
    ''' numbers and locations, and a second pass creates one object and one saved control per row.
    ''' Sheet row 2 holds labels, row 3 the control field IDs and row 4 the types, with data from
    ''' row 5 on.
    ''' </summary>
    Public Async Sub ReadKatasterExcelvorlage()

        Dim result As Boolean? = Nothing
        Dim ofd As New Microsoft.Win32.OpenFileDialog
        ofd.Multiselect = False
        result = ofd.ShowDialog
        ' Cancelling the dialog ends the import before any Excel or database work.
        If Not result.GetValueOrDefault Then Exit Sub

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        ' Excel is started through interop only to read the file. The workbook is closed unsaved
        ' and Excel quit before any database work starts.
        Dim xlapp As New Microsoft.Office.Interop.Excel.Application
        Dim xlWB As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim xlWS As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim xlRange As Microsoft.Office.Interop.Excel.Range = Nothing
        xlWB = xlapp.Workbooks.Open(ofd.FileNames(0))
        xlWS = xlWB.Sheets(1)
        xlRange = xlWS.UsedRange

        ' Row 1 holds the group titles and is skipped. lngRowHeadlines is used below as a column
        ' offset: the first 11 columns, indices 0 to 10, are the fixed head fields, and the
        ' control fields start at index 11.
        Dim lngRowStart As Integer = 2
        Dim lngRowEnd As Integer = xlRange.Rows.Count()
        Dim lngRowHeadlines As Integer = 11
        Dim lngColumnStart As Integer = 1
        Dim lngColumnEnd As Integer = xlRange.Columns.Count()
        Dim lstValue As New List(Of String)
        Dim lstData As New List(Of List(Of String))
        Dim rowLast As Integer = lngRowStart

        Dim blnStop As Boolean = False

        Dim value As Object
        Dim w As Long

        Dim y As Integer

        ' Value2 returns the used range as a 1-based two-dimensional array in one COM call, with
        ' dates as OLE Automation serial numbers. This is why dates are later converted with
        ' DateTime.FromOADate.
        Dim arrData(,) As Object = DirectCast(xlRange.Value2, Object(,))
        Dim xLen As Long = arrData.GetLength(0)
        Dim yLen As Long = arrData.GetLength(1)

        ' Each cell's text goes into lstValue. When the row index changes, the finished row is
        ' appended to lstData and a new list is started. Because reading starts at sheet row 2,
        ' lstData(0) is row 2, lstData(1) is row 3, lstData(2) is row 4, and data rows begin at
        ' lstData(3).
        For x As Integer = lngRowStart To xLen
            For y = lngColumnStart To yLen
                If rowLast <> x Then
                    w += 1
                    ' Progress is reported every 100 row changes, as the position of the current
                    ' row within the used range. Example: row 250 of 1000 shows 25%.
                    If w > 100 Then
                        Dim prog As Integer = (x / xLen) * 100
                        SetLoadingMainWindowMini(True, "Daten werden analysiert... (" & prog & "%)", 30, True)
                        w = 0
                    End If
                    lstData.Add(lstValue)
                    lstValue = New List(Of String)
                End If

                value = arrData(x, y)

                If value IsNot Nothing Then
                    lstValue.Add(value.ToString)
                Else
                    ' An empty first column in a data row (row 5 or later) ends reading, while the
                    ' header rows may have empty cells there. The stopping row has just started a
                    ' new, empty list, so it is not added below.
                    If x > 4 And y = 1 Then
                        blnStop = True
                        Exit For
                    End If
                    lstValue.Add("")
                End If

                rowLast = x
            Next
            If blnStop Then Exit For
        Next

        ' Appends the last row, since no row change followed it.
        If lstValue.Count > 0 Then lstData.Add(lstValue)

        ' The workbook is closed unsaved and Excel quit first; the wrappers are then released, the
        ' range first and the application last.
        xlWB.Close(False)
        xlapp.Quit()
        ReleaseObject(xlRange)
        ReleaseObject(xlWS)
        ReleaseObject(xlWB)
        ReleaseObject(xlapp)

        ' Both passes share one SQL Server connection. The first pass only validates and resolves
        ' locations. At the first unknown staff number or section ID it stops the whole import
        ' before any object is created, though locations that CheckArbeitsort already created for
        ' earlier rows remain.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            'Zuerst die Personal(NKAbschnittID)/Auftraggeber prüfen:
            SetLoadingMainWindowMini(True, "Personal & Orte prüfen...", 30, True)

            ' y counts from 0 but reads lstData(y + 3), which skips the three header rows.
            ' Example: with 8 lists, y runs from 0 to 4 and reads lists 3 to 7.
            For y = 0 To lstData.Count - 1
                If y + 3 > lstData.Count - 1 Then Exit For

                ' Column index 5 is the inspector's staff number, which must exist in
                ' vw_Personaldaten for the current client and year.
                Dim persNr As String = lstData(y + 3)(5)
                Dim SQL As String = "SELECT PersNr FROM vw_Personaldaten
                    WHERE Year=@Year AND ClientID=@ClientID and PersNr=@PersNr"

                Using cmdEx1 As New SqlCommand(SQL, SQLConn)
                    cmdEx1.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                    cmdEx1.Parameters.AddWithValue("@PersNr", persNr)
                    cmdEx1.Parameters.Add("@Year", Data.SqlDbType.Int).Value = lngActYear

                    Using dr = cmdEx1.ExecuteReader
                        If Not dr.HasRows Then
                            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "PersNr (" & persNr & ") wurde nicht in der Datenbank gefunden!", "Ok", "", "", "", 0)
                            Exit Sub
                        End If

                    End Using
                End Using

                Dim tmp As List(Of String) = lstData(y + 3)
                ' Column index 6 is either a numeric section ID, which must exist in
                ' vw_NKAbschnitte, or a location text. A location text is split at spaces into
                ' group, place and the rest as details. Example: Nord Halle Raum 3 gives Nord,
                ' Halle and Raum 3.
                Dim NKAbschnittID As String = Nz(tmp(6), 0)

                If IsNumeric(NKAbschnittID) Then
                    'NKAbschnitt prüfen
                    SQL = "SELECT * FROM vw_NKAbschnitte 
                        WHERE ClientID=@ClientID AND NKAbschnittID=@NKAbschnittID"

                    Using cmdEx1 As New SqlCommand(SQL, SQLConn)
                        cmdEx1.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                        cmdEx1.Parameters.AddWithValue("@NKAbschnittID", NKAbschnittID)

                        Using dr = cmdEx1.ExecuteReader
                            If Not dr.HasRows Then
                                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "NKAbschnittID (" & NKAbschnittID & ") wurde nicht in der Datenbank gefunden!", "Ok", "", "", "", 0)
                                Exit Sub
                            End If

                        End Using
                    End Using
                Else
                    Dim arrOrt() As String = NKAbschnittID.Split(" "c)
                    Dim Ortsgruppe As String = arrOrt(0)
                    Dim Ort As String = ""
                    If arrOrt.Length > 1 Then
                        Ort = arrOrt(1)
                    End If

                    Dim Ortsdetails As String = String.Join(" ", arrOrt.Skip(2))
                    NKAbschnittID = CheckArbeitsort(Ortsgruppe, Ort, Ortsdetails, SQLConn)
                    ' tmp is the same list object held in lstData, so the ID written back here is
                    ' what the second pass reads as the section ID.
                    tmp(6) = NKAbschnittID

                End If

            Next

            'Hier die Daten für die Katasterkontrolle aus dem Excel holen und speichern:
            SetLoadingMainWindowMini(True, "Daten werden eingelesen...", 30, True)
            ' The target Kataster comes from the page registered under the active DBObjectID in
            ' DicMainPages.
            Dim strKatasterShortName As String = DicMainPages(lngActDBObjectID).strActKatasterShortName
            Dim ObjectKatasterStandardID As Long = DicMainPages(lngActDBObjectID).ActObjectKatasterStandardID
            Dim ObjectKatasterID As Long = DicMainPages(lngActDBObjectID).ActObjectKatasterID

            ' lstCaption is template row 3, whose cells from index 11 hold the control field IDs.
            ' lstDatatype is row 4, with the type of each column.
            Dim lstHead As List(Of String) = lstData(0)
            Dim lstCaption As List(Of String) = lstData(1)
            Dim lstDatatype As List(Of String) = lstData(2)
            Dim blnUseOwnObjectID = DicMainPages(lngActDBObjectID).boolUseOwnObjectID

            For y = 0 To lstData.Count - 1
                If y + 3 > lstData.Count - 1 Then Exit For
                SetLoadingMainWindowMini(True, "Daten werden eingelesen... (" & CLng((((y + 3) * 100) / lstData.Count)) & "%)", 30, True)
                Dim tmp As List(Of String) = lstData(y + 3)
                ' Fixed columns 0 to 10 follow the template order: object number, object type,
                ' last control, next control, control type, inspector, section, longitude,
                ' latitude, GPS text and KM.
                Dim ObjectID As Long = Nz(tmp(0), 0)
                Dim ObjectArt As String = tmp(1)
                Dim LastKontrolle As Date = Now
                ' An empty date cell falls back to the current time. A filled one is an Excel
                ' serial number from Value2.
                If tmp(2) IsNot Nothing AndAlso tmp(2).ToString <> "" Then LastKontrolle = DateTime.FromOADate(Convert.ToDouble(tmp(2)))
                Dim NaechsteKontrolle As Date = Now
                If tmp(3) IsNot Nothing AndAlso tmp(3).ToString <> "" Then NaechsteKontrolle = DateTime.FromOADate(Convert.ToDouble(tmp(3)))
                Dim Kontrollart As String = tmp(4)
                Dim Kontrolleur As String = tmp(5)
                Dim NKAbschnittID As Long = tmp(6)

                Dim lng As String = Nz(tmp(7), 0)
                Dim lat As String = Nz(tmp(8), 0)
                ' Points become commas before the implicit String to Double conversion, which uses
                ' the current culture. Under a comma-decimal culture the text 7.5 thus becomes 7,5
                ' and converts to the number 7.5.
                lng = Replace(lng, ".", ",")
                lat = Replace(lat, ".", ",")
                Dim Longitude As Double = lng
                Dim Latitude As Double = lat

                Dim GPSString As String = Nz(tmp(9), "")
                Dim KM As Double = Nz(tmp(10), 0)

                ' The object type is normalized with RemoveSonderzeichen and looked up in the
                ' field-value group named by the Kataster short name followed by |ObjectArt. Entry
                ' 4 of the returned list is used as its FieldIdentity.
                ObjectArt = RemoveSonderzeichen(ObjectArt, "", False)
                Dim lstFieldValue As List(Of String) = GetFieldValue("", ObjectArt, lngActClientID, "", "", strKatasterShortName & "|ObjectArt", "", "", SQLConn)
                Dim FieldIdentity As Integer
                If lstFieldValue.Count = 0 Then
                    ' A new type gets the group's highest FieldIdentity plus one, for example 8
                    ' when the highest is 7. It is stored with colour #404040 and then read back,
                    ' so FieldIdentity comes from the stored row.
                    Dim SQL As String
                    'neue ID ermitteln! da im Kontrollfeld keine angegeben
                    SQL = "SELECT MAX(FieldIdentity) AS MaxFieldIdentity FROM tblFieldValue
                        WHERE ClientID=@ClientID AND [Group]=@Group"
                    Using cmdEx7 As New SqlCommand(SQL, SQLConn)
                        cmdEx7.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                        cmdEx7.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
                        Using dr = cmdEx7.ExecuteReader
                            While dr.Read()
                                FieldIdentity = Nz(dr("MaxFieldIdentity"), 0) + 1
                            End While
                        End Using
                    End Using

                    SetFieldValue("#404040", ObjectArt, lngActClientID, FieldIdentity, "", strKatasterShortName & "|ObjectArt", "", "", SQLConn)
                    lstFieldValue = GetFieldValue("", ObjectArt, lngActClientID, "", "", strKatasterShortName & "|ObjectArt", "", "", SQLConn)
                    FieldIdentity = lstFieldValue(4)
                Else
                    FieldIdentity = lstFieldValue(4)
                End If

                'Wenn die Kontrollart noch nicht angelegt wurde die hier anlegen!
                Dim lstFieldValueDD As List(Of String) = GetFieldValue("", Kontrollart, lngActClientID, "", "", "Kataster_" & strKatasterShortName & "|Kontrollart", "", "", SQLConn)
                Dim FieldIdentityDD As Long
                If lstFieldValueDD.Count = 0 Then
                    SetFieldValue("", Kontrollart, lngActClientID, "", "", "Kataster_" & strKatasterShortName & "|Kontrollart", "", "", SQLConn)
                    lstFieldValueDD = GetFieldValue("", Kontrollart, lngActClientID, "", "", "Kataster_" & strKatasterShortName & "|Kontrollart", "", "", SQLConn)
                    FieldIdentityDD = lstFieldValueDD(1)
                Else
                    FieldIdentityDD = lstFieldValueDD(1)
                End If

                ' Unless the Kataster uses its own object numbers, the number from the sheet is
                ' replaced by the highest ObjectID in tblObject, across all clients, before
                ' CreateObject is called.
                If blnUseOwnObjectID = False Then
                    'ObjectID ermitteln
                    Dim SQL As String
                    SQL = "SELECT MAX(ObjectID) AS MaxObjectID FROM tblObject"
                    Using cmdEx7 As New SqlCommand(SQL, SQLConn)
                        Using dr = cmdEx7.ExecuteReader
                            While dr.Read()
                                ObjectID = dr("MaxObjectID")
                            End While
                        End Using
                    End Using
                End If

                'Jetzt Object anlegen:
                Dim id = Kataster.CreateObject(ObjectID, FieldIdentity, NKAbschnittID, ObjectKatasterID, KM, Longitude, Latitude, GPSString, SQLConn)

                ' Control values are the columns from index 11 on, each stored as the field ID
                ' from row 3, a pipe and the cell text. Example: with 14 cells, columns 11, 12 and
                ' 13 are read, giving entries like 57|ja. Columns typed Datum are converted from
                ' serial numbers, and apostrophes are removed from non-numeric text.
                Dim lstValues As New List(Of String)
                For i = 0 To tmp.Count - 1
                    If i + lngRowHeadlines > tmp.Count - 1 Then Exit For

                    Dim col As Long = lstCaption(lngRowHeadlines + i)
                    Dim wert As String = tmp(lngRowHeadlines + i).ToString
                    If lstDatatype(lngRowHeadlines + i) = "Datum" AndAlso wert IsNot Nothing AndAlso wert.ToString <> "" Then wert = DateTime.FromOADate(Convert.ToDouble(wert))
                    If wert.Length > 0 AndAlso IsNumeric(wert) = False Then wert = wert.Replace("'", "")

                    lstValues.Add(col & "|" & wert)
                Next

                ' One control is saved per row for the object just created, with the inspector and
                ' the two control dates.
                SaveKatasterKontrolle(id, FieldIdentityDD, LastKontrolle, NaechsteKontrolle, Kontrolleur, lstValues, False, lngActClientID, lngActUserID, SQLConn)

            Next

        End Using

        ' Refreshes the Flexi view so the new objects appear before the completion message.
        RefreshUCFlexi(Nothing, Nothing)
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        Await ShowMessageBox(CurrentWindow, "Einlesen abgeschlossen", "Es wurden alle Daten eingelesen.", "Ok", "", "", "", 0)

    End Sub

    ''' <summary>
    ''' Exports the filtered rows of a Flexi through ClosedXML. The sheet has the title in row 1,
    ''' year, date and user in row 2, the filter in row 3 and the header in row 5, with data from
    ''' row 6. The file is saved to the Export folder under the temp path, put on the clipboard as a
    ''' file, and opened with the program registered for .xlsx.
    ''' </summary>
    Public Async Function ExportFlexiToExcel_ClosedXml(exportFlexi As UC_Flexi) As Task
        Try
            SetLoadingMainWindowMini(True, "Exceldaten werden geladen...", 30, True)

            ' Despite its name, blnOpenOK becomes True when building or saving fails, and then the
            ' file is not opened.
            Dim blnOpenOK As Boolean = False
            Dim lngColNumber As Integer = 0
            Dim lngLast As Integer = -1
            Dim colIconsLast As Integer = 5
            Dim strFilter As String = ""

            ' Unlike the interop export, all rows of the filtered table are written, not just the
            ' selected grid rows.
            Dim dt As DataTable = exportFlexi.GetFilteredDT
            Dim lstClsColSettings = exportFlexi.lstClsColSettings
            Dim lstClsColSettingsExports As New List(Of FlexiColumnDetails)

            If dt Is Nothing Then
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Es sind keine Daten zum Export vorhanden.", "Ok", "", "", "", 0)
                Exit Function
            End If

            Dim defaultName = exportFlexi.strFlexiName
            If String.IsNullOrWhiteSpace(defaultName) Then defaultName = "Export"
            ' A timestamp in the form yyyyMMdd_HHmmss keeps repeated exports of the same Flexi
            ' from overwriting each other.
            Dim fileName = MakeSafeFileName(defaultName) & "_" & Format(Now, "yyyyMMdd_HHmmss") & ".xlsx"

            Dim exportFolder = strActApplicationTempPath & "Export\"
            Dim fullPath = exportFolder & fileName
            CreateAndClearDirectory(exportFolder)

            Using wb As New XLWorkbook()
                Dim cleanWsName = MakeValidWorksheetName(RemoveSonderzeichen(exportFlexi.strFlexiName, "-", False))
                Dim ws As IXLWorksheet = wb.Worksheets.Add(cleanWsName)

                Try
                    ' Only Show-and-Visible settings are exported, in list order.
                    ' lstClsColSettingsExports keeps them so that list index i refers to sheet
                    ' column i + 1.
                    For i As Integer = 0 To lstClsColSettings.Count - 1
                        If lstClsColSettings(i).Show AndAlso lstClsColSettings(i).Visible Then
                            lngColNumber += 1
                            lstClsColSettingsExports.Add(lstClsColSettings(i))
                            ws.Cell(colIconsLast, lngColNumber).Value = lstClsColSettings(i).ColumnCaption
                        End If
                    Next

                    If lngColNumber > 0 Then
                        Dim rngHead = ws.Range(colIconsLast, 1, colIconsLast, lngColNumber)
                        rngHead.Style.Font.Bold = True
                        rngHead.Style.Font.FontSize = 11
                        ' Theme brushes hold WPF colours. Only R, G and B are copied, so any alpha
                        ' value is dropped.
                        Dim tm As SolidColorBrush = clsThememanager.White
                        Dim bg As SolidColorBrush = clsThememanager.Default_Blue
                        rngHead.Style.Font.FontColor = XLColor.FromArgb(tm.Color.R, tm.Color.G, tm.Color.B)
                        rngHead.Style.Fill.BackgroundColor = XLColor.FromArgb(bg.Color.R, bg.Color.G, bg.Color.B)
                    End If

                    FastDtToExcel_ClosedXml(dt, ws, colIconsLast + 1, 1, lstClsColSettingsExports)

                    ' Zahl keeps the general format. A caption containing (€) switches the column
                    ' to a euro currency format, overriding any Datum, Zeit or Text format set
                    ' just before. lngLast keeps the index of the last column named Farbe.
                    For i = 0 To lngColNumber - 1
                        Dim ci = i + 1
                        Dim col = lstClsColSettingsExports(i)
                        Select Case col.ColumnType
                            Case "Zahl"
                            Case "Datum" : ws.Column(ci).Style.DateFormat.Format = "dd.MM.yyyy"
                            Case "Zeit" : ws.Column(ci).Style.DateFormat.Format = "HH:mm:ss"
                            Case "Text" : ws.Column(ci).Style.NumberFormat.Format = "@"
                        End Select
                        If col.ColumnCaption.Contains("(€)") Then
                            ws.Column(ci).Style.NumberFormat.Format = "#,##0.00 [$€-de-DE]"
                        End If
                        If col.ColumnName = "Farbe" Then lngLast = i
                    Next

                    ' The Farbe column holds colour text that BrushConverter understands, such as
                    ' #FF0000 or Red. Each cell is replaced by a bold, centred Wingdings glyph in
                    ' that colour, or in white when the cell is empty. Text that does not convert
                    ' raises an error, and that cell keeps its raw text.
                    If lngLast <> -1 Then
                        Dim lr = colIconsLast + dt.Rows.Count
                        Dim c = lngLast + 1
                        For r = colIconsLast + 1 To lr
                            Try
                                Dim cell = ws.Cell(r, c)
                                Dim val = cell.GetString()
                                Dim col As SolidColorBrush
                                If String.IsNullOrWhiteSpace(val) Then
                                    col = clsThememanager.White
                                Else
                                    col = CType((New BrushConverter).ConvertFromString(val), SolidColorBrush)
                                End If
                                cell.Style.Font.Bold = True
                                cell.Style.Font.FontColor = XLColor.FromArgb(col.Color.R, col.Color.G, col.Color.B)
                                cell.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                                cell.Style.Font.FontName = "Wingdings"
                                cell.Value = "l"
                            Catch
                            End Try
                        Next
                    End If

                    If lngColNumber > 0 Then
                        ' Math.Max keeps at least one row under the header when the table is
                        ' empty, so the filter range never covers only the header row.
                        Dim lastDataRow = colIconsLast + Math.Max(dt.Rows.Count, 1)
                        ws.Range(colIconsLast, 1, lastDataRow, lngColNumber).SetAutoFilter()
                    End If

                    ' Widths are fitted before the title is written into A1, so a long title does
                    ' not widen column A.
                    If lngColNumber > 0 Then ws.Columns(1, lngColNumber).AdjustToContents()

                    ws.Cell(1, 1).Value = exportFlexi.strFlexiName
                    ws.Cell(1, 1).Style.Font.Bold = True
                    ws.Cell(1, 1).Style.Font.FontSize = 16
                    ' Left(Now, 10) takes the first ten characters of the current time as text,
                    ' which is the date part under a dd.MM.yyyy culture.
                    ws.Cell(2, 1).Value = "Geschäftsjahr " & lngActYear & " | Stand: " & Left(Now, 10) & " | Nutzer: " & strActUsername
                    ws.Cell(2, 1).Style.Font.FontSize = 10
                    Dim cfg As SolidColorBrush = clsThememanager.Default_SlateGray
                    ws.Cell(2, 1).Style.Font.FontColor = XLColor.FromArgb(cfg.Color.R, cfg.Color.G, cfg.Color.B)
                    ws.Cell(3, 1).Style.Font.FontSize = 10
                    ws.Cell(3, 1).Style.Font.FontColor = XLColor.FromArgb(cfg.Color.R, cfg.Color.G, cfg.Color.B)

                    If Not IsNothing(exportFlexi.ViewRowFilter) Then strFilter = GetUCFlexiFilter_GetFilter(exportFlexi)

                    If exportFlexi.FlexiStatus = FlexiStatus.FixedInMemory Then
                        ' For FixedInMemory Flexis, clauses of the form ([Column] in (1, 2, 3))
                        ' are removed and stray und joins are cleaned up. Example: ([ID] in (4,
                        ' 5)) und [Ort] = 'Nord' becomes [Ort] = 'Nord'. If nothing was removed,
                        ' the filter line is left empty.
                        Dim fixedPattern = "\(\[[^\]]+\] in \([0-9, ]+\)\)"
                        Dim cleaned = Regex.Replace(strFilter, fixedPattern, String.Empty).Trim()
                        cleaned = Regex.Replace(cleaned, "^\s*und\s*|\s*und\s*$", String.Empty).Trim()
                        cleaned = Regex.Replace(cleaned, "\s*und\s*(und)?", " und ").Trim()
                        If strFilter = cleaned Then strFilter = "" Else strFilter = cleaned
                    End If

                    ws.Cell(3, 1).Value = "Filter: " & strFilter
                    ' Freezes rows 1 to 5 so the title block and header stay visible while
                    ' scrolling. The cursor starts at the first data cell.
                    ws.SheetView.Freeze(colIconsLast, 0)
                    ws.Cell(colIconsLast + 1, 1).SetActive(True)

                    ' The saved file is also placed on the clipboard as a file drop list, so it
                    ' can be pasted elsewhere as a file.
                    wb.SaveAs(fullPath)
                    System.Windows.Clipboard.SetFileDropList(New StringCollection From {fullPath})
                Catch ex As Exception
                    blnOpenOK = True
                    MsgBox("Fehler beim Excel Export.(" & ex.Message & ")")
                End Try
            End Using

            If Not blnOpenOK Then
                Try
                    ' UseShellExecute opens the file with the program registered for .xlsx, the
                    ' same registration CanOpenExcelFiles checked. Errors here are ignored.
                    Dim psi As New ProcessStartInfo(fullPath) With {.UseShellExecute = True}
                    Process.Start(psi)
                Catch
                End Try
            End If

        Catch ex As Exception
            MsgBox("2" & ex.Message)

        Finally
            ' Runs on every path, including the early exit for a missing table.
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds one sheet per configured export source of a DBObjectID, using ClosedXML. Sources come
    ''' from tblDBExcelSource and their columns from tblDBExcelColumns in the local SQLite database.
    ''' Each source's SQL runs against SQL Server, and its rows are written under a header in row 4.
    ''' All sheets go into one file with a random name, which is put on the clipboard and opened.
    ''' </summary>
    Public Async Function ExportToExcel_ClosedXml(ByVal DBObjectID As Long) As Task

        Try
            SetLoadingMainWindowMini(True, "Exceldaten werden geladen...", 30, True)

            Dim colIconsLast As Integer = 4 'ist immer 4, da in der 4 zeile die Excelverlinkung eingetragen wird
            Dim dt As DataTable
            'Erster Schritt - Excel layout holen
            Dim sqlLite As String
            Dim lstExcelHelpers As New List(Of String)
            Dim lstColSettingsTitles As New List(Of String)
            Dim lstExcelNames As New List(Of String)
            Dim lstExcelNamesIds As New List(Of Long)
            Dim lstExcelFixCols As New List(Of Long)

            ' The five lists are filled in parallel, so index m refers to the same source in each.
            ' Sheets are added in query order, highest OrderPosition first.
            sqlLite = "SELECT * FROM tblDBExcelSource WHERE DBObjectID=@DBObjectID ORDER BY OrderPosition DESC"

            Using cnSQL As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                Using cmdEx As SQLiteCommand = New SQLiteCommand(sqlLite, cnSQL)
                    cmdEx.Parameters.AddWithValue("@DBObjectID", DBObjectID)
                    Using drSQL1 = cmdEx.ExecuteReader
                        While drSQL1.Read
                            lstExcelHelpers.Add(drSQL1("Source"))
                            lstColSettingsTitles.Add(drSQL1("Überschrift"))
                            lstExcelNames.Add(drSQL1("RegisterName"))
                            lstExcelNamesIds.Add(drSQL1("ExcelSourceID"))
                            lstExcelFixCols.Add(Nz(drSQL1("FixiertColumn"), 0))
                        End While
                    End Using
                End Using
            End Using


            Dim exportFolder As String = strActApplicationTempPath & "Export\"
            ' A new Guid per export keeps file names unique.
            Dim fullPath As String = exportFolder & "Export_" & Guid.NewGuid().ToString() & ".xlsx"

            CreateAndClearDirectory(exportFolder)

            Using wb As New XLWorkbook()

                'Für jede Tabelle einen Register/Sheet anlegen:
                For m = 0 To lstExcelHelpers.Count - 1
                    ' This local list is separate from the module field of the same name.
                    Dim lstColSettings_Proc As New List(Of String)
                    Dim lstColSettings_Add As New List(Of String)
                    Dim lngColNumber As Integer = 0

                    sqlLite = "SELECT * FROM tblDBExcelColumns WHERE ExcelSourceID=@ExcelSourceID ORDER BY OrderPosition"

                    Using cnSQL As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                        Using cmdEx As SQLiteCommand = New SQLiteCommand(sqlLite, cnSQL)
                            cmdEx.Parameters.AddWithValue("@ExcelSourceID", lstExcelNamesIds(m))
                            Using drSQL1 = cmdEx.ExecuteReader
                                While drSQL1.Read
                                    ' Each column is stored as twelve pipe-separated fields: 0
                                    ' name, 1 caption, 4 type, 7 column formula, 8 its comment, 10
                                    ' column comment, 11 visibility. A pipe inside any value would
                                    ' shift all later fields.
                                    lstColSettings_Proc.Add(drSQL1("ColumnName") & "|" & drSQL1("ColumnCaption") & "|" & drSQL1("DefaultWidth") & "|" & drSQL1("OrderPosition") & "|" & drSQL1("ColumnType") & "|" & drSQL1("ColumnAlignment") & "|" & drSQL1("Format") & "|" & drSQL1("Spaltenformel") & "|" & drSQL1("Spaltenformelkommentar") & "|" & drSQL1("Zellenformel") & "|" & drSQL1("Spaltenkommentar") & "|" & drSQL1("Visible"))
                                End While
                            End Using
                        End Using
                    End Using

                    Dim ws As IXLWorksheet = wb.Worksheets.Add(MakeValidWorksheetName(lstExcelNames(m)))

                    ' Visible columns get consecutive sheet columns starting at 1, and their
                    ' captions go into row 4. lstColSettings_Add keeps them in the same order for
                    ' formatting.
                    For i = 0 To lstColSettings_Proc.Count - 1
                        If Split(lstColSettings_Proc(i), "|")(11) = "True" Then
                            lngColNumber += 1
                            lstColSettings_Add.Add(lstColSettings_Proc(i))
                            ws.Cell(colIconsLast, lngColNumber).Value = Split(lstColSettings_Proc(i), "|")(1)
                        End If
                    Next

                    If lngColNumber > 0 Then
                        Dim rngHead = ws.Range(colIconsLast, 1, colIconsLast, lngColNumber)
                        rngHead.Style.Font.Bold = True
                        rngHead.Style.Font.FontSize = 11
                        Dim tm As SolidColorBrush = clsThememanager.White
                        Dim bg As SolidColorBrush = clsThememanager.Default_Blue
                        rngHead.Style.Font.FontColor = XLColor.FromArgb(tm.Color.R, tm.Color.G, tm.Color.B)
                        rngHead.Style.Fill.BackgroundColor = XLColor.FromArgb(bg.Color.R, bg.Color.G, bg.Color.B)
                    End If

                    'In das Register/Sheet exportieren
                    Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        ' @ClientID and @Year in the stored SQL are replaced by the current client
                        ' and year as literal numbers, and the replaced text is stored back in the
                        ' list. Example: WHERE ClientID=@ClientID becomes WHERE ClientID=12.
                        If InStr(lstExcelHelpers(m), "@") > 0 Then lstExcelHelpers(m) = Replace(Replace(lstExcelHelpers(m), "@ClientID", CStr(lngActClientID)), "@Year", CStr(lngActYear))
                        Using cmd As SqlCommand = New SqlCommand(lstExcelHelpers(m), cn)
                            Using dr As SqlDataReader = cmd.ExecuteReader()
                                dt = New DataTable
                                dt.Load(dr)
                            End Using
                        End Using
                    End Using
                    ' Data starts in row 5, directly under the header.
                    FastDtToExcel2_ClosedXml(dt, ws, colIconsLast + 1, lstColSettings_Add)

                    ' Unlike the Flexi export, Zeit here includes the date, and Währung gives the
                    ' euro currency format.
                    For i = 0 To lngColNumber - 1
                        Select Case Split(lstColSettings_Add(i), "|")(4)
                            Case "Datum" : ws.Column(i + 1).Style.DateFormat.Format = "dd.MM.yyyy"
                            Case "Zeit" : ws.Column(i + 1).Style.DateFormat.Format = "dd.MM.yyyy HH:mm:ss"
                            Case "Währung" : ws.Column(i + 1).Style.NumberFormat.Format = "#,##0.00 [$€-de-DE]"
                            Case "Text" : ws.Column(i + 1).Style.NumberFormat.Format = "@"
                        End Select
                    Next

                    If lngColNumber > 0 Then
                        ' The filter spans the header and all data rows. With an empty table it
                        ' covers only row 4.
                        ws.Range(colIconsLast, 1, colIconsLast + dt.Rows.Count, lngColNumber).SetAutoFilter()
                    End If

                    ' Widths are fitted before the title is written, so A1's long title does not
                    ' set the width of column A.
                    ws.Columns().AdjustToContents()

                    ws.Cell(1, 1).Value = lstColSettingsTitles(m)
                    ws.Cell(1, 1).Style.Font.Bold = True
                    ws.Cell(1, 1).Style.Font.FontSize = 16
                    ws.Cell(2, 1).Value = "Geschäftsjahr " & lngActYear & " | Stand: " & Left(Now, 10) & " | Nutzer: " & strActUsername
                    ws.SheetView.Freeze(colIconsLast, 0)


                Next m

                ' The workbook is saved once, after every sheet is built.
                wb.SaveAs(fullPath)

            End Using

            Try
                System.Windows.Clipboard.SetFileDropList(New StringCollection From {fullPath})
            Catch
            End Try

            Try
                Dim psi As New ProcessStartInfo(fullPath) With {.UseShellExecute = True}
                Process.Start(psi)
            Catch
            End Try

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        End Try

    End Function

    ''' <summary>
    ''' Picks the export route: Excel interop when Excel is registered, otherwise ClosedXML if some
    ''' program opens .xlsx files, otherwise a message naming suitable programs. Errors end in a
    ''' message box.
    ''' </summary>
    Public Async Sub ExportFlexiToExcelHelper(exportFlexi As UC_Flexi)

        Try
            If Type.GetTypeFromProgID("Excel.Application") IsNot Nothing Then
                ' ExportFlexiToExcel is an Async Sub whose only Await sits in the branch for a
                ' missing Excel. That branch cannot be reached after the check above, so the
                ' method runs to completion before the collection below.
                ExportFlexiToExcel(exportFlexi)
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Else
                If CanOpenExcelFiles() Then
                    Await ExportFlexiToExcel_ClosedXml(exportFlexi)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                Else
                    Await ShowMessageBox(CurrentWindow, "Kein Anzeigeprogramm gefunden", "Es wurde kein Programm zum Öffnen von Excel-Dateien (.xlsx) gefunden." & vbCrLf & "Bitte installieren Sie Microsoft Excel, OpenOffice, LibreOffice oder ein kompatibles Programm und versuchen es dann erneut.", "Ok", "", "", "", 0)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the selected rows of the main grid into a new workbook in a running Excel and leaves
    ''' it open, unsaved, for the user. The layout matches the ClosedXML variant: title rows 1 to 3,
    ''' header in row 5 and data from row 6. Row 4 adds SUBTOTAL formulas for columns whose formula
    ''' setting starts with SUM.
    ''' </summary>
    Public Async Sub ExportFlexiToExcel(exportFlexi As UC_Flexi)
        Try
            If Type.GetTypeFromProgID("Excel.Application") Is Nothing Then
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Excel scheint nicht installiert zu sein.", "Ok", "", "", "", 0)
                Exit Sub
            End If

            SetLoadingMainWindowMini(True, "Exceldaten werden geladen...", 30, True)

            ' blnOpenOK becomes True when something fails, and then the workbook is closed and
            ' Excel quit.
            Dim blnOpenOK As Boolean = False
            Dim colIconsLast As Byte = 5
            Dim strFilter As String = ""
            Dim lngColNumber As Integer = 0


            '----------------------------------------------
            'Vorbereiten

            Dim lstClsColSettingsExports As New List(Of FlexiColumnDetails)
            ' Sets the module field that FastDGSelectedToExcel reads, so this has to happen before
            ' the grid is written.
            lstClsColSettings = exportFlexi.lstClsColSettings


            '-----------------------------------------------
            'Excelfunktionen befüllen:
            Dim excelApp As New Microsoft.Office.Interop.Excel.Application
            Dim excelWorkbooks As Microsoft.Office.Interop.Excel.Workbooks = excelApp.Workbooks
            Dim excelWorkbook As Microsoft.Office.Interop.Excel.Workbook = excelWorkbooks.Add
            ' Workbooks.Add makes the new workbook active, so ActiveSheet is its first sheet.
            Dim activeSheet As Microsoft.Office.Interop.Excel.Worksheet = excelApp.ActiveSheet

            Try

                With excelApp
                    ' Screen updates stay off until the sheet is complete. Automatic calculation
                    ' lets the SUBTOTAL formulas show their values.
                    .ScreenUpdating = False
                    .Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                    ' The sheet name only passes through RemoveSonderzeichen. A name Excel rejects
                    ' raises an error and leads to the failure branch.
                    activeSheet.Name = RemoveSonderzeichen(exportFlexi.strFlexiName, "-", False)
                    'Für jeden eingestellten Datensatz
                    For i As Integer = 0 To lstClsColSettings.Count - 1
                        If lstClsColSettings.Item(i).Show And lstClsColSettings.Item(i).Visible Then
                            lngColNumber += 1
                            lstClsColSettingsExports.Add(lstClsColSettings.Item(i))
                            .Cells(colIconsLast, lngColNumber) = lstClsColSettings.Item(i).ColumnCaption
                        End If
                    Next

                    ' With no visible column, Cells(5, 0) is not a valid cell, and the export ends
                    ' in the failure branch.
                    Dim rng As Microsoft.Office.Interop.Excel.Range = .Range(.Cells(colIconsLast, 1), .Cells(colIconsLast, lngColNumber))
                    rng.Font.Bold = True
                    rng.Font.Size = 11
                    Dim tm As SolidColorBrush = clsThememanager.White
                    Dim bg As SolidColorBrush = clsThememanager.Default_Blue
                    ' VB's RGB packs red, green and blue into the integer Excel expects for
                    ' colours.
                    rng.Font.Color = RGB(tm.Color.R, tm.Color.G, tm.Color.B)
                    rng.Interior.Color = RGB(bg.Color.R, bg.Color.G, bg.Color.B)

                    .UseSystemSeparators = True

                    ' Rows come from the selected items of the grid on the page of the active
                    ' DBObjectID. exportFlexi supplies the columns, name and filter.
                    Dim dgMain As DataGrid = DicMainPages(lngActDBObjectID).getUC_Flexi.GetDGMain

                    FastDGSelectedToExcel(dgMain, activeSheet, colIconsLast + 1, 1) ' Füllt die Datagrids drunter
                    Dim FirstRow As Integer = colIconsLast + 1
                    ' Example: 3 selected rows fill rows 6 to 8. With no selection LastRow is 5,
                    ' and no formulas are written.
                    Dim LastRow = FirstRow + dgMain.SelectedItems.Count - 1
                    Dim RowFormula As Integer = colIconsLast - 1


                    'SUM FUnktionen anlegen
                    If LastRow >= FirstRow Then
                        For colpro As Integer = 0 To lngColNumber - 1
                            ' The Formel setting is split at semicolons, and its first part is the
                            ' function keyword; only SUM is handled. SUBTOTAL with code 9 sums
                            ' only the rows the filter leaves visible. Example: column 3 with data
                            ' in rows 6 to 8 gets =SUBTOTAL(9,C6:C8) in cell C4.
                            Dim lstFormel = lstClsColSettingsExports.Item(colpro).Formel.Split(";"c)
                            If lstFormel.Length > 0 Then
                                Dim newcolpro As Integer = colpro + 1
                                'Setzen von Summenformeln unter dem Filter
                                Dim strFunktion As String = ""
                                Select Case lstFormel(0).ToUpper
                                    Case "SUM"
                                        strFunktion = "=SUBTOTAL(9," & activeSheet.Cells(FirstRow, newcolpro).Address(False, False) & ":" & activeSheet.Cells(LastRow, newcolpro).Address(False, False) & ")"
                                End Select

                                If strFunktion <> "" Then
                                    activeSheet.Cells(RowFormula, newcolpro).Formula = strFunktion
                                    activeSheet.Cells(RowFormula, newcolpro).Font.Bold = True
                                    activeSheet.Cells(RowFormula, newcolpro).NumberFormat = activeSheet.Columns.Item(newcolpro).NumberFormat
                                End If
                            End If
                        Next
                    End If

                    'Zuerst Layout anpassen:
                    Dim lngLastCol As Integer = -1
                    For i = 0 To lngColNumber - 1
                        Dim newi As Integer = i + 1
                        ' Formats are applied to whole columns after the data is in. A caption
                        ' containing (€) also gets the built-in currency style.
                        Select Case lstClsColSettingsExports.Item(i).ColumnType
                            Case "Zahl"
                            Case "Datum"
                                activeSheet.Columns.Item(newi).numberFormat = "DD.MM.YYYY"
                            Case "Zeit"
                                activeSheet.Columns.Item(newi).numberFormat = "HH:MM:SS"
                            Case "Text"
                                activeSheet.Columns.Item(newi).numberFormat = "@"
                            Case Else
                        End Select
                        If lstClsColSettingsExports.Item(i).ColumnCaption.Contains("(€)") Then
                            activeSheet.Columns.Item(newi).Style = "currency"
                        End If
                        If lstClsColSettingsExports.Item(i).ColumnName = "Farbe" Then
                            lngLastCol = i
                        End If
                    Next

                    ' The loop runs from the first data row to the used-range row count plus the
                    ' Farbe column index. Example: 8 used rows and Farbe at index 2 cover rows 6
                    ' to 10, and empty cells get a white glyph.
                    If lngLastCol <> -1 Then
                        Dim Lastrow1 As Integer = activeSheet.UsedRange.Rows.Count + lngLastCol
                        Dim LastCol1 As Integer = lngLastCol + 1
                        For ii As Integer = colIconsLast + 1 To Lastrow1
                            Try
                                Dim myCell = activeSheet.Cells(ii, LastCol1)
                                Dim brZellFarbe As SolidColorBrush
                                ' Empty cells take white. Other text is converted with
                                ' BrushConverter, and a failed conversion leaves that cell as it
                                ' was.
                                If Len(myCell.value) = 0 Then
                                    brZellFarbe = clsThememanager.White
                                Else
                                    brZellFarbe = New System.Windows.Media.BrushConverter().ConvertFromString(myCell.value)
                                End If
                                myCell.Font.Bold = True
                                myCell.Font.Color = RGB(brZellFarbe.Color.R, brZellFarbe.Color.G, brZellFarbe.Color.B)
                                myCell.HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                                myCell.Font.Name = "Wingdings"
                                myCell.value = "l"
                            Catch ex1 As Exception

                            End Try

                        Next
                    End If

                    Try
                        ' Errors from setting the AutoFilter are ignored, so the export continues
                        ' without a filter.
                        excelApp.Range(.Cells(colIconsLast, 1), .Cells(colIconsLast, lngColNumber)).AutoFilter(1,
                                          "AutoFilter", XlAutoFilterOperator.xlFilterCellColor,
                                          "AutoFilter", True)
                    Catch ex As Exception

                    End Try

                    ' Autofit runs before the title is written, so A1's title does not set the
                    ' width of column A.
                    .Columns("A:BZ").Columns.autofit

                    With .Range("A1:A1")
                        .Font.Bold = True
                        .Font.Size = 16
                    End With

                    With .Range("A2:A2")
                        .Font.Size = 10
                        Dim cfg As SolidColorBrush = clsThememanager.Default_SlateGray
                        .Font.Color = RGB(cfg.Color.R, cfg.Color.G, cfg.Color.B)
                    End With
                    .Cells(1, 1) = exportFlexi.strFlexiName
                    .Cells(2, 1) = "Geschäftsjahr " & lngActYear & " | Stand: " & Left(Now, 10) & " | Nutzer: " & strActUsername

                    With .Range("A3:A3")
                        .Font.Size = 10
                        Dim cfg As SolidColorBrush = clsThememanager.Default_SlateGray
                        .Font.Color = RGB(cfg.Color.R, cfg.Color.G, cfg.Color.B)
                    End With

                    ' Filter text is built and cleaned the same way as in the ClosedXML Flexi
                    ' export, so both variants show the same filter line.
                    If Not IsNothing(exportFlexi.ViewRowFilter) Then strFilter = GetUCFlexiFilter_GetFilter(exportFlexi)

                    If exportFlexi.FlexiStatus = FlexiStatus.FixedInMemory Then
                        Dim fixedPattern = "\(\[[^\]]+\] in \([0-9, ]+\)\)"
                        Dim cleaned = Regex.Replace(strFilter, fixedPattern, String.Empty).Trim()
                        cleaned = Regex.Replace(cleaned, "^\s*und\s*|\s*und\s*$", String.Empty).Trim()
                        cleaned = Regex.Replace(cleaned, "\s*und\s*(und)?", " und ").Trim()

                        If strFilter = cleaned Then
                            strFilter = ""
                        Else
                            strFilter = cleaned
                        End If
                    End If

                    .Cells(3, 1) = "Filter: " & strFilter

                    ' Selecting the first data cell before setting FreezePanes freezes rows 1 to
                    ' 5.
                    .Cells(colIconsLast + 1, 1).Select()
                    .ActiveWindow.FreezePanes = True

                    .ScreenUpdating = True
                    ' Making Excel visible hands the unsaved workbook to the user.
                    .Visible = True
                End With
            Catch ex As Exception
                blnOpenOK = True
                MsgBox("Fehler beim Excel Export.(" & ex.Message & ")")
            End Try

            ' On failure the workbook is closed without saving and Excel quit. On success Excel
            ' stays open, and only the sheet, workbook and workbooks references are released here.
            If blnOpenOK Then
                Try
                    NAR(activeSheet)
                    excelWorkbook.Close(SaveChanges:=False)
                    NAR(excelWorkbook)
                    NAR(excelWorkbooks)
                    excelApp.Quit()
                    NAR(excelApp)
                Catch ex As Exception
                End Try
            Else
                Try
                    Runtime.InteropServices.Marshal.ReleaseComObject(activeSheet)
                    Runtime.InteropServices.Marshal.ReleaseComObject(excelWorkbook)
                    Runtime.InteropServices.Marshal.ReleaseComObject(excelWorkbooks)
                    activeSheet = Nothing
                    excelWorkbook = Nothing
                    excelWorkbooks = Nothing
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                Catch
                End Try

            End If

            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        Catch ex As Exception
            MsgBox("2" & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same routing as ExportFlexiToExcelHelper, for the configured multi-sheet export of
    ''' a DBObjectID.
    ''' </summary>
    Public Async Sub ExportToExcelHelper(ByVal DBObjectID As Long)

        Try
            If Type.GetTypeFromProgID("Excel.Application") IsNot Nothing Then
                ' ExportToExcel only awaits when Excel is missing, so here it runs to completion
                ' before the collection.
                ExportToExcel(DBObjectID)
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Else
                If CanOpenExcelFiles() Then
                    Await ExportToExcel_ClosedXml(DBObjectID)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                Else
                    Await ShowMessageBox(CurrentWindow, "Kein Anzeigeprogramm gefunden", "Es wurde kein Programm zum Öffnen von Excel-Dateien (.xlsx) gefunden." & vbCrLf & "Bitte installieren Sie Microsoft Excel, OpenOffice, LibreOffice oder ein kompatibles Programm und versuchen es dann erneut.", "Ok", "", "", "", 0)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the configured multi-sheet export in a running Excel. There is one sheet per source
    ''' from tblDBExcelSource, with column settings from tblDBExcelColumns and data from SQL Server.
    ''' Formula texts go in row 3, the header in row 4 and data from row 5. A failure on any sheet
    ''' closes the workbook, quits Excel and ends the export.
    ''' </summary>
    Public Async Sub ExportToExcel(ByVal DBObjectID As Long)
        If Type.GetTypeFromProgID("Excel.Application") Is Nothing Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Excel scheint nicht installiert zu sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        SetLoadingMainWindowMini(True, "Exceldaten werden geladen...", 30, True)

        Dim intLayoutHegiht As Byte = 4
        Dim blnOpenOK As Boolean = False
        Dim dt As DataTable
        'Erster Schritt - Excel layout holen
        Dim sqlLite As String
        Dim lstExcelHelpers As New List(Of String)
        Dim lstColSettingsTitles As New List(Of String)
        Dim lstExcelNames As New List(Of String)
        Dim lstExcelNamesIds As New List(Of Long)
        Dim lstColSettings_Add As New List(Of String)
        Dim lstExcelFixCols As New List(Of Long)

        ' Sources arrive highest OrderPosition first. Each later sheet is inserted to the left of
        ' the existing ones, so the tabs end up in ascending OrderPosition from left to right.
        sqlLite = "SELECT *
        FROM tblDBExcelSource
        WHERE DBObjectID=@DBObjectID
        ORDER BY OrderPosition DESC"


        Using cnSQL As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmdEx As SQLiteCommand = New SQLiteCommand(sqlLite, cnSQL)
                cmdEx.Parameters.AddWithValue("@DBObjectID", DBObjectID)
                Using drSQL1 = cmdEx.ExecuteReader
                    While drSQL1.Read
                        lstExcelHelpers.Add(drSQL1("Source"))
                        lstColSettingsTitles.Add(drSQL1("Überschrift"))
                        lstExcelNames.Add(drSQL1("RegisterName"))
                        lstExcelNamesIds.Add(drSQL1("ExcelSourceID"))
                        lstExcelFixCols.Add(Nz(drSQL1("FixiertColumn"), 0))
                    End While
                End Using
            End Using
        End Using


        '---------------------------------------------
        'jetzt geht es mit Excel los
        Dim excelApp As New Microsoft.Office.Interop.Excel.Application
        ' The first source uses the sheet the new workbook starts with. Later sources get sheets
        ' added at the end of each loop pass.
        Dim excelWorkbooks As Microsoft.Office.Interop.Excel.Workbooks = excelApp.Workbooks
        Dim excelWorkbook As Microsoft.Office.Interop.Excel.Workbook = excelWorkbooks.Add
        Dim sheExcel As Microsoft.Office.Interop.Excel.Worksheet = excelApp.ActiveSheet

        Dim maxAnzahl As Integer

        'Hier für jede Tabelle einen Register/Sheet anlegen:
        For m = 0 To lstExcelHelpers.Count - 1
            Dim lngColNumber As Integer = 0
            ' The module field is replaced for each source, while lstColSettings_Add is cleared
            ' only when another sheet follows.
            lstColSettings_Proc = New List(Of String)

            sqlLite = "SELECT *
            FROM tblDBExcelColumns
            WHERE ExcelSourceID=@ExcelSourceID
            ORDER BY OrderPosition"

            Using cnSQL As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                Using cmdEx As SQLiteCommand = New SQLiteCommand(sqlLite, cnSQL)
                    cmdEx.Parameters.AddWithValue("@ExcelSourceID", lstExcelNamesIds(m))
                    Using drSQL1 = cmdEx.ExecuteReader
                        While drSQL1.Read
                            lstColSettings_Proc.Add(drSQL1("ColumnName") & "|" & drSQL1("ColumnCaption") & "|" & drSQL1("DefaultWidth") & "|" & drSQL1("OrderPosition") & "|" & drSQL1("ColumnType") & "|" & drSQL1("ColumnAlignment") & "|" & drSQL1("Format") & "|" & drSQL1("Spaltenformel") & "|" & drSQL1("Spaltenformelkommentar") & "|" & drSQL1("Zellenformel") & "|" & drSQL1("Spaltenkommentar") & "|" & drSQL1("Visible"))
                        End While
                    End Using
                End Using
            End Using

            Try
                With excelApp
                    .ScreenUpdating = False
                    .Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
                    ' RegisterName is used unchanged. A name Excel rejects raises an error and
                    ' leads to the failure branch.
                    sheExcel.Name = lstExcelNames(m)

                    For i = 0 To lstColSettings_Proc.Count - 1
                        If Split(lstColSettings_Proc(i), "|")(11) = "True" Then
                            lngColNumber += 1
                            lstColSettings_Add.Add(lstColSettings_Proc(i))
                            .Cells(intLayoutHegiht, lngColNumber) = Split(lstColSettings_Proc(i), "|")(1)
                        End If
                    Next

                    With .Range(.Cells(intLayoutHegiht, 1), .Cells(intLayoutHegiht, lngColNumber))
                        .Font.Bold = True
                        .Font.Size = 11
                        Dim tm As SolidColorBrush = clsThememanager.White
                        Dim bg As SolidColorBrush = clsThememanager.Default_Blue
                        .Font.Color = RGB(tm.Color.R, tm.Color.G, tm.Color.B)
                        .Interior.Color = RGB(bg.Color.R, bg.Color.G, bg.Color.B)
                    End With

                    'In das Register/Sheet exportieren
                    Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        If InStr(lstExcelHelpers(m), "@") > 0 Then lstExcelHelpers(m) = Replace(Replace(lstExcelHelpers(m), "@ClientID", CStr(lngActClientID)), "@Year", CStr(lngActYear))
                        Using cmd As SqlCommand = New SqlCommand(lstExcelHelpers(m), cn)
                            ' CommandTimeout 0 lets the export query run without a time limit.
                            cmd.CommandTimeout = 0

                            Using dr As SqlDataReader = cmd.ExecuteReader()
                                dt = New DataTable("DT")
                                dt.Load(dr)
                            End Using
                        End Using
                    End Using
                    ' The full settings list is passed because FastDtToExcel2 filters on
                    ' visibility itself. The range starts at row 5, spans as many rows as the
                    ' table has, and runs across the visible columns.
                    FastDtToExcel2(dt, sheExcel, intLayoutHegiht + 1, 1, intLayoutHegiht + 1 + dt.Rows.Count - 1, lngColNumber, 1, lstColSettings_Proc)

                    For i = 0 To lngColNumber - 1
                        Select Case Split(lstColSettings_Add(i), "|")(4)
                            Case "Zahl"
                            Case "Datum"
                                sheExcel.Columns.Item(i + 1).numberFormat = "DD.MM.YYYY"
                            Case "Zeit"
                                sheExcel.Columns.Item(i + 1).numberFormat = "DD.MM.YYYY HH:MM:SS"
                            Case "Währung"
                                sheExcel.Columns.Item(i + 1).Style = "currency"
                            Case "Text"
                                sheExcel.Columns.Item(i + 1).numberFormat = "@"
                            Case Else
                        End Select
                        ' A non-empty column formula from field 7 goes into row 3 above the
                        ' header, where text starting with = becomes a formula. Field 8 is
                        ' attached to it as a cell comment, and field 10 is attached to the header
                        ' cell.
                        If Len(Split(lstColSettings_Add(i), "|")(7)) > 0 Then
                            .Cells(intLayoutHegiht - 1, i + 1) = Split(lstColSettings_Add(i), "|")(7)
                            .Cells(intLayoutHegiht - 1, i + 1).Font.Bold = True

                            If Len(Split(lstColSettings_Add(i), "|")(8)) > 0 Then
                                .Range(.Cells(intLayoutHegiht - 1, i + 1), .Cells(intLayoutHegiht - 1, i + 1)).AddComment(Split(lstColSettings_Add(i), "|")(8))
                            End If

                        End If
                        maxAnzahl = Len(Split(lstColSettings_Add(i), "|")(8)) + maxAnzahl
                        If Len(Split(lstColSettings_Add(i), "|")(10)) > 0 Then
                            excelApp.Range(.Cells(intLayoutHegiht, i + 1), .Cells(intLayoutHegiht, i + 1)).AddComment(Split(lstColSettings_Add(i), "|")(10))
                        End If
                    Next

                    Try
                        excelApp.Range(.Cells(intLayoutHegiht, 1), .Cells(intLayoutHegiht, lngColNumber)).AutoFilter(1, "AutoFilter", XlAutoFilterOperator.xlFilterCellColor, "AutoFilter", True)
                    Catch ex As Exception

                    End Try

                    .Columns("A:BZ").Columns.autofit

                    With .Range("A1:A1")
                        .Font.Bold = True
                        .Font.Size = 16
                    End With

                    With .Range("A2:A2")
                        .Font.Size = 10
                        Dim cfg As SolidColorBrush = clsThememanager.Default_SlateGray
                        .Font.Color = RGB(cfg.Color.R, cfg.Color.G, cfg.Color.B)
                    End With
                    .Cells(1, 1) = lstColSettingsTitles(m)
                    .Cells(2, 1) = "Geschäftsjahr " & lngActYear & " | Stand: " & Left(Now, 10) & " | Nutzer: " & strActUsername

                    .Cells(intLayoutHegiht + 1, 1).Select()
                    .ActiveWindow.FreezePanes = True

                    ' FixiertColumn sets a vertical split, so that many columns stay frozen in
                    ' addition to rows 1 to 4. Example: a value of 2 keeps columns A and B in
                    ' view.
                    If lstExcelFixCols(m) > 0 Then
                        sheExcel.Application.ActiveWindow.SplitColumn = lstExcelFixCols(m)
                        sheExcel.Application.ActiveWindow.FreezePanes = True
                    End If
                End With
            Catch ex As Exception
                ' Here blnOpenOK signals that building this sheet failed.
                blnOpenOK = True
                MsgBox("Fehler beim Excel Export.(" & ex.Message & ")")
            End Try

            If blnOpenOK Then
                Try
                    NAR(sheExcel)
                    excelWorkbook.Close(SaveChanges:=False)
                    NAR(excelWorkbook)
                    NAR(excelWorkbooks)
                    excelApp.Quit()
                    NAR(excelApp)
                Catch ex As Exception
                End Try
                ' Excel is quit and released, so the export ends here.
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                Exit Sub
            End If

            ' Sheets.Add inserts before the active sheet, and Sheets(1) is then activated, so
            ' sheExcel points at the newly added leftmost sheet.
            If m + 1 <= lstExcelHelpers.Count - 1 Then
                excelApp.Sheets.Add()
                excelApp.Sheets(1).activate
                sheExcel = excelApp.ActiveSheet
                lstColSettings_Add.Clear()
            End If
        Next m

        excelApp.Visible = True
        excelApp.ScreenUpdating = True

        Try
            Runtime.InteropServices.Marshal.ReleaseComObject(sheExcel)
            Runtime.InteropServices.Marshal.ReleaseComObject(excelWorkbook)
            Runtime.InteropServices.Marshal.ReleaseComObject(excelWorkbooks)
            ' Only this process's references are dropped; the visible Excel window keeps running
            ' for the user.
            Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)
            sheExcel = Nothing
            excelWorkbook = Nothing
            excelWorkbooks = Nothing
            excelApp = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch


        End Try

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

    End Sub

    ''' <summary>
    ''' Creates an empty Kataster import template in Excel and saves it on the desktop. Row 1 holds
    ''' group titles, row 2 field labels, row 3 the control field IDs and row 4 the type of each
    ''' column. The first 11 columns are the fixed head fields that ReadKatasterExcelvorlage reads
    ''' by position. One column per control field of the active Kataster follows them.
    ''' </summary>
    Public Async Sub CreateKatasterExcelvorlage()
        ' Nothing happens unless the dialog returns True.
        If Await ShowMessageBox(CurrentWindow, "Excelvorlage erstellen", "Möchten Sie die Kataster-Excelvorlage jetzt erstellen?", "Ja", "Nein", "", "", 0) Then

            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            Try
                Dim xlapp As New Microsoft.Office.Interop.Excel.Application
                Dim xlWB As Microsoft.Office.Interop.Excel.Workbook
                Dim xlWS As Microsoft.Office.Interop.Excel.Worksheet

                xlWB = xlapp.Workbooks.Add
                xlWS = xlapp.ActiveSheet

                ' Counts the further columns of the current category, so its title in row 1 can be
                ' merged across them.
                Dim intMergeColStart As Long
                Dim strKatasterShortName As String = DicMainPages(lngActDBObjectID).strActKatasterShortName
                Dim ObjectKatasterStandardID As Long = DicMainPages(lngActDBObjectID).ActObjectKatasterStandardID

                Dim CellColStart As Long = 1
                Dim CellRow As Long = 1

                Dim lngColColorR As Integer = 25 'dunkelblau
                Dim lngColColorG As Integer = 112
                Dim lngColColorB As Integer = 189

                Dim lngColColorkatR As Integer = 232 'hellblau
                Dim lngColColorkatG As Integer = 241
                Dim lngColColorkatB As Integer = 249

                'Erst einen Sheet anlegen, der die Kopfdatenfelder beschreibt:

                xlWS.Name = "Kataster_" & strKatasterShortName
                xlWS.Cells(CellRow, CellColStart).Value = "Kopfdaten"
                xlWS.Cells(CellRow, CellColStart).Interior.Color = RGB(lngColColorR, lngColColorG, lngColColorB)
                xlWS.Cells(CellRow, CellColStart).Font.Color = RGB(255, 255, 255)

                ' Labels that start with * and are written in red mark the columns the importer
                ' requires: object number, inspector and section.
                xlWS.Cells(CellRow + 1, CellColStart).Value = "*Objektnummer"
                xlWS.Cells(CellRow + 1, CellColStart).Font.Color = RGB(255, 0, 0)
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                ' Row 3 holds the control field IDs the importer needs. Its height is set to 2 so
                ' it hardly shows.
                xlWS.Cells(CellRow + 2, CellColStart).RowHeight = 2
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Ganzzahl"


                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Objektart"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Text"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Letzte Kontrolle"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Datum"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Nächste Kontrolle"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Datum"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Kontrollart"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Text"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "*Kontrolleur (Personalnummer)"
                xlWS.Cells(CellRow + 1, CellColStart).Font.Color = RGB(255, 0, 0)

                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Zahl"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "*Ortsdetails (NKAbschnittID)"
                xlWS.Cells(CellRow + 1, CellColStart).Font.Color = RGB(255, 0, 0)

                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Zahl"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Längengrad (WGS 84)"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Zahl"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "Breitengrad (WGS 84)"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Zahl"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "GPS-String"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Text"
                CellColStart += 1
                xlWS.Cells(CellRow + 1, CellColStart).Value = "KM"
                xlWS.Cells(CellRow + 2, CellColStart).Value = ""
                xlWS.Cells(CellRow + 3, CellColStart).Value = "Zahl"

                ' Merges Kopfdaten across the 11 fixed columns, A to K. CellColStart then moves to
                ' column 12, where the control fields begin.
                xlWS.Range(xlWS.Cells(1, 1), xlWS.Cells(1, CellColStart)).Merge()
                CellColStart += 1


                'Jetzt die Katasterid füllen:
                Dim lstClsKatasterKategories As New List(Of String)
                Dim SQL As String

                ' Each returned field gives one column, in TabIndex order, grouped under its
                ' KatasterKategorie.
                SQL = "SELECT * FROM tblObjectServerKontrollField
            WHERE ClientID=@ClientID AND CynerenKunde=@Kunde and ObjectKatasterStandardID=@KatasterStandardID
            ORDER BY TabIndex"

                Using SQLconnLite As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Using cmdEx As SqlCommand = New SqlCommand(SQL, SQLconnLite)
                        cmdEx.Parameters.Add("@ClientID", Data.SqlDbType.Int).Value = lngActClientID
                        cmdEx.Parameters.AddWithValue("@Kunde", strActKunde)
                        cmdEx.Parameters.AddWithValue("@KatasterStandardID", ObjectKatasterStandardID)

                        Using dr = cmdEx.ExecuteReader
                            While dr.Read
                                ' The first field of a new category closes the previous group: its
                                ' title cells are merged, and a right border is set on the column
                                ' before, for rows 1 to 50. Example: a category starting in column
                                ' 12 with two more fields reaches column 15 with intMergeColStart
                                ' at 2, and columns 12 to 14 are merged.
                                If Not lstClsKatasterKategories.Contains(dr("KatasterKategorie")) Then
                                    lstClsKatasterKategories.Add(dr("KatasterKategorie"))

                                    If intMergeColStart > 0 Then
                                        xlWS.Range(xlWS.Cells(1, CellColStart - (intMergeColStart + 1)), xlWS.Cells(1, CellColStart - 1)).Merge()
                                        intMergeColStart = 0
                                    End If
                                    For i = 1 To 50
                                        With xlWS.Range(xlWS.Cells(i, CellColStart - 1), xlWS.Cells(i, CellColStart - 1)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                                            .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                                            .Weight = XlBorderWeight.xlMedium
                                        End With
                                    Next

                                    xlWS.Cells(CellRow, CellColStart).Value = dr("KatasterKategorie")
                                    xlWS.Cells(CellRow, CellColStart).Interior.Color = RGB(lngColColorkatR, lngColColorkatG, lngColColorkatB)
                                    xlWS.Cells(CellRow, CellColStart).Font.Color = RGB(lngColColorR, lngColColorG, lngColColorB)
                                    xlWS.Cells(CellRow + 1, CellColStart).Value = dr("LabelCaption")
                                    xlWS.Cells(CellRow + 2, CellColStart).Value = dr("ObjectKontrollFieldID")
                                    ' Row 4 gets the type derived from the field name prefix. An
                                    ' unknown prefix shows a message for that field.
                                    xlWS.Cells(CellRow + 3, CellColStart).Value = Await GetTyp(CStr(dr("FieldName")))
                                Else
                                    intMergeColStart += 1
                                    xlWS.Cells(CellRow + 1, CellColStart).Value = dr("LabelCaption")
                                    xlWS.Cells(CellRow + 2, CellColStart).Value = dr("ObjectKontrollFieldID")
                                    xlWS.Cells(CellRow + 3, CellColStart).Value = Await GetTyp(CStr(dr("FieldName")))

                                End If
                                CellColStart += 1

                            End While
                            ' Closes the last group, since no further category followed it.
                            If intMergeColStart > 0 Then
                                xlWS.Range(xlWS.Cells(1, CellColStart - (intMergeColStart + 1)), xlWS.Cells(1, CellColStart - 1)).Merge()
                                For i = 1 To 50
                                    With xlWS.Range(xlWS.Cells(i, CellColStart - 1), xlWS.Cells(i, CellColStart - 1)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                                        .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                                        .Weight = XlBorderWeight.xlMedium
                                    End With
                                Next
                                intMergeColStart = 1
                            End If

                        End Using
                    End Using
                End Using

                'First Row mit einem Rahmen versehen:
                With xlWS.Range(xlWS.Cells(1, 1), xlWS.Cells(1, CellColStart - 1)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                    .Weight = XlBorderWeight.xlMedium
                End With
                With xlWS.Range(xlWS.Cells(4, 1), xlWS.Cells(4, CellColStart - 1)).Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
                    .Weight = XlBorderWeight.xlMedium
                End With

                ' Header rows are formatted as follows: titles are centred, row 1 is bold at size
                ' 16, row 2 labels are bold at size 11, and the ID and type rows use size 9.
                xlapp.Range(xlWS.Cells(1, 1), xlWS.Cells(4, CellColStart - 1)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
                With xlapp.Range(xlWS.Cells(1, 1), xlWS.Cells(1, CellColStart - 1))
                    .Font.Bold = True
                    .Font.Size = 16
                End With

                With xlapp.Range(xlWS.Cells(2, 1), xlWS.Cells(2, CellColStart - 1))
                    .Font.Bold = True
                    .Font.Size = 11
                End With

                xlapp.Range(xlWS.Cells(3, 1), xlWS.Cells(3, CellColStart - 1)).Font.Size = 9
                xlapp.Range(xlWS.Cells(4, 1), xlWS.Cells(4, CellColStart - 1)).Font.Size = 9


                ' Widths are fitted to rows 1 to 3 only.
                xlapp.Range(xlWS.Cells(1, 1), xlWS.Cells(3, CellColStart)).Columns.AutoFit()

                Dim strDesktop As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
                ' The file name includes the short date in the current culture.
                Dim Savepath As String = strDesktop & "\" & "Vorlage_Kataster_" & strKatasterShortName & "_" & Now.ToShortDateString & ".xlsx"

                ' The workbook is saved, closed and Excel quit before the wrappers are released.
                ' The file is then opened through explorer.exe if it was written.
                xlWB.SaveAs(Savepath)
                xlWB.Close()
                xlapp.Quit()

                ReleaseObject(xlWS)
                ReleaseObject(xlWB)
                ReleaseObject(xlapp)

                If System.IO.File.Exists(Savepath) Then
                    Process.Start("explorer.exe", Savepath)

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        End If
    End Sub
End Module
