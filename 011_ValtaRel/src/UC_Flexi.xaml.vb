' A WPF user control that fills a grid from a configurable SQL Server source, offers per-column
' search hints, and shows a row counter and a status-coloured header. Per-source settings come
' from the SQLite configuration database, keyed by Mod_Funktionen.lngActSourceID. The grid data
' comes from SQL Server, keyed by the current client and year. lstClsColSettings decides which
' columns CreateTempTable keeps, and FlexiStatus picks the header brush and where the counter
' takes its total from. The menu-visibility properties raise PropertyChanged so bindings refresh,
' which works because the constructor makes the control its own DataContext.
Imports MahApps.Metro
Imports MahApps.Metro.Theming
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports DotSpatial.Projections
Imports System.Net.Http

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public DDB_Flexi As DropDownButton
    Public strActDDBContent As String = "Flexi"
    Public strSource As String
    Public boolLoad As Boolean = False
    Public ViewRowFilter As String
    ''' <summary>
    ''' Values 0 to 3 select the header brush in GetFlexiHeaderBackground, and any other value falls
    ''' back to blue. The value 2 also makes SetFlexiLabelAnzahl take its total from the Merkliste
    ''' list of the current main page instead of from the table.
    ''' </summary>
    Public FlexiStatus As Byte
    Public lstSearchFields As List(Of Object)
    Public DTFiltered As DataTable
    Public DTFilteredView As DataView
    Public TeBloCounter As TextBlock
    ''' <summary>
    ''' Column settings for the grid. Only entries with Show set survive CreateTempTable, and an
    ''' empty list makes HasFlexiGridData report no data.
    ''' </summary>
    Public lstClsColSettings As List(Of FlexiColumnDetails) = New List(Of FlexiColumnDetails)
    Public strFlexiName As String

    Private SelecedIndexAfterOpenArgs As Long = -1

    Private strOwnRowFilter As String
    Private ViewRowSort As String
    Private lstSearchFields_Remember As List(Of Object)

    Private FlexiContextMenu As New ContextMenu

    Private lstSPSearchMain As List(Of System.Windows.Controls.StackPanel)

    Private ReadOnly lstSearchboxes As List(Of System.Windows.Controls.TextBox)

    Private DT As DataTable
    Private DGMain As DataGrid
    Private GrMain As Grid

    Private strActFlexiFilter As String
    Private strFilterMerkliste As String
    Private boolShowSum As Boolean
    Private boolShowAllYears As Boolean
    Private lngColumnCount As Long
    Private lstSumColumns As List(Of TextBlock)
    Private DDBFlexiChange As Boolean = False
    ''' <summary>
    ''' Both arrow bitmaps are loaded once per instance from the application's packed resources when
    ''' the field initialisers run.
    ''' </summary>
    Private ReadOnly ImgArrowDown As BitmapImage = LoadBitmap("pack://application:,,,/ValtaRel;component/Medien/Icons/Arrow_down_white.png")
    Private ReadOnly ImgArrowUp As BitmapImage = LoadBitmap("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_up_white.png")
    Private _ownFilterRowsCache As List(Of Tuple(Of String, String)) = Nothing

    ''' <summary>
    ''' Its Tick event is wired to ChangeSource in the constructor.
    ''' </summary>
    Private ReadOnly TimerChangeSource As New DispatcherTimer
    Private TimerChangeSourceSender As Object = Nothing
    Private TimerChangeSourceIntervall As Long = 8000000

    Private _resizePending As Boolean = False
    Private _applyWidthsRequested As Boolean = False

    ''' <summary>
    ''' Assigned only in the constructor, as a fade from 0 to 1 over 1.5 seconds with a cubic
    ''' ease-out.
    ''' </summary>
    Private ReadOnly _scrollFadeIn_DatagridAnimation As DoubleAnimation

    Private RememberRowSort As String = ""
    Private RememberSortColumn As String = ""
    Private RememberSortDirection As String = ""

    Private _lastFlexiLayoutKey As String = ""
    Private _lastDatagridStyleStatus As Integer = -1


    Public Sub New()
        ' In the designer the constructor returns before InitializeComponent, so the designer gets
        ' no timer handler, DataContext or animation.
        If ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then Exit Sub

        InitializeComponent()
        ' Bindings resolve against this control's own properties, such as UC_ShowMenuFlexi, so
        ' those properties must raise PropertyChanged to update the view.
        DataContext = Me

        AddHandler TimerChangeSource.Tick, AddressOf ChangeSource

        _scrollFadeIn_DatagridAnimation = New DoubleAnimation With {
            .From = 0,
            .To = 1,
            .Duration = TimeSpan.FromMilliseconds(1500),
            .EasingFunction = New CubicEase() With {.EasingMode = EasingMode.EaseOut}
        }
    End Sub

    ''' <summary>
    ''' The name passed in must match the property name exactly, or bound targets will not refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Property UC_ShowMenuFlexi As Visibility
        Get
            Return UC_ShowMenuFlexi_Value
        End Get
        Set(value As Visibility)
            ' The event is raised only when the value actually changes, so assigning the same
            ' visibility again causes no binding update.
            If value <> UC_ShowMenuFlexi_Value Then
                UC_ShowMenuFlexi_Value = value
                NotifyPropertyChanged("UC_ShowMenuFlexi")
            End If
        End Set
    End Property
    Private UC_ShowMenuFlexi_Value As Visibility = Visibility.Visible

    Public Property UC_ShowMenuDelete As Visibility
        Get
            Return UC_ShowMenuDelete_Value
        End Get
        Set(value As Visibility)
            If value <> UC_ShowMenuDelete_Value Then
                UC_ShowMenuDelete_Value = value
                NotifyPropertyChanged("UC_ShowMenuDelete")
            End If
        End Set
    End Property
    Private UC_ShowMenuDelete_Value As Visibility = Visibility.Visible

    Public Property UC_ShowMenuMerkliste As Visibility
        Get
            Return UC_ShowMenuMerkliste_Value
        End Get
        Set(value As Visibility)
            If value <> UC_ShowMenuMerkliste_Value Then
                UC_ShowMenuMerkliste_Value = value
                NotifyPropertyChanged("UC_ShowMenuMerkliste")
            End If
        End Set
    End Property
    Private UC_ShowMenuMerkliste_Value As Visibility = Visibility.Visible

    Public Property UC_ShowMenuAlleGenerationen As Visibility
        Get
            Return UC_ShowMenuAlleGenerationen_Value
        End Get
        Set(value As Visibility)
            If value <> UC_ShowMenuAlleGenerationen_Value Then
                UC_ShowMenuAlleGenerationen_Value = value
                NotifyPropertyChanged("UC_ShowMenuAlleGenerationen")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other menu entries, this one starts collapsed until a caller sets it visible.
    ''' </summary>
    Private UC_ShowMenuAlleGenerationen_Value As Visibility = Visibility.Collapsed

    ''' <summary>
    ''' There are two paths, depending on SourceFromSP. A procedure source is filled directly and
    ''' reduced in memory. Any other source is rewritten into a SELECT INTO a session temp table,
    ''' which is then queried with GROUP BY over the visible columns. The non-procedure path needs
    ''' SQLConn already open, because ExecuteNonQuery does not open it and #tmptblflexi lives only
    ''' in that session. If its final query fails, a message box is shown and Nothing is returned.
    ''' </summary>
    Private Function CreateTempTable(ByVal Source As String, ByVal SQLConn As SqlConnection) As DataTable
        Dim DTReturn As DataTable = Nothing
        Dim DTTemp As New DataTable With {.TableName = "DT"}

        If SourceFromSP() Then
            Using cmd As New SqlCommand(Source, SQLConn)
                ' Client and year come from module-wide state, so they must be set before the grid
                ' loads.
                cmd.Parameters.AddWithValue("@intClientID", Mod_Funktionen.lngActClientID)
                cmd.Parameters.AddWithValue("@intYear", Mod_Funktionen.lngActYear)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(DTTemp)

                    Dim lstShowColumns As New List(Of String)
                    For i As Integer = 0 To lstClsColSettings.Count - 1
                        If lstClsColSettings(i).Show Then
                            lstShowColumns.Add(lstClsColSettings(i).ColumnName)
                        End If
                    Next

                    ' The column list is copied with ToList first, because removing columns while
                    ' enumerating the live collection would break the loop.
                    For Each col As DataColumn In DTTemp.Columns.Cast(Of DataColumn).ToList()
                        If Not lstShowColumns.Contains(col.ColumnName) Then
                            DTTemp.Columns.Remove(col)
                        End If
                    Next

                    ' ToTable(True) keeps only distinct rows across the remaining visible columns,
                    ' which matches the GROUP BY in the other branch.
                    DTTemp = DTTemp.DefaultView.ToTable(True)
                End Using
            End Using
            Return DTTemp
        Else
            Dim strTempTable As String = "#tmptblflexi"
            ' Each occurrence of "FROM " gets the INTO clause. Example: "SELECT a,b,c FROM v ORDER
            ' BY a" becomes "SELECT a,b,c INTO #tmptblflexi FROM v ORDER BY a".
            Source = Replace(Source, "FROM ", "INTO " & strTempTable & " FROM ")

            ' The split runs on a lowercased copy, so the ORDER BY tail is lowercased. Only the
            ' text between the first and any second "order by" is kept. For the example above,
            ' strOrderBy is "ORDER BY  a".
            Dim arrOrderBy As String() = Source.ToLower().Split(New String() {"order by"}, StringSplitOptions.None)
            Dim strOrderBy As String = ""
            If arrOrderBy.Length > 1 Then
                strOrderBy = "ORDER BY " & arrOrderBy(1)
            End If

            Using cmd As New SqlCommand(Source, SQLConn)
                cmd.ExecuteNonQuery()
            End Using

            Dim lstShowColumns As New List(Of String)
            For i As Integer = 0 To lstClsColSettings.Count - 1
                If lstClsColSettings(i).Show Then
                    lstShowColumns.Add(lstClsColSettings(i).ColumnName)
                End If
            Next

            Dim strColumns As String = ""
            ' The reader is used only for FieldCount and GetName, to learn which temp-table
            ' columns exist, in their table order.
            Using cmd As New SqlCommand("SELECT * FROM #tmptblflexi", SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To reader.FieldCount - 1
                        If lstShowColumns.Contains(reader.GetName(i)) Then
                            strColumns = strColumns & reader.GetName(i) & ","
                        End If
                    Next
                End Using
            End Using

            ' This strips the trailing comma. With Show set for a and c, the final statement is
            ' "SELECT a,c FROM #tmptblflexi GROUP BY a,c ORDER BY  a". With no visible column, the
            ' statement is invalid, so the catch below shows the error and Nothing is returned.
            If Len(strColumns) > 0 Then
                strColumns = Left(strColumns, Len(strColumns) - 1)
            End If

            Dim strSQL As String = "SELECT " & strColumns & " FROM " & strTempTable & " GROUP BY " & strColumns & " " & strOrderBy

            Try
                Using cmd As New SqlCommand(strSQL, SQLConn)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(DTTemp)
                        DTReturn = DTTemp
                    End Using
                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            Return DTReturn
        End If
    End Function

    ''' <summary>
    ''' Reads the SourceFromSP flag for the current source id from SQLite. Any matching row with a
    ''' true value yields True. No row, or an error (which is shown in a message box), yields False.
    ''' </summary>
    Private Function SourceFromSP() As Boolean
        Dim boolReturn As Boolean = False
        Try
            Dim strSQL As String = "SELECT SourceFromSP FROM tblFlexiSource WHERE FlexiSourceID=@FlexiSourceID"
            Using SQLiteConn As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
                Using cmd As New SQLiteCommand(strSQL, SQLiteConn)
                    cmd.Parameters.Add("@FlexiSourceID", DbType.Double).Value = Mod_Funktionen.lngActSourceID
                    Using reader As SQLiteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            If reader("SourceFromSP") = True Then
                                boolReturn = True
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return boolReturn
    End Function

    ''' <summary>
    ''' Builds a tooltip panel with a "Beispiele" caption and one rounded chip per operator example
    ''' for the field type, matched case-insensitively. For example, "Datum" yields four chips, the
    ''' last being "&gt;... und &lt;...". An unknown type returns Nothing, so the caller can skip
    ''' the tooltip.
    ''' </summary>
    Private Function GetFlexiSearchToolTip(ByVal FieldType As String) As StackPanel
        Dim SPMain As New StackPanel With {.Orientation = Orientation.Vertical}
        Dim SPExamples As New StackPanel With {.Orientation = Orientation.Horizontal}
        Dim lstExamples As New List(Of String)

        SPMain.Children.Add(New TextBlock With {.Text = "Beispiele", .TextAlignment = TextAlignment.Center, .FontSize = 11, .Margin = New Thickness(0, 0, 0, 2.5)})

        Select Case FieldType.ToLower()
            Case "text"
                lstExamples.Add("= / <>")
                lstExamples.Add("oder / und")
                lstExamples.Add("leer / nicht leer")
            Case "zahl"
                lstExamples.Add("= / <>")
                lstExamples.Add("> / <")
                lstExamples.Add(">= / <=")
                lstExamples.Add("oder / und")
                lstExamples.Add("leer / nicht leer")
            Case "währung"
                lstExamples.Add("= / <>")
                lstExamples.Add("> / <")
                lstExamples.Add(">= / <=")
                lstExamples.Add("oder / und")
                lstExamples.Add("leer / nicht leer")
            Case "datum"
                lstExamples.Add("= / <>")
                lstExamples.Add("> / <")
                lstExamples.Add(">= / <=")
                lstExamples.Add(">... und <...")
            Case "zeit"
                lstExamples.Add("= / <>")
                lstExamples.Add("> / <")
                lstExamples.Add(">= / <=")
                lstExamples.Add("oder / und")
                lstExamples.Add("leer / nicht leer")
                lstExamples.Add(">... und <...")
        End Select

        If lstExamples.Count > 0 Then
            For i As Integer = 0 To lstExamples.Count - 1
                Dim brdExample As New Border With {.Background = clsThememanager.Default_SlateGray_Light, .BorderThickness = New Thickness(1), .BorderBrush = clsThememanager.Default_SlateGray, .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(2.5), .Padding = New Thickness(5, 1, 5, 1)}
                brdExample.Child = New TextBlock With {.Text = lstExamples(i), .FontWeight = FontWeights.Bold, .Foreground = clsThememanager.Default_SlateGray, .TextAlignment = TextAlignment.Center, .VerticalAlignment = VerticalAlignment.Center, .FontSize = 9}
                SPExamples.Children.Add(brdExample)
            Next
            SPMain.Children.Add(SPExamples)
        Else
            SPMain = Nothing
        End If

        Return SPMain
    End Function

    ''' <summary>
    ''' Any module name starting with "Kataster-" returns True without a query. Otherwise the result
    ''' is True when a row for the current source id has a non-null DeletedSource. Errors are not
    ''' caught here and reach the caller.
    ''' </summary>
    Private Function DeletedSourceExists() As Boolean
        If Left(Mod_Funktionen.strActModul, 9) = "Kataster-" Then
            Return True
        Else
            Dim boolExists As Boolean = False
            Dim strSQL As String = "SELECT DeletedSource FROM tblFlexiSource WHERE FlexiSourceID=@FlexiSourceID"
            Using SQLiteConn As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
                Using cmd As New SQLiteCommand(strSQL, SQLiteConn)
                    cmd.Parameters.AddWithValue("@FlexiSourceID", Mod_Funktionen.lngActSourceID)
                    Using reader As SQLiteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            If Not IsDBNull(reader("DeletedSource")) Then
                                boolExists = True
                            End If
                        End While
                    End Using
                End Using
            End Using
            Return boolExists
        End If
    End Function

    ''' <summary>
    ''' Appends one menu item per additional view of the current source, with the title as Header
    ''' and FlexiSourceZusatzID as Tag. Existing items are not cleared, so a second call duplicates
    ''' them. DDB_Flexi must be assigned before the call.
    ''' </summary>
    Private Sub FillDDBFlexi()
        Dim strSQL As String = "SELECT Title, FlexiSourceZusatzID FROM tblFlexiSourceZusatz WHERE FlexiSourceID=@FlexiSourceID"
        Using SQLiteConn As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            Using cmd As New SQLiteCommand(strSQL, SQLiteConn)
                cmd.Parameters.AddWithValue("@FlexiSourceID", Mod_Funktionen.lngActSourceID)
                Using reader As SQLiteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim MI As New MenuItem With {.Header = reader("Title"), .Tag = reader("FlexiSourceZusatzID"), .FontWeight = FontWeights.SemiBold, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray}
                        AddHandler MI.Click, AddressOf DDB_Flexi_Click
                        DDB_Flexi.Items.Add(MI)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Takes the text after the first "-" of the module name, so "Kataster-X" gives "X"; a name
    ''' without "-" makes the index throw. Runs the generations procedure with single quotes
    ''' doubled, then returns the field strSource with "vw_FlexiX_&lt;client&gt;" replaced by
    ''' "tmptblFlexiX_&lt;client&gt;", so the grid reads the filled table instead of the view.
    ''' </summary>
    Private Function GetSourceForAllGenerations(ByVal Modul As String, ByVal Source As String) As String
        Dim strKataster As String = Split(Modul, "-")(1)
        Dim strSQL As String = "EXECUTE dbo.[KatasterFlexi_GenerationsDetails]  @strKatasterName= '" & Replace(strKataster, "'", "''") & "',  @intClientID = " & Mod_Funktionen.lngActClientID

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            cyneren.base.SQL.ExecuteSQLString(strSQL, SQLConn, 500, Nothing)
        End Using

        Return Replace(strSource, "vw_Flexi" & strKataster & "_" & Mod_Funktionen.lngActClientID, "tmptblFlexi" & strKataster & "_" & Mod_Funktionen.lngActClientID)
    End Function

    ''' <summary>
    ''' Writes "Anzahl: shown / total (percent%)" with culture thousands separators. Errors while
    ''' counting are ignored and leave zeros. When the view is Nothing but DT exists, the counter
    ''' shows the full table as 100 percent.
    ''' </summary>
    Public Sub SetFlexiLabelAnzahl(ByVal view As DataView, ByVal DT As DataTable)
        Dim intCountView As Integer
        Dim intCountAll As Integer

        Try
            If Not IsNothing(view) Then
                intCountView = view.Count
            End If
            If Not IsNothing(DT) Then
                intCountAll = DT.Rows.Count
            End If

            ' In status 2, the total is the number of Merkliste entries on the current main page,
            ' looked up the same way ReloadMerkliste looks it up.
            If FlexiStatus = 2 Then
                If Mod_Funktionen.strActModul = "Flexi" Then
                    intCountAll = Mod_Funktionen.DicMainPages(CLng(Mod_Funktionen.strActFlexiModul)).MainPagePropertys.lstMerkliste.count
                Else
                    intCountAll = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.lstMerkliste.count
                End If
            End If
        Catch ex As Exception
        End Try

        If Not IsNothing(view) Then
            Try
                If intCountView > 0 Then
                    ' CLng rounds half to even: 25 of 200 gives 12.5, which shows as "(12%)". A
                    ' nonzero view with a zero total divides to infinity, so CLng throws and the
                    ' catch shows zeros.
                    TeBloCounter.Text = "Anzahl: " & intCountView.ToString("N0") & " / " & intCountAll.ToString("N0") & " (" & CLng(intCountView * 100 / intCountAll) & "%)"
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
                If intCountAll > 0 Then
                    TeBloCounter.Text = "Anzahl: " & intCountAll.ToString("N0") & " / " & intCountAll.ToString("N0") & " (" & CLng(intCountAll * 100 / intCountAll) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only an item whose Header equals strActDDBContent is checked and coloured blue; all others
    ''' are unchecked and grey. Every item must be a MenuItem, or the loop cast throws.
    ''' </summary>
    Private Sub SetDDBContentChecked()
        For Each MI As MenuItem In DDB_Flexi.Items
            If MI.Header = strActDDBContent Then
                MI.IsChecked = True
                MI.Foreground = clsThememanager.Default_Blue
            Else
                MI.IsChecked = False
                MI.Foreground = clsThememanager.Default_SlateGray
            End If
        Next
    End Sub

    ''' <summary>
    ''' The main page is keyed by CLng(strActFlexiModul) in the "Flexi" module and by
    ''' lngActDBObjectID otherwise. Both count branches pass the same formatted count. An empty list
    ''' removes the label. A missing key is swallowed and leaves the label unchanged.
    ''' </summary>
    Public Sub ReloadMerkliste()
        Try
            Dim lstMerkliste As List(Of Long)
            If Mod_Funktionen.strActModul = "Flexi" Then
                lstMerkliste = Mod_Funktionen.DicMainPages(CLng(Mod_Funktionen.strActFlexiModul)).MainPagePropertys.lstMerkliste
            Else
                lstMerkliste = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.lstMerkliste
            End If

            If lstMerkliste.Count > 0 Then
                If lstMerkliste.Count = 1 Then
                    CreateLabel_Merkliste(lstMerkliste.Count.ToString("N0"))
                Else
                    CreateLabel_Merkliste(lstMerkliste.Count.ToString("N0"))
                End If
            Else
                RemoveLabel_Merkliste()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Callers can use this as a guard before touching the grid or columns. It is False until the
    ''' grid, the table and at least one column setting exist.
    ''' </summary>
    Private Function HasFlexiGridData() As Boolean
        Return DGMain IsNot Nothing AndAlso DT IsNot Nothing AndAlso lstClsColSettings IsNot Nothing AndAlso lstClsColSettings.Count > 0
    End Function

    Private Function GetFlexiHeaderBackground() As Brush
        Select Case FlexiStatus
            Case 0
                Return clsThememanager.Default_Blue
            Case 1
                Return clsThememanager.Default_Red
            Case 2
                Return clsThememanager.Default_Green
            Case 3
                ' Status 3 uses a resource lookup, so FindResource throws if
                ' "Default_AlleGenerationen" is not reachable from this control.
                Return CType(FindResource("Default_AlleGenerationen"), Brush)
            Case Else
                Return clsThememanager.Default_Blue
        End Select
    End Function

    ''' <summary>
    ''' The brush is resolved once and applied to every search header panel. Before lstSPSearchMain
    ''' is built, the call does nothing.
    ''' </summary>
    Private Sub UpdateFlexiHeaderBackground()
        If lstSPSearchMain IsNot Nothing Then
            Dim HeaderBackground As Brush = GetFlexiHeaderBackground()
            For Each SP As System.Windows.Controls.StackPanel In lstSPSearchMain
                SP.Background = HeaderBackground
            Next
        End If
    End Sub

End Class
