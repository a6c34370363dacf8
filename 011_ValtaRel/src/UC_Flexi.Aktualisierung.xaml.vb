' Adds to UC_Flexi the code that fills its search fields from filter pairs, keeps the DataGrid's
' column widths in step with the layout grid's column definitions, loads the user's stored filter
' from tblFlexiFilter, swaps a single refreshed row into the bound DataTable, and fills the sum
' footers. Width syncing runs in stages: SizeChanged queues ApplyDatagridColumnWidths, which hooks
' GrMain.LayoutUpdated, and the next layout pass queues ApplyDatagridColumnWidthsCore. The flags
' _resizePending and _applyWidthsRequested are shared by these stages and stop duplicate queuing
' and duplicate handler registration.
#Region "Imports"

Imports System.ComponentModel
Imports MahApps.Metro.Controls
Imports System.Xml.XPath
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime.UI
Imports ClosedXML.Excel
Imports System.Windows.Threading
Imports cyneren.base
Imports System.Windows.Markup
Imports System.Windows.Media.Animation

Imports System.Windows.Media
Imports ValtaRel.Mod_Funktionen
Imports LiveCharts
Imports LiveCharts.Wpf

Imports MahApps.Metro.Controls.Dialogs
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports ValtaRel.Mod_AllgemeinDefinitionen
Imports ValtaRel.Mod_Ressourcenmanager_Funktionen
Imports System.Windows.Threading.DispatcherPriority
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks

#End Region

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Objektdeklarationen"

#End Region

    ''' <summary>
    ''' Each entry of lstFilterFields is "field|value"; its value goes to the first search field
    ''' whose tag starts with "field|". For example, "Strasse|Haupt" sets the text of the field
    ''' tagged "Strasse|..." to "Haupt". Entries with no matching field are ignored. An entry
    ''' without "|" throws on the (1) index. TimerChangeSourceIntervall is 0 while the texts are
    ''' written and 8000000 afterwards.
    ''' </summary>
    Public Sub SetFlexiFilter(UCFlexi As UC_Flexi, lstFilterFields As List(Of String))
        TimerChangeSourceIntervall = 0
        For i = 0 To lstFilterFields.Count - 1
            For j = 0 To UCFlexi.lstSearchFields.Count - 1
                Dim strRealFieldName As String = Split(lstFilterFields(i), "|")(0)
                If Split(UCFlexi.lstSearchFields(j).tag, "|")(0) = strRealFieldName Then
                    UCFlexi.lstSearchFields(j).text = Split(lstFilterFields(i), "|")(1)
                    Exit For
                End If
            Next
        Next
        TimerChangeSourceIntervall = 8000000
    End Sub

    ''' <summary>
    ''' The uri must be absolute, because a relative string makes the Uri constructor throw. OnLoad
    ''' reads the whole image during EndInit, so the source is not held open afterwards. Freeze
    ''' makes the bitmap read-only and usable from other threads.
    ''' </summary>
    Private Function LoadBitmap(ByVal uri As String) As BitmapImage
        Dim bi As BitmapImage = New BitmapImage()
        bi.BeginInit()
        bi.UriSource = New Uri(uri, UriKind.Absolute)
        bi.CacheOption = BitmapCacheOption.OnLoad
        bi.EndInit()
        bi.Freeze() ' Optional, um die Performance zu verbessern
        Return bi
    End Function

#Region "Programmcode"

#Region "Funktionen"

    Public Sub ResizeDatagridColumns() Handles Me.SizeChanged
        ' Coalesces bursts of SizeChanged events into one queued call until that call has run.
        If _resizePending Then Return
        If Me.DGMain Is Nothing Then Return

        _resizePending = True

        ' Render priority lets the pending layout work run first. The Finally clears the flag even
        ' if the call throws.
        Me.DGMain.Dispatcher.BeginInvoke(
        Sub()
            Try
                ApplyDatagridColumnWidths()
            Finally
                _resizePending = False
            End Try
        End Sub,
        DispatcherPriority.Render)
    End Sub

    Private Sub Grid_LayoutUpdated(sender As Object, e As System.EventArgs)
        ' Runs once per request from ApplyDatagridColumnWidths. The handler removes itself, so
        ' later layout passes do nothing until a new request re-adds it.
        If _applyWidthsRequested Then
            _applyWidthsRequested = False
            _resizePending = False
            Try
                If Me.GrMain IsNot Nothing Then RemoveHandler Me.GrMain.LayoutUpdated, AddressOf Grid_LayoutUpdated
                ' Called with False only when DDBFlexiChange is False, so it happens after the
                ' first layout pass that follows a width request.
                If Me.DDBFlexiChange = False Then SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                If Me.DGMain Is Nothing Then Return

                ' The widths are copied in a further Render-priority call, once this layout pass
                ' has finished and ActualWidth values are current.
                Me.DGMain.Dispatcher.BeginInvoke(
                Sub()
                    Try
                        ApplyDatagridColumnWidthsCore()
                    Finally
                        _resizePending = False
                    End Try
                End Sub,
                DispatcherPriority.Render)
            Catch
                Me._resizePending = False
            End Try
        End If
    End Sub

    Private Sub ApplyDatagridColumnWidths()
        Try
            If Me.GrMain Is Nothing OrElse Me.DGMain Is Nothing Then Exit Sub
            ' With no grid columns or no DataGrid columns there is nothing to pair, so no handler
            ' is added.
            If Me.GrMain.ColumnDefinitions.Count = 0 OrElse Me.DGMain.Columns.Count = 0 Then Exit Sub

            ' Prevents a second LayoutUpdated registration while one is still waiting, which would
            ' otherwise apply the widths twice.
            If _applyWidthsRequested Then Exit Sub
            _applyWidthsRequested = True
            AddHandler Me.GrMain.LayoutUpdated, AddressOf Grid_LayoutUpdated

        Catch
        End Try
    End Sub

    Private Sub ApplyDatagridColumnWidthsCore()
        ' Pairs columns by index up to the shorter list. For example, 5 grid columns and 3
        ' DataGrid columns give a span of 3, and only the first three widths are copied.
        Dim colCount As Integer = Math.Min(Me.GrMain.ColumnDefinitions.Count, Me.DGMain.Columns.Count)

        Me.DGMain.SetValue(Grid.ColumnSpanProperty, colCount)

        For i As Integer = 0 To colCount - 1
            ' The Double ActualWidth converts to a pixel DataGridLength, so each DataGrid column
            ' gets a fixed width equal to its grid column.
            Me.DGMain.Columns(i).Width = CType(Me.GrMain.ColumnDefinitions(i).ActualWidth, DataGridLength)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search of the visual tree in child order. It returns dep itself if it is a
    ''' ScrollViewer, otherwise the first one found below it, or Nothing.
    ''' </summary>
    Private Function GetScrollViewer(dep As DependencyObject) As ScrollViewer
        If dep Is Nothing Then Return Nothing
        If TypeOf dep Is ScrollViewer Then Return CType(dep, ScrollViewer)

        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(dep) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(dep, i)
            Dim result As ScrollViewer = GetScrollViewer(child)
            If result IsNot Nothing Then Return result
        Next
        Return Nothing
    End Function

    Private Sub FadeInDataGrid()
        ' BeginAnimation replaces any animation already running on Opacity.
        Me.DGMain.BeginAnimation(UIElement.OpacityProperty, _scrollFadeIn_DatagridAnimation)
    End Sub

    Public Sub SearchAndGetAutoFilter()
        Try
            Dim strFilterComplete As String = ""
            Dim strSortstring As String = ""
            Dim strFilterName As String = ""
            ' GROUP BY merges duplicate stored rows. ORDER BY Filtername decides which enabled
            ' filter is read first.
            strSQL = "SELECT Filtername, FilterComplete, SortString FROM tblFlexiFilter
            WHERE Modul=@Modulname AND UserID=@UserID AND ClientID=@ClientID AND Enabled=1
            GROUP BY Filtername, FilterComplete, SortString ORDER BY Filtername"

            Using mySQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using mySQLCmd As New SqlCommand(strSQL, mySQLConn)

                    ' In the Flexi module, filters are stored under the sub-module name held in
                    ' strActFlexiModul.
                    If strActModul = "Flexi" Then
                        mySQLCmd.Parameters.AddWithValue("@Modulname", strActFlexiModul)
                    Else
                        mySQLCmd.Parameters.AddWithValue("@Modulname", strActModul)
                    End If

                    mySQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)

                    mySQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using mySQLReader As SqlDataReader = mySQLCmd.ExecuteReader
                        ' Only the first row is used. For example, enabled filters "A" and "B"
                        ' lead to "A" being applied.
                        If mySQLReader.Read Then
                            strFilterComplete = cyneren.base.Functions.Nz(mySQLReader("FilterComplete"), Nothing)
                            strSortstring = cyneren.base.Functions.Nz(mySQLReader("SortString"), Nothing)
                            strFilterName = cyneren.base.Functions.Nz(mySQLReader("Filtername"), Nothing)
                        End If
                    End Using
                End Using
            End Using

            ' Builds the MenuItem that ApplyOwnFilter receives as its sender, with Tag
            ' "FilterComplete|SortString" and the filter name as Header. If no row is found or
            ' FilterComplete is empty, nothing is applied. Any exception is swallowed.
            If Len(strFilterComplete) > 0 Then ApplyOwnFilter(New MenuItem With {.Tag = strFilterComplete & "|" & strSortstring, .Header = strFilterName}, Nothing)

        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

    Public Async Sub RefreshDataTable(strIDField As String, lngID As Long, strSource As String, ActDatatable As DataTable, boolNewDataset As Boolean, SQLConn As SqlConnection, Optional DTSource As DataTable = Nothing) 'liefert eine aktualisierte Row des Flexi-DTs zurück
        Dim DTRefreshtable As DataTable = Nothing
        ' Narrows the source query to the single object by appending ObjectID to its deleteUserID
        ' clause. A source without that exact text runs unchanged.
        strSource = Replace(strSource, "WHERE deleteUserID=0", "WHERE deleteUserID=0 AND ObjectID=" & lngID)
        If Len(strSource) = 0 Then Exit Sub

        If IsNothing(DTSource) Then
            If Not Left(strActModul, 8) = "Kataster" Then
                If Len(strSource) = 0 Then strSource = GetFlexiTableSource(lngActSourceID, Me.boolShowAllYears)
            End If

            Try
                Using cmdRefresh As New SqlCommand(strSource, SQLConn)
                    ' CloseConnection closes SQLConn when the reader is disposed, so the caller's
                    ' connection is closed after this load.
                    Using reader As SqlDataReader = cmdRefresh.ExecuteReader(CommandBehavior.CloseConnection)
                        Dim DtRefresh As New DataTable
                        DtRefresh.TableName = "DT"
                        DTRefreshtable = DtRefresh
                        DTRefreshtable.BeginLoadData()
                        DTRefreshtable.Load(reader)
                        DTRefreshtable.EndLoadData()
                    End Using
                End Using
            Catch ex As Exception
                ' A failed query leaves ActDatatable untouched and shows no message.
                Exit Sub
            End Try
        Else
            ' A DTSource passed by the caller is used as is, and it is disposed at the end
            ' together with a loaded table.
            DTRefreshtable = DTSource
        End If


        'Flexi wird als Eintrag hinzugefügt
        If boolNewDataset = True Then
            Dim RowAdd As Boolean = False
            Dim NewRow As DataRow = ActDatatable.NewRow
            ' A single refreshed row is added without checking its ID. With several rows, only the
            ' one whose strIDField equals lngID is copied.
            If DTRefreshtable.Rows.Count = 1 Then
                NewRow.ItemArray = DTRefreshtable.Rows(0).ItemArray
                ActDatatable.Rows.Add(NewRow)
                RowAdd = True
            Else
                For i As Integer = 0 To DTRefreshtable.Rows.Count - 1
                    ' Object-to-Long comparison through late binding.
                    If DTRefreshtable.Rows(i)(strIDField) = lngID Then
                        NewRow.ItemArray = DTRefreshtable.Rows(i).ItemArray
                        ActDatatable.Rows.Add(NewRow)
                        RowAdd = True
                        Exit For
                    End If
                Next
            End If
            If RowAdd = False Then
                Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "Row konnte dem Flexi nicht hinzugefügt werden. ID-Feld wurde nicht gefunden!",
                                                    "Ok", "", "", "", MessageDialogStyle.Affirmative)
            End If
        Else
            Try
                For i As Integer = 0 To ActDatatable.Rows.Count - 1
                    If ActDatatable.Rows(i)(strIDField) = lngID Then
                        Dim NewRow As DataRow = ActDatatable.NewRow

                        If DTRefreshtable.Rows.Count = 1 Then
                            NewRow.ItemArray = DTRefreshtable.Rows(0).ItemArray
                        Else
                            Dim ir As Integer
                            For ir = 0 To DTRefreshtable.Rows.Count - 1
                                If DTRefreshtable.Rows(ir)(strIDField) = lngID Then Exit For
                            Next
                            NewRow.ItemArray = DTRefreshtable.Rows(ir).ItemArray
                        End If

                        ' The selection-change block is raised only around RemoveAt and cleared
                        ' again before InsertAt.
                        DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = True
                        ActDatatable.Rows.RemoveAt(i)
                        DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = False
                        ' Re-inserting at index i keeps the refreshed row in its old position.
                        ActDatatable.Rows.InsertAt(NewRow, i)
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        DTRefreshtable.Dispose()
        DTRefreshtable = Nothing
    End Sub

    ''' <summary>
    ''' Each lstSumColumns element's Tag identifies the column passed to GetFlexiSummen. Its parent
    ''' StackPanel's Tag holds "MODE;unit", such as "SUM;€". Columns are computed one after another,
    ''' each awaited before the next.
    ''' </summary>
    Private Async Sub SetFlexiSummen()
        If Me.boolShowSum = True Then
            For i = 0 To Me.lstSumColumns.Count - 1
                Dim dSumme As Double = 0
                Dim strNameAndID As String = Me.lstSumColumns(i).Tag
                Dim stpControl As StackPanel = Me.lstSumColumns(i).Parent
                Dim strColFormatingAndUnit As String = stpControl.Tag
                Dim strCurrency As String = ""

                Dim strSummeFormated As String = "laden..."
                ' GetFlexiSummen runs on a thread-pool task. After the Await, the code resumes on
                ' the UI thread, so the controls can be set below.
                dSumme = Await Task(Of Double).Run(Function() GetFlexiSummen(Me, strNameAndID))

                If Split(strColFormatingAndUnit, ";").Count > 1 Then strCurrency = Split(strColFormatingAndUnit, ";")(1)

                ' An empty or missing mode falls to Case Else.
                Select Case Split(strColFormatingAndUnit, ";")(0)
                    Case "SUM"
                        If strCurrency = "€" Then
                            ' For euro, {0:N} uses the current culture's number format with its
                            ' default decimal count. For example, 1234.5 shows as "1,234.50 €"
                            ' under an English culture.
                            strSummeFormated = String.Format("{0:N}", dSumme) & " " & strCurrency
                        Else
                            strSummeFormated = dSumme.ToString("#,##0.00") & " " & strCurrency
                        End If
                    Case "AVG"
                        ' Divides by the grid's current item count, e.g. a sum of 10 over 4 items
                        ' shows "2.5 ⌀". With no items it shows "0 ⌀".
                        strSummeFormated = If(Me.DGMain.Items.Count > 0, Math.Round(dSumme / Me.DGMain.Items.Count, 2, MidpointRounding.AwayFromZero), 0) & " ⌀"
                    Case Else
                        ' Rounds to two decimals with halves away from zero. For example, 3.125
                        ' with unit "kg" shows "3.13 kg".
                        strSummeFormated = Math.Round(dSumme, 2, MidpointRounding.AwayFromZero) & " " & strCurrency
                End Select
                Me.lstSumColumns(i).Text = strSummeFormated
                stpControl.Visibility = Visibility.Visible

            Next
        Else
            For i = 0 To Me.lstSumColumns.Count - 1
                ' Hidden keeps the panels' layout space, and the texts are cleared so that old
                ' sums do not reappear when the panels are shown again.
                CType(Me.lstSumColumns(i).Parent, StackPanel).Visibility = Visibility.Hidden
                Me.lstSumColumns(i).Text = ""
            Next
        End If
    End Sub

End Class
