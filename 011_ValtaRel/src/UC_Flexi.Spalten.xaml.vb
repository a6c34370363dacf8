' Builds and maintains the column settings and row view of a data grid backed by SQL Server
' tables. CreateList merges each column's defaults with the current user's saved overrides into
' lstClsColSettings. Header clicks re-sort DT through a new DataView, and finished column drags
' store the new width per user. ReloadTable refills DT, and SetFocusonID then reselects the
' previously selected row by its ID. boolReloading is set for the whole reload, and ViewRowSort
' and ViewRowFilter carry the current sort and filter between calls.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ClosedXML.Excel
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Syncfusion
Imports Syncfusion.XlsIO
Imports Syncfusion.Windows.Controls.Grid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Data
Imports cyneren.Base
Imports System.Windows.Controls.Primitives
Imports Syncfusion.Windows

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Rebuilds lstClsColSettings for one source, one FlexiColumnDetails per column row, in
    ''' effective order. RefreshFlexiColumnsForSQL runs before the query so the query reads the
    ''' state it leaves behind. Any exception is shown in a message box, and the list keeps whatever
    ''' rows were added before the failure.
    ''' </summary>
    Public Sub CreateList(SourceID As Long, SQLConn As SqlConnection)
        Try
            ' Emptying the list first stops repeated calls from appending a second copy of every
            ' column.
            If Not IsNothing(lstClsColSettings) Then
                lstClsColSettings.Clear()
            End If

            RefreshFlexiColumnsForSQL(SourceID)

            ' tblFlexiColumns is crossed with tblUser and left-joined to the user settings, and
            ' HAVING keeps only the current user's rows. A user override wins only when it is set:
            ' OrderPosition >= 0, DefaultWidth > 0 or Show > -1. Without a settings row the joined
            ' values are NULL, the comparison is not true, and IIf falls back to the column
            ' default. For example, a user width of 0 with a default of 120 yields 120. Rows sort
            ' by effective position, with shown columns first on ties.
            Dim SQL As String = "SELECT AllUsers.ColumnName, AllUsers.MaxWidth, IIf([tblFlexiColumnUserSettings].[OrderPosition]>=0,[tblFlexiColumnUserSettings].[OrderPosition],[AllUsers].[OrderPosition]) AS OrderPosition_User, AllUsers.Format, IIf([tblFlexiColumnUserSettings].[DefaultWidth]>0,[tblFlexiColumnUserSettings].[DefaultWidth],[AllUsers].[DefaultWidth]) AS DefaultWidth_User, AllUsers.Foreground, AllUsers.FlexiColumnID, AllUsers.ColumnCaption, AllUsers.ColumnType, AllUsers.[Check], IIf([tblFlexiColumnUserSettings].[Show]>-1,[tblFlexiColumnUserSettings].[Show],[AllUsers].[Show]) AS Show_User, AllUsers.PrimaryKey, AllUsers.Locked, AllUsers.Visible, AllUsers.MinWidth, AllUsers.FontWeight, AllUsers.FlexiSourceID, AllUsers.ColumnAlignment, AllUsers.FlexiColIDPK, AllUsers.FromTableName, AllUsers.[Function], AllUsers.AllowChangeVisibility, AllUsers.Formel, AllUsers.BUColumnID
            FROM (SELECT tblUser.UserID, tblFlexiColumns.ColumnName, tblFlexiColumns.MaxWidth, tblFlexiColumns.OrderPosition, tblFlexiColumns.Format, tblFlexiColumns.DefaultWidth, tblFlexiColumns.Foreground, tblFlexiColumns.FlexiColumnID, tblFlexiColumns.ColumnCaption, tblFlexiColumns.ColumnType , tblFlexiColumns.[Check], tblFlexiColumns.Show, tblFlexiColumns.PrimaryKey, tblFlexiColumns.Locked, tblFlexiColumns.Visible, tblFlexiColumns.MinWidth, tblFlexiColumns.FontWeight, tblFlexiColumns.FlexiColIDPK, tblFlexiColumns.FlexiSourceID, tblFlexiColumns.ColumnAlignment, tblFlexiColumns.FromTableName, tblFlexiColumns.[Function], tblFlexiColumns.AllowChangeVisibility, tblFlexiColumns.Formel, tblFlexiColumns.BUColumnID
            FROM tblFlexiColumns, tblUser
            WHERE FlexiSourceID=@FlexiSourceID) AS AllUsers LEFT JOIN tblFlexiColumnUserSettings ON (AllUsers.FlexiColumnID = tblFlexiColumnUserSettings.FlexiColumnID) AND (AllUsers.UserID = tblFlexiColumnUserSettings.UserID)
            GROUP BY AllUsers.ColumnName, AllUsers.MaxWidth, IIf([tblFlexiColumnUserSettings].[OrderPosition]>=0,[tblFlexiColumnUserSettings].[OrderPosition],[AllUsers].[OrderPosition]), AllUsers.Format, IIf([tblFlexiColumnUserSettings].[DefaultWidth]>0,[tblFlexiColumnUserSettings].[DefaultWidth],[AllUsers].[DefaultWidth]), AllUsers.Foreground, AllUsers.FlexiColumnID, AllUsers.ColumnCaption, AllUsers.ColumnType, AllUsers.[Check], IIf([tblFlexiColumnUserSettings].[Show]>-1,[tblFlexiColumnUserSettings].[Show], [AllUsers].[Show]), AllUsers.PrimaryKey, AllUsers.Locked, AllUsers.Visible, AllUsers.MinWidth, AllUsers.FontWeight, AllUsers.FlexiSourceID,  AllUsers.ColumnAlignment, AllUsers.UserID, AllUsers.FlexiColIDPK, AllUsers.FromTableName, AllUsers.[Function], AllUsers.AllowChangeVisibility, AllUsers.Formel, AllUsers.BUColumnID
            HAVING (((AllUsers.FlexiSourceID)=@FlexiSourceID) AND ((AllUsers.UserID)=@UserID))
            ORDER BY OrderPosition_User, Show_User Desc"

            ' One @FlexiSourceID parameter serves both places the query uses it.
            Using cmd As New SqlCommand(SQL, SQLConn)
                cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                cmd.Parameters.AddWithValue("@FlexiSourceID", SourceID)
                Using reader = cmd.ExecuteReader
                    Do While reader.Read
                        ' Rows whose ColumnName is empty or NULL are skipped, because the
                        ' concatenation turns them into a zero-length string.
                        If Len(reader.GetValue(0) & Nothing) Then
                            Dim strColumnCaption As String = CStr(reader.GetValue(7))
                            ' In modules whose name contains "Kataster", the "Kilometer" caption
                            ' becomes "Station" when the current main page has boolShowStation
                            ' set. If that lookup fails, the error is swallowed and the caption
                            ' stays "Kilometer".
                            If strColumnCaption = "Kilometer" AndAlso InStr(strActModul, "Kataster") > 0 Then
                                Try
                                    If DicMainPages(lngActDBObjectID).boolShowStation Then
                                        strColumnCaption = "Station"
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            ' For these two object IDs, captions such as "Schadensgruppe 12" carry
                            ' a group ID after the prefix. The ID is looked up in
                            ' tblTeleKatalogGruppe, and its name replaces the caption. A suffix
                            ' that is not numeric throws on conversion, which is swallowed, so the
                            ' caption stays unchanged.
                            If (lngActDBObjectID = 73 Or lngActDBObjectID = 169) Then
                                If Left(strColumnCaption, 14) = "Schadensgruppe" Then
                                    Try
                                        Dim SchadensgruppID As Long = Replace(strColumnCaption, "Schadensgruppe ", "")
                                        Dim strGruppeSQL As String = "SELECT TeleKatalogGruppe FROM tblTeleKatalogGruppe WHERE TeleKatalogGruppeID=@GruppeID"
                                        Using cmdGruppe As New SqlCommand(strGruppeSQL, SQLConn)
                                            cmdGruppe.Parameters.AddWithValue("@GruppeID", SchadensgruppID)
                                            Using reader1 = cmdGruppe.ExecuteReader
                                                If reader1.Read Then
                                                    strColumnCaption = Nz(reader1("TeleKatalogGruppe"), Nothing)
                                                End If
                                            End Using
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            ' The ordinals follow the SELECT list exactly, so reordering that list
                            ' means remapping here. Ordinals 2, 4 and 10 hold the user-effective
                            ' OrderPosition, DefaultWidth and Show.
                            Dim cls As New FlexiColumnDetails
                            cls.ColumnName = reader.GetValue(0)
                            cls.MaxWidth = reader.GetValue(1)
                            cls.OrderPosition = reader.GetValue(2)
                            cls.Format = reader.GetValue(3)
                            cls.DefaultWidth = reader.GetValue(4)
                            cls.Foreground = reader.GetValue(5)
                            cls.FlexiColumnID = reader.GetValue(6)
                            cls.ColumnCaption = strColumnCaption
                            cls.ColumnType = reader.GetValue(8)
                            cls.Check = reader.GetValue(9)
                            cls.Show = reader.GetValue(10)
                            cls.PrimaryKey = reader.GetValue(11)
                            cls.Locked = reader.GetValue(12)
                            cls.Visible = reader.GetValue(13)
                            cls.MinWidth = reader.GetValue(14)
                            cls.FontWeight = reader.GetValue(15)
                            cls.FlexiSourceID = reader.GetValue(16)
                            cls.ColumnAlignment = reader.GetValue(17)
                            cls.FlexiColIDPK = reader.GetValue(18)
                            cls.FromTableName = reader.GetValue(19)
                            cls.Funktion = reader.GetValue(20)
                            cls.AllowChangeVisibility = reader.GetValue(21)
                            cls.Formel = reader.GetValue(22)
                            cls.BUColumnID = reader.GetValue(23)
                            lstClsColSettings.Add(cls)
                        End If
                    Loop
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Any click with a count of two or more selects every row of DGMain.
    ''' </summary>
    Private Sub SelectAll(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If e.ClickCount >= 2 Then
            DGMain.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Setting Handled cancels the tooltip, so it opens only over a TextBlock whose text is really
    ''' cut off.
    ''' </summary>
    Private Sub TrimmedText_ToolTipOpening(sender As Object, e As ToolTipEventArgs)
        Dim b As TextBlock = TryCast(sender, TextBlock)
        If b Is Nothing OrElse Not IsTextTrimmed(b) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Compares the measured text width with the width actually visible inside this control. For
    ''' example, a 200-wide TextBlock with only 120 visible and text measuring 150 gives 150 &gt;
    ''' 120.5, so the text counts as trimmed. The 0.5 margin absorbs sub-pixel rounding.
    ''' </summary>
    Private Function IsTextTrimmed(ByVal textBlock As TextBlock) As Boolean
        If textBlock Is Nothing OrElse String.IsNullOrEmpty(textBlock.Text) OrElse textBlock.ActualWidth <= 0 Then
            Return False
        End If

        Dim effectiveWidth = textBlock.ActualWidth
        Try
            ' TransformToAncestor throws InvalidOperationException when the TextBlock is not under
            ' this control. The catch then keeps the full ActualWidth as the limit.
            Dim visibleBounds = textBlock.TransformToAncestor(Me).TransformBounds(New Rect(0, 0, textBlock.ActualWidth, textBlock.ActualHeight))
            Dim grid = New Rect(0, 0, Me.ActualWidth, Me.ActualHeight)
            Dim intersection = Rect.Intersect(visibleBounds, grid)
            ' A TextBlock that lies wholly outside the control's visible area never shows a
            ' tooltip.
            If intersection.IsEmpty Then Return False
            effectiveWidth = Math.Min(effectiveWidth, intersection.Width)
        Catch ex As InvalidOperationException
        End Try

        Dim typeface = New Typeface(textBlock.FontFamily, textBlock.FontStyle, textBlock.FontWeight, textBlock.FontStretch)
        ' The text is measured with the block's own font, culture, flow direction and DPI, so the
        ' result matches what is rendered.
        Dim formattedText = New FormattedText(textBlock.Text, Globalization.CultureInfo.CurrentUICulture, textBlock.FlowDirection, typeface, textBlock.FontSize, textBlock.Foreground, VisualTreeHelper.GetDpi(textBlock).PixelsPerDip)
        Return formattedText.WidthIncludingTrailingWhitespace > effectiveWidth + 0.5
    End Function

    ''' <summary>
    ''' Expects the header's first child to be a Grid and takes the first Image and the first
    ''' TextBlock found in it. Both outputs are reset first, so a False result never leaves stale
    ''' references; it returns True only when both were found.
    ''' </summary>
    Private Function TryGetFlexiHeaderControls(ByVal header As StackPanel, ByRef sortImage As Image, ByRef headerText As TextBlock) As Boolean
        sortImage = Nothing
        headerText = Nothing

        If header Is Nothing OrElse header.Children.Count = 0 Then Return False

        Dim titleGrid = TryCast(header.Children(0), Grid)
        If titleGrid Is Nothing Then Return False

        For Each item As UIElement In titleGrid.Children
            If sortImage Is Nothing Then
                sortImage = TryCast(item, Image)
            End If

            If headerText Is Nothing Then
                headerText = TryCast(item, TextBlock)
            End If
        Next

        Return sortImage IsNot Nothing AndAlso headerText IsNot Nothing
    End Function
    ''' <summary>
    ''' Handles a click on a column header StackPanel whose Tag holds the sort expression. It resets
    ''' every header, highlights the clicked one, and toggles its direction. It then rebinds the
    ''' grid to a new sorted and filtered view and reselects the row that was selected before.
    ''' </summary>
    Private Sub OrderGrid(sender As Windows.Controls.StackPanel, e As System.Windows.Input.MouseButtonEventArgs)

        ' The value is "0" when nothing is selected, and that is what gets passed to SetFocusonID.
        Dim strFlexiID As String = 0
        If Not IsNothing(DGMain.SelectedItem) Then strFlexiID = Nz(DGMain.SelectedItem(0), Nothing)

        ' Only direct StackPanel children named SPMain, and inside them StackPanels named
        ' SPUeberschrift, are reset to a hidden arrow and normal weight.
        For Each eles As Object In GrMain.Children
            If TypeOf eles Is StackPanel Then
                Dim sp As StackPanel = eles
                If sp.Name = "SPMain" Then
                    For Each ele1 As Object In sp.Children
                        If TypeOf ele1 Is StackPanel Then
                            Dim sp1 As StackPanel = ele1
                            If sp1.Name = "SPUeberschrift" Then
                                Dim imgSort As Image = Nothing
                                Dim txtHeader As TextBlock = Nothing
                                If TryGetFlexiHeaderControls(sp1, imgSort, txtHeader) Then
                                    imgSort.Visibility = Visibility.Hidden
                                    txtHeader.FontWeight = FontWeights.Normal
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next

        Dim imgSortGrid As Image = Nothing
        Dim txtHeaderGrid As TextBlock = Nothing
        If TryGetFlexiHeaderControls(sender, imgSortGrid, txtHeaderGrid) Then
            txtHeaderGrid.FontWeight = FontWeights.SemiBold
            With imgSortGrid
                .Visibility = Visibility.Visible
                ' The direction is kept in the arrow image's Tag. "asc" switches to DESC, and any
                ' other value, including an untouched Tag, switches to ASC, so the first click
                ' sorts ascending.
                If .Tag = "asc" Then
                    ViewRowSort = sender.Tag & " DESC"
                    .Tag = "desc"
                    .Source = ImgArrowDown
                Else
                    ViewRowSort = sender.Tag & " ASC"
                    .Tag = "asc"
                    .Source = ImgArrowUp
                End If
            End With
            ' The new view combines the chosen sort with the current ViewRowFilter, so sorting
            ' keeps any active filter.
            Dim myView As New DataView With {.Table = DT, .Sort = ViewRowSort, .RowFilter = ViewRowFilter}
            DGMain.ItemsSource = myView
            SetFilteredView(myView, False)
            ' The row is found through the main page's ID field, because ColumnPosition 0 is not
            ' used as an index. Scrolling is turned off so the grid does not jump after a sort.
            SetFocusonID(strFlexiID, 0, "", False)
        End If
    End Sub


    ''' <summary>
    ''' Saves a resized column's width for the current user. It updates the user's existing settings
    ''' row, or inserts one that copies OrderPosition and Show from tblFlexiColumns. The grid layout
    ''' is refreshed afterwards whether or not anything was saved.
    ''' </summary>
    Private Sub Gr_DragCompleted(sender As Object, e As DragCompletedEventArgs)

        ' The drag source's Tag carries the FlexiColumnID, which is matched against the
        ' ColumnDefinition Tags.
        Dim lngColumnID As Long = sender.tag

        If Not IsNothing(GrMain) Then

            ' -------- Anzahl wird bestimmt ---------------
            Dim AnzahlSpalten As Integer = GrMain.ColumnDefinitions.Count - 1

            Dim lngColumnWidth As Long
            Dim strSQL As String
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' ------------- Spalten Breite wird geändert ------------ 

                ' -------------- Neue Breite wird gesucht und geändert  ------------
                For I As Integer = 0 To AnzahlSpalten
                    If GrMain.ColumnDefinitions.Item(I).Tag = lngColumnID Then
                        ' 10 is added to the measured width, so an ActualWidth of 140 is stored as
                        ' 150.
                        lngColumnWidth = GrMain.ColumnDefinitions.Item(I).ActualWidth + 10
                        ' The existence check opens its own connection, separate from SQLConn.
                        If IsFlexiUserSettingsExits(lngColumnID, lngActUserID) = True Then
                            strSQL = "UPDATE tblFlexiColumnUserSettings SET tblFlexiColumnUserSettings.DefaultWidth = " & lngColumnWidth & "
                            WHERE tblFlexiColumnUserSettings.FlexiColumnID=" & lngColumnID & " AND tblFlexiColumnUserSettings.UserID = " & lngActUserID & ""
                            SQL.ExecuteSQLString(strSQL, SQLConn, 0, Nothing)
                        Else
                            strSQL = "SELECT tblFlexiColumns.OrderPosition, tblFlexiColumns.Show
                            FROM tblFlexiColumns
                            WHERE tblFlexiColumns.FlexiColumnID = " & lngColumnID & " AND tblFlexiColumns.FlexiSourceID = " & lngActSourceID & ""
                            Using cmd As New SqlCommand(strSQL, SQLConn)
                                Using reader As SqlDataReader = cmd.ExecuteReader
                                    ' A row is inserted only if the column exists in the active
                                    ' source. With no matching tblFlexiColumns row, nothing is
                                    ' stored.
                                    Do While reader.Read = True
                                        Dim Qs As New Dictionary(Of String, String)
                                        Qs.Add("UserID", lngActUserID)
                                        Qs.Add("DefaultWidth", lngColumnWidth)
                                        Qs.Add("FlexiColumnID", lngColumnID)
                                        Qs.Add("OrderPosition", reader.GetValue(0))
                                        ' The boolean text "True"/"False" is turned into "1"/"0"
                                        ' for the insert.
                                        Qs.Add("Show", Replace(Replace(reader.GetValue(1), "False", "0"), "True", "1"))
                                        SQL.InsertInto("tblFlexiColumnUserSettings", Qs, SQLConn)
                                    Loop
                                End Using
                            End Using
                        End If
                        ' Only the first ColumnDefinition with a matching Tag is handled.
                        Exit For
                    End If
                Next
            End Using
        End If

        ' --------------Gridspeicherung ----------------
        SubRefreshGridLayout()
    End Sub

    ''' <summary>
    ''' Raises _applyWidthsRequested and then calls Grid_LayoutUpdated directly with no sender or
    ''' arguments, so the handler runs now instead of on a later layout pass.
    ''' </summary>
    Public Sub SubRefreshGridLayout()
        _applyWidthsRequested = True
        Grid_LayoutUpdated(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Returns True when at least one settings row exists for the column and user pair. It uses its
    ''' own short-lived connection.
    ''' </summary>
    Public Function IsFlexiUserSettingsExits(ColumnID As Long, UserID As Long) As Boolean
        ' --------------- Prüfung ob Columninfos hat ---------------
        Dim strSQL As String = "SELECT FlexiColUserID FROM tblFlexiColumnUserSettings
        WHERE FlexiColumnID=" & ColumnID & " AND UserID=" & UserID & ""
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader
                    If reader.HasRows = False Then
                        Return False
                    Else
                        Return True
                    End If
                End Using
            End Using
        End Using
    End Function

    Public Sub ReloadDataTable()

    End Sub

    ''' <summary>
    ''' Refills DT from GetFlexiTableSource and rebinds the grid. It then updates the count label
    ''' and the sums, reapplies layout and source, and reselects the earlier row. boolReloading
    ''' stays True throughout, and the Finally block resets it even when an exception escapes.
    ''' </summary>
    Public Sub ReloadTable()
        Dim strFlexiID As String = 0
        If Not IsNothing(DGMain.SelectedItem) Then strFlexiID = GetFlexiIDValue()

        boolReloading = True
        Try
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = GetFlexiTableSource(lngActSourceID, boolShowAllYears)

            ' With an empty source query, DT is left as it was, but the layout, source and focus
            ' steps below still run.
            If Len(strSQL & Nothing) > 0 Then
                Using cmd As New SqlCommand(strSQL, SQLConn)
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        ' A new DataTable replaces the old one. Its DefaultView starts without
                        ' sort or filter, and views built earlier over the old table no longer
                        ' follow the data.
                        DT = New DataTable With {.TableName = "DT"}
                        DT.Load(reader)
                        reader.Close()

                        DGMain.ItemsSource = DT.DefaultView
                        SetFlexiLabelAnzahl(Nothing, DT)
                        SetFlexiSummen()
                    End Using
                End Using
            End If
        End Using

        ' Runs after the connection is closed, because it works only on the loaded DT.
        SetDGMainIndividualLayout(DT, DGMain)

        ChangeSource(Nothing, Nothing)

        SetFocusonID(strFlexiID)

        Finally
        boolReloading = False
        End Try
    End Sub


    ''' <summary>
    ''' Setting SelectedIndex to -1 and back makes selection-dependent handlers run again for the
    ''' same row. Exceptions are ignored.
    ''' </summary>
    Public Sub RefreshColumn()
        Try
            If DGMain.Items.Count > 0 Then
                Dim position As Long = DGMain.SelectedIndex
                DGMain.SelectedIndex = -1
                DGMain.SelectedIndex = position
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Selects the row whose ID equals strID. It exits quietly when the grid is empty or strID is
    ''' not numeric. If no row matches, the first row is selected; for example, "0" from an empty
    ''' selection lands on index 0 unless a row has ID 0.
    ''' </summary>
    Public Sub SetFocusonID(strID As String, Optional ColumnPosition As Long = 0, Optional ColumnName As String = "", Optional boolScrollIntoView As Boolean = True)
        Dim lngID As Long
        If DGMain Is Nothing OrElse DGMain.ItemsSource Is Nothing OrElse DGMain.Items Is Nothing OrElse DGMain.Items.Count = 0 OrElse Not Long.TryParse(strID, lngID) Then
            Exit Sub
        End If

        Dim targetIndex As Integer = -1
        Try
            DGMain.UnselectAll()
            For i As Integer = 0 To DGMain.Items.Count - 1
                ' This is a linear scan, stopping at the first row whose ID matches.
                Dim lngRowID As Long? = GetIdFromItem(DGMain.Items(i), ColumnPosition, ColumnName)
                If lngRowID.HasValue AndAlso lngRowID.Value = lngID Then
                    targetIndex = i
                    Exit For
                End If
            Next

            If targetIndex = -1 Then targetIndex = 0

            DGMain.SelectedIndex = targetIndex
            ' Scrolling is deferred so it happens after the selection change has been processed.
            If boolScrollIntoView Then ScrollToItemLater(DGMain.Items(targetIndex))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves a row's ID in priority order: a ColumnPosition above 0 and within range, then
    ''' ColumnName when given, then the main page's table ID field. A NULL value or a missing column
    ''' gives Nothing. A non-numeric value throws, and SetFocusonID's message box reports it.
    ''' </summary>
    Private Function GetIdFromItem(item As Object, ColumnPosition As Long, ColumnName As String) As Long?
        Dim drv As DataRowView = TryCast(item, DataRowView)
        If drv Is Nothing Then Return Nothing
        If ColumnPosition > 0 AndAlso ColumnPosition < drv.Row.ItemArray.Length Then
            If IsDBNull(drv.Row.ItemArray(ColumnPosition)) Then Return Nothing
            Return Convert.ToInt64(drv.Row.ItemArray(ColumnPosition))
        End If

        If Not String.IsNullOrEmpty(ColumnName) Then
            If Not drv.Row.Table.Columns.Contains(ColumnName) OrElse IsDBNull(drv.Row(ColumnName)) Then Return Nothing
            Return Convert.ToInt64(drv.Row(ColumnName))
        End If

        Dim idColumnName = DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField
        If drv.Row.Table.Columns.Contains(idColumnName) AndAlso Not IsDBNull(drv.Row.Item(idColumnName)) Then
            Return Convert.ToInt64(drv.Row.Item(idColumnName))
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' ScrollIntoView is queued at Background priority, so it runs after pending higher-priority
    ''' dispatcher work such as layout.
    ''' </summary>
    Private Sub ScrollToItemLater(item As Object)
        If item Is Nothing OrElse DGMain Is Nothing Then Exit Sub
        DGMain.Dispatcher.BeginInvoke(New Action(Sub() DGMain.ScrollIntoView(item)), System.Windows.Threading.DispatcherPriority.Background)
    End Sub

End Class
