' Build staging only (issue 13), compile-only placeholders: the shell names these classes and members,
' whose files are still out of the build (ValtaRel.vbproj, OutArea14/15/16). Each placeholder leaves this
' file when its real file comes in (issues 14-16); the file goes when it is empty.
Partial Public Class UC_Media
    Inherits UserControl
    ' Read by MainPage_Schadenmanager (issue 15); the real field is in uc_media.xaml.vb (issue 14).
    Public lstMedia As List(Of String)
    ' Used by MainPage_Einsatzmanager (issue 15); the real members are in uc_media.xaml(.vb) (issue 14).
    Friend GridMedia As Grid
    Public Sub SetSubLabel(Caption As String)
        Throw New NotSupportedException("uc_media.xaml.vb is not yet in the build (issue 14).")
    End Sub
    Public Sub ResetMedia()
        Throw New NotSupportedException("uc_media.xaml.vb is not yet in the build (issue 14).")
    End Sub
    ' Called by MainPage_Auftragsmanager (issue 15); the real method is in uc_media.xaml.vb (issue 14).
    Public Sub SearchMedia(lngAreaID As Long, Optional lngID As Long = 0, Optional strID As String = "", Optional TabControl As Object = Nothing, Optional Dokumentenmanagement As Boolean = False, Optional ShowFavMenu As Boolean = True, Optional ShowAdd As Boolean = True)
        Throw New NotSupportedException("uc_media.xaml.vb is not yet in the build (issue 14).")
    End Sub
End Class
Partial Public Class SubPage_Einsatzmanager_Strassenfilter
    Inherits Page
End Class
Partial Public Class ClsDynamicContextMenu
    ' Called by UC_Flexi's "select all" menu entry; the real method is in ClsDynamicContextMenu.vb (issue 16).
    Public Sub SelectAll_MultiSelect(sender As Object, e As RoutedEventArgs)
        Throw New NotSupportedException("ClsDynamicContextMenu.vb is not yet in the build (issue 16).")
    End Sub
End Class
Partial Public Class Page_CheckAndShowMassenänderung
    Inherits Page
End Class
Module AreasOutOfBuild_Functions
    ' Startup steps of MainWindow.StartBackgroundStartupTasks; issue 16 names them among the MainSettings
    ' functions defined nowhere. RunBackgroundStartupStep logs the exception and goes on.
    Public Sub CleanOldTransfers(SQLConn As SqlClient.SqlConnection, boolSilent As Boolean)
        Throw New NotSupportedException("CleanOldTransfers: issue 16")
    End Sub
    Public Sub StartUpdate(SQLConn As SqlClient.SqlConnection)
        Throw New NotSupportedException("StartUpdate: issue 16")
    End Sub
    Public Sub CheckBackupRestore(strServer As String, strDatabase As String, strUser As String, strPassword As String, SQLConn As SqlClient.SqlConnection)
        Throw New NotSupportedException("CheckBackupRestore: issue 16")
    End Sub
    ' ClsDynamicFunctions.GetExcelReport: the real one is in ModExcel.vb (issue 14, with the Excel stand-in).
    Public Sub ExportToExcelHelper(DBObjectID As Long)
        Throw New NotSupportedException("ModExcel.vb is not yet in the build (issue 14).")
    End Sub
End Module
Module ModExcel
    ' Page_Ressourcenmanager.ExcelExport (issue 15); the real module is ModExcel.vb (issue 14): this
    ' placeholder module goes when ModExcel.vb comes in.
    Public Sub ExportFlexiToExcelHelper(exportFlexi As UC_Flexi)
        Throw New NotSupportedException("ModExcel.vb is not yet in the build (issue 14).")
    End Sub
End Module
