' Lists the current client's working-time shift periods from tblArbeitszeitUmstellung and lets the
' user create, edit or delete them on a second tab. LoadElements builds one list element per row
' and attaches a list of ID, begin, end and shift to the element and its menu items as Tag. The
' edit handler copies those values into the form and sets ByteStatus to 2, while the new handler
' clears the form and sets it to 1. SaveData validates the input and rejects periods that overlap
' another period of the same client. It then inserts or updates according to ByteStatus, reloads
' the list and returns to the list tab.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports cyneren.base
Public Class SubPage_Arbeitszeiten_Zeitverschiebung
    ''' <summary>
    ''' Selects the write path in SaveData: 1 inserts a new row and 2 updates the row whose ID is in
    ''' UC_ID. With 0, neither branch writes anything.
    ''' </summary>
    Private ByteStatus As Byte = 0
    ''' <summary>
    ''' Exists only between Page_Loaded and Page_Unloaded, and is bound to the search text box and
    ''' the element panel.
    ''' </summary>
    Private clsSearch As clsSearch_UCElementsAssigned
    ''' <summary>
    ''' When True, the new, edit and delete handlers only show a permission message.
    ''' </summary>
    Private boolReadOnly As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Tab setzen 
        Me.MATC.SelectedIndex = 0

        SetHandler()
        LoadElements()

        ' This is set after LoadElements has wired the click handlers, which is fine because they
        ' read the field only when clicked.
        boolReadOnly = CheckIsModulLesend()
    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Takes the first child of UC_Search's content as the search box; the cast throws if that
        ' child is not a TextBox.
        clsSearch = New clsSearch_UCElementsAssigned(DirectCast(UC_Search.Content.children(0), TextBox), Me.SP_Elements)
    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        ' Clearing the reference lets a later Page_Loaded create a fresh instance.
        If IsNothing(clsSearch) = False Then clsSearch.Unload() : clsSearch = Nothing
    End Sub

    Private Sub SetHandler()

    End Sub

    Private Sub LoadElements()
        ' Both the panel and the search text are reset, so no old search text remains when the
        ' list is rebuilt.
        Me.SP_Elements.Children.Clear()
        Me.UC_Search.Content.children(0).text = ""

        ' Newest periods come first because rows are ordered by BeginnDatum descending.
        strSQL = "SELECT * FROM tblArbeitszeitUmstellung WHERE ClientID=@ClientID order by BeginnDatum desc"
        Using SQLConn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlClient.SqlDataReader = SQLComm.ExecuteReader()
                    While SQLReader.Read = True
                        Dim UC_Element As UC_ElementAssigned
                        Dim strVerschiebung As String = ""

                        ' Only positive shifts get an explicit plus sign. A value of 2 shows "+2",
                        ' -1 keeps its own minus, and 0 shows unsigned.
                        If CDbl(SQLReader.Item("Verschiebung")) > 0 Then
                            strVerschiebung = "Verschiebung: +" & SQLReader.Item("Verschiebung") & " Stunden"
                        Else
                            strVerschiebung = "Verschiebung: " & SQLReader.Item("Verschiebung") & " Stunden"
                        End If

                        Dim strTitle As String = SQLReader.Item("BeginnDatum") & " - " & SQLReader.Item("EndeDatum")
                        Dim backGround_color As SolidColorBrush = New BrushConverter().ConvertFromString(clsThememanager.Color_BorderLine_GrayLight.ToString())
                        UC_Element = New UC_ElementAssigned With {.UC_Title = strTitle,
                                                                   .UC_SubTitle = strVerschiebung,
                                                                   .Margin = New System.Windows.Thickness(5, 2.5, 5, 2.5),
                                                                   .UC_IsEditDDBVisibility = Visibility.Visible,
                                                                   .UC_DDBEditText = "Bearbeiten",
                                                                   .UC_ShowMouseOverEffect = True,
                                                                   .UC_ElementBackground = backGround_color}

                        ' The element's drop-down is used as an ItemsControl so the edit and
                        ' delete menu items can be added to it.
                        With DirectCast(UC_Element.ObjDDB, ItemsControl)
                            'Bearbeiten und löschen MenuOption erstellen, Templates aufrufen
                            Dim objMI_Edit As New MenuItem With {.Header = "Editieren", .Template = DirectCast(Me.FindResource("Template_DDBMenuItem_Edit"), ControlTemplate)}
                            .Items.Add(objMI_Edit)
                            Dim objMI_Delete As New MenuItem With {.Header = "Löschen", .Template = DirectCast(Me.FindResource("Template_DDBMenuItem_Delete"), ControlTemplate)}
                            .Items.Add(objMI_Delete)

                            'Tag zuweisen
                            Dim lstValues As New List(Of String)
                            ' The order must stay as it is: MI_Edit_Click and MI_Delete_Click read
                            ' index 0 as ID, 1 as begin, 2 as end and 3 as shift.
                            lstValues.Add(SQLReader.Item("WinterzeitID"))
                            lstValues.Add(SQLReader.Item("BeginnDatum"))
                            lstValues.Add(SQLReader.Item("EndeDatum"))
                            lstValues.Add(SQLReader.Item("Verschiebung"))
                            objMI_Edit.Tag = lstValues
                            objMI_Delete.Tag = lstValues
                            ' One list instance serves as Tag for the element and both menu items,
                            ' so every handler sees the same values.
                            UC_Element.Tag = lstValues

                            ' A mouse-up on the element itself opens the editor through the same
                            ' handler, with the element as sender.
                            AddHandler UC_Element.MouseUp, AddressOf Me.MI_Edit_Click
                            AddHandler objMI_Edit.Click, AddressOf Me.MI_Edit_Click
                            AddHandler objMI_Delete.Click, AddressOf Me.MI_Delete_Click
                        End With

                        Me.SP_Elements.Children.Add(UC_Element)
                    End While
                End Using
            End Using
        End Using

        ' The no-data hint appears only when the query returned no rows.
        If Me.SP_Elements.Children.Count = 0 Then
            Me.UC_NoData.Visibility = Windows.Visibility.Visible
        Else
            Me.UC_NoData.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Returns to the list tab without saving; the form fields keep their contents.
        Me.MATC.SelectedIndex = 0
    End Sub

    Private Async Sub SaveData()
        Dim strVon As String = Me.UC_Von.Content.children(0).text
        Dim strBis As String = Me.UC_Bis.Content.children(0).text
        Dim dblVerschiebung As Double = Nz(Me.UC_Verschiebung.Content.children(0).text, "0")

        ' Checks run in order and stop at the first failure. Both dates must parse, begin may
        ' equal end but not follow it, and the shift must be nonzero.
        If IsDate(strVon) = False Or IsDate(strBis) = False Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Falsches Datumformat!", "Ok", "", "", "", 0)
        ElseIf CDate(strVon) > CDate(strBis) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Das Bis-Datum muss größer als das Von-Datum sein!", "Ok", "", "", "", 0)
        ElseIf dblVerschiebung = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Es wurde keine Verschiebung eingetragen!", "Ok", "", "", "", 0)
        Else
            Dim SQLConn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLConn
                ' A row conflicts if the new range starts at or before the row's begin and ends
                ' after it, lies inside the row, or starts before the row's end and ends at or
                ' after it. Take an existing row from day 1 to day 10. A new range from day 10 to
                ' day 15 passes, because ranges touching at an end date are allowed. A range from
                ' day 5 to day 20 conflicts through the third condition.
                Dim command = "SELECT BeginnDatum, EndeDatum
            FROM tblArbeitszeitUmstellung WHERE WinterZeitID<>@ID AND ClientID=@ClientID AND  
		    ((@DatBeginn <= [BeginnDatum] AND @DatEnde > [BeginnDatum])
            OR
            (@DatBeginn >= [BeginnDatum] AND @DatEnde <= [EndeDatum])
            OR
            (@DatBeginn < [EndeDatum] AND @DatEnde >= [EndeDatum]))"
                Dim SqlComm As New SqlClient.SqlCommand(command, SQLConn)
                Using SqlComm
                    SqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' For a new record, @ID is 0. When editing, the record's own ID is excluded so
                    ' it cannot conflict with itself.
                    If Me.ByteStatus = 1 Then
                        SqlComm.Parameters.AddWithValue("@ID", 0)
                    Else
                        SqlComm.Parameters.AddWithValue("@ID", CLng(Me.UC_ID.Content.children(0).text))
                    End If

                    SqlComm.Parameters.AddWithValue("@DatBeginn", FormatDateToSQLDate(CDate(strVon)))
                    SqlComm.Parameters.AddWithValue("@DatEnde", FormatDateToSQLDate(CDate(strBis)))
                    Dim SQLReader = SqlComm.ExecuteReader()
                    Using SQLReader
                        If SQLReader.HasRows Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Der gewählte Zeitraum exisitiert bereits!", "Ok", "", "", "", 0)
                            ' Leaving here disposes the reader, command and connection through the
                            ' Using blocks. The form tab stays open so the user can correct the
                            ' input.
                            Exit Sub
                        End If
                    End Using
                End Using

                Select Case Me.ByteStatus
                    Case 1
                        'neu
                        command = "INSERT INTO dbo.tblArbeitszeitUmstellung(Year, VonDatum, Verschiebung, ClientID, BisDatum, BeginnDatum, EndeDatum)
                    VALUES(" & lngActYear & ", LEFT('" & Replace(strVon, "'", "''") & "',5)," & Replace(dblVerschiebung, ",", ".") & "," & lngActClientID &
                            ", LEFT('" & Replace(strBis, "'", "''") & "',5), '" & FormatDateToSQLDate(CDate(strVon)) & "', '" & FormatDateToSQLDate(CDate(strBis)) & "')"
                        ExecuteSQLString(command, SQLConn, 0, Nothing)

                    Case 2
                        'update
                        Dim Columns_Values As New Dictionary(Of String, String)
                        ' The update takes the dates from the pickers' SelectedDate, whereas
                        ' validation and the overlap check used the parsed text.
                        Columns_Values.Add("BeginnDatum", "'" & FormatDateToSQLDate(Me.UC_Von.Content.children(0).SelectedDate) & "'")
                        Columns_Values.Add("EndeDatum", "'" & FormatDateToSQLDate(Me.UC_Bis.Content.children(0).SelectedDate) & "'")
                        Columns_Values.Add("Verschiebung", Replace(dblVerschiebung, ",", "."))
                        Columns_Values.Add("VonDatum", "LEFT('" & Replace(strVon, "'", "''") & "',5)")
                        Columns_Values.Add("BisDatum", "LEFT('" & Replace(strBis, "'", "''") & "',5)")
                        Columns_Values.Add("ClientID", lngActClientID)
                        Columns_Values.Add("Year", lngActYear)

                        ' The row to change is identified by WinterzeitID, taken from the UC_ID
                        ' field that MI_Edit_Click filled.
                        UpdateTable("tblArbeitszeitumstellung", "WinterzeitID", CLng(Me.UC_ID.Content.children(0).text), "", Columns_Values, SQLConn)

                End Select

            End Using

            ' Reached only when validation and the overlap check passed, so the list reflects the
            ' saved change before switching back.
            LoadElements()
            Me.MATC.SelectedIndex = 0
        End If
    End Sub

#Region "MetroAnimatedTabControl"
    'MetroAnimatedTabControl
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' SetMTCForecolor receives the sender and event arguments to handle the tab control's
        ' selection change.
        SetMTCForecolor(sender, e)
    End Sub
#End Region

#Region "Edit, Delete, New"
    Private Async Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ' UC_ID is not cleared here because the insert path never reads it.
            Me.ByteStatus = 1

            'tab wechseln
            Me.MATC.SelectedIndex = 1

            'felder initialisieren
            Me.UC_Von.Content.children(0).SelectedDate = Nothing
            Me.UC_Bis.Content.children(0).SelectedDate = Nothing
            Me.UC_Verschiebung.Content.children(0).text = ""
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        ElseIf Await ShowMessageBox(CurrentWindow, "Zeitverschiebung löschen", "Möchten Sie wirklich diese Zeitverschiebung löschen?" & vbCrLf & "Alte Buchungen werden nicht berücksichtigt und bleiben unberührt.", "Ja", "Nein", "", "", 0) = True Then
            Using SQLConn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The ID comes from index 0 of the menu item's Tag list.
                ExecuteSQLString("DELETE FROM tblArbeitszeitumstellung WHERE WinterZeitID=" & CLng(sender.tag(0)) & "", SQLConn, 0, Nothing)
            End Using

            LoadElements()
        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ' The sender is either the list element or its edit menu item; both carry the same Tag
            ' list.
            Me.UC_ID.Content.children(0).text = sender.tag(0)
            Me.UC_Von.Content.children(0).text = sender.tag(1)
            Me.UC_Bis.Content.children(0).text = sender.tag(2)
            Me.UC_Verschiebung.Content.children(0).text = sender.tag(3)

            ' Status 2 makes SaveData update this record and leave it out of the overlap check.
            Me.ByteStatus = 2
            Me.MATC.SelectedIndex = 1
        End If
    End Sub
#End Region

End Class
