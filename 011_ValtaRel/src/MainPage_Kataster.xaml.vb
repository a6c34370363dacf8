Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports DotSpatial.Projections
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports System.Drawing.Printing
Imports MahApps.Metro.Controls
Imports System.Windows.Threading

Partial Public Class MainPage_Kataster
    Inherits Page

    ''' <summary>
    ''' Field initializers run in the constructor, so Me already refers to this page here. Source
    ''' and area start at 0, and "ObjectID" is the key column name the page properties are given.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(0) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "ObjectID", .ObjPage = Me}

    Dim lngActEditKontrollFieldID As Long

    Dim TabItemFlexi_UnderLineType As MahApps.Metro.Controls.UnderlinedType
    ''' <summary>
    ''' A DispatcherTimer raises Tick on the dispatcher of the thread that created it, which is the
    ''' page's UI thread. Its handlers may therefore touch controls directly. It does nothing until
    ''' Start is called.
    ''' </summary>
    Dim TimerGridSplitter As New System.Windows.Threading.DispatcherTimer
    Dim TimerLoadOLExtensions As New System.Windows.Threading.DispatcherTimer
    Dim DTFlexi As DataTable
    Private strActKatastername As String
    Private TxtSearch As TextBox
    Private TxtSearch_Kategorien As TextBox
    ''' <summary>
    ''' ReadOnly only stops the dictionary from being replaced. Its entries can still be added and
    ''' removed at any time.
    ''' </summary>
    Private ReadOnly DicIsActual As New Dictionary(Of Long, List(Of String))
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Private TimerSearchFlexiFields_Kategorien As New System.Windows.Threading.DispatcherTimer
    Private TimerShowGeodatenWithFlexi As New System.Windows.Threading.DispatcherTimer
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    Private DT As DataTable
    Private ReadOnly lstKatasterFields As New List(Of Object)
    Public lstKatasterValues As New List(Of String)

    Public intIDStarts As Integer

    Public boolDontAllowRebuild As Boolean

    Public ActObjectKatasterStandardID As Long
    Public lngErsterfassungKontrollartID As Long
    Private ReadOnly boolCreateFlexiEinträge As Boolean
    Public boolDifferentGeneration As Boolean
    Public boolSaveWithoutFeststellung As Boolean
    Private boolChangeKopfdaten As Boolean

    Public boolUseOwnObjectID As Boolean

    Public lngOwnObject_KontrollFieldID As Long

    Public ObjOwnObjectID As Object

    Public DicCheckChanges As New Dictionary(Of Long, String)

    Public DicKatasterIDFields As New Dictionary(Of Long, String)
    Public DicKatasterKopfdatenFields As New Dictionary(Of String, String)
    Public DicKatasterFieldTitles As New Dictionary(Of String, String)
    Public DicKatasterFieldKategories As New Dictionary(Of String, String)
    Public DicKatasterFieldTypes As New Dictionary(Of Long, Long)

    Dim intControlWidth As Integer = 190

    Private ReadOnly BrdKategorieWidth As Integer = 225

    Private ReadOnly lstBorderOutside As New List(Of Border)

    Public boolShowGroupBoxVertical As Boolean

    Public boolShowOnlyActive As Boolean

    Public boolShowStation As Boolean
    Public boolShowVerwaltungspersonal As Boolean

    Dim txtObjectID As TextBox
    Dim datLetztesKontrolldatum As DatePicker
    Dim datNaechstesKontrolldatum As DatePicker
    Dim cboKontrollart As ComboBox

    Public txtGPSString As TextBox

    Private txtE As TextBox
    Private txtN As TextBox

    Dim lstCategories As New List(Of String)

    Private lstGroupboxes As New List(Of GroupBox)

    Private lstCheckboxesKategorien As New List(Of CheckBox)

    Public lstMerkliste As New List(Of Long)
    Public lstMaßnahmenliste As New List(Of Long)

    ''' <summary>
    ''' This path is built once, when the page is constructed, from strActClientname. That value
    ''' must already be set at that point, or ToLower throws a NullReferenceException. Later changes
    ''' to the client name do not reach this field.
    ''' </summary>
    Private strDownloadFile As String = "https://downloads.example/downloads/offlinemaps/" + strActClientname.ToLower + "/maps.zip"
    ''' <summary>
    ''' The user ID is part of the file name, so users sharing one application folder get separate
    ''' archives. For user 42 the name ends in "Maps_42_.zip". strActApplicationPath is joined with
    ''' no separator, so it must already end with one.
    ''' </summary>
    Private strDestFile As String = strActApplicationPath + "Maps_" & lngActUserID & "_.zip"
    ''' <summary>
    ''' This is fixed at construction from the same application path as the archive, so both sit
    ''' side by side in that folder.
    ''' </summary>
    Private strDestPath As String = strActApplicationPath + "Maps"

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls. Assigning another control to one
    ''' of these fields moves its handlers to the new control and detaches them from the old one.
    ''' </summary>
    Friend WithEvents Grid_Page As Grid
    Friend WithEvents Row_Title As RowDefinition
    Friend WithEvents Row_Flexi As RowDefinition
    Friend WithEvents Col_1 As ColumnDefinition
    Friend WithEvents Col_2 As ColumnDefinition
    Friend WithEvents brdUeberschrift As Border
    Friend WithEvents ImgPage As Image
    Friend WithEvents txtStartmenuUser As TextBlock
    Friend WithEvents SPPageNotch As StackPanel
    Friend WithEvents btnFavorite As Button
    Friend WithEvents DDB_TabletMode As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents lblNormal As Label
    Friend WithEvents lblDeveloper As Label
    Friend WithEvents DDB_Help As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_Help_Notes As MenuItem
    Friend WithEvents MI_Helpcenter As MenuItem
    Friend WithEvents MI_CreateAsStandAlone As MenuItem
    Friend WithEvents btnPageSettings As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnNotchOut As Button
    Friend WithEvents btnNotchIn As Button
    Friend WithEvents btnClosePage As Button
    Friend WithEvents MTC As MahApps.Metro.Controls.MetroAnimatedTabControl
    Friend WithEvents MTI_Kopfdaten As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_ObjectID As UC_TextboxNumbers
    Friend WithEvents UC_ExternObjectID As UC_TextboxNumbers
    Friend WithEvents SP_Objektart As StackPanel
    Friend WithEvents btnEditObjectArtColor As Button
    Friend WithEvents UC_ObjectArt As UC_Combobox
    Friend WithEvents UC_LastVisitDate As UC_DatePicker
    Friend WithEvents UC_NextVisitDate As UC_DatePicker
    Friend WithEvents UC_KontrollartTitle As UC_TextblockTitle
    Friend WithEvents UC_Kontrollart As UC_Combobox
    Friend WithEvents UC_Kontrolleur As UC_Combobox
    Friend WithEvents UC_Abschnitt As UC_Combobox
    Friend WithEvents SP_XY As StackPanel
    Friend WithEvents btnEditLängengrad As Button
    Friend WithEvents UC_Längengrad As UC_TextboxText
    Friend WithEvents btnEditBreitengrad As Button
    Friend WithEvents UC_Breitengrad As UC_TextboxText
    Friend WithEvents SP_GPSString As StackPanel
    Friend WithEvents btnEditGPSString As Button
    Friend WithEvents UC_GPSString As UC_TextboxText
    Friend WithEvents UC_KM_Title As UC_TextblockTitle
    Friend WithEvents UC_KM As UC_TextboxText
    Friend WithEvents UC_E As UC_TextboxText
    Friend WithEvents UC_N As UC_TextboxText
    Friend WithEvents MTI_Kontrolldaten As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SV_Katasterfields As ScrollViewer
    Friend WithEvents SP_NewSaveAbort As StackPanel
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSaveOhneFeststellung As Button
    Friend WithEvents btnAbort As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents DDB As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_CreateAuftrag As MenuItem
    Friend WithEvents SP_Search As StackPanel
    Friend WithEvents UC_Search As UC_TextboxSearch
    Friend WithEvents GrZusatz As Grid
    Friend WithEvents SP_GenerationPanel As StackPanel
    Friend WithEvents btnGeneration_Start As Button
    Friend WithEvents btnGeneration_Previous As Button
    Friend WithEvents TeBloInfo_Generation As TextBlock
    Friend WithEvents btnGeneration_Next As Button
    Friend WithEvents btnGeneration_End As Button
    Friend WithEvents btnGeneration_Verlauf As Button
    Friend WithEvents TeBloInfo_TimestampUser As TextBlock
    Friend WithEvents TeBloInfo_LastVisitDate_Header As TextBlock
    Friend WithEvents TeBloInfo_LastVisitDate As TextBlock
    Friend WithEvents TeBloInfo_NextVisitDate_Header As TextBlock
    Friend WithEvents brdNextVisitDate As Border
    Friend WithEvents TeBloInfo_NextVisitDate As TextBlock
    Friend WithEvents TeBloInfo_Kontrolleur_Header As TextBlock
    Friend WithEvents TeBloInfo_Kontrolleur As TextBlock
    Friend WithEvents TeBloInfo_Kontrollart_Header As TextBlock
    Friend WithEvents TeBloInfo_KontrollArt As TextBlock
    Friend WithEvents TabControl_Flexi As MahApps.Metro.Controls.MetroAnimatedTabControl
    Friend WithEvents mti_Flexi As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents mti_Karte As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents mti_Media As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_Media As UC_Media
    Friend WithEvents mti_Aufträge As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_Aufträge As UC_Aufträge
    Friend WithEvents UCInfoBorder_Massnahmenliste As UC_InfoBorder
    Friend WithEvents mti_Kategorien As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents TabKategorien As UC_TabItemHaeder
    Friend WithEvents UC_Search_Kategorien As UC_TextboxSearch
    Friend WithEvents SP_Kategorien As VirtualizingStackPanel
    Friend WithEvents mti_Statistik As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents FrFavMenu As Frame
    Friend WithEvents mti_Analyse As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents TeBloAnalyseTitle As TextBlock
    Friend WithEvents DDB_Analyse As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_Art As MenuItem
    Friend WithEvents MI_Ort As MenuItem
    Friend WithEvents MI_Kontrollart As MenuItem
    Friend WithEvents MI_Kontrolleur As MenuItem
    Friend WithEvents MI_Generation As MenuItem
    Friend WithEvents SP_Analyse As StackPanel
    Friend WithEvents GrSplit_Horizontal As GridSplitter
    Friend WithEvents GrSplit_Vertical As GridSplitter
    Friend WithEvents brdLoadData As Border
    Friend WithEvents TeBloLoadData As TextBlock

    Private Sub ExecStartUpProcedures()

        ' Each call opens its own connection and disposes it at End Using. No connection outlives
        ' the start-up check.
        Using SQLConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The check runs against the ObjectGeography column of tblObject. There is no Try
            ' block, so any error reaches the caller of ExecStartUpProcedures. The Using block
            ' still closes the connection first.
            cyneren.base.clsGEO.CheckAndReorientGeotypes("tblObject", "ObjectGeography", SQLConnection)
        End Using

    End Sub

End Class
