' Shows a configurable grid whose SQL statement and column definitions are loaded at run time,
' with per-column search boxes, sorting by clicking a caption, a record counter and an optional
' totals row. BuildGrid_Mini drives the flow: Clear resets state, FillDGMainSource reads the
' statement from a local SQLite table and loads its SQL Server result into DT, and FillClass fills
' clsFlexiMiniSettings with one entry per visible column in parallel lists. Those lists define
' DGMain's columns and the search row. Typing in a search box starts a timer whose tick runs
' ChangeSource, which rebuilds the DataView with the combined filter, updates the counter and
' calls SetSourceForSum. SetSort and ChangeSource share ViewRowFilter and the view's sort, so each
' keeps the other's state.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports cyneren.base
Imports cyneren.base.ConvertTo
Imports cyneren.base.Functions
Imports cyneren.base.Import

Public Class UC_FlexiMini
    ''' <summary>
    ''' Debounce delay in TimeSpan ticks of 100 ns, so 8,000,000 ticks give 0.8 seconds between the
    ''' last keystroke and the filter run.
    ''' </summary>
    Private TimerChangeSourceIntervall As Long = 8000000
    ''' <summary>
    ''' Replaced by a new instance on every search keystroke; the old one is stopped first so only
    ''' the latest timer can tick.
    ''' </summary>
    Private TimerChangeSource As New System.Windows.Threading.DispatcherTimer()

    ''' <summary>
    ''' Global DataTable Objekt 
    ''' </summary>
    Private DT As New DataTable() With {.TableName = "DT"}

    ''' <summary>
    ''' Dieses Objekt enthällt alle Suchbegriffe als Textboxen diese werden hier gespeichert und werden für die Funktion "CreateRowFilter" benötigt.
    ''' </summary>
    Private lstSearchFields As New List(Of Object)

    ''' <summary>
    ''' Objekt, welches nur den Namen (ColumnName) der Spalte enthällt für die Sortierung der Grids.
    ''' </summary>
    Private ViewRowSort As String

    ''' <summary>
    ''' Objekt, welches nur den FilterString des Views speichert
    ''' </summary>
    Private ViewRowFilter As String

    ''' <summary>
    ''' Flexiclassobjekt
    ''' </summary>
    Private clsFlexiMiniSettings As New clsSettings

    ''' <summary>
    ''' Objekt, welches die Gesamtzahl der Zeilen des DGMain (Datagrid) spiegelt.
    ''' </summary>
    Private lngMainCounter As Long
    ''' <summary>
    ''' Boolean-Variable, welche Darstellung des Headers verwaltet
    ''' </summary>
    Private _ShowHeader As Boolean = True
    ''' <summary>
    ''' Boolean-Variable, welche Darstellung der Suchbox verwaltet
    ''' </summary>
    Private _ShowSearch As Boolean = True
    ''' <summary>
    ''' Boolean-Variable, welche Darstellung der Summenzeile (DGSum) verwaltet
    ''' </summary>
    Private _ShowSum As Boolean = True
    ''' <summary>
    ''' SelectionMode wird entweder zugewiesen, ist es Extended, kann jede Zeile saktiviert werden. Das kann notwendig sein um bestimmte Funktionen freizugeben.
    ''' </summary>
    Private _SelectionModeProperty As SelectionMode

    Private boolLoading As Boolean = False

    ''' <summary>
    ''' Kept from the last BuildGrid_Mini call so the context-menu refresh can rebuild the same grid
    ''' without the caller passing the ID again.
    ''' </summary>
    Private FlexiSourceID As Long

    ''' <summary>
    ''' Read only in BuildGrid_Mini, so changing it takes effect on the next build: False hides all
    ''' DGMain headers, True shows column headers only.
    ''' </summary>
    Public Property ShowHeader As Boolean
        Get
            Return _ShowHeader
        End Get
        Set(value As Boolean)
            _ShowHeader = value
        End Set
    End Property

    Public Property ShowSearch As Boolean
        Get
            Return _ShowSearch
        End Get
        Set(value As Boolean)
            _ShowSearch = value
        End Set
    End Property

    Public Property ShowSum As Boolean
        Get
            Return _ShowSum
        End Get
        Set(value As Boolean)
            _ShowSum = value
        End Set
    End Property

    ''' <summary>
    ''' Any value other than Single (0) makes BuildGrid_Mini switch DGMain to Extended; Single
    ''' leaves DGMain's current mode unchanged.
    ''' </summary>
    Public Property SelectionModeProperty As SelectionMode
        Get
            Return _SelectionModeProperty
        End Get
        Set(value As SelectionMode)
            _SelectionModeProperty = value
        End Set
    End Property

    ''' <summary>
    ''' Hier werden alle Werte starre Variablen zurück auf 0 gesetzt und alle Spalten aus DGMain entfernt
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Clear()
        ' A new table is needed because DT.Load would otherwise merge the new result into the old
        ' rows and columns.
        DT = New DataTable() With {.TableName = "DT"}
        DGMain.ItemsSource = Nothing
        lngMainCounter = 0
        ' A fresh settings object empties all parallel column lists, which FillClass only ever
        ' appends to.
        clsFlexiMiniSettings = New clsSettings
        ' lstSearchFields and the search columns in GrMain are left in place; a Refresh build
        ' reuses them instead of creating them again.
        DGMain.Columns.Clear()
    End Sub


    ''' <summary>
    ''' Hierbei handelt es sich um die Haupt-Function, welche alles Tut und initial aufgerufen wird, wenn es um die Anzeige eines FlexiGrids geht. 
    ''' </summary>
    ''' <param name="SourceID">bestimmtes Flexigrid mit der ProklasseID </param>
    ''' <remarks></remarks>
    Public Sub BuildGrid_Mini(ByVal SourceID As Long, Optional ByVal MTI As MahApps.Metro.Controls.MetroTabItem = Nothing, Optional Refresh As Boolean = False)
        Dim Take_DS As New DataSet
        ' Resets DT, the counter, the settings and DGMain's columns before anything is loaded.
        Clear()

        FlexiSourceID = SourceID
        ' Applied before loading, so the header choice holds even when loading fails and the catch
        ' below shows a message.
        If ShowHeader = False Then
            DGMain.HeadersVisibility = DataGridHeadersVisibility.None
        Else
            DGMain.HeadersVisibility = DataGridHeadersVisibility.Column
        End If
        ' Counts only the search columns actually created (primary-key columns get none), so it is
        ' the GrMain column index of the next search box.
        Dim RowGrid As Integer = 0
        Try
            ''FillClass(ProzessklasseID) Diese Function füllt die Information in clsFlexiSettings (Class)
            ''FillDGMainSource(ProzessklasseID) Diese Function füllt die Daten nach DGMain
            FillDGMainSource(SourceID)
            FillClass(SourceID)


            ''Im folgenden Block wird DGMain mit allen verfügbaren Spalten angelegt. Die meißten Eigenschaften der Spalte wurden schon in clsFlexiSettings festgelegt
            ''Diese müssen hier nur noch zugewiesen werden. Erneutes looping ist in diesem Fall nicht notwendig, da eigentlich die Daten schon vorhanden sein müssen. 
            For X = 0 To clsFlexiMiniSettings.ColumnName.Count - 1
                Dim DGFlexiCol As New DataGridTextColumn With {.Header = clsFlexiMiniSettings.ColumnCaption(X),
                        .Binding = New Binding(clsFlexiMiniSettings.ColumnName(X)),
                        .Width = clsFlexiMiniSettings.DefaultWidth(X)
                }
                ' Primary-key columns stay bound but collapsed, so their value remains available
                ' on the selected row while no space is used.
                If clsFlexiMiniSettings.PrimaryKey(X) Then
                    DGFlexiCol.Visibility = Visibility.Collapsed
                Else
                    DGFlexiCol.Width = clsFlexiMiniSettings.DefaultWidth(X)
                End If

                ' Any non-empty Foreground setting switches the cell style to the resource
                ' "FarbpunktCellStyle"; if FindResource finds no such resource it throws, which is
                ' swallowed and the default style stays.
                If Len(clsFlexiMiniSettings.Foreground(X)) > 0 Then
                    Try
                        DGFlexiCol.CellStyle = FindResource("FarbpunktCellStyle")
                    Catch ex As Exception

                    End Try
                End If

                ' Column types are matched as exact strings; a type such as "datum" in another
                ' case gets no format string.
                If clsFlexiMiniSettings.ColumnType(X) = "Datum" Then
                    DGFlexiCol.Binding.StringFormat = "dd.MM.yyyy"
                End If
                If clsFlexiMiniSettings.ColumnType(X) = "Zeit" Then
                    DGFlexiCol.Binding.StringFormat = "HH:mm:ss"
                End If
                If clsFlexiMiniSettings.ColumnType(X) = "Währung" Then
                    DGFlexiCol.Binding.StringFormat = "{0:N2}"
                End If

                ' Cell text is cut with an ellipsis instead of wrapping, so rows keep one line;
                ' the "Farbe" column gets no left margin while every other column gets 2.5.
                Dim style As New Style(GetType(TextBlock))
                style.Setters.Add(New Setter(TextBlock.TextTrimmingProperty, TextTrimming.CharacterEllipsis))
                style.Setters.Add(New Setter(TextBlock.TextWrappingProperty, TextWrapping.NoWrap))
                If clsFlexiMiniSettings.ColumnName(X) = "Farbe" Then
                    style.Setters.Add(New Setter(FrameworkElement.MarginProperty, New Thickness(0, 0, 0, 0)))
                Else
                    style.Setters.Add(New Setter(FrameworkElement.MarginProperty, New Thickness(2.5, 0, 0, 0)))
                End If

                DGFlexiCol.ElementStyle = style


                DGMain.Columns.Add(DGFlexiCol)

                ' Search boxes are only built on a first build; with Refresh the existing boxes
                ' and their texts are kept so the current search survives the reload.
                If ShowSearch = True Then
                    If Refresh = False Then
                        If clsFlexiMiniSettings.PrimaryKey(X) = False Then

                            ' Each search column is as wide in pixels as the grid column, and
                            ' primary-key columns are skipped here just as they are collapsed in
                            ' DGMain, so boxes line up under their columns.
                            Dim CDSearch As New ColumnDefinition With {.Tag = clsFlexiMiniSettings.ColumnName(X)}
                            CDSearch.Width = New Windows.GridLength(clsFlexiMiniSettings.DefaultWidth(X), Windows.GridUnitType.Pixel)
                            GrMain.ColumnDefinitions.Add(CDSearch)

                            Dim SpSearch As New StackPanel With {.Orientation = Orientation.Vertical,
                                                                 .Margin = New Thickness(1, 10, -1, 2.5)
                                                                }

                            Dim TeBlo As New TextBlock With {.Text = clsFlexiMiniSettings.ColumnCaption(X),
                                                         .Tag = clsFlexiMiniSettings.ColumnName(X),
                                                         .Cursor = Cursors.Hand,
                                                         .FontSize = 11,
                                                         .FontWeight = FontWeights.SemiBold,
                                                         .Foreground = clsThememanager.Default_Black,
                                                         .Padding = New Thickness(0, 0, 0, 0),
                                                         .TextTrimming = TextTrimming.CharacterEllipsis,
                                                         .ToolTip = clsFlexiMiniSettings.ColumnCaption(X)
                                                        }
                            ' Clicking the caption above a search box sorts by that column; the
                            ' column name in Tag is what SetSort receives.
                            AddHandler TeBlo.MouseDown, AddressOf TextBlock_MouseDown

                            Dim UCSearch As New UC_TextboxSearchFlexiMini With {.Margin = New Thickness(0, 0, 0, 0), .Padding = New Thickness(0, 0, 0, 0)}
                            ' Expects the user control's content to be a panel whose first child
                            ' is the TextBox.
                            Dim TeBoSearch As TextBox = UCSearch.Content.children(0)
                            ' The tag carries name and type, for example "Betrag|Währung", so the
                            ' filter builder in ChangeSource can treat each column by type.
                            TeBoSearch.Tag = clsFlexiMiniSettings.ColumnName(X) & "|" & clsFlexiMiniSettings.ColumnType(X)

                            AddHandler TeBoSearch.TextChanged, AddressOf Seachbox_TextChanged
                            ' ChangeSource passes this list to Search.CreateRowFilterV2, so every
                            ' box registered here contributes to the filter.
                            lstSearchFields.Add(TeBoSearch)

                            SpSearch.SetValue(Grid.ColumnProperty, RowGrid)
                            SpSearch.Children.Add(TeBlo)
                            SpSearch.Children.Add(UCSearch)
                            GrMain.Children.Add(SpSearch)
                            RowGrid += 1
                        End If
                    End If
                End If

            Next

        Catch ex As Exception

            ' After a failure the method still goes on to update the tab title, the no-data
            ' overlay and the counter with whatever was loaded.
            MessageBox.Show(ex.Message)

        End Try

        If IsNothing(MTI) = False Then
            ' Keeps the part of the title before the first "(" and appends the row count, so
            ' repeated builds replace the old count instead of stacking, for example "Kunden (12)"
            ' becomes "Kunden (" plus the new formatted count plus ")".
            MTI.Header.uc_title = Trim(Split(MTI.Header.uc_title, "(")(0)) & " (" & cyneren.base.Functions.GetThousandsPoints(lngMainCounter, False) & ")"
        End If

        ' lngMainCounter is set only by FillDGMainSource, so a failed load leaves 0 from Clear and
        ' shows the no-data overlay.
        If lngMainCounter > 0 Then
            UC_NoData.Visibility = Visibility.Collapsed
        Else
            UC_NoData.Visibility = Visibility.Visible
        End If


        ' With no view given the counter shows the whole table, i.e. 100 % when DT has rows.
        SetFlexiLabelAnzahl(Nothing, DT)

        If Not SelectionModeProperty = 0 Then DGMain.SelectionMode = DataGridSelectionMode.Extended

        ' A refresh reapplies the kept search texts and the special row filter to the freshly
        ' loaded DT through ChangeSource.
        If Refresh = True Then
            ChangeSource(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds with Refresh set, which keeps the existing search boxes and reapplies their filter
    ''' afterwards.
    ''' </summary>
    Public Sub Refresh(SourceID As Long)
        BuildGrid_Mini(SourceID, Nothing, True)

    End Sub

    ''' <summary>
    ''' Fills the totals row once DGSum has loaded; ChangeSource refreshes it again after each
    ''' filter change.
    ''' </summary>
    Private Sub DGSum_Loaded(sender As Object, e As RoutedEventArgs)
        SetSourceForSum()
    End Sub

    ''' <summary>
    ''' Hierbei handelt es sich um die Function, welche die Daten nach DGMain lädt. Es wird nur eine Verbindung mit dem Link erstellt und die Daten werden gezogen
    ''' </summary>
    ''' <param name="SourceID">Flexigrid mit der entsprechenden ProzessklassenID</param>
    ''' <remarks></remarks>
    Private Sub FillDGMainSource(SourceID As Long)
        ' Stays empty when tblFlexiSource has no row for the ID, in which case the SQL Server
        ' command below gets no statement and fails.
        Dim strSql As String = ""
        Dim sqlliteStatement As String = "SELECT Source FROM tblFlexiSource WHERE FlexiSourceID=@FlexiSourceID"
        Using conSqlLite As System.Data.SQLite.SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using SQLCommand As New System.Data.SQLite.SQLiteCommand(sqlliteStatement, conSqlLite)
                SQLCommand.Parameters.AddWithValue("@FlexiSourceID", SourceID)
                Using SQLPreTableReader As System.Data.SQLite.SQLiteDataReader = SQLCommand.ExecuteReader()
                    ' Each row overwrites strSql, so with several rows the last one read decides
                    ' the statement.
                    While SQLPreTableReader.Read()
                        strSql = Nz(SQLPreTableReader("Source"), Nothing)
                        If Len(strSql) > 0 Then
                            ' The placeholders are replaced as plain text with the current year,
                            ' client, user and object values, not passed as SQL parameters.
                            strSql = Replace(strSql, "@Year", lngActYear)
                            strSql = Replace(strSql, "@ClientID", lngActClientID)
                            strSql = Replace(strSql, "@UserID", lngActUserID)
                            strSql = Replace(strSql, "@DBObjectID", lngActDBObjectID)
                        End If
                    End While
                End Using
            End Using
        End Using

        Using con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using com = New SqlCommand(strSql, con)
                Using Reader As SqlDataReader = com.ExecuteReader()
                    ' DT takes its columns and rows from whatever the stored statement returns;
                    ' the column bindings rely on these names matching tblFlexiColumns.ColumnName.
                    DT.Load(Reader)
                    ''Wie viele Rows sind in DT
                    lngMainCounter = DT.Rows.Count
                End Using
            End Using
        End Using

        ' The unfiltered, unsorted default view is shown first; ChangeSource and SetSort later
        ' replace it with their own DataView.
        DGMain.ItemsSource = DT.DefaultView

    End Sub

    Private Sub FillClass(SourceID As Long)

        ' Runs before the column query so that the column table is brought up to date for this
        ' source before it is read.
        RefreshFlexiColumnsForSQL(SourceID)
        ' The query takes each column of the source once for the current user and prefers that
        ' user's settings: OrderPosition when >= 0, DefaultWidth when > 0, Show when > -1,
        ' otherwise the column defaults; rows sort by position, then shown columns first.
        Try
            ''tblFlexiColumns
            Dim strSql As String = "SELECT AllUsers.ColumnName, AllUsers.MaxWidth, IIf([tblFlexiColumnUserSettings].[OrderPosition]>=0,[tblFlexiColumnUserSettings].[OrderPosition],[AllUsers].[OrderPosition]) AS OrderPosition_User, AllUsers.Format, IIf([tblFlexiColumnUserSettings].[DefaultWidth]>0,[tblFlexiColumnUserSettings].[DefaultWidth],[AllUsers].[DefaultWidth]) AS DefaultWidth_User, AllUsers.Foreground, AllUsers.FlexiColumnID, AllUsers.ColumnCaption, AllUsers.ColumnType, AllUsers.[Check], IIf([tblFlexiColumnUserSettings].[Show]>-1,[tblFlexiColumnUserSettings].[Show],[AllUsers].[Show]) AS Show_User, AllUsers.PrimaryKey, AllUsers.Locked, AllUsers.Visible, AllUsers.MinWidth, AllUsers.FontWeight, AllUsers.FlexiSourceID, AllUsers.ColumnAlignment, AllUsers.FlexiColIDPK, AllUsers.FromTableName, AllUsers.[Function], AllUsers.AllowChangeVisibility, AllUsers.Formel, AllUsers.BUColumnID
            FROM (SELECT tblUser.UserID, tblFlexiColumns.ColumnName, tblFlexiColumns.MaxWidth, tblFlexiColumns.OrderPosition, tblFlexiColumns.Format, tblFlexiColumns.DefaultWidth, tblFlexiColumns.Foreground, tblFlexiColumns.FlexiColumnID, tblFlexiColumns.ColumnCaption, tblFlexiColumns.ColumnType , tblFlexiColumns.[Check], tblFlexiColumns.Show, tblFlexiColumns.PrimaryKey, tblFlexiColumns.Locked, tblFlexiColumns.Visible, tblFlexiColumns.MinWidth, tblFlexiColumns.FontWeight, tblFlexiColumns.FlexiColIDPK, tblFlexiColumns.FlexiSourceID, tblFlexiColumns.ColumnAlignment, tblFlexiColumns.FromTableName, tblFlexiColumns.[Function], tblFlexiColumns.AllowChangeVisibility, tblFlexiColumns.Formel, tblFlexiColumns.BUColumnID
            FROM tblFlexiColumns, tblUser
            WHERE FlexiSourceID=@FlexiSourceID) AS AllUsers LEFT JOIN tblFlexiColumnUserSettings ON (AllUsers.FlexiColumnID = tblFlexiColumnUserSettings.FlexiColumnID) AND (AllUsers.UserID = tblFlexiColumnUserSettings.UserID)
            GROUP BY AllUsers.ColumnName, AllUsers.MaxWidth, IIf([tblFlexiColumnUserSettings].[OrderPosition]>=0,[tblFlexiColumnUserSettings].[OrderPosition],[AllUsers].[OrderPosition]), AllUsers.Format, IIf([tblFlexiColumnUserSettings].[DefaultWidth]>0,[tblFlexiColumnUserSettings].[DefaultWidth],[AllUsers].[DefaultWidth]), AllUsers.Foreground, AllUsers.FlexiColumnID, AllUsers.ColumnCaption, AllUsers.ColumnType, AllUsers.[Check], IIf([tblFlexiColumnUserSettings].[Show]>-1,[tblFlexiColumnUserSettings].[Show], [AllUsers].[Show]), AllUsers.PrimaryKey, AllUsers.Locked, AllUsers.Visible, AllUsers.MinWidth, AllUsers.FontWeight, AllUsers.FlexiSourceID,  AllUsers.ColumnAlignment, AllUsers.UserID, AllUsers.FlexiColIDPK, AllUsers.FromTableName, AllUsers.[Function], AllUsers.AllowChangeVisibility, AllUsers.Formel, AllUsers.BUColumnID
            HAVING (((AllUsers.FlexiSourceID)=@FlexiSourceID) AND ((AllUsers.UserID)=@UserID))
            ORDER BY OrderPosition_User, Show_User Desc"

            Using con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using com = New SqlCommand(strSql, con)
                    com.Parameters.AddWithValue("@UserID", lngActUserID)
                    com.Parameters.AddWithValue("@FlexiSourceID", SourceID)
                    Using Reader As SqlDataReader = com.ExecuteReader()
                        If Reader.HasRows Then
                            While Reader.Read()
                                ' Rows without a ColumnName are skipped, as are rows whose Visible
                                ' is 0; such columns appear neither in DGMain nor in the search
                                ' row nor in the totals.
                                If Not Len(Reader.GetValue(0) & "") = 0 Then
                                    If Not Reader.Item("Visible") = 0 Then
                                        ' Every list gets exactly one value per accepted row,
                                        ' keeping them parallel; adding a list here means adding
                                        ' it for every row, or index lookups elsewhere go out of
                                        ' step.
                                        clsFlexiMiniSettings.ColumnName.Add(Reader.Item("ColumnName"))
                                        clsFlexiMiniSettings.ColumnCaption.Add(Reader.Item("ColumnCaption"))
                                        clsFlexiMiniSettings.ColumnType.Add(Reader.Item("ColumnType"))
                                        clsFlexiMiniSettings.DefaultWidth.Add(Reader.Item("DefaultWidth_User"))
                                        clsFlexiMiniSettings.OrderPosition.Add(Reader.Item("OrderPosition_User"))
                                        clsFlexiMiniSettings.Visible.Add(Reader.Item("Visible"))
                                        clsFlexiMiniSettings.Show.Add(Reader.Item("Show_User"))

                                        clsFlexiMiniSettings.PrimaryKey.Add(Reader.Item("PrimaryKey"))
                                        clsFlexiMiniSettings.Foreground.Add(Reader.Item("Foreground"))
                                        clsFlexiMiniSettings.Check.Add(Reader.Item("Check"))
                                        clsFlexiMiniSettings.FontWeight.Add(Reader.Item("FontWeight"))
                                        clsFlexiMiniSettings.Formel.Add(Reader.Item("Formel"))
                                    End If
                                End If
                            End While
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' On failure the lists keep whatever rows were read up to that point, and
            ' BuildGrid_Mini builds only those columns.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Diese Funktion übernimmt die Berechnung und manipulation des Anzahl - Labels. 
    ''' Es wird jedoch abhängig von view vorgegangen. Das Datatable dient als Referenz für den Gesamtwert, bevor eine Suche stattgefunden hat.
    ''' </summary>
    ''' <param name="view">Referenz auf Füllstand nach Sortierung / Suche im Grid</param>
    ''' <param name="DT">Referenz auf Gesamtanzahl ohne Sortierung / Suche</param>
    ''' <remarks></remarks>
    Sub SetFlexiLabelAnzahl(ByVal view As DataView, ByVal DT As DataTable)
        ' With a view the counter shows filtered versus total rows, e.g. 30 of 200 gives "Anzahl:
        ' 30 / 200 (15%)"; CLng rounds halves to even, so 25 of 200 gives 12 %.
        If IsNothing(view) = False Then
            Try
                If view.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & view.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CLng(view.Count * 100 / DT.Rows.Count) & "%)"
                Else
                    ' An empty filtered view shows zeros for both counts, not the table total.
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"

                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        Else
            ' Without a view the table alone is counted, and a missing table shows zeros.
            If IsNothing(DT) = True Then
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                Exit Sub
            End If

            Try
                If DT.Rows.Count > 0 Then

                    ' Both numbers come from DT, so this branch always shows 100 % for a non-empty
                    ' table.
                    TeBloCounter.Text = "Anzahl: " & DT.Rows.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CLng(DT.Rows.Count * 100 / DT.Rows.Count) & "%)"

                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"

                End If
            Catch
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Gives callers direct access to the grid, for example to read the selected row.
    ''' </summary>
    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function

    ''' <summary>
    ''' sender.tag is the column name set on the caption TextBlock when the search row was built.
    ''' </summary>
    Public Sub TextBlock_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        SetSort(sender.tag)
    End Sub

    ''' <summary>
    ''' Nach Klick auf Header wird nach dem Schlüsselwort "Columnname" sortiert. Es wird nur nach einem String gesucht, welcher eine DataView erstellt und nach DGMain geladen wird
    ''' </summary>
    ''' <param name="ColumnName"></param>
    ''' <remarks></remarks>
    Private Sub SetSort(ByVal ColumnName As String)
        Try
            ' First click on a column sorts descending, the next click ascending, and so on;
            ' clicking a different column starts again with descending.
            If ViewRowSort = ColumnName & " DESC" Then
                ViewRowSort = ColumnName
            Else
                ViewRowSort = ColumnName & " DESC"
            End If

            ' The last filter from ChangeSource is reapplied, so sorting never drops an active
            ' search.
            Dim newView As New DataView With {.Table = DT, .Sort = ViewRowSort, .RowFilter = ViewRowFilter}
            DGMain.ItemsSource = newView

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Seachbox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the previous timer cancels a pending filter run, so only the last keystroke
        ' within the delay triggers ChangeSource.
        If Not TimerChangeSource Is Nothing Then
            TimerChangeSource.Stop()
        End If

        ' A value of -8000000 turns filtering off: no timer is created and typing does not change
        ' the view.
        If Not TimerChangeSourceIntervall = -8000000 Then
            TimerChangeSource = New System.Windows.Threading.DispatcherTimer() With {.Tag = sender}
            With TimerChangeSource
                ' Non-empty text waits for the debounce delay; empty text or that single special
                ' character runs at the next dispatcher tick with no wait.
                If (Len(sender.text & "") > 0 And sender.text <> ChrW(&H2714)) Then
                    .Interval = New TimeSpan(TimerChangeSourceIntervall)
                Else
                    .Interval = New TimeSpan(0)
                End If
                .Start()
            End With

            ' ChangeSource stops the timer on its first tick, so each timer fires once.
            AddHandler TimerChangeSource.Tick, AddressOf ChangeSource
        End If

    End Sub

    Public Sub ChangeSource(sender As Object, e As EventArgs)

        ' Starts as "0", so with no selected row the method carries on; it only stops early when a
        ' row is selected but neither lookup below yields a value.
        Dim SelectedID As String = 0
        If Not IsNothing(DGMain.SelectedItem) Then
            Try
                ' The first column of the selected DataRowView is tried first; if that fails, the
                ' table's ID field configured for the current main page is used.
                SelectedID = DGMain.SelectedItem(0)
            Catch
                Try
                    SelectedID = DGMain.SelectedItem(DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField)
                Catch ex As Exception
                    ''Don't Take This
                    SelectedID = ""
                End Try
            End Try
        End If

        If Len(SelectedID & "") = 0 Then
            ' Stopping the timer on the early exit keeps it from firing again on every interval.
            sender.Stop()
            Exit Sub
        End If

        If IsNothing(sender) = False Then
            sender.Stop()
        End If


        ' The current sort is taken over from the shown view. If ItemsSource is not a DataView,
        ' no sort is taken over.
        Dim newView As New DataView() With {.Table = DT, .Sort = If(TypeOf DGMain.ItemsSource Is DataView, DirectCast(DGMain.ItemsSource, DataView).Sort, "")}

        Dim strFilter As String
        Try
            ' Any exception while building the filter leaves the view unfiltered rather than
            ' aborting the refresh.
            strFilter = Search.CreateRowFilterV2(lstSearchFields)
            strFilter = Search.CreateRowFilterV2(lstSearchFields)
            newView.RowFilter = strFilter
        Catch ex As Exception
            newView.RowFilter = ""
        End Try


        ''Notwendig, ansonsten ist die Variable, wenn Changesource abgearbeitet wird unabhängig von der globalen VAriable scope. 
        Try
            ' A special filter registered for the current main page is ANDed with the search
            ' filter, e.g. "Name LIKE 'A*'" and "Status=1" give "Name LIKE 'A*' AND Status=1"; a
            ' missing page entry throws and is ignored.
            Dim strSpecialRowFilter = DicMainPages(lngActDBObjectID).SpecialRowFilter
            If Len(strSpecialRowFilter) > 0 Then
                If Len(newView.RowFilter) > 0 Then
                    newView.RowFilter = newView.RowFilter & " AND " & strSpecialRowFilter
                Else
                    newView.RowFilter = strSpecialRowFilter
                End If

            End If
        Catch ex As Exception
            ''Hier findet kein Filter statt, dann gibt es auch kein Problem.
        End Try

        ' Stored so that a later SetSort builds its view with the same filter.
        ViewRowFilter = newView.RowFilter
        DGMain.ItemsSource = newView
        ' When the filter leaves exactly one row it is selected automatically.
        If DGMain.Items.Count = 1 Then DGMain.SelectedIndex = 0

        SetFlexiLabelAnzahl(newView, DT)

        ' The totals are recalculated from the filtered grid so they match the visible rows.
        If ShowSum = True Then SetSourceForSum()


    End Sub

    ''' <summary>
    ''' Async Sub: each column total is computed on a worker task and awaited, so the UI stays
    ''' responsive; callers do not wait for the totals to finish.
    ''' </summary>
    Private Async Sub SetSourceForSum()
        If ShowSum = True Then
            ' The totals grid stays hidden while it is rebuilt; the local DT below shadows the
            ' class field and holds only the one totals row.
            DGSum.Visibility = Visibility.Hidden
            Dim k As Long = 0

            ''Generiere DT und füge gleiche Zahl und Spalten des DGMain in DGSum ein. 
            Dim DT As New DataTable
            ' k follows DGMain's column order, which matches the settings lists because
            ' BuildGrid_Mini added the columns in list order; primary-key columns get no totals
            ' column, and a repeated caption is added only once.
            For Each DGMainColumn As DataGridColumn In DGMain.Columns
                If DT.Columns.Contains(DGMainColumn.Header) = False Then
                    If clsFlexiMiniSettings.PrimaryKey(k) = False Then
                        DT.Columns.Add(DGMainColumn.Header, GetType(String))
                    End If
                End If
                k += 1
            Next

            ''Nacheinander alle Summen der Sortierung
            Dim ValueList As New List(Of String)
            For i = 0 To DT.Columns.Count - 1

                ' The settings index is found by caption, since the totals table only knows
                ' headers; with repeated captions the first match wins.
                Dim ColName = clsFlexiMiniSettings.ColumnCaption.IndexOf(DT.Columns(i).ColumnName)
                Dim Formel As String = clsFlexiMiniSettings.Formel(ColName)

                ' The await resumes on the UI thread, so the code after it may touch the grids
                ' again.
                Dim Value As Double = Await Task.Run(Function() MakeSum(DGMain, GetDGIndexByColumnName(DGMain, DT.Columns(i).ColumnName)))
                Dim TargetValue As String = ""

                ' Formel is "kind;unit": "SUM;€" uses the culture's number format with two
                ' decimals, "SUM;kg" uses "#,##0.00", "AVG" divides by the visible rows (100 over
                ' 3 rows gives 33.33) and shows a fixed symbol instead of the unit; without a ";"
                ' no text is produced.
                If Split(Formel, ";", -1, Nothing).Count > 1 Then
                    Dim Unit As String = Split(Formel, ";", -1, Nothing)(1)
                    Select Case Split(Formel, ";", -1, Nothing)(0)
                        Case "SUM"
                            If Unit = "€" Then
                                TargetValue = String.Format("{0:N}", Value) & " " & Unit
                            Else
                                TargetValue = Value.ToString("#,##0.00") & " " & Unit
                            End If
                        Case "AVG"
                            TargetValue = If(DGMain.Items.Count > 0, Math.Round(Value / DGMain.Items.Count, 2, MidpointRounding.AwayFromZero), 0) & " " & ChrW(&H2300)
                        Case Else
                            TargetValue = Math.Round(Value, 2, MidpointRounding.AwayFromZero) & " " & Unit

                    End Select

                End If


                ' Every column adds exactly one entry, the formatted text or an empty string, so
                ' the row lines up with the totals columns.
                If Value > 0 Then
                    If Len(Formel) = 0 Then
                        ValueList.Add("")
                    Else
                        ValueList.Add(TargetValue)
                    End If
                Else
                    If Len(TargetValue) > 0 Then
                        ValueList.Add(TargetValue)
                    Else
                        ValueList.Add("")
                    End If

                End If
            Next

            ' The row is only added when values and columns match in number; otherwise the message
            ' is shown and the totals grid stays empty.
            If Not ValueList.Count = DT.Columns.Count Then
                MessageBox.Show("Anzahl der Werte stimmt nicht mit der Anzahl der Spalten überein.")
            Else
                DT.Rows.Add(ValueList.ToArray)
            End If

            DGSum.ItemsSource = DT.DefaultView

            'Hier kann jetzt die Spaltenbreite der Spalte, lautend der Defaultbreite im Designer hinterlegt und eingestellt werden.
            For Each DGSumColumn As DataGridColumn In DGSum.Columns

                ''Gibt Index durch Vergleich von Caption aus

                Dim idx As Integer = clsFlexiMiniSettings.ColumnCaption.IndexOf(DGSumColumn.Header)
                ' Each totals column takes the default width of the main column with the same
                ' caption, so totals sit under their columns.
                DGSumColumn.Width = New DataGridLength(clsFlexiMiniSettings.DefaultWidth(idx), DataGridLengthUnitType.Pixel)

            Next



            ' The separators are shown and hidden together with the totals grid.
            DGSum.Visibility = Visibility.Visible
            Separator_Sum1.Visibility = Visibility.Visible
            Separator_Sum2.Visibility = Visibility.Visible
            Separator_Sum3.Visibility = Visibility.Visible
        Else
            DGSum.Visibility = Visibility.Hidden
            Separator_Sum1.Visibility = Visibility.Hidden
            Separator_Sum2.Visibility = Visibility.Hidden
            Separator_Sum3.Visibility = Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' The overlay is shown before and hidden after the synchronous rebuild of the same source.
    ''' </summary>
    Private Sub MI_Flexi_Refresh_Click(sender As Object, e As RoutedEventArgs)
        SetLoading(True, "Daten werden geladen...")
        Refresh(FlexiSourceID)
        SetLoading(False)
    End Sub

    ''' <summary>
    ''' Hiding always resets the cursor to Arrow, even when ShowWaitCursor was False while showing.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean, Optional Loadingtext As String = "Daten werden geladen...", Optional SleepTime As Integer = 30, Optional ShowWaitCursor As Boolean = True)

        If Show Then
            GrLoadingMini.Visibility = Windows.Visibility.Visible
            If ShowWaitCursor Then
                MainWindow_Global.Cursor = Cursors.Wait
            End If

            txtLoadingMini.Text = Loadingtext
            GrLoadingMini.Visibility = Windows.Visibility.Visible
            ' Sleeps four times SleepTime milliseconds (120 ms with the default) and processes
            ' pending window messages in between, so the overlay text can be drawn before the
            ' blocking reload starts.
            If SleepTime > 0 Then
                For i = 0 To 3
                    System.Threading.Thread.Sleep(SleepTime)
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If
        Else
            MainWindow_Global.Cursor = Cursors.Arrow
            GrLoadingMini.Visibility = Windows.Visibility.Collapsed

        End If

    End Sub

End Class
