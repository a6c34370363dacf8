' Test-only stand-ins for the 011 names that the files compiled into this project (Mod_Fields, Mod_Save, Mod_PageSettings,
' Mod_Funktionen.3/.11, the master-data pages) use beyond them: the input user controls as their own XAML builds them (a
' Grid holding the inner control), the field title, UC_Flexi (the page's grid: its Base.db source run on the SQL Server,
' rows as DataRowViews), the other page user controls as plain holders, and the members of Mod_Funktionen and other
' modules (state the tests set; windows, menus and animations do nothing). MsgBox texts go to Meldungen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class clsThememanager
    Public Shared Property White As New SolidColorBrush
    Public Shared Property Default_Red As New SolidColorBrush
    Public Shared Property Default_Red_Light1 As New SolidColorBrush
    Public Shared Property Default_Blue As New SolidColorBrush
    Public Shared Property Default_SlateGray As New SolidColorBrush
    Public Shared Property Default_WhiteSmoke As New SolidColorBrush
End Class

''' <summary>The base of 011's user controls (clsGUIItem).</summary>
Public Class clsGUIItem
    Inherits UserControl
    Public Property UC_CheckChanges As Boolean = True
    Public lstBrdToolTips As New List(Of Border)
End Class

''' <summary>An input field as its XAML builds it: Content is a Grid whose first child is the inner control.</summary>
Public MustInherit Class UC_Eingabe
    Inherits clsGUIItem
    Protected Sub New(Inhalt As FrameworkElement)
        Dim g As New Grid
        g.Children.Add(Inhalt)
        Content = g
    End Sub
    Public Property UC_CheckZeichenlaenge As Boolean
    Public Property UC_IntZeichenlaenge As Double
End Class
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
    Public Property UC_OnlyListValues As Boolean = True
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
    Public ReadOnly Property TeBloTitle As New TextBlock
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
    Public Property UC_ColumnID As Long
    Public Property UC_ToolTip As String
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
    Public ReadOnly DGMain As New DataGrid
    Public strSource As String = ""
    Public Function GetDGMain() As DataGrid
        Return DGMain
    End Function
    Public Function GetDT() As DataTable
        Return TryCast(DGMain.ItemsSource, DataTable)
    End Function
    Public Function GetActFlexiSource() As String
        Return strSource
    End Function
    Public Sub BuildGrid(Modul As String, SourceID As Long, DBObjectID As Long, Optional boolShowLoading As Boolean = True, Optional FocusIDAfterBuild As Long = -1,
                         Optional FocusIndexAfterBuild As Long = -1, Optional SourceZusatzID As Long = 0, Optional SetSortOldSort As Boolean = False)
        strSource = Quelle(SourceID)
        Dim dt As New DataTable
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using da As New SqlClient.SqlDataAdapter(strSource, conn)
                da.Fill(dt)
            End Using
        End Using
        DGMain.SelectedIndex = -1
        DGMain.ItemsSource = dt
        If FocusIDAfterBuild >= 0 Then SetFocusonID(FocusIDAfterBuild)
        If FocusIndexAfterBuild >= 0 Then DGMain.SelectedIndex = FocusIndexAfterBuild

    End Sub
    Public Sub SetFocusonID(ID As Long, Optional i As Integer = 0, Optional s As String = "", Optional b As Boolean = False)
        Dim IDField As String = DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField
        Dim dv = CType(DGMain.Items, DataView)
        For r = 0 To dv.Count - 1
            If CLng(dv(r)(IDField)) = ID Then DGMain.SelectedIndex = r
        Next
    End Sub
    ''' <summary>The page's tblFlexiSource row with @ClientID/@Year/@UserID/@DBObjectID filled.</summary>
    Public Shared Function Quelle(SourceID As Long, Optional Geloeschte As Boolean = False) As String
        Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase)
            lite.Open()
            Using cmd As New SQLiteCommand("SELECT " & If(Geloeschte, "DeletedSource", "Source") & " FROM tblFlexiSource WHERE FlexiSourceID = @ID", lite)
                cmd.Parameters.AddWithValue("@ID", SourceID)
                Dim s = CStr(cmd.ExecuteScalar())
                s = Replace(Replace(s, "@ClientID", lngActClientID), "@Year", lngActYear)
                Return Replace(Replace(s, "@UserID", lngActUserID), "@DBObjectID", lngActDBObjectID)
            End Using
        End Using
    End Function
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
    Public boolDontMakeView As Boolean = True
    Public Sub ShowGeodatenWithFlexi(a As String, b As Object, c As String)
    End Sub
    Public Function GeocodeAddressAsync(a As String) As Task(Of Object)
        Return Task.FromResult(Of Object)(Nothing)
    End Function
    Public Function CreateGeoType(p As Object) As String
        Return ""
    End Function
End Class
Public Class UC_Media
    Inherits UserControl
    Public Sub SearchMedia(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_FavoritePicture
    Inherits UserControl
    Public Sub SetImage(ParamArray a() As Object)
    End Sub
End Class
Public Class UC_ElementNotAssigned : Inherits UserControl : End Class
Public Class UC_TabItemHaeder
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_Counter As String
    Public Property UC_SymbolForecolor As Object
    Public Property UC_TitleForecolor As Object
    Public Property UC_FontWeight As FontWeights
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
    Public ReadOnly Property ObjDDB As New ItemsControl
End Class
Public Class UC_EditTableValues
    Inherits UserControl
    Public strEditTable, strTitle, strTitleForNew, strQuery, strError As String
    Public DicTableFields, strlst As Object
    Public boolError, ShowOnlyNew As Boolean
    Public Sub SetValues(ParamArray a() As Object)
    End Sub
End Class
Public Class Page_CheckAndShowMassenänderung : Inherits Page : End Class

Partial Public Module Mod_Funktionen
    Public strActSQLiteDatabase, strActServer, strActDatabase, strActSQLUser, strActSQLPassword, strActModul, strActUsername As String
    Public strActOpenArgs As String = "", strActApplicationTitle As String = "", strActApplicationPath As String = "", strActEditControl As String = ""
    Public lngActUserID, lngActDBObjectID, lngActClientID, lngActSourceID, lngActUserClientAccessID As Long
    Public lngActYear As Long = Now.Year
    Public dblActZoomValue As Double = 1
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public DicSubPages As New Dictionary(Of Long, Object)
    Public DicPageUCs As New Dictionary(Of Long, List(Of UserControl))
    Public boolAllowWriteHistory, boolLockRefreshDG, boolAdminMode, boolSingleMode, boolSaveGridSplitterPositions As Boolean
    Public CurrentWindow As Object
    Public MainWindow_Global As Object
    Public Page_Portal_Global As Object
    Public lstAllMenus As New List(Of Object)

    ''' <summary>The answers the message dialogs give, in turn (True: the first button); empty: True.</summary>
    Public Antworten As New Queue(Of Boolean)
    ''' <summary>The texts the message dialogs and MsgBox showed.</summary>
    Public Meldungen As New List(Of String)

    ''' <summary>MsgBox of 011 (before Microsoft.VisualBasic's, which would wait for a click): its text.</summary>
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>As 011's (Mod_Funktionen.5.vb): the column ID of the title at Children(0) of the field's StackPanel, else 0.</summary>
    Public Function GetBUColumnID(UC As UserControl) As Long
        Dim sp As StackPanel = TryCast(UC.Parent, StackPanel)
        Dim UCTitle As UC_TextblockTitle = If(sp Is Nothing OrElse sp.Children.Count = 0, Nothing, TryCast(sp.Children(0), UC_TextblockTitle))
        Return If(UCTitle Is Nothing, 0, UCTitle.UC_ColumnID)
    End Function

    ''' <summary>The input windows (Page_CheckAndShowMassenänderung ...): their answer, the first button.</summary>
    Public Function LoadInputWindow(Page As Object, Optional b As Boolean = False) As List(Of String)
        Return New List(Of String) From {"1"}
    End Function

    Public Function CopyMedia(AreaID As Long, lngOldID As Long, lngNewID As Long, Conn_SQL As SqlClient.SqlConnection) As Task
        Return Task.CompletedTask
    End Function
    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
    End Sub
    Public Sub SetLoadingMainWindow(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 0, Optional a As Boolean = False, Optional b As Double = 0, Optional c As Boolean = True)
    End Sub
    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 0, Optional a As Boolean = False)
    End Sub
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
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
    Public Function GetActMenuID(ParamArray a() As Object) As Long
        Return 0
    End Function
    Public Sub MarkSearchFields(TeBloSearch As TextBox, depObject As DependencyObject)
    End Sub
    Public Sub RefreshSingleFlexiColumn()
    End Sub
    Public Function GetDeziNumber(Value As String) As String
        Return Format(CDec(Value), "#,##0.00")
    End Function
End Module

Public Module Mod_Ressourcenmanager_Funktionen
    Public strSQL As String = ""
    Public strType As String
End Module

