' Lists the current client's time-shift periods from tblArbeitszeitUmstellung as cards and lets
' the user create, edit or delete them. LoadElements builds one card per row and attaches that
' row's values as a tag list to the card and its menu items. The edit handlers read that list back
' into the form fields, and SaveData uses the form fields to write the row. ByteStatus tells
' SaveData whether it is inserting or updating. MATC index 0 holds the list and index 1 holds the
' form; after each save the list reloads and the page returns to index 0.
Imports MahApps.Metro.Controls
Imports Syncfusion.Data


Public Class SubPage_Rahmenarbeitszeiten_Zeitverschiebung
    ''' <summary>
    ''' Mode for SaveData: 1 is set by btnNew_Click for an insert, 2 by MI_Edit_Click for an update,
    ''' and 0 is the start value, which neither save branch handles.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private clsSearch As clsSearch_UCElementsAssigned
    Private boolReadOnly As Boolean = False

#Region "Page-Events"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
        ' Read after LoadElements, so cards still load for read-only users; the flag only blocks
        ' the new, edit and delete handlers.
        boolReadOnly = CheckIsModulLesend()
    End Sub
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Created on Loaded and released on Unloaded, so each load of the page gets a fresh
        ' instance tied to the search box and the card panel.
        clsSearch = New clsSearch_UCElementsAssigned(UC_Search.Content.children(0), SP_Elements)
    End Sub
    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(clsSearch) Then
            clsSearch.Unload()
            clsSearch = Nothing
        End If
    End Sub
#End Region

#Region "Handler"
    Private Sub SetHandler()
    End Sub
#End Region

#Region "Load Element"
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Clears the search text because the panel is rebuilt from scratch and should show every
        ' card again.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblArbeitszeitUmstellung WHERE ClientID=@ClientID order by BeginnDatum desc"
        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLcmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlClient.SqlDataReader = SQLcmd.ExecuteReader
                    While SQLReader.Read
                        Dim stitle_Left As String = ""
                        ' Positive shifts get an explicit plus sign, and negative values already
                        ' carry their minus. For example, 2 shows as "+2 Stunden", -1 as "-1
                        ' Stunden", and 0 has no sign.
                        If CDbl(SQLReader("Verschiebung")) > 0 Then
                            stitle_Left = "Verschiebung: +" & SQLReader("Verschiebung") & " Stunden"
                        Else
                            stitle_Left = "Verschiebung: " & SQLReader("Verschiebung") & " Stunden"
                        End If

                        Dim stitle_Right As String = SQLReader("BeginnDatum") & " - " & SQLReader("EndeDatum")
                        Dim color_Brush_CardBorder As System.Windows.Media.SolidColorBrush = New System.Windows.Media.BrushConverter().ConvertFromString(clsThememanager.Color_BorderLine_GrayLight.ToString)
                        Dim UC_ElementAssigned As New UC_ElementAssigned With {.UC_Title = stitle_Right, .UC_SubTitle = stitle_Left, .Margin = New Thickness(5.0, 2.5, 5.0, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True, .UC_ElementBackground = color_Brush_CardBorder}
                        With CType(UC_ElementAssigned.ObjDDB, ItemsControl)
                            Dim MI_Edit As New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}
                            .Items.Add(MI_Edit)
                            Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                            .Items.Add(MI_Delete)
                            ' The order of this list is a contract: MI_Edit_Click reads indices 0
                            ' to 3 as ID, begin, end and shift, and MI_Delete_Click reads index 0
                            ' as the ID. The card and both menu items share this one list.
                            Dim listTag As New List(Of String)
                            listTag.Add(SQLReader("WinterzeitID"))
                            listTag.Add(SQLReader("BeginnDatum"))
                            listTag.Add(SQLReader("EndeDatum"))
                            listTag.Add(SQLReader("Verschiebung"))
                            MI_Edit.Tag = listTag
                            MI_Delete.Tag = listTag
                            UC_ElementAssigned.Tag = listTag
                            ' Clicking the card itself reuses the edit handler. Its sender is then
                            ' the card, whose Tag is the same list, so the edit handler's index
                            ' reads still work.
                            Dim MouseUpHandler As New MouseButtonEventHandler(AddressOf MI_Edit_Click)
                            AddHandler UC_ElementAssigned.MouseUp, MouseUpHandler
                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        End With
                        SP_Elements.Children.Add(UC_ElementAssigned)
                    End While ' While SQLReader.Read
                End Using ' Using SQLReader = SQLcmd
            End Using ' Using SQLcmd
        End Using ' Using SQLconn

        ' The placeholder shows only when the query returned no rows for this client.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

#Region "Button pressed"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Async Sub SaveData()
        Dim datVonString As String = Me.UC_Von.Content.children(0).text
        Dim datBisString As String = Me.UC_Bis.Content.children(0).text
        Dim dblHours As Double = cyneren.base.Functions.Nz(Me.UC_Verschiebung.Content.children(0).text, "0")
        ' The format check comes first, so the CDate comparison in the next branch only runs on
        ' text that parses as a date.
        If Not IsDate(datVonString) Or Not IsDate(datBisString) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Falsches Datumformat!", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CDate(datVonString) > CDate(datBisString) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Das Bis-Datum muss größer als das Von-Datum sein!", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf dblHours = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Es wurde keine Verschiebung eingetragen!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String
            ' Finds existing periods of this client that overlap the entered range. With an
            ' existing range from day 10 to day 20, a new range from day 15 to day 25 matches the
            ' third condition (15 < 20 and 25 >= 20). A range from day 1 to day 10 matches
            ' nothing, because the first condition needs an end strictly after 10. So periods may
            ' touch at a boundary.
            strSQL = "SELECT BeginnDatum, EndeDatum
            FROM tblArbeitszeitUmstellung WHERE WinterZeitID<>@ID AND ClientID=@ClientID AND  
		    ((@DatBeginn <= [BeginnDatum] AND @DatEnde > [BeginnDatum])
            OR
            (@DatBeginn >= [BeginnDatum] AND @DatEnde <= [EndeDatum])
            OR
            (@DatBeginn < [EndeDatum] AND @DatEnde >= [EndeDatum]))"
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' For a new entry the ID is 0, so no existing row is excluded. When editing, the
                ' row's own ID is excluded so it does not clash with itself.
                If Me.ByteStatus = 1 Then
                    SQLCmd.Parameters.AddWithValue("@ID", 0)
                Else
                    SQLCmd.Parameters.AddWithValue("@ID", CLng(Me.UC_ID.Content.children(0).text))
                End If
                SQLCmd.Parameters.AddWithValue("@DatBeginn", cyneren.base.Functions.FormatDateToSQLDate(CDate(datVonString)))
                SQLCmd.Parameters.AddWithValue("@DatEnde", cyneren.base.Functions.FormatDateToSQLDate(CDate(datBisString)))
                Using reader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader()
                    If reader.HasRows Then
                        Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Der gewählte Zeitraum exisitiert bereits!", "Ok", "", "", "", 0)
                        ' Leaving here disposes the reader, the command and the connection through
                        ' their Using blocks, so nothing is written.
                        Exit Sub
                    End If
                End Using
            End Using

            'insert
            Select Case Me.ByteStatus
                Case 1
                    ' VonDatum and BisDatum keep only the first five characters of the entered
                    ' date text. The shift's string form has any comma replaced by a dot, so 1,5
                    ' is written as 1.5.
                    strSQL = "INSERT INTO dbo.tblArbeitszeitUmstellung(Year, VonDatum, Verschiebung, ClientID, BisDatum, BeginnDatum, EndeDatum)
                    VALUES(" & lngActYear & ", LEFT('" & Replace(datVonString, "'", "''") & "',5)," & Replace(dblHours, ",", ".") & "," & lngActClientID & ", LEFT('" & Replace(datBisString, "'", "''") & "',5), '" & cyneren.base.Functions.FormatDateToSQLDate(CDate(datVonString)) & "', '" & cyneren.base.Functions.FormatDateToSQLDate(CDate(datBisString)) & "')"
                    cyneren.base.SQL.ExecuteSQLString(strSQL, SQLConn, 0, Nothing)

                Case 2
                    Dim dicParameterList As New Dictionary(Of String, String)
                    ' In update mode the begin and end columns come from the pickers'
                    ' SelectedDate, while the overlap check above used the text of the same
                    ' controls.
                    dicParameterList.Add("BeginnDatum", "'" & cyneren.base.Functions.FormatDateToSQLDate(CDate(Me.UC_Von.Content.children(0).SelectedDate)) & "'")
                    dicParameterList.Add("EndeDatum", "'" & cyneren.base.Functions.FormatDateToSQLDate(CDate(Me.UC_Bis.Content.children(0).SelectedDate)) & "'")
                    dicParameterList.Add("VonDatum", "LEFT('" & Replace(datVonString, "'", "''") & "',5)")
                    dicParameterList.Add("BisDatum", "LEFT('" & Replace(datBisString, "'", "''") & "',5)")
                    dicParameterList.Add("Verschiebung", Replace(dblHours, ",", "."))
                    dicParameterList.Add("ClientID", lngActClientID)
                    dicParameterList.Add("Year", lngActYear)
                    ' Updates the row whose WinterzeitID is the ID held in the form, using the
                    ' column-to-SQL-text pairs built above.
                    cyneren.base.SQL.UpdateTable("tblArbeitszeitumstellung", "WinterzeitID", CLng(Me.UC_ID.Content.children(0).text), "", dicParameterList, SQLConn)
            End Select
        End Using

        ' Reloads the cards so the saved row appears in the list, then switches back to the list
        ' at index 0.
        LoadElements()
        MATC.SelectedIndex = 0
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Async Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ' Sets insert mode and clears the fields, so values from an earlier edit do not carry
            ' over into the new entry.
            ByteStatus = 1
            MATC.SelectedIndex = 1
            Me.UC_Von.Content.children(0).SelectedDate = Nothing
            Me.UC_Bis.Content.children(0).SelectedDate = Nothing
            Me.UC_Verschiebung.Content.children(0).text = ""
        End If
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
#End Region

#Region "MenuItem"
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ' The dialog's result decides the delete; only a confirmed answer runs the DELETE.
            Dim boolDeleteElement As Boolean = Await ShowMessageBox(CurrentWindow, "Zeitverschiebung löschen", "Möchten Sie wirklich diese Zeitverschiebung löschen?" & vbNewLine & "Alte Buchungen werden nicht berücksichtigt und bleiben unberührt.", "Ja", "Nein", "", "", 0)
            If boolDeleteElement Then
                Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The sender is the menu item, and index 0 of its tag list is the WinterzeitID
                    ' set in LoadElements.
                    cyneren.base.SQL.ExecuteSQLString("DELETE FROM tblArbeitszeitumstellung WHERE WinterZeitID=" & CLng(sender.tag(0)) & "", SQLConn, 0, Nothing)
                End Using
                LoadElements()
            End If
        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ' The sender is either the edit menu item or the card, and both carry the same tag
            ' list. The values are stored as text exactly as they came from the reader.
            Me.UC_ID.Content.children(0).text = sender.tag(0)
            Me.UC_Von.Content.children(0).text = sender.tag(1)
            Me.UC_Bis.Content.children(0).text = sender.tag(2)
            Me.UC_Verschiebung.Content.children(0).text = sender.tag(3)
            ' Setting update mode before switching to the form means SaveData will exclude this
            ' row from the overlap check and will run an update rather than an insert.
            Me.ByteStatus = 2
            MATC.SelectedIndex = 1
        End If
    End Sub
#End Region
End Class
