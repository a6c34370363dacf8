' Supports the Flexi data grid in four ways: it re-styles the grid and decides whether an existing
' layout can be reused, it turns a source query plus the column settings into a grouped SQL
' statement, it manages the loading and lock overlays, and it adds and removes the small caption
' labels beside the counter. The layout key from CreateFlexiLayoutKey is compared with
' _lastFlexiLayoutKey in CanReuseFlexiLayout. The filter methods share DT, DGMain, strOwnRowFilter
' and ViewRowFilter, and each ends by refocusing the previously selected ID and refreshing counts
' and sums. Labels live in TeBloCounter's parent StackPanel and are found again only by their Tag
' strings, so each Create method removes older labels of its kind before adding a new one.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base
Imports MahApps.Metro.Controls
Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Reapplies column styles for the current FlexiStatus without losing the bound data, then
    ''' records that status in _lastDatagridStyleStatus and resizes the columns.
    ''' </summary>
    Private Sub RefreshDatagridStylesForCurrentStatus()
        ' With no grid or no known column count, there is nothing to style, so the method returns
        ' without touching _lastDatagridStyleStatus.
        If DGMain Is Nothing OrElse lngColumnCount <= 0 Then Return

        ' The items source is captured before SetDatagridStyles and reassigned after it, so the
        ' grid ends up bound to the same view whatever styling does to the binding.
        Dim currentItemsSource As Object = DGMain.ItemsSource
        SetDatagridStyles(lngColumnCount)
        DGMain.ItemsSource = currentItemsSource
        _lastDatagridStyleStatus = FlexiStatus
        ResizeDatagridColumns()
    End Sub

    ''' <summary>
    ''' A layout can be reused only when the key is non-empty, matches the last built key exactly
    ''' (ordinal, case-sensitive) and every control the layout depends on still exists.
    ''' </summary>
    Private Function CanReuseFlexiLayout(layoutKey As String) As Boolean
        ' An empty or Nothing key never counts as a match, so callers that cannot build a key
        ' always get a fresh layout.
        If String.IsNullOrEmpty(layoutKey) Then Return False
        Return String.Equals(_lastFlexiLayoutKey, layoutKey, StringComparison.Ordinal) AndAlso
               GrMain IsNot Nothing AndAlso
               DGMain IsNot Nothing AndAlso
               TeBloCounter IsNot Nothing AndAlso
               DDB_Flexi IsNot Nothing AndAlso
               lstSearchFields IsNot Nothing AndAlso
               lstSPSearchMain IsNot Nothing AndAlso
               lstSumColumns IsNot Nothing
    End Function

    ''' <summary>
    ''' Builds a text fingerprint of everything that shapes the grid layout, so that any change in
    ''' module, IDs, status, year scope, menu flags or a column setting gives a different key. For
    ''' example, Modul "A" with IDs 1, 2 and 0 starts "A|1|2|0|".
    ''' </summary>
    Private Function CreateFlexiLayoutKey(Modul As String, SourceID As Long, DBObjectID As Long, SourceZusatzID As Long) As String
        Dim builder As New StringBuilder()
        builder.Append(Modul).Append("|")
        builder.Append(SourceID).Append("|")
        builder.Append(DBObjectID).Append("|")
        builder.Append(SourceZusatzID).Append("|")
        builder.Append(FlexiStatus).Append("|")
        builder.Append(boolShowAllYears).Append("|")
        ' The menu flags are converted with CByte, so each flag is written as a number rather than
        ' as Boolean text.
        builder.Append(CByte(UC_ShowMenuFlexi)).Append("|")
        builder.Append(CByte(UC_ShowMenuDelete)).Append("|")
        builder.Append(CByte(UC_ShowMenuMerkliste)).Append("|")
        builder.Append(CByte(UC_ShowMenuAlleGenerationen)).Append("|")

        ' Each column adds one colon-separated segment ending in ";". The columns are taken in
        ' list order, so reordering the same columns also changes the key.
        For Each col In lstClsColSettings
            builder.Append(col.FlexiColumnID).Append(":")
            builder.Append(col.ColumnName).Append(":")
            builder.Append(col.ColumnCaption).Append(":")
            builder.Append(col.ColumnType).Append(":")
            builder.Append(col.Show).Append(":")
            builder.Append(col.Visible).Append(":")
            builder.Append(col.Check).Append(":")
            builder.Append(col.Locked).Append(":")
            builder.Append(col.DefaultWidth).Append(":")
            builder.Append(col.MinWidth).Append(":")
            builder.Append(col.ColumnAlignment).Append(":")
            builder.Append(col.Foreground).Append(":")
            builder.Append(col.Formel).Append(";")
        Next

        Return builder.ToString()
    End Function


    ''' <summary>
    ''' Builds a SELECT over the visible, shown or primary-key columns, with SUM for columns that
    ''' have a Funktion and GROUP BY for all others, reusing the FROM, WHERE and ORDER BY parts of
    ''' strOriginalSource. It returns "" when there are no column settings or no selected fields.
    ''' </summary>
    Public Function GetFlexiSQLString(Modul As String, strOriginalSource As String, ConnSQL_ForTmpTable As SqlConnection) As String
        If lstClsColSettings.Count = 0 Then
            GetFlexiSQLString = ""
            Exit Function
        End If
        Dim strFelder As String = ""
        Dim strSQL_Befehl As String = ""
        Dim strGroupBy As String = ""
        Dim arrOriginalSource() As String
        ' The source is lower-cased before the split, so every part taken from it is lower case,
        ' including string literals in the WHERE part. For example, "SELECT a FROM t WHERE x=1
        ' ORDER BY a" splits into "select a ", " t ", " x=1 " and " a".
        arrOriginalSource = strOriginalSource.ToLower.Split(New String() {"from", "where", "group by", "order by"}, StringSplitOptions.None)
        ' This line is outside the Try, so the source must contain "from", or indexing part 1
        ' throws.
        Dim strFromSource As String = " FROM " & arrOriginalSource(1)
        Dim strWherePart As String = ""
        Dim strOrderByPart As String = ""
        ' "-1" marks that no deleted-flag column was found. If neither marker appears, the later
        ' InStr searches the WHERE part for the text "-1" itself.
        Dim strIsDeletedCaption As String = "-1"

        'prüfen auf gelöschte dateien:
        Try
            ' The deleted flag is looked for in the WHERE part, first as "isdeleted" and then as
            ' "löschen". Any exception here, such as a missing part 2 or a missing DicMainPages
            ' entry, is swallowed, and the WHERE part keeps its unadjusted text.
            If InStr(arrOriginalSource(2).ToLower, "isdeleted") > 0 Then
                strIsDeletedCaption = "isdeleted"
            End If
            If strIsDeletedCaption = "-1" AndAlso InStr(arrOriginalSource(2).ToLower, "löschen") > 0 Then
                strIsDeletedCaption = "löschen"
            End If
            ' When the flag is present, its comparison is flipped to match boolShowDelete. With
            ' deleted rows shown, "isdeleted=0" or "isdeleted = 0" becomes "isdeleted=1";
            ' otherwise "isdeleted=1" becomes "isdeleted=0".
            If InStr(arrOriginalSource(2).ToLower, strIsDeletedCaption) > 0 Then
                If DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete Then
                    arrOriginalSource(2) = Replace(Replace(arrOriginalSource(2).ToLower, strIsDeletedCaption & "=0", strIsDeletedCaption & "=1"), strIsDeletedCaption & " = 0", strIsDeletedCaption & "=1")
                Else
                    arrOriginalSource(2) = Replace(arrOriginalSource(2).ToLower, strIsDeletedCaption & "=1", strIsDeletedCaption & "=0")
                End If
            Else
                If DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete Then
                    ' With deleted rows requested but no flag column in the filter, " AND -1=0" is
                    ' appended, a condition that no row satisfies.
                    arrOriginalSource(2) = arrOriginalSource(2) & " AND -1=0"
                End If
            End If

        Catch ex As Exception

        End Try

        ' The index of the ORDER BY part depends on whether a GROUP BY sits between. With WHERE
        ' and GROUP BY present, the parts are from, where, group and order, so ORDER BY is part 4;
        ' without GROUP BY it is part 3. The original GROUP BY text is never reused.
        If InStr(strOriginalSource.ToLower, "where") > 0 And InStr(strOriginalSource.ToLower, "order by") > 0 Then
            strWherePart = " WHERE " & arrOriginalSource(2)
            If InStr(strOriginalSource.ToLower, "group by") > 0 Then
                strOrderByPart = " ORDER BY " & arrOriginalSource(4)
            Else
                strOrderByPart = " ORDER BY " & arrOriginalSource(3)
            End If
        Else
            If InStr(strOriginalSource.ToLower, "where") > 0 Then
                strWherePart = " WHERE " & arrOriginalSource(2)
            ElseIf InStr(strOriginalSource.ToLower, "order by") > 0 Then
                ' With ORDER BY but no WHERE, the last part is taken, since ORDER BY ends the
                ' statement.
                strOrderByPart = " ORDER BY " & arrOriginalSource(UBound(arrOriginalSource))
            End If
        End If

        ' Primary-key columns are always included, even if hidden, alongside the columns that are
        ' both shown and visible.
        For i As Integer = 0 To lstClsColSettings.Count - 1
            If (lstClsColSettings(i).Show = True And lstClsColSettings(i).Visible = True) OrElse lstClsColSettings(i).PrimaryKey Then
                Dim strFunktion As String = ""
                ' A column with a Funktion is emitted as SUM(...) under its own name and is kept
                ' out of GROUP BY, so it is aggregated per group of the other columns.
                If Len(lstClsColSettings(i).Funktion) > 0 Then
                    strFunktion = lstClsColSettings(i).Funktion
                    If Len(lstClsColSettings(i).FromTableName) > 0 Then
                        ' Brackets in table and column names are stripped and re-added, so "[T]"
                        ' and "T" both become "[T]".
                        strFelder = strFelder & "SUM([" & Replace(Replace(lstClsColSettings(i).FromTableName, "[", ""), "]", "") & "].[" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "]) AS " & lstClsColSettings(i).ColumnName & ","
                    Else
                        strFelder = strFelder & "SUM([" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "]) AS " & lstClsColSettings(i).ColumnName & ","
                    End If
                ElseIf Len(lstClsColSettings(i).FromTableName & "") > 0 Then
                    strFelder = strFelder & "[" & Replace(Replace(lstClsColSettings(i).FromTableName, "[", ""), "]", "") & "].[" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "],"
                    strGroupBy = strGroupBy & "[" & Replace(Replace(lstClsColSettings(i).FromTableName, "[", ""), "]", "") & "].[" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "],"
                Else
                    ' In the Zeiterfassung module, a Farbe column is computed instead of read. It
                    ' is one colour when both [G] and [K] are non-empty and another otherwise. The
                    ' same expression is repeated in GROUP BY, so grouping stays valid.
                    If Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") = "Farbe" And Modul = "Zeiterfassung" Then
                        strFelder &= " IIf(Len([G])>0 And Len([K])>0,'#1CB07E','#E42E49') AS Farbe,"
                        strGroupBy &= "IIf(Len([G])>0 And Len([K])>0,'#1CB07E','#E42E49'),"
                    Else
                        strFelder = strFelder & "[" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "],"
                        strGroupBy = strGroupBy & "[" & Replace(Replace(lstClsColSettings(i).ColumnName, "[", ""), "]", "") & "]" & ","
                    End If
                End If
            End If
        Next
        If Len(strFelder & "") > 0 Then
            ' Field and group lists are built with a trailing comma, which Left removes. GROUP BY
            ' is added only when at least one non-aggregated column exists.
            strSQL_Befehl = "Select " & Left(strFelder, Len(strFelder) - 1)
            If Len(strGroupBy) > 0 Then strGroupBy = "GROUP BY " & Left(strGroupBy, Len(strGroupBy) - 1)
        End If
        If Len(strSQL_Befehl) = 0 Then
            GetFlexiSQLString = ""
        ElseIf Len(strSQL_Befehl & "") > 0 And Len(strFromSource & "") > 0 Then
            ' The parts are joined with single spaces. Since each part already starts with a space
            ' or is empty, doubled spaces are expected and harmless in SQL.
            GetFlexiSQLString = strSQL_Befehl & " " & strFromSource & " " & strWherePart & " " & strGroupBy & " " & strOrderByPart
        Else
            GetFlexiSQLString = strOriginalSource
        End If
    End Function

    ''' <summary>
    ''' Switches the loading overlay on or off. Modul is not used here.
    ''' </summary>
    Public Sub ShowLoading(Modul As String, boolLoading As Boolean)

        If DGMain Is Nothing Then Exit Sub

        If boolLoading Then
            If TeBloLoadData.FontSize <> 16 Then TeBloLoadData.FontSize = 16
            brdFlexiMain.Background = clsThememanager.Default_WhiteSmoke
            brdLoadData.Visibility = Visibility.Visible
            ' Over a disabled grid the overlay gets no background, so the dimming lock border from
            ' DGMain_EnabledChanged stays visible beneath the loading text.
            If Not DGMain.IsEnabled Then
                brdLoadData.Background = Nothing
            Else
                brdLoadData.Background = clsThememanager.Default_WhiteSmoke
            End If
        Else

            brdFlexiMain.Background = clsThememanager.Default_WhiteSmoke
            ' Hiding the overlay also resets the grid's opacity to fully opaque.
            DGMain.Opacity = 1
            brdLoadData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Keeps at most one dimming border named brdLockDataGrid in GrMain: any existing one is
    ''' removed first, and a new one is added only while the grid is disabled. The local DGMain
    ''' shadows the field and refers to the sender.
    ''' </summary>
    Private Sub DGMain_EnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim DGMain As DataGrid = DirectCast(sender, DataGrid)
        Dim objControl As Object = Nothing
        ' The search stops at the first match. Removing the child after the loop avoids changing
        ' GrMain.Children while it is being enumerated.
        For Each xControl In GrMain.Children
            If Not IsNothing(xControl) Then
                If xControl.name = "brdLockDataGrid" Then
                    objControl = xControl
                    Exit For
                End If
            End If
        Next
        If Not IsNothing(objControl) Then
            GrMain.Children.Remove(objControl)
        End If
        If DGMain.IsEnabled = False Then
            ' A span of 100 columns and 10 rows, together with the negative margin, lets the
            ' translucent black border cover the whole grid area and its edges.
            Dim brdLockDataGrid As New Border() With {.Name = "brdLockDataGrid", .Background = clsThememanager.Default_Black, .Opacity = 0.2, .Margin = New Thickness(-3, -3, -3, -3)}
            brdLockDataGrid.SetValue(Grid.ColumnProperty, 0)
            brdLockDataGrid.SetValue(Grid.ColumnSpanProperty, 100)
            brdLockDataGrid.SetValue(Grid.RowProperty, 0)
            brdLockDataGrid.SetValue(Grid.RowSpanProperty, 10)
            GrMain.Children.Add(brdLockDataGrid)

        End If
    End Sub
    ''' <summary>
    ''' Clears the row filter while keeping the current sort. It then restores the selection,
    ''' updates counts and sums, and removes the filter label; it is wired to the label's X button.
    ''' </summary>
    Private Sub ResetContextMenuFilter(sender As Object, e As RoutedEventArgs)
        ' Assigning 0 to a String gives "0". That value is passed to SetFocusonID when nothing is
        ' selected.
        Dim strID As String = 0
        If Not IsNothing(DGMain.SelectedItem) Then
            strID = GetFlexiIDValue()
        End If
        Dim DV As New DataView
        DV.Table = DT
        ' This cast requires the grid to be bound to a DataView already; the sort is copied so
        ' that clearing the filter does not change the order.
        DV.Sort = DirectCast(DGMain.ItemsSource, DataView).Sort
        DV.RowFilter = ""
        ViewRowFilter = DV.RowFilter
        DGMain.ItemsSource = DV
        SetFilteredView(DV, False)
        strOwnRowFilter = ""
        ' The ID read before the view was replaced is used to reselect the same record in the new
        ' view.
        SetFocusonID(strID, 0, "", True)
        SetFlexiLabelAnzahl(DV, DT)
        SetFlexiSummen()
        Dim SPBorder As StackPanel = DirectCast(TeBloCounter.Parent, StackPanel)
        ' Each pass removes at most one tagged label and exits before the enumerator is
        ' invalidated. Two passes therefore remove up to two labels.
        For i = 0 To 1
            For Each Control As Object In SPBorder.Children
                If Control.tag = "CreateLabel_Filter" Then
                    SPBorder.Children.Remove(Control)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Applies a filter passed as "rowfilter|sort", for example "[A] &gt; 0|[A] DESC". An empty
    ''' value leaves the view unchanged.
    ''' </summary>
    Public Sub SetOpenArgsFilter(Filter As String)

        If Len(Filter & "") > 0 Then
            Dim strID As String = 0
            If Not IsNothing(DGMain.SelectedItem) Then
                strID = GetFlexiIDValue()
            End If

            ' A value without "|" has no part 1, so the sort assignment below throws and is
            ' swallowed, and neither filter nor binding is changed.
            Dim strFilter() As String = Split(Filter, "|")
            Dim DV As DataView = Nothing
            Try
                DV = New DataView
                DV.Table = DT
                ' Sort is set before RowFilter. An invalid filter expression also throws into the
                ' empty Catch, leaving the earlier steps applied.
                DV.Sort = strFilter(1)
                DV.RowFilter = strFilter(0)
                strOwnRowFilter = DV.RowFilter
                ViewRowFilter = DV.RowFilter
                DGMain.ItemsSource = DV
                SetFilteredView(DV, False)
            Catch ex As Exception

            End Try

            ' These calls run even if the Try failed, using whatever DV was built.
            SetFocusonID(strID, 0, "", True)
            SetFlexiLabelAnzahl(DV, DT)
            SetFlexiSummen()
        End If
    End Sub
    ''' <summary>
    ''' Replaces any filter label with a new one showing "ButtonCaption:" followed by a rounded chip
    ''' holding LabelCaption and a round red X button.
    ''' </summary>
    Public Sub CreateLabel_Filter(LabelCaption As String, ButtonCaption As String)

        Dim SPBorder As StackPanel = DirectCast(TeBloCounter.Parent, StackPanel)
        For i = 0 To 1
            For Each Control As Object In SPBorder.Children
                If Control.tag = "CreateLabel_Filter" Then
                    SPBorder.Children.Remove(Control)
                    Exit For
                End If
            Next
        Next

        ' The Tag "CreateLabel_Filter" is how this method and ResetContextMenuFilter find and
        ' remove the label again.
        Dim SPLabel As New StackPanel With {.Orientation = Orientation.Horizontal, .Tag = "CreateLabel_Filter"}
        Dim BoFilterLabel As New Border With {.Height = 18.5, .CornerRadius = New CornerRadius(2.5), .Background = cyneren.base.Colors.DefaultSlateGray, .Margin = New Thickness(5, 0, 5, 0)}
        Dim SPFilterLabel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Dim TeBloFilterName As New TextBlock With {.Text = LabelCaption,
            .Tag = LabelCaption,
            .TextAlignment = TextAlignment.Center,
            .Padding = New Thickness(5, 1, 5, 1),
            .FontSize = 11,
            .Cursor = Cursors.Hand,
            .Foreground = clsThememanager.Default_WhiteSmoke
        }
        Dim BtnRemoveFilter As New Button With {.Background = clsThememanager.Default_Red, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0.5)}
        ' FindResource throws if the MahApps style is not in the application resources.
        Dim style = Application.Current.FindResource("MahApps.Styles.Button.Circle")
        BtnRemoveFilter.Style = style
        Dim TeBlobtn As New TextBlock With {.Text = "X", .VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Center, .Padding = New Thickness(5.5, 3, 5.5, 3), .Cursor = Cursors.Hand, .Margin = New Thickness(0), .FontWeight = FontWeights.SemiBold, .FontSize = 8, .Foreground = clsThememanager.Default_WhiteSmoke}
        BtnRemoveFilter.Content = TeBlobtn
        SPFilterLabel.Children.Add(TeBloFilterName)
        SPFilterLabel.Children.Add(BtnRemoveFilter)
        BoFilterLabel.Child = SPFilterLabel

        Dim TeBloOwnFilter As New TextBlock With {.Text = ButtonCaption & ":", .Tag = "btnOwnFilter", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(15, 0, 0, 0)}
        SPLabel.Children.Add(TeBloOwnFilter)
        SPLabel.Children.Add(BoFilterLabel)
        SPBorder.Children.Add(SPLabel)

        'Event Assign
        AddHandler BtnRemoveFilter.Click, AddressOf ResetContextMenuFilter
        ' Clicking X clears the filter through ResetContextMenuFilter, which also removes this
        ' label. Clicking the caption text reopens the filter through OpenFlexiFilter.
        AddHandler TeBloFilterName.MouseDown, AddressOf OpenFlexiFilter
    End Sub
    ''' <summary>
    ''' Builds the same kind of chip as CreateLabel_Filter under its own Tag
    ''' "CreateLabel_NotEnabled". Unlike that method, it attaches no handlers and sets no hand
    ''' cursor.
    ''' </summary>
    Public Sub CreateLabel_NotEnabled(LabelCaption As String, ButtonCaption As String)
        Dim SPBorder As StackPanel = DirectCast(TeBloCounter.Parent, StackPanel)
        For i = 0 To 1
            For Each Control As Object In SPBorder.Children
                If Control.tag = "CreateLabel_NotEnabled" Then
                    SPBorder.Children.Remove(Control)
                    Exit For
                End If
            Next
        Next

        Dim SPLabel As New StackPanel With {.Orientation = Orientation.Horizontal, .Tag = "CreateLabel_NotEnabled"}
        Dim BoFilterLabel As New Border With {.Height = 18.5, .CornerRadius = New CornerRadius(2.5), .Background = cyneren.base.Colors.DefaultSlateGray, .Margin = New Thickness(5, 0, 5, 0)}
        Dim SPFilterLabel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Dim TeBloFilterName As New TextBlock With {.Text = LabelCaption,
            .Tag = LabelCaption,
            .TextAlignment = TextAlignment.Center,
            .Padding = New Thickness(5, 1, 5, 1),
            .FontSize = 11,
            .Foreground = clsThememanager.Default_WhiteSmoke
        }
        Dim BtnRemoveFilter As New Button With {.Background = clsThememanager.Default_Red, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0.5)}
        Dim style = Application.Current.FindResource("MahApps.Styles.Button.Circle")
        BtnRemoveFilter.Style = style
        Dim TeBlobtn As New TextBlock With {.Text = "X", .VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Center, .Padding = New Thickness(5.5, 3, 5.5, 3), .Margin = New Thickness(0), .FontWeight = FontWeights.SemiBold, .FontSize = 8, .Foreground = clsThememanager.Default_WhiteSmoke}
        BtnRemoveFilter.Content = TeBlobtn
        SPFilterLabel.Children.Add(TeBloFilterName)
        SPFilterLabel.Children.Add(BtnRemoveFilter)
        BoFilterLabel.Child = SPFilterLabel

        Dim TeBloOwnFilter As New TextBlock With {.Text = ButtonCaption & ":", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(15, 0, 0, 0)}
        SPLabel.Children.Add(TeBloOwnFilter)
        SPLabel.Children.Add(BoFilterLabel)
        SPBorder.Children.Add(SPLabel)

    End Sub

    ''' <summary>
    ''' Removes up to two labels tagged "CreateLabel_Merkliste", exiting each scan before the
    ''' collection change would invalidate the enumerator.
    ''' </summary>
    Public Sub RemoveLabel_Merkliste()
        Dim SPBorder As StackPanel = DirectCast(TeBloCounter.Parent, StackPanel)
        For i = 0 To 1
            For Each Control As Object In SPBorder.Children
                If Control.tag = "CreateLabel_Merkliste" Then
                    SPBorder.Children.Remove(Control)
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Shows a single Merkliste label. Any previous one is removed first, then a "Merkliste:"
    ''' caption and a bordered chip with Caption and a remove button are added.
    ''' </summary>
    Public Sub CreateLabel_Merkliste(Caption As String)
        Dim SPBorder As StackPanel = DirectCast(TeBloCounter.Parent, StackPanel)
        RemoveLabel_Merkliste()

        Dim SPLabel As New StackPanel With {.Orientation = Orientation.Horizontal, .Tag = "CreateLabel_Merkliste"}
        Dim BoMerklisteLabel As New Border With {.Height = 18.5, .CornerRadius = New CornerRadius(2.5), .Background = clsThememanager.Default_SlateGray_Light, .Margin = New Thickness(5, 0, 5, 0),
            .BorderThickness = New Thickness(1), .BorderBrush = clsThememanager.Default_SlateGray
        }
        Dim SPMerklisteLabel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Dim TeBloMerklisteName As New TextBlock With {.Text = Caption,
            .TextAlignment = TextAlignment.Center,
            .VerticalAlignment = VerticalAlignment.Center,
            .Padding = New Thickness(10, 0, 2.5, 1),
            .FontSize = 11,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = clsThememanager.Default_SlateGray
        }
        ' The button's content is the character "r" drawn in the Webdings font, styled with the
        ' MahApps calendar header button style. Its negative vertical margin keeps it inside the
        ' 18.5-high chip.
        Dim BtnRemoveMerkliste As New Button With {.Content = "r", .Foreground = clsThememanager.Default_Red, .Background = clsThememanager.Default_Blue, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .FontFamily = New FontFamily("Webdings"),
            .Style = Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header"),
            .VerticalAlignment = VerticalAlignment.Center,
            .Margin = New Thickness(0, -5, 5, -5)
        }
        SPMerklisteLabel.Children.Add(TeBloMerklisteName)
        SPMerklisteLabel.Children.Add(BtnRemoveMerkliste)
        BoMerklisteLabel.Child = SPMerklisteLabel

        Dim TeBloOwnFilter As New TextBlock With {.Text = "Merkliste:", .Tag = "btnOwnFilter", .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(15, 0, 0, 0)}
        SPLabel.Children.Add(TeBloOwnFilter)
        SPLabel.Children.Add(BoMerklisteLabel)
        SPBorder.Children.Add(SPLabel)

        ' The button resets the Merkliste through ResetMerkliste. Clicking the caption text opens
        ' it again through OpenMerklisteLabel.
        AddHandler BtnRemoveMerkliste.Click, AddressOf ResetMerkliste
        AddHandler TeBloMerklisteName.MouseDown, AddressOf OpenMerklisteLabel

    End Sub
    ''' <summary>
    ''' This method takes no parameters, yet it can handle MouseDown because Visual Basic allows
    ''' relaxed delegates that ignore the event arguments.
    ''' </summary>
    Private Sub OpenMerklisteLabel()
        Dim item As New MenuItem With {.Header = "Merkliste"}
        ' A MenuItem with the header "Merkliste" is built just to be passed as the sender, and
        ' Nothing is passed as the event arguments, so DDB_Flexi_Click must not rely on e.
        DDB_Flexi_Click(item, Nothing)

    End Sub

End Class
