' Test-only stand-ins for the WPF names (WPF does not load under Mono) and 011's modules that the e-invoice import page
' (SubPage_ImportERechnung.xaml.vb, compiled into this project) touches: plain classes that keep what is set on them.
' The page's named controls come from its own SubPage_ImportERechnung.xaml (XamlStandIn.vb); the add dialog is answered
' with Dateien.

Namespace Global.System.Windows
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum
    Public Structure Thickness
        Public Sub New(Left As Double, Top As Double, Right As Double, Bottom As Double)
        End Sub
    End Structure
    Public Class FontWeights
        Public Shared SemiBold As Object = "SemiBold"
    End Class
    Public Class DragEventArgs
        Inherits RoutedEventArgs
        Public Property Data As Object
    End Class
    Public Class DataFormats
        Public Const FileDrop As String = "FileDrop"
    End Class
    Public Class UIElement
        Public Shared OpacityProperty As New Object
    End Class
    Public Class Application
        Public Shared ReadOnly Property Current As New Application
        Public Function TryFindResource(key As Object) As Object
            Return Nothing
        End Function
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

Namespace Global.System.Windows.Controls
    Partial Public Class Page
        Public Property NavigationService As Object
        Public Function FindResource(key As Object) As Object
            Return Nothing
        End Function
    End Class
    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class
    Public Class TextBlock
        Inherits Global.ValtaRel.FrameworkElement
        Public Property Text As String
        Public Property FontSize As Double
        Public Foreground, FontWeight As Object
        Public Property Margin As Thickness
    End Class
    Public Class Border
        Inherits Global.ValtaRel.FrameworkElement
        Public Property Child As Object
        Public Sub BeginAnimation(dp As Object, Animation As Object)
        End Sub
    End Class
    Public Class Button
        Inherits Global.ValtaRel.FrameworkElement
        Public Property IsEnabled As Boolean = True
        Public Property Content As Object
    End Class
    Public Class Image
    End Class
    Public Class MenuItem
        Inherits Global.ValtaRel.FrameworkElement
        Public Header, Template, Icon As Object
        Public Event Click As EventHandler
    End Class
    Public Class ContextMenu
        Public Template, LayoutTransform As Object
        Public Property IsOpen As Boolean
        Public ReadOnly Property Items As New List(Of Object)
    End Class
End Namespace

Namespace Global.System.Windows.Input
    Public Class MouseButtonEventArgs
        Inherits RoutedEventArgs
    End Class
End Namespace

Namespace Global.System.Windows.Media
    Public Class ScaleTransform
        Public Sub New(x As Double, y As Double)
        End Sub
    End Class
End Namespace

Namespace Global.System.Windows.Media.Animation
    Public Class DoubleAnimation
        Public Sub New(Value As Double, Duration As TimeSpan)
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

''' <summary>The row 011's UC_ElementAssigned shows per invoice: title, status text on the right, GrObjects with the messages, DDB menu.</summary>
Public Class UC_ElementAssigned
    Inherits FrameworkElement
    Public UC_Title, UC_ImageSource, UC_SubBorderRightText As String
    Public UC_IsImageVisibility, UC_IsBorderVisibility, UC_IsEditDDBVisibility, UC_IsLeftHinweisBorderVisibility, UC_SubBorderRightVisible As Visibility
    Public UC_ShowMouseOverEffect, IsEnabled As Boolean
    Public UC_ImageHeight, UC_SubBorderRightWidth, Opacity As Double
    Public UC_SubBorderRightBackcolor, UC_SubBorderRightForeground, UC_LeftHinweisBorderBackground, ToolTip As Object
    Public Property HorizontalAlignment As HorizontalAlignment
    Public Property Margin As Thickness
    Public ReadOnly Property GrObjects As New Grid
    Public ReadOnly Property DDB As New ContextMenu
    Public Event MouseLeftButtonUp As EventHandler
End Class

Partial Public Class Grid
    Public Property Visibility As Visibility
End Class

Public Class UC_ElementNotAssigned
    Inherits FrameworkElement
    Public Property Visibility As Visibility
End Class

Public Class UC_InfoLabel
    Inherits FrameworkElement
    Public UC_Title, UC_ImageSource As String
    Public Property UC_TitleForeground As Object
    Public Property Margin As Thickness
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

Public Class clsThememanager
    Public Shared Default_SlateGray_Light, Default_SlateGray, Default_Black, Default_Green, Default_Red_Light1, Default_Red, Default_Yellow_Dark2 As New Object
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
    ' As 011's: the program's folder with its closing separator (the test host gives it without).
    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Public strActApplicationTempPath As String = IO.Path.GetTempPath()
    Public boolSingleMode As Boolean
    Public dblActZoomValue As Double = 1

    Public Sub MsgBox(Prompt As Object)
        Meldungen.Add(CStr(Prompt))
    End Sub
    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "", Optional SleepTime As Integer = 30, Optional ShowWaitCursor As Boolean = True)
    End Sub
    Public Sub SetMTCForecolor(sender As Object, e As SelectionChangedEventArgs)
    End Sub
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
    Public Function LoadInputWindow(myPage As Object, Optional ShowCloseButton As Boolean = False) As List(Of String)
        Return Nothing
    End Function
    Public Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")
    End Sub
End Module

Partial Public Module Mod_PageSettings
    Public Sub SubPageLoadStartParameter(ByVal Page As Object, ByVal DBObjectID As Long, ByVal TeBloStartMenu As TextBlock, Optional Title As String = "", Optional SaveVerlauf As Boolean = False)
    End Sub
End Module
