' Test-only stand-ins for the names that Mod_CreateMenu.vb (compiled into this project) touches: WPF's Menu,
' MenuItem and Button (WPF does not load under Mono), 011's MainWindow/Page_Portal, and the members of 011's
' Mod_Funktionen, which cannot load under Mono (its fields are of WPF types).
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

Public Class MainWindow
    Public ReadOnly Property MenuMain As New Menu
    Public Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
    End Sub
End Class

Public Class Page_Portal
    Public Sub LoadElements_Favoriten()
    End Sub
End Class

Public Module Mod_Funktionen
    Public MainWindow_Global As New MainWindow
    Public Page_Portal_Global As Page_Portal
    Public lstAllMenus As New List(Of MenuItem)
    Public boolAdminMode As Boolean
    Public strActSQLiteDatabase, strActServer, strActDatabase, strActSQLUser, strActSQLPassword As String
    Public lngActUserID, lngActDBObjectID As Long
    ''' <summary>The modules the user may not open (011 asks the SQL Server in CheckIsModulAccess).</summary>
    Public lstNoAccess As New List(Of Long)

    Public Function CheckIsModulShow(DBObjectID As Long) As Object
        Return True
    End Function

    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        Return Not lstNoAccess.Contains(DBObjectID)
    End Function

    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green")
    End Sub

    Public Sub DeleteFavMenu(MenuID As Long)
    End Sub
End Module
