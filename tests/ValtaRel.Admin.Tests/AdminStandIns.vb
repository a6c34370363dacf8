' Test-only stand-ins for the names that 011's MainWindow.Initialisierung.xaml.vb, Mod_Funktionen.vb, Mod_Funktionen.MakeFunction.vb,
' ClsDynamicFunctions.vb, clsModuleUpdater.vb, Mod_DBTransfer.vb and Mod_CreateMenu.vb (compiled into this project) touch:
' WPF's elements and MahApps' window (WPF does not load under Mono), 011's pages, and the members of 011's other modules
' (their fields are of WPF types). Message boxes are written down and answered with Antwort.
Public Enum Visibility
    ''' <summary>
    ''' Gives the WPF, MahApps and WinForms names that the compiled program code reaches a shape
    ''' with no behaviour: enums, empty classes, properties that only store values, and methods that
    ''' do nothing or return a fixed result. The partial Mod_Funktionen is where tests watch and
    ''' steer that code. Every ShowMessageBox call and every MsgBox prompt is appended to Meldungen
    ''' in call order, and each message box is answered with Antwort. Input dialogs return
    ''' DialogManager.Eingabe and the folder dialog returns FolderBrowserDialog.Ordner; these and
    ''' Antwort are shared fields that keep their value across tests, so a test that changes one
    ''' puts it back. ExeOrdner is set when the module is first used, before its later fields are
    ''' initialised.
    ''' </summary>
    Visible
    Hidden
    Collapsed
End Enum

''' <summary>clsDynamicAdminFunctions.TeleDaten.vb names it Windows.Visibility.</summary>
Namespace Windows
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
End Namespace

''' <summary>
''' Assigning MainWindow.WindowState only stores one of these three values; nothing else reacts to
''' it.
''' </summary>
Public Enum WindowState
    Normal
    Minimized
    Maximized
End Enum

''' <summary>
''' Both constructors discard their arguments, so every Thickness equals the default value and no
''' margin or border set by the code leaves a trace.
''' </summary>
Public Structure Thickness
    Public Sub New(Uniform As Double)
    End Sub
    Public Sub New(Left As Double, Top As Double, Right As Double, Bottom As Double)
    End Sub
End Structure

''' <summary>
''' Base of the element types: each property is a plain auto-property, so the code can set
''' visibility, text or values and read them back, but nothing is drawn or laid out.
''' </summary>
Public Class Element
    Public Property Visibility As Visibility
    Public Property Text As String
    Public Property SelectedIndex As Integer
    Public Property BorderThickness As Thickness
    Public Property Opacity As Double
    Public Property TabIndex As Integer
    Public Property Value As Double
    Public Property Margin As Thickness
End Class

Public Class Grid
    ''' <summary>
    ''' Row placement is accepted and ignored; the element keeps no row.
    ''' </summary>
    Public Shared Sub SetRow(E As Element, Row As Integer)
    End Sub
    Public Shared Sub SetRowSpan(E As Element, RowSpan As Integer)
    End Sub
End Class

Namespace Input
    Public Class Cursors
        ''' <summary>
        ''' As New with two names makes Wait and Arrow two distinct objects, so a cursor set to one
        ''' can be told apart from the other.
        ''' </summary>
        Public Shared Wait, Arrow As New Object
    End Class
End Namespace

' the WPF and MahApps types of Mod_Funktionen.vb's fields (with WPF's, the module would not load)
Public Class Frame
    Inherits Element
End Class

''' <summary>
''' Slider, brush, user control and window base carry no members; they only give field and parameter
''' types.
''' </summary>
Public Class Slider
End Class

Public Class SolidColorBrush
End Class

Public Class UserControl
End Class

Public Class MetroWindow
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
    ''' <summary>
    ''' Items is created with the menu item and can be filled but not replaced; Click is declared,
    ''' but nothing here raises it.
    ''' </summary>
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
    ''' <summary>
    ''' Ignores the tag and returns a new object on each call.
    ''' </summary>
    Public Shared Function GetLanguage(Tag As String) As XmlLanguage
        Return New XmlLanguage
    End Function
End Class

Public Class DependencyProperty
    ''' <summary>
    ''' Does nothing, so a language override made by the code has no effect.
    ''' </summary>
    Public Sub OverrideMetadata(ForType As Type, Metadata As FrameworkPropertyMetadata)
    End Sub
End Class

Public Class FrameworkElement
    Public Shared ReadOnly LanguageProperty As New DependencyProperty
End Class

Public Class clsThememanager
    ''' <summary>
    ''' Default_Red and Default_Green stay Nothing, and Initialize does nothing.
    ''' </summary>
    Public Shared Default_Red, Default_Green As Object
    Public Shared Sub Initialize()
    End Sub
End Class

Public Class Application
    ''' <summary>
    ''' Current stays Nothing unless assigned, and Shutdown does nothing.
    ''' </summary>
    Public Shared Property Current As Application
    Public Sub Shutdown()
    End Sub
End Class

Partial Public Class MainWindow
    Inherits MetroWindow
    ''' <summary>
    ''' As New with a list of names gives each name its own Element, so a visibility or text set on
    ''' one is not seen on another and can be asserted separately.
    ''' </summary>
    Public btnNotificationcenter, brdLoadingStart, TeBloVersion, GrUpdateHinweis, brdMATC, MATC_Loading,
        txtLoadingDetail_Loadingstatus, MI_StartAdminMode, txtLoading, MTI_LoadingScreen, PB_Loading, Percent_Loading,
        txtLoadingMini, GrLoadingMini As New Element
    Public brdLockScreen, BrdCenterSmall As New Border
    Public Frame_CenterSmall As New Frame
    ''' <summary>
    ''' These fields stay Nothing.
    ''' </summary>
    Public TabControl_Main, GridMainWindow, LayoutTransform, TeBloZoom, BrdZoom, FlyoutNotificationCenter, BadgeUser, Cursor As Object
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

Public Class Page_SearchResults
End Class

Public Class MainPage_Ressourcenmanager
End Class

Public Class MainPage_Kataster
End Class

Public Class Widget_FavoritePicture
End Class

Public Class WeatherData
End Class

Public Class BUColumnDetails
End Class

Partial Public Module Mod_Funktionen
    ''' <summary>Before the fields of Mod_Funktionen.vb (this file is compiled first): the exe's folder ends with a
    ''' separator as on Windows (the test host under Mono gives it without); ValtaRel.exe, whose version the module reads,
    ''' is the test assembly copied there by the project.</summary>
    Private ReadOnly ExeOrdner As String = ExeOrdnerMitTrenner()

    Private Function ExeOrdnerMitTrenner() As String
        ' AppDomain.BaseDirectory is read from the domain's setup, so writing ApplicationBase into
        ' the setup object reached through the non-public SetupInformationNoCopy changes what
        ' every later BaseDirectory call gives, e.g. /tmp/bin becomes /tmp/bin/.
        If Not AppDomain.CurrentDomain.BaseDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then
            Dim Setup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or
                Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain), AppDomainSetup)
            Setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory & IO.Path.DirectorySeparatorChar
        End If
        ' A directory that already ends with the separator is returned unchanged.
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    Public strSQL As String
    Public boolShowUpdateHinweis As Boolean

    ''' <summary>What the program showed: the titles and texts of its message boxes, then the MsgBox texts.</summary>
    Public Meldungen As New List(Of String)
    ''' <summary>The answer the user gives to a message box.</summary>
    Public Antwort As Boolean = True
    ''' <summary>
    ''' CloseApplication only sets this, so the process keeps running and a test can assert that the
    ''' program asked to close.
    ''' </summary>
    Public Beendet As Boolean

    Public Function ShowMessageBox(MW As Object, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        ' Recorded as title, colon and text, e.g. "Fertig: Ausführung der Funktion wurde
        ' abgeschlossen."; button texts and focus are ignored.
        Meldungen.Add(Title & ": " & MsgText)
        ' An already completed task, so code awaiting it continues at once, with Antwort taken as
        ' the chosen button.
        Return Task.FromResult(Antwort)
    End Function

    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        ' Only the prompt is recorded, with no title, and the result is Ok whatever Buttons asks
        ' for.
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function

    Public Sub CloseApplication()
        Beendet = True
    End Sub

    ''' <summary>
    ''' Status infos are not recorded in Meldungen, so tests cannot assert on them.
    ''' </summary>
    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
    End Sub

    Public Function OpenModulFile(Filename As String) As String
        ' E.g. Filename Abc under frontend path P gives P, Module, Abc, Abc.exe joined with the
        ' platform's separator.
        Return IO.Path.Combine(strActFrontendPath, "Module", Filename, Filename & ".exe")
    End Function

    Public Sub SetSliderZoom()
    End Sub

    Public Sub ShowZoomInfo(Obj As Object)
    End Sub

    Public Sub WriteInFlexiFilterIDUser(IDColumn As String, DG As Object, SQLCon As SqlClient.SqlConnection, Optional OnlySelectedItems As Boolean = True)
    End Sub

    Public Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        ' Always answers False, so every GIS version check fails.
        Return Task.FromResult(False)
    End Function

    Public Function GetUCFlexiFilter_GetFilter(UC As UC_Flexi) As String
        Return ""
    End Function

End Module

Public Module ModExcel
    Public Sub ExportToExcelHelper(DBObjectID As Long)
    End Sub
End Module

Public Module Mod_LockScreen
    ''' <summary>
    ''' No input window is shown; callers get Nothing.
    ''' </summary>
    Public Function LoadInputWindow(myPage As Object, Optional ShowCloseButton As Boolean = False) As List(Of String)
        Return Nothing
    End Function
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
End Module

Public Module Mod_PageSettings
    ''' <summary>
    ''' Always False: no page method is ever found.
    ''' </summary>
    Public Function FindPageMethod(obj As Object, memberName As String) As Boolean
        Return False
    End Function
End Module

Public Module Mod_Report
    ''' <summary>
    ''' Both report settings come back as the Boolean False, boxed as Object.
    ''' </summary>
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

Namespace Global.MahApps.Metro.Controls.Dialogs
    Public Class LoginDialogSettings
        Public AffirmativeButtonText, NegativeButtonText, DefaultText As String
        Public AnimateHide, AnimateShow As Boolean
        Public NegativeButtonVisibility As Object
    End Class

    ''' <summary>MahApps' input dialog, answered with Eingabe.</summary>
    Public Module DialogManager
        ''' <summary>
        ''' One shared value that every ShowInputAsync call returns, whatever the title or message;
        ''' it is Nothing until a test sets it and keeps the last test's value.
        ''' </summary>
        Public Eingabe As String
        Public Function ShowInputAsync(Window As Object, Title As String, Message As String, Optional Settings As LoginDialogSettings = Nothing) As Task(Of String)
            Return Task.FromResult(Eingabe)
        End Function
    End Module
End Namespace

Namespace Global.System.Windows.Forms
    ''' <summary>WinForms' folder dialog (no dialog shows under Xvfb): answered with the folder Ordner, or cancelled without one.</summary>
    Public Class FolderBrowserDialog
        ''' <summary>
        ''' Shared by all dialogs and kept between tests; tests reset it to Nothing, so later
        ''' dialogs cancel.
        ''' </summary>
        Public Shared Ordner As String
        Public Property SelectedPath As String
        Public Function ShowDialog() As DialogResult
            ' SelectedPath is assigned even on cancel, when it becomes Nothing.
            SelectedPath = Ordner
            Return If(Ordner Is Nothing, DialogResult.Cancel, DialogResult.OK)
        End Function
    End Class
End Namespace
