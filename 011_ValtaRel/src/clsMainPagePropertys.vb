' Holds the state one module page carries while open: its database object id and the module name
' derived from it at construction, the current and previous record ids, the bound DataGrid, lists
' for change tracking and a Merkliste, and flags for what the page allows. Two further plain
' records describe columns. BUColumnDetails covers edit fields (caption, editability, required
' flag, default, bulk update), and FlexiColumnDetails covers grid column layout and formatting.
Imports System.Windows.Controls

Public Class clsMainPagePropertys

    ''' <summary>
    ''' strModulname is set only here, from the id passed in, so assigning lngDBObjectID later does
    ''' not refresh it.
    ''' </summary>
    Public Sub New(dbObjectId As Long)
        lngDBObjectID = dbObjectId
        strModulname = FindModulname(dbObjectId)
    End Sub

    Public Property lngDBObjectID As Long
    Public Property ObjPage As Object
    Public Property lngSourceID As Long
    Public Property strTableIDField As String
    Public Property strModulname As String
    Public Property lngAreaID As Long
    'Wird für alle Listen benötigt

    Public Property lngActID As Long
    Public Property strActID As String
    Public Property lngOldID As Long
    Public Property strOldID As String
    Public Property DGFlexi As DataGrid
    Public Property strOpenArgs As String
    ''' <summary>
    ''' Both lists are created with the instance, so callers can add to them without a null check.
    ''' </summary>
    Public Property lstCheckChanges As New List(Of Object)
    Public Property lstMerkliste As New List(Of Long)
    'Ansicht einer Modulseite

    Public Property boolAllowChanges As Boolean

    Public Property boolDontAllowSelectionChange As Boolean

    Public Property boolNew As Boolean
    Public Property boolCopy As Boolean
    Public Property boolDelete As Boolean
    Public Property boolSaveAndNext As Boolean
    ''' <summary>
    ''' New Boolean is simply False.
    ''' </summary>
    Public Property boolShowDelete As New Boolean

End Class

Public Class BUColumnDetails

    Public Property ColumnName As String
    ''' <summary>
    ''' ColumnType is a Byte here but a String in FlexiColumnDetails, so values cannot be copied
    ''' between the two directly.
    ''' </summary>
    Public Property ColumnType As Byte
    Public Property LabelCaption As String
    Public Property Editierbar As Boolean
    Public Property Pflichtfeld As Boolean
    Public Property ToolTip As String
    Public Property ColumnSizeSQL As Double
    Public Property ParentID As Long
    Public Property DefaultValue As String
    Public Property AllowBulkUpdate As Boolean

End Class

Public Class FlexiColumnDetails
    Public Property ColumnName As String
    Public Property MaxWidth As Integer
    Public Property OrderPosition As Integer
    Public Property Format As String
    Public Property DefaultWidth As Integer
    Public Property Foreground As String
    Public Property FlexiColumnID As Integer
    Public Property ColumnCaption As String
    Public Property ColumnType As String
    Public Property Check As Boolean
    Public Property Show As Boolean
    Public Property PrimaryKey As Boolean
    Public Property Locked As Boolean
    Public Property Visible As Boolean
    Public Property MinWidth As Integer
    Public Property FontWeight As String
    Public Property FlexiSourceID As Integer
    Public Property ColumnAlignment As Integer
    Public Property FlexiColIDPK As String
    Public Property FromTableName As String
    Public Property Funktion As String
    Public Property AllowChangeVisibility As Boolean
    Public Property Formel As String
    Public Property BUColumnID As Integer
End Class
