' Shows the current user's history of modules as a list of elements. Rows of group
' 'ValtaRel_Verlauf' in tblFieldValue supply the module IDs, and a local SQLite database supplies
' each module's name and menu path. Each element carries IDs in its Tag and in its drop-down menu
' items' Tags, and the click handlers read them back from the sender. The two delete handlers ask
' for confirmation, delete rows in SQL Server, then rebuild the whole list with LoadElements. The
' client, user and connection globals must be set before the page initializes.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports cyneren.base
Imports cyneren.base.SQL
Imports MahApps.Metro.Controls.Dialogs

Public Class Widget_Verlauf
    ''' <summary>
    ''' ID handed to DeleteWidget when the button is clicked.
    ''' </summary>
    Dim lngWidgetID As Long = 31

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

#Region "Ablaufdatum"
    ''' <summary>
    ''' Clears the panel first, so calling it again after a delete rebuilds the list instead of
    ''' appending duplicates. Rows are filtered by client, group and FieldIdentity equal to the user
    ''' ID, and sorted by secondFieldValue descending. As an Async Sub, callers continue without
    ''' waiting for it to finish.
    ''' </summary>
    Private Async Sub LoadElements()
        SP_Elements.Children.Clear()

        strSQL = "SELECT FieldIdentity, FieldValue, secondFieldValue, FieldValueID
        FROM tblFieldValue
        WHERE (((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.[Group])=@Group) AND ((tblFieldValue.FieldIdentity)=@UserID))
        ORDER BY secondFieldValue DESC"
        Using objDBConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using objSQLComm As New SqlClient.SqlCommand(strSQL, objDBConn)
                objSQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                objSQLComm.Parameters.AddWithValue("@UserID", lngActUserID)
                objSQLComm.Parameters.AddWithValue("@Group", "ValtaRel_Verlauf")

                Using sqlData As SqlDataReader = Await objSQLComm.ExecuteReaderAsync()
                    Do While Await sqlData.ReadAsync
                        Dim strModulname As String = ""
                        Dim strMenuPath As String = ""
                        ' FieldValue holds the module ID; a value that cannot convert to Long
                        ' throws here.
                        Dim lngModulID As Long = sqlData.Item("FieldValue")

                        ' A separate SQLite connection is opened for each row and disposed once
                        ' both lookups are done.
                        Using LiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
                            strModulname = SQLite.GetModulName(lngModulID, LiteConnection)
                            strMenuPath = SQLite.GetMenuPath(lngModulID, LiteConnection)
                        End Using

                        Dim neu_Element = New UC_ElementAssigned With {
                            .UC_Title = strModulname,
                                    .UC_ImageSource = "/Medien/Logo/Logo.png",
                                    .UC_IsImageVisibility = Visibility.Visible,
                                    .UC_ImageHeight = 16,
                                    .UC_SubTitle = strMenuPath,
                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                    .UC_BorderThickness = New Thickness(0),
                                    .Margin = New Thickness(0, 0, 0, 0),
                                    .UC_IsEditDDBVisibility = Visibility.Visible,
                                    .UC_DDBEditText = "Bearbeiten",
                                    .UC_ShowMouseOverEffect = True
                                }

                        ' Adds three menu items to the element's drop-down: open, remove this
                        ' entry, and clear the whole history.
                        With CType(neu_Element.ObjDDB, ItemsControl)
                            Dim MI_Show As MenuItem
                            MI_Show = New MenuItem() With {.Header = "Öffnen", .Template = FindResource("Template_DDBMenuItem")}
                            .Items.Add(MI_Show)
                            Dim MI_DeleteModul As MenuItem
                            MI_DeleteModul = New MenuItem() With {.Header = "Aus Verlauf entfernen", .Template = FindResource("Template_DDBMenuItem")}
                            .Items.Add(MI_DeleteModul)
                            Dim MI_DeleteList As MenuItem
                            MI_DeleteList = New MenuItem() With {.Header = "Gesamten Verlauf leeren", .Template = FindResource("Template_DDBMenuItem")}
                            .Items.Add(MI_DeleteList)

                            ' The open item and the element carry the module ID for MI_Edit_Click,
                            ' while the remove item carries the row key FieldValueID for
                            ' MI_Delete_Click. The clear-all item needs no Tag because it deletes
                            ' by user and client.
                            MI_Show.Tag = lngModulID
                            MI_DeleteModul.Tag = sqlData.Item("FieldValueID")
                            neu_Element.Tag = lngModulID

                            AddHandler MI_Show.Click, AddressOf MI_Edit_Click
                            AddHandler MI_DeleteModul.Click, AddressOf MI_Delete_Click
                            AddHandler MI_DeleteList.Click, AddressOf MI_DeleteAll_Click
                            ' MouseUp passes MouseButtonEventArgs, which derive from
                            ' RoutedEventArgs, so the same handler fits. A release of any mouse
                            ' button on the element opens the module.
                            AddHandler neu_Element.MouseUp, AddressOf MI_Edit_Click
                        End With

                        SP_Elements.Children.Add(neu_Element)
                    Loop
                End Using
            End Using

        End Using

        'Keine Daten anzeigen
        If SP_Elements.Children.Count = 0 Then
            ' Shows the placeholder when no rows were read.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' For example, 3 rows give the title "Verlauf (3)".
        TeBloTitle.Text = "Verlauf (" & CStr(SP_Elements.Children.Count) & ")"
    End Sub


    ''' <summary>
    ''' After a "Ja" answer, deletes the single row whose FieldValueID came from the menu item's
    ''' Tag, limited to this group and client.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim strMessage As String

        strMessage = "Möchten Sie diesen Menüpunkt wirklich aus dem Verlauf entfernen?"
        Dim yesNo As Boolean = Await ShowMessageBox(CurrentWindow, "Menüpunkt aus Verlauf entfernen", strMessage, "Ja", "Nein")
        If yesNo = True Then
            Using DBConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                'Datensatz löschen
                ExecuteSQLString("DELETE FROM tblFieldValue WHERE [Group]='ValtaRel_Verlauf' AND FieldValueID=" & sender.tag & " AND ClientID=" & lngActClientID & "", DBConn)
            End Using
            ' Runs after the connection is disposed, so the list reflects the deletion.
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, removes every history row of the current user and client in this group,
    ''' then reloads, which shows the placeholder.
    ''' </summary>
    Private Async Sub MI_DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        Dim strMessage As String

        strMessage = "Möchten Sie wirklich den gesamten Verlauf leeren?"
        Dim yesNo As Boolean = Await ShowMessageBox(CurrentWindow, "Gesamten Verlauf leeren", strMessage, "Ja", "Nein")
        If yesNo Then
            Using DBConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ExecuteSQLString("DELETE FROM tblFieldValue WHERE [Group]='ValtaRel_Verlauf' AND FieldIdentity=" & lngActUserID & " AND ClientID=" & lngActClientID & "", DBConn)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' sender.tag is read late-bound and holds the module ID, whether it came from the menu item or
    ''' from the element itself.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(sender.tag, "")
    End Sub
#End Region
End Class
