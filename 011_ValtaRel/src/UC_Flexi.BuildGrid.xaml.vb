' Builds a data grid for one module's list view. The layout has three rows: a header row with a
' sort caption and a search field per visible column, the DataGrid in the middle, and a footer
' with formula sums, a record counter and a view drop-down. BuildGrid reads column settings
' through CreateList and then either keeps the previous layout, when CanReuseFlexiLayout accepts
' the new key, or rebuilds it. It then loads the source query into DT, restores the remembered
' search texts and sort, and fades the grid in. If loading fails, it removes the module's tab
' instead. BuildSpecialGrid reuses that layout for an arbitrary query, and Dispose releases the
' table. All three share GrMain, DGMain, DT and DTFiltered.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base
Imports ValtaRel.clsThememanager

Partial Public Class UC_Flexi
    Inherits UserControl

#Region "Declarations FlexiSearch"


    ''' <summary>
    ''' Being an Async Sub, it returns to its caller only at an Await, and the only Awaits are the
    ''' message boxes on the failure path. A successful build therefore runs to the end before
    ''' control returns. FocusIDAfterBuild and FocusIndexAfterBuild take effect only when they are 0
    ''' or greater, so the default -1 leaves the selection alone.
    ''' </summary>
    Public Async Sub BuildGrid(Modul As String, SourceID As Long, lngDBObjectID As Long, Optional ByVal boolShowLoading As Boolean = True,
                  Optional ByVal FocusIDAfterBuild As Long = -1, Optional ByVal FocusIndexAfterBuild As Long = -1,
                   Optional ByVal SourceZusatzID As Long = 0, Optional ByVal SetSortOldSort As Boolean = False)

        If boolLockRefreshDG Then ' Wird in Speicherverfahern gesperrt, um mehrfaches ausführen zu verhindern
            Exit Sub
        End If

        ' Sets the loading flag at the start of every build. BuildGrid itself does not reset it.
        boolLoad = True


#Disable Warning BC42358
        ' The current sort is captured here, before the grid's columns and source are torn down
        ' below, so that ApplyRememberSort can put it back after the new rows are loaded.
        If SetSortOldSort Then
            SetRememberSort()
        End If
#Enable Warning BC42358


        ' intHiddenColumns is the total count of hidden settings. intSumHiddenColumns is a running
        ' count used to map a setting's index to its grid column. intVisibleColumns counts visible
        ' columns seen so far in the first layout pass.
        Dim SQL_Exception = ""
        Dim layoutReused As Boolean = False
        Dim intHiddenColumns As Long
        Dim intSumHiddenColumns As Long
        Dim intHiddenColumnsLayout As Long
        Dim intVisibleColumns As Integer

        ' The mini loading indicator is shown only on request. The failure branch turns it and the
        ' main loading window off again.
        If boolShowLoading Then
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
        End If

        ' The generic module name "Flexi" is replaced by the currently active flexi module name.
        ' Any other module name is used as given.
        If Modul = "Flexi" Then
            strFlexiName = strActFlexiModul
        Else
            strFlexiName = Modul
        End If

        ' The Using block disposes the connection on every exit, including the early Exit Sub in
        ' the failure branch.
        Using Sqlconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Keeps the search boxes of the previous build before a rebuild replaces them.
            ' SetRememberFilter can then copy their texts over. When this is Nothing (first
            ' build), the counter and sums are filled near the end instead.
            If Not IsNothing(lstSearchFields) Then lstSearchFields_Remember = lstSearchFields Else lstSearchFields_Remember = Nothing

            ' CreateList fills lstClsColSettings for the source. Every later step indexes that
            ' list, so the column count must be read after this call.
            CreateList(SourceID, Sqlconn)
            lngColumnCount = lstClsColSettings.Count

            ' The key combines module, source, object and extra ID. It is stored only after the
            ' reuse check, so the check compares the new key against the previous build's key.
            Dim layoutKey = CreateFlexiLayoutKey(Modul, SourceID, lngDBObjectID, SourceZusatzID)
            layoutReused = CanReuseFlexiLayout(layoutKey)
            _lastFlexiLayoutKey = layoutKey



            ' On reuse, the existing header, search boxes, sum fields and grid columns are kept,
            ' and only the header background is refreshed. Everything in the Else branch rebuilds
            ' them from the settings.
            If layoutReused Then
                UpdateFlexiHeaderBackground()
            Else

                'DT Reader mit Header
                lstSearchFields = New List(Of Object)
                lstSPSearchMain = New List(Of StackPanel)
                lstSumColumns = New List(Of TextBlock)

                ' The grid instance is kept across rebuilds. Its children and definitions are
                ' cleared so columns from a previous source do not remain.
                If IsNothing(GrMain) Then
                    GrMain = New Grid() With {
                        .Name = "GrMain",
                        .Tag = Modul
                    }
                Else
                    GrMain.Children.Clear()
                    GrMain.ColumnDefinitions.Clear()
                    GrMain.RowDefinitions.Clear()
                End If
                brdFlexiMain.Child = GrMain
                lngColumnCount = lstClsColSettings.Count

                ' A column counts as hidden when either Show or Visible is False. For example, 5
                ' settings with 2 hidden give 3 visible grid columns.
                For i = 0 To lngColumnCount - 1
                    If lstClsColSettings(i).Show = False Or lstClsColSettings(i).Visible = False Then
                        intHiddenColumns += 1
                    End If
                Next

                ' Row 0 (Auto) holds headers and search fields, row 1 (Star) the DataGrid, and row
                ' 2 (Auto) the sums and the counter. The value 100 only matters for the Star row.
                For r = 0 To 2
                    Dim row As RowDefinition = New RowDefinition()
                    If r = 1 Then
                        row.Height = New GridLength(100, GridUnitType.Star)
                    Else
                        row.Height = New GridLength(100, GridUnitType.Auto)
                    End If
                    GrMain.RowDefinitions.Add(row)
                Next
                ' Hidden settings get no grid column, so a visible setting's grid column is i
                ' minus the hidden ones before it. With settings visible, hidden, visible, setting
                ' 2 lands in grid column 1.
                For i = 0 To lngColumnCount - 1
                    If lstClsColSettings(i).Show = False Or lstClsColSettings(i).Visible = False Then
                        intSumHiddenColumns += 1
                        intHiddenColumnsLayout += 1
                    Else
                        intVisibleColumns += 1

                        Dim GrColumn As ColumnDefinition = New ColumnDefinition() With {
                            .Tag = lstClsColSettings(i).FlexiColumnID,
                            .Width = New GridLength(lstClsColSettings(i).DefaultWidth, GridUnitType.Star),
                            .MinWidth = lstClsColSettings(i).MinWidth
                        }
                        GrMain.ColumnDefinitions.Add(GrColumn)


                        ' The inner test adds a splitter to every visible column except the last,
                        ' so none sits on the right edge. With 3 visible columns, splitters follow
                        ' the first and the second.
                        If intVisibleColumns <= lngColumnCount - intHiddenColumns Then
                            If Not intVisibleColumns >= lngColumnCount - intHiddenColumns Then
                                Dim splDSBrowserSPosition As GridSplitter = New GridSplitter() With {
                                    .Tag = lstClsColSettings(i).FlexiColumnID,
                                    .Background = BorderLine_GrayLight,
                                    .Width = 2,
                                    .Margin = New Thickness(0, 0, -1, 0),
                                    .HorizontalAlignment = HorizontalAlignment.Right,
                                    .ResizeDirection = GridResizeDirection.Columns
                                }
                                ' The 2-pixel splitter is right-aligned inside its own column, and
                                ' the -1 right margin centres it on the border to the next column.
                                splDSBrowserSPosition.SetValue(Grid.ColumnProperty, CInt(i - intSumHiddenColumns))
                                AddHandler splDSBrowserSPosition.DragCompleted, AddressOf Gr_DragCompleted
                                GrMain.Children.Add(splDSBrowserSPosition)
                            End If

                            ' A footer sum field is created only for columns with a formula. The
                            ' formula travels in the panel's Tag and the column name in the
                            ' TextBlock's Tag.
                            If Len(lstClsColSettings(i).Formel) > 0 Then
                                Dim StSumme As StackPanel = New StackPanel() With {
                                    .Orientation = Orientation.Vertical,
                                    .Tag = lstClsColSettings(i).Formel
                                }
                                Dim BoBoHead = New Border With {
                                    .Background = Default_Blue,
                                    .Height = 1.5,
                                    .Margin = New Thickness(0, 1.5, 5, 0)
                                }


                                ' The sum text starts empty. lstSumColumns keeps a reference to
                                ' each sum field for whatever fills them in later.
                                Dim TeBloSum = New TextBlock() With {
                                    .Text = "",
                                    .Tag = lstClsColSettings(i).ColumnName,
                                    .TextTrimming = TextTrimming.CharacterEllipsis,
                                    .Margin = New Thickness(0, -3, 0, 0),
                                    .TextAlignment = TextAlignment.Left,
                                    .FontSize = 11,
                                    .Padding = New Thickness(5, 5, 5, 5),
                                    .Foreground = Default_Blue,
                                    .FontWeight = FontWeights.SemiBold,
                                    .HorizontalAlignment = HorizontalAlignment.Stretch
                                }
                                ' The tooltip is bound to the TextBlock's own Text, so a sum cut
                                ' off by the ellipsis can still be read in full.
                                Dim Comb_Binding As Binding = New Binding("Text")
                                Comb_Binding.Source = TeBloSum
                                TeBloSum.SetBinding(ToolTipProperty, Comb_Binding)

                                StSumme.SetValue(Grid.ColumnProperty, CInt(i - intSumHiddenColumns))
                                StSumme.SetValue(Grid.RowProperty, 2)

                                lstSumColumns.Add(TeBloSum)
                                StSumme.Children.Add(BoBoHead)
                                StSumme.Children.Add(TeBloSum)

                                GrMain.Children.Add(StSumme)

                            End If
                        End If
                    End If
                Next

                ' The sums menu entry is enabled only when at least one formula column exists.
                ' Otherwise it is dimmed to half opacity.
                If lstSumColumns.Count > 0 Then
                    MI_Flexi_Summen.IsEnabled = True
                    MI_Flexi_Summen.Opacity = 1
                Else
                    MI_Flexi_Summen.IsEnabled = False
                    MI_Flexi_Summen.Opacity = 0.5
                End If

                ' Theme resources are looked up once before the header loop rather than once per
                ' column.
                Dim HeaderForeground As Brush = FindResource("Datagrid_HeaderForeground")
                Dim FlexiSearchMinHeight As Double = FindResource("Sizes_FlexiSearchMinHeight")
                Dim HeaderBackground = GetFlexiHeaderBackground()

                ' Resetting the counter lets the header pass map setting indexes to grid columns
                ' exactly as the first pass did.
                intSumHiddenColumns = 0

                For i = 0 To lngColumnCount - 1
                    If lstClsColSettings(i).Show = False Or lstClsColSettings(i).Visible = False Then
                        intSumHiddenColumns += 1
                    Else

                        ' One vertical panel per visible column in row 0 stacks the sortable
                        ' caption, the search control and a separator line.
                        Dim SPMain = New StackPanel With {
                            .Name = "SPMain"
                        }
                        Grid.SetColumn(SPMain, CInt(i - intSumHiddenColumns))
                        Grid.SetRow(SPMain, 0)

                        'Sotierrung
                        Dim SPMainTop = New StackPanel With {
                            .Name = "SPUeberschrift",
                            .Tag = lstClsColSettings(i).ColumnName,
                            .Background = HeaderBackground,
                            .Cursor = Cursors.Hand,
                            .Margin = New Thickness(1, 0, 1, 0),
                            .HorizontalAlignment = HorizontalAlignment.Stretch
                        }
                        lstSPSearchMain.Add(SPMainTop)

                        ' A click anywhere on the caption panel goes to OrderGrid. The panel's Tag
                        ' carries the column name.
                        AddHandler SPMainTop.MouseDown, AddressOf OrderGrid

                        ' The inner grid gives the sort arrow an Auto column and the caption the
                        ' remaining width. ClipToBounds keeps the fixed 28-pixel header from
                        ' overflowing.
                        Dim GrSortStatus = New Grid() With {
                        .Height = 28,
                        .HorizontalAlignment = HorizontalAlignment.Stretch,
                        .ClipToBounds = True
                        }

                        GrSortStatus.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = GridLength.Auto})
                        GrSortStatus.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1, GridUnitType.Star)})

                        ' Hidden rather than Collapsed keeps the arrow's width reserved, so the
                        ' caption does not shift when the arrow is shown.
                        Dim ImgSort As Image = New Image() With {
                                .Source = ImgArrowDown,
                                    .Height = 9,
                                    .Width = 9,
                                    .VerticalAlignment = VerticalAlignment.Center,
                                    .Visibility = Visibility.Hidden,
                                    .Margin = New Thickness(3, 0, -3, 0)
                            }
                        Grid.SetColumn(ImgSort, 0)
                        GrSortStatus.Children.Add(ImgSort)

                        Dim TeBloSPMainTop = New TextBlock() With {
                            .Text = lstClsColSettings(i).ColumnCaption,
                            .ToolTip = lstClsColSettings(i).ColumnCaption,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .HorizontalAlignment = HorizontalAlignment.Stretch,
                            .TextWrapping = TextWrapping.NoWrap,
                            .TextTrimming = TextTrimming.CharacterEllipsis,
                            .Foreground = HeaderForeground,
                            .FontSize = 13,
                            .FontWeight = FontWeights.Normal,
                            .Margin = New Thickness(5, 2.5, 0, 2.5)
                        }
                        ' Captions use the shared tooltip delay. TrimmedText_ToolTipOpening
                        ' handles the tooltip as it opens.
                        TeBloSPMainTop.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
                        AddHandler TeBloSPMainTop.ToolTipOpening, AddressOf TrimmedText_ToolTipOpening

                        Grid.SetColumn(TeBloSPMainTop, 1)

                        GrSortStatus.Children.Add(TeBloSPMainTop)
                        SPMainTop.Children.Add(GrSortStatus)

                        SPMain.Children.Add(SPMainTop)
                        'Sotierrung Ende

                        'Suchen
                        If lstClsColSettings(i).Check Then
                            ' For Check columns, the search TextBox is created and registered but
                            ' never placed in the visual tree; a CheckBox is shown instead. The
                            ' CheckBox carries the TextBox in its Tag so its handler can reach it.
                            Dim TeSe As UC_TextboxSearchFlexi = New UC_TextboxSearchFlexi()


                            ' The TextBox is taken as the first child of the search control's
                            ' content, late-bound, so this depends on that control's inner
                            ' structure. Its Tag is "ColumnName|ColumnType", for example
                            ' "Name|nvarchar".
                            Dim TeboSearch As TextBox = TeSe.Content.children(0)

                            'setze Tag
                            TeboSearch.Tag = lstClsColSettings(i).ColumnName & "|" & lstClsColSettings(i).ColumnType


                            AddHandler TeboSearch.TextChanged, AddressOf Seachbox_TextChanged
                            lstSearchFields.Add(TeboSearch)


                            Dim ChBo As CheckBox = New CheckBox() With {
                                .Tag = TeboSearch,
                                .Height = FlexiSearchMinHeight,
                                .Margin = New Thickness(0, 1, 0, 1),
                                .FontSize = 13,
                                .HorizontalAlignment = HorizontalAlignment.Center,
                                .VerticalAlignment = VerticalAlignment.Center
                            }
                            ' A locked column's checkbox is disabled. In the text branch, the
                            ' TextBox itself is disabled instead.
                            If lstClsColSettings(i).Locked Then
                                ChBo.IsEnabled = False
                            End If

                            AddHandler ChBo.Checked, AddressOf SeachCheckbox_CheckChanged
                            AddHandler ChBo.Unchecked, AddressOf SeachCheckbox_CheckChanged

                            SPMain.Children.Add(ChBo)

                            ' Both branches add the column panel to GrMain, placing it at the
                            ' column set above.
                            GrMain.Children.Add(SPMain)
                        Else
                            Dim TeSe As UC_TextboxSearchFlexi = New UC_TextboxSearchFlexi()


                            ' The tooltip shown on a plain search field depends on the column
                            ' type.
                            TeSe.ToolTip = GetFlexiSearchToolTip(lstClsColSettings(i).ColumnType)
                            Dim TeboSearch As TextBox = TeSe.Content.children(0)

                            'setze Tag
                            TeboSearch.Tag = lstClsColSettings(i).ColumnName & "|" & lstClsColSettings(i).ColumnType
                            TeboSearch.Margin = New Thickness(0, 1, 0, 1)
                            If lstClsColSettings(i).Locked Then
                                TeboSearch.IsEnabled = False
                            End If
                            AddHandler TeboSearch.TextChanged, AddressOf Seachbox_TextChanged
                            lstSearchFields.Add(TeboSearch)

                            SPMain.Children.Add(TeSe)
                            GrMain.Children.Add(SPMain)
                        End If

                        ' A one-pixel separator closes each header panel. The -1 top margin pulls
                        ' it onto the edge of the control above.
                        Dim abstand = New Border() With {
                            .Background = BorderLine_GrayLight,
                            .Height = 1,
                            .Margin = New Thickness(0, -1, 0, 0)
                        }
                        SPMain.Children.Add(abstand)


                    End If


                Next

                'Label Datensatzzähler
                Dim StAnzahl As StackPanel = New StackPanel() With {
                    .Orientation = Orientation.Horizontal,
                    .Background = Default_Transparent,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }


                ' The counter is recreated on each rebuild and kept in TeBloCounter. Clicking it
                ' runs SelectAll.
                TeBloCounter = New TextBlock() With {
                    .TextAlignment = TextAlignment.Left,
                    .FontSize = 11,
                    .FontWeight = FontWeights.SemiBold,
                    .Padding = New Thickness(5, 5, 5, 5),
                    .Foreground = Default_SlateGray,
                    .Background = Default_Transparent,
                    .HorizontalAlignment = HorizontalAlignment.Stretch
                }
                AddHandler TeBloCounter.MouseDown, AddressOf SelectAll

                StAnzahl.Children.Add(TeBloCounter)
                Grid.SetColumn(StAnzahl, 0)
                ' A span of 50 lets the counter panel stretch across the footer row; WPF clamps
                ' the span to the columns that actually exist.
                Grid.SetColumnSpan(StAnzahl, 50)
                Grid.SetRow(StAnzahl, 2)

                GrMain.Children.Add(StAnzahl)


                ' The drop-down shows the current view name from strActDDBContent. Its items are
                ' the selectable views.
                DDB_Flexi = New MahApps.Metro.Controls.DropDownButton() With {
                    .Content = "Aktuelle Ansicht: " & strActDDBContent,
                    .Foreground = Default_SlateGray,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 11,
                    .BorderThickness = New Thickness(0),
                    .Background = Nothing,
                    .ArrowVisibility = Visibility.Visible,
                    .ArrowMouseOverBrush = Default_Blue,
                    .ArrowPressedBrush = Default_Blue,
                    .ArrowBrush = Default_SlateGray,
                    .Margin = New Thickness(10, 0, 0, 0)
                }

                ' The "Flexi" entry is always added and starts checked. Its visibility comes from
                ' UC_ShowMenuFlexi.
                Dim miF As MenuItem = New MenuItem() With {
                    .Header = "Flexi",
                    .Visibility = UC_ShowMenuFlexi,
                    .FontSize = 11,
                    .FontWeight = FontWeights.SemiBold,
                    .Foreground = Default_Blue,
                    .IsChecked = True
                }
                DDB_Flexi.Items.Add(miF)
                AddHandler miF.Click, AddressOf DDB_Flexi_Click


                ' The deactivated-records view is offered only when it is enabled and
                ' DeletedSourceExists confirms a source for it.
                If UC_ShowMenuDelete = Visibility.Visible AndAlso DeletedSourceExists() Then
                    miF = New MenuItem() With {
                        .Header = "Deaktivierte Datensätze",
                        .Visibility = UC_ShowMenuDelete,
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 11,
                        .Foreground = Default_SlateGray
                    }
                    DDB_Flexi.Items.Add(miF)
                    AddHandler miF.Click, AddressOf DDB_Flexi_Click
                End If

                If UC_ShowMenuMerkliste = Visibility.Visible Then
                    miF = New MenuItem() With {
                        .Header = "Merkliste",
                        .FontSize = 11,
                        .Visibility = UC_ShowMenuMerkliste,
                        .FontWeight = FontWeights.SemiBold,
                        .Foreground = Default_SlateGray
                    }
                    DDB_Flexi.Items.Add(miF)
                    AddHandler miF.Click, AddressOf DDB_Flexi_Click
                End If

                If UC_ShowMenuAlleGenerationen = Visibility.Visible Then
                    miF = New MenuItem() With {
                        .Header = "Alle Generationen",
                        .FontSize = 11,
                        .Visibility = UC_ShowMenuAlleGenerationen,
                        .FontWeight = FontWeights.SemiBold,
                        .Foreground = Default_SlateGray
                    }
                    DDB_Flexi.Items.Add(miF)
                    AddHandler miF.Click, AddressOf DDB_Flexi_Click
                End If

                ' FillDDBFlexi runs after the fixed entries. The item count is checked only
                ' afterwards, so its entries are included.
                FillDDBFlexi()

                ' With one entry or none there is nothing to switch between, so the drop-down is
                ' collapsed.
                If DDB_Flexi.Items.Count <= 1 Then
                    DDB_Flexi.Visibility = Visibility.Collapsed
                End If
                SetDDBContentChecked()

                StAnzahl.Children.Add(DDB_Flexi)


                ' The DataGrid is created only once and starts fully transparent. FadeInDataGrid
                ' at the end makes it visible, and a reused grid is set back to 0 opacity in the
                ' Else branch.
                If IsNothing(DGMain) Then
                    DGMain = New DataGrid() With {
                        .Tag = Modul,
                        .Background = Default_WhiteSmoke,
                        .AutoGenerateColumns = False,
                        .Margin = New Thickness(0),
                        .VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                        .HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled,
                        .BorderThickness = New Thickness(0),
                        .Opacity = 0
                    }

                    ' Row virtualization with container recycling limits memory for large tables.
                    ' It requires CanContentScroll to be True.
                    VirtualizingPanel.SetIsVirtualizing(DGMain, True)
                    VirtualizingPanel.SetVirtualizationMode(DGMain, VirtualizationMode.Recycling)
                    ScrollViewer.SetCanContentScroll(DGMain, True)


                    AddHandler DGMain.IsEnabledChanged, AddressOf DGMain_EnabledChanged
                    AddHandler DGMain.MouseRightButtonUp, AddressOf DGRightClick
                    AddHandler DGMain.PreviewKeyDown, AddressOf DGMain_PreviewKeyDown

                    DGMain.GridLinesVisibility = DataGridGridLinesVisibility.All

                    Grid.SetColumn(DGMain, 0)
                    ' After the header pass, intSumHiddenColumns holds all hidden settings. The
                    ' span is therefore the visible count plus one: 5 settings with 2 hidden give
                    ' a span of 4.
                    Grid.SetColumnSpan(DGMain, CInt(lngColumnCount + 1 - intSumHiddenColumns))
                    Grid.SetRow(DGMain, 1)

                Else
                    DGMain.Opacity = 0
                End If
            End If

            ' The source query text comes from GetFlexiTableSource. Whether all years are included
            ' depends on boolShowAllYears.
            strSource = GetFlexiTableSource(SourceID, boolShowAllYears)

            ' Columns and styles are rebuilt only with a new layout, while the item source is
            ' always cleared before new rows arrive. FlexiStatus is recorded alongside the styles.
            If layoutReused = False Then
                DGMain.Columns.Clear()
            End If
            DGMain.ItemsSource = Nothing
            If layoutReused = False Then
                SetDatagridStyles(lngColumnCount)
                _lastDatagridStyleStatus = FlexiStatus
            End If
            Dim boolShowDSB As Boolean = True
            DT = Nothing

            ' An empty source skips loading altogether. DT then stays Nothing, which leads to the
            ' "module not found" branch below.
            If Len(strSource & "") > 0 Then
                'GenerationenkatasterSpezial
                If Microsoft.VisualBasic.Left(Modul, 8) = "Kataster" Then
                    ' For modules whose name starts with "Kataster", status 3 replaces the query
                    ' with the all-generations variant built from it.
                    If FlexiStatus = 3 Then
                        strSource = GetSourceForAllGenerations(Modul, strSource)
                    End If
                End If


                ' Any exception from loading, filtering or sorting ends up in SQL_Exception. It is
                ' shown after the tab has been removed.
                Try
                    ' Object 73, and object 64 outside terminal mode, load through
                    ' CreateTempTable; all others read the query directly. Errors here show a
                    ' message box and leave DT as Nothing. Since SQL_Exception stays empty in that
                    ' case, the "module not found" message follows.
                    If lngActDBObjectID = 73 Or (lngActDBObjectID = 64 And boolTerminal = False) Then

                        Try


                            DT = CreateTempTable(strSource, Sqlconn)
                            ' With a kept layout and earlier search boxes, the new view goes
                            ' through ChangeSource, called directly without sender or event
                            ' arguments. Otherwise the unfiltered view is set and DTFiltered is
                            ' the whole table.
                            If layoutReused AndAlso lstSearchFields_Remember IsNot Nothing Then
                                DGMain.ItemsSource = DT.DefaultView
                                ChangeSource(Nothing, Nothing)
                            Else
                                DGMain.ItemsSource = DT.DefaultView
                                SetFilteredView(DT.DefaultView, False)
                                DTFiltered = DT
                            End If

                        Catch ex As Exception
                            MsgBox(ex.Message)
                            DT = Nothing
                        End Try


                    Else

                        Using DTSource As SqlCommand = New SqlCommand(strSource, Sqlconn)
                            ' A 120-second timeout allows long-running source queries.
                            DTSource.CommandTimeout = 120

                            ' CloseConnection closes Sqlconn when the reader is disposed.
                            ' BuildGrid does not use the connection again after this point.
                            Using DTReader As SqlDataReader = DTSource.ExecuteReader(CommandBehavior.CloseConnection)
                                DT = New DataTable() With {
                                    .TableName = "DT"
                                }
                                ' BeginLoadData and EndLoadData suspend notifications and index
                                ' upkeep while the reader's rows are loaded.
                                DT.BeginLoadData()
                                DT.Load(DTReader)
                                DT.EndLoadData()

                            End Using

                            If layoutReused AndAlso lstSearchFields_Remember IsNot Nothing Then
                                DGMain.ItemsSource = DT.DefaultView
                                ChangeSource(Nothing, Nothing)
                            Else
                                DGMain.ItemsSource = DT.DefaultView
                                SetFilteredView(DT.DefaultView, False)
                                DTFiltered = DT
                            End If
                        End Using


                    End If


                    ' Remembered filters are copied only after a rebuild, because a kept layout
                    ' still has its own filled search boxes.
                    If Not IsNothing(lstSearchFields_Remember) Then
                        If Not layoutReused Then

                            ' When a focus target follows, the page's boolDontAllowSelectionChange
                            ' flag is raised only for the duration of the filter restore and
                            ' lowered again right after.
                            If FocusIDAfterBuild >= 0 Or FocusIndexAfterBuild >= 0 Then
                                DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = True
                                SetRememberFilter(lstSearchFields, lstSearchFields_Remember)
                                DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = False
                            Else
                                SetRememberFilter(lstSearchFields, lstSearchFields_Remember)
                            End If
                        End If
                    End If
                    'sort

#Disable Warning BC42358
                    ' Restores the sort captured at the start, now that the rows exist.
                    If SetSortOldSort Then
                        ApplyRememberSort()
                    End If
#Enable Warning BC42358


                Catch ex As Exception
                    SQL_Exception = ex.Message
                    boolShowDSB = False
                End Try


            End If

            ' The build counts as failed when there is no table or no column settings. In those
            ' cases the module's tab is closed below.
            If IsNothing(DT) Then boolShowDSB = False Else If lngColumnCount = 0 Then boolShowDSB = False
            If boolShowDSB = False Then
                ' The tab whose header equals Modul is removed and the grid emptied. The first tab
                ' is then selected.
                For i = 0 To MainWindow_Global.TabControl_Main.Items.Count - 1
                    If MainWindow_Global.TabControl_Main.Items(i).header = Modul Then
                        Dim SelectedTab As MahApps.Metro.Controls.MetroTabItem = MainWindow_Global.TabControl_Main.Items(i)
                        MainWindow_Global.TabControl_Main.Items.Remove(SelectedTab)
                        If DGMain.Items.Count > 0 Then
                            DGMain.ItemsSource = Nothing
                        End If
                        Exit For
                    End If
                Next

                MainWindow_Global.TabControl_Main.SelectedIndex = 0

                ' An exception text produces the error message. Otherwise the module is reported
                ' as not prepared. Both paths close the loading indicators before leaving.
                If Len(SQL_Exception & "") > 0 Then
                    MainWindow_Global.Cursor = Cursors.Arrow
                    Await ShowMessageBox(CurrentWindow, "Es ist ein Fehler aufgetreten", SQL_Exception, "Ok", "", "", "", 0)


                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                    SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
                    SQL_Exception = ""
                Else
                    MainWindow_Global.Cursor = Cursors.Arrow
                    Await ShowMessageBox(CurrentWindow, "Modul nicht gefunden", "Das Modul wurde noch nicht für Sie vorbereitet.", "Ok", "", "", "", 0)
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                    SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
                End If
                Exit Sub
            Else
                ' The counter and sums are filled here only on a first build. With remembered
                ' search fields, those steps are left to the restored filtering.
                TeBloCounter.Visibility = Visibility.Visible
                If (IsNothing(lstSearchFields_Remember)) Then
                    SetFlexiLabelAnzahl(Nothing, DT)
                    SetFlexiSummen()
                End If
                CreateContextMenu()
            End If
        End Using

        ' A rebuild clears GrMain's children, so the DataGrid is re-added whenever it is missing.
        If Not GrMain.Children.Contains(DGMain) Then GrMain.Children.Add(DGMain)

        ' Column widths are fitted after the grid is back in the layout and has its rows.
        ResizeDatagridColumns()

        If FocusIDAfterBuild >= 0 Then
            SetFocusonID(FocusIDAfterBuild, 0, "", True)
        End If

        ' The index is applied after the ID focus, so when both are given the index selection is
        ' the one set last.
        If FocusIndexAfterBuild >= 0 Then
            DGMain.SelectedIndex = FocusIndexAfterBuild
        End If

        ' Reveals the grid, which has been at opacity 0 since the layout step.
        FadeInDataGrid()
    End Sub

    ''' <summary>
    ''' Shows the rows of a special query in the grid that BuildGrid laid out for the module: the layout's
    ''' columns show the query's fields of the same name. Modul names the grid (as in BuildGrid); without a
    ''' layout yet, BuildGrid lays it out for Modul and SourceID first.
    ''' </summary>
    Public Sub BuildSpecialGrid(Modul As String, SourceID As Long, strSQL As String)
        ' BuildGrid runs without the loading overlay, and only when no grid exists yet. If there
        ' is still no grid afterwards, nothing is shown.
        If IsNothing(DGMain) Then BuildGrid(Modul, SourceID, lngActDBObjectID, False)
        If IsNothing(DGMain) Then Exit Sub
        ' Naming follows BuildGrid: "Flexi" maps to the active flexi module.
        If Modul = "Flexi" Then strFlexiName = strActFlexiModul Else strFlexiName = Modul
        ' strSource holds the special query, so later steps that read it work on these rows.
        strSource = strSQL

        Using Sqlconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using DTSource As New SqlCommand(strSQL, Sqlconn)
                DT = New DataTable() With {.TableName = "DT"}
                ' Unlike BuildGrid, no command timeout is set here, so the SqlCommand default
                ' applies.
                DT.Load(DTSource.ExecuteReader())
            End Using
        End Using

        DGMain.ItemsSource = DT.DefaultView
        ' Rows are shown unfiltered and the counter is updated. Sums and columns are left as they
        ' were.
        SetFilteredView(DT.DefaultView, False)
        DTFiltered = DT
        SetFlexiLabelAnzahl(Nothing, DT)
    End Sub

    ''' <summary>
    ''' Releases the grid's rows and table when the page holding the grid closes.
    ''' </summary>
    Public Sub Dispose()
        ' The grid's source is cleared before the table is disposed, so the grid no longer points
        ' at the table's view.
        If Not IsNothing(DGMain) Then DGMain.ItemsSource = Nothing
        If Not IsNothing(DT) Then DT.Dispose()
        DT = Nothing
    End Sub

#End Region

End Class
