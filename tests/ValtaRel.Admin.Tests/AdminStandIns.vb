' Test-only stand-ins for the names that 011's MainWindow.5.xaml.vb, Mod_Funktionen.9.vb, ClsDynamicFunctions.vb,
' clsModuleUpdater.vb, Mod_DBTransfer.vb and Mod_CreateMenu.vb (compiled into this project) touch: WPF's elements and
' MahApps' window (WPF does not load under Mono), 011's pages, and the members of 011's Mod_Funktionen and other modules
' (their fields are of WPF types). Message boxes are written down and answered with Antwort.
Public Enum Visibility
    Visible
    Hidden
    Collapsed
End Enum

Public Enum WindowState
    Normal
    Minimized
    Maximized
End Enum

Public Structure Thickness
    Public Sub New(Uniform As Double)
    End Sub
    Public Sub New(Left As Double, Top As Double, Right As Double, Bottom As Double)
    End Sub
End Structure

Public Class Element
    Public Property Visibility As Visibility
    Public Property Text As String
    Public Property SelectedIndex As Integer
    Public Property BorderThickness As Thickness
    Public Property Opacity As Double
End Class

Public Class Border
    Inherits Element
End Class

Public Class MetroTabItem
    Inherits Element
End Class

Public Class RoutedEventArgs
    Inherits EventArgs
End Class

Public Class MenuItem
    Inherits Element
    Public Property Header As Object
    Public Property Tag As Object
    Public ReadOnly Property Items As New List(Of MenuItem)
    Public Event Click(sender As Object, e As RoutedEventArgs)
End Class

Public Class Menu
    Inherits Element
    Public ReadOnly Property Items As New List(Of MenuItem)
End Class

Public Class Button
    Inherits Element
    Public Property Tag As Object
    Public Property ToolTip As Object
End Class

Public Class FrameworkPropertyMetadata
    Public Sub New(DefaultValue As Object)
    End Sub
End Class

Public Class XmlLanguage
    Public Shared Function GetLanguage(Tag As String) As XmlLanguage
        Return New XmlLanguage
    End Function
End Class

Public Class DependencyProperty
    Public Sub OverrideMetadata(ForType As Type, Metadata As FrameworkPropertyMetadata)
    End Sub
End Class

Public Class FrameworkElement
    Public Shared ReadOnly LanguageProperty As New DependencyProperty
End Class

Public Class clsThememanager
    Public Shared Sub Initialize()
    End Sub
End Class

Public Class Application
    Public Shared Property Current As Application
    Public Sub Shutdown()
    End Sub
End Class

Partial Public Class MainWindow
    Public btnNotificationcenter, brdLoadingStart, TeBloVersion, brdLockScreen, BrdCenterSmall, Frame_CenterSmall,
        GrUpdateHinweis, brdMATC, MATC_Loading, txtLoadingDetail_Loadingstatus, MI_StartAdminMode As New Element
    Public TabControl_Main, GridMainWindow, LayoutTransform, TeBloZoom, BrdZoom, FlyoutNotificationCenter As Object
    Public Property Visibility As Visibility
    Public Property WindowState As WindowState

    ''' <summary>Runs the window's Initialized handler as WPF does when the window is made.</summary>
    Public Sub Initialisieren()
        MetroWindow_Initialized(Me, EventArgs.Empty)
    End Sub

    Public Sub MenuClick(strModul As String, lngDBObjectID As Long)
    End Sub

    Public ReadOnly Property MenuMain As New Menu
    Public Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
    End Sub
End Class

Public Class UC_Flexi
    Public Property GetDGMain As Object
    Public Sub RefreshColumn()
    End Sub
End Class

Public Class Page_Portal
    Public Sub SetWidgets()
    End Sub
    Public Sub LoadElements_Favoriten()
    End Sub
End Class

Public Class SubPage_Einsatzmanager_Strassenfilter
End Class

Public Class Page_MapOwnPOI
End Class

Partial Public Module Mod_Funktionen
    Public strSQL, strActOpenArgs, strLastActModul, strActModul, strActIniPath, strActClientname, strActServer,
        strActDatabase, strActSQLiteDatabase, strActBackendPath, strActBackendPathINI, strActFrontendPath,
        strActFrontendPathBasis, strActTemplatepath, strActVersionsNumber As String
    Public strActSQLUser As String = "Dinob"
    Public strActSQLPassword As String = ""
    Public strActApplicationTitle As String = "DINOB"
    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public lngActDBObjectID, lngActUserID, lngActClientID, lngActCustomerID, lngActGISVersion As Long
    Public lngActYear As Long = Now.Year
    Public dblActZoomValue As Double
    Public boolShowUpdateHinweis As Boolean
    Public ParameterArgs As New List(Of String)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public MainWindow_Global As MainWindow
    Public CurrentWindow As Object
    Public Page_Portal_Global As Page_Portal
    Public ActBorderLock, ActBorderSmallCenter, ActFrameSmallCenter As Object
    Public lstAllMenus As New List(Of MenuItem)
    Public boolAdminMode As Boolean

    ''' <summary>What the program showed: the titles and texts of its message boxes, then the MsgBox texts.</summary>
    Public Meldungen As New List(Of String)
    ''' <summary>The answer the user gives to a message box.</summary>
    Public Antwort As Boolean = True
    Public Beendet As Boolean

    Public Function ShowMessageBox(MW As Object, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        Meldungen.Add(Title & ": " & MsgText)
        Return Task.FromResult(Antwort)
    End Function

    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function

    Public Sub CloseApplication()
        Beendet = True
    End Sub

    Public Sub SetLoadingMainWindow(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 30, Optional ShowProgressbar As Boolean = False, Optional dblProgress As Double = 0, Optional RecalcAll As Boolean = True)
    End Sub

    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 30, Optional ShowWaitCursor As Boolean = True)
    End Sub

    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
    End Sub

    Public Function OpenModulFile(Filename As String) As String
        Return IO.Path.Combine(strActFrontendPath, "Module", Filename, Filename & ".exe")
    End Function

    Public Sub SetSliderZoom()
    End Sub

    Public Sub ShowZoomInfo(Obj As Object)
    End Sub

    Public Sub WriteInFlexiFilterIDUser(IDColumn As String, DG As Object, SQLCon As SqlClient.SqlConnection, Optional OnlySelectedItems As Boolean = True)
    End Sub

    Public Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        Return Task.FromResult(False)
    End Function

    Public Function GetUCFlexiFilter_GetFilter(UC As UC_Flexi) As String
        Return ""
    End Function

    Public Sub DeleteFavMenu(MenuID As Long)
    End Sub

    ''' <summary>As 011's (Mod_Funktionen.vb): admin mode and the objects 83, 81, 87, 119 always, else the function's
    ''' own statement, read from its file, finds an access row joined to the customer's row of the object.</summary>
    Public Function CheckIsModulShow(DBObjectID As Long) As Boolean
        Return boolAdminMode OrElse {83L, 81L, 87L, 119L}.Contains(DBObjectID) OrElse Zugriff("SELECT tblSQLObject.DBObjectID", DBObjectID)
    End Function

    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        Return boolAdminMode OrElse {83L, 81L, 87L, 119L}.Contains(DBObjectID) OrElse Zugriff("AND ((tblUserObjectAccess.UserID)=@UserID))", DBObjectID)
    End Function

    Private Function Zugriff(Anfang As String, DBObjectID As Long) As Boolean
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Return Zeilen(conn, Anweisung("Mod_Funktionen.vb", Anfang).Replace("@ObjectID", "@p0").Replace("@UserID", "@p1"), DBObjectID, lngActUserID) > 0
        End Using
    End Function
End Module

Public Module ModExcel
    Public Sub ExportToExcelHelper(DBObjectID As Long)
    End Sub
End Module

Public Module Mod_LockScreen
    Public Function LoadInputWindow(myPage As Object, Optional ShowCloseButton As Boolean = False) As List(Of String)
        Return Nothing
    End Function
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
End Module

Public Module Mod_PageSettings
    Public Function FindPageMethod(obj As Object, memberName As String) As Boolean
        Return False
    End Function
End Module

Public Module Mod_Report
    Public Function GetObjectReportSettings_MultiSelection(ObjectID As Long, Conn_SQLite As SQLiteConnection) As Object
        Return False
    End Function
    Public Function GetObjectReportSettings_ShowFlexiFilter(ObjectID As Long, Conn_SQLite As SQLiteConnection) As Object
        Return False
    End Function
End Module

Public Module Mod_GIS
    Public Sub SaveAsOwnPOI(lstReturnedValues As List(Of String))
    End Sub
End Module

Partial Public Module Mod_Funktionen
    Public Sub Thread_FlushMemory()
    End Sub
End Module

Namespace Global.MahApps.Metro.Controls.Dialogs
    Public Class LoginDialogSettings
        Public AffirmativeButtonText, NegativeButtonText, DefaultText As String
        Public AnimateHide, AnimateShow As Boolean
        Public NegativeButtonVisibility As Object
    End Class

    ''' <summary>MahApps' input dialog, answered with Eingabe.</summary>
    Public Module DialogManager
        Public Eingabe As String
        Public Function ShowInputAsync(Window As Object, Title As String, Message As String, Optional Settings As LoginDialogSettings = Nothing) As Task(Of String)
            Return Task.FromResult(Eingabe)
        End Function
    End Module
End Namespace

Namespace Global.System.Windows.Forms
    ''' <summary>WinForms' folder dialog (no dialog shows under Xvfb): answered with the folder Ordner, or cancelled without one.</summary>
    Public Class FolderBrowserDialog
        Public Shared Ordner As String
        Public Property SelectedPath As String
        Public Function ShowDialog() As DialogResult
            SelectedPath = Ordner
            Return If(Ordner Is Nothing, DialogResult.Cancel, DialogResult.OK)
        End Function
    End Class
End Namespace
