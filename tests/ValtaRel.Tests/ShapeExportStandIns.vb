' Test-only stand-ins for the names that Mod_Funktionen.ShapeExport.vb (ExportShape, compiled into this project) touches
' beside those of MenuStandIns.vb: WPF's DataGrid, 011's UC_Map and Kataster main page (WPF controls), and the
' members of 011's Mod_Funktionen it reads. GetHeaderData repeats 011's Mod_Funktionen.Oberflaeche (a file that needs WPF).
Public Class DataGrid
    Public Property SelectedIndex As Integer
    Public ReadOnly Property Items As New List(Of Object)
    Public ReadOnly Property SelectedItems As New List(Of Object)
End Class

Public Class UC_Map
    Public DicKatasterGeoDaten As New Dictionary(Of Long, String)
End Class

Public Class MainPage_Kataster
    Public ReadOnly Property getUC_Map As New UC_Map
    Public strActKatasterShortName As String
    Public lstMaßnahmenliste As New List(Of Long)
    Public lstKatasterValues As New List(Of String)
    Public DicKatasterIDFields As New Dictionary(Of Long, String)
    Public DicKatasterKopfdatenFields As New Dictionary(Of String, String)
    Public DicKatasterFieldTitles As New Dictionary(Of String, String)
End Class

Partial Public Module Mod_Funktionen
    Public strActApplicationPath, strActBackendPath, strActClientname, strActModul As String
    Public CurrentWindow As Object

    Public Function ShowMessageBox(MW As Object, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        Return Task.FromResult(True)
    End Function

    Public Sub SetLoadingMainWindow(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 30, Optional ShowProgressbar As Boolean = False, Optional dblProgress As Double = 0, Optional RecalcAll As Boolean = True)
    End Sub

    Public Function GetHeaderData(DG As DataGrid, Index As Long, DGFieldName As String) As String
        Dim strData As String = ""
        Try
            strData = Nz(DG.SelectedItems(Index)(DGFieldName), Nothing)
        Catch
        End Try
        Return strData
    End Function
End Module
