' Test-only stand-ins for the names that ClsDynamicFunctions.vb and clsModuleUpdater.vb (compiled into this
' project) touch beside those of the other stand-in files: members of 011's MainWindow, UC_Flexi and of its
' Friend modules, which cannot load under Mono (WPF). OpenModulFile takes the first place 011's own looks at.
Partial Public Class MainWindow
    ''' <summary>
    ''' Typed as Object because the WPF controls they stand for cannot load here; the compiled files
    ''' only need the names to exist.
    ''' </summary>
    Public TabControl_Main, GridMainWindow, LayoutTransform, TeBloZoom, BrdZoom, FlyoutNotificationCenter As Object
    Public Property Visibility As Visibility
    Public Sub MenuClick(strModul As String, lngDBObjectID As Long)
    End Sub
End Class

Partial Public Class UC_Flexi
    Public Property GetDGMain As Object
    Public Sub RefreshColumn()
    End Sub
End Class

Partial Public Module Mod_Funktionen
    Public strActIniPath, strActOpenArgs, strLastActModul, strActFrontendPath As String
    Public dblActZoomValue As Double
    Public lngActGISVersion As Long

    ''' <summary>
    ''' Builds frontend/Module/name/name.exe; with strActFrontendPath "/tmp/r/" and "Planer" this
    ''' gives "/tmp/r/Module/Planer/Planer.exe", the path LaunchTests writes its script to.
    ''' </summary>
    Public Function OpenModulFile(Filename As String) As String
        Return IO.Path.Combine(strActFrontendPath, "Module", Filename, Filename & ".exe")
    End Function

    ''' <summary>
    ''' The loading overlay, zoom and filter calls of the launched code do nothing here.
    ''' </summary>
    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 30, Optional ShowWaitCursor As Boolean = True)
    End Sub

    Public Sub SetSliderZoom()
    End Sub

    Public Sub ShowZoomInfo(Obj As Object)
    End Sub

    Public Sub WriteInFlexiFilterIDUser(IDColumn As String, DG As Object, SQLCon As SqlClient.SqlConnection, Optional OnlySelectedItems As Boolean = True)
    End Sub

    Public Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")
    End Sub

    ''' <summary>
    ''' The GIS check always reports the required version as missing, as an already completed task.
    ''' </summary>
    Public Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        Return Task.FromResult(False)
    End Function

    Public Function GetUCFlexiFilter_GetFilter(UC As UC_Flexi) As String
        ' Always hands back an empty filter.
        Return ""
    End Function
End Module

Public Module ModExcel
    Public Sub ExportToExcelHelper(DBObjectID As Long)
    End Sub
End Module

Public Module Mod_LockScreen
    ''' <summary>
    ''' Returns Nothing, as if the input window gave back no values.
    ''' </summary>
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
    ''' <summary>
    ''' Both report settings come back as a boxed False.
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
