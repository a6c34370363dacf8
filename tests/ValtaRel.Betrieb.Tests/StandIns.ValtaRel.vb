' Test-only stand-ins for the 011 names the compiled operations pages touch beyond their own files: the
' user controls of the pages (the field controls built from their own XAML, the grid running its Base.db source, the
' others plain holders), and the members of Mod_Funktionen and the other page modules that the compiled Mod_Fields.vb
' and Mod_Funktionen.Protokoll.vb leave (state the tests set; dialogs answer "yes" at once).
Imports System.Windows
Imports System.Windows.Controls

''' <summary>The grid of a page: BuildGrid runs the grid source of Base.db (as GetFlexiTableSource gives it) on the
''' SQL Server stand-in and shows its rows, a column for each of the source's tblFlexiColumns headed by its ColumnName (as
''' SetDatagridStyles makes them); SetFocusonID selects the row of an ID (first column), else the first.</summary>
Public Class UC_Flexi
    Inherits UserControl
    ''' <summary>
    ''' Created with the control. BuildGrid clears and refills this same grid, so handlers attached
    ''' to it, such as the page's SelectionChanged handler, survive a rebuild.
    ''' </summary>
    Public DGMain As New DataGrid
    Public strSource As String
    ''' <summary>
    ''' Replaced by each BuildGrid; a table taken from GetDT before a rebuild still holds the old
    ''' rows.
    ''' </summary>
    Private dt As New DataTable
    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function
    Public Function GetDT() As DataTable
        Return dt
    End Function
    ''' <summary>
    ''' Gets the source text from Quelle and fills a new DataTable from SQL Server with it. It then
    ''' resets the grid's selection, items and columns to that table, takes the column headers from
    ''' Base.db, and finally focuses FocusID. If the query throws, the grid keeps its previous rows
    ''' and columns while GetDT already returns the new, empty table.
    ''' </summary>
    Public Sub BuildGrid(Modul As String, SourceID As Long, DBObjectID As Long, Optional a As Boolean = True, Optional FocusID As Long = -1, Optional c As Long = -1, Optional d As Long = 0, Optional e As Boolean = False)
        strSource = Quelle(SourceID, DBObjectID)
        dt = New DataTable
        ' The adapter opens the connection for Fill if it is closed and returns it to that state;
        ' Using disposes adapter and connection even when the query throws.
        Using conn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True), da As New SqlClient.SqlDataAdapter(strSource, conn)
            da.Fill(dt)
        End Using
        ' Selection is cleared before the items, so no selected entry refers to a row that is
        ' gone.
        DGMain.SelectedItems.Clear()
        DGMain.Items.Clear()
        ' Items gets the DataRowViews in the view's order, which is the query's row order.
        ' SetFocusonID searches this list, and ItemsSource is set to the same view.
        DGMain.Items.AddRange(dt.DefaultView.Cast(Of Object))
        DGMain.ItemsSource = dt.DefaultView
        ' Cleared first, so a second BuildGrid does not append the headers again.
        DGMain.Columns.Clear()
        ' Base.db is opened read-only from the application's base directory. The source's columns
        ' come in OrderPosition order, one DataGridColumn per row, with ColumnName as header and
        ' no binding.
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db") & ";Read Only=True"),
              cmd As New System.Data.SQLite.SQLiteCommand("SELECT ColumnName FROM tblFlexiColumns WHERE FlexiSourceID = @id ORDER BY OrderPosition", conn)
            conn.Open()
            cmd.Parameters.AddWithValue("@id", SourceID)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    DGMain.Columns.Add(New DataGridColumn With {.Header = rd.GetString(0)})
                End While
            End Using
        End Using
        ' The default −1 and 0 select nothing; the page start passes no FocusID and does its own
        ' selection afterwards.
        If FocusID > 0 Then SetFocusonID(FocusID)
    End Sub
    ''' <summary>
    ''' Searches Items for the row whose first column, as text, equals ID as text. FindIndex gives
    ''' −1 when no row matches, and Math.Max turns that into 0, the first row: with first columns 7,
    ''' 12 and 30, ID 12 selects index 1 and ID 99 selects index 0. An empty grid keeps its
    ''' selection untouched.
    ''' </summary>
    Public Sub SetFocusonID(ID As Long, Optional i As Integer = 0, Optional s As String = "", Optional b As Boolean = False)
        If DGMain.Items.Count = 0 Then Exit Sub
        DGMain.SelectedIndex = Math.Max(0, DGMain.Items.FindIndex(Function(r) CStr(r(0)) = CStr(ID)))
    End Sub
    ''' <summary>The Source of the tblFlexiSource row in Base.db with @ClientID, @Year, @UserID and @DBObjectID put in.</summary>
    Public Shared Function Quelle(SourceID As Long, DBObjectID As Long) As String
        Dim strSource As String
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db") & ";Read Only=True")
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT Source FROM tblFlexiSource WHERE FlexiSourceID = @id", conn)
                cmd.Parameters.AddWithValue("@id", SourceID)
                strSource = CStr(cmd.ExecuteScalar())
            End Using
        End Using
        ' Plain, case-sensitive text replacement with the numbers written as text, in the order
        ' ClientID, Year, UserID, DBObjectID. With lngActClientID 5, "ClientID=@ClientID" becomes
        ' "ClientID=5".
        strSource = Replace(Replace(strSource, "@ClientID", lngActClientID), "@Year", lngActYear)
        Return Replace(Replace(strSource, "@UserID", lngActUserID), "@DBObjectID", DBObjectID)
    End Function
    ''' <summary>
    ''' This and the members below to the class's end have empty bodies or return an empty string,
    ''' so the grid's refresh, reload and filter calls from page code leave the table as it is.
    ''' </summary>
    Public Sub ReloadMerkliste()
    End Sub
    Public Sub RefreshUCFlexi()
    End Sub
    Public Function GetActFlexiSource() As String
        Return ""
    End Function
    Public Sub RefreshDataTable(IDField As String, ID As Long, SourceSQL As String, dt As DataTable, boolNew As Boolean, Conn As Object, Filter As Object)
    End Sub
    Public Sub ResizeDatagridColumns()
    End Sub
    Public Sub ReloadTable(ParamArray a() As Object)
    End Sub
    Public Sub SetOpenArgsFilter(f As String)
    End Sub
End Class

Public Class UC_Map
    Inherits UserControl
    Public boolDontMakeView As Boolean
    ''' <summary>
    ''' Only fields: the flags start False and the table and field names Nothing until a caller sets
    ''' them.
    ''' </summary>
    Public Class SearchPOIInformations
        Public HasXY, HasGeostring, HasGeotype, MustXYUmrechnen As Boolean
        Public strMainTable, strMainIDField, strMainIDFieldSpecial, strTableField_X, strTableField_Y, strTableField_Geostring, strTableField_GeoType As String
    End Class
    ''' <summary>
    ''' Returns Nothing for every rectangle, so a caller gets no envelope.
    ''' </summary>
    Public Function GetRectEnvelopeWgs84(rect As Object) As Esri.ArcGISRuntime.Geometry.Envelope
        Return Nothing
    End Function
    Public Sub ShowGeodatenWithFlexi(a As String, b As Object, c As String)
    End Sub
End Class

Partial Public Module Mod_Funktionen
    Public strActFrontendPath As String = ""
    Public strActOpenArgs As String = ""
    Public lngActAuftragsErinnID As Long
    ''' <summary>What the input windows answer (Nothing: cancelled).</summary>
    Public lstInputWindow As List(Of String)
    ''' <summary>
    ''' Returns the shared list itself, not a copy, so a caller that changes the answer changes what
    ''' the next call returns.
    ''' </summary>
    Public Function LoadInputWindow(Page As Object, Optional b As Boolean = False) As List(Of String)
        Return lstInputWindow
    End Function
    Public Sub UpdateTabItemHeader(ParamArray a() As Object)
    End Sub
    Public strActTemplatepath, strActUserTemplatepath, strActBackendPath, strActPWCPath As String
    ''' <summary>
    ''' Set when the module is first used, to the directory the process loads its assemblies from.
    ''' </summary>
    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public boolOpenOnlyOne As Boolean
    Public ActBorderLock, ActBorderSmallCenter As Border
    Public ActFrameSmallCenter As Frame
    ''' <summary>
    ''' Created in the module's initialization, so the first access to any Mod_Funktionen member
    ''' builds the main window, with MainWindow's shared constructor run before it.
    ''' </summary>
    Public MainWindow_Global As New MainWindow
    Public MainPage_Global_Ressourcenmanager As MainPage_Ressourcenmanager
    Public Sub SetMTCForecolor(sender As Object, e As Object)
    End Sub
    Public Sub RemoveTabItem()
    End Sub
    Public Sub NotchPageIn(sender As Object, e As Object)
    End Sub
    Public Sub NotchPageOut(sender As Object, e As Object)
    End Sub
    ''' <summary>
    ''' Read by BuildGrid, PageLoadStartParameter and SetValues' callers for every SQL Server
    ''' connection; a test sets them before any page starts.
    ''' </summary>
    Public strActServer, strActDatabase, strActSQLUser, strActSQLPassword, strActSQLiteDatabase As String
    Public strActUsername As String = "mmuster"
    ''' <summary>
    ''' lngActSourceID and lngActDBObjectID are overwritten by each PageLoadStartParameter, while
    ''' lngActClientID and lngActUserID fill Quelle's placeholders.
    ''' </summary>
    Public lngActClientID As Long, lngActUserID As Long, lngActDBObjectID As Long, lngActSourceID As Long
    Public lngActYear As Long = 2026
    Public strActModul As String = ""
    Public boolAdminMode As Boolean = True
    Public boolSingleMode As Boolean
    Public CurrentWindow As Object
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    ''' <summary>
    ''' Keyed by DBObjectID; PageLoadStartParameter replaces the entry of the page it starts.
    ''' </summary>
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public boolAllowWriteHistory, boolLockRefreshDG As Boolean
    ''' <summary>Every dialog the pages show: its text, answered "yes"/"Ok".</summary>
    Public lstMessages As New List(Of String)
    ''' <summary>
    ''' Each text the status line shows, appended by StatusText.
    ''' </summary>
    Public lstStatusInfos As New List(Of String)

    ''' <summary>
    ''' Records "Title: Text" and completes at once with True, whatever buttons are offered: Title
    ''' Hinweis and Text Gespeichert add "Hinweis: Gespeichert". An Await on it never waits.
    ''' </summary>
    Public Function ShowMessageBox(w As Object, Title As String, Text As String, Optional AffirmativeText As String = "Ok", Optional NegativeText As String = "", Optional a As String = "", Optional b As String = "", Optional c As Integer = 0) As Task(Of Boolean)
        lstMessages.Add(Title & ": " & Text)
        Return Task.FromResult(True)
    End Function
    ''' <summary>MsgBox of the pages (before Microsoft.VisualBasic's, which would wait for a click): its text.</summary>
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        ' Only the prompt is recorded, not the title, and the answer is Ok for every Buttons
        ' style, so a caller testing for MsgBoxResult.Yes sees Ok.
        lstMessages.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
    Public Sub SetLoadingMainWindow(b As Boolean, Optional s As String = "", Optional i As Integer = 0, Optional b2 As Boolean = False, Optional d As Double = 0, Optional b3 As Boolean = True)
    End Sub
    Public Sub SetLoadingMainWindowMini(b As Boolean, Optional s As String = "", Optional i As Integer = 0, Optional b2 As Boolean = False)
    End Sub
    ''' <summary>
    ''' The empty string for every ID.
    ''' </summary>
    Public Function FindModulname(ByVal lngDBObjectID As Object) As String
        Return ""
    End Function
    ''' <summary>The page framework's walk (Mod_Funktionen.MessageBox.vb) over the logical tree of the stand-ins.</summary>
    Public Iterator Function FindLogicalChildren(Of T As DependencyObject)(depObj As DependencyObject) As IEnumerable(Of T)
        If depObj IsNot Nothing Then
            For Each child As Object In LogicalTreeHelper.GetChildren(depObj)
                Dim dependencyObject = TryCast(child, DependencyObject)
                If dependencyObject IsNot Nothing Then
                    Dim result = TryCast(dependencyObject, T)
                    If result IsNot Nothing Then Yield result
                    ' Each level adds a nested iterator, so an item found deep in the tree is
                    ' passed up through one enumerator per level.
                    For Each childOfChild In FindLogicalChildren(Of T)(dependencyObject)
                        Yield childOfChild
                    Next
                End If
            Next
        End If
    End Function
    ' the field framework's state (Mod_Funktionen.vb) and the helpers it calls from files not compiled here
    Public DicPageUCs As New Dictionary(Of Long, List(Of UserControl))
    Public DicOld_Color, DicOld_SolidColorBrush As New Dictionary(Of String, String)
    Public strActVersionsNumber, strActApplicationLogPath As String
    Public boolTerminal, boolLogUser_Parameter As Boolean
    Public Sl_Zoom As Object
    Public dblActZoomValue As Double = 1
    Public Sub RefreshSingleFlexiColumn()
    End Sub
    ''' <summary>
    ''' Returns the text unchanged.
    ''' </summary>
    Public Function GetDeziNumber(Value As String) As String
        Return Value
    End Function
    Public Sub ShowMessageChangePreise(Title As String, Message As String)
        ' The returned task is already complete, so the message is in lstMessages when this
        ' returns even though it is not awaited.
        ShowMessageBox(CurrentWindow, Title, Message)
    End Sub
    Public Sub ShowLoading_Page(Show As Boolean, LoadingObject As Object)
    End Sub
    ''' <summary>
    ''' The user's temporary folder, fixed at module initialization.
    ''' </summary>
    Public strActApplicationTempPath As String = IO.Path.GetTempPath()
    ' page framework (Mod_PageSettings, Mod_LockScreen ...): nothing to show here
    Public Sub RefreshUCFlexi(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub SetPagePrecedureTimer(t As Object)
    End Sub
    Public Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")
    End Sub
    Public Sub LockObjects(lst As List(Of Object), depObject As Object)
    End Sub
    ''' <summary>
    ''' A new, empty dictionary for every call, so a page looking up a setting by key finds none.
    ''' </summary>
    Public Function LoadPageSettings(Modul As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String)
    End Function
    ''' <summary>
    ''' Always the text 0.
    ''' </summary>
    Public Function GetJumpToID(Optional StringID As Boolean = False) As String
        Return "0"
    End Function
    Public Function CopyMedia(a As Long, b As Long, c As Long, d As Object) As Task
        Return Task.CompletedTask
    End Function
    ''' <summary>
    ''' Answers True for every grid and list.
    ''' </summary>
    Public Function CheckAndShowMassenänderung(DG As Object, lst As List(Of Object)) As Boolean
        Return True
    End Function
    Public Sub SetDDB_OwnNotes(sender As Object)
    End Sub
    Public Sub ResetFieldsForErrors(depObject As Object)
    End Sub
End Module

Public Module Mod_LockScreen
    ''' <summary>The addresses of the pages the lock screen opened.</summary>
    Public lstLockScreens As New List(Of String)
    ''' <summary>The addresses of the pages the lock screen closed.</summary>
    Public lstLockScreensClosed As New List(Of String)
    ''' <summary>
    ''' OpenPage True records the address as opened. False and Nothing both record it as closed,
    ''' since GetValueOrDefault of Nothing is False, so a call without the argument counts as a
    ''' close.
    ''' </summary>
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
        If OpenPage.GetValueOrDefault Then lstLockScreens.Add(strUri) Else lstLockScreensClosed.Add(strUri)
    End Sub
End Module


Public Class MainWindow
    Inherits Window
    Public Property Cursor As Object
    Public Property TabControl_Main As New ComboBox
    Public BrdStatusInfo As New Border, ImgStatusInfo As New Image, btnCloseStatusInfo As New Button
    ''' <summary>
    ''' Typed StatusText, so each assignment through this field goes through the recording setter;
    ''' assigning through a TextBlock-typed reference would reach the base Text and record nothing.
    ''' </summary>
    Public TeBloStatusInfo As New StatusText
    ''' <summary>
    ''' Runs once, before the first MainWindow is made or any of its shared members is used; only
    ''' reading the field matters, since the local is never read.
    ''' </summary>
    Shared Sub New()
        ' the pack: addresses of the program's images, made known as WPF's start makes them known (PackUriHelper)
        Dim pack = System.IO.Packaging.PackUriHelper.UriSchemePack
    End Sub
End Class
''' <summary>The status line of the main window: each text it shows goes to lstStatusInfos.</summary>
Public Class StatusText
    Inherits TextBlock
    ''' <summary>
    ''' Reads and writes the base text, and each set is also appended to lstStatusInfos, repeats and
    ''' empty strings included.
    ''' </summary>
    Public Shadows Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
            lstStatusInfos.Add(value)
        End Set
    End Property
End Class

Public Module Mod_PageSettings
    ''' <summary>Mod_PageSettings' page start as far as the field framework goes: the page registered as the open one
    ''' (DBObjectID, grid source), its combo boxes filled, its grid built with the page's selection handler and the first
    ''' row selected (none: the page's new record), its fields' change handlers and settings where the page asks.</summary>
    Public Sub PageLoadStartParameter(P As clsMainPagePropertys, TeBloStartMenu As Object, Grid_Page As Object, Optional UC_Flexi As UC_Flexi = Nothing,
            Optional TxtSearch As Object = Nothing, Optional MTC As Object = Nothing, Optional MTC_More As Object = Nothing, Optional a As Object = Nothing,
            Optional b As Object = Nothing, Optional c As Object = Nothing, Optional d As Object = Nothing, Optional e As Object = Nothing, Optional f As Boolean = False,
            Optional g As Boolean = True, Optional TimerSetData As Object = Nothing, Optional JumpToID As Long = 0, Optional DDBHelp As Object = Nothing,
            Optional SetChangehandlerAndFieldsettings As Boolean = False)
        ' The page's IDs become the current ones first, because BuildGrid and the registration
        ' below read them.
        lngActSourceID = P.lngSourceID : lngActDBObjectID = P.lngDBObjectID
        DicMainPages(lngActDBObjectID) = P.ObjPage
        ' Remove on an absent key does nothing, so a first start and a restart both leave no old
        ' field list for this ID.
        DicPageUCs.Remove(lngActDBObjectID)
        ' Type.GetMethod finds public methods only, so a private SetComboboxen is passed over, and
        ' overloads of the name make it throw AmbiguousMatchException. The call itself is
        ' late-bound on the page, and its connection is disposed once it returns.
        If P.ObjPage.GetType().GetMethod("SetComboboxen") IsNot Nothing Then
            Using conn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                P.ObjPage.SetComboboxen(conn)
            End Using
        End If
        If UC_Flexi IsNot Nothing Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True)
            ' One UC_Flexi always returns the same DataGrid, so starting a page twice attaches the
            ' selection handler twice and it runs twice per change.
            P.DGFlexi = UC_Flexi.GetDGMain
            ' Attached before the first row is selected, so that selection already reaches the
            ' page; the page's DGrid_Flexi_SelectionChanged is looked up late-bound at each event.
            AddHandler P.DGFlexi.SelectionChanged, Sub(s, ev) P.ObjPage.DGrid_Flexi_SelectionChanged(s, ev)
            If P.DGFlexi.Items.Count > 0 Then
                ' A nonzero JumpToID goes through SetFocusonID, which falls back to the first row
                ' when no row has that ID; otherwise the first row is selected.
                If JumpToID <> 0 Then UC_Flexi.SetFocusonID(JumpToID) Else P.DGFlexi.SelectedIndex = 0
            ElseIf P.ObjPage.GetType().GetMethod("btnNew_Click") IsNot Nothing Then
                P.ObjPage.btnNew_Click(Nothing, Nothing)
            End If
        End If
        ' The page is passed as both arguments.
        If SetChangehandlerAndFieldsettings Then SetAllFieldSettings(P.ObjPage, P.ObjPage)
    End Sub
    Public Sub PageVisibleChange_ToVisible(p As clsMainPagePropertys)
    End Sub
    Public Sub SetTitle_NewOrSave(boolNew As Boolean, Teblo As TextBlock)
        Teblo.Text = If(boolNew, "Neuer Datensatz", "Änderungen speichern")
    End Sub
    ''' <summary>Mod_PageSettings' check before a save, as far as the field framework goes: the mandatory fields, then the
    ''' error marks (Tag "ToolTipError") a field shows for a wrong input (CheckFieldsForErrors).</summary>
    Public Function CheckBeforeSave(depObject As Object, Optional AllowSave As Boolean = False, Optional CheckSelectedItems As Boolean = True) As String
        ' Mandatory fields are checked first and win: only when none is missing are the error
        ' marks searched. Only one message is returned, and an empty string means neither check
        ' found anything.
        If SetAllFields_CheckPflichtfelder(depObject) Then Return Anweisung("Mod_PageSettings.vb", "Eingabefelder, die mit", vbNewLine)
        ' String.Equals(Object) makes a Tag of Nothing, or of another type, count as no error
        ' instead of throwing.
        Return If(FindLogicalChildren(Of Border)(depObject).Any(Function(b) "ToolTipError".Equals(b.Tag)), Anweisung("Mod_PageSettings.vb", "Es wurden fehlerhafte", vbNewLine), "")
    End Function
End Module


''' <summary>A field's title: its tblSQLBuColumn ID and the marks the field framework sets.</summary>
Public Class UC_TextblockTitle
    Inherits UserControl
    Public Property UC_ColumnID As Long
    Public Property UC_Text As String = ""
    Public Property UC_Title As String
    Public Property UC_ToolTip As String = ""
    Public Property UC_IsAllowNullVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsEditableVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsLockVisibility As Visibility = Visibility.Collapsed
    Public Property UC_IsAllowLock As Boolean
    Public boolLockActivated As Boolean
    Public ReadOnly Property TeBloTitle As New TextBlock
    ''' <summary>
    ''' Returns the same TextBlock as TeBloTitle, so text set through either name shows in the
    ''' other.
    ''' </summary>
    Public ReadOnly Property TextBoxControl As TextBlock
        Get
            Return TeBloTitle
        End Get
    End Property
End Class
''' <summary>The field controls: each builds its inner control from its own XAML file, as its InitializeComponent does.</summary>
Public MustInherit Class Feldsteuerung
    Inherits UserControl
    Public Property UC_CheckChanges As Boolean = True
    ''' <summary>
    ''' ReadOnly fixes the list; callers add and remove its borders.
    ''' </summary>
    Public ReadOnly lstBrdToolTips As New List(Of Border)
    ''' <summary>
    ''' Protected, so only the subclasses below construct it, each passing its own XAML file name.
    ''' </summary>
    Protected Sub New(Datei As String)
        XamlStandIn.Load(Me, Datei)
    End Sub
End Class
Public Class UC_Combobox
    Inherits Feldsteuerung
    ''' <summary>
    ''' Both list-value flags start True and UC_AllowAllValue starts False.
    ''' </summary>
    Public Property UC_OnlyListValues As Boolean = True
    Public Property UC_OnlyListValues_Value As Boolean = True
    Public Property UC_AllowAllValue As Boolean
    Public Sub New()
        MyBase.New("UC_Combobox.xaml")
    End Sub
End Class
Public Class UC_DatePicker
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_DatePicker.xaml")
    End Sub
End Class
Public Class UC_TextboxNumbers
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxNumbers.xaml")
    End Sub
End Class
Public Class UC_TextboxCurrency
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxCurrency.xaml")
    End Sub
End Class
Public Class UC_TextboxText
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxText.xaml")
    End Sub
End Class
Public Class UC_TextboxLabel
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxLabel.xaml")
    End Sub
End Class
Public Class UC_TextboxMail
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxMail.xaml")
    End Sub
End Class
Public Class UC_TextboxTextAutosize
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxTextAutosize.xaml")
    End Sub
End Class
Public Class UC_TextboxPassword
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxPassword.xaml")
    End Sub
End Class
Public Class UC_ToggleSwitch
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_ToggleSwitch.xaml")
    End Sub
End Class
''' <summary>The search box of a page (UC_TextboxSearch.xaml: its text box).</summary>
Public Class UC_TextboxSearch
    Inherits Feldsteuerung
    Public Sub New()
        MyBase.New("UC_TextboxSearch.xaml")
    End Sub
End Class
''' <summary>UC_ToggleSwitch's switch (ShellControls.vb).</summary>
Public Class Toggle : Inherits MahApps.Metro.Controls.ToggleSwitch : End Class
''' <summary>Chart controls: the last statement they were given.</summary>
Public Class UC_Statistik
    Inherits UserControl
    Public strSQL As String
    ''' <summary>
    ''' Keeps only the SQL text; each call overwrites the previous one.
    ''' </summary>
    Public Sub SetStatistik(SQL As String, ParamArray rest() As Object)
        strSQL = SQL
    End Sub
End Class
Public Class UC_Media
    Inherits UserControl
    Public Sub SearchMedia(ParamArray a() As Object)
    End Sub
    ''' <summary>How often the media list was reloaded (after a rename).</summary>
    Public intUpdates As Integer
    Public Sub UpdateMedia()
        ' Counts from 0, one per call.
        intUpdates += 1
    End Sub
End Class
Public Class UC_Aufträge : Inherits UserControl : End Class
Public Class UC_ElementNotAssigned : Inherits UserControl : End Class
Public Class UC_InfoLabel
    Inherits UserControl
    Public Property UC_Title As String
End Class
Public Class SubPage_Prueftermine_SetHistoryValues : End Class
Public Class SubPage_Leistungserfassung_Fahrzeuge : End Class
Public Class SubPage_Leistungserfassung_Fremdgeräte : End Class
Public Class SubPage_Leistungserfassung_Material : End Class
Public Class SubPage_Leistungserfassung_Personal : End Class
Public Class UC_TabItemHaeder
    Inherits UserControl
    Public Property UC_Title As String
End Class
Public Class UC_ElementAssigned
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_SubTitle As String
    Public Property UC_SubTitleRight As String
    Public Property UC_ElementBackground As Object
    Public Property UC_SubTitleRightForeground As Object
    Public Property UC_BorderThickness As Object
    Public Property UC_SubTitleWrap As TextWrapping
    Public Property UC_IsEditDDBVisibility As Visibility
    Public Property UC_ShowMouseOverEffect As Boolean
    Public Property UC_ImageSource As String
    Public Property UC_ImageHeight As Double
    Public Property UC_IsBorderVisibility As Visibility
    Public Property UC_IsImageVisibility As Visibility
    Public Property UC_TitleForeground As Object
    Public Property UC_SubTitleForeground As Object
    Public Property UC_MouseOverColor As Object
    Public Property UC_IsLeftHinweisBorderVisibility As Visibility
    Public Property UC_LeftHinweisBorderBackground As Object
    Public Event MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    ''' <summary>
    ''' A new ItemsControl per instance, so each element's drop-down items are its own.
    ''' </summary>
    Public Property ObjDDB As New ItemsControl
End Class

''' <summary>Colours of the theme (plain values here).</summary>
Public Class clsThememanager
    ''' <summary>
    ''' Builds a brush whose Farbe holds the given name. Each property below gets its own brush when
    ''' the class is first used, while the Color_ properties hold the bare names as strings.
    ''' </summary>
    Private Shared Function B(s As String) As Object
        Return New System.Windows.Media.SolidColorBrush With {.Farbe = s}
    End Function
    Public Shared Property Default_Green As Object = B("Green")
    Public Shared Property Default_Green_Light1 As Object = B("GreenLight1")
    Public Shared Property Default_Red As Object = B("Red")
    Public Shared Property Default_Red_Light1 As Object = B("RedLight1")
    Public Shared Property Default_Yellow_Dark As Object = B("YellowDark")
    Public Shared Property Default_Yellow_Dark2 As Object = B("YellowDark2")
    Public Shared Property Default_Yellow_Light As Object = B("YellowLight")
    Public Shared Property Default_SlateGray As Object = B("SlateGray")
    Public Shared Property Default_Transparent As Object = B("Transparent")
    Public Shared Property Default_Blue As Object = B("Blue")
    Public Shared Property Default_Blue_Light3 As Object = B("BlueLight3")
    Public Shared Property BorderLine_GrayLight As Object = B("GrayLight")
    Public Shared Property Default_Yellow As Object = B("Yellow")
    Public Shared Property White As Object = B("#FFFFFFFF")
    Public Shared Property Default_Black As Object = B("Black")
    Public Shared Property Color_Default_Blue_Light3 As Object = "BlueLight3"
    Public Shared Property Color_Default_Yellow_Dark As Object = "YellowDark"
    Public Shared Property Color_Default_SlateGray As Object = "SlateGray"
    Public Shared Property Color_Default_Red As Object = "Red"
    Public Shared Property Color_Default_Green As Object = "Green"
    Public Shared Property Color_Default_Yellow As Object = "Yellow"
End Class

Namespace Global.cyneren.base
    ''' <summary>Stand-in for 003's SetValues where it fills WPF combo boxes: SetComboSource runs the statement and
    ''' gives the rows to the (stand-in) combo box, with the columns it shows and selects by; the named fillers of the
    ''' pages tested through their fields do so with the statement of 003's SetValues.vb, the others fill nothing.</summary>
    Public Class SetValues
        ''' <summary>
        ''' Fills a DataTable from strSQL, then replaces the combo box's items with the table's
        ''' DataRowViews in view order and also sets ItemsSource to that view; Tag plays no part.
        ''' cbo is late-bound, so any object with Items and ItemsSource works.
        ''' </summary>
        Public Shared Sub SetComboSource(cbo As Object, strSQL As String, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, Conn_SQL As SqlClient.SqlConnection)
            Dim dt As New DataTable
            Using da As New SqlClient.SqlDataAdapter(strSQL, Conn_SQL)
                da.Fill(dt)
            End Using
            cbo.Items.Clear()
            For Each r As DataRowView In dt.DefaultView
                cbo.Items.Add(r)
            Next
            cbo.ItemsSource = dt.DefaultView
            ' The single-line If covers both colon-separated assignments, so the display and value
            ' paths are set only on a real ComboBox.
            If TypeOf cbo Is ComboBox Then cbo.DisplayMemberPath = strDisplayMemberPath : cbo.SelectedValuePath = strSelectedValuePath
        End Sub
        Public Shared Sub SetComboSource_Auftragsstatus(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            ' Passes the file name, the fragment naming the statement and ClientID to Anweisung,
            ' and fills the box with the text it returns.
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "[Group])='Auftragsstatus'", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        ''' <summary>
        ''' The fillers with ParamArray signatures do nothing, leaving the box as it was.
        ''' </summary>
        Public Shared Sub SetComboSource_Auftragsart(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Aufträge(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Aufträge_Ressourcenmanager(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "WHERE ClientID= "" & lngClientID & "" AND AuftrUnterscheid", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        ''' <summary>
        ''' Year defaults to Nothing, which for a Long is 0.
        ''' </summary>
        Public Shared Sub SetComboSource_FahrzeugeUndGeräte(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection, Optional Year As Long = Nothing)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "THEN Kennzeichen + ' (' + Fahrzeugbeschreibung", ClientID, Year), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_Kostenstellen(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kostenstellen2(ParamArray a() As Object) : End Sub
        ''' <summary>
        ''' Unlike its neighbours, this filler takes the connection before ClientID and Year.
        ''' </summary>
        Public Shared Sub SetComboSource_Kostentraeger(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, Conn_SQL As SqlClient.SqlConnection, ClientID As Long, Year As Long)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "SELECT tblVerwKategorie.VerwHauhsID", ClientID, Year), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_Kunden(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Leistungsbereiche(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Material(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection, Optional Year As Long = 0)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "FROM vw_LagerMaterialJahressummen", ClientID, Year), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_NKAbschnitte(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "IsDeleted=0 AND ([tbl NK Abschnitte].SchnittID IS NUll", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_Personaldaten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Personalkolonne(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "FROM tblPersonalkolonne", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_Prioritäten(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "SELECT tblPrioritäten.ZustandsID", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
        Public Shared Sub SetComboSource_Sachkonto(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Wetter(cbo As Object, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, ClientID As Long, Conn_SQL As SqlClient.SqlConnection)
            SetComboSource(cbo, Global.ValtaRel.Betrieb.Tests.Anweisung("SetValues.vb", "[Group])='Wetter'", ClientID), Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
        End Sub
    End Class

    ''' <summary>Stand-in for 003's Colors where it hands out WPF brushes (the order status colours).</summary>
    Public Class Colors
        Public Shared Sub ResetDicAuftragsColors()
        End Sub
        ''' <summary>
        ''' A new default brush for every status, so no two calls share an instance and all read the
        ''' default colour.
        ''' </summary>
        Public Shared Function GetAuftragsColors(Status As String, Optional ClientID As Long = 1001001, Optional Conn As Object = Nothing) As System.Windows.Media.SolidColorBrush
            Return New System.Windows.Media.SolidColorBrush
        End Function
    End Class
End Namespace

''' <summary>The members of MainPage_Prueftermine from its files not compiled here (.xaml/.Pruefungen/.Validierung and .vb/.Status.vb are).</summary>
Partial Public Class MainPage_Prueftermine
    ''' <summary>
    ''' Empty, as are the three below: calls return at once.
    ''' </summary>
    Private Sub SetDDB_Year()
    End Sub
    Private Sub SetDDB_Betriebszweig()
    End Sub
    Public Sub LoadElements_Monthly()
    End Sub
    Public Sub LoadElements_KM()
    End Sub
End Class
