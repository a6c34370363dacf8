' Shows the vacation and overtime balances of the person selected in the page's data grid for the
' active year: a name and balance summary, a per-month saldo table with change-to-previous-month
' columns, two line charts, and a list of carry-over and manual correction entries. Each selection
' change hands TimerSetData to SetPagePrecedureTimer, and GoSetData stops that timer, refreshes
' the summary and corrections, then loads the month view asynchronously. A shared version counter
' lets each asynchronous load drop its result once a newer load has started. The header and every
' month row are built on the same twelve-column layout, so captions line up with values.
' Correction cards carry their ÜID in menu item tags; after an edit or delete, statistics and
' corrections are reloaded.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports LiveCharts
Imports LiveCharts.Wpf
Imports OsmSharp
Imports ValtaRel.clsThememanager
Partial Public Class MainPage_UrlaubÜberstunden
    Inherits Page

    Public MainPagePropertys As New clsMainPagePropertys(197) With {.lngSourceID = 53, .lngAreaID = Nothing, .strTableIDField = "PersID", .ObjPage = Me}
    Dim strSaveTablename As String = "tbl?"
    ''' <summary>
    ''' Handed to PageLoadStartParameter and to SetPagePrecedureTimer on each selection change;
    ''' GoSetData stops it when it is still running.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    Private Shared ReadOnly SaldoTableBackgroundBrush As New SolidColorBrush(Color.FromRgb(249, 251, 254))
    ''' <summary>
    ''' Loaded once per type and frozen, so every month row built by AddMonthCell can share the same
    ''' ImageSource instead of decoding the icon again.
    ''' </summary>
    Private Shared ReadOnly CalendarIconSource As ImageSource = LoadFrozenImageSource("/ValtaRel;component/Medien/Icons/calendar_24px.png")
    Private Shared ReadOnly UrlaubIconSource As ImageSource = LoadFrozenImageSource("/ValtaRel;component/Medien/Icons/WeatherIcons-Umbrella_32px.png")
    Private Shared ReadOnly UeberstundenIconSource As ImageSource = LoadFrozenImageSource("/ValtaRel;component/Medien/Icons/sensorik_time_24px.png")
    ''' <summary>
    ''' Load generation for the month view. GoSetData increments it, and LoadMonthDetails and
    ''' LoadStatistik compare their captured value after awaiting the query. Example: selecting
    ''' person A starts version 1, then selecting B starts version 2 before A's query returns; A's
    ''' continuation sees 1 ≠ 2 and leaves the UI alone.
    ''' </summary>
    Private _monthDetailsLoadVersion As Integer
    Dim strCheckBeforeSave As String = ""
    ''' <summary>
    ''' ÜID of the correction chosen for editing, taken from the menu item's Tag before the input
    ''' window opens and read back through GetÜID.
    ''' </summary>
    Public lngActÜID As Long
#Region "Basis"
    ''' <summary>
    ''' The saldo header is built here only once, because its captions do not depend on the selected
    ''' person; only the month rows below it are rebuilt on each selection.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, MTC, TabControl_More,
                               btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        CC_SaldoHeader.Content = CreateSaldoHeader()

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub ExecStartUpProcedures()

    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub
    Public Sub SetDeletePanel(boolState As Boolean)
        btnNew.IsEnabled = boolState
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)
    End Sub

    ''' <summary>
    ''' Only the change to visible is handled; hiding the page triggers nothing.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    ''' <summary>
    ''' The visibility check keeps a call to this public handler from opening the input window while
    ''' the button is collapsed. Statistics and corrections are reloaded as soon as LoadInputWindow
    ''' returns, so they reflect any entry made there.
    ''' </summary>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If Not btnNew.Visibility = Visibility.Collapsed Then
            LoadInputWindow(New SubPage_UrlaubÜberstunden, False)
            LoadStatistik()
            LoadKorrekturen()
        End If
    End Sub

    ''' <summary>
    ''' boolAllowChanges is raised only for the duration of this handler. While
    ''' boolDontAllowSelectionChange is set, the selection is ignored completely and the timer is
    ''' not restarted. With no selected item the IDs keep their previous values, but the timer is
    ''' still restarted.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True

        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

                ' The current IDs are mirrored into the old-ID fields so the framework has the
                ' last selected person to compare against.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                MainPagePropertys.strActID = MainPagePropertys.DGFlexi.SelectedItem("PersNr")
                MainPagePropertys.strOldID = MainPagePropertys.strActID

            End If

            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Summary and corrections are filled synchronously before the await, so they update at once
    ''' while the month query is still running.
    ''' </summary>
    Public Async Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        UC_NoData.Visibility = Visibility.Collapsed

        UpdateSelectedPersonInfo()
        LoadKorrekturen()

        ' Interlocked.Increment returns the new value, so every call gets its own version number,
        ' and LoadMonthDetails compares it against the field once its query completes.
        Dim LoadVersion As Integer = System.Threading.Interlocked.Increment(_monthDetailsLoadVersion)
        Await LoadMonthDetails(LoadVersion)
    End Sub

    ''' <summary>
    ''' With nothing selected, the summary keeps whatever text it showed before. The raw "Rest"
    ''' value goes to SetOvertimeInfo, which copes with DBNull and with text.
    ''' </summary>
    Private Sub UpdateSelectedPersonInfo()
        Dim SelectedRow = TryCast(MainPagePropertys.DGFlexi.SelectedItem, DataRowView)
        If SelectedRow Is Nothing Then Exit Sub

        Dim PersonName As String = GetRowText(SelectedRow, "Nach u Vorname")
        Dim AvailableHolidays As String = GetRowText(SelectedRow, "RestUrlaub")

        TeBloInfo_Name.Text = "Name: " & PersonName
        TeBloInfo_UAkt.Text = AvailableHolidays & " Tage"

        SetOvertimeInfo(SelectedRow("Rest"))
    End Sub

    ''' <summary>
    ''' Returns an empty string for a missing row, a column the table lacks, or a null/DBNull value;
    ''' otherwise the value as trimmed text.
    ''' </summary>
    Private Shared Function GetRowText(row As DataRowView, columnName As String) As String
        If row Is Nothing OrElse Not row.Row.Table.Columns.Contains(columnName) Then
            Return ""
        End If

        Dim value = row(columnName)
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Unreadable values show "– Std." in light blue. The sign is written separately from the
    ''' absolute value, so -3.5 becomes "- 3.5 Std." in red (with the current culture's decimal
    ''' separator) and 2 becomes "+ 2 Std." in green.
    ''' </summary>
    Private Sub SetOvertimeInfo(value As Object)
        Dim OvertimeValue As Double

        If Not TryGetDouble(value, OvertimeValue) Then
            TeBloInfo_ÜAkt.Text = "– Std."
            TeBloInfo_ÜAkt.Foreground = Default_Blue_Light
            Exit Sub
        End If

        ' Rounding comes before the sign test, so tiny residues count as zero: -0.004 rounds to
        ' -0, which is neither above nor below zero and shows "0 Std.". With AwayFromZero, 0.125
        ' becomes 0.13 rather than 0.12.
        OvertimeValue = Math.Round(OvertimeValue, 2, MidpointRounding.AwayFromZero)

        ' "0.##" prints at most two decimals and drops trailing zeros, e.g. 2.50 shows as "2.5".
        Dim Text As String = Math.Abs(OvertimeValue).ToString("0.##", CultureInfo.CurrentCulture)

        If OvertimeValue > 0 Then
            TeBloInfo_ÜAkt.Text = "+ " & Text & " Std."
            TeBloInfo_ÜAkt.Foreground = Default_Green
        ElseIf OvertimeValue < 0 Then
            TeBloInfo_ÜAkt.Text = "- " & Text & " Std."
            TeBloInfo_ÜAkt.Foreground = Default_Red
        Else
            TeBloInfo_ÜAkt.Text = "0 Std."
            TeBloInfo_ÜAkt.Foreground = Default_Blue_Light
        End If
    End Sub

    Private Shared Function TryGetDouble(value As Object, ByRef result As Double) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False

        If TypeOf value Is String Then
            Dim Text As String = CType(value, String).Trim()

            Return Double.TryParse(Text, NumberStyles.Any, CultureInfo.CurrentCulture, result) OrElse
               Double.TryParse(Text, NumberStyles.Any, CultureInfo.InvariantCulture, result)
        End If

        Try
            result = Convert.ToDouble(value, CultureInfo.CurrentCulture)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The header is a two-row grid of 25 px each: row 0 holds the "Urlaub" group title spanning
    ''' columns 1–5 and the "Überstunden" title spanning 7–11, and row 1 holds the column captions.
    ''' Group icons are passed as Nothing, so only the coloured circle appears.
    ''' </summary>
    Private Function CreateSaldoHeader() As Border
        Dim SaldoHeader As New Border With {
           .Margin = New Thickness(0, -5, 0, 0),
           .Padding = New Thickness(10, 0, 10, 0),
           .Background = Brushes.Transparent,
           .HorizontalAlignment = HorizontalAlignment.Stretch}

        Dim Content As New Grid With {
           .Height = 50,
           .HorizontalAlignment = HorizontalAlignment.Stretch,
           .VerticalAlignment = VerticalAlignment.Center,
           .ClipToBounds = True}

        AddSaldoColumns(Content)

        Content.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(25)})
        Content.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(25)})

        ' A separator in column 0, aligned right, divides the month column from the vacation
        ' block; the one in column 6 sits centred in the narrow gap column between the two blocks.
        AddSectionSeparator(Content, 0, True)
        AddHeaderGroup(Content, "Urlaub", Nothing, Default_SlateGray, Default_Blue_Dark, 1, 5)

        AddSectionSeparator(Content, 6, False)
        AddHeaderGroup(Content, "Überstunden", Nothing, Default_SlateGray, Default_Blue_Light, 7, 5)

        ' These column indexes must match the AddValueCell and diff-block columns used in
        ' LoadMonthDetails: 0 month, 1–4 vacation values, 5 vacation change, 7–10 overtime values,
        ' 11 overtime change.
        AddHeaderText(Content, "Monat", 0)
        AddHeaderText(Content, "Vormonat", 1)
        AddHeaderText(Content, "Anspruch", 2)
        AddHeaderText(Content, "Genommen", 3)
        AddHeaderText(Content, "Rest", 4)
        AddHeaderText(Content, "zum Vormonat", 5)
        AddHeaderText(Content, "Vormonat", 7)
        AddHeaderText(Content, "Zugang", 8)
        AddHeaderText(Content, "Abgang", 9)
        AddHeaderText(Content, "Rest", 10)
        AddHeaderText(Content, "zum Vormonat", 11)

        SaldoHeader.Child = Content

        Return SaldoHeader
    End Function

    ''' <summary>
    ''' Twelve columns: a fixed 105 px month column, star-sized value columns, 96 px change columns
    ''' (5 and 11) and an 18 px gap (6). Header and month rows both call this method, so with equal
    ''' available width their columns line up; changing a width here moves both.
    ''' </summary>
    Private Sub AddSaldoColumns(target As Grid)
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(105)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(96)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(18)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        target.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(96)})
    End Sub

    ''' <summary>
    ''' Places a centred, clipped icon-and-title group in row 0 over columnSpan columns from column.
    ''' The 14 px image sits inside a 12 px circle; with no icon source only the coloured circle is
    ''' drawn.
    ''' </summary>
    Private Sub AddHeaderGroup(target As Grid, title As String, iconSource As ImageSource, foreground As Brush,
           iconBackground As Brush, column As Integer, columnSpan As Integer)
        Dim Group As New StackPanel With {
           .Orientation = Orientation.Horizontal,
           .HorizontalAlignment = HorizontalAlignment.Center,
           .VerticalAlignment = VerticalAlignment.Center,
           .ClipToBounds = True}

        Dim IconCircle As New Border With {
           .Width = 12,
           .Height = 12,
           .CornerRadius = New CornerRadius(12),
           .Background = iconBackground,
           .Margin = New Thickness(0, 0, 7, 0)}

        IconCircle.Child = New Image With {
          .Source = iconSource,
          .Width = 14,
          .Height = 14,
          .Opacity = 0.95,
          .Stretch = Stretch.Uniform}
        Group.Children.Add(IconCircle)
        Group.Children.Add(New TextBlock With {
        .Text = title,
        .FontSize = 13,
        .FontWeight = FontWeights.SemiBold,
        .Foreground = foreground,
        .VerticalAlignment = VerticalAlignment.Center,
          .TextTrimming = TextTrimming.CharacterEllipsis,
          .TextWrapping = TextWrapping.NoWrap})

        Grid.SetColumn(Group, column)
        Grid.SetColumnSpan(Group, columnSpan)
        Grid.SetRow(Group, 0)
        target.Children.Add(Group)
    End Sub

    ''' <summary>
    ''' Captions go into row 1; the month caption in column 0 is left-aligned, all others are
    ''' centred to sit above their centred values.
    ''' </summary>
    Private Sub AddHeaderText(target As Grid, text As String, column As Integer)
        Dim Header As New TextBlock With {
            .Text = text,
            .FontSize = 11,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = Default_SlateGray,
            .VerticalAlignment = VerticalAlignment.Center,
            .HorizontalAlignment = If(column = 0, HorizontalAlignment.Left, HorizontalAlignment.Center),
            .TextAlignment = If(column = 0, TextAlignment.Left, TextAlignment.Center),
            .TextTrimming = TextTrimming.CharacterEllipsis,
            .TextWrapping = TextWrapping.NoWrap,
            .ClipToBounds = True
        }
        Grid.SetColumn(Header, column)
        Grid.SetRow(Header, 1)
        target.Children.Add(Header)
    End Sub

    ''' <summary>
    ''' The month cell is its own two-column grid, with 23 px for the calendar icon and the rest for
    ''' the month name, which is trimmed with an ellipsis when too narrow; it always lands in column
    ''' 0 of the target.
    ''' </summary>
    Private Sub AddMonthCell(target As Grid, monthName As String)
        Dim MonthBox As New Grid With {
            .VerticalAlignment = VerticalAlignment.Center,
            .ClipToBounds = True}

        MonthBox.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(23)})
        MonthBox.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})

        Dim Icon As New Image With {
            .Source = CalendarIconSource,
            .Width = 15,
            .Height = 15,
            .HorizontalAlignment = HorizontalAlignment.Left,
            .VerticalAlignment = VerticalAlignment.Center,
            .Stretch = Stretch.Uniform}

        Grid.SetColumn(Icon, 0)
        MonthBox.Children.Add(Icon)

        Dim Caption As New TextBlock With {
            .Text = monthName,
            .FontSize = 11,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = Default_Black,
            .VerticalAlignment = VerticalAlignment.Center,
            .TextTrimming = TextTrimming.CharacterEllipsis,
            .TextWrapping = TextWrapping.NoWrap,
            .ClipToBounds = True}

        Grid.SetColumn(Caption, 1)
        MonthBox.Children.Add(Caption)

        Grid.SetColumn(MonthBox, 0)
        target.Children.Add(MonthBox)
    End Sub

    ''' <summary>
    ''' Returns the created TextBlock so the caller can attach a tooltip to it. No row is set, so
    ''' the cell uses row 0, which is the only row in a month grid.
    ''' </summary>
    Private Function AddValueCell(target As Grid, text As String, column As Integer) As TextBlock
        Dim Value As New TextBlock With {
            .Text = text,
            .FontSize = 11,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = Default_Black,
            .VerticalAlignment = VerticalAlignment.Center,
            .HorizontalAlignment = HorizontalAlignment.Stretch,
            .TextAlignment = TextAlignment.Center,
            .TextTrimming = TextTrimming.CharacterEllipsis,
            .TextWrapping = TextWrapping.NoWrap,
            .ClipToBounds = True
        }
        Grid.SetColumn(Value, column)
        target.Children.Add(Value)

        Return Value
    End Function

    ''' <summary>
    ''' With alignRight the line hugs the column's right edge with an 8 px gap; otherwise it is
    ''' centred with 8 px on each side. The row span of 2 fits the two-row header; in a single-row
    ''' month grid WPF clamps it to the one row.
    ''' </summary>
    Private Sub AddSectionSeparator(target As Grid, column As Integer, Optional alignRight As Boolean = False)
        Dim Separator As New Border With {
           .Width = 1,
           .Margin = If(alignRight, New Thickness(0, 0, 8, 0), New Thickness(8, 0, 8, 0)),
           .Background = Default_SlateGray,
           .Opacity = 0.14,
           .HorizontalAlignment = If(alignRight, HorizontalAlignment.Right, HorizontalAlignment.Center),
           .VerticalAlignment = VerticalAlignment.Stretch}

        Grid.SetColumn(Separator, column)
        Grid.SetRowSpan(Separator, 2)
        target.Children.Add(Separator)
    End Sub

    ''' <summary>
    ''' Prefixes the pack URI scheme, so the path must be a resource path within this application.
    ''' OnLoad caching decodes the image fully at EndInit, and Freeze makes the bitmap immutable and
    ''' shareable. Since the callers are shared field initialisers, a bad path fails the first time
    ''' the type is used.
    ''' </summary>
    Private Shared Function LoadFrozenImageSource(path As String) As ImageSource
        Dim FullPath As String = "pack://application:,,," & path

        Dim Source As New BitmapImage()
        Source.BeginInit()
        Source.UriSource = New Uri(FullPath, UriKind.Absolute)
        Source.CacheOption = BitmapCacheOption.OnLoad
        Source.EndInit()
        Source.Freeze()

        Return Source
    End Function

    ''' <summary>
    ''' Builds a caption/value pair; the fixed caption width makes values of stacked lines start at
    ''' the same x position. Without valueBrush the value uses the caption's slate grey.
    ''' </summary>
    Private Sub AddSaldoLine(parent As StackPanel, caption As String, value As String, captionWidth As Double, Optional valueBrush As Brush = Nothing)
        Dim Line As New StackPanel With {.Orientation = Orientation.Horizontal}
        Line.Children.Add(New TextBlock With {
           .Text = caption,
           .Width = captionWidth,
           .FontSize = 11,
           .FontWeight = FontWeights.SemiBold,
           .Foreground = Default_SlateGray})
        Line.Children.Add(New TextBlock With {
           .Text = value,
           .FontSize = 11,
           .FontWeight = FontWeights.SemiBold,
           .Foreground = If(valueBrush, Default_SlateGray)})
        parent.Children.Add(Line)
    End Sub

    ''' <summary>
    ''' Nothing is attached when showToolTip is False. Otherwise each target gets its own freshly
    ''' built tooltip tree, since a WPF element can have only one parent. The show delay comes from
    ''' the resource "Main_ToolTipShowDelay", which FindResource requires to exist.
    ''' </summary>
    Private Sub SetZusatzkontoToolTip(target As FrameworkElement, row As DataRow, monthName As String, showToolTip As Boolean)
        If showToolTip Then
            target.ToolTip = CreateZusatzkontoToolTip(row, monthName)
            target.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
        End If
    End Sub

    ''' <summary>
    ''' True as soon as any row has a parseable, non-zero value in any of the four Zusatzkonto
    ''' columns; columns absent from the table are skipped, and a null or empty table gives False.
    ''' The result covers the whole table, so either every month row gets Zusatzkonto tooltips or
    ''' none does.
    ''' </summary>
    Private Shared Function HasZusatzkontoValues(table As DataTable) As Boolean
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return False

        Dim ColumnNames As String() = {
        "Zugang_Zusatzkonto",
        "Abgang_Zusatzkonto",
        "Rest_Zusatzkonto",
        "Lfd_Zusatzkonto"}

        For Each Row As DataRow In table.Rows
            For Each ColumnName As String In ColumnNames
                If Not table.Columns.Contains(ColumnName) Then Continue For

                Dim Value As Double
                If TryGetDouble(Row(ColumnName), Value) AndAlso Value <> 0 Then Return True
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' The header shows a dot, the title and "month year" using lngActYear, followed by a divider
    ''' line and four value lines. The row is indexed by the Zusatzkonto column names directly, so
    ''' it must come from the saldo query that selects them.
    ''' </summary>
    Private Function CreateZusatzkontoToolTip(row As DataRow, monthName As String) As FrameworkElement
        Dim Content As New StackPanel With {
           .Margin = New Thickness(2)}

        Dim Header As New Grid With {
           .Margin = New Thickness(0, 0, 0, 5)}

        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})

        Dim Icon As New Border With {
           .Width = 9,
           .Height = 9,
           .CornerRadius = New CornerRadius(9),
           .Margin = New Thickness(0, 0, 7, 0),
           .Background = Default_Blue_Light,
           .VerticalAlignment = VerticalAlignment.Center}
        Grid.SetColumn(Icon, 0)
        Header.Children.Add(Icon)

        Dim Title As New TextBlock With {
        .Text = "Zusatzkonto",
        .FontSize = 13,
        .FontWeight = FontWeights.SemiBold,
          .Foreground = Default_Black,
          .VerticalAlignment = VerticalAlignment.Center}

        Grid.SetColumn(Title, 1)
        Header.Children.Add(Title)

        Dim Zeitraum As New TextBlock With {
        .Text = monthName & " " & lngActYear,
        .Margin = New Thickness(15, 0, 0, 0),
        .FontSize = 13,
        .FontWeight = FontWeights.SemiBold,
        .Foreground = Default_SlateGray,
        .VerticalAlignment = VerticalAlignment.Center}

        Grid.SetColumn(Zeitraum, 2)
        Header.Children.Add(Zeitraum)

        Content.Children.Add(Header)
        Content.Children.Add(New Border With {
     .Height = 1,
     .Margin = New Thickness(0, 0, 0, 5),
     .Background = BorderLine_Gray})

        ' Additions take a "+" and withdrawals a "-" in front of the absolute value. Rest and the
        ' running balance keep their own sign.
        AddZusatzkontoLine(Content, "Zugang", FormatZusatzkontoValue(row("Zugang_Zusatzkonto"), "+"), Default_Green)
        AddZusatzkontoLine(Content, "Abgang", FormatZusatzkontoValue(row("Abgang_Zusatzkonto"), "-"), Default_Red)
        AddZusatzkontoLine(Content, "Rest", FormatZusatzkontoValue(row("Rest_Zusatzkonto")), Default_Blue_Light)
        AddZusatzkontoLine(Content, "Laufender Stand", FormatZusatzkontoValue(row("Lfd_Zusatzkonto")), Default_Blue_Dark)

        Return Content
    End Function

    ''' <summary>
    ''' The empty 13 px first column indents the caption under the header's title, past its dot. The
    ''' value sits in an auto-width column on the right, in the accent colour.
    ''' </summary>
    Private Sub AddZusatzkontoLine(parent As StackPanel, caption As String, value As String, accentBrush As Brush)
        Dim Line As New Grid With {
           .Margin = New Thickness(0, 1.5, 0, 1.5)}

        Line.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(13)})
        Line.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        Line.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})

        Dim CaptionBlock As New TextBlock With {
          .Text = caption,
          .TextAlignment = TextAlignment.Left,
          .FontSize = 11,
          .FontWeight = FontWeights.SemiBold,
          .Foreground = Default_SlateGray,
          .VerticalAlignment = VerticalAlignment.Center}
        Grid.SetColumn(CaptionBlock, 1)
        Line.Children.Add(CaptionBlock)

        Dim ValueBlock As New TextBlock With {
          .Text = value,
          .Margin = New Thickness(15, 0, 0, 0),
          .FontSize = 11,
          .FontWeight = FontWeights.SemiBold,
          .Foreground = accentBrush,
          .VerticalAlignment = VerticalAlignment.Center,
          .TextAlignment = TextAlignment.Right}
        Grid.SetColumn(ValueBlock, 2)
        Line.Children.Add(ValueBlock)

        parent.Children.Add(Line)
    End Sub

    ''' <summary>
    ''' Examples: Abgang 2.5 with prefix "-" gives "-2.5 Std.", and a stored -2.5 gives the same,
    ''' because the absolute value is used. Zero never gets a prefix ("0 Std."), Rest -1.25 without
    ''' a prefix stays "-1.25 Std.", and an unreadable value gives "– Std.". Values are rounded to
    ''' two decimals away from zero first.
    ''' </summary>
    Private Shared Function FormatZusatzkontoValue(value As Object, Optional prefix As String = "") As String
        Dim NumericValue As Double
        If Not TryGetDouble(value, NumericValue) Then Return "– Std."

        NumericValue = Math.Round(NumericValue, 2, MidpointRounding.AwayFromZero)

        If NumericValue <> 0 AndAlso prefix <> "" Then _
        Return prefix & Math.Abs(NumericValue).ToString("0.##", CultureInfo.CurrentCulture) & " Std."

        Return NumericValue.ToString("0.##", CultureInfo.CurrentCulture) & " Std."
    End Function

    ''' <summary>
    ''' Formats the change with one decimal ("N1" in the current culture): 1.5 gives "+1.5 Tage" in
    ''' green with ↑, -3 gives "-3.0 Tage" in red with ↓, and 0 gives "±0 Tage" in grey with no
    ''' arrow. The parent is clipped to 92 px so the block fits the 96 px change column; the title
    ''' line is added only when non-empty, and this page passes "".
    ''' </summary>
    Private Sub AddDiffBlock(parent As StackPanel, diff As Double, einheit As String, title As String, decreaseIsGood As Boolean)
        Dim Farbe As Brush
        Dim DifferenzText As String
        Dim Sign As String = ""

        If diff < 0 Then
            DifferenzText = "-" & Math.Abs(diff).ToString("N1") & " " & einheit
            Farbe = Default_Red
            Sign = "↓"
        ElseIf diff > 0 Then
            DifferenzText = "+" & diff.ToString("N1") & " " & einheit
            Farbe = Default_Green
            Sign = "↑"
        Else
            DifferenzText = "±0 " & einheit
            Farbe = Default_SlateGray
        End If

        parent.ClipToBounds = True
        parent.MaxWidth = 92

        Dim DifferenanzLinie As New Grid With {
   .HorizontalAlignment = HorizontalAlignment.Center,
   .VerticalAlignment = VerticalAlignment.Center,
   .MaxWidth = 92,
   .ClipToBounds = True
}

        DifferenanzLinie.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)}) 'Zahl
        DifferenanzLinie.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(18)}) 'Signum

        Dim LblDifferenz As New TextBlock With {
        .Text = DifferenzText,
        .Foreground = Farbe,
        .FontWeight = FontWeights.SemiBold,
        .FontSize = 11,
        .VerticalAlignment = VerticalAlignment.Center,
     .HorizontalAlignment = HorizontalAlignment.Stretch,
     .TextAlignment = TextAlignment.Right, 'schiebt Text zum signum hin
     .TextTrimming = TextTrimming.CharacterEllipsis,
     .TextWrapping = TextWrapping.NoWrap,
     .ClipToBounds = True
     }

        Grid.SetColumn(LblDifferenz, 0)
        DifferenanzLinie.Children.Add(LblDifferenz)

        If Not Sign = "" Then
            Dim SignText As New TextBlock With {
                     .Text = Sign,
        .Foreground = Farbe,
        .FontWeight = FontWeights.SemiBold,
        .FontSize = 16,
        .Margin = New Thickness(5, -1, 0, 0),
             .VerticalAlignment = VerticalAlignment.Center,
                     .HorizontalAlignment = HorizontalAlignment.Left,
             .TextWrapping = TextWrapping.NoWrap,
             .ClipToBounds = True
                }

            Grid.SetColumn(SignText, 1)
            DifferenanzLinie.Children.Add(SignText)
        End If

        parent.Children.Add(DifferenanzLinie)

        If Not title = "" Then parent.Children.Add(New TextBlock With {
         .Text = title,
      .Foreground = Default_SlateGray,
      .FontSize = 11,
         .HorizontalAlignment = HorizontalAlignment.Right,
      .TextTrimming = TextTrimming.CharacterEllipsis,
      .TextWrapping = TextWrapping.NoWrap,
      .ClipToBounds = True
            })
    End Sub

    ''' <summary>
    ''' Both charts read the same month table: "Month" supplies the x labels, "UrlaubRest" and
    ''' "ÜStdRest" the y values.
    ''' </summary>
    Private Sub SetStatistikFromTable(dt As DataTable)
        SetLineChartFromTable(Chart_Urlaub, AxisX_Urlaub, AxisY_Urlaub, dt, "Month", "UrlaubRest", "Urlaub Rest", "Tage", Default_Blue_Dark)
        SetLineChartFromTable(Chart_Ueberstunden, AxisX_Ueberstunden, AxisY_Ueberstunden, dt, "Month", "ÜStdRest", "Überstunden Rest", "Std.", Default_Blue_Light)
    End Sub

    ''' <summary>
    ''' Series and labels are cleared first, so a previous person's data never stays behind a hidden
    ''' chart. A null or empty table, or one whose values are all zero, collapses the chart.
    ''' Example: values -12 and 30 give an absolute maximum of 30, a step of 10 and a y-axis
    ''' starting at -12; with only positive values the axis starts at 0.
    ''' </summary>
    Private Sub SetLineChartFromTable(chart As CartesianChart, axisX As Axis, axisY As Axis, dt As DataTable, xColumn As String, yColumn As String,
               title As String, einheit As String, stroke As Brush)
        chart.Series = Nothing
        axisX.Labels = Nothing

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            chart.Visibility = Visibility.Collapsed
            Exit Sub
        End If

        Dim values As New ChartValues(Of Double)
        Dim labels As New List(Of String)

        For Each dr As DataRow In dt.Rows
            Dim monatNummer As Integer = 0

            ' A failed parse leaves 0, which falls outside 1–12, so the raw column text becomes
            ' the label instead of a German month abbreviation.
            Integer.TryParse(Convert.ToString(dr(xColumn)), monatNummer)

            If monatNummer >= 1 AndAlso monatNummer <= 12 Then
                labels.Add(CultureInfo.GetCultureInfo("de-DE").DateTimeFormat.GetAbbreviatedMonthName(monatNummer))
            Else
                labels.Add(Convert.ToString(dr(xColumn)))
            End If

            Dim y As Double = 0
            ' DBNull and text that does not parse in the current culture both plot as 0, since
            ' TryParse sets its output to 0 on failure.
            If dr(yColumn) IsNot DBNull.Value Then
                Double.TryParse(Convert.ToString(dr(yColumn)), y)
            End If

            values.Add(y)
        Next

        If Not values.Any(Function(x) x <> 0) Then
            chart.Visibility = Visibility.Collapsed
            Exit Sub
        End If

        axisX.Labels = labels

        Dim minValue As Double = values.Min()
        Dim maxValue As Double = values.Max()
        Dim absMax As Double = Math.Max(Math.Abs(minValue), Math.Abs(maxValue))

        Dim step_ As Double = GetNiceStep(absMax)
        axisY.MinValue = Math.Min(0, minValue)
        axisY.Separator.Step = step_
        axisY.LabelFormatter = Function(v) v.ToString("N0") & " " & einheit

        chart.Series = New SeriesCollection From {
      New LineSeries With {
         .Title = title,
         .Values = values,
         .Stroke = stroke,
         .StrokeThickness = 2,
         .Fill = Brushes.Transparent,
         .PointGeometrySize = 7,
         .DataLabels = False,
         .LineSmoothness = 0.35
      }
  }

        chart.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Chooses a grid step from the largest absolute value: up to 5 → 1, 10 → 2, 25 → 5, 50 → 10,
    ''' 100 → 20, 250 → 50, 500 → 100. Above that the step is a fifth of the value rounded up to
    ''' whole hundreds: 1234 / 5 = 246.8, ceiling of 2.468 is 3, so the step is 300 and the axis has
    ''' about four steps.
    ''' </summary>
    Private Function GetNiceStep(maxValue As Double) As Double
        If maxValue <= 5 Then Return 1
        If maxValue <= 10 Then Return 2
        If maxValue <= 25 Then Return 5
        If maxValue <= 50 Then Return 10
        If maxValue <= 100 Then Return 20
        If maxValue <= 250 Then Return 50
        If maxValue <= 500 Then Return 100

        Return Math.Ceiling(maxValue / 5 / 100) * 100
    End Function


    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map

    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()

    End Sub

    ''' <summary>
    ''' Opens the own-note function for this page's database object.
    ''' </summary>
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub
    Private Sub LoadKorrekturen()
        SP_Korrekturen.Children.Clear()

        Dim CarrySP As New StackPanel With {.HorizontalAlignment = HorizontalAlignment.Stretch}
        Dim NonCarrySP As New StackPanel With {.HorizontalAlignment = HorizontalAlignment.Stretch}

        strSQL = "SELECT ÜID,ÜStd,UTage,Bemerkung,isAutoUebernahme,[User],Timestamp FROM dbo.tblÜberstundenVorjahr
        WHERE [Name]=@Name AND Year=@Year AND ClientID=@ClientID
        ORDER BY isAutoUebernahme DESC, Timestamp"

        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm = New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLComm.Parameters.Add("@Name", SqlDbType.NVarChar).Value = MainPagePropertys.strActID
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                Using reader As SqlDataReader = SQLComm.ExecuteReader
                    While reader.Read
                        ' The reader value is converted to Long implicitly; ÜID later travels in
                        ' the menu item tags.
                        Dim lngÜID As Long = reader("ÜID")

                        Dim boolIsCarryOver As Boolean = False
                        ' A NULL flag counts as a manual correction, so the entry stays editable.
                        If Not IsDBNull(reader("isAutoUebernahme")) Then boolIsCarryOver = CBool(reader("isAutoUebernahme"))

                        Dim dblUTage As Double = cyneren.base.Functions.Nz(reader("UTage"), 0)
                        Dim dblÜStd As Double = cyneren.base.Functions.Nz(reader("ÜStd"), 0)
                        Dim strBemerkung As String = cyneren.base.Functions.Nz(reader("Bemerkung"), "")
                        Dim strUser As String = cyneren.base.Functions.Nz(reader("User"), "")

                        Dim strTimestamp As String = ""
                        If Not IsDBNull(reader("Timestamp")) Then
                            ' A missing timestamp stays empty, and BuildKorrekturDetailText then
                            ' leaves it out of the detail line.
                            strTimestamp = CDate(reader("Timestamp")).ToString("dd.MM.yyyy")
                        End If

                        Dim CardBorder = CreateKorrekturCard(dblUTage, dblÜStd, strTimestamp, strUser, strBemerkung, boolIsCarryOver, lngÜID)

                        If boolIsCarryOver Then
                            CarrySP.Children.Add(CardBorder)
                        Else
                            NonCarrySP.Children.Add(CardBorder)
                        End If
                    End While
                End Using
            End Using
        End Using

        If CarrySP.Children.Count > 0 Then
            ' Arithmetic binds tighter than &, so the title names lngActYear minus one, the year
            ' the balances were carried over from.
            SP_Korrekturen.Children.Add(CreateKorrekturGroup("Jahresübertrag aus " & lngActYear - 1, CarrySP, False))
        End If

        If NonCarrySP.Children.Count > 0 Then
            ' Top spacing is added only when the carry-over group is already in the panel, keeping
            ' the first group flush with the top.
            SP_Korrekturen.Children.Add(CreateKorrekturGroup("Manuelle Korrekturen", NonCarrySP, SP_Korrekturen.Children.Count > 0))
        End If

        ' The no-data placeholder appears only when neither group received a card.
        If SP_Korrekturen.Children.Count = 0 Then UC_NoData_Korrekturen.Visibility = Visibility.Visible Else UC_NoData_Korrekturen.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' A header row holds the title, a thin line filling the middle star column, and the entry
    ''' count: one child shows "1 Eintrag", three show "3 Einträge".
    ''' </summary>
    Private Function CreateKorrekturGroup(title As String, content As StackPanel, addTopSpacing As Boolean) As StackPanel
        Dim Wrapper As New StackPanel With {
               .Margin = New Thickness(0, If(addTopSpacing, 12, 0), 0, 0),
               .HorizontalAlignment = HorizontalAlignment.Stretch}

        Dim Header As New Grid With {
               .Height = 28,
               .Margin = New Thickness(3, 0, 3, 2),
               .HorizontalAlignment = HorizontalAlignment.Stretch}

        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        Header.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})

        Dim TitleBlock As New TextBlock With {
               .Text = title,
               .FontWeight = FontWeights.SemiBold,
               .FontSize = 13,
               .Foreground = Default_Black,
               .VerticalAlignment = VerticalAlignment.Center}

        Grid.SetColumn(TitleBlock, 0)
        Header.Children.Add(TitleBlock)

        Dim Separator As New Border With {
               .Height = 1,
               .Margin = New Thickness(12, 0, 12, 0),
               .Background = BorderLine_GrayLight,
               .VerticalAlignment = VerticalAlignment.Center}

        Grid.SetColumn(Separator, 1)
        Header.Children.Add(Separator)

        Dim CountText As String =
              If(content.Children.Count = 1, "1 Eintrag", content.Children.Count & " Einträge")

        Dim CountBlock As New TextBlock With {
               .Text = CountText,
               .FontSize = 11,
               .Foreground = Default_SlateGray,
               .VerticalAlignment = VerticalAlignment.Center}

        Grid.SetColumn(CountBlock, 2)
        Header.Children.Add(CountBlock)
        Wrapper.Children.Add(Header)
        Wrapper.Children.Add(content)

        Return Wrapper
    End Function

    ''' <summary>
    ''' One 28 px row with four columns: details (2.2*), vacation (1*), overtime (1.1*) and 34 px
    ''' for the action menu. Carry-over cards get a purple indicator stripe, no third separator, a
    ''' hidden menu and no hover effect; manual cards get a yellow stripe and an editable menu.
    ''' </summary>
    Private Function CreateKorrekturCard(urlaubTage As Double, überstunden As Double, timestamp As String, userName As String, bemerkung As String, isAutoÜbernahme As Boolean, ÜID As Long) As Border
        Dim Card As New Border With {
                             .Background = Brushes.White,
                             .CornerRadius = New CornerRadius(2.5),
                             .Margin = New Thickness(0, 1.5, 0, 1.5),
                             .BorderThickness = New Thickness(1),
                             .BorderBrush = BorderLine_GrayLight,
                             .ClipToBounds = False}

        Dim Content As New Grid With {
        .Margin = New Thickness(10, 2, 5, 2),
         .ClipToBounds = False
        }

        Content.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(28)})

        Content.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(2.2, GridUnitType.Star)})
        Content.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        Content.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1.1, GridUnitType.Star)})
        Content.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(34)})

        ' The detail text is also the tooltip, so text cut off by the ellipsis can still be read
        ' in full.
        Dim DetailText As String = BuildKorrekturDetailText(timestamp, userName, bemerkung)

        Dim LblDetails As New TextBlock With {
               .Text = DetailText,
               .ToolTip = DetailText,
               .Margin = New Thickness(0, 0, 12, 0),
               .VerticalAlignment = VerticalAlignment.Center,
               .FontWeight = FontWeights.Normal,
               .FontSize = 11,
               .Foreground = Default_SlateGray,
               .TextWrapping = TextWrapping.NoWrap,
               .TextTrimming = TextTrimming.CharacterEllipsis}

        Grid.SetColumn(LblDetails, 0)
        Content.Children.Add(LblDetails)

        Dim UrlaubValue As StackPanel = CreateKorrekturValue("Urlaub: ", urlaubTage, "Tage", Default_Blue_Dark)
        UrlaubValue.Margin = New Thickness(12, 0, 5, 0)
        Grid.SetColumn(UrlaubValue, 1)
        Content.Children.Add(UrlaubValue)

        Dim ÜberstundenValue As StackPanel = CreateKorrekturValue("Überstunden: ", überstunden, "Std.", Default_Blue_Light)
        ÜberstundenValue.Margin = New Thickness(12, 0, 5, 0)
        Grid.SetColumn(ÜberstundenValue, 2)
        Content.Children.Add(ÜberstundenValue)

        Dim SepUrlaub = New Border With {.Width = 1,
        .Margin = New Thickness(0, 5, 0, 5),
        .VerticalAlignment = VerticalAlignment.Stretch,
        .HorizontalAlignment = HorizontalAlignment.Left,
        .Background = BorderLine_GrayLight}
        Grid.SetColumn(SepUrlaub, 1)
        Content.Children.Add(SepUrlaub)

        Dim SepÜStd = New Border With {.Width = 1,
        .Margin = New Thickness(0, 5, 0, 5),
        .VerticalAlignment = VerticalAlignment.Stretch,
        .HorizontalAlignment = HorizontalAlignment.Left,
        .Background = BorderLine_GrayLight}
        Grid.SetColumn(SepÜStd, 2)
        Content.Children.Add(SepÜStd)

        If isAutoÜbernahme = False Then
            Dim SepBottom = New Border With {.Width = 1,
        .Margin = New Thickness(0, 5, 0, 5),
        .VerticalAlignment = VerticalAlignment.Stretch,
        .HorizontalAlignment = HorizontalAlignment.Left,
        .Background = BorderLine_GrayLight}
            Grid.SetColumn(SepBottom, 3)
            Content.Children.Add(SepBottom)
        End If

        ' Hidden rather than collapsed on carry-over cards, so the 34 px column keeps the same
        ' layout on both card kinds.
        Dim DDB_Ops As New MahApps.Metro.Controls.DropDownButton With {
            .Content = " . . . ",
            .Foreground = Default_SlateGray,
            .FontWeight = FontWeights.SemiBold,
            .FontSize = 13,
            .Margin = New Thickness(5, 0, 0, 0),
            .Background = Brushes.Transparent,
            .BorderThickness = New Thickness(0),
            .VerticalContentAlignment = VerticalAlignment.Center,
            .ArrowVisibility = Visibility.Collapsed,
            .ArrowMouseOverBrush = Default_Blue,
            .ArrowPressedBrush = Default_Blue,
            .ArrowBrush = Default_SlateGray,
            .HorizontalAlignment = HorizontalAlignment.Right,
            .VerticalAlignment = VerticalAlignment.Center,
            .Cursor = Cursors.Hand,
            .Visibility = If(isAutoÜbernahme = True, Visibility.Hidden, Visibility.Visible)}

        ' Each menu item carries the correction's ÜID in Tag; the click handlers read it back from
        ' the sender.
        Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit"), .Tag = ÜID}
        DDB_Ops.Items.Add(MI_Edit)
        AddHandler MI_Edit.Click, AddressOf MI_Korrektur_Edit_Click

        Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete"), .Tag = ÜID}
        DDB_Ops.Items.Add(MI_Delete)
        AddHandler MI_Delete.Click, AddressOf MI_Korrektur_Delete_Click

        Grid.SetColumn(DDB_Ops, 3)
        ' The menu and the stripe get high Z indexes so they draw above the value panels and
        ' separators sharing their cells.
        Panel.SetZIndex(DDB_Ops, 11)
        Content.Children.Add(DDB_Ops)

        ' The -10 left and -2 vertical margins cancel the content grid's own margins, so the 3 px
        ' stripe sits on the card's left edge over its full height.
        Dim BorderAutoÜbernahmeIndikator As New Border With {.Background = If(isAutoÜbernahme, Default_Lila, Default_Yellow_Dark), .Width = 3,
       .CornerRadius = New CornerRadius(2.5, 0, 0, 2.5),
       .HorizontalAlignment = HorizontalAlignment.Left,
       .Margin = New Thickness(-10, -2, 0, -2)}
        Grid.SetRow(BorderAutoÜbernahmeIndikator, 0)
        Grid.SetColumn(BorderAutoÜbernahmeIndikator, 0)
        Panel.SetZIndex(BorderAutoÜbernahmeIndikator, 10)
        Content.Children.Add(BorderAutoÜbernahmeIndikator)
        Card.Child = Content

        If isAutoÜbernahme = False Then AddKorrekturMouseOverEffect(Card)

        Return Card
    End Function

    ''' <summary>
    ''' Gives the card its own animatable brush, because the initial Brushes.White is frozen and
    ''' cannot be animated. Each BeginAnimation replaces the running one; because both animations
    ''' have fixed From values, leaving during the fade-in jumps to the light blue before fading
    ''' back to white.
    ''' </summary>
    Private Sub AddKorrekturMouseOverEffect(card As Border)
        Dim AnimatedBrush As New SolidColorBrush(Color_White)
        Dim HoverIn As New ColorAnimation With {.Duration = TimeSpan.FromSeconds(0.1), .From = Color_White, .To = Color_Default_Blue_Light3}
        Dim HoverOut As New ColorAnimation With {.Duration = TimeSpan.FromSeconds(0.15), .From = Color_Default_Blue_Light3, .To = Color_White}


        card.Background = AnimatedBrush

        AddHandler card.MouseEnter, Sub()
                                        AnimatedBrush.BeginAnimation(SolidColorBrush.ColorProperty, HoverIn)
                                    End Sub

        AddHandler card.MouseLeave, Sub()
                                        AnimatedBrush.BeginAnimation(SolidColorBrush.ColorProperty, HoverOut)
                                    End Sub
    End Sub

    ''' <summary>
    ''' Builds a horizontal panel: coloured dot, caption, signed value and arrow. Example: -1.5 days
    ''' gives "-1,5 Tage" (German culture) in red with ↓; zero shows "±0 Tage" in grey without an
    ''' arrow.
    ''' </summary>
    Private Function CreateKorrekturValue(caption As String, value As Double, unit As String, dotBrush As Brush) As StackPanel
        Dim DifferenzText As String
        Dim Farbe As Brush
        Dim Sign As String = ""

        If value < 0 Then
            DifferenzText = "-" & FormatSaldoNumber(Math.Abs(value)) & " " & unit
            Farbe = Default_Red
            Sign = "↓"
        ElseIf value > 0 Then
            DifferenzText = "+" & FormatSaldoNumber(value) & " " & unit
            Farbe = Default_Green
            Sign = "↑"
        Else
            DifferenzText = "±0 " & unit
            Farbe = Default_SlateGray
        End If

        Dim Result As New StackPanel With {
    .Orientation = Orientation.Horizontal,
    .VerticalAlignment = VerticalAlignment.Center,
    .ClipToBounds = True}

        Result.Children.Add(New Border With {
    .Height = 10,
    .Width = 10,
    .Margin = New Thickness(0, 0, 5, 0),
    .Background = dotBrush,
    .CornerRadius = New CornerRadius(10)})

        Result.Children.Add(New TextBlock With {
    .Text = caption,
               .VerticalAlignment = VerticalAlignment.Center,
    .FontWeight = FontWeights.Normal,
                .FontSize = 11,
    .Foreground = Default_Black,
                .TextTrimming = TextTrimming.CharacterEllipsis
            })

        Result.Children.Add(New TextBlock With {
    .Text = DifferenzText,
               .VerticalAlignment = VerticalAlignment.Center,
    .FontWeight = FontWeights.SemiBold,
                .FontSize = 11,
    .Foreground = Farbe,
                .TextTrimming = TextTrimming.CharacterEllipsis
            })

        If Not Sign = "" Then
            Result.Children.Add(New TextBlock With {
        .Text = Sign,
               .VerticalAlignment = VerticalAlignment.Center,
        .FontWeight = FontWeights.SemiBold,
        .FontSize = 13,
         .Foreground = Farbe,
        .Margin = New Thickness(5, -1, 0, 0)
            })
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Joins the non-empty trimmed timestamp and user name with the remark using " | ". An empty
    ''' remark becomes "Keine Bemerkungen", so the text is never empty: with no timestamp and no
    ''' user it is only that phrase.
    ''' </summary>
    Private Function BuildKorrekturDetailText(timestamp As String, userName As String, bemerkung As String) As String
        Dim Parts As New List(Of String)

        If Not timestamp.Trim = "" Then Parts.Add(timestamp.Trim)
        If Not userName.Trim = "" Then Parts.Add(userName.Trim)

        If bemerkung.Trim = "" Then
            Parts.Add("Keine Bemerkungen")
        Else
            Parts.Add(bemerkung.Trim)
        End If

        Return String.Join(" | ", Parts)
    End Function

    ''' <summary>
    ''' Formats with two decimals and trims trailing zeros and then a trailing comma, matching a
    ''' comma decimal separator as in German culture. Examples: 2.5 → "2,50" → "2,5"; 10 → "10,00" →
    ''' "10," → "10", where trimming stops at the comma and so keeps the zero of 10.
    ''' </summary>
    Private Function FormatSaldoNumber(value As Double) As String
        Return value.ToString("N2").TrimEnd("0"c).TrimEnd(","c)
    End Function

    Private Sub btnRestore_Click(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub MI_Korrektur_Edit_Click(sender As Object, e As RoutedEventArgs)
        Dim MI = TryCast(sender, MenuItem)
        If MI Is Nothing Then Exit Sub

        ' The Tag holds the ÜID set in CreateKorrekturCard; it must be stored before the input
        ' window opens so that page can fetch it through GetÜID.
        lngActÜID = MI.Tag
        LoadInputWindow(New SubPage_UrlaubÜberstunden, False)

        LoadStatistik()
        LoadKorrekturen()

    End Sub
    Public Function GetÜID() As Long
        Return lngActÜID
    End Function
    ''' <summary>
    ''' It reads the version without incrementing it, so it never makes a running month load drop
    ''' its result; only a newer GoSetData can make this result stale.
    ''' </summary>
    Private Async Sub LoadStatistik()
        ' The result is shown only while the same person is selected and no newer month load
        ' has started in the meantime.
        Dim LoadVersion As Integer = _monthDetailsLoadVersion
        ' The person ID is captured before the await so the check afterwards can tell whether the
        ' selection moved on during the query.
        Dim PersID As Long = MainPagePropertys.lngActID
        Dim dt = Await GetSaldoMonatsstandAsync(PersID)
        If LoadVersion = _monthDetailsLoadVersion AndAlso PersID = MainPagePropertys.lngActID Then SetStatistikFromTable(dt)
    End Sub

    ''' <summary>
    ''' The await resumes on the calling UI context, since only the inner query uses
    ''' ConfigureAwait(False), so building controls afterwards is allowed. Rows are collected in a
    ''' detached panel, and SP_Details is swapped in one step at the end; a stale version leaves the
    ''' previous month table in place.
    ''' </summary>
    Private Async Function LoadMonthDetails(loadVersion As Integer) As Task
        Dim dt As DataTable = Await GetSaldoMonatsstandAsync(MainPagePropertys.lngActID)

        If loadVersion = _monthDetailsLoadVersion Then
            SetStatistikFromTable(dt)

            Dim ShowZusatzkonto As Boolean = HasZusatzkontoValues(dt)

            Dim MonthList As New StackPanel With {
                .Margin = New Thickness(0),
                .HorizontalAlignment = HorizontalAlignment.Stretch}

            Dim MonthTable As New Border With {
                .Margin = New Thickness(0, 0, 0, 0),
                .Padding = New Thickness(6, 0, 6, 0),
                .CornerRadius = New CornerRadius(2.5),
                .BorderThickness = New Thickness(1),
                .BorderBrush = Brushes.Transparent,
                .Background = Brushes.Transparent,
                .HorizontalAlignment = HorizontalAlignment.Stretch}

            MonthTable.Child = MonthList

            For Each Row As DataRow In dt.Rows
                Dim MonatNummer As Integer = CInt(Row("Month"))
                ' Only the active year's row for today's month counts as current, so browsing
                ' another year highlights no row.
                Dim IsCurrentMonth As Boolean = lngActYear = Date.Today.Year AndAlso MonatNummer = Date.Today.Month
                Dim MonatName As String = CultureInfo.GetCultureInfo("de-DE").DateTimeFormat.GetMonthName(MonatNummer)

                ' The current month gets a 3 px blue left border with its left padding cut from 10
                ' to 7, so its content stays aligned with the other rows (3 + 7 = 10).
                Dim RowBorder As New Border With {
                    .Margin = New Thickness(0, 1.5, 0, 1.5),
                    .Padding = New Thickness(If(IsCurrentMonth, 7, 10), 0, 10, 0),
                    .CornerRadius = New CornerRadius(2.5),
                    .BorderThickness = New Thickness(If(IsCurrentMonth, 3, 0), 0, 0, 0),
                    .BorderBrush = If(IsCurrentMonth, Default_Blue, BorderLine_GrayLight),
                    .Background = Brushes.White,
                    .HorizontalAlignment = HorizontalAlignment.Stretch,
                    .MinHeight = 32}

                Dim RowGrid As New Grid With {
                    .Height = 32,
                    .HorizontalAlignment = HorizontalAlignment.Stretch,
                    .VerticalAlignment = VerticalAlignment.Center,
                    .ClipToBounds = True}

                AddSaldoColumns(RowGrid)
                AddMonthCell(RowGrid, MonatName)
                AddSectionSeparator(RowGrid, 0, True)

                ' Values are shown as delivered: overtime columns come rounded to two decimals by
                ' the query, vacation columns unrounded.
                AddValueCell(RowGrid, CStr(Row("UrlaubVormonat")) & " Tage", 1)
                AddValueCell(RowGrid, CStr(Row("UrlaubAnspruch")) & " Tage", 2)
                AddValueCell(RowGrid, CStr(Row("UrlaubGenommen")) & " Tage", 3)
                AddValueCell(RowGrid, CStr(Row("UrlaubRest")) & " Tage", 4)

                Dim UrlaubDiff As New StackPanel With {
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center}
                ' The change is the month's remainder minus the previous month's: a previous month
                ' of 20 days and a remainder of 18 give -2, shown as "-2.0 Tage" in red with ↓.
                Dim UrlaubDifferenz As Double = CDbl(Row("UrlaubRest")) - CDbl(Row("UrlaubVormonat"))
                AddDiffBlock(UrlaubDiff, UrlaubDifferenz, "Tage", "", False)
                Grid.SetColumn(UrlaubDiff, 5)
                RowGrid.Children.Add(UrlaubDiff)

                AddSectionSeparator(RowGrid, 6, False)

                ' Each overtime cell and the overtime change block get the Zusatzkonto tooltip for
                ' this month, but only when the whole table has a non-zero Zusatzkonto value.
                SetZusatzkontoToolTip(AddValueCell(RowGrid, CStr(Row("ÜStdVormonat")) & " Std.", 7), Row, MonatName, ShowZusatzkonto)
                SetZusatzkontoToolTip(AddValueCell(RowGrid, CStr(Row("ÜStdZugang")) & " Std.", 8), Row, MonatName, ShowZusatzkonto)
                SetZusatzkontoToolTip(AddValueCell(RowGrid, CStr(Row("ÜStdAbgang")) & " Std.", 9), Row, MonatName, ShowZusatzkonto)
                SetZusatzkontoToolTip(AddValueCell(RowGrid, CStr(Row("ÜStdRest")) & " Std.", 10), Row, MonatName, ShowZusatzkonto)

                Dim UeberstundenDiff As New StackPanel With {
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center}
                Dim UeberstundenDifferenz As Double = CDbl(Row("ÜStdRest")) - CDbl(Row("ÜStdVormonat"))
                AddDiffBlock(UeberstundenDiff, UeberstundenDifferenz, "Std.", "", True)
                SetZusatzkontoToolTip(UeberstundenDiff, Row, MonatName, ShowZusatzkonto)
                Grid.SetColumn(UeberstundenDiff, 11)
                RowGrid.Children.Add(UeberstundenDiff)

                RowBorder.Child = RowGrid
                MonthList.Children.Add(RowBorder)
            Next

            If loadVersion = _monthDetailsLoadVersion Then
                SP_Details.Children.Clear()
                SP_Details.Children.Add(MonthTable)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the month rows of one person for the active client and year, excluding rows marked
    ''' for deletion and the person group "Außer Dienst", ordered by month so table rows and chart
    ''' labels run in calendar order. No match yields an empty table, which empties the month list
    ''' and hides both charts. OPTION (RECOMPILE) makes SQL Server build a fresh plan for each set
    ''' of parameter values.
    ''' </summary>
    Private Async Function GetSaldoMonatsstandAsync(PersID As Long) As Task(Of DataTable)
        Dim dt As New DataTable

            Dim strSQL As String =
"SELECT
    [Month],
    UrlaubVormonat,
    UrlaubAnspruch,
    UrlaubGenommen,
    UrlaubRest,
    ROUND(ÜStdVormonat, 2) AS ÜStdVormonat,
    ROUND(ÜStdZugang, 2) AS ÜStdZugang,
    ROUND(ÜStdAbgang, 2) AS ÜStdAbgang,
    ROUND(ÜStdRest, 2) AS ÜStdRest,
    ROUND(Zugang_Zusatzkonto, 2) AS Zugang_Zusatzkonto,
    ROUND(Abgang_Zusatzkonto, 2) AS Abgang_Zusatzkonto,
    ROUND(Rest_Zusatzkonto, 2) AS Rest_Zusatzkonto,
    ROUND(Lfd_Zusatzkonto, 2) AS Lfd_Zusatzkonto
FROM dbo.vw_Salden_Monatsstand
WHERE ClientID = @ClientID
  AND [Year] = @Year
  AND Personengruppe <> 'Außer Dienst'
  AND Löschen = 0
  AND PersID = @PersID
ORDER BY [Month]
OPTION (RECOMPILE);"

            Using Conn = cyneren.base.SQL.MakeNewSQLConnection(
            strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLComm As New SqlCommand(strSQL, Conn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                SQLComm.Parameters.Add("@PersID", SqlDbType.Int).Value = PersID


                ' ConfigureAwait(False) lets the table load continue off the UI thread; that is
                ' allowed because the DataTable is local and nothing here touches the UI.
                Using reader = Await SQLComm.ExecuteReaderAsync().ConfigureAwait(False)
                    dt.Load(reader)
                End Using
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Shows a message saying the page has no page settings.
    ''' </summary>
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow,
               "Seiteneinstellungen",
               "Für diese Seite gibt es aktuell keine Seiteneinstellungen.",
               "Ok", "", "", "", 0)
    End Sub
    Private Async Sub MI_Korrektur_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim MI = TryCast(sender, MenuItem)
        If MI Is Nothing Then Exit Sub

        ' Deletion runs only when the dialog answers for "Ja", and only for a positive ÜID from
        ' the menu item's tag.
        If Await ShowMessageBox(CurrentWindow, "Manuelle Korrektur löschen", "Soll die manuelle Korrektur nun gelöscht werden?", "Ja", "Nein", "", "", 0) Then
            Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Dim lngÜID As Long = MI.Tag
                If lngÜID > 0 Then cyneren.base.SQL.Delete("tblÜberstundenVorjahr", "ÜID", lngÜID, SQLConn)
            End Using

            ' Both reloads run after a confirmed dialog even when no row was deleted, so the card
            ' list always matches the database afterwards.
            LoadStatistik()
            LoadKorrekturen()
        End If

    End Sub
#End Region

End Class
