' Drives a page for inspection appointments: it prepares the page through shared start-up helpers,
' reads three per-module toggle settings from SQL Server and fills year and branch drop-down
' buttons. Control starts in Page_Initialized, which first rewrites an old status colour and then
' hands the page's controls, refresh timer and jump target to the common page loader. If the
' deleted-vehicles setting is on, the main grid is rebound to a filtered view. The monthly and KM
' sections are loaded on start-up, and the drop-down clicks reload them later, reading the
' selected year and the expander states kept in fields.
#Region "Imports"

Imports System.Net.Http
Imports ClosedXML.Excel
Imports DevExpress.XtraScheduler.Drawing
Imports DocumentFormat.OpenXml.Presentation
Imports DotSpatial.Projections
Imports iTextSharp.text.pdf
Imports LiveCharts
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Microsoft.Xaml.Behaviors.Layout
Imports Syncfusion.Data.Extensions
Imports Syncfusion.SfGrid.WPF
Imports Syncfusion.XlsIO
Imports Syncfusion.Windows.PdfViewer
Imports System.Runtime.Remoting.Messaging
Imports System.Text.RegularExpressions
Imports System.Security.Policy
Imports System.Device.Location

Imports MahApps.Metro.IconPacks

Imports System.Math

Imports cyneren.base
Imports System.Data.SQLite
Imports DotSpatial.Data
Imports DevExpress.Pdf.Native
Imports DevExpress.XtraPrinting
Imports OsmSharp.Geo
Imports NetTopologySuite
Imports MySqlX.XDevAPI.Relational
Imports Esri.ArcGISRuntime.Geometry
Imports NetTopologySuite.GeometriesGraph
Imports ClosedXML
Imports DevExpress.XtraExport.Implementation
Imports Esri.ArcGISRuntime.UI
Imports DevExpress.Utils.Extensions
Imports iTextSharp.text
Imports Syncfusion.Windows.Controls
Imports DevExpress.XtraPrinting.Export.Pdf
Imports Syncfusion.XPS
Imports System.Windows.Controls.Primitives
Imports MahApps.Metro.Controls.Flyout
Imports System.Windows.Ink

#End Region

Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

#Region "[Declarations]"

    'Spezial-Properties
    Public Shadows MainPagePropertys As New clsMainPagePropertys(132) With {.lngSourceID = 40, .lngAreaID = 3, .strTableIDField = "PrüfterminID", .ObjPage = Me}

    'Timers
    Private TimerSetData As New Threading.DispatcherTimer With {.Tag = "Start"}

    Private strCheckBeforeSave As String = ""

    Public lngActAuftragsErinnID As Long 'Zum Schließen von offenen Aufträgen
    Public lngActFUGID As Long

    Dim TxtSearch_Jahresübersicht As TextBox
    Private TimerSearch_Jahresübersicht As New Threading.DispatcherTimer

    ''' <summary>
    ''' Selected inspection year. It starts as the current year on initialisation and is replaced by
    ''' the Tag of the year item the user clicks.
    ''' </summary>
    Dim lngActPrüfjahr As Long

    ''' <summary>
    ''' Expander states keyed by name. They are cleared whenever the year changes, so states saved
    ''' for one year are not applied to another.
    ''' </summary>
    Dim lstExpanderExpMode As New Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Public row filter for the main grid. It is "[FZGelöscht] = 0" when the deleted-vehicles
    ''' setting is on and empty otherwise, so other code can reapply or combine it.
    ''' </summary>
    Public SpecialRowFilter As String = ""

    'Einstellungen
    Dim boolSettings_ClosedVergangene As Boolean
    Dim boolSettings_ClosedZukünftige As Boolean

    Dim boolSettings_DontShowDeletedKFZ As Boolean

    'Page-Settings
    Dim pageProperties As Dictionary(Of Integer, List(Of String))

#End Region

#Region "Controls"


#End Region

#Region "Page"

    ''' <summary>
    ''' The order matters: the status colour is updated before anything is loaded, the settings are
    ''' read before the grid filter depends on them, and the loading indicator call comes last.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ExecStartUpProcedures()

        '-------------------------------------------------------------------------------------------------------------------------------
        'Seite-Einstellungen
        '-------------------------------------------------------------------------------------------------------------------------------
        'Page Load
        Dim jumpID As Long = GetJumpToID(False)

        PageLoadStartParameter(MainPagePropertys, Me.txtStartmenuUser, Me.Grid_Page, UC_Flexi, UC_Search.Content.children(0), Me.MTC, Me.TabControl_More, Me.btnClosePage, Me.btnRefresh, Me.btnNotchIn, Me.btnNotchOut, Me.btnFavorite, False, True, TimerSetData, jumpID, DDB_Help, True)

        '-------------------------------------------------------------------------------------------------------------------------------
        'Seite Prüftermin-Übersicht
        '-------------------------------------------------------------------------------------------------------------------------------
        Me.TxtSearch_Jahresübersicht = Me.UC_Search_Jahresübersicht.Content.children(0)
        AddHandler Me.TxtSearch_Jahresübersicht.TextChanged, AddressOf Me.TxtSearch_Jahresübersicht_TextChanged

        Me.lngActPrüfjahr = lngActYear

        SetDDB_Betriebszweig()
        SetDDB_Year()

        'Einstellungen
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Each setting is read with a name, a description, a control type and the default
            ' "False", and the result is stored as a Boolean. All three reads share one
            ' connection, which is disposed at the end of the Using block.
            Me.boolSettings_ClosedVergangene = SetSettings("Vergangene Termine zuklappen", "Vergangene Termine sind nach dem Öffnen des Moduls zugeklappt.", "ToggleSwitch", "False", lngActDBObjectID, SQLConn)
            Me.boolSettings_ClosedZukünftige = SetSettings("Zukünftige Termine zuklappen", "Zukünftige Termine sind nach dem Öffnen des Moduls zugeklappt.", "ToggleSwitch", "False", lngActDBObjectID, SQLConn)
            Me.boolSettings_DontShowDeletedKFZ = SetSettings("Termine von gelöschten Fahrzeugen ausblenden", "Termine von gelöschten Fahrzeugen werden nicht im Flexi angezeigt.", "ToggleSwitch", "False", lngActDBObjectID, SQLConn)
        End Using

        If Me.boolSettings_DontShowDeletedKFZ Then
            ' The grid is bound to the table's DefaultView before the filter is set. Without this,
            ' the grid would keep showing every row, deleted vehicles included.
            Dim dt As DataTable = Me.UC_Flexi.GetDT()
            Dim dv = dt.DefaultView
            Me.UC_Flexi.GetDGMain().ItemsSource = dv
            dv.RowFilter = "[FZGelöscht] = 0"

            Me.SpecialRowFilter = dv.RowFilter

            ' Both the filtered view and the full table are passed in, so the count label can
            ' reflect the filtered rows against the whole set.
            Me.UC_Flexi.SetFlexiLabelAnzahl(dv, dt)
        Else
            Me.SpecialRowFilter = ""
        End If

        LoadElements_Monthly()

        LoadElements_KM()

        ' Registered after the first load so the vehicle list is fetched again every time the
        ' combo box gains focus.
        AddHandler CType(Me.UC_Kennzeichen.Content.children(0), ComboBox).GotFocus, AddressOf CboKennzeichen_GotFocus

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub
    ''' <summary>
    ''' Replaces the colour of the client's 'offen' inspection status with the theme's default
    ''' yellow. Only rows that still hold the literal colour match, so running this on every
    ''' start-up changes nothing after the first run.
    ''' </summary>
    Private Sub ExecStartUpProcedures()

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            SQL.ExecuteSQLString("UPDATE tblFieldValue SET tblFieldValue.secondFieldValue = '" & clsThememanager.Color_Default_Yellow.ToString & "'
            WHERE (((tblFieldValue.[Group])='Prüfstatus') AND ((tblFieldValue.ClientID)=" & lngActClientID & ") AND ((tblFieldValue.FieldValue)='offen') AND ((tblFieldValue.secondFieldValue)='#CCA700'))",
            SQLConn, 0, Nothing)

        End Using

    End Sub
    ''' <summary>
    ''' Fills the inspection-type combo with text built in SQL. For example, alle = 1 gives "Name (1
    ''' Jahr)" and alle = 3 gives "Name (3 Jahre)". The client id is concatenated as a number, and
    ''' the vehicle-and-device combo is filled for the current year.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)

        SetValues.SetComboSource(Me.UC_Prüfart.Content.children(0), "SELECT alle, PrüfID, Intervall,
        CONCAT(Prüfart, ' (', alle, ' ', CASE WHEN alle = 1 THEN 'Jahr' ELSE 'Jahre' END, ')') AS Expr1, ClientID
        FROM tblPrüfarten
        WHERE (ClientID = " & lngActClientID & ")
        ORDER BY Prüfart", "Expr1|Text", "Expr1", "PrüfID", SQLConn)

        SetValues.SetComboSource_FahrzeugeUndGeräte(Me.UC_Kennzeichen.Content.children(0), "KFZ|Text", "KFZ", "Kennzeichen", lngActClientID, SQLConn, lngActYear)

    End Sub

    ''' <summary>
    ''' Refreshes the vehicle list on focus and sets boolAllowChanges to True only while the refill
    ''' runs. Afterwards it sets the flag to False rather than restoring its earlier value.
    ''' </summary>
    Private Sub CboKennzeichen_GotFocus(sender As Object, e As RoutedEventArgs)

        Me.MainPagePropertys.boolAllowChanges = True

        Using sqlConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            SetValues.SetComboSource_FahrzeugeUndGeräte(Me.UC_Kennzeichen.Content.children(0), "KFZ|Text", "KFZ", "Kennzeichen", lngActClientID, sqlConn, lngActYear)

        End Using

        Me.MainPagePropertys.boolAllowChanges = False

    End Sub

    ''' <summary>
    ''' Radio-style selection: all items are unchecked and then the clicked one is checked. The
    ''' label uses the Tag text before the first "|", while the year is the whole Tag converted to
    ''' Long.
    ''' </summary>
    Private Sub DDB_Years_Click(sender As Object, e As RoutedEventArgs)
        For intCounter As Integer = 0 To DDB_Jahre.Items.Count - 1
            DDB_Jahre.Items(intCounter).ischecked = False
        Next
        DDB_Jahre.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "
        sender.ischecked = True

        Me.lngActPrüfjahr = sender.tag

        Me.lstExpanderExpMode.Clear()

        LoadElements_Monthly()
    End Sub
    ''' <summary>
    ''' Same selection pattern as for the year, but it reloads only the monthly section. The chosen
    ''' branch is kept in the drop-down's checked item, not in a field.
    ''' </summary>
    Private Sub DDB_Items_Click(sender As Object, e As RoutedEventArgs)
        For intCounter As Integer = 0 To DDB_Betriebszweig.Items.Count - 1
            DDB_Betriebszweig.Items(intCounter).ischecked = False
        Next
        DDB_Betriebszweig.Content = "Betriebszweig: " & Split(sender.tag, "|")(0) & " "
        sender.ischecked = True

        LoadElements_Monthly()
    End Sub
    ''' <summary>
    ''' The second branch drop-down works like the first but reloads only the KM section, so the two
    ''' sections can be filtered independently.
    ''' </summary>
    Private Sub DDB_ItemsService_Click(sender As Object, e As RoutedEventArgs)
        For intCounter As Integer = 0 To DDB_BetriebszweigService.Items.Count - 1
            DDB_BetriebszweigService.Items(intCounter).ischecked = False
        Next
        DDB_BetriebszweigService.Content = "Betriebszweig: " & Split(sender.tag, "|")(0) & " "
        sender.ischecked = True

        LoadElements_KM()
    End Sub

    Public Sub SetPageSettings()

        LoadPageSettings(strActModul)

    End Sub

    ''' <summary>
    ''' Reacts only when the page becomes visible. e.NewValue is an Object and is converted
    ''' implicitly to Boolean here.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        If e.NewValue Then

            PageVisibleChange_ToVisible(Me.MainPagePropertys)

        End If

    End Sub

#End Region

End Class
