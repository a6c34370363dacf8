' Test-only stand-ins for the WPF names that Mod_Save.vb (compiled into this project) touches: a field is a
' StackPanel holding its UC_TextblockTitle (the tblSQLBuColumn ID) and its input UserControl, whose Content
' panel holds the inner control; Children.Add and Content set Parent as WPF does. UC_Flexi/DataGrid only
' for RefreshFlexiDatatable to compile.
Imports System.Collections.ObjectModel

Public Class FrameworkElement
    Public Property Parent As Object
    Public Property Tag As Object
End Class

Public Class UIElementCollection
    Inherits Collection(Of Object)
    Private ReadOnly Owner As FrameworkElement
    Public Sub New(Owner As FrameworkElement)
        Me.Owner = Owner
    End Sub
    ''' <summary>
    ''' Collection(Of T) routes both Add and Insert through InsertItem, so every child gets Owner as
    ''' its Parent before it is stored. The assignment is late-bound because items are typed Object.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As Object)
        item.Parent = Owner
        MyBase.InsertItem(index, item)
    End Sub
End Class

Public Class StackPanel
    Inherits FrameworkElement
    ''' <summary>
    ''' The auto-property initializer runs during construction, so Me is this panel and each child
    ''' added later has the panel as its Parent.
    ''' </summary>
    Public ReadOnly Property Children As New UIElementCollection(Me)
End Class

Public Class Grid
    Inherits FrameworkElement
    Public ReadOnly Property Children As New UIElementCollection(Me)
End Class

Public Class UserControl
    Inherits FrameworkElement
    Private _Content As Object
    ''' <summary>
    ''' Setting Content also makes this control the value's Parent. Field building therefore yields
    ''' the chain inner control → Grid → input UserControl → StackPanel, with the title as the
    ''' panel's first child.
    ''' </summary>
    Public Property Content As Object
        Get
            Return _Content
        End Get
        Set(value As Object)
            _Content = value
            value.Parent = Me
        End Set
    End Property
End Class

Public Class UC_TextblockTitle
    Inherits UserControl
    Public Property UC_ColumnID As Long
    Public Property UC_Text As String
End Class

Public Class UC_Combobox
    Inherits UserControl
    Public Property UC_OnlyListValues As Boolean
End Class

Public Class UC_DatePicker : Inherits UserControl : End Class
Public Class UC_TextboxNumbers : Inherits UserControl : End Class
Public Class UC_TextboxCurrency : Inherits UserControl : End Class
Public Class UC_TextboxText : Inherits UserControl : End Class
Public Class UC_TextboxLabel : Inherits UserControl : End Class
Public Class UC_TextboxMail : Inherits UserControl : End Class
Public Class UC_TextboxTextAutosize : Inherits UserControl : End Class
Public Class UC_ToggleSwitch : Inherits UserControl : End Class

Public Class TextBox
    Inherits FrameworkElement
    Public Property Text As String
End Class

Public Class DatePicker
    Inherits FrameworkElement
    Public Property SelectedDate As Date?
End Class

Public Class ComboBox
    Inherits FrameworkElement
    Public ReadOnly Property Items As New List(Of Object)
    ''' <summary>
    ''' Starts at -1, as a ComboBox with nothing selected.
    ''' </summary>
    Public Property SelectedIndex As Integer = -1
    Public Property SelectedValue As Object
    Public Property Text As String
End Class

Namespace MahApps.Metro.Controls
    Public Class ToggleSwitch
        Inherits FrameworkElement
        Public Property IsOn As Boolean
    End Class
End Namespace


Partial Public Class UC_Flexi
    ''' <summary>
    ''' Returns a new empty table; the members below do nothing or return an empty string, so calls
    ''' from the refresh code compile and run without effect.
    ''' </summary>
    Public Function GetDT() As DataTable
        Return New DataTable
    End Function
    Public Function GetActFlexiSource() As String
        Return ""
    End Function
    Public Sub RefreshDataTable(IDField As String, ID As Long, SourceSQL As String, dt As DataTable, boolNew As Boolean, Conn As Object, Filter As Object)
    End Sub
    Public Sub BuildGrid(Modul As String, SourceID As Long, DBObjectID As Long, a As Boolean, b As Long, c As Long, d As Long, e As Boolean)
    End Sub
    Public Sub ResizeDatagridColumns()
    End Sub
    Public Sub SetFocusonID(ID As Long, ColumnIndex As Integer, s As String, b As Boolean)
    End Sub
End Class

Public Module Mod_Ressourcenmanager_Funktionen
    ''' <summary>
    ''' Starts as an empty string, unlike strType, which stays Nothing until assigned.
    ''' </summary>
    Public strSQL As String = ""
    Public strType As String
End Module
