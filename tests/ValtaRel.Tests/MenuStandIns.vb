' Test-only stand-ins for the names that Mod_CreateMenu.vb (compiled into this project) touches: WPF's Menu,
' MenuItem and Button (WPF does not load under Mono), 011's MainWindow/Page_Portal, and the members of 011's
' Mod_Funktionen, which cannot load under Mono (its fields are of WPF types), also those Mod_Save.vb reads.
Public Enum Visibility
    Visible
    Hidden
    Collapsed
End Enum

Public Class RoutedEventArgs
    Inherits EventArgs
End Class

Public Class MenuItem
    Public Property Header As Object
    Public Property Tag As Object
    Public Property Visibility As Visibility
    Public ReadOnly Property Items As New List(Of MenuItem)
    Public Event Click(sender As Object, e As RoutedEventArgs)
End Class

Public Class Menu
    Public Property Visibility As Visibility
    Public ReadOnly Property Items As New List(Of MenuItem)
End Class

Public Class Button
    Public Property Tag As Object
    Public Property Opacity As Double
    Public Property ToolTip As Object
End Class

Partial Public Class MainWindow
    Public ReadOnly Property MenuMain As New Menu
    Public Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
    End Sub
End Class

Public Class Page_Portal
    Public Sub LoadElements_Favoriten()
    End Sub
End Class

Partial Public Module Mod_Funktionen
    Public MainWindow_Global As New MainWindow
    Public Page_Portal_Global As Page_Portal
    Public lstAllMenus As New List(Of MenuItem)
    Public boolAdminMode As Boolean
    Public strActSQLiteDatabase, strActServer, strActDatabase, strActSQLUser, strActSQLPassword As String
    Public lngActUserID, lngActDBObjectID As Long
    ''' <summary>The modules the user may not open (011 asks the SQL Server in CheckIsModulAccess).</summary>
    Public lstNoAccess As New List(Of Long)
    ' for Mod_Save.vb (SaveStandIns.vb)
    Public strActUsername As String
    Public lngActClientID As Long
    Public lngActYear As Long = Now.Year
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public boolAllowWriteHistory, boolLockRefreshDG As Boolean

    ''' <summary>As 011's: the column ID of the title at Children(0) of the field's StackPanel, else 0.</summary>
    Public Function GetBUColumnID(UC As UserControl) As Long
        Dim sp As StackPanel = TryCast(UC.Parent, StackPanel)
        Dim UCTitle As UC_TextblockTitle = If(sp Is Nothing OrElse sp.Children.Count = 0, Nothing, TryCast(sp.Children(0), UC_TextblockTitle))
        Return If(UCTitle Is Nothing, 0, UCTitle.UC_ColumnID)
    End Function

    Public Function CopyMedia(AreaID As Long, lngOldID As Long, lngNewID As Long, Conn_SQL As SqlClient.SqlConnection) As Threading.Tasks.Task
        Return Threading.Tasks.Task.CompletedTask
    End Function

    Public Function CheckIsModulShow(DBObjectID As Long) As Object
        Return True
    End Function

    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        Return Not lstNoAccess.Contains(DBObjectID)
    End Function

    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
    End Sub

    Public Sub DeleteFavMenu(MenuID As Long)
    End Sub
End Module
