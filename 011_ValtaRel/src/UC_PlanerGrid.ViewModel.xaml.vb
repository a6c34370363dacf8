' The code handles selection and scroll events of the grid DGMain, colours its header cells, and
' hands out the planner's data to callers. Scrolling and selection changes both end in
' SetBorders_All. A selection change first runs GetSelectedIDs, which puts back the normal style
' on the columns stored in DicHeaders before it marks the newly selected ones. DicHeaders
' therefore has to keep the highlighted columns from one call to the next. ResetViewModel rebuilds
' the grid while keeping the view's current sort and row filter.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms.LinkLabel
Imports System.Windows.Threading
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports Syncfusion.UI.Xaml.Controls.Grid.Converter
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports System.Windows.Controls.Primitives
Imports ControlzEx
Imports System.Windows.Media
Imports System.Runtime.CompilerServices

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    Private Sub cb_Info_Unchecked(sender As Object, e As RoutedEventArgs)
        Me.brdCellInfo.Visibility = Visibility.Collapsed
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)

        ' The forecolour is set on every selection change, but SetInfo runs only while
        ' boolAllowSetInfo is set.
        SetMTCForecolor(sender, Nothing)

        If boolAllowSetInfo Then
            SetInfo()
        End If

    End Sub

    ''' <summary>
    ''' These getters return the field instances themselves, so callers work on the same collections
    ''' the grid uses.
    ''' </summary>
    Public Function GetDicBuchungen() As Dictionary(Of Long, List(Of String))
        Return DicBuchungen
    End Function

    Public Function GetPlanerDT() As DataTable
        Return Planer_DT_Grid
    End Function

    Public Function GetstrVWBuchungenFilterKriterium() As String
        Return strVWBuchungenFilterKriterium
    End Function

    Public Function GetDicSpalten() As Dictionary(Of String, Boolean)
        Return DicSpalten
    End Function

    Public Sub ResetViewModel()

        ' Sort and RowFilter are saved and cleared, so BuildGrid runs on an unsorted, unfiltered
        ' view. Both are put back only after the new source is bound.
        Dim strSort As String = Planer_DT_Grid.DefaultView.Sort
        Planer_DT_Grid.DefaultView.Sort = ""
        Dim strFilter As String = Planer_DT_Grid.DefaultView.RowFilter
        Planer_DT_Grid.DefaultView.RowFilter = ""

        ' BuildGrid rebuilds the grid for lngActDBObjectID, and the new model's TableSource then
        ' becomes the grid's items source.
        Dim model = New Planer_ViewModel()
        BuildGrid(lngActDBObjectID)
        DGMain.ItemsSource = model.TableSource

        Planer_DT_Grid.DefaultView.Sort = strSort
        Planer_DT_Grid.DefaultView.RowFilter = strFilter

    End Sub

    ''' <summary>
    ''' Walks the visual tree recursively. A stacked header cell gets the holiday style only if it
    ''' has no tooltip yet and holds non-empty, single-line content. Its content is then copied into
    ''' the tooltip, which stops the same cell from being restyled on later calls.
    ''' </summary>
    Private Sub SetStackedHaeder(ByVal element As DependencyObject, ByVal Content As String)

        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(element) - 1
            Dim Child As DependencyObject = VisualTreeHelper.GetChild(element, i)
            If TypeOf Child Is GridStackedHeaderCellControl Then
                Dim SfStackedControl As GridStackedHeaderCellControl = TryCast(Child, GridStackedHeaderCellControl)
                If IsNothing(SfStackedControl.ToolTip) Then
                    If Len(SfStackedControl.Content) > 0 Then
                        If SfStackedControl.Content.IndexOf(Environment.NewLine) < 0 Then
                            SfStackedControl.Style = Planer_StackedHeader_Holidays
                            SfStackedControl.ToolTip = SfStackedControl.Content
                        End If
                    End If
                End If
            Else
                If TypeOf Child Is GridHeaderCellControl Then
                    Dim SfHeaderControl As GridHeaderCellControl = TryCast(Child, GridHeaderCellControl)
                    If Len(SfHeaderControl.Content) > 0 Then
                        ' Each call first resets the text to black, so a red colour from an
                        ' earlier pass is cleared when it no longer applies.
                        SfHeaderControl.Foreground = clsThememanager.Default_Black
                        If Split(SfHeaderControl.Content, Environment.NewLine).Length > 1 Then
                            If IsNumeric(Split(SfHeaderControl.Content, Environment.NewLine)(1)) Then
                                ' The second header line, joined with "." and lngYear, is the key
                                ' for DicFireDays and, converted to a date, for DicDates. Or does
                                ' not short-circuit, so DicDates must contain that date even for
                                ' fire days. The weekday entry is compared after its asterisks are
                                ' removed.
                                If DicFireDays.ContainsKey(Split(SfHeaderControl.Content, Environment.NewLine)(1) & "." & lngYear) Or Replace(DicDates(CDate(Split(SfHeaderControl.Content, Environment.NewLine)(1) & "." & lngYear))(1), "*", "") = "Sa" Or Replace(DicDates(CDate(Split(SfHeaderControl.Content, Environment.NewLine)(1) & "." & lngYear))(1), "*", "") = "So" Then
                                    ' Today's column stays black even when it is a holiday or a
                                    ' weekend day.
                                    If CDate(Split(SfHeaderControl.Content, Environment.NewLine)(1) & "." & lngYear) <> Now.Date Then
                                        SfHeaderControl.Foreground = clsThememanager.Default_Red
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The walk goes down only through cells that are not stacked headers, so the
                ' children of a stacked header cell are never visited.
                SetStackedHaeder(Child, Content)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every ScrollViewer found is assigned, so the last one reached in traversal order wins. The
    ''' search does not go into a ScrollViewer's own children.
    ''' </summary>
    Private Sub FindScrollViewer(element As DependencyObject)
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(element) - 1
            Dim Child As DependencyObject = VisualTreeHelper.GetChild(element, i)
            If TypeOf Child Is System.Windows.Controls.ScrollViewer Then
                DGMain_ScrollView = CType(Child, System.Windows.Controls.ScrollViewer)
            Else
                FindScrollViewer(Child)
            End If
        Next
    End Sub

    Private Sub OnScrollChanged(sender As Object, e As System.Windows.Controls.ScrollChangedEventArgs)
        ' Scrolling realises new header cells, so the colouring and borders are applied again.
        SetStackedHaeder(DGMain, "")
        SetBorders_All()
    End Sub

    Private Sub DGMain_New_SelectionChanged(sender As Object, e As GridSelectionChangedEventArgs)
        GetSelectedIDs()
        SetBorders_All()
    End Sub

    Private Sub GetSelectedIDs()

        ' With nothing selected, the columns highlighted earlier keep their selected style.
        If Me.DGMain.GetSelectedCells.Count = 0 Then
            Exit Sub
        End If

        Dim i As Integer

        For i = 0 To DicHeaders.Count - 1
            ' GetHeaderStyle is given the stored mapping name to restore each column's normal
            ' header style.
            DicHeaders.Keys(i).HeaderStyle = GetHeaderStyle(DicHeaders.Values(i))
        Next

        DicHeaders.Clear()
        For i = 0 To Me.DGMain.GetSelectedCells.Count - 1
            With Me.DGMain.GetSelectedCells(i)
                ' Only data cells in columns whose mapping name is numeric count.
                ' intActColumnIndex and intActRowIndex end up holding the last such cell.
                If IsNumeric(.Column.MappingName) Then
                    If .IsDataRowCell Then

                        Dim RowIndex As Integer = Syncfusion.UI.Xaml.Grid.GridIndexResolver.ResolveToRowIndex(Me.DGMain, .RowData)
                        Dim actColumnIndex As Integer = DGMain.Columns.IndexOf(.Column)
                        intActColumnIndex = DGMain.Columns.IndexOf(.Column)
                        intActRowIndex = Syncfusion.UI.Xaml.Grid.GridIndexResolver.ResolveToRowIndex(Me.DGMain, .RowData)

                        Dim strIndex As String = Nothing
                        ' Several selected cells in one column add that column only once.
                        If Not DicHeaders.TryGetValue(.Column, strIndex) Then
                            DicHeaders.Add(.Column, .Column.MappingName)
                        End If
                        .Column.HeaderStyle = Planer_Header_Selected
                    End If
                End If

            End With
        Next

    End Sub

End Class
