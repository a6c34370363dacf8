' Stands in for the WPF names 006's ModXML.vb, MainWindow.xaml.vb, MainWindow.VersionDrive.xaml.vb and Page_ShapeImport.xaml.vb reach
' (the rest of the window: MainWindow.xaml, its other partial files, the MetroWindow base; the page's XAML; WPF's message
' box, which here throws its text), since WPF cannot load under Mono. MustInherit keeps xunit from reflecting over the
' WPF-typed handlers; the tests use Friend subclasses. Names in namespace GalriTix win over the files' imported WPF ones.
Partial Public MustInherit Class MainWindow
    Public TB_Modul_2 As New Element, FlyoutPoiInfo As New Element, FlyoutDrive As New Element
    Public brdChildForm, Start_Drive, Follow_Drive, Speed_Drive, Slider_Drive, txtSearchPOIs, cboTracking As Object
    Private Sub InitializeComponent()
    End Sub
    Private Sub RefreshTracking(sender As Object, Optional boolSetMaximumSlider As Boolean = False)
    End Sub
End Class

' Page_ShapeImport.xaml's named elements and Page base; TextBox and ListView stand for the WPF controls in its fields and parameters.
Partial Public MustInherit Class Page_ShapeImport
    Public LV_Datafields As New ListView
    Public UC_Title, UC_Beschreibung, UC_TipText, UC_ClientID, UC_Farbe, UC_Markergröße, UC_ShapeFile, UC_Transparenz As Object
    Public SP_DataAssignment, SP_Datafields, brdColor, brdLoading, Cursor As Object
End Class

Public Class ListView
    Public Items As New List(Of Object)
End Class

Public Class TextBox
    Public Text As String
    Public Sub [AddHandler](Ereignis As Object, Handler As [Delegate])
    End Sub
End Class

Public Class MetroWindow
    Public Title As String
    Public WindowState As WindowState = WindowState.Normal
    Public Topmost As Boolean
End Class

Public Enum WindowState
    Normal
    Minimized
    Maximized
End Enum

Public Class Element
    Public Text As String
    Public IsOpen As Boolean = True
End Class

Namespace Windows
    Public Class MessageBox
        Public Shared Sub Show(ParamArray args As Object())
            Throw New InvalidOperationException(CStr(args(0)))
        End Sub
    End Class
    Public Class Application
        Public Shared Current As Object
    End Class
    Public Enum MessageBoxButton
        OK
    End Enum
    Public Enum MessageBoxImage
        [Error]
    End Enum
End Namespace
