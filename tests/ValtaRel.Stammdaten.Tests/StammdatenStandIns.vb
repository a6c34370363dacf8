' Test-only stand-ins for the 011 names that the files compiled into this project (Mod_Fields, Mod_Save, Mod_PageSettings,
' Mod_Funktionen.Oberflaeche/.Suchfelder/.Protokoll/.MessageBox, the master-data pages) use beyond them: the input user controls as their own XAML builds them (a

' Grid holding the inner control), the field title (its own XAML), UC_Flexi (the page's grid: its Base.db source run on the SQL Server,
' rows as DataRowViews), the other page user controls as plain holders, and the members of Mod_Funktionen and other
' modules (state the tests set; windows, menus and animations do nothing). MsgBox texts go to Meldungen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Every brush starts as a new SolidColorBrush with no colour assigned, so code that reads a theme
''' brush always gets a usable brush instead of Nothing. The Color properties below are structures
''' left at their default, with all channels zero.
''' </summary>
Public Class clsThememanager
    Public Shared Property White As New SolidColorBrush
    Public Shared Property Default_Red As New SolidColorBrush
    Public Shared Property Default_Red_Light1 As New SolidColorBrush
    Public Shared Property Default_Blue As New SolidColorBrush
    Public Shared Property Default_SlateGray As New SolidColorBrush
    Public Shared Property Default_WhiteSmoke As New SolidColorBrush
    Public Shared Property Default_SlateGray_Light As New SolidColorBrush
    Public Shared Property Default_Black As New SolidColorBrush
    Public Shared Property Default_Green As New SolidColorBrush
    Public Shared Property Default_Yellow_Dark2 As New SolidColorBrush
    Public Shared Property Default_Yellow_Light As New SolidColorBrush
    Public Shared Property Default_Yellow As New SolidColorBrush
    Public Shared Property Default_SlateGray_Subtitle As New SolidColorBrush
    Public Shared Property Default_Green_Light1 As New SolidColorBrush
    Public Shared Property Default_Blue_Light As New SolidColorBrush
    Public Shared Property Default_Blue_Light3 As New SolidColorBrush
    Public Shared Property Default_Transparent As New SolidColorBrush
    Public Shared Property BorderLine_GrayLight As New SolidColorBrush
    Public Shared Property Color_Default_Blue_Light As Color
    Public Shared Property Color_Default_Red As Color
    Public Shared Property Color_Default_Green_Light1 As Color
    Public Shared Property Color_Default_Blue_Light3 As Color
    Public Shared Property Color_BorderLine_Gray As Color
End Class

''' <summary>The base of 011's user controls (clsGUIItem).</summary>
Public Class clsGUIItem
    Inherits UserControl
    ''' <summary>
    ''' Starts True on every control, so change checks run unless a page turns them off.
    ''' </summary>
    Public Property UC_CheckChanges As Boolean = True
    ''' <summary>
    ''' Each control owns its own list, which starts empty.
    ''' </summary>
    Public lstBrdToolTips As New List(Of Border)
End Class

''' <summary>An input field as its XAML builds it: Content is a Grid whose first child is the inner control.</summary>
Public MustInherit Class UC_Eingabe
    Inherits clsGUIItem
    ''' <summary>
    ''' Builds the same shape the pages dig into: Content is a Grid whose first child is the inner
    ''' control, which Stammdaten.Eingabe reaches as CType(Feld.Content, Panel).Children(0).
    ''' Stammdaten.Feld then replaces Content with its own Grid holding the control it was given, so
    ''' only that control matters for a field built there.
    ''' </summary>
    Protected Sub New(Inhalt As FrameworkElement)
        Dim g As New Grid
        g.Children.Add(Inhalt)
        Content = g
    End Sub
    Public Property UC_CheckZeichenlaenge As Boolean
    Public Property UC_IntZeichenlaenge As Double
End Class
''' <summary>
''' The field types below differ only in the inner control they pass up: a TextBox for the text,
''' number, currency, time, mail, label and search fields, and a PasswordBox, DatePicker,
''' ToggleSwitch or ComboBox otherwise.
''' </summary>
Public Class UC_TextboxText
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxTextAutosize
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxMail
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxLabel
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxTime
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxNumbers
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxCurrency
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxSearch
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
Public Class UC_TextboxSearchFlexi
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New TextBox)
    End Sub
End Class
''' <summary>
''' PasswordBox has no Text property; its content is in Password, so code reading this field's inner
''' control must use that.
''' </summary>
Public Class UC_TextboxPassword
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New PasswordBox)
    End Sub
End Class
Public Class UC_DatePicker
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New DatePicker)
    End Sub
End Class
''' <summary>
''' The MahApps ToggleSwitch; its on/off state is in IsOn, not in a Text or SelectedDate.
''' </summary>
Public Class UC_ToggleSwitch
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New MahApps.Metro.Controls.ToggleSwitch)
    End Sub
End Class
Public Class UC_Combobox
    Inherits UC_Eingabe
    Public Sub New()
        MyBase.New(New ComboBox)
    End Sub
    ''' <summary>
    ''' Defaults to True, so a combobox accepts only list values unless a page sets it False.
    ''' </summary>
    Public Property UC_OnlyListValues As Boolean = True
    ''' <summary>
    ''' Returns UC_OnlyListValues unchanged; both always agree.
    ''' </summary>
    Public ReadOnly Property UC_OnlyListValues_Value As Boolean
        Get
            Return UC_OnlyListValues
        End Get
    End Property
    Public Property UC_AllowAllValue As Boolean
End Class

''' <summary>The field title: the column ID, caption and the symbols Mod_Fields sets (all collapsed at first).</summary>
Public Class UC_TextblockTitle
    Inherits clsGUIItem
    ''' <summary>Its content from its own XAML (UC_TextblockTitle.xaml), as its InitializeComponent builds it.</summary>
    Public Sub New()
        ' TeBloTitle is never assigned in this class, so UC_Text and TextBoxControl depend on this
        ' XAML load to set it.
        XamlStandIn.Load(Me, "UC_TextblockTitle.xaml")
    End Sub
    Friend TeBloTitle As TextBlock
    Public ReadOnly Property TextBoxControl As TextBlock
        Get
            Return TeBloTitle
        End Get
    End Property
    Public Property UC_Text As String
        Get
            Return TeBloTitle.Text
        End Get
        Set(value As String)
            TeBloTitle.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Stammdaten.Feld sets this to the same ID it uses as the key into DicClsMainBUColumnDetails,
    ''' which links the title to its column details.
    ''' </summary>
    Public Property UC_ColumnID As Long
    Public Property UC_ToolTip As String
    Public Property UC_InfoToolTip As String
    ''' <summary>
    ''' This and the other symbol visibilities below start Collapsed; a symbol shows only when a
    ''' page sets it to Visible.
    ''' </summary>
    Public Property UC_IsAllowNullVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsEditableVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsLockVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsInfoVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsAutoHochzählenVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsAllowLock As Boolean
    Public Property UC_EditTag As String
    Public boolLockActivated As Boolean
End Class

''' <summary>
''' The page's grid: BuildGrid runs the page's tblFlexiSource row (Base.db) with the placeholders filled as UC_Flexi does
''' and shows its rows (DataRowViews) in DGMain, selecting the row of the given ID; strSource is what SetFields reads.
''' </summary>
Public Class UC_Flexi
    Inherits UserControl
    ''' <summary>
    ''' Read-only, so the same DataGrid instance lives as long as the control; GetDGMain and GetDT
    ''' always look at this one.
    ''' </summary>
    Public ReadOnly DGMain As New DataGrid
    ''' <summary>
    ''' Empty until BuildGrid runs; afterwards it holds the filled SQL that GetActFlexiSource hands
    ''' out.
    ''' </summary>
    Public strSource As String = ""
    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function
    Public Function GetDT() As DataTable
        ' TryCast gives Nothing while ItemsSource is not a DataTable, for example before the first
        ' BuildGrid.
        Return TryCast(DGMain.ItemsSource, DataTable)
    End Function
    Public Function GetActFlexiSource() As String
        Return strSource
    End Function
    ''' <summary>
    ''' Uses only SourceID and the two focus arguments; Modul, DBObjectID and the rest are accepted
    ''' and ignored. It opens its own connection from the strAct* settings that Stammdaten.Verbinden
    ''' sets, rather than the connection a test holds.
    ''' </summary>
    Public Sub BuildGrid(Modul As String, SourceID As Long, DBObjectID As Long, Optional boolShowLoading As Boolean = True, Optional FocusIDAfterBuild As Long = -1,
                         Optional FocusIndexAfterBuild As Long = -1, Optional SourceZusatzID As Long = 0, Optional SetSortOldSort As Boolean = False)
        strSource = Quelle(SourceID)
        Dim dt As New DataTable
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using da As New SqlClient.SqlDataAdapter(strSource, conn)
                da.Fill(dt)
            End Using
        End Using
        ' Clears the selection before swapping ItemsSource, so no index from the previous rows
        ' carries over to the new ones.
        DGMain.SelectedIndex = -1
        DGMain.ItemsSource = dt
        ' The default of -1 means no focus. When both are given, the ID is applied first and the
        ' index then overrides it: FocusIDAfterBuild 12 with FocusIndexAfterBuild 0 ends with row
        ' 0 selected.
        If FocusIDAfterBuild >= 0 Then SetFocusonID(FocusIDAfterBuild)
        If FocusIndexAfterBuild >= 0 Then DGMain.SelectedIndex = FocusIndexAfterBuild

    End Sub
    Public Sub SetFocusonID(ID As Long, Optional i As Integer = 0, Optional s As String = "", Optional b As Boolean = False)
        ' The key column comes from the page registered under lngActDBObjectID, read late-bound
        ' because DicMainPages holds Object; the indexer throws KeyNotFoundException when no page
        ' is registered for that ID.
        Dim IDField As String = DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField
        Dim dv = CType(DGMain.Items, DataView)
        ' Scans every row and does not stop at a match, so with duplicate IDs the last one wins;
        ' with no match the selection stays as it was (-1 right after BuildGrid).
        For r = 0 To dv.Count - 1
            If CLng(dv(r)(IDField)) = ID Then DGMain.SelectedIndex = r
        Next
    End Sub
    ''' <summary>The page's tblFlexiSource row with @ClientID/@Year/@UserID/@DBObjectID filled.</summary>
    Public Shared Function Quelle(SourceID As Long, Optional Geloeschte As Boolean = False) As String
        Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase)
            lite.Open()
            ' Geloeschte chooses the DeletedSource column instead of Source, as Stammdaten.Tabelle
            ' does.
            Using cmd As New SQLiteCommand("SELECT " & If(Geloeschte, "DeletedSource", "Source") & " FROM tblFlexiSource WHERE FlexiSourceID = @ID", lite)
                cmd.Parameters.AddWithValue("@ID", SourceID)
                Dim s = CStr(cmd.ExecuteScalar())
                ' This is a plain text substitution, not SQL parameters. "WHERE ClientID=@ClientID
                ' AND Year=@Year" becomes "WHERE ClientID=5 AND Year=2026". Any longer name that
                ' begins with one of these placeholders is cut as well: "@YearFrom" turns into
                ' "2026From".
                s = Replace(Replace(s, "@ClientID", lngActClientID), "@Year", lngActYear)
                Return Replace(Replace(s, "@UserID", lngActUserID), "@DBObjectID", lngActDBObjectID)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' This and the refresh members below do nothing. The grid keeps the rows of the last BuildGrid
    ''' until BuildGrid runs again, even after a save.
    ''' </summary>
    Public Sub RefreshUCFlexi()
    End Sub
    Public Sub ReloadMerkliste()
    End Sub
    Public Sub SearchAndGetAutoFilter()
    End Sub
    Public Sub RefreshDataTable(IDField As String, ID As Long, SourceSQL As String, dt As DataTable, boolNew As Boolean, Conn As Object, Filter As Object)
    End Sub
    Public Sub ResizeDatagridColumns()
    End Sub
End Class

' the pages' other user controls: what the compiled code calls on them
Public Class UC_Map
    Inherits UserControl
    ''' <summary>
    ''' Starts True on every map.
    ''' </summary>
    Public boolDontMakeView As Boolean = True
    Public Sub ShowGeodatenWithFlexi(a As String, b As Object, c As String)
    End Sub
    ''' <summary>
    ''' Returns a finished task, so an Await on it continues at once with Nothing as the result.
    ''' </summary>
    Public Function GeocodeAddressAsync(a As String) As Task(Of Object)
        Return Task.FromResult(Of Object)(Nothing)
    End Function
    ''' <summary>
    ''' Always returns an empty string, whatever it is given.
    ''' </summary>
    Public Function CreateGeoType(p As Object) As String
        Return ""
    End Function
End Class
Public Class UC_Media
    Inherits UserControl
    ''' <summary>
    ''' Does nothing; no media are searched or shown.
    ''' </summary>
    Public Sub SearchMedia(lngAreaID As Long, Optional lngID As Long = 0, Optional strID As String = "", Optional TabControl As Object = Nothing, Optional Dokumentenmanagement As Boolean = False, Optional ShowFavMenu As Boolean = True, Optional ShowAdd As Boolean = True)

    End Sub
End Class
Public Class UC_FavoritePicture
    Inherits UserControl
    Public Sub SetImage(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_ElementNotAssigned
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_SubTitle As String
End Class
Public Class UC_TabItemHaeder
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_Counter As String
    Public Property UC_SymbolForecolor As Object
    Public Property UC_TitleForecolor As Object
    Public Property UC_FontWeight As FontWeights
    Public Property UC_ShowWarning As Visibility
End Class
Public Class UC_ElementAssigned
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_SubTitle As String
    Public Property UC_IsEditDDBVisibility As Visibility
    Public Property UC_ShowMouseOverEffect As Boolean
    Public Property UC_ElementBackground As Object
    Public Property UC_IsImageVisibility As Visibility
    Public Property UC_ImageSource As String
    Public Property UC_ImageHeight As Double
    Public Property UC_IsBorderVisibility As Visibility
    ''' <summary>
    ''' These read-only properties each create their own control along with the element, so callers
    ''' can add children or items without checking for Nothing.
    ''' </summary>
    Public ReadOnly Property ObjDDB As New ItemsControl
    Public ReadOnly Property TeBloSubTitleRight As New TextBlock
    Public ReadOnly Property GrObjects_Right As New Grid
    Public Property UC_BorderThickness As Thickness
    Public Property UC_IDOpen As Long
    Public Property UC_IDOpenDataID As Object
    Public Property UC_DDBEditText As String
    ' the e-invoice import's rows: status text on the right, GrObjects with the messages, DDB menu
    Public UC_SubBorderRightText As String
    Public UC_IsLeftHinweisBorderVisibility, UC_SubBorderRightVisible As Visibility
    Public UC_SubBorderRightWidth As Double
    Public UC_SubBorderRightBackcolor, UC_SubBorderRightForeground, UC_LeftHinweisBorderBackground As Object
    Public ReadOnly Property GrObjects As New Grid
    Public ReadOnly Property DDB As New ContextMenu
    Public Event MouseLeftButtonUp As EventHandler
End Class
Public Class UC_Statistik_Series
    Inherits UserControl
    Public Sub SetStatistik(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_FahrzeugeUndGeraete_Reparaturen
    Inherits UserControl
    ''' <summary>
    ''' Plain string fields that the pages fill; nothing reads them here.
    ''' </summary>
    Public UC_Datum, UC_Menge, UC_Beschreibung, UC_Reparaturbeschreibung, UC_Kosten, UC_Title, UC_SubTitle As String
End Class
Public Class UC_ElementTable
    Inherits UserControl
    Public UC_Title_Col1, UC_Title_Col2, UC_Title_Col3, UC_Title_Col4, UC_Title_Col5 As String
    ''' <summary>
    ''' One TextBlock per column, each created with the control.
    ''' </summary>
    Public ReadOnly TeBlo_Col1 As New TextBlock, TeBlo_Col2 As New TextBlock, TeBlo_Col3 As New TextBlock, TeBlo_Col4 As New TextBlock, TeBlo_Col5 As New TextBlock

End Class
''' <summary>
''' An empty Page type; only its type and a new instance are needed.
''' </summary>
Public Class SubPage_FahrzeugeUndGeraete_Anbau : Inherits Page : End Class
Public Class UC_Aufträge
    Inherits UserControl
    Public Sub SearchAuftraege(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_FlexiMini

    Inherits UserControl
End Class
Public Class UC_InfoBorder

    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_InfoToolTip As String
    Public Property UC_ColorShema As Object
    Public Property UC_TitleMargin As Thickness
End Class
Public Class UC_Preishistorie
    Inherits UserControl
    Public Sub SetPreishistorie(ParamArray a() As Object)
    End Sub
End Class
''' <summary>The main window's parts that the pages reach (status line, notes menu).</summary>
Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow
    ''' <summary>
    ''' Each part is a fresh control placed in no visual tree, so a page can set the status text or
    ''' visibility without anything being shown.
    ''' </summary>
    Public BrdStatusInfo As New Border, ImgStatusInfo As New Image, TeBloStatusInfo As New TextBlock, btnCloseStatusInfo As New Button, MI_OpenNotice As New MenuItem
    Public TabControl_Main As New TabControl
End Class
Public Class Page_CheckAndShowMassenänderung : Inherits Page : End Class
Public Class SubPage_Personaldaten_Wegegeld : Inherits Page : End Class
''' <summary>
''' OpenPersonalplaner accepts any arguments and does nothing.
''' </summary>
Public Class ClsDynamicFunctions
    Public Sub OpenPersonalplaner(ParamArray a() As Object)
    End Sub
End Class

Partial Public Module Mod_Funktionen
    ''' <summary>
    ''' The connection settings: Stammdaten.Verbinden fills them, and UC_Flexi.BuildGrid and
    ''' UC_Flexi.Quelle read them. A setting nothing assigns stays Nothing.
    ''' </summary>
    Public strActSQLiteDatabase, strActServer, strActDatabase, strActSQLUser, strActSQLPassword, strActModul, strActUsername As String
    Public strActOpenArgs As String = "", strActApplicationTitle As String = "", strActEditControl As String = ""
    ' As 011's: the program's folder with its closing separator (the test host gives it without).
    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"

    Public lngActUserID, lngActDBObjectID, lngActClientID, lngActSourceID, lngActUserClientAccessID, lngActSourceZusatzID As Long
    ''' <summary>
    ''' Set to the current year when the module starts; Stammdaten.Verbinden overwrites it with
    ''' Jahr.
    ''' </summary>
    Public lngActYear As Long = Now.Year
    Public dblActZoomValue As Double = 1
    ''' <summary>
    ''' Keyed by column ID; Stammdaten.Feld writes one entry per field it builds, replacing any
    ''' earlier entry with the same ID.
    ''' </summary>
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public DicSubPages As New Dictionary(Of Long, Object)
    ''' <summary>
    ''' Stammdaten.Seite clears this before each page is built, so entries from an earlier page do
    ''' not leak into the next.
    ''' </summary>
    Public DicPageUCs As New Dictionary(Of Long, List(Of UserControl))
    Public boolAllowWriteHistory, boolLockRefreshDG, boolAdminMode, boolSingleMode, boolSaveGridSplitterPositions As Boolean
    Public CurrentWindow As Object
    ''' <summary>
    ''' Created when the module first initialises. As a WPF object it belongs to the dispatcher of
    ''' the thread that first touches the module.
    ''' </summary>
    Public MainWindow_Global As New MainWindow
    Public Page_Portal_Global As Object
    Public lstAllMenus As New List(Of Object)
    Public Sl_Zoom As Object
    Public boolTerminal As Boolean, boolLogUser_Parameter As Boolean = True
    Public strActApplicationLogPath As String = IO.Path.GetTempPath(), strActVersionsNumber As String = "", strActFrontendPath As String = ""
    Public DicOld_Color, DicOld_SolidColorBrush As New Dictionary(Of String, String)
    Public strActClientname As String = ""
    Public DT_UrlaubUeberstunden As DataTable
    ''' <summary>As 011's (Mod_Funktionen.Einstellungen.vb): the open argument, else "0" ("" for a string ID).</summary>
    Public Function GetJumpToID(Optional StringID As Boolean = False) As String
        ' "" (or Nothing, since Len gives 0 for both) returns "0", or "" when StringID is True;
        ' "42" returns "42" either way.
        Return If(Len(strActOpenArgs) > 0, strActOpenArgs, If(StringID, "", "0"))
    End Function
    ''' <summary>011's (Mod_Funktionen.FlexiListen.vb) puts the column's grid caption into the message; here the message as given.</summary>
    Public Function CheckAndOptimizeMessageText(SourceID As Long, Column As String, Message As String) As String
        ' SourceID and Column are ignored, so messages keep their raw column names.
        Return Message
    End Function



    ''' <summary>The answers the message dialogs give, in turn (True: the first button); empty: True.</summary>
    Public Antworten As New Queue(Of Boolean)
    ''' <summary>The texts the message dialogs and MsgBox showed.</summary>
    Public Meldungen As New List(Of String)

    ''' <summary>MsgBox of 011 (before Microsoft.VisualBasic's, which would wait for a click): its text.</summary>
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        ' Always answers Ok whatever Buttons asks for, and never reads Antworten. A caller that
        ' checks for Yes after a Yes/No question therefore takes its not-Yes branch.
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>The input windows (Page_CheckAndShowMassenänderung ...): their answer, the first button.</summary>
    Public Function LoadInputWindow(Page As Object, Optional b As Boolean = False) As List(Of String)
        ' A new list on each call, so a caller may change it. Page and b are ignored.
        Return New List(Of String) From {"1"}
    End Function

    ''' <summary>
    ''' Copies nothing and returns a finished task, so an Await continues at once.
    ''' </summary>
    Public Function CopyMedia(AreaID As Long, lngOldID As Long, lngNewID As Long, Conn_SQL As SqlClient.SqlConnection) As Task
        Return Task.CompletedTask
    End Function
    ''' <summary>
    ''' This and the window, menu and favourite members below have no effect.
    ''' </summary>
    Public Sub SetLoadingMainWindow(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 0, Optional a As Boolean = False, Optional b As Double = 0, Optional c As Boolean = True)
    End Sub
    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 0, Optional a As Boolean = False)
    End Sub
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
    Public Sub RefreshPageData(Optional RefreshComboboxen As Boolean = True, Optional RefreshFlexi As Boolean = True, Optional RefreshSpecial As Boolean = False)
    End Sub
    Public Sub MakeFunction(ParamArray a() As Object)
    End Sub
    Public Sub SetDDB_OwnNotes(ParamArray a() As Object)
    End Sub
    Public Sub RemoveTabItem(Optional sender As Object = Nothing, Optional e As RoutedEventArgs = Nothing)
    End Sub
    Public Sub OpenHelpcenter(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub CreateAsStandAlone(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub LoadChangeLog(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub FavContextClick(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub SetFavoriteStar(ParamArray a() As Object)
    End Sub
    ''' <summary>
    ''' Always 0, whatever it is given.
    ''' </summary>
    Public Function GetActMenuID(ParamArray a() As Object) As Long
        Return 0
    End Function
    Public Sub ShowLoading_Page(Show As Boolean, LoadingObject As Object)
    End Sub
    ''' <summary>The modules the user may open beyond the page (011: tblUserObjectAccess); the tests grant them here.</summary>
    Public ModulZugriff As New HashSet(Of Long)
    ''' <summary>
    ''' Only IDs added to ModulZugriff pass, and an empty set denies every module. Stammdaten.Seite
    ''' does not clear the set, so grants stay for later tests in the same process.
    ''' </summary>
    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        Return ModulZugriff.Contains(DBObjectID)
    End Function
    ''' <summary>011's (Mod_Funktionen.FlexiListen.vb) fills the country list of the e-invoice terms; not used here.</summary>
    Public Sub SetLänderkennung(cbo As ComboBox, SQLConn As SqlClient.SqlConnection)
    End Sub
    ''' <summary>
    ''' Returns the ID unchanged.
    ''' </summary>
    Public Function GetDinobObjectID(DBObjectID As Long) As Long

        Return DBObjectID
    End Function
    Public Sub RefreshSingleFlexiColumn()


    End Sub
    ''' <summary>
    ''' CDec and Format both follow the current culture, which Stammdaten.Verbinden sets to de-DE:
    ''' "1234,5" gives 1234.5 and then "1.234,50". Text that is not a number makes CDec throw.
    ''' </summary>
    Public Function GetDeziNumber(Value As String) As String
        Return Format(CDec(Value), "#,##0.00")
    End Function
End Module

Public Module Mod_Ressourcenmanager_Funktionen
    ''' <summary>
    ''' Shared by every caller of the module and starts empty; strType starts as Nothing.
    ''' </summary>
    Public strSQL As String = ""
    Public strType As String
End Module

