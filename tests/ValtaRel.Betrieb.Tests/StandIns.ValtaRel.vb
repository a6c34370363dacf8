' Test-only stand-ins for the 011 names the compiled operations pages touch beyond their own files: the
' user controls of the pages (plain holders), the XAML-named fields of each page, and the members of
' Mod_Funktionen and the other page modules (state the tests set; dialogs answer "yes" at once).
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_Flexi
    Inherits UserControl
    Public DGMain As New DataGrid
    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function
    Public Function GetDT() As DataTable
        Return New DataTable
    End Function
    Public Sub BuildGrid(Modul As String, SourceID As Long, DBObjectID As Long, Optional a As Boolean = True, Optional b As Long = -1, Optional c As Long = -1, Optional d As Long = 0, Optional e As Boolean = False)
    End Sub
    Public Sub SetFocusonID(ID As Long, Optional i As Integer = 0, Optional s As String = "", Optional b As Boolean = False)
    End Sub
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
    Public Sub ShowGeodatenWithFlexi(a As String, b As Object, c As String)
    End Sub
End Class

Public Module Mod_Funktionen
    Public strActFrontendPath As String = ""
    Public strActOpenArgs As String = ""
    Public lngActAuftragsErinnID As Long
    ''' <summary>What the input windows answer (Nothing: cancelled).</summary>
    Public lstInputWindow As List(Of String)
    Public Function LoadInputWindow(Page As Object, Optional b As Boolean = False) As List(Of String)
        Return lstInputWindow
    End Function
    Public Sub UpdateTabItemHeader(ParamArray a() As Object)
    End Sub
    Public strActTemplatepath, strActUserTemplatepath, strActBackendPath, strActPWCPath As String
    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public boolOpenOnlyOne As Boolean
    Public ActBorderLock, ActBorderSmallCenter As Border
    Public ActFrameSmallCenter As Frame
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
    Public strActServer, strActDatabase, strActSQLUser, strActSQLPassword, strActSQLiteDatabase As String
    Public strActUsername As String = "mmuster"
    Public lngActClientID As Long, lngActUserID As Long, lngActDBObjectID As Long, lngActSourceID As Long
    Public lngActYear As Long = 2026
    Public strActModul As String = ""
    Public boolAdminMode As Boolean = True
    Public boolSingleMode As Boolean
    Public CurrentWindow As Object
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public boolAllowWriteHistory, boolLockRefreshDG As Boolean
    ''' <summary>Every dialog the pages show: its text, answered "yes"/"Ok".</summary>
    Public lstMessages As New List(Of String)
    Public lstStatusInfos As New List(Of String)

    Public Function ShowMessageBox(w As Object, Title As String, Text As String, Optional AffirmativeText As String = "Ok", Optional NegativeText As String = "", Optional a As String = "", Optional b As String = "", Optional c As Integer = 0) As Task(Of Boolean)
        lstMessages.Add(Title & ": " & Text)
        Return Task.FromResult(True)
    End Function
    ''' <summary>MsgBox of the pages (before Microsoft.VisualBasic's, which would wait for a click): its text.</summary>
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        lstMessages.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "", Optional Sekunden As Double = 1, Optional b As Boolean = False)
        lstStatusInfos.Add(Text)
    End Sub
    Public Sub SetLoadingMainWindow(b As Boolean, Optional s As String = "", Optional i As Integer = 0, Optional b2 As Boolean = False, Optional d As Double = 0, Optional b3 As Boolean = True)
    End Sub
    Public Sub SetLoadingMainWindowMini(b As Boolean, Optional s As String = "", Optional i As Integer = 0, Optional b2 As Boolean = False)
    End Sub
    Public Function GetBUColumnID(UC As UserControl) As Long
        Return CType(UC.Parent, StackPanel).Children(0).UC_ColumnID
    End Function
    Public Function FindModulname(ByVal lngDBObjectID As Object) As String
        Return ""
    End Function
    ' page framework (Mod_PageSettings, Mod_Fields, Mod_LockScreen ...): nothing to show here
    Public lstUC As New List(Of String) From {"UC_TextboxText", "UC_TextboxNumbers", "UC_Combobox", "UC_DatePicker"}
    Public Sub ShowPageSaveButton(Show As Boolean, depObject As Object, Optional a As Object = Nothing, Optional b As Object = Nothing, Optional c As Object = Nothing, Optional d As Object = Nothing, Optional e As Object = Nothing, Optional f As Object = Nothing, Optional OldID As Long = 0)
    End Sub
    Public Iterator Function FindLogicalChildren(Of T)(depObj As Object) As IEnumerable(Of T)
    End Function
    Public Sub SetFields_ToNew(depObject As Object, Optional a As Object = Nothing, Optional b As Object = Nothing, Optional c As Object = Nothing, Optional d As Object = Nothing)
    End Sub
    Public Sub SetFields_LockVisibility(v As Visibility, depObject As Object)
    End Sub
    Public Function SetFields_NoticeLockFields(depObject As Object) As List(Of Object)
        Return New List(Of Object)
    End Function
    Public Sub PageLoadStartParameter(ParamArray a() As Object)
    End Sub
    Public Sub PageVisibleChange_ToVisible(p As clsMainPagePropertys)
    End Sub
    Public Sub RefreshUCFlexi(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub SetPagePrecedureTimer(t As Object)
    End Sub
    Public Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")
    End Sub
    Public Sub LockObjects(lst As List(Of Object), depObject As Object)
    End Sub
    Public Function LoadPageSettings(Modul As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String)
    End Function
    Public Function GetJumpToID(Optional StringID As Boolean = False) As String
        Return "0"
    End Function
    Public Function CopyMedia(a As Long, b As Long, c As Long, d As Object) As Task
        Return Task.CompletedTask
    End Function
    Public Function CheckAndShowMassenänderung(DG As Object, lst As List(Of Object)) As Boolean
        Return True
    End Function
    Public Sub SetDDB_OwnNotes(sender As Object)
    End Sub
    Public Sub ResetFieldsForErrors(depObject As Object)
    End Sub
End Module

Public Module Mod_Fields
    Public Sub SetFields(IDField As String, depObject As Object, Optional a As String = "", Optional ID As Long = 0, Optional b As String = "", Optional c As Boolean = True)
    End Sub
End Module

Public Module Mod_LockScreen
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
End Module

Public Module ModExcel
    Public Sub ExportFlexiToExcelHelper(f As UC_Flexi)
    End Sub
End Module

Public Class MainWindow
    Inherits Window
    Public Property Cursor As Object
    Public Property TabControl_Main As New ComboBox
End Class

Public Module Mod_PageSettings
    Public Function CheckBeforeSave(depObject As Object, Optional AllowSave As Boolean = False, Optional CheckSelectedItems As Boolean = True) As String
        Return ""
    End Function
End Module


Public Class UC_TextblockTitle
    Inherits UserControl
    Public Property UC_ColumnID As Long
    Public Property UC_Text As String
    Public Property UC_Title As String
    Public Property UC_IsAllowNullVisibility As Visibility
End Class
Public Class UC_Combobox
    Inherits UserControl
    Public Property UC_OnlyListValues As Boolean
End Class
Public Class UC_DatePicker : Inherits UserControl : End Class
Public Class UC_TextboxNumbers : Inherits UserControl : End Class
Public Class UC_TextboxCurrency : Inherits UserControl : End Class
Public Class UC_TextboxText : Inherits UserControl : End Class
Public Class UC_TextboxLabel : Inherits UserControl : End Class
Public Class UC_TextboxMail : Inherits UserControl : End Class
Public Class UC_TextboxTextAutosize : Inherits UserControl : End Class
Public Class UC_ToggleSwitch : Inherits UserControl : End Class
''' <summary>Chart controls: the last statement they were given.</summary>
Public Class UC_Statistik
    Inherits UserControl
    Public strSQL As String
    Public Sub SetStatistik(SQL As String, ParamArray rest() As Object)
        strSQL = SQL
    End Sub
End Class
Public Class UC_Media
    Inherits UserControl
    Public Sub SearchMedia(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_Aufträge : Inherits UserControl : End Class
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
    Public Property Opacity As Double
    Public Event MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    Public Property ObjDDB As New ItemsControl
End Class

''' <summary>Colours of the theme (plain values here).</summary>
Public Class clsThememanager
    Public Shared Property Default_Green As Object = "Green"
    Public Shared Property Default_Red As Object = "Red"
    Public Shared Property Default_Yellow_Dark As Object = "YellowDark"
    Public Shared Property Default_SlateGray As Object = "SlateGray"
    Public Shared Property Default_Transparent As Object = "Transparent"
    Public Shared Property Default_Blue As Object = "Blue"
    Public Shared Property BorderLine_GrayLight As Object = "GrayLight"
    Public Shared Property Default_Yellow As Object = "Yellow"
    Public Shared Property White As Object = "White"
    Public Shared Property Default_Black As Object = "Black"
    Public Shared Property Color_Default_Blue_Light3 As Object = "BlueLight3"
    Public Shared Property Color_Default_Yellow_Dark As Object = "YellowDark"
    Public Shared Property Color_Default_SlateGray As Object = "SlateGray"
    Public Shared Property Color_Default_Red As Object = "Red"
    Public Shared Property Color_Default_Green As Object = "Green"
    Public Shared Property Color_Default_Yellow As Object = "Yellow"
End Class

Namespace Global.cyneren.base
    ''' <summary>Stand-in for 003's SetValues where it fills WPF combo boxes: SetComboSource runs the statement and
    ''' gives the rows to the (stand-in) combo box; the named fillers of the other pages fill nothing.</summary>
    Public Class SetValues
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
        End Sub
        Public Shared Sub SetComboSource_Auftragsart(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Auftragsstatus(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Aufträge(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Aufträge_Ressourcenmanager(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_FahrzeugeUndGeräte(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kostenstellen(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kostenstellen2(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kostentraeger(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kunden(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Leistungsbereiche(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Material(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_NKAbschnitte(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Personaldaten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Personalkolonne(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Prioritäten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Sachkonto(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Wetter(ParamArray a() As Object) : End Sub
    End Class

    ''' <summary>Stand-in for 003's Colors where it hands out WPF brushes (the order status colours).</summary>
    Public Class Colors
        Public Shared Sub ResetDicAuftragsColors()
        End Sub
        Public Shared Function GetAuftragsColors(Status As String, Optional ClientID As Long = 1001001, Optional Conn As Object = Nothing) As System.Windows.Media.SolidColorBrush
            Return New System.Windows.Media.SolidColorBrush
        End Function
    End Class
End Namespace

''' <summary>The members of MainPage_Prueftermine from its files not compiled here (.2/.3 are).</summary>
Partial Public Class MainPage_Prueftermine
    Public Shadows MainPagePropertys As New clsMainPagePropertys(132) With {.lngSourceID = 40, .lngAreaID = 3, .strTableIDField = "PrüfTerminID", .ObjPage = Me}
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    Dim TxtSearch_Jahresübersicht As TextBox
    Private TimerSearch_Jahresübersicht As New System.Windows.Threading.DispatcherTimer
    Private Sub SetDDB_Year()
    End Sub
    Private Sub SetDDB_Betriebszweig()
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub
    Private Function SaveWithoutLockScreen() As Task
        Return Task.CompletedTask
    End Function
    Public Sub LoadElements_Monthly()
    End Sub
    Public Sub LoadElements_KM()
    End Sub
End Class
