' Shows a field title as a WPF user control whose XAML binds to its own properties, each setter
' raising PropertyChanged only when the value actually changes. All visibility properties start
' Collapsed, so the edit, info, add, lock, color and numbering buttons appear only after a caller
' sets them. Edit and info clicks store the lowercased button tag in the shared strActEditControl
' and choose a page or function from its prefix. The color button writes the picked color into a
' database column found through UC_EditColorColumnID and then rebuilds the module's grid. The
' numbering button fills a sibling field from a stored procedure, and both handlers rely on fixed
' parent and child positions in the visual tree.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports cyneren.base

Public Class UC_TextblockTitle
    Inherits clsGUIItem
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Backing fields for the bindable properties below; their defaults are what the XAML shows
    ''' until a caller assigns something else.
    ''' </summary>
    Private UC_Text_Value As String = String.Empty
    Private UC_IsAllowNullVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsAdminVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsEditableVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsInfoVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsInfoToolTipVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsAddVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsEditColorVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsEditColorEnabled_Value As Boolean = True
    Private UC_IsLockVisibility_Value As Visibility = Visibility.Collapsed
    Private UC_IsAutoHochzählenVisibility_Value As Visibility = Visibility.Collapsed
    ''' <summary>
    ''' NaN is the WPF value for automatic width, so the title sizes to its text until a real width
    ''' is given.
    ''' </summary>
    Private UC_TextblockWidth_Value As Double = Double.NaN
    Private UC_IsAllowLock_Value As Boolean = False
    Private UC_EditableToolTipText_Value As String = "Editieren"
    Private UC_AddToolTipText_Value As String = "Hinzufügen"
    Private UC_ToolTip_Value As String = String.Empty
    Private UC_EditTag_Value As String = String.Empty
    Private UC_InfoTag_Value As String = String.Empty
    Private UC_InfoToolTip_Value As String = String.Empty
    Private UC_FieldID_Value As String = String.Empty
    Private UC_EditColorColumnID_Value As String = String.Empty
    ''' <summary>
    ''' Starts as a shared theme brush; the setter replaces it with a freshly converted brush rather
    ''' than keeping the caller's instance.
    ''' </summary>
    Private UC_EditColorBackground_Value As SolidColorBrush = clsThememanager.Default_WhiteSmoke
    Private UC_ColumnID_Value As Long
    Private UC_GUIItemID_Value As Long
    ''' <summary>
    ''' Public so that code outside this control can read the lock state, which btnLock_Click
    ''' toggles.
    ''' </summary>
    Public boolLockActivated As Boolean = False
    ''' <summary>
    ''' One-shot argument for the next "dbobjectid_" edit click: btnEdit_Click passes it to
    ''' MakeFunction and then empties it, so later clicks get an empty string unless it is set
    ''' again.
    ''' </summary>
    Public UC_EditTagOpenArgs As String = String.Empty

    ''' <summary>
    ''' Setting DataContext to the control itself lets the XAML bind directly to the UC_ properties,
    ''' and PropertyChanged keeps those bindings current.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' Gives outside code direct access to the inner TeBloTitle TextBlock.
    ''' </summary>
    Public ReadOnly Property TextBoxControl() As TextBlock
        Get
            Return TeBloTitle
        End Get
    End Property

    ''' <summary>
    ''' Width of the title text; NaN means automatic width.
    ''' </summary>
    Public Property UC_TextblockWidth() As Double
        Get
            Return UC_TextblockWidth_Value
        End Get
        Set(ByVal value As Double)
            If Not value = UC_TextblockWidth_Value Then
                UC_TextblockWidth_Value = value
                NotifyPropertyChanged("UC_TextblockWidth")
                ' Once a fixed width is set, the title's parent container is moved up by 14.5
                ' units. Setting NaN later does not undo this, so the last margin stays in place.
                If Not Double.IsNaN(value) Then
                    CObj(TeBloTitle.Parent).Margin = New Thickness(0, -14.5, 0, 0)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Chooses the edit target from the clicked button's tag. The tag is lowercased first, so every
    ''' comparison below and any "uri_" path are lowercase. Exact tags are tested before prefixes,
    ''' and anything unmatched opens the same default edit page as "filtergenerator".
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)
        strActEditControl = sender.tag.tolower

        If strActEditControl = "filtergenerator" Then
            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)
        ElseIf strActEditControl = "bauwerke" Then
            ' Unlike the other branches, this one passes the fixed module name "Bestandsobjekte"
            ' instead of the current strActModul.
            SwitchLockScreen("Bestandsobjekte", "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)
        ElseIf Left(strActEditControl, 8) = "dynamic_" Then
            SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml", True)
        ElseIf Left(strActEditControl, 11) = "dbobjectid_" Then
            ' Split on "_" takes only the second piece, so "dbobjectid_42" and "dbobjectid_42_x"
            ' both call MakeFunction with "42".
            If Len(UC_EditTagOpenArgs) > 0 Then
                MakeFunction(Split(strActEditControl, "_")(1), UC_EditTagOpenArgs)
                UC_EditTagOpenArgs = ""
            Else
                MakeFunction(Split(strActEditControl, "_")(1), "")
            End If
        ElseIf Left(strActEditControl, 4) = "uri_" Then
            ' Removes the four-character "uri_" prefix, so a tag "uri_/pages/x.xaml" opens
            ' "/pages/x.xaml".
            SwitchLockScreen(strActModul, Right(strActEditControl, Len(strActEditControl) - 4), True)
        Else
            SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)
        End If
    End Sub

    ''' <summary>
    ''' Bindings match on this string, so each setter must pass its own property name exactly.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Public Property UC_Text() As String
        Get
            Return UC_Text_Value
        End Get
        Set(ByVal value As String)
            If value = UC_Text_Value Then Exit Property
            UC_Text_Value = value
            NotifyPropertyChanged("UC_Text")
        End Set
    End Property

    Public Property UC_IsAllowNullVisibility() As Visibility
        Get
            Return UC_IsAllowNullVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsAllowNullVisibility_Value Then
                UC_IsAllowNullVisibility_Value = value
                NotifyPropertyChanged("UC_IsAllowNullVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsAdminVisibility() As Visibility
        Get
            Return UC_IsAdminVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsAdminVisibility_Value Then
                UC_IsAdminVisibility_Value = value
                NotifyPropertyChanged("UC_IsAdminVisibility")
            End If
        End Set
    End Property

    Public Property UC_EditColorBackground() As SolidColorBrush
        Get
            Return UC_EditColorBackground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            ' A null brush is ignored and the current background stays as it is.
            If IsNothing(value) Then Exit Property
            ' Brushes are compared by their color string, for example "#FFF5F5F5", so a new brush
            ' object with the same color raises no notification.
            If value.ToString = UC_EditColorBackground_Value.ToString Then Exit Property
            ' Rebuilds the brush from its color string, which keeps only the color and stores a
            ' separate instance.
            UC_EditColorBackground_Value = New BrushConverter().ConvertFromString(value.ToString)
            NotifyPropertyChanged("UC_EditColorBackground")
        End Set
    End Property

    Public Property UC_IsEditableVisibility() As Visibility
        Get
            Return UC_IsEditableVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsEditableVisibility_Value Then
                UC_IsEditableVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditableVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsInfoVisibility() As Visibility
        Get
            Return UC_IsInfoVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsInfoVisibility_Value Then
                UC_IsInfoVisibility_Value = value
                NotifyPropertyChanged("UC_IsInfoVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsInfoToolTipVisibility() As Visibility
        Get
            Return UC_IsInfoToolTipVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsInfoToolTipVisibility_Value Then
                UC_IsInfoToolTipVisibility_Value = value
                NotifyPropertyChanged("UC_IsInfoToolTipVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsAddVisibility() As Visibility
        Get
            Return UC_IsAddVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsAddVisibility_Value Then
                UC_IsAddVisibility_Value = value
                NotifyPropertyChanged("UC_IsAddVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flag with change notification; nothing in this class reads it.
    ''' </summary>
    Public Property UC_IsAllowLock() As Boolean
        Get
            Return UC_IsAllowLock_Value
        End Get
        Set(ByVal value As Boolean)
            If Not value = UC_IsAllowLock_Value Then
                UC_IsAllowLock_Value = value
                NotifyPropertyChanged("UC_IsAllowLock")
            End If
        End Set
    End Property

    Public Property UC_IsLockVisibility() As Visibility
        Get
            Return UC_IsLockVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsLockVisibility_Value Then
                UC_IsLockVisibility_Value = value
                NotifyPropertyChanged("UC_IsLockVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsAutoHochzählenVisibility() As Visibility
        Get
            Return UC_IsAutoHochzählenVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsAutoHochzählenVisibility_Value Then
                UC_IsAutoHochzählenVisibility_Value = value
                NotifyPropertyChanged("UC_IsAutoHochzählenVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsEditColorVisibility() As Visibility
        Get
            Return UC_IsEditColorVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsEditColorVisibility_Value Then
                UC_IsEditColorVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditColorVisibility")
            End If
        End Set
    End Property

    Public Property UC_IsEditColorEnabled() As Boolean
        Get
            Return UC_IsEditColorEnabled_Value
        End Get
        Set(ByVal value As Boolean)
            If Not value = UC_IsEditColorEnabled_Value Then
                UC_IsEditColorEnabled_Value = value
                NotifyPropertyChanged("UC_IsEditColorEnabled")
            End If
        End Set
    End Property

    Public Property UC_EditableToolTipText() As String
        Get
            Return UC_EditableToolTipText_Value
        End Get
        Set(value As String)
            If value = UC_EditableToolTipText_Value Then Exit Property
            UC_EditableToolTipText_Value = value
            NotifyPropertyChanged("UC_EditableToolTipText")
        End Set
    End Property

    Public Property UC_AddToolTipText() As String
        Get
            Return UC_AddToolTipText_Value
        End Get
        Set(value As String)
            If value = UC_AddToolTipText_Value Then Exit Property
            UC_AddToolTipText_Value = value
            NotifyPropertyChanged("UC_AddToolTipText")
        End Set
    End Property

    Public Property UC_ToolTip() As String
        Get
            Return UC_ToolTip_Value
        End Get
        Set(value As String)
            If value = UC_ToolTip_Value Then Exit Property
            UC_ToolTip_Value = value
            NotifyPropertyChanged("UC_ToolTip")
        End Set
    End Property

    Public Property UC_FieldID() As String
        Get
            Return UC_FieldID_Value
        End Get
        Set(value As String)
            If value = UC_FieldID_Value Then Exit Property
            UC_FieldID_Value = value
            NotifyPropertyChanged("UC_FieldID")
        End Set
    End Property

    Public Property UC_EditTag() As String
        Get
            Return UC_EditTag_Value
        End Get
        Set(value As String)
            If value = UC_EditTag_Value Then Exit Property
            UC_EditTag_Value = value
            NotifyPropertyChanged("UC_EditTag")
        End Set
    End Property

    Public Property UC_InfoTag() As String
        Get
            Return UC_InfoTag_Value
        End Get
        Set(value As String)
            If value = UC_InfoTag_Value Then Exit Property
            UC_InfoTag_Value = value
            NotifyPropertyChanged("UC_InfoTag")
        End Set
    End Property

    Public Property UC_InfoToolTip() As String
        Get
            Return UC_InfoToolTip_Value
        End Get
        Set(value As String)
            If value = UC_InfoToolTip_Value Then Exit Property
            UC_InfoToolTip_Value = value
            NotifyPropertyChanged("UC_InfoToolTip")
        End Set
    End Property

    Public Property UC_EditColorColumnID() As String
        Get
            Return UC_EditColorColumnID_Value
        End Get
        Set(value As String)
            If value = UC_EditColorColumnID_Value Then Exit Property
            UC_EditColorColumnID_Value = value
            NotifyPropertyChanged("UC_EditColorColumnID")
        End Set
    End Property

    Public Property UC_ColumnID() As Long
        Get
            Return UC_ColumnID_Value
        End Get
        Set(value As Long)
            If value = UC_ColumnID_Value Then Exit Property
            UC_ColumnID_Value = value
            NotifyPropertyChanged("UC_ColumnID")
        End Set
    End Property

    Public Property UC_GUIItemID() As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(value As Long)
            If value = UC_GUIItemID_Value Then Exit Property
            UC_GUIItemID_Value = value
            NotifyPropertyChanged("UC_GUIItemID")
        End Set
    End Property

    ''' <summary>
    ''' Lets the user pick a color and stores it for the record selected in the neighbouring combo
    ''' box. The table and column come from two lookups keyed by UC_EditColorColumnID. A color whose
    ''' Name is "Black" is not written. Any exception along the way, including a cast failing
    ''' because the layout differs, is shown in a message box and stops the sequence.
    ''' </summary>
    Private Sub btnEditColor_Click(sender As Object, e As RoutedEventArgs)
        Dim dialogColor As New System.Windows.Forms.ColorDialog
        If dialogColor.ShowDialog Then
            If Not dialogColor.Color.Name = "Black" Then
                Try
                    ' FromRgb sets alpha to 255, so R=51, G=102, B=204 is written as the string
                    ' "#FF3366CC".
                    Dim newSolidColor As New SolidColorBrush((System.Windows.Media.Color.FromRgb(dialogColor.Color.R, dialogColor.Color.G, dialogColor.Color.B)))
                    ' Walks from the button up to this control, then to its StackPanel parent,
                    ' whose second child must be a UC_Combobox whose content's first child is a
                    ' ComboBox. Its SelectedValue becomes the TourID of the row to update.
                    Dim lngID As Long = DirectCast(DirectCast(DirectCast(DirectCast(DirectCast(sender.parent.parent, Grid).Parent, UC_TextblockTitle).Parent, StackPanel).Children(1), UC_Combobox).Content.children(0), ComboBox).SelectedValue
                    Dim strColumnName As String = String.Empty
                    Dim strTableName As String = String.Empty
                    Dim strSQL As String = "SELECT tblSQLBuTable.Tablename
                FROM tblSQLBuColumn INNER JOIN tblSQLBuTable ON tblSQLBUColumn.BuTableID = tblSQLBuTable.BuTableID
                WHERE (((tblSQLBuColumn.BuColumnID)=@BuColumnID))"
                    Using sqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Using sqlCommand As New SqlCommand(strSQL, sqlConnection)
                            sqlCommand.Parameters.AddWithValue("@BuColumnID", UC_EditColorColumnID_Value)
                            Using sqlReader As SqlDataReader = sqlCommand.ExecuteReader()
                                ' If several rows match, the last one wins; if none match,
                                ' strTableName stays empty.
                                While sqlReader.Read()
                                    strTableName = sqlReader.Item("Tablename")
                                End While
                            End Using
                        End Using
                    End Using

                    ' Second lookup on a new connection reads the column name for the same column
                    ' ID.
                    strSQL = "SELECT tblSQLBuColumn.ColumnName
                FROM tblSQLBuColumn
                WHERE (((tblSQLBuColumn.BuColumnID)=@BuColumnID))"
                    Using sqlConnection2 = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Using sqlCommand2 As New SqlCommand(strSQL, sqlConnection2)
                            sqlCommand2.Parameters.AddWithValue("@BuColumnID", UC_EditColorColumnID_Value)
                            Using sqlReader2 As SqlDataReader = sqlCommand2.ExecuteReader()
                                While sqlReader2.Read()
                                    strColumnName = sqlReader2.Item("ColumnName")
                                End While
                            End Using
                        End Using
                    End Using

                    ' Any "]" in the looked-up names is doubled so each name stays inside its
                    ' square-bracket quoting.
                    strSQL = "UPDATE [" & Replace(strTableName, "]", "]]") & "] SET [" & Replace(strColumnName, "]", "]]") & "]='" & newSolidColor.ToString & "'
                WHERE ([TourID] = " & lngID & ")"
                    Using sqlConnectionEndcheck = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        SQL.ExecuteSQLString(strSQL, sqlConnectionEndcheck, 0, Nothing)
                    End Using

                    ' The grid to refresh belongs to the main page stored in DicMainPages under
                    ' the current lngActDBObjectID.
                    Dim myFlexi As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi()
                    Dim myGrid As DataGrid = myFlexi.GetDGMain
                    ' Reads the current record's ID from the first column before the rebuild, so
                    ' focus can return to the same record afterwards. With no selected row, the
                    ' grid is rebuilt without moving the focus.
                    Dim boolHasSelection As Boolean = myGrid.SelectedIndex >= 0
                    Dim lngCurID As Long = 0
                    If boolHasSelection Then lngCurID = myGrid.Items.Item(myGrid.SelectedIndex).row.itemarray(0)
                    myFlexi.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, 0, False)
                    If boolHasSelection Then myFlexi.SetFocusonID(lngCurID, 0, "", True)

                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the lock state and shows the matching icon: the open icon when unlocked and the
    ''' closed icon when locked. The button's content is reached late-bound and must expose a Source
    ''' property, such as an Image.
    ''' </summary>
    Private Sub btnLock_Click(sender As Object, e As RoutedEventArgs)
        Dim myButton As Button = CType(sender, Button)
        If boolLockActivated Then
            myButton.Content.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/lock_open_16px.png"))
            boolLockActivated = False
        Else
            myButton.Content.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/lock_closed_16px.png"))
            boolLockActivated = True
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection, runs getNextNumber for this control's UC_FieldID and writes the single
    ''' string it returns into the sibling field's text.
    ''' </summary>
    Private Sub btnAutoHochzählen_Click(sender As Object, e As RoutedEventArgs)
        Using sqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The object register pages put this control into a Label inside a
            ' VirtualizingStackPanel, so the panel two levels above this control holds the field
            ' as its second child, whose content's first child has a Text property. Single quotes
            ' in the field ID are doubled before they go into the EXECUTE string.
            CObj(DirectCast(CObj(DirectCast(DirectCast(sender.parent, Grid).Parent, UC_TextblockTitle)).Parent.parent, Panel).Children(1)).Content.children(0).text = SQL.GetSingleStringFromSQL("EXECUTE getNextNumber @intObjectKontrollFieldID=N'" & Replace(UC_FieldID, "'", "''") & "'", sqlConnection, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the tooltip from the title without colons, so a title "Nummer:" gives "Nummer um eins
    ''' hochzählen".
    ''' </summary>
    Private Sub btnAutoHochzählen_MouseEnter(sender As Object, e As MouseEventArgs)
        sender.tooltip = Replace(UC_Text_Value, ":", "") & " um eins hochzählen"
    End Sub

    ''' <summary>
    ''' Handles only "dbobjectid_" and "uri_" tags. Any other tag is still stored in
    ''' strActEditControl but opens nothing. Unlike btnEdit_Click, this never uses
    ''' UC_EditTagOpenArgs.
    ''' </summary>
    Private Sub btnInfo_Click(sender As Object, e As RoutedEventArgs)
        strActEditControl = sender.tag.tolower

        If Left(strActEditControl, 11) = "dbobjectid_" Then
            MakeFunction(Split(strActEditControl, "_")(1), "")
        ElseIf Left(strActEditControl, 4) = "uri_" Then
            SwitchLockScreen(strActModul, Right(strActEditControl, Len(strActEditControl) - 4), True)
        End If
    End Sub

End Class
