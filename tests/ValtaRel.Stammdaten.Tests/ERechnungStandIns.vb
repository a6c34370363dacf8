' Test-only stand-ins for the WPF names (WPF does not load under Mono) and 011's names that the e-invoice import page
' (SubPage_ImportERechnung.xaml.vb, compiled into this project) touches beyond WpfStandIns.vb/StammdatenStandIns.vb:
' plain classes that keep what is set on them. The page's named controls come from its own SubPage_ImportERechnung.xaml
' (XamlStandIn.vb); the add dialog is answered with Dateien.

Namespace Global.System.Windows
    Public Class DragEventArgs
        Inherits RoutedEventArgs
        Public Property Data As Object
    End Class
    Public Class DataFormats
        Public Const FileDrop As String = "FileDrop"
    End Class
    Public Class Clipboard
        Public Shared Function GetDataObject() As Object
            Return Nothing
        End Function
        Public Shared Function ContainsFileDropList() As Boolean
            Return False
        End Function
        Public Shared Function GetFileDropList() As Specialized.StringCollection
            Return New Specialized.StringCollection
        End Function
        Public Shared Sub Clear()
        End Sub
    End Class
End Namespace



Namespace Global.Microsoft.Win32
    ''' <summary>WPF's file dialog: answered with Dateien, cancelled when there are none.</summary>
    Public Class OpenFileDialog
        Public Shared Dateien As String()
        Public Property Multiselect As Boolean
        Public ReadOnly Property FileNames As String() = Dateien
        Public Function ShowDialog() As Boolean?
            Return Dateien IsNot Nothing
        End Function
    End Class
End Namespace

Public Class UC_InfoLabel
    Inherits UserControl
    Public UC_Title, UC_ImageSource As String
    Public Property UC_TitleForeground As Object
End Class

Public Class SubPage_ImportERechnung_ChooseLieferant
End Class

''' <summary>003's file icon maker needs WPF's BitmapImage; the page takes only the icon's path from it.</summary>
Public Class DragAndDropImageWithPath
    Public Property Path As String
    Public Shared Function GetWinIconWithPath(filePath As String, saveDirectory As String) As DragAndDropImageWithPath
        Return New DragAndDropImageWithPath
    End Function
End Class

''' <summary>The page's named controls that WPF generates from its XAML (011's obj/*.g.vb), made by XamlStandIn.</summary>
Partial Public Class SubPage_ImportERechnung
    Inherits Page
    Friend Grid_Page, GrHeader As Grid
    Friend TeBloTitle, DropTextDrop As TextBlock
    Friend btnAdd, btnAbort, btnImport As Button
    Friend SP_Elements As StackPanel
    Friend brdDragDrop As Border
    Friend UC_NoData As UC_ElementNotAssigned
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_ImportERechnung.xaml")
    End Sub
End Class

Partial Public Module Mod_Funktionen
    Public strActBackendPath As String
    Public strActApplicationTempPath As String = IO.Path.GetTempPath()
End Module
