' Hosts a Syncfusion data grid inside a WPF user control and prepares it in two stages. On
' Initialized it copies the open arguments and year from shared state, picks a booking filter
' criterion and menu visibility from lngActDBObjectID, checks colours, installs a custom row
' generator, and reads one display setting over a short-lived SQL connection. On Loaded, once the
' grid's visual tree exists, it sizes the stacked header rows, hooks the grid's scroll viewer and
' scrolls the current column into view. Column indexes passed to the grid are offset by the count
' of fixed columns in lstFixColumns.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports System.Windows.Media.Animation
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid.Helpers

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    Dim DicHeaders As New Dictionary(Of Syncfusion.UI.Xaml.Grid.GridTextColumn, String)
    ''' <summary>
    ''' Byte sizes limit these layout values to 0 through 255.
    ''' </summary>
    Dim Sizes_ColFlexWidth As Byte = 40
    Dim Sizes_CellFlexFontSize As Byte = 13
    Dim Sizes_ColHeight As Byte = 25

    ''' <summary>
    ''' Also drives the margins set in UserControl_Initialized: BrdHorizontal2 gets a top margin of
    ''' 40 * 3 - 26 = 94 and SPSearchFields gets 40 + 24 = 64.
    ''' </summary>
    Dim Sizes_ColHeaderHeight As Byte = 40

    ''' <summary>
    ''' Set only for the object IDs handled in UserControl_Initialized; any other ID leaves it
    ''' Nothing.
    ''' </summary>
    Dim strVWBuchungenFilterKriterium As String

    Dim TimerChangeSourceIntervall As Integer = 8000000
    Dim TimerChangeSource As New System.Windows.Threading.DispatcherTimer

    Public DicBuchungen As New Dictionary(Of Long, List(Of String))

    Dim DicDates As New Dictionary(Of Date, List(Of String))


    Dim DicBGColors_Fehlzeiten As New Dictionary(Of String, String)
    Dim DicBGColors_Arbeitszeiten As New Dictionary(Of Long, String)
    Dim DicBGColors_Rahmenarbeitszeiten As New Dictionary(Of Long, String)
    Dim DicBGColors_Schichten As New Dictionary(Of String, String)
    Dim DicBGColors_Anträge As New Dictionary(Of String, String)


    Dim DicFehlzeiten As New Dictionary(Of String, Long)

    Dim DicFireDays As New Dictionary(Of Date, String)
    Dim DicHolidays As New Dictionary(Of Date, String)

    'Dictionary welches die PersNr auf die Geburtstage oder Jubiläen matched um die zu dem Datum bzw. PersonalID bereitgestellten Styles anzuwenden
    Dim DicBirthdays As New Dictionary(Of String, String)
    Dim DicJubilees As New Dictionary(Of String, String)

    Dim DicSpalten As New Dictionary(Of String, Boolean)
    Dim DicColumnWidths As New Dictionary(Of String, Double)


    Dim DicPersonal As New Dictionary(Of String, String)

    Dim DicVisibleTyps As New Dictionary(Of Long, String)

    Dim ActFilteredDataView As System.Data.DataView


    Public Planer_DT_Grid As DataTable
    Public Planer_DT_Grid2 As DataTable
    Public Planer_Source As String


    Dim boolSettings_ShowGeburtstageOrJubilees As Boolean

    ''' <summary>
    ''' FindResource throws when a key cannot be resolved, so every style key below must be
    ''' reachable when the control is constructed.
    ''' </summary>
    Dim Planer_CellStyle_Weekend As Windows.Style = Me.FindResource("Planer_CellStyle_Weekend")
    Dim Planer_CellStyle_Holiday As Windows.Style = Me.FindResource("Planer_CellStyle_Holiday")
    Dim Planer_CellStyle_ActDay As Windows.Style = Me.FindResource("Planer_CellStyle_ActDay")
    Dim Planer_CellStyle_Flex As Windows.Style = Me.FindResource("Planer_CellStyle_Flex")

    Dim Planer_Header_Weekend As Windows.Style = Me.FindResource("Planer_Header_Weekend")
    Dim Planer_Header_Holiday As Windows.Style = Me.FindResource("Planer_Header_Holiday")
    Dim Planer_Header_FirstDayInMonth As Windows.Style = Me.FindResource("Planer_Header_FirstDayInMonth")

    Dim Planer_Header_ActDay As Windows.Style = Me.FindResource("Planer_Header_ActDay")
    Dim Planer_Header_Flex As Windows.Style = Me.FindResource("Planer_Header_Flex")
    Dim Planer_Header_Fix As Windows.Style = Me.FindResource("Planer_Header_Fix")
    Dim Planer_CellStyle_Fix As Windows.Style = Me.FindResource("Planer_CellStyle_Fix")

    Dim Planer_StackedHeader_Holidays As Windows.Style = Me.FindResource("Planer_StackedHeader_Holidays")
    Dim Planer_Header_Selected As Windows.Style = Me.FindResource("Planer_Header_Selected")

    Dim refreshTimer As DispatcherTimer

    Dim strOpenargs As String

    Dim ByteVisibleSpalten As Byte

    Public strCopiedArbeitszeitPersNr As String = ""
    Dim datCopiedArbeitszeitStart As Date
    Dim datCopiedArbeitszeitEnde As Date


    Dim intFixColumnWidths As Integer
    Dim intAllColumnWidths As Integer

    Dim lstFixColumns As New List(Of Object)

    Dim datActSelectedDate As Date
    Dim intActColumnIndex As Integer
    Dim intActRowIndex As Integer

    Dim boolChangeColumnWidths As Boolean
    Dim boolAllowCheckRZ As Boolean = True
    Dim boolOpen As Boolean = False
    Public boolRefresh As Boolean = False


    Dim CTM As ContextMenu

    Dim lstSearchFields As New List(Of Object)
    ''' <summary>
    ''' Field initializers run in declaration order, so Sizes_ColHeaderHeight is already 40 here;
    ''' UserControl_Initialized later replaces this margin.
    ''' </summary>
    Dim SPSearchFields As New StackPanel With {
           .Name = "SPSearchFields",
           .Orientation = Orientation.Horizontal,
           .VerticalAlignment = Windows.VerticalAlignment.Top,
           .Margin = New Thickness(0, Sizes_ColHeaderHeight, 0, 0)
       }

    Dim boolAllowSetInfo As Boolean = True

    Dim strOldSort As String

    Public strOldRowFilter As String

    Dim DGMain_ScrollView As System.Windows.Controls.ScrollViewer

    Public lstInvisibleTypIDs As New List(Of Long)


    Dim boolDontShowOptionalFields As Boolean = False

    Public lngYear As Long
    Public boolLoadAll As Boolean = False

    Dim boolReadOnly As Boolean = False



    Private Sub UserControl_Initialized(sender As Object, e As EventArgs)
        ' Stays True while initialization runs and is reset at the end of this method.
        boolOpen = True

        SetLoading(True, "Daten werden geladen...")

        ' Len returns 0 for both Nothing and an empty string, so in either case the previous
        ' strOpenargs is kept.
        If Len(strActOpenArgs) > 0 Then
            strOpenargs = strActOpenArgs
        End If

        lngYear = lngActYear
        TeBloJahr.Text = lngYear

        SetReadOnly()

        BrdHorizontal2.Margin = New Thickness(0, Sizes_ColHeaderHeight * 3 - 26, 16, 0)

        SPSearchFields.Margin = New Thickness(0, Sizes_ColHeaderHeight + 24, 0, 0)


        ' Each handled ID sets the filter criterion; 121 and 130 also reveal the menu item that
        ' opens the other kind of working time, and only 121 calls SetCheckRZ.
        Select Case lngActDBObjectID
            Case 77
                strVWBuchungenFilterKriterium = "Personalplaner"

            Case 120
                strVWBuchungenFilterKriterium = "Schichtplaner"

            Case 121
                strVWBuchungenFilterKriterium = "Arbeitszeit"
                MI_OpenRahmenarbeitszeiten.Visibility = Windows.Visibility.Visible

                Me.SetCheckRZ()

            Case 122
                strVWBuchungenFilterKriterium = "Anträge"

            Case 101
                strVWBuchungenFilterKriterium = "PZE"

            Case 130
                strVWBuchungenFilterKriterium = "Rahmenzeit"
                MI_OpenArbeitszeiten.Visibility = Windows.Visibility.Visible

        End Select

        CheckEmptyColors()


        DGMain.RowGenerator = New Planer_CalenderRowGenerator(DGMain)
        ' The connection exists only for this one settings read and is disposed when the Using
        ' block ends.
        Using Sqlconnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The value returned by SetSettings is converted implicitly to Boolean.
            boolSettings_ShowGeburtstageOrJubilees = SetSettings("Geburtstag/Jubiläen zeigen", "Geburtstage und Jubiläen werden angezeigt.", "ToggleSwitch", "False", lngActDBObjectID, Sqlconnection)
        End Using

        SetLoading(False, "")

        boolOpen = False
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        SetStackedHeadersHeight()

        ' Must run before the AddHandler below, which reads DGMain_ScrollView.
        FindScrollViewer(Me.DGMain)
        AddHandler Me.DGMain_ScrollView.ScrollChanged, AddressOf OnScrollChanged


        SetStackedHaeder(DGMain, "")


        ' The grid counts fixed columns as well, so they are added to the data column index; with
        ' 3 fixed columns and intActColumnIndex 10, column 13 is scrolled into view.
        ScrollInView(0, intActColumnIndex + lstFixColumns.Count)
    End Sub

    Private Sub ScrollInView(RowIndey As Long, ColumnIndex As Long)
        Dim RowColumnIndex As New Syncfusion.UI.Xaml.ScrollAxis.RowColumnIndex
        RowColumnIndex.RowIndex = RowIndey
        ' The column index is capped at 365 plus the number of fixed columns.
        If ColumnIndex > 365 + lstFixColumns.Count Then ColumnIndex = 365 + lstFixColumns.Count
        RowColumnIndex.ColumnIndex = ColumnIndex
        Me.DGMain.ScrollInView(RowColumnIndex)
    End Sub


    ''' <summary>
    ''' Gives the first stacked header row a height of 20 and every other stacked header row 35;
    ''' these rows take the first indexes of the visual container, so index i matches header row i.
    ''' </summary>
    Private Sub SetStackedHeadersHeight()
        Try
            Dim visualContainer = Syncfusion.UI.Xaml.Grid.Helpers.GridHelper.GetVisualContainer(Me.DGMain)
            ' Before the grid has built its visual container there is nothing to size, so the
            ' method leaves the heights untouched.
            If IsNothing(visualContainer) Then Return

            For i = 0 To DGMain.StackedHeaderRows.Count - 1
                If i = 0 Then
                    visualContainer.RowHeights(i) = 20
                Else
                    visualContainer.RowHeights(i) = 35
                End If
            Next

            ' Forces the container to measure again so the new heights take effect.
            visualContainer.InvalidateMeasure()
        Catch
        End Try
    End Sub

    Private Function CheckAndSetBirthdayOrJubilee(HinweisID As Integer, ColumnName As String, Column As Object, Row As Object, RowItem As Object, Dic As Dictionary(Of String, String)) As String

    End Function


End Class
