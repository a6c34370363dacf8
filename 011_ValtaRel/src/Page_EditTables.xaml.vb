' Lets the user pick any base table of the current database, shows its rows in an editable grid
' and writes edits back. Initialization fills a table combobox from INFORMATION_SCHEMA. Choosing a
' table reads its column names, builds "name|path|width|readonly" header entries and passes them
' with a SELECT * to Fill_DG. Fill_DG creates a new DataGrid bound to DT's DefaultView, plus a
' clickable header panel with a search box for each column. Typing in a search box (ChangeSource)
' and clicking a header (OrderGrid) each replace the grid's DataView, sharing the current sort and
' filter through ViewRowSort and ViewRowFilter. Saving and closing push DT's pending changes
' through the adapter that Fill_DG created from the same SELECT.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.IO
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports cyneren.base

Public Class Page_EditTables

    Public Property Farbe() As String

    ''' <summary>
    ''' Search text boxes in column order, refilled by Fill_DG and handed to
    ''' Search.CreateRowFilterV2 whenever any of them changes.
    ''' </summary>
    Private lstSearchFields As New List(Of Object)
    ''' <summary>
    ''' Last sort expression chosen by OrderGrid, for example "Name ASC".
    ''' </summary>
    Private ViewRowSort As String
    ''' <summary>
    ''' Last row filter applied by ChangeSource, so that OrderGrid can re-sort without losing the
    ''' search.
    ''' </summary>
    Public ViewRowFilter As String
    Public DicTableFields As Dictionary(Of String, String)


    ''' <summary>
    ''' Rows of the selected table; every view shown in the grid is built on this table, and its
    ''' pending changes are what gets saved.
    ''' </summary>
    Private DT As DataTable
    ''' <summary>
    ''' Holds the SELECT of the current table, so that a SqlCommandBuilder can derive insert, update
    ''' and delete commands from it.
    ''' </summary>
    Private adapter As SqlDataAdapter
    Private ds As New DataSet

    ''' <summary>
    ''' Wird beim Initialisieren von der Page ausgeführt.  
    '''  1) Setzen der Comboboxen  
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection is disposed by Using as soon as the combobox source has been set.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)
        End Using

    End Sub

    ''' <summary>
    ''' Wird beim Laden der Page ausgeführt.  
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Setzt die Auswahl der Tabellen, die bearbeitet werden sollen, in die Übersicht
    ''' </summary>
    ''' <param name="SQLConn"></param>
    ''' <remarks></remarks>
    Public Sub SetComboboxen(SQLConn As SqlConnection)

        ' Variable für das Füllen der Comboboxen
        Dim strSQL_Cbo As String

        strSQL_Cbo = "SELECT TABLE_NAME
        FROM   INFORMATION_SCHEMA.TABLES
        WHERE  TABLE_TYPE = 'BASE TABLE'
        ORDER BY TABLE_NAME"

        'Cbo_Tables 
        Dim cboTables As ComboBox = UC_Tables.Content.children(0)
        ' The query text, connection and the TABLE_NAME column names for display and value are
        ' handed to the shared helper.
        SetValues.SetComboSource(cboTables, strSQL_Cbo, "TABLE_NAME|Text", "TABLE_NAME", "TABLE_NAME", SQLConn)

        ' Choosing a table from here on rebuilds the whole grid.
        AddHandler cboTables.SelectionChanged, AddressOf cbo_Tables_SelectionChanged

    End Sub

    ''' <summary>
    ''' cboTables.SelectionChanged(): Wenn Tabelle ausgewählt wurde,...
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>    
    Private Sub cbo_Tables_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim cbo As ComboBox = sender

        Dim strTable As String = Functions.Nz((cbo.SelectedValue), "")
        ' An empty selection, for example while the combobox source is being reset, leaves the
        ' current grid untouched.
        If Len(strTable) = 0 Then Exit Sub

        ' Wechseln auf Liste
        MATC.SelectedIndex = 0

        Dim lstColumns As New List(Of String)
        ' The table name is passed as a parameter here, because this query only reads metadata.
        Dim strSQL As String = "SELECT column_name from INFORMATION_SCHEMA.COLUMNS where table_name = @table"


        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser,
                                                             strActSQLPassword, 5, True, True, Nothing, -1)
            Using sql As SqlCommand = New SqlCommand(strSQL, SQLConn)
                ' Takes the same value that is later quoted into the SELECT *.
                sql.Parameters.AddWithValue("@table", strTable)
                Using reader As SqlDataReader = sql.ExecuteReader
                    Do While reader.Read
                        ' Every column gets header and binding path equal to its name, width 100
                        ' and read-only flag "0" (False in CBool), so Fill_DG always creates text
                        ' columns for entries from here.
                        lstColumns.Add(reader.GetValue(0) & "|" & reader.GetValue(0) & "|" & "100" & "|" & "0")
                    Loop
                End Using
            End Using
        End Using


        ' SQL
        strSQL = "SELECT *
        FROM [" & Replace(CStr(cbo.SelectedValue), "]", "]]") & "]"


        ' DataSource
        Fill_DG(strSQL, lstColumns)


    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim blIsVisible As Boolean = e.NewValue

    End Sub

    Private Sub Fill_DG(strSQL As String, lstHeader As List(Of String))

        ' A fresh DataGrid is built for every table, so columns and handlers from the previous
        ' table are not carried over; its search boxes, sort headers and search filter are emptied likewise.
        brdList.Child = Nothing
        SP_Search.Children.Clear()
        lstSearchFields.Clear()
        ViewRowFilter = ""

        ' Columns are added by hand below (AutoGenerateColumns False), and CanUserAddRows lets the
        ' user enter new rows that become Added rows in DT.
        DG = New DataGrid With {
        .Background = clsThememanager.Default_WhiteSmoke,
        .VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
        .HorizontalScrollBarVisibility = ScrollBarVisibility.Visible,
        .Foreground = clsThememanager.Default_Black,
        .CanUserAddRows = True,
        .CanUserResizeRows = True,
        .AutoGenerateColumns = False,
        .BorderThickness = New Thickness(0),
        .IsReadOnly = False
    }


        ' Used to enable the save button once DT holds pending changes.
        AddHandler DG.SelectionChanged, AddressOf DataGrid_SelectionChanged


        DG.HeadersVisibility = DataGridHeadersVisibility.Column
        DG.ColumnHeaderHeight = 45

        Dim SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser,
                                                             strActSQLPassword, 5, True, True, Nothing, -1)


            Using sql As SqlCommand = New SqlCommand(strSQL, SQLConn)
                Try
                    Using reader As SqlDataReader = sql.ExecuteReader
                        DT = New DataTable With {.TableName = "DT"}
                        DT.Load(reader)
                    End Using
                Catch ex As Exception

                End Try
            End Using

            ds = New DataSet
            ' Built on the same SELECT and connection as DT, so that the command builders in the
            ' save paths work against this table.
            adapter = New SqlDataAdapter(strSQL, SQLConn)

            adapter.Fill(ds)

            DG.ItemsSource = Nothing
            ' Resetting to Nothing first makes the grid rebind even when the source is a view of
            ' the same table.
            DG.ItemsSource = DT.DefaultView
        SQLConn.Close()


        ' Passing the unfiltered DefaultView shows the full count, for example "Anzahl: 200 / 200
        ' (100%)".
        SetAnzahl(DT.DefaultView, DT)


        ' Suchfelder aufbauen
        For i As Integer = 0 To lstHeader.Count - 1
            ' Spaltenbreitenfaktor bestimmen
            Dim dblFaktor As Long = -4
            If lstHeader.Count > 1 Then
                ' With several columns each is widened by 2 (100 becomes 102); a single column is
                ' narrowed by 4 (100 becomes 96).
                dblFaktor = 2
            End If

            Dim DG_Col As Object

            ' Four fields give a text column; any other count gives a combobox column, which also
            ' reads a fifth field as its display member.
            If Split(lstHeader(i), "|").Length = 4 Then
                DG_Col = New DataGridTextColumn With {
                .Header = Split(lstHeader(i), "|")(0),
                .Width = CDbl(Split(lstHeader(i), "|")(2)) + dblFaktor,
                .IsReadOnly = CBool(Split(lstHeader(i), "|")(3)),
                .Binding = New System.Windows.Data.Binding() With {
                .Path = New PropertyPath(Split(lstHeader(i), "|")(1))
            }}
            Else

                DG_Col = New DataGridComboBoxColumn With {
               .Header = Split(lstHeader(i), "|")(0),
                .Width = CDbl(Split(lstHeader(i), "|")(2)) + dblFaktor,
                .IsReadOnly = CBool(Split(lstHeader(i), "|")(3))}

                DG_Col.EditingElementStyle = New Style()

                Dim ComboColumn As DataGridComboBoxColumn = CType(DG_Col, DataGridComboBoxColumn)
                ComboColumn.DisplayMemberPath = Split(lstHeader(i), "|")(4)
                ComboColumn.SelectedValueBinding = New System.Windows.Data.Binding() With {.Path = New PropertyPath(Split(lstHeader(i), "|")(1))}
                ComboColumn.SelectedValuePath = Split(lstHeader(i), "|")(1)
            End If
            ' Columns headed "Datum" show their dates as, for example, 31.12.2024.
            If Split(lstHeader(i), "|")(0) = "Datum" Then
                DG_Col.Binding.StringFormat = "dd.MM.yyyy"
            End If

            If Split(lstHeader(i), "|")(0) = "Farbe" Then
                ' Columns headed "Farbe" get the "DataGridCellColored_All" cell style from the
                ' page resources.
                DG_Col.CellStyle = FindResource("DataGridCellColored_All")
                DG.Columns.Add(DG_Col)
            Else
                DG.Columns.Add(DG_Col)
            End If


            Dim brdColHeader As New Border With {
            .BorderThickness = New Thickness(1),
            .BorderBrush = clsThememanager.BorderLine_GrayLight,
            .Margin = New Thickness(0, 5, 0, 0)
        }

            ' The Tag holds the binding path, which OrderGrid uses as the sort column.
            Dim SP_Col As New StackPanel With {.Name = "SPUeberschrift",
                                           .Tag = Split(lstHeader(i), "|")(1),
                                           .Orientation = Orientation.Vertical,
                                           .Background = clsThememanager.Default_WhiteSmoke,
                                           .Cursor = Cursors.Hand, .Margin = New Thickness(0.5, 0, 0.5, 0)}
            ' Clicking anywhere on this header panel toggles the sort of its column.
            AddHandler SP_Col.MouseDown, AddressOf OrderGrid


            Dim TBlo_Col As New TextBlock() With {
                .Text = Split(lstHeader(i), "|")(0),
                .VerticalAlignment = VerticalAlignment.Center,
                .Margin = New Thickness(5, 2.5, 0, 2.5),
                .Foreground = clsThememanager.Default_Black,
                .FontSize = 13, .FontWeight = Windows.FontWeights.SemiBold}

            SP_Col.Children.Add(TBlo_Col)


            ' The search box takes the raw width without the factor, so it is 100 while its column
            ' is 102.
            Dim uc_col As New UC_TextboxSearchFlexi With {.Width = CDbl(Split(lstHeader(i), "|")(2))}

            Dim txt_col As TextBox = uc_col.Content.children(0)
            txt_col.BorderThickness = New Thickness(0)

            txt_col.Margin = New Thickness(0, 1, 0, 1)

            ' Search.CreateRowFilterV2 reads the box's field and type from its Tag ("field|type").
            Dim ColType As Type = DT.Columns(Split(lstHeader(i), "|")(1)).DataType
            ' String columns become "Text", Date columns "Datum" and all others "Zahl"; an Int32
            ' column "Menge" gets the tag "Menge|Zahl".
            txt_col.Tag = Split(lstHeader(i), "|")(1) & "|" & If(ColType Is GetType(String), "Text", If(ColType Is GetType(Date), "Datum", "Zahl"))

            AddHandler txt_col.TextChanged, AddressOf ChangeSource

            lstSearchFields.Add(txt_col)

            SP_Col.Children.Add(uc_col)
            brdColHeader.Child = SP_Col
            SP_Search.Children.Add(brdColHeader)
        Next

        ' The grid is only shown once all columns and search boxes exist.
        brdList.Child = DG

    End Sub


    Private Sub ChangeSource(sender As Object, e As EventArgs)
        ' Takes the sort of the view that is shown now, so filtering keeps the current order.
        Dim NewView As New DataView With {.Table = DT, .Sort = CType(DG.ItemsSource, DataView).Sort}

        Dim strFilter As String
        ' Standard-View: Sucheinstellung
        Try
            strFilter = Search.CreateRowFilterV2(lstSearchFields)
            NewView.RowFilter = strFilter
        Catch ex As Exception
            ' A filter that cannot be built or that DataView rejects leaves the view unfiltered,
            ' so the grid shows all rows instead of failing.
            NewView.RowFilter = ""
        End Try
        ViewRowFilter = NewView.RowFilter

        ' Neuen View einbinden  

        DG.ItemsSource = NewView       'Neues Presentationview
        ' When exactly one row matches, it is selected at once.
        If DG.Items.Count = 1 Then
            DG.SelectedIndex = 0
        End If

        ' Anzahl setzen 
        TeBloCounter.Text = ""

        SetAnzahl(NewView, DT)

    End Sub

    ''' <summary>
    ''' Writes "shown / total (percent)" to TeBloCounter. The percentage is rounded by CLng: 30 of
    ''' 200 rows gives 15%, and 1 of 3 gives 33%. When the view holds no rows, the text is "Anzahl:
    ''' 0 / 0 (0%)" whatever the table holds. A division or other error writes the same zero text.
    ''' </summary>
    Public Sub SetAnzahl(view As DataView, DT As DataTable)
        If Not IsNothing(view) Then
            ' DT ist ausgefiltert
            Try
                If view.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & view.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") &
                                    " (" & CLng((view.Count * 100) / DT.Rows.Count) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"

            End Try

        Else
            ' Without a view, the table alone is counted, and a missing table also shows zero.
            If IsNothing(DT) Then
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                Exit Sub
            End If

            ' DT ist NICHT ausgefiltert
            Try
                If DT.Rows.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & DT.Rows.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") &
                                    " (" & CLng((DT.Rows.Count * 100) / DT.Rows.Count) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"

            End Try

        End If

    End Sub


    ''' <summary>
    ''' Each header's TextBlock keeps its own direction in its Tag; it starts as Nothing, so the
    ''' first click sorts ascending, and later clicks alternate between DESC and ASC.
    ''' </summary>
    Private Sub OrderGrid(ByVal sender As StackPanel, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim strActiveRowID As String = 0

        If Not IsNothing(DG.SelectedItem) Then
            strActiveRowID = Functions.Nz((DG.SelectedItem(0)), Nothing)
        End If

        Dim Mode As String = CType(sender.Children(0), FrameworkElement).Tag
        Dim lstSelected As New List(Of String)

        If Mode = "asc" Then

            ViewRowSort = sender.Tag & " DESC"
            CType(sender.Children(0), FrameworkElement).Tag = "desc"

            ' The new view keeps the last search filter, so sorting does not bring back filtered
            ' rows.
            Dim NewView As New DataView With {.Table = DT, .Sort = ViewRowSort, .RowFilter = ViewRowFilter}

            DG.ItemsSource = NewView       'Neues Presentationview


        Else
            ViewRowSort = sender.Tag & " ASC"
            CType(sender.Children(0), FrameworkElement).Tag = "asc"
            Dim NewView As New DataView With {.Table = DT, .Sort = ViewRowSort, .RowFilter = ViewRowFilter}

            DG.ItemsSource = NewView       'Neues Presentationview

        End If


    End Sub

    ''' <summary>
    ''' Selects the grid row whose first column equals the text in UC_AddNew's first child and
    ''' scrolls to it. Errors while searching are ignored. The tab index of MATC is then reset and a
    ''' green "Gespeichert" status is shown.
    ''' </summary>
    Private Sub ReloadAfterSave()

        Try
            DG.UnselectAll()

            For i As Integer = 0 To DG.Items.Count - 1
                ' Prefix aus selected
                If DG.Items(i).row.itemarray(0) = UC_AddNew.Content.children(0).text Then
                    DG.SelectedIndex = i
                    ' Stops at the first match, so with duplicate keys the earliest row in the
                    ' current view is selected.
                    Exit For
                End If
            Next
            DG.ScrollIntoView(DG.SelectedItem)
        Catch ex As Exception

        End Try
        MATC.SelectedIndex = 0

        ShowStatusInfo("Gespeichert", "Green", 1, False)

    End Sub

    ''' <summary>
    ''' Wird beim Klicken des "Speichern"-Button aufgerufen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnSaveChanges_Click(sender As Object, e As RoutedEventArgs)

        Try
            ' Update 
            Dim builder As SqlCommandBuilder = New SqlCommandBuilder(adapter)
            ' GetChanges returns Nothing when no row was added, edited or deleted, and then
            ' nothing is sent.
            Dim deltaTable As DataTable = DT.GetChanges
            If Not IsNothing(deltaTable) Then
                adapter.Update(deltaTable)
                ' Marks the rows as unchanged after a successful update, so the same edits are not
                ' sent again; a failing update skips this and leaves them pending.
                DT.AcceptChanges()

            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub DataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' A row edit only shows up in DT's changes once the grid has committed it; the check runs
        ' on every selection change.
        If Not IsNothing(DT) Then

            Dim builder As SqlCommandBuilder = New SqlCommandBuilder(adapter)
            Dim deltaTable As DataTable = DT.GetChanges
            If Not IsNothing(deltaTable) Then
                ' Änderungen 
                SetEnabledSaveButton(True)

            End If


        End If


    End Sub

    Private Sub SetEnabledSaveButton(Enabled As Boolean)
        btnSave.IsEnabled = Enabled
    End Sub

    ''' <summary>
    ''' Before the edit screen is left, pending changes are either written with the adapter ("Ja")
    ''' or undone with RejectChanges ("Nein"). Then SwitchLockScreen is called with the current
    ''' module, this page's source and False.
    ''' </summary>
    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)

        If Not IsNothing(DT) Then

            Dim builder As SqlCommandBuilder = New SqlCommandBuilder(adapter)
            Dim deltaTable As DataTable = DT.GetChanges
            If Not IsNothing(deltaTable) Then

                ' "Ja" returns True and "Nein" returns False, which picks the branch below.
                Dim blSave As Boolean = Await ShowMessageBox(CurrentWindow, "Änderungen speichern", "Möchten Sie die Änderungen vor dem schließen speichern?", "Ja", "Nein", "", "", 0)
                Select Case blSave
                    Case True
                        adapter.Update(deltaTable)
                    Case False
                        DT.RejectChanges()
                End Select
            End If
        End If
        ' Each branch makes the same call, whatever value strActEditControl holds.
        If strActEditControl = "filtergenerator" Then
            SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ElseIf strActEditControl = "bauwerke" Then
            SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        Else
            SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        End If


    End Sub

End Class
