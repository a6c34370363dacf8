' Manages the category panels of a Kataster page and the data sources for its combo boxes. Each
' GroupBox found on the page is a category: SetKategorieTab builds one list entry for it, with a
' checkbox and a drop-down menu. CBGroups_Click and SetKatVisibility then show or collapse the
' Border that wraps each GroupBox. lstCheckboxesKategorien is the shared state, and it ties a
' checkbox to its group through Tag, which holds the group header text. GetAllVisibleKategories
' turns the checked categories into SQL category IDs. FillFieldIDTypes fills
' DicKatasterFieldTypes, which CboSetListSource reads to choose the SQL query for a combo box.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports ClosedXML.Excel
Imports cyneren.base
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Syncfusion.Data.Extensions
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ControlzEx

Partial Public Class MainPage_Kataster
    Inherits Page

#Region "Members"

#End Region

#Region "Daten laden"

#Region "Laden nach Verwendungszweck"

    ''' <summary>
    ''' For each checkbox, finds the GroupBox whose header text equals the checkbox Tag and shows or
    ''' collapses that group's parent Border. The CType requires every GroupBox parent to be a
    ''' Border and throws otherwise. A checkbox with no matching group changes nothing.
    ''' </summary>
    Private Sub SetKatVisibility()
        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
            Dim chkKat As CheckBox = lstCheckboxesKategorien(i)
            For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                If objGroup.Header.text = chkKat.Tag Then
                    Dim brdGroup As Border = CType(objGroup.Parent, Border)
                    If chkKat.IsChecked Then
                        brdGroup.Visibility = Visibility.Visible
                    Else
                        brdGroup.Visibility = Visibility.Collapsed
                    End If
                    ' Stops at the first match, so when two groups share a header only the first
                    ' one follows the checkbox. CBGroups_Click changes all of them.
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the category list from the current GroupBoxes and keeps each category's previous
    ''' checked state by matching header text.
    ''' </summary>
    Private Sub SetKategorieTab()
        ' Copies the list before Clear, because the old checkboxes are the only record of which
        ' categories were checked.
        Dim lstTempChbx As List(Of CheckBox) = lstCheckboxesKategorien.ToList
        Try
            lstCheckboxesKategorien.Clear()
            SP_Kategorien.Children.Clear()
            For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                Dim ObjElementKategorie As New UC_ElementAssigned With {.UC_Title = objGroup.Header.text, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(0, 2.5, 0, 2.5), .UC_IsCheckBoxVisibility = Visibility.Visible, .UC_IsEditDDBVisibility = Visibility.Visible}
                Dim wrap As WrapPanel
                ' The GroupBox content must be a WrapPanel or a ScrollViewer that holds one. Any
                ' other layout throws InvalidCast, the Catch reports it, and the list stays partly
                ' built.
                If Not objGroup.Content.GetType.Name = "WrapPanel" Then
                    Dim scv As ScrollViewer = CType(objGroup.Content, ScrollViewer)
                    wrap = CType(scv.Content, WrapPanel)
                Else
                    wrap = CType(objGroup.Content, WrapPanel)
                End If

                ' Counts the direct children of the WrapPanel; four children give "Felder: 4".
                ObjElementKategorie.UC_SubTitle = "Felder: " & wrap.Children.Count
                Dim DDB_Kategorien As MahApps.Metro.Controls.DropDownButton = ObjElementKategorie.ObjDDB
                DDB_Kategorien.Items.Clear()
                ' Reaches the checkbox by fixed positions in the control tree: child 1 of child 0
                ' of the content's child. Changing the layout of UC_ElementAssigned breaks this
                ' lookup.
                Dim chkAssigned As CheckBox = ObjElementKategorie.Content.child.children(0).children(1)
                ' The header text in Tag is the key that every visibility method here matches
                ' against.
                chkAssigned.Tag = objGroup.Header.text
                AddHandler chkAssigned.Click, AddressOf CBGroups_Click

                ' Each menu item stores the checkbox in Tag, so CBGroups_Click reads the group
                ' name as sender.Tag.Tag.
                Dim mnUmschalten As New MenuItem With {.Header = "Alle Kategorien einblenden", .Template = CType(Me.FindResource("Template_DDBMenuItem"), ControlTemplate), .Tag = chkAssigned}
                AddHandler mnUmschalten.Click, AddressOf CBGroups_Click
                DDB_Kategorien.Items.Add(mnUmschalten)

                mnUmschalten = New MenuItem With {.Header = "Alle Kategorien ausblenden", .Template = CType(Me.FindResource("Template_DDBMenuItem"), ControlTemplate), .Tag = chkAssigned}
                AddHandler mnUmschalten.Click, AddressOf CBGroups_Click
                DDB_Kategorien.Items.Add(mnUmschalten)

                ' This header has to match the string that CBGroups_Click builds in its Case test,
                ' character for character. Otherwise the menu item has no effect.
                mnUmschalten = New MenuItem With {.Header = "Nur '" & objGroup.Header.text & "' anzeigen", .Template = CType(Me.FindResource("Template_DDBMenuItem"), ControlTemplate), .Tag = chkAssigned}
                AddHandler mnUmschalten.Click, AddressOf CBGroups_Click
                DDB_Kategorien.Items.Add(mnUmschalten)

                mnUmschalten = New MenuItem With {.Header = "Alle außer '" & objGroup.Header.text & "' anzeigen", .Template = CType(Me.FindResource("Template_DDBMenuItem"), ControlTemplate), .Tag = chkAssigned}
                AddHandler mnUmschalten.Click, AddressOf CBGroups_Click
                DDB_Kategorien.Items.Add(mnUmschalten)

                AddHandler ObjElementKategorie.MouseDoubleClick, AddressOf UC_Kategorien_MouseDoubleClick

                ' Restores the old state when a previous checkbox has the same Tag. A new category
                ' keeps the default state of the control.
                For k As Integer = 0 To lstTempChbx.Count - 1
                    If lstTempChbx(k).Tag = chkAssigned.Tag Then
                        chkAssigned.IsChecked = lstTempChbx(k).IsChecked
                        ObjElementKategorie.UC_IsChecked = lstTempChbx(k).IsChecked
                    End If
                Next

                lstCheckboxesKategorien.Add(chkAssigned)
                SP_Kategorien.Children.Add(ObjElementKategorie)
            Next

            ' Hides the tab when the page has no GroupBox. Three groups give the title "Kategorien
            ' (3)".
            If SP_Kategorien.Children.Count > 0 Then
                TabKategorien.Visibility = Visibility.Visible
                TabKategorien.UC_Title = "Kategorien (" & SP_Kategorien.Children.Count & ")"
            Else
                TabKategorien.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so callers cannot tell whether the
            ' rebuild finished.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the action by the runtime type name of the sender, because both menu items and
    ''' checkboxes are wired to this handler.
    ''' </summary>
    Private Sub CBGroups_Click(sender As Object, e As RoutedEventArgs)
        Dim strType As String = sender.GetType.Name
        Select Case strType
            Case "MenuItem"
                Dim mn As MenuItem = CType(sender, MenuItem)
                ' Compares header strings. The last two cases build the expected text from the
                ' sender's own group name, so each such menu item matches only its own group.
                Select Case mn.Header
                    Case "Alle Kategorien einblenden"
                        ' Sets Border visibility directly, because setting IsChecked in code does
                        ' not raise Click and so would not re-enter this handler.
                        For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                            Dim brdGroup As Border = CType(objGroup.Parent, Border)
                            brdGroup.Visibility = Visibility.Visible
                        Next
                        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
                            lstCheckboxesKategorien(i).IsChecked = True
                        Next
                    Case "Alle Kategorien ausblenden"
                        For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                            Dim brdGroup As Border = CType(objGroup.Parent, Border)
                            brdGroup.Visibility = Visibility.Collapsed
                        Next
                        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
                            lstCheckboxesKategorien(i).IsChecked = False
                        Next
                    ' sender.tag.tag is the checkbox Tag, that is, the header text of the group
                    ' this menu belongs to.
                    Case "Nur '" & sender.tag.tag & "' anzeigen"
                        For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                            ' Shows only the groups with this header and collapses all others. The
                            ' checkbox loop below mirrors that state.
                            If objGroup.Header.text = sender.Tag.tag Then
                                Dim brdGroup As Border = CType(objGroup.Parent, Border)
                                brdGroup.Visibility = Visibility.Visible
                            Else
                                Dim brdGroup As Border = CType(objGroup.Parent, Border)
                                brdGroup.Visibility = Visibility.Collapsed
                            End If
                        Next
                        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
                            Dim chkKat As CheckBox = lstCheckboxesKategorien(i)
                            If chkKat.Tag = sender.tag.tag Then
                                chkKat.IsChecked = True
                            Else
                                chkKat.IsChecked = False
                            End If
                        Next
                    ' The inverse of the case above: every group except this one is visible, and
                    ' only its own checkbox is cleared.
                    Case "Alle außer '" & sender.tag.tag & "' anzeigen"
                        For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                            If objGroup.Header.text <> sender.Tag.tag Then
                                Dim brdGroup As Border = CType(objGroup.Parent, Border)
                                brdGroup.Visibility = Visibility.Visible
                            Else
                                Dim brdGroup As Border = CType(objGroup.Parent, Border)
                                brdGroup.Visibility = Visibility.Collapsed
                            End If
                        Next
                        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
                            Dim chkKat As CheckBox = lstCheckboxesKategorien(i)
                            If chkKat.Tag <> sender.tag.tag Then
                                chkKat.IsChecked = True
                            Else
                                chkKat.IsChecked = False
                            End If
                        Next
                End Select
            ' A direct checkbox click applies the new IsChecked to every group with the same
            ' header.
            Case "CheckBox"
                Dim chkSender As CheckBox = CType(sender, CheckBox)
                For Each objGroup As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
                    If objGroup.Header.text = chkSender.Tag Then
                        Dim brdGroup As Border = CType(objGroup.Parent, Border)
                        If chkSender.IsChecked Then
                            brdGroup.Visibility = Visibility.Visible
                        Else
                            brdGroup.Visibility = Visibility.Collapsed
                        End If
                    End If
                Next
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Opens one connection, looks up the ID of each checked category and joins the IDs with ";".
    ''' If "A" maps to 12 and "B" to 7, the string becomes "12;7;" and then "12;7". With nothing
    ''' checked the result is an empty string.
    ''' </summary>
    Public Function GetAllVisibleKategories() As String
        Dim strReturn As String = ""
        Using objSQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            For i As Integer = 0 To lstCheckboxesKategorien.Count - 1
                If lstCheckboxesKategorien(i).IsChecked Then
                    strReturn &= GetCategoryID(ActObjectKatasterStandardID, lstCheckboxesKategorien(i).Tag, objSQLConn) & ";"
                End If
            Next
            ' Removes the trailing separator that the loop added after the last ID.
            If Len(strReturn) > 0 Then
                strReturn = Left(strReturn, Len(strReturn) - 1)
            End If
        End Using

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the ObjectKontrollCategoryID for a category name, limited to the current client and
    ''' the given standard. When no row is found the Long keeps its default value of 0.
    ''' </summary>
    Private Function GetCategoryID(StandardID As Long, Kategoriename As String, SQLConn As SqlConnection) As Long
        Dim CategoryID As Long

        Dim strSQL As String = "SELECT tblObjectServerKontrollField.ObjectKontrollCategoryID
        FROM tblObjectServerKontrollField
        WHERE (((tblObjectServerKontrollField.ClientID)=@ClientID) AND ((tblObjectServerKontrollField.KatasterKategorie)=@Kategoriename) AND ((tblObjectServerKontrollField.ObjectKatasterStandardID)=@StandardID))
        GROUP BY tblObjectServerKontrollField.ObjectKontrollCategoryID"

        Using objSqlCmd As New SqlCommand(strSQL, SQLConn)
            With objSqlCmd
                ' ClientID has an explicit Int type. The other two parameters take their SQL type
                ' from the .NET value through AddWithValue.
                .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                .Parameters.AddWithValue("@StandardID", StandardID)
                .Parameters.AddWithValue("@Kategoriename", Kategoriename)
            End With
            Using objSqlDatareader As SqlDataReader = objSqlCmd.ExecuteReader
                While objSqlDatareader.Read
                    ' Each row overwrites the previous one, so if the GROUP BY returns several IDs
                    ' the last row read wins.
                    CategoryID = objSqlDatareader.Item("ObjectKontrollCategoryID")
                End While
            End Using
        End Using

        Return CategoryID
    End Function

#Region "Daten laden (Wird aufgerufen wenn Daten geladen werden)"

    ''' <summary>
    ''' Shows or hides the loading overlay. When showing it, the method pumps pending Windows Forms
    ''' messages three times with 10 ms pauses, about 30 ms in all, before returning to the caller.
    ''' </summary>
    Private Sub SetLoadingKatasterFields(boolShow As Boolean)
        If boolShow Then
            brdLoadData.Visibility = Visibility.Visible
            For i As Integer = 0 To 2
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Next
        Else
            brdLoadData.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region


#End Region

    ''' <summary>
    ''' Gives hover feedback: the label dims to opacity 0.7 and the cursor becomes a hand.
    ''' MouseLeave restores both.
    ''' </summary>
    Private Sub LblFound_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        CType(sender, Label).Opacity = 0.7
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub LblFound_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        CType(sender, Label).Opacity = 1
        Me.Cursor = Cursors.Arrow
    End Sub


    ''' <summary>
    ''' The field ID comes from the Tag of the label's parent. It is stored before the details page
    ''' opens, so that page can read it through GetActEditKontrollFieldID.
    ''' </summary>
    Private Sub LblFound_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        lngActEditKontrollFieldID = sender.parent.tag
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Settings_KontrollDetails.xaml", True)
    End Sub

    ''' <summary>
    ''' No return type is declared, so the Long field comes back as Object.
    ''' </summary>
    Public Function GetActEditKontrollFieldID()
        Return lngActEditKontrollFieldID
    End Function

    ''' <summary>
    ''' Rebuilds the map from field ID to parameter Typ. GROUP BY removes repeated pairs, but a
    ''' field with two different types would make Add throw on the duplicate key.
    ''' </summary>
    Private Sub FillFieldIDTypes()
        If DicKatasterFieldTypes.Count > 0 Then
            DicKatasterFieldTypes.Clear()
        End If

        Dim strSQL As String = "SELECT tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollParameter.Typ
        FROM tblObjectServerKontrollField INNER JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
        GROUP BY tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollParameter.Typ"

        Using objSQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using objSqlCMD As New SqlCommand(strSQL, objSQLConn)
                Using objSqlDatareader As SqlDataReader = objSqlCMD.ExecuteReader
                    While objSqlDatareader.Read
                        DicKatasterFieldTypes.Add(objSqlDatareader.GetValue(0), objSqlDatareader.GetValue(1))
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Finds the field ID in the Tag of the VirtualizingStackPanel three parents above the combo
    ''' box. It then chooses the query from that field's type. If the ID is missing from
    ''' DicKatasterFieldTypes, the type stays 0 and Case Else applies.
    ''' </summary>
    Public Sub CboSetListSource(sender As Object, e As RoutedEventArgs)
        Dim objCBO As Object = sender
        Dim objVirtualStackPanel As VirtualizingStackPanel = objCBO.Parent.Parent.Parent
        Dim FieldID As Long = objVirtualStackPanel.Tag

        Dim strValuepath As String
        Dim strSQL As String
        ' The UC_Combobox that owns the inner combo box sits two parents up.
        Dim objUCCbo As UC_Combobox = sender.Parent.parent

        Dim KatasterFieldType As Long

        Using objSqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If DicKatasterFieldTypes.ContainsKey(FieldID) Then
                KatasterFieldType = DicKatasterFieldTypes(FieldID)
            End If

            Select Case KatasterFieldType
                Case 6 'Kunde
                    ' Builds one display string per customer with ISNULL around the address parts.
                    ' Customer number 1005 ends as " (1005)", so the number stays visible in the
                    ' display text.
                    strSQL = "SELECT Kundennummer, [Name] + ' ' + ISNULL(Straße,'') + ' ' + isnull([PLz und Ort],'') + ' (' + convert(nvarchar,Kundennummer) + ')' AS Kunde
                    FROM tblKunden
                    WHERE (ClientID = " & lngActClientID & ")
                    ORDER BY [Name] + ', ' + ISNULL([Straße],'') + ', ' + ISNULL([PLz und Ort],'')"
                    strValuepath = "Kunde"
                    ' Sets Tag to "column|Text", which is passed on as the display setting. The
                    ' same pattern holds for every case.
                    objCBO.tag = "Kunde|Text"
                    ' Only the three lookup types (6, 9 and 10) set these two combo options. Case
                    ' Else leaves whatever values the control already has.
                    objUCCbo.UC_boolAbortLostFocus = True
                    objUCCbo.UC_AllowAllValue = False
                Case 9 'Lieferant
                    strSQL = "SELECT LieferantJD, NameVorname + ' ' + ISNULL(Straße,'') + ' ' + isnull(PLZ,'') + ' ' + isnull(Ort,'') + ' (' + convert(nvarchar,LieferantJD) + ')' AS Lieferant
                    FROM tblLieferanten
                    WHERE (ClientID = " & lngActClientID & ")
                    ORDER BY [NameVorname]"
                    strValuepath = "Lieferant"
                    objCBO.tag = "Lieferant|Text"
                    objUCCbo.UC_boolAbortLostFocus = True
                    objUCCbo.UC_AllowAllValue = False
                ' Vehicles are also limited to the current year lngActYear. The join on the device
                ' group also matches on ClientID.
                Case 10 'Kfz
                    strSQL = "SELECT FUGID, [Kennzeichen] + ' ' + isnull([Fahrzeugbeschreibung],'') + ' ' + isnull([KE-Nummer],'') + ' ' + isnull([Gerätegruppe],'') + ' (' + convert(nvarchar,FUGID) + ')' AS Kfz
                    FROM tblFahrzeugeUndGeräte INNER JOIN tblGerätegruppe ON (tblFahrzeugeUndGeräte.GeräteGrID = tblGerätegruppe.GeräteGrID) AND (tblFahrzeugeUndGeräte.ClientID = tblGerätegruppe.ClientID)
                    WHERE (((tblFahrzeugeUndGeräte.ClientID)=" & lngActClientID & ") AND ((tblFahrzeugeUndGeräte.Year)=" & lngActYear & "))
                    ORDER BY [Kennzeichen]"
                    strValuepath = "Kfz"
                    objCBO.tag = "Kfz|Text"
                    objUCCbo.UC_boolAbortLostFocus = True
                    objUCCbo.UC_AllowAllValue = False
                Case Else
                    ' For any other type, offers the distinct non-empty values entered before for
                    ' this field and skips rows with a delete user or delete timestamp.
                    strSQL = "SELECT tblObjectKontrollDetail.Value
                    FROM tblObjectKontrollDetail
                    WHERE (((tblObjectKontrollDetail.Value)<>'') AND ((tblObjectKontrollDetail.ObjectKontrollFieldID)=" & FieldID & ") AND (DeleteUserID IS NULL) AND (DeleteTimeStamp IS NULL))
                    GROUP BY tblObjectKontrollDetail.Value
                    ORDER BY tblObjectKontrollDetail.Value"
                    strValuepath = "Value"
                    objCBO.tag = "Value|Text"
            End Select

            ' Hands over the query, the display settings in Tag, the value path and the combo
            ' box's current SelectedValuePath, together with the connection that is open inside
            ' this Using block.
            SetComboSource(objCBO, strSQL, objCBO.tag, strValuepath, objCBO.selectedvaluepath, objSqlConn)
        End Using
    End Sub

End Class
