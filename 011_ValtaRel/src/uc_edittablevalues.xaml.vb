Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports DotSpatial.Data
Imports DotSpatial.Projections

''' <summary>
''' Shows the rows of a SQL query in a grid that can be filtered, sorted and edited in place, and
''' offers a form for inserting one new row. The caller fills strQuery, strlst (one
''' "Header|Column|Width|ReadOnly" spec per column, with two more parts for combo columns) and
''' DicTableFields (through SetValues), and Page_Initialized calls BuildEditTable. Fill_DG loads the
''' query into DT, builds the columns and a header strip of search boxes, and every keystroke there
''' swaps in a new DataView over DT; ViewRowSort and ViewRowFilter carry sort and filter from one
''' view to the next. Grid edits mark rows changed and enable the save button, and saving hands
''' DT.GetChanges to the adapter. BtnAddNew_Click builds the new-row form from the "++"-joined field
''' descriptors and BtnSaveNew_Click inserts it through InsertInto. With ShowOnlyNew set, only the
''' form is shown and saving or leaving closes the screen through SwitchLockScreen.
''' </summary>
Public Class UC_EditTableValues

    ''' <summary>
    ''' Header text of the column that gets the coloured cell style and the "Farbe anpassen" menu
    ''' entry; btnEditColor_Click also uses it as the column name in the selected row view.
    ''' </summary>
    Public strColorColumnName As String = "Farbe"
    Private DT As DataTable
    ''' <summary>
    ''' Created by Fill_DG from the same query. Each handler builds a SqlCommandBuilder on it before
    ''' reading changes, and that builder supplies the INSERT, UPDATE and DELETE commands that
    ''' adapter.Update needs in SaveAndUpdate.
    ''' </summary>
    Private adapter As SqlDataAdapter
    Dim ds As New DataSet
    ''' <summary>
    ''' Value and column key of the first visible field in the new-row form. ReloadAfterSave uses
    ''' them to find and select the inserted row, then clears them.
    ''' </summary>
    Dim FindStringInDG As String
    Dim FindColumnInDG As String

    ''' <summary>
    ''' Same fields, in the same order, as the descriptor parts that SetValues joins into one
    ''' string.
    ''' </summary>
    Public Structure StrcFieldsForNew
        Dim Key As String
        Dim Value As String
        Dim Typ As String
        Dim Show As Boolean
        Dim Caption As String
        Dim Pflichtfeld As Boolean
        Dim SelectedValuePath As String
        Dim DisplayMember As String
        Dim Tag As String
        Dim ComboSource As String
    End Structure

    ''' <summary>
    ''' Search text boxes of the header strip, in column order; ChangeSource passes them to
    ''' Search.CreateRowFilterV2 to build the row filter.
    ''' </summary>
    Dim lstSearchFields As New List(Of Object)

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        GetEditTableValues(Me)
        BuildEditTable()
    End Sub
    ''' <summary>
    ''' Joins the descriptor with "++" in a fixed order, and every reader indexes by that order: 0
    ''' default value, 1 type, 2 show, 3 caption, 4 required, 5 SelectedValuePath, 6 DisplayMember,
    ''' 7 Tag, 8 ComboSource, 9 enabled. Byte flags become "1" or "0" through concatenation, which
    ''' the string comparisons elsewhere rely on. Example: SetValues("Name", "", "Text", 1, "Name",
    ''' 1) stores "++Text++1++Name++1++++++++++1". DicTableFields must already exist, and
    ''' Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Public Sub SetValues(Key As String, Value As String, Typ As String, Show As Byte, Caption As String, Pflichtfeld As Byte, Optional SelectedValuePath As String = "", Optional DisplayMember As String = "", Optional Tag As String = "", Optional ComboSource As String = "", Optional isEnabled As Byte = 1)
        DicTableFields.Add(Key, Value & "++" & Typ & "++" & Show & "++" & Caption & "++" & Pflichtfeld & "++" & SelectedValuePath & "++" & DisplayMember & "++" & Tag & "++" & ComboSource & "++" & isEnabled)
    End Sub

    ''' <summary>
    ''' Last sort expression set by OrderGrid, such as "Name ASC".
    ''' </summary>
    Dim ViewRowSort As String
    ''' <summary>
    ''' Filter of the current view, written by ChangeSource and reapplied by OrderGrid, so sorting
    ''' keeps the search result.
    ''' </summary>
    Public ViewRowFilter As String

    Public strEditTable As String

    Public strTitle As String
    Public strTitleForNew As String = "neuer Eintrag"
    Public strQuery As String
    Public strlst As List(Of String)

    ''' <summary>
    ''' Key is a column of strEditTable and value is the "++" descriptor from SetValues. Fill_DG
    ''' pairs the i-th header spec with the i-th entry by position, so entries are expected in the
    ''' same order as strlst.
    ''' </summary>
    Public DicTableFields As Dictionary(Of String, String)

    Public ShowOnlyNew As Boolean = False

    ''' <summary>
    ''' Rebuilds the whole list. It clears the search strip, creates a new grid, loads the query,
    ''' adds one grid column and one sort-and-search header per spec, then shows the counter. Spec
    ''' parts are 0 header, 1 bound column, 2 width, 3 read-only flag and, for combo columns, 4
    ''' display member and 5 item SQL.
    ''' </summary>
    Private Sub Fill_DG(strSQL As String, lstHeader As List(Of String))
        SP_Search.Children.Clear()
        Me.brdList.Child = Nothing
        Dim Reader As SqlDataReader = Nothing

        Dim cmd As SqlCommand
        Dim Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        ' A new grid on each call, so the handlers below attach to that instance only. Built-in
        ' headers are hidden because SP_Search carries the header row with sorting and searching.
        DG = New DataGrid With {.Background = Default_WhiteSmoke, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .Foreground = Default_Black, .CanUserAddRows = False, .CanUserResizeRows = False, .AutoGenerateColumns = False, .BorderThickness = New Thickness(0), .IsReadOnly = False}
        AddHandler DG.SelectionChanged, AddressOf DataGrid_SelectionChanged
        AddHandler DG.KeyUp, AddressOf DataGrid_CellChange
        AddHandler DG.MouseRightButtonUp, AddressOf DataGrid_ShowContextMenu
        DG.HeadersVisibility = DataGridHeadersVisibility.None
        DG.ColumnHeaderHeight = 45


        cmd = New SqlCommand(strSQL, Conn_SQL)
        Try
            Reader = cmd.ExecuteReader
        Catch
        End Try

        DT = New DataTable
        DT.TableName = "DT"
        DT.Load(Reader)
        cmd.Dispose()

        ' The query runs a second time through the adapter, which is kept for Update; the grid
        ' itself is bound to DT, so DT's changes are what later get saved.
        ds = New DataSet
        adapter = New SqlDataAdapter(strSQL, Conn_SQL)
        adapter.Fill(ds)

        DG.ItemsSource = Nothing
        DG.ItemsSource = DT.DefaultView

        For i As Integer = 0 To lstHeader.Count - 1
            ' Width offset: -4 when there are at most two columns, +2 from three columns on (Count
            ' - 1 > 1). Example: three specs with width 100 give grid columns of 102, while the
            ' search box below stays at 100.
            Dim intAdd As Long = -4
            If lstHeader.Count - 1 > 1 Then
                intAdd = 2
            End If

            'Add Columns
            Dim cln As Object
            ' Exactly four parts make a text column; any other count makes a combo column and
            ' reads parts 4 and 5.
            Dim intSplitCount As Integer = Split(lstHeader.Item(i), "|").Length
            If intSplitCount = 4 Then
                ' Width adds the string part to a number through implicit conversion ("100" + 2
                ' gives 102). CBool accepts "True"/"False" or a numeric string for the read-only
                ' part.
                cln = New DataGridTextColumn With {.Header = Split(lstHeader.Item(i), "|")(0), .Width = Split(lstHeader.Item(i), "|")(2) + intAdd, .IsReadOnly = CBool(Split(lstHeader.Item(i), "|")(3)), .Binding = New Binding(Split(lstHeader.Item(i), "|")(1))}
            Else
                cln = New DataGridComboBoxColumn With {.Header = Split(lstHeader.Item(i), "|")(0), .Width = Split(lstHeader.Item(i), "|")(2) + intAdd, .IsReadOnly = CBool(Split(lstHeader.Item(i), "|")(3))}
                cln.EditingElementStyle = Nothing
                SetComboxColumnSource(cln, Split(lstHeader.Item(i), "|")(5), "", Split(lstHeader.Item(i), "|")(4), Split(lstHeader.Item(i), "|")(1), Conn_SQL)
                cln.DisplayMemberPath = Split(lstHeader.Item(i), "|")(4)
                cln.SelectedValueBinding = New Binding(Split(lstHeader.Item(i), "|")(1))
                cln.SelectedValuePath = Split(lstHeader.Item(i), "|")(1)
            End If

            ' Date and time formats are chosen only by the exact header texts "Datum", "Von" and
            ' "Bis".
            If Split(lstHeader.Item(i), "|")(0) = "Datum" Then
                cln.Binding.StringFormat = "dd.MM.yyyy"
            End If
            If Split(lstHeader.Item(i), "|")(0) = "Von" Or Split(lstHeader.Item(i), "|")(0) = "Bis" Then
                cln.Binding.StringFormat = "HH:mm"
            End If
            ' Both branches add the column; only the colour column also receives the
            ' "DataGridCellColored_All" cell style.
            If Split(lstHeader.Item(i), "|")(0) = strColorColumnName Then
                cln.CellStyle = TryFindResource("DataGridCellColored_All")
                DG.Columns.Add(cln)
            Else
                DG.Columns.Add(cln)
            End If

            'Add Column Search and Sort
            Dim BrdSort As New Border With {.BorderThickness = New Thickness(1), .BorderBrush = BorderLine_GrayLight, .Margin = New Thickness(0, 5, 0, 0)}
            ' Tag holds the bound column name, which OrderGrid uses as the sort expression. The
            ' TextBlock added as child 0 later stores the sort direction in its own Tag.
            Dim spSort As New StackPanel With {.Name = "SPUeberschrift", .Tag = Split(lstHeader.Item(i), "|")(1), .Orientation = Orientation.Vertical, .Background = Default_WhiteSmoke, .Cursor = Input.Cursors.Hand, .Margin = New Thickness(0.5, 0, 0.5, 0)}
            AddHandler spSort.MouseDown, AddressOf OrderGrid

            Dim teblo As New TextBlock With {.Text = Split(lstHeader.Item(i), "|")(0), .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(5, 2.5, 0, 2.5), .Foreground = Default_Black, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
            spSort.Children.Add(teblo)

            Dim UC_Search As New UC_TextboxSearchFlexi With {.Width = Split(lstHeader.Item(i), "|")(2)}
            ' The first child of the search control's content is taken as its text box.
            Dim txtbox As TextBox = UC_Search.Content.children(0)
            txtbox.BorderThickness = New Thickness(0)
            Try
                If Not IsNothing(DicTableFields) Then
                    ' Tag becomes "column|type", with the type taken from part 1 of the i-th
                    ' DicTableFields entry. If that lookup throws, the Tag stays unset and the box
                    ' is still added.
                    txtbox.Tag = Split(lstHeader.Item(i), "|")(1) & "|" & Split(DicTableFields.Values(i), "++")(1) & ""
                End If
            Catch ex As Exception
            End Try
            txtbox.Margin = New Thickness(0, 1, 0, 1)
            AddHandler txtbox.TextChanged, AddressOf ChangeSource
            lstSearchFields.Add(txtbox)


            spSort.Children.Add(UC_Search)
            BrdSort.Child = spSort
            SP_Search.Children.Add(BrdSort)
        Next
        ' Reader and connection are closed only after the loop, because SetComboxColumnSource
        ' reuses this connection for the combo item queries.
        Reader.Close()
        Conn_SQL.Close()

        ' Passing no view makes SetAnzahl report the full table count.
        SetAnzahl(Nothing, DT)
        Me.brdList.Child = DG
    End Sub
    ''' <summary>
    ''' Loads a combo column's items from strSQL into a DataView. It opens the connection only when
    ''' it is not open, and then disposes it itself; a connection that was already open is left to
    ''' the caller. If opening fails, the column keeps no items, and query errors are swallowed.
    ''' </summary>
    Private Sub SetComboxColumnSource(cbo As DataGridComboBoxColumn, strSQL As String, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, Conn_SQL As SqlConnection)
        Dim boolMustClose As Boolean = False
        If Conn_SQL.State.ToString <> "Open" Then
            Try
                Conn_SQL.Open()
                boolMustClose = True
            Catch
                Exit Sub
            End Try
        End If
        Try
            Dim dt As DataTable
            Using cmd As New SqlCommand(strSQL, Conn_SQL)
                Using Reader As SqlDataReader = cmd.ExecuteReader
                    dt = New DataTable()
                    dt.Load(Reader)
                    Dim view As DataView = dt.DefaultView
                    cbo.ItemsSource = view
                    cbo.DisplayMemberPath = strDisplayMemberPath
                    cbo.SelectedValueBinding = New Binding(strSelectedValuePath)
                    cbo.SelectedValuePath = strSelectedValuePath
                End Using
            End Using
        Catch ex As Exception
        Finally
            If boolMustClose = True Then
                Conn_SQL.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every text change in any search box. It builds a fresh view over DT, keeps the sort
    ''' of the view currently bound, and applies the filter built from all search boxes. An
    ''' expression that the DataView rejects falls back to an empty filter, so all rows show.
    ''' </summary>
    Private Sub ChangeSource(sender As Object, e As EventArgs)
        Dim strQuery As String
        Dim dv As New DataView
        dv.Table = DT
        dv.Sort = DirectCast(DG.ItemsSource, DataView).Sort
        Try
            strQuery = Search.CreateRowFilterV2(lstSearchFields)
            dv.RowFilter = strQuery
        Catch ex As Exception
            dv.RowFilter = ""
        End Try
        ' Saved so that OrderGrid's next view keeps the same filter.
        ViewRowFilter = dv.RowFilter
        DG.ItemsSource = dv
        ' A single match is selected right away.
        If DG.Items.Count = 1 Then
            DG.SelectedIndex = 0
        End If
        TeBloCounter.Text = ""
        SetAnzahl(dv, DT)
    End Sub

    ''' <summary>
    ''' Writes "Anzahl: shown / total (percent%)". The percent is converted with CType to Long,
    ''' which rounds to the nearest whole number: 2 of 3 rows gives 66.67, shown as "Anzahl: 2 / 3
    ''' (67%)". An empty view, a missing table or any error shows "0 / 0 (0%)".
    ''' </summary>
    Public Sub SetAnzahl(view As DataView, DT As DataTable)
        If Not IsNothing(view) Then
            Try
                If view.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & view.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CType(view.Count * 100 / DT.Rows.Count, Long) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        ElseIf IsNothing(DT) Then
            TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
        Else
            Try
                If DT.Rows.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & DT.Rows.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CType(DT.Rows.Count * 100 / DT.Rows.Count, Long) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Toggles the sort on the clicked header. The TextBlock's Tag starts empty, so the first click
    ''' sorts ascending and stores "asc", and the next click sorts descending and stores "desc".
    ''' Each click binds a new view with ViewRowSort and the saved ViewRowFilter.
    ''' </summary>
    Private Sub OrderGrid(sender As StackPanel, e As MouseButtonEventArgs)
        Dim lngLastID As String = 0
        If Not IsNothing(DG.SelectedItem) Then
            lngLastID = Nz(DG.SelectedItem(0))
        End If
        Dim strOrder As String = DirectCast(sender.Children(0), FrameworkElement).Tag
        Dim lstHeader As New List(Of String)
        If strOrder = "asc" Then
            ViewRowSort = sender.Tag & " DESC"
            DirectCast(sender.Children(0), FrameworkElement).Tag = "desc"
            Dim dv As New DataView
            dv.Table = DT
            dv.Sort = ViewRowSort
            dv.RowFilter = ViewRowFilter
            DG.ItemsSource = dv
        Else
            ViewRowSort = sender.Tag & " ASC"
            DirectCast(sender.Children(0), FrameworkElement).Tag = "asc"
            Dim dv As New DataView
            dv.Table = DT
            dv.Sort = ViewRowSort
            dv.RowFilter = ViewRowFilter
            DG.ItemsSource = dv
        End If
    End Sub

    ''' <summary>
    ''' Set by the caller before loading. When boolError is True, BuildEditTable closes the screen
    ''' and shows strError instead of loading.
    ''' </summary>
    Public boolError As Boolean
    Public strError As String
    Public aryFieldsForNew() As StrcFieldsForNew
    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' Reloads the list, then looks for the DT column whose Caption equals FindColumnInDG and
    ''' selects the first grid row holding FindStringInDG in it, scrolling it into view. The outer
    ''' loop stops as soon as a row is selected. If the search throws, row 0 is selected instead.
    ''' </summary>
    Private Sub ReloadAfterSave()
        ' On this path BuildEditTable reaches no Await, so the grid is refilled before the search
        ' below runs.
        BuildEditTable()
        DG.UnselectAll()
        Dim intFindRow As Long = 0
        Try
            For m As Integer = 0 To DT.Columns.Count - 1
                If DT.Columns.Item(m).Caption = FindColumnInDG Then
                    intFindRow = m
                    For i As Integer = 0 To DG.Items.Count - 1
                        ' The DT column index works as an ItemArray index because each grid item
                        ' is a DataRowView over DT.
                        Dim intSpalte As Object = DG.Items.Item(i).row.itemarray(intFindRow)
                        If Nz(intSpalte) = FindStringInDG Then
                            DG.SelectedIndex = i
                            DG.ScrollIntoView(DG.SelectedItem)
                            Exit For
                        End If
                    Next
                End If
                If DG.SelectedIndex >= 0 Then
                    Exit For
                End If
            Next
        Catch
            If DG.Items.Count >= 0 Then
                DG.SelectedIndex = 0
            End If
        End Try
        ShowStatusInfo("Gespeichert", "Green")
        FindStringInDG = ""
        FindColumnInDG = ""
    End Sub

    ''' <summary>
    ''' Writes the changed rows through the adapter; a SqlCommandBuilder must already be attached,
    ''' which every caller does first. Exceptions from Update reach the caller, and
    ''' BtnSaveChanges_Click shows them as a message. Afterwards the current main page reloads its
    ''' combo boxes on a fresh connection.
    ''' </summary>
    Private Sub SaveAndUpdate(a)
        adapter.Update(a)
        Dim Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        Try
            ' boolAllowChanges is set to True only around SetComboboxen and reset to False right
            ' after; errors from the page are swallowed.
            DicMainPages(lngActDBObjectID).MainPagePropertys.MainPagePropertys.boolAllowChanges = True
            DicMainPages(lngActDBObjectID).SetComboboxen(Conn_SQL)
            DicMainPages(lngActDBObjectID).MainPagePropertys.MainPagePropertys.boolAllowChanges = False
        Catch
        End Try
        Conn_SQL.Close()
        Conn_SQL.Dispose()
    End Sub

    ''' <summary>
    ''' Entry point for showing the list. With ShowOnlyNew it goes straight to the new-row form.
    ''' Otherwise it disables saving, sets the title, selects the first MATC tab and calls Fill_DG;
    ''' any exception is swallowed.
    ''' </summary>
    Public Async Sub BuildEditTable()
        ' The screen is closed before the message is awaited.
        If boolError = True Then
            SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml")
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", strError, "Ok")
            Exit Sub
        End If

        Try
            If ShowOnlyNew = True Then
                BtnAddNew_Click(Nothing, Nothing)
                Exit Sub
            End If
            btnSave.IsEnabled = False
            TeBloTitle.Text = strTitle

            ' Tab 0 holds the list and tab 1 the new-row form, which BtnAddNew_Click selects.
            MATC.SelectedIndex = 0

            Fill_DG(strQuery, strlst)
            SetEnabledSaveButton(False)
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Saves only the changed rows, shows any database error, then calls BuildEditTable, which
    ''' requeries the table so the grid shows the stored state.
    ''' </summary>
    Private Async Sub BtnSaveChanges_Click(sender As Object, e As RoutedEventArgs)
        Dim strError As String = ""
        ' Creating the builder attaches it to the adapter so Update can generate its commands.
        Dim Builder As New SqlCommandBuilder(adapter)
        Dim a As DataTable = DT.GetChanges()
        If Not IsNothing(a) Then
            Try
                SaveAndUpdate(a)
            Catch ex As Exception
                strError = ex.Message
            End Try
            If Len(strError & "") > 0 Then
                Await ShowMessageBox(CurrentWindow, "Fehler", strError, 0)
            End If

        End If
        BuildEditTable()
    End Sub
    ''' <summary>
    ''' Rejects the form when CheckBeforeSave returns text. Otherwise it maps every DicTableFields
    ''' entry to a SQL literal, inserts the row into strEditTable, refreshes the main page's combo
    ''' boxes, then either closes (ShowOnlyNew) or reloads and selects the new row.
    ''' </summary>
    Private Async Sub BtnSaveNew_Click(sender As Object, e As RoutedEventArgs)
        Dim strError As String = CheckBeforeSave(Me, False)
        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError, "Ok")
            Exit Sub
        End If

        Dim DicValues As New Dictionary(Of String, String)
        For i = 0 To Me.DicTableFields.Count - 1
            ' Shown fields read their input from the form; hidden fields use their default from
            ' part 0.
            If Split(Me.DicTableFields.Values(i), "++")(2) = "1" Then
                Dim strValue As String = ""
                For ii = 0 To Me.SP_NewFields.Children.Count - 1
                    Dim child As Object = Me.SP_NewFields.Children.Item(ii)
                    ' Each form StackPanel is tagged with its key. Child 0 is the heading and
                    ' child 1 the input control, whose inner element is read.
                    If child.Tag = Me.DicTableFields.Keys(i) Then
                        If Split(Me.DicTableFields.Values(i), "++")(1) = "Combo" Then
                            strValue = child.children(1).content.children(0).selectedvalue
                        Else
                            strValue = Nz(child.children(1).content.children(0).text)
                        End If

                        ' Only the first shown field is remembered for reselecting the row after
                        ' the reload.
                        If Len(FindStringInDG) = 0 Then
                            FindStringInDG = strValue
                            FindColumnInDG = Me.DicTableFields.Keys(i)
                        End If

                        Exit For
                    End If
                Next

                ' Text and Mail are quoted with apostrophes doubled, so O'Brien becomes
                ' 'O''Brien'. A Zeit value is joined with today's date before conversion: "08:30"
                ' becomes today plus 08:30 as a date-time literal.
                If Split(Me.DicTableFields.Values(i), "++")(1) = "Text" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & Replace(strValue, "'", "''") & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Mail" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & Replace(strValue, "'", "''") & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Datum" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & FormatDateToSQLDate(CDate(strValue)) & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Zeit" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & FormatDateToSQLDateTime(CDate(Now.Date.ToShortDateString & " " & strValue)) & "'")
                Else
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & Replace(Nz(strValue, 0) & "", "'", "''") & "'")
                End If
            Else
                ' Hidden defaults are used as given: Text and Mail are quoted without doubling
                ' apostrophes, dates and times are parsed from the default, and other types go in
                ' unquoted, so a default of 5 is inserted as 5.
                If Split(Me.DicTableFields.Values(i), "++")(1) = "Text" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & Split(Me.DicTableFields.Values(i), "++")(0) & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Mail" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & Split(Me.DicTableFields.Values(i), "++")(0) & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Datum" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & FormatDateToSQLDate(CDate(Split(Me.DicTableFields.Values(i), "++")(0))) & "'")
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Zeit" Then
                    DicValues.Add(Me.DicTableFields.Keys(i), "'" & FormatDateToSQLDateTime(CDate(Split(Me.DicTableFields.Values(i), "++")(0))) & "'")
                Else
                    DicValues.Add(Me.DicTableFields.Keys(i), Split(Me.DicTableFields.Values(i), "++")(0))
                End If
            End If
        Next

        ' DicValues maps each column to a ready SQL literal for InsertInto.
        Dim conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        InsertInto(Me.strEditTable, DicValues, conn)
        Try
            DicMainPages(lngActDBObjectID).MainPagePropertys.MainPagePropertys.boolAllowChanges = True
            DicMainPages(lngActDBObjectID).SetComboboxen(conn)
            DicMainPages(lngActDBObjectID).MainPagePropertys.MainPagePropertys.boolAllowChanges = False
        Catch
        End Try
        conn.Close()
        conn.Dispose()

        ' In form-only mode there is no list to reload, so the page gets its new ID and the screen
        ' closes.
        If Me.ShowOnlyNew = True Then
            RefreshSingleFlexiColumn()
            Try
                ' conn is disposed above; the page reads the new ID on a connection of its own.
                Using connLastID As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    DicMainPages(lngActDBObjectID).SetLastID(connLastID)
                End Using
            Catch ex As Exception
            End Try
            ShowStatusInfo("Gespeichert", "Green")
            SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml")
            Exit Sub
        End If
        ' Otherwise the list reloads and the new row is selected.
        ReloadAfterSave()
    End Sub

    ''' <summary>
    ''' In form-only mode this closes the screen. Otherwise it returns to the list through
    ''' BuildEditTable, which requeries the data.
    ''' </summary>
    Private Sub BtnBack_Click(sender As Object, e As RoutedEventArgs)
        If ShowOnlyNew = True Then
            SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml")
            Exit Sub
        End If
        BuildEditTable()
    End Sub

    ''' <summary>
    ''' Opens the Windows Forms colour dialog; a chosen colour other than Black goes into the local
    ''' strColor.
    ''' </summary>
    Private Sub StackPanel_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim strColor As String
        Dim fd As New System.Windows.Forms.ColorDialog()
        Dim windType As Boolean? = fd.ShowDialog()
        If windType Then
            If fd.Color.Name <> "Black" Then
                strColor = fd.Color.Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Once a row edit is committed and the selection moves, DT reports changes, and the save
    ''' button is enabled.
    ''' </summary>
    Private Sub DataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If IsNothing(DT) Then
            Exit Sub
        End If
        Dim Builder As New SqlCommandBuilder(adapter)
        Dim a As DataTable = DT.GetChanges()
        If Not IsNothing(a) Then
            SetEnabledSaveButton(True)
        End If
    End Sub

    ''' <summary>
    ''' Opens only when a row is selected, scaled to dblActZoomValue. It always offers edit and
    ''' delete, plus a colour entry for each column headed strColorColumnName.
    ''' </summary>
    Private Sub DataGrid_ShowContextMenu()
        If DG.SelectedIndex >= 0 Then
            Dim cm As ContextMenu = New ContextMenu()
            cm.Template = Application.Current.TryFindResource("Template_ContextMenu")
            Dim cmItem As MenuItem
            Dim myScaleTransform = TryCast(cm.LayoutTransform, ScaleTransform)
            If myScaleTransform Is Nothing Then
                myScaleTransform = New ScaleTransform(dblActZoomValue, dblActZoomValue)
                cm.LayoutTransform = myScaleTransform
            End If

            For i As Integer = 0 To DG.Columns.Count - 1
                If DG.Columns.Item(i).Header = strColorColumnName Then
                    cmItem = New MenuItem With {.Header = "Farbe anpassen", .Template = Application.Current.TryFindResource("Template_ContextMenuSub"), .Icon = "Medien\Icons\colorpicker_24px.png"}
                    AddHandler cmItem.Click, AddressOf btnEditColor_Click
                    cm.Items.Add(cmItem)
                End If
            Next

            cmItem = New MenuItem With {.Header = "Eintrag bearbeiten", .Template = Application.Current.TryFindResource("Template_ContextMenuSub"), .Icon = "Medien\Icons\edit_32px.png"}
            AddHandler cmItem.Click, AddressOf EditRow
            cm.Items.Add(cmItem)

            cmItem = New MenuItem With {.Header = "Eintrag löschen", .Template = Application.Current.TryFindResource("Template_ContextMenuSub"), .Icon = "Medien\Icons\loeschen_24px.png"}
            AddHandler cmItem.Click, AddressOf DeleteRow
            cm.Items.Add(cmItem)
            cm.IsOpen = True
        End If

    End Sub

    ''' <summary>
    ''' Marks the row Deleted in DT; it stays in DT until a save, where GetChanges includes it and
    ''' the adapter issues the DELETE.
    ''' </summary>
    Private Sub DeleteRow()
        Dim row = (CType(DG.SelectedItem, DataRowView)).Row
        row.Delete()
    End Sub

    ''' <summary>
    ''' Starts editing the current cell of the selected row.
    ''' </summary>
    Private Sub EditRow()
        DG.BeginEdit()
    End Sub

    ''' <summary>
    ''' Writes the chosen colour as a SolidColorBrush into the selected row's colour column. An
    ''' Unchanged row is then marked Modified so that GetChanges picks it up; a row that was already
    ''' changed enables saving right away.
    ''' </summary>
    Private Sub btnEditColor_Click()
        Dim fd As New System.Windows.Forms.ColorDialog()
        Dim windType As Boolean? = fd.ShowDialog()
        If windType Then
            If fd.Color.Name <> "Black" Then
                For i As Integer = 0 To DG.Columns.Count - 1
                    If DG.Columns.Item(i).Header = strColorColumnName Then
                        DG.SelectedItem(strColorColumnName) = New SolidColorBrush(System.Windows.Media.Color.FromRgb(fd.Color.R, fd.Color.G, fd.Color.B))
                        Exit For
                    End If
                Next
                Dim row = (CType(DG.SelectedItem, DataRowView)).Row
                If row.RowState.ToString = "Unchanged" Then
                    row.SetModified()
                Else
                    SetEnabledSaveButton(True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cell container at the column index, or Nothing when the row is Nothing. If the
    ''' row's cells are not generated yet, scrolling the row and column into view creates them
    ''' before the second lookup.
    ''' </summary>
    Public Shared Function GetCell(grid As DataGrid, row As DataGridRow, column As Integer) As DataGridCell
        If row IsNot Nothing Then
            Dim presenter = FindVisualChild(Of DataGridCellsPresenter)(row)

            If presenter Is Nothing Then
                grid.ScrollIntoView(row, grid.Columns(column))
                presenter = FindVisualChild(Of DataGridCellsPresenter)(row)
            End If

            Return DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), DataGridCell)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' ContainerFromItem returns Nothing when the selected row has no generated container, for
    ''' example when it is scrolled out of a virtualized grid.
    ''' </summary>
    Public Shared Function GetSelectedRow(grid As DataGrid) As DataGridRow
        Return DirectCast(grid.ItemContainerGenerator.ContainerFromItem(grid.SelectedItem), DataGridRow)
    End Function
    ''' <summary>
    ''' First match of the depth-first walk, or Nothing if there is none.
    ''' </summary>
    Public Shared Function FindVisualChild(Of childItem As DependencyObject)(obj As DependencyObject) As childItem
        For Each child As childItem In FindVisualChildren(Of childItem)(obj)
            Return child
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Walks the visual tree lazily, depth-first, yielding each matching child before searching its
    ''' descendants.
    ''' </summary>
    Public Shared Iterator Function FindVisualChildren(Of T As DependencyObject)(depObj As DependencyObject) As IEnumerable(Of T)
        If depObj IsNot Nothing Then
            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(depObj) - 1
                Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)
                If child IsNot Nothing AndAlso TypeOf child Is T Then
                    Yield DirectCast(child, T)
                End If

                For Each childOfChild As T In FindVisualChildren(Of T)(child)
                    Yield childOfChild
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' Runs on every key release in the grid and marks the row under the key's source Modified
    ''' while it is still Unchanged, so an uncommitted cell edit already counts as a change. The
    ''' check is needed because SetModified accepts only Unchanged rows.
    ''' </summary>
    Private Sub DataGrid_CellChange(sender As Object, e As KeyEventArgs)
        Dim row = (CType(DirectCast(e.OriginalSource, FrameworkElement).DataContext, DataRowView)).Row
        If row.RowState.ToString = "Unchanged" Then
            row.SetModified()
        End If
        If IsNothing(DT) Then
            Exit Sub
        End If
        Dim Builder As New SqlCommandBuilder(adapter)
        Dim a As DataTable = DT.GetChanges()
        If Not IsNothing(a) Then
            SetEnabledSaveButton(True)
        End If
        Exit Sub
    End Sub

    Private Sub SetEnabledSaveButton(Enabled As Boolean)
        btnSave.IsEnabled = Enabled
    End Sub

    ''' <summary>
    ''' Builds the new-row form. Each entry with show flag "1" gets a StackPanel tagged with its
    ''' key, a caption heading (with the required marker when part 4 is 1), and an input control
    ''' chosen by type, prefilled with the default from part 0. The form tab is then shown.
    ''' </summary>
    Private Async Sub BtnAddNew_Click(sender As Object, e As RoutedEventArgs)
        If IsNothing(Me.DicTableFields) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Neues Anlegen nicht möglich!", "Ok")
            Exit Sub
        End If

        Me.SP_NewFields.Children.Clear()

        ' Set only for the entry at index 0, so focus goes to the first dictionary entry's input,
        ' and nowhere if that entry is hidden.
        Dim FocusCombo = Nothing

        For i As Integer = 0 To Me.DicTableFields.Count - 1
            If Split(Me.DicTableFields.Values(i), "++")(2) = "1" Then
                Dim tb As Object
                Dim SP As New StackPanel With {.Tag = Me.DicTableFields.Keys(i), .Orientation = Orientation.Vertical, .Margin = New Thickness(10), .HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}
                Dim Heading As New UC_TextblockTitle With {.UC_Text = Split(Me.DicTableFields.Values(i), "++")(3)}
                If Split(Me.DicTableFields.Values(i), "++")(4) = 1 Then
                    Heading.UC_IsAllowNullVisibility = Visibility.Visible
                End If
                SP.Children.Add(Heading)

                If Split(Me.DicTableFields.Values(i), "++")(1) = "Text" Then
                    tb = New UC_TextboxText With {.HorizontalAlignment = HorizontalAlignment.Stretch}
                    If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                        tb.content.children(0).text = Split(Me.DicTableFields.Values(i), "++")(0)
                    End If
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Mail" Then
                    tb = New UC_TextboxMail With {.HorizontalAlignment = HorizontalAlignment.Stretch}
                    If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                        tb.content.children(0).text = Split(Me.DicTableFields.Values(i), "++")(0)
                    End If
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Datum" Then
                    tb = New UC_DatePicker With {.HorizontalAlignment = HorizontalAlignment.Stretch}
                    If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                        tb.content.children(0).text = Split(Me.DicTableFields.Values(i), "++")(0)
                    End If
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Zeit" Then
                    tb = New UC_TextboxTime With {.HorizontalAlignment = HorizontalAlignment.Stretch}
                    If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                        tb.content.children(0).text = Split(Me.DicTableFields.Values(i), "++")(0)
                    End If
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Zahl" Then
                    tb = New UC_TextboxNumbers With {.HorizontalAlignment = HorizontalAlignment.Stretch}
                    If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                        tb.content.children(0).text = Split(Me.DicTableFields.Values(i), "++")(0)
                    End If
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                ElseIf Split(Me.DicTableFields.Values(i), "++")(1) = "Combo" Then
                    tb = New UC_Combobox With {.HorizontalAlignment = HorizontalAlignment.Stretch, .UC_OnlyListValues = False}
                    SP.Children.Add(tb)
                    If i = 0 Then
                        FocusCombo = tb.Content.children(0)
                    End If
                    ' Combo items come from SetComboSource on a connection that is disposed right
                    ' after, using parts 8, 7, 6 and 5 (ComboSource, Tag, DisplayMember,
                    ' SelectedValuePath).
                    Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                        SetComboSource(tb.Content.children(0), Split(Me.DicTableFields.Values(i), "++")(8), Split(Me.DicTableFields.Values(i), "++")(7), Split(Me.DicTableFields.Values(i), "++")(6), Split(Me.DicTableFields.Values(i), "++")(5), conn)
                        If Len(Split(Me.DicTableFields.Values(i), "++")(0) & "") > 0 Then
                            tb.content.children(0).SelectedValue = Split(Me.DicTableFields.Values(i), "++")(0)
                        End If
                    End Using
                End If

                If Split(Me.DicTableFields.Values(i), "++").Length >= 8 Then
                    ' Part 9 is the enabled flag from SetValues; "0" disables the input so the
                    ' default cannot be changed.
                    If Split(Me.DicTableFields.Values(i), "++")(9) = "0" Then
                        tb.isenabled = False
                    End If
                End If

                Me.SP_NewFields.Children.Add(SP)
            End If
        Next

        Me.MATC.SelectedIndex = 1
        TeBloTitle.Text = strTitleForNew
        If Not IsNothing(FocusCombo) Then
            ' DoEvents lets pending messages run so the new controls can load before Focus is
            ' called.
            System.Windows.Forms.Application.DoEvents()
            FocusCombo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' In form-only mode it closes at once. Otherwise, when DT holds unsaved changes, it asks
    ''' whether to save: Yes writes them with SaveAndUpdate, and No undoes them with RejectChanges.
    ''' Then it refreshes and closes the screen.
    ''' </summary>
    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)
        If Me.ShowOnlyNew = True Then
            SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml")
            Exit Sub
        End If
        If Not IsNothing(DT) Then
            Dim Builder As New SqlCommandBuilder(adapter)
            Dim a As DataTable = DT.GetChanges()
            If Not IsNothing(a) Then
                Dim boolSave As Boolean = Await ShowMessageBox(CurrentWindow, "Änderungen speichern", "Möchten Sie die Änderungen vor dem schließen speichern?", "Ja", "Nein")
                If boolSave = True Then
                    SaveAndUpdate(a)
                Else
                    DT.RejectChanges()
                End If
            End If
        End If
        RefreshSingleFlexiColumn()
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml")
    End Sub
End Class
