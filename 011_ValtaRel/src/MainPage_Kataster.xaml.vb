' Holds the state of a page derived from the WPF Page class. That state is the property bundle,
' dispatcher timers, field and category dictionaries, control references and ID lists, which the
' page's other members fill and read. It also holds the download address and the local zip and
' folder paths, all fixed when the page is constructed. The one method opens a SQL connection from
' the application-wide server settings. It passes that connection, with the tblObject table and
' its ObjectGeography column, to a geotype check-and-reorient routine, and disposes the connection
' afterwards.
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
    ''' Built with the page itself as ObjPage, ObjectID as the table ID field, and source and area
    ''' IDs of zero, so anything reading MainPagePropertys can reach back to this page from
    ''' construction on.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(0) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "ObjectID", .ObjPage = Me}

    Dim lngActEditKontrollFieldID As Long

    Dim TabItemFlexi_UnderLineType As MahApps.Metro.Controls.UnderlinedType
    Dim TimerGridSplitter As New System.Windows.Threading.DispatcherTimer
    Dim TimerLoadOLExtensions As New System.Windows.Threading.DispatcherTimer
    Dim DTFlexi As DataTable
    Private strActKatastername As String
    Private TxtSearch As TextBox
    Private TxtSearch_Kategorien As TextBox
    ''' <summary>
    ''' ReadOnly fixes only the dictionary reference, so entries can still be added, changed and
    ''' removed at run time.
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
    ''' Field initializers run when the page is constructed, so the client name must already be set
    ''' by then, because ToLower is called on it. Later changes to the client name do not update
    ''' this string.
    ''' </summary>
    Private strDownloadFile As String = "https://downloads.example/downloads/offlinemaps/" + strActClientname.ToLower + "/maps.zip"
    ''' <summary>
    ''' The parts are joined without a separator, so strActApplicationPath must already end with
    ''' one. For user ID 42 the file is Maps_42_.zip inside that folder, so each user gets a
    ''' separately named archive.
    ''' </summary>
    Private strDestFile As String = strActApplicationPath + "Maps_" & lngActUserID & "_.zip"
    Private strDestPath As String = strActApplicationPath + "Maps"

    Private Sub ExecStartUpProcedures()

        ' The Using block disposes the connection whether the check returns or throws, so the
        ' connection lives only for this single call.
        Using SQLConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            cyneren.base.clsGEO.CheckAndReorientGeotypes("tblObject", "ObjectGeography", SQLConnection)
        End Using

    End Sub

End Class
