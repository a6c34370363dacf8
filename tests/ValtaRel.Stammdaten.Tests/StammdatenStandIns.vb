' Test-only stand-ins for the WPF names (WPF does not load under Mono) and the members of 011's Friend modules that
' the 011 files compiled into this project touch (Mod_Save.vb, clsMainPagePropertys.vb, the Kunden page's database
' part MainPage_Kunden.11.xaml.vb with VorlageZReO_MainPage_Kunden.xaml.vb), beside the field stand-ins of
' ../ValtaRel.Tests/SaveStandIns.vb. ShowMessageBox answers from Antworten and keeps the texts shown.
Imports System.Collections.ObjectModel

Namespace Global.System.Windows
    Public Class RoutedEventArgs
        Inherits EventArgs
        Public Property OriginalSource As Object
    End Class
End Namespace

Namespace Global.System.Windows.Controls
    Public Class Page
    End Class
End Namespace

Namespace Global.System.Windows.Threading
    Public Class DispatcherTimer
        Public Property Tag As Object
    End Class
End Namespace

Public Class DataGrid
    Public Property SelectedIndex As Integer = -1
    Public ReadOnly Property Items As New List(Of Object)
    Public ReadOnly Property SelectedItems As New List(Of Object)
End Class

''' <summary>The members of the Kunden page's other partial files (XAML, startup) that its database part calls.</summary>
Partial Public Class MainPage_Kunden
    Public UC_Flexi As New UC_Flexi
    Private Sub FillAndUpdateAnrede()
    End Sub
    Private Sub FillBTsFirstTime()
    End Sub
End Class

Public Module Mod_PageSettings
    Public Function FindModulname(ByVal lngDBObjectID As Object) As String
        Return ""
    End Function
    Public Sub LoadPageSettings(Modul As String)
    End Sub
End Module

Public Module Mod_Funktionen
    Public strActSQLiteDatabase, strActServer, strActDatabase, strActSQLUser, strActSQLPassword, strActModul, strActUsername As String
    Public lngActUserID, lngActDBObjectID, lngActClientID, lngActSourceID As Long
    Public lngActYear As Long = Now.Year
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public boolAllowWriteHistory, boolLockRefreshDG As Boolean
    Public CurrentWindow As Object

    ''' <summary>The answers ShowMessageBox gives, in turn (True: the first button); empty: True.</summary>
    Public Antworten As New Queue(Of Boolean)
    ''' <summary>The texts ShowMessageBox showed.</summary>
    Public Meldungen As New List(Of String)

    Public Function ShowMessageBox(MW As Object, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        Meldungen.Add(MsgText)
        Return Task.FromResult(If(Antworten.Count > 0, Antworten.Dequeue(), True))
    End Function

    ''' <summary>As 011's: the column ID of the title at Children(0) of the field's StackPanel, else 0.</summary>
    Public Function GetBUColumnID(UC As UserControl) As Long
        Dim sp As StackPanel = TryCast(UC.Parent, StackPanel)
        Dim UCTitle As UC_TextblockTitle = If(sp Is Nothing OrElse sp.Children.Count = 0, Nothing, TryCast(sp.Children(0), UC_TextblockTitle))
        Return If(UCTitle Is Nothing, 0, UCTitle.UC_ColumnID)
    End Function

    Public Function CopyMedia(AreaID As Long, lngOldID As Long, lngNewID As Long, Conn_SQL As SqlClient.SqlConnection) As Task
        Return Task.CompletedTask
    End Function

    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
    End Sub
End Module
