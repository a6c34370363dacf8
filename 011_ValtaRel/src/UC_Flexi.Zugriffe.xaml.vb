' Partial class of a WPF user control that shows records in the DGMain data grid and gives other
' code access to its grid, tables, filter text and context menu. Column layout is rebuilt from
' lstClsColSettings, and FlexiStatus (0 normal, 1 delete, 2 Merkliste, 3 all generations) chooses
' the cell style family and how the Delete key acts. The current DataView is kept in
' DTFilteredView, with an optional table copy in DTFiltered. The sort order is saved by
' SetRememberSort and put back by ApplyRememberSort, so the save must come before the restore.
' Search-field texts are copied between lists while TimerChangeSourceIntervall is changed, and the
' selected row keys can be written to a per-user SQL table.
Imports MahApps.Metro.Controls
Imports System.Data
Imports System.Data.SqlClient
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.ComponentModel
Imports cyneren.base
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Esri
Imports System.Windows.Markup
Imports System.Windows.Media

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Deklarationen"

    'Lokale Variabeln für Flexi Editor/Settings

    '0 = Normal
    '1 = Delete
    '2 = Merkliste
    '3 = AlleGenerationen

#End Region

    ''' <summary>
    ''' Rebuilds the grid with the current module, source and DB object, and passes the active
    ''' page's lngactid. Any exception, including one from the DicMainPages lookup, is caught and
    ''' ignored, so the grid stays as it was.
    ''' </summary>
    Public Sub RefreshUCFlexi()
        Try
            BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lngactid)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces this user's rows in tmptblFlexiFilterIDUser with the first-column value of each
    ''' selected grid row. First it deletes the user's own rows. Then it deletes the rows of every
    ''' user that has no matching tblLogUser entry. Last it inserts the selection in batches. A new
    ''' connection is opened for each call and disposed in Finally.
    ''' </summary>
    Public Sub SetFlexiFilterTable()
        Dim strSQL As String
        Dim dbc As SqlClient.SqlConnection
        Dim i As Integer
        dbc = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
        Try
            strSQL = "DELETE FROM tmptblFlexiFilterIDUser"
            strSQL &= " WHERE UserID=" & lngActUserID
            ExecuteSQLString(strSQL, dbc)
            ' The LEFT JOIN leaves LoggedUser.UserID null for each UserID that cannot be joined
            ' through NTUser to tblLogUser, and those rows are removed.
            strSQL = "DELETE tmptblFlexiFilterIDUser"
            strSQL &= " FROM tmptblFlexiFilterIDUser LEFT JOIN (SELECT tblUser.UserID, tblUser.NTUser"
            strSQL &= " FROM tblUser INNER JOIN tblLogUser ON tblUser.NTUser = tblLogUser.[User])  AS LoggedUser ON tmptblFlexiFilterIDUser.UserID = LoggedUser.UserID"
            strSQL &= " WHERE (((LoggedUser.UserID) Is Null))"
            ExecuteSQLString(strSQL, dbc)
            ' With nothing selected, no INSERT runs and the table holds no rows for this user.
            If Me.DGMain.SelectedItems.Count <> 0 Then
                Dim strAppend As String = ""
                strSQL = "INSERT INTO dbo.tmptblFlexiFilterIDUser(UserID, FlexiFilterPK, FlexiFilterModulID,FlexiFilterModul) VALUES"
                For Each Auswahl In Me.DGMain.SelectedItems
                    ' Each selected row adds one "(user, key, 0, 'module')," tuple. The module ID
                    ' is always 0, and single quotes in the module name are doubled so the SQL
                    ' literal stays intact.
                    strAppend &= "(" & lngActUserID & "," & Auswahl(0) & ",0,'" & (strActModul & "").Replace("'", "''") & "'),"
                    i += 1
                    ' The batch size stays within SQL Server's 1000-row limit for a VALUES list.
                    ' For example, 2500 selected rows are sent as 1000, then 1000 inside the loop,
                    ' and the remaining 500 after it.
                    If i = 1000 Then
                        i = 0
                        ' Substring drops the trailing comma left by the last tuple.
                        strSQL &= strAppend.Substring(0, strAppend.Length - 1)
                        ExecuteSQLString(strSQL, dbc)
                        strSQL = "INSERT INTO dbo.tmptblFlexiFilterIDUser(UserID, FlexiFilterPK, FlexiFilterModulID,FlexiFilterModul) VALUES"
                        strAppend = ""
                    End If
                Next
                ' When the count is an exact multiple of 1000, strAppend is empty here, so no
                ' INSERT without values is sent.
                If strAppend <> "" Then
                    strSQL &= strAppend.Substring(0, strAppend.Length - 1)
                    ExecuteSQLString(strSQL, dbc)
                End If

            End If
            Return
        Finally
            ' Any failure ends the whole sequence and is passed on to the caller. Batches already
            ' sent stay in the table, and the connection is still disposed.
            If dbc IsNot Nothing Then
                dbc.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores the view used by GetFilteredDT. A Nothing view also clears DTFiltered. Otherwise
    ''' DTFiltered is replaced only when updateDataTableCopy is True and keeps its previous table in
    ''' every other case.
    ''' </summary>
    Private Sub SetFilteredView(view As DataView, Optional updateDataTableCopy As Boolean = False)
        DTFilteredView = view
        If view Is Nothing Then
            DTFiltered = Nothing
        Else
            If updateDataTableCopy Then
                DTFiltered = view.ToTable()
            End If
        End If
    End Sub

    Public Function GetFlexiContextMenu() As ContextMenu
        Return FlexiContextMenu
    End Function

    ''' <summary>
    ''' Returns a new table copied from the current view when one is set, so callers may change it
    ''' freely. Without a view it returns DTFiltered itself, which can be Nothing.
    ''' </summary>
    Public Function GetFilteredDT() As DataTable
        Dim GetDT As DataTable
        If DTFilteredView IsNot Nothing Then
            GetDT = DTFilteredView.ToTable()   ' Returns a snapshot DataTable built from the current view (including any RowFilter)
        Else
            GetDT = DTFiltered
        End If
        Return GetDT
    End Function

    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function

    Public Function GetDT() As DataTable
        Return DT
    End Function

    Public Function GetGrid() As Grid
        Return GrMain
    End Function

    Public Function GetActFlexiFilter() As String
        Return strActFlexiFilter
    End Function

    Public Function GetActFlexiSource() As String
        Return strSource
    End Function

    ''' <summary>
    ''' Returns an empty string and changes no state; strActFlexiFilter keeps its value.
    ''' </summary>
    Public Function ResetActFlexiFilter() As String
        Return ""
    End Function

    ''' <summary>
    ''' Takes the Merkliste of the active page and removes the selected rows' first-column values
    ''' from it. It then updates or removes the counter label and reloads the Merkliste view. In the
    ''' "Flexi" module the page is looked up by strActFlexiModul, otherwise by lngActDBObjectID.
    ''' </summary>
    Public Sub RemoveFromMerkliste()
        Try
            Dim List As List(Of Long)
            If strActModul = "Flexi" Then
                List = DicMainPages.Item(strActFlexiModul).MainPagePropertys.lstMerkliste
            Else
                List = DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lstMerkliste
            End If

            For i = 0 To DGMain.SelectedItems.Count - 1
                ' List.Remove removes only the first equal entry, and a value that is not in the
                ' list is ignored.
                List.Remove(DGMain.SelectedItems(i).row.itemarray(0))
            Next
            ' The label gets the remaining count in N0 format, so 1234 shows with a thousands
            ' separator as set by the current culture.
            If List.Count > 0 Then
                If List.Count = 1 Then
                    Call CreateLabel_Merkliste(List.Count.ToString("N0") & "")
                Else
                    Call CreateLabel_Merkliste(List.Count.ToString("N0") & "")
                End If
            Else
                ' With an empty list, the counter label is found by its Tag in the StackPanel that
                ' holds TeBloCounter. Exit For stops enumerating right after Children changes, and
                ' the outer loop repeats the search so up to two such labels are removed.
                Dim SP As StackPanel = TeBloCounter.Parent
                For i = 0 To 1
                    For Each Auswahl In SP.Children
                        If Auswahl.tag = "CreateLabel_Merkliste" Then
                            SP.Children.Remove(Auswahl)
                            Exit For
                        End If
                    Next
                Next
            End If

            ' The MenuItem is never shown; it only carries the "Merkliste" header into
            ' DDB_Flexi_Click as the sender.
            Dim mi As MenuItem = New MenuItem With {.Header = "Merkliste"}
            Call DDB_Flexi_Click(mi, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Enter is marked handled so the grid does not act on it. Delete is not marked handled and
    ''' still reaches the grid. In Merkliste mode (2), Delete removes rows from the list, in mode 1
    ''' it does nothing, and otherwise it calls DeleteFlexiRow on the active page when
    ''' FindPageMethod finds that method.
    ''' </summary>
    Private Sub DGMain_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs)
        If e.Key = Key.Enter Then
            e.Handled = True
        End If
        If e.Key.ToString = "Delete" Then
            If Not IsNothing(DDB_Flexi) Then
                If FlexiStatus = 2 Then
                    Call RemoveFromMerkliste()
                ElseIf FlexiStatus <> 1 Then
                    Try
                        If FindPageMethod(DicMainPages.Item(lngActDBObjectID), "DeleteFlexiRow") Then
                            DicMainPages.Item(lngActDBObjectID).DeleteFlexiRow()
                        End If
                    Catch ex As Exception

                    End Try

                End If
            Else
                ' Without DDB_Flexi, mode 2 gets no special case and goes to the page's
                ' DeleteFlexiRow like mode 0 or 3.
                If FlexiStatus <> 1 Then
                    Try
                        If FindPageMethod(DicMainPages.Item(lngActDBObjectID), "DeleteFlexiRow") Then
                            DicMainPages.Item(lngActDBObjectID).DeleteFlexiRow()
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub MI_Flexi_Spalteneinstellungen_Click(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_FlexiSettings.xaml")
    End Sub

    ''' <summary>
    ''' The checkbox state is copied before BuildGrid so the rebuild uses it. Unlike RefreshUCFlexi,
    ''' no lngactid is passed.
    ''' </summary>
    Private Sub MI_Flexi_Jahresübergreifend_Click(sender As Object, e As RoutedEventArgs)
        boolShowAllYears = MI_Flexi_Jahresübergreifend.IsChecked

        BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True)
    End Sub

    ''' <summary>
    ''' Only the sum display is refreshed; the grid is not rebuilt.
    ''' </summary>
    Private Sub MI_Flexi_Summen_Click(sender As Object, e As RoutedEventArgs)
        boolShowSum = CB_Flexi_Summen.IsChecked
        Call SetFlexiSummen()
    End Sub

    ''' <summary>
    ''' The settings drop-down is hidden while the grid is disabled, and when shown again it is also
    ''' enabled explicitly.
    ''' </summary>
    Private Sub Grid_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue = False Then
            DDB_FlexiSettings.Visibility = Visibility.Collapsed
        Else
            DDB_FlexiSettings.Visibility = Visibility.Visible
            DDB_FlexiSettings.IsEnabled = True
        End If
    End Sub

#Region "Datagridstyles"

    ''' <summary>
    ''' Clears DGMain and builds one text column for each of the first ColumnCount settings, bound
    ''' by column name. CellStyle can be assigned several times per column: first by FlexiStatus,
    ''' then by alignment, then by foreground, and last for the "Farbe" column, and the last
    ''' assignment wins. For example, "Farbe" with ColumnAlignment 2 in mode 1 ends with
    ''' DataGridCellColored_All_Delete.
    ''' </summary>
    Private Sub SetDatagridStyles(ColumnCount As Long)
        If Not IsNothing(DGMain) Then
            If DGMain.Columns.Count > 0 Then
                DGMain.Columns.Clear()
            End If
            For i = 0 To ColumnCount - 1
                Dim DataGridTextColumn As DataGridTextColumn = New DataGridTextColumn()

                DataGridTextColumn.Header = lstClsColSettings.Item(i).ColumnName

                Dim bind As Binding = New Binding(lstClsColSettings(i).ColumnName)

                ' An explicit Format overrides the type defaults. Types other than Datum, Zeit and
                ' Währung get no format, and "{0:N2}" shows two decimals with group separators.
                If Not String.IsNullOrWhiteSpace(lstClsColSettings(i).Format) Then
                    bind.StringFormat = lstClsColSettings(i).Format
                Else
                    Select Case lstClsColSettings(i).ColumnType
                        Case "Datum"
                            bind.StringFormat = "dd.MM.yyyy"
                        Case "Zeit"
                            bind.StringFormat = "HH:mm:ss"
                        Case "Währung"
                            bind.StringFormat = "{0:N2}"
                    End Select


                End If
                ' The CutLB converter is used only on Text columns, and the one-way mode keeps
                ' converted text from being written back to the source.
                If lstClsColSettings(i).ColumnType = "Text" AndAlso lstClsColSettings(i).Funktion = "CutLB" Then
                    bind.Converter = New RemoveLineBreaksConverter()
                    bind.Mode = BindingMode.OneWay

                End If

                DataGridTextColumn.Binding = bind
                ' Each FlexiStatus value maps to a style key suffix, and unknown values use the
                ' Normal style.
                Select Case FlexiStatus
                    Case 0
                        DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DGC_Normal"), Style)
                    Case 1
                        DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DGC_Delete"), Style)
                    Case 2
                        DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DGC_Merkliste"), Style)
                    Case 3
                        DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DGC_AlleGenerationen"), Style)
                    Case Else
                        DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DGC_Normal"), Style)
                End Select

                Dim elementStyle = New Style(GetType(TextBlock))

                ' For DB object 128 the "Name" column is shown without wrapping and without an
                ' ellipsis. Every other column is trimmed with an ellipsis.
                If lngActDBObjectID = 128 Then
                    If lstClsColSettings(i).ColumnName = "Name" Then
                        elementStyle.Setters.Add(New Setter(TextBlock.TextWrappingProperty, TextWrapping.NoWrap))
                    Else
                        elementStyle.Setters.Add(New Setter(TextBlock.TextTrimmingProperty, TextTrimming.CharacterEllipsis))
                        elementStyle.Setters.Add(New Setter(TextBlock.TextWrappingProperty, TextWrapping.NoWrap))
                    End If

                Else
                    elementStyle.Setters.Add(New Setter(TextBlock.TextTrimmingProperty, TextTrimming.CharacterEllipsis))
                    elementStyle.Setters.Add(New Setter(TextBlock.TextWrappingProperty, TextWrapping.NoWrap))
                End If

                ' The tooltip is bound to the TextBlock's own Text, so the full value can be shown
                ' when the cell text is trimmed. TrimmedText_ToolTipOpening is attached to each
                ' cell's tooltip opening.
                Dim toolTipExpr = New Binding("Text") With {
                        .RelativeSource = New RelativeSource(RelativeSourceMode.Self)}
                elementStyle.Setters.Add(New Setter(ToolTipProperty, toolTipExpr))
                elementStyle.Setters.Add(New Setter(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay")))
                elementStyle.Setters.Add(New EventSetter(ToolTipOpeningEvent, New ToolTipEventHandler(AddressOf TrimmedText_ToolTipOpening)))

                DataGridTextColumn.ElementStyle = elementStyle

                ' Alignment 1 selects the centered styles and 2 the right-aligned ones. Any other
                ' value keeps the style chosen above.
                If lstClsColSettings(i).ColumnAlignment > 0 Then
                    If lstClsColSettings(i).ColumnAlignment = 1 Then
                        Select Case FlexiStatus
                            Case 0
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellCentered"), Style)
                            Case 1
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellCentered_Delete"), Style)
                            Case 2
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellCentered_Merkliste"), Style)
                            Case 3
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellCentered_AlleGenerationen"), Style)
                            Case Else
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellCentered"), Style)
                        End Select
                    ElseIf lstClsColSettings(i).ColumnAlignment = 2 Then
                        Select Case FlexiStatus
                            Case 0
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellRight"), Style)
                            Case 1
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellRight_Delete"), Style)
                            Case 2
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellRight_Merkliste"), Style)
                            Case 3
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellRight_AlleGenerationen"), Style)
                            Case Else
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellRight"), Style)
                        End Select
                    End If
                End If
                ' Hidden columns are styled but never added, so DGMain.Columns can hold fewer
                ' columns than ColumnCount, and column positions need not match lstClsColSettings
                ' indexes.
                If lstClsColSettings(i).Show = False Or lstClsColSettings(i).Visible = False Then
                    Continue For

                Else

                    ' The font weight is set only for columns with a FlexiSourceID. Values other
                    ' than bold, semibold and light leave the default weight.
                    If Len(lstClsColSettings(i).FlexiSourceID) > 0 Then
                        Select Case lstClsColSettings(i).FontWeight.ToLower
                            Case "bold"
                                DataGridTextColumn.FontWeight = FontWeights.Bold
                            Case "semibold"
                                DataGridTextColumn.FontWeight = FontWeights.SemiBold
                            Case "light"
                                DataGridTextColumn.FontWeight = FontWeights.Light
                        End Select
                    End If
                    If Len(lstClsColSettings(i).Foreground) > 0 Then
                        Select Case FlexiStatus
                            Case 0
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColoredText"), Style)
                            Case 1
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColoredText_Delete"), Style)
                            Case 2
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColoredText_Merkliste"), Style)
                            Case 3
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColoredText_AlleGenerationen"), Style)
                            Case Else
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColoredText"), Style)
                        End Select
                    End If

                    ' This check comes last, so the "Farbe" style replaces any alignment or
                    ' foreground style chosen for that column.
                    If lstClsColSettings(i).ColumnName = "Farbe" Then
                        Select Case FlexiStatus
                            Case 0
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColored_All"), Style)
                            Case 1
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColored_All_Delete"), Style)
                            Case 2
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColored_All_Merkliste"), Style)
                            Case 3
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColored_All_AlleGenerationen"), Style)
                            Case Else
                                DataGridTextColumn.CellStyle = DirectCast(Application.Current.FindResource("DataGridCellColored_All"), Style)
                        End Select

                    End If
                    DGMain.Columns.Add(DataGridTextColumn)

                End If


            Next
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Runs only when DG has rows. Each search field of UCFlexi whose tag starts with
    ''' SearchFieldname before the first "|" gets the filter text, and every match is set, not just
    ''' the first. For example, the tag "Name|1" matches "Name", and a tag without "|" must equal
    ''' the name in full. TimerChangeSourceIntervall is 0 while the texts are written and 8000000
    ''' afterwards.
    ''' </summary>
    Public Sub WorkWithOpenArgs(DG As DataGrid, UCFlexi As UC_Flexi, SearchFieldname As String, Filter As String)
        If DG.Items.Count > 0 Then
            TimerChangeSourceIntervall = 0
            SelecedIndexAfterOpenArgs = 0
            For i = 0 To UCFlexi.lstSearchFields.Count - 1
                If Split(UCFlexi.lstSearchFields(i).tag, "|")(0) = SearchFieldname Then
                    UCFlexi.lstSearchFields(i).text = Filter
                End If
            Next
            TimerChangeSourceIntervall = 8000000
        End If
    End Sub

    ''' <summary>
    ''' Puts the sort saved by SetRememberSort back on the current DataView, copies it to
    ''' ViewRowSort and reassigns ItemsSource. It then updates each "SPUeberschrift" header inside
    ''' "SPMain": the saved column shows an up or down arrow with semibold text, and every other
    ''' header hides its arrow. If the saved column no longer exists, DataView.Sort throws and the
    ''' catch leaves the headers unchanged.
    ''' </summary>
    Private Sub ApplyRememberSort()
        If Len(RememberRowSort & "") = 0 Then
            Exit Sub
        End If
        If Me.DGMain Is Nothing OrElse Me.DGMain.ItemsSource Is Nothing Then
            Exit Sub
        End If

        Try
            Dim view = TryCast(Me.DGMain.ItemsSource, DataView)
            If view Is Nothing Then
                Exit Sub
            End If

            view.Sort = Me.RememberRowSort
            Me.ViewRowSort = Me.RememberRowSort

            ' Rebind to re-evaluate the view logic cleanly
            Me.DGMain.ItemsSource = view
            ' No table copy is requested, so DTFiltered keeps its previous table.
            SetFilteredView(view)
            ' Update header arrows
            For Each V In Me.GrMain.Children
                Dim SP = TryCast(V, StackPanel)
                If SP IsNot Nothing AndAlso SP.Name = "SPMain" Then
                    For Each C In SP.Children
                        Dim spHdr = TryCast(C, StackPanel)
                        If spHdr IsNot Nothing AndAlso spHdr.Name = "SPUeberschrift" Then
                            Dim IMG As Image = Nothing
                            Dim TB As TextBlock = Nothing
                            If TryGetFlexiHeaderControls(spHdr, IMG, TB) Then
                                If spHdr.Tag.ToString = Me.RememberSortColumn Then
                                    IMG.Visibility = Visibility.Visible
                                    TB.FontWeight = FontWeights.SemiBold
                                    ' Any direction other than "DESC", including an empty one,
                                    ' shows the ascending arrow.
                                    If Me.RememberSortDirection = "DESC" Then
                                        IMG.Tag = "desc"
                                        IMG.Source = Me.ImgArrowDown
                                    Else
                                        IMG.Tag = "asc"
                                        IMG.Source = Me.ImgArrowUp
                                    End If
                                Else
                                    IMG.Visibility = Visibility.Collapsed
                                    TB.FontWeight = FontWeights.Normal
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saves the view's Sort string and splits it at spaces into column and direction. For example,
    ''' "[Datum] DESC" gives "Datum" and "DESC", and "Name" alone gives "Name" and "ASC". With
    ''' several sort columns, only the first column is kept as RememberSortColumn.
    ''' </summary>
    Public Sub SetRememberSort()
        If Me.DGMain Is Nothing OrElse Me.DGMain.ItemsSource Is Nothing Then
            Exit Sub
        End If

        Try
            Dim view = TryCast(Me.DGMain.ItemsSource, DataView)
            If view Is Nothing Then
                Exit Sub
            End If
            Me.RememberRowSort = view.Sort
            If Len(Me.RememberRowSort & "") > 0 Then
                Dim parts = Me.RememberRowSort.Split(" "c)
                Me.RememberSortColumn = parts(0).Replace("[", "").Replace("]", "")
                If parts.Length > 1 Then
                    Me.RememberSortDirection = parts(1).ToUpper()
                Else
                    Me.RememberSortDirection = "ASC"
                End If
            Else
                Me.RememberSortColumn = ""
                Me.RememberSortDirection = ""
            End If

        Catch
            Me.RememberRowSort = ""
            Me.RememberSortColumn = ""
            Me.RememberSortDirection = ""

        End Try
    End Sub

    ''' <summary>
    ''' Runs only when DDBFlexiChange is False. It copies each non-empty remembered search text onto
    ''' every current field with the same tag, then calls ChangeSource once after all copies.
    ''' TimerChangeSourceIntervall is -8000000 while the copies are made and 8000000 afterwards.
    ''' </summary>
    Public Sub SetRememberFilter(lstAct As List(Of Object), lstRemember As List(Of Object))
        If DDBFlexiChange = False Then
            TimerChangeSourceIntervall = -8000000
            For i = 0 To lstRemember.Count - 1
                For A = 0 To lstAct.Count - 1
                    ' Concatenating Nothing turns a Nothing text into an empty string, and empty
                    ' remembered texts never clear a current field.
                    If lstRemember(i).tag = lstAct(A).tag AndAlso Len(lstRemember(i).text & Nothing) > 0 Then
                        lstAct(A).text = lstRemember(i).text
                    End If
                Next
            Next
            ChangeSource(Nothing, Nothing)
            TimerChangeSourceIntervall = 8000000
            ' lstRemember is passed ByVal, so this clears only the local reference and leaves the
            ' caller's list as it is.
            lstRemember = Nothing
        End If
    End Sub

End Class
