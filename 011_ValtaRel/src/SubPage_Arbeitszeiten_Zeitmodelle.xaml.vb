' Lists the current client's working-time models as cards and lets the user show or hide each
' model in the planner. It also creates, edits, deactivates and deletes models on the second tab
' of the tab control. LoadElements reads the table and builds one card per row, attaching one list
' of that row's values as Tag to the card, its checkbox and its three menu items; every click
' handler reads its data from that Tag. ByteStatus is set by btnNew_Click or MI_Edit_Click and
' tells SaveData whether to insert or update. CalculateStunden keeps the hours field in step with
' the time and pause inputs, and CheckArbeitszeit decides whether a model may still be deleted or
' have its times changed.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports cyneren.base.GetValues
Imports MahApps.Metro.Controls

Public Class SubPage_Arbeitszeiten_Zeitmodelle
    ''' <summary>
    ''' Save mode read by SaveData: 1 means insert a new model (set by btnNew_Click), 2 means update
    ''' the model whose ID is in UC_ID (set by MI_Edit_Click). With the initial 0, SaveData writes
    ''' nothing but still reloads the list and returns to the first tab.
    ''' </summary>
    Dim ByteStatus As Byte = 0

    ''' <summary>
    ''' Search helper over the card panel; created on each Loaded and released on Unloaded, so it
    ''' only exists while the page is shown.
    ''' </summary>
    Private clsSearch As clsSearch_UCElementsAssigned
    ''' <summary>
    ''' Filled once at initialization from the module permission check; when True, the new, edit,
    ''' activate and delete handlers only show a permission message.
    ''' </summary>
    Private boolReadOnly As Boolean = False

#Region "Page"
    ''' <summary>
    ''' Opens on the list tab, wires the input change events, builds the cards and then reads the
    ''' permission flag.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
        boolReadOnly = CheckIsModulLesend()
    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' The helper is given the inner search control and SP_Elements, so it works on whatever
        ' cards LoadElements has put into that panel.
        clsSearch = New clsSearch_UCElementsAssigned(UC_Search.Content.children(0), SP_Elements)
    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(clsSearch) Then
            clsSearch.Unload()
            clsSearch = Nothing
        End If
    End Sub

    Private Sub SetHandler()
        ' The inner controls of the user controls are cast here so their typed change events can
        ' be subscribed; any change to start, end or pause recomputes the hours.
        AddHandler DirectCast(UC_Von.Content.children(0), TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler DirectCast(UC_Bis.Content.children(0), TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler DirectCast(UC_Pause.Content.children(0), NumericUpDown).ValueChanged, AddressOf NUD_ValueChanged
    End Sub
#End Region

#Region "Funktionen"
    Private Sub Txt_TextChanged(sender As Object, e As TextChangedEventArgs)
        CalculateStunden()
    End Sub

    Private Sub TP_SelectedDateTimeChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Date?))
        CalculateStunden()
    End Sub

    Private Sub NUD_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double?))
        CalculateStunden()
    End Sub

    Private Sub CalculateStunden()
        ' Hours are only computed once both start and end times are set; with either one empty the
        ' hours field keeps its previous text.
        If Not IsNothing(UC_Von.Content.children(0).SelectedDateTime) And Not IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Try
                ' The pause is converted from hours, and the dot-to-comma swap matches a culture
                ' that uses a comma as decimal separator. An empty value falls back to 0 through
                ' Nz.
                Dim dblPause As Double = Nz(Replace(UC_Pause.Content.children(0).value, ".", ","), 0)
                Dim dateVon As Date = UC_Von.Content.children(0).SelectedDateTime
                Dim dateBis As Date = UC_Bis.Content.children(0).SelectedDateTime

                ' An end of 23:59 is treated as midnight of the following day, so a model running
                ' to the end of the day counts the full last hour. Example: 22:00 to 23:59 becomes
                ' 22:00 to 24:00, which is 2 hours.
                If dateBis.ToShortTimeString = "23:59" Then dateBis = dateBis.Date.AddDays(1)

                Dim timespanDifferenz As TimeSpan = dateBis - dateVon
                ' Net time is span minus pause. Example: 08:00 to 16:30 with a pause of 0.5 gives
                ' 8.5 − 0.5 = 8 hours, which GetDeziStunden writes as text with 4 as its second
                ' argument.
                Dim timespanNachPause As TimeSpan = timespanDifferenz.Subtract(TimeSpan.FromHours(dblPause))

                ' Any exception while reading or converting the inputs is swallowed, so the hours
                ' text stays as it was.
                UC_Stunden.Content.children(0).Text = GetDeziStunden(timespanNachPause, 4)
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every card from the database and is called again after each save, activation change
    ''' or delete. Cards are not updated one by one.
    ''' </summary>
    Private Sub LoadElements()
        'das UC_Planer muss im Referenz angesprochen werden sonst Vergleich der IsChecked-Felder sinnlos
        Dim UC_Planer As UC_PlanerGrid = DirectCast(DicMainPages.Item(lngActDBObjectID).GetUC_Planer, UC_PlanerGrid)

        ' The panel and the search text are cleared first, so the new card set is not shown
        ' through a stale search filter.
        SP_Elements.Children.Clear()

        UC_Search.Content.children(0).text = ""

        ' Deleted models are listed too (dimmed further down); newest TypID comes first.
        strSQL = "SELECT * FROM tblArbeitszeitTyp WHERE ClientID=@ClientID order by TypID desc, Deleted"

        Using sqlConnViewLoad As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1), cmd As New SqlCommand(strSQL, sqlConnViewLoad)
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

            Using sqlDR As SqlDataReader = cmd.ExecuteReader
                Do While sqlDR.Read

                    Dim strSubtitle As String = ""

                    ' The subtitle cuts each time and the hours to their first five characters,
                    ' e.g. a start of "08:00:00" shows as "08:00", and it only adds the pause part
                    ' when the pause is above zero.
                    If sqlDR("Pause") > 0 Then
                        strSubtitle = Left(sqlDR("UhrzeitVon"), 5) & " - " & Left(sqlDR("UhrzeitBis"), 5) & " = " & Left(sqlDR("NettoStd"), 5) & " Std. + " & sqlDR("Pause") & " Std. Pause"
                    Else
                        strSubtitle = Left(sqlDR("UhrzeitVon"), 5) & " - " & Left(sqlDR("UhrzeitBis"), 5) & " = " & Left(sqlDR("NettoStd"), 5) & " Std."
                    End If

                    ' Rows without a colour get a fixed grey, both for the card background and in
                    ' the Tag list, so the edit form always receives a parsable colour string.
                    Dim SCbrush As SolidColorBrush = New BrushConverter().ConvertFromString(If(Not IsDBNull(sqlDR("HexFarbe")), sqlDR("HexFarbe"), "#8e8e93"))
                    Dim UCElementAssigned As New UC_ElementAssigned With {.UC_Title = sqlDR("Typ"),
                                                                          .UC_SubTitle = strSubtitle,
                                                                          .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                          .UC_IsEditDDBVisibility = Visibility.Visible,
                                                                          .UC_ShowMouseOverEffect = True,
                                                                          .UC_ElementBackground = SCbrush,
                                                                          .UC_IsCheckBoxVisibility = Visibility.Visible
                                                                         }

                    'mit der neuen .lstInvisibleTypIDs werden die bei der anzeige anzuzeigenden Modelle gehandelt
                    If UC_Planer.lstInvisibleTypIDs.Contains(sqlDR("TypID")) Then
                        ' Cards start checked unless the planner's invisible list holds this
                        ' TypID; the checkbox therefore mirrors the planner's current filter.
                        UCElementAssigned.UC_IsChecked = False
                    End If

                    'EventHandler für Klick aufs CB hinzufügen
                    Dim CB_Visibility As CheckBox = DirectCast(UCElementAssigned.Content.child.children(0).children(1), CheckBox)
                    ' Toggling this checkbox edits the planner's invisible list directly through
                    ' CBSetVisibility.
                    AddHandler CB_Visibility.Click, AddressOf CBSetVisibility

                    'Eigenschaften DDB festlegen
                    With DirectCast(UCElementAssigned.ObjDDB, ItemsControl)
                        'Aktivieren/Deaktivieren ==============================================================================================================================================================================================================================================
                        Dim item_EnableDisable As New MenuItem With {.Header = "Editieren",
                                                                     .Template = FindResource("Template_DDBMenuItem_Edit")}

                        ' The first menu item's header doubles as state: "Aktivieren" for a
                        ' deactivated model, "Deaktivieren" for an active one. MI_Activate_Click
                        ' reads that header to choose the new Deleted value.
                        If sqlDR("Deleted") = True Then
                            item_EnableDisable.Header = "Aktivieren"
                            ' Deactivated models are drawn at half opacity with a grey
                            ' "deaktiviert" label on the right.
                            UCElementAssigned.Opacity = 0.5
                            UCElementAssigned.UC_SubTitleRight = "deaktiviert"
                            UCElementAssigned.UC_SubTitleRightForeground = clsThememanager.Default_SlateGray
                        Else
                            item_EnableDisable.Header = "Deaktivieren"
                            ' Active models get the plain menu template and an icon for the
                            ' deactivate entry.
                            item_EnableDisable.Template = FindResource("Template_DDBMenuItem")
                            item_EnableDisable.Icon = "/Medien/Icons/show_gray_16px.png"
                            UCElementAssigned.Opacity = 1
                        End If

                        .Items.Add(item_EnableDisable)

                        'Sichtbarkeit "Editieren"====================================================================================================================================================================================================================================
                        Dim item_Edit As New MenuItem With {.Header = "Editieren",
                            .Template = FindResource("Template_DDBMenuItem_Edit")}

                        .Items.Add(item_Edit)
                        'Sichtbarkeit Löschen ==============================================================================================================================================================================================================================================
                        Dim item_Delete As New MenuItem With {.Header = "Löschen",
                            .Template = FindResource("Template_DDBMenuItem_Delete")}

                        .Items.Add(item_Delete)

                        ' Tag layout that every handler relies on: 0 TypID, 1 name, 2 start, 3
                        ' end, 4 pause, 5 net hours, 6 colour string. Changing this order breaks
                        ' MI_Edit_Click, CBSetVisibility and the delete and activate handlers.
                        Dim lstDataForElement As New List(Of String)
                        lstDataForElement.Add(sqlDR("TypID"))
                        lstDataForElement.Add(sqlDR("Typ"))
                        lstDataForElement.Add(sqlDR("UhrzeitVon"))
                        lstDataForElement.Add(sqlDR("UhrzeitBis"))
                        lstDataForElement.Add(sqlDR("Pause"))
                        lstDataForElement.Add(sqlDR("NettoStd"))
                        lstDataForElement.Add(If(Not IsDBNull(sqlDR("HexFarbe")), sqlDR("HexFarbe"), "#8e8e93"))

                        ' One list instance is shared by every control of this card, so each
                        ' handler gets the same row data, whichever control raised the event.
                        item_EnableDisable.Tag = lstDataForElement
                        item_Edit.Tag = lstDataForElement
                        item_Delete.Tag = lstDataForElement

                        CB_Visibility.Tag = lstDataForElement
                        UCElementAssigned.Tag = lstDataForElement 'zweimal um sich einen Child zu sparen

                        AddHandler item_EnableDisable.Click, AddressOf MI_Activate_Click
                        AddHandler item_Edit.Click, AddressOf MI_Edit_Click
                        ' A mouse-up anywhere on the card opens the edit form just like the
                        ' "Editieren" item, because the card itself carries the same Tag.
                        AddHandler UCElementAssigned.MouseUp, AddressOf MI_Edit_Click
                        AddHandler item_Delete.Click, AddressOf MI_Delete_Click
                    End With

                    SP_Elements.Children.Add(UCElementAssigned)
                Loop
            End Using
        End Using

        ' An empty client list shows the no-data placeholder instead of an empty panel.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Toggles the clicked model's TypID in the planner's invisible list: it is removed if present
    ''' and added otherwise. The planner reads this list when it draws, and no database write
    ''' happens here.
    ''' </summary>
    Private Sub CBSetVisibility(sender As Object, e As RoutedEventArgs)
        'hier werden die InvisibleTypIDs gesetzt und somit auch der Wert werden des gesetzten Visibility-Wert gezeichnet
        Dim UC_Planer As UC_PlanerGrid = DirectCast(DicMainPages.Item(lngActDBObjectID).GetUC_Planer, UC_PlanerGrid)

        'Is Checked
        If UC_Planer.lstInvisibleTypIDs.Contains(sender.tag(0)) Then
            'sichtbar schalten
            UC_Planer.lstInvisibleTypIDs.Remove(sender.tag(0))
        Else
            'bei false in liste aufnehmen
            UC_Planer.lstInvisibleTypIDs.Add(sender.tag(0))
        End If
    End Sub
#End Region

#Region "IsEditing"
    'save
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' On a successful save all database work inside SaveData finishes before it first awaits,
        ' so the planner cache reload and list rebuild below see the new data. When a message box
        ' is awaited instead, control returns here early.
        SaveData()

        Dim UC_Planer As UC_PlanerGrid = DirectCast(DicMainPages.Item(lngActDBObjectID).GetUC_Planer, UC_PlanerGrid)
        ' The planner keeps its own cache of models, so it has to be refreshed for new names,
        ' times or colours to appear there.
        UC_Planer.ReloadCache()

        LoadElements()
    End Sub

    'Color
    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        ' A Windows Forms colour dialog is used here; its red, green and blue components are
        ' copied into a WPF brush and the alpha is dropped.
        Dim dlgColor As New System.Windows.Forms.ColorDialog
        Dim dlgResult? As Boolean = dlgColor.ShowDialog

        If dlgResult = True Then
            ' A colour whose name is "Black" leaves the button unchanged. The button background is
            ' what SaveData stores as the model colour, in the brush's "#AARRGGBB" text form.
            If dlgColor.Color.Name <> "Black" Then
                btnColor.Background = New Media.SolidColorBrush(Media.Color.FromRgb(dlgColor.Color.R, dlgColor.Color.G, dlgColor.Color.B))
            End If
        End If
    End Sub

    'Abort
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Cancelling only switches back to the list tab. The form fields keep their values until
        ' btnNew_Click or MI_Edit_Click overwrites them.
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    'save
    Private Async Sub SaveData()

        ' Validation order: both times, then name and pause, then hours. The first failure shows
        ' its message and nothing is written.
        If IsNothing(UC_Von.Content.children(0).SelectedDateTime) Or IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)
        ElseIf Len(UC_Name.Content.children(0).text) = 0 Or Len(UC_Pause.Content.children(0).value) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)
        ElseIf CDbl(Nz(UC_Stunden.Content.children(0).text, 0)) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Die Stunden müssen > als 0 sein.", "Ok", "", "", "", 0)
        Else
            Select Case ByteStatus
                Case 1
                    'untersuchen, ob farbe bereits verwendet wurde
                    Using sqlConnViewInsert As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        ' A new model may not reuse a colour already held by an active model of
                        ' the same client. Deactivated models are ignored, so their colours can be
                        ' taken again.
                        Dim strSQLFarbe As String = "SELECT tblArbeitszeitTyp.HexFarbe
                    FROM tblArbeitszeitTyp
                    WHERE (((tblArbeitszeitTyp.HexFarbe)=@HexFarbe) AND ((tblArbeitszeitTyp.ClientID)=@ClientID) AND ((tblArbeitszeitTyp.Deleted)=0))"

                        Using cmd As New SqlCommand(strSQLFarbe, sqlConnViewInsert)
                            cmd.Parameters.AddWithValue("@HexFarbe", btnColor.Background.ToString)
                            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            Using sqlDR As SqlDataReader = cmd.ExecuteReader
                                ' Any matching row stops the insert. Exit Sub also skips the list
                                ' reload and the tab switch, so the form stays open for another
                                ' colour.
                                If sqlDR.HasRows Then
                                    Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Diese Farbe wurde bereits zugewiesen.", "Ok", "", "", "", 0)
                                    Exit Sub
                                End If
                            End Using
                        End Using

                        Dim sqlValues As New Dictionary(Of String, String)

                        ' Values are passed as ready SQL literal text. Times keep only their time
                        ' of day behind a fixed date prefix and are quoted; the name has its
                        ' single quotes doubled.
                        sqlValues.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.content.children(0).SelectedDateTime.ToLongTimeString & "'")
                        sqlValues.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.content.children(0).SelectedDateTime.ToLongTimeString & "'")
                        sqlValues.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                        ' Hours and pause change comma to dot so the text reads as a numeric
                        ' literal in SQL.
                        sqlValues.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                        sqlValues.Add("ClientID", lngActClientID)
                        sqlValues.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                        sqlValues.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))
                        sqlValues.Add("Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'")
                        sqlValues.Add("UserID", lngActUserID)

                        InsertInto("tblArbeitszeitTyp", sqlValues, sqlConnViewInsert)
                    End Using

                ' An update writes the same columns as an insert, keyed by the TypID held in
                ' UC_ID, and does not repeat the colour uniqueness check.
                Case 2
                    Dim sqlValues As New Dictionary(Of String, String)

                    sqlValues.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.content.children(0).SelectedDateTime.ToLongTimeString & "'")
                    sqlValues.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.content.children(0).SelectedDateTime.ToLongTimeString & "'")
                    sqlValues.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                    sqlValues.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                    sqlValues.Add("ClientID", lngActClientID)
                    sqlValues.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                    sqlValues.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))
                    sqlValues.Add("Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'")
                    sqlValues.Add("UserID", lngActUserID)

                    Using sqlConnViewUpdate As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        UpdateTable("tblArbeitszeitTyp", "TypID", UC_ID.Content.children(0).text, "", sqlValues, sqlConnViewUpdate)
                    End Using
            End Select

            ' After either branch the list is rebuilt and the list tab shown again. The caller
            ' btnSave_Click then reloads the list a second time.
            LoadElements()
            MATC.SelectedIndex = 0
        End If
    End Sub
#End Region

    'New
    Private Async Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Without write permission only the message is shown, and the form and ByteStatus stay
        ' untouched.
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
        Else
            ByteStatus = 1
            MATC.SelectedIndex = 1
            brdHinweis.Visibility = Visibility.Collapsed

            UC_Name.Content.children(0).text = ""
            ' All inputs are reset, and the pause starts at "0" so the hours can be computed as
            ' soon as both times are picked.
            UC_Von.Content.children(0).SelectedDateTime = Nothing
            UC_Bis.Content.children(0).SelectedDateTime = Nothing
            UC_Pause.Content.children(0).value = "0"
            UC_Stunden.Content.children(0).text = ""

            ' New models start with the orange theme resource as colour. The time and pause inputs
            ' are re-enabled because MI_Edit_Click may have disabled them for a model in use.
            btnColor.Background = FindResource("Default_Orange")
            UC_Von.IsEnabled = True
            UC_Bis.IsEnabled = True
            UC_Pause.IsEnabled = True
        End If
    End Sub

#Region "DDB"
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)

        Else
            ' Deletion is refused when CheckArbeitszeit returns False: either the model is used by
            ' daily reports or the check itself failed.
            If CheckArbeitszeit(sender.tag(0)) = False Then
                Await ShowMessageBox(CurrentWindow, "Zeitmodell löschen", "Das Löschen dieses Zeitmodells ist nicht möglich, da es schon Tagesberichte mit Bezug auf dieses Zeitmodell gibt." & vbNewLine & "Erst wenn die entsprechenden Tagesberichte gelöscht werden, ist eine Löschung möglich.", "Ok", "", "", "", 0)
            Else
                Dim blnResult As Boolean = Await ShowMessageBox(CurrentWindow, "Zeitmodell löschen", "Möchten Sie wirklich das Zeitmodell löschen?", "Ja", "Nein", "", "", 0)

                If blnResult = True Then
                    Using sqlConnDeleteElement As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        ' The TypID from the Tag is converted with CLng before being put into the
                        ' statement. The row is removed permanently, unlike the deactivation menu
                        ' item.
                        ExecuteSQLString("DELETE FROM tblArbeitszeitTyp WHERE TypID=" & CLng(sender.tag(0)) & "", sqlConnDeleteElement, 0, Nothing)
                    End Using

                    LoadElements()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the model's Deleted flag (soft delete) and keeps the row, so deactivated models
    ''' stay listed and can be reactivated.
    ''' </summary>
    Private Async Sub MI_Activate_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)

        Else
            Dim boolDeleted As Byte = 1
            ' The current header decides the new state: a card labelled "Aktivieren" is
            ' deactivated and becomes 0; any other header sets 1.
            If sender.header = "Aktivieren" Then boolDeleted = 0

            Dim sqlValues As New Dictionary(Of String, String) From {
                    {"Deleted", boolDeleted}
                    }

            Using sqlConnActivate As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Only the Deleted column is written, for the TypID in Tag index 0.
                UpdateTable("tblArbeitszeitTyp", "TypID", sender.tag(0), "", sqlValues, sqlConnActivate)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Reached from the "Editieren" menu item or from a mouse-up on the card; both senders carry
    ''' the same Tag list.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly = True Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)

        Else
            ' Inside this method the local variable hides the page field of the same name. It
            ' holds CheckArbeitszeit's result (True when no daily report uses the model), not a
            ' permission.
            Dim boolReadOnly As Boolean = CheckArbeitszeit(sender.tag(0))

            If boolReadOnly = False Then
                ' For a model in use the hint is shown and times, pause and hours are disabled, so
                ' only name and colour can change; reported hours stay consistent with their
                ' model.
                brdHinweis.Visibility = Visibility.Visible
            Else
                brdHinweis.Visibility = Visibility.Collapsed
            End If

            UC_Von.IsEnabled = boolReadOnly
            UC_Bis.IsEnabled = boolReadOnly
            UC_Pause.IsEnabled = boolReadOnly
            UC_Stunden.IsEnabled = boolReadOnly

            ' Sets update mode before filling the form so SaveData targets the TypID written into
            ' UC_ID.
            ByteStatus = 2
            MATC.SelectedIndex = 1

            ' The form is filled from the Tag list by index (see the layout in LoadElements).
            ' Setting the times and pause raises their change events, so CalculateStunden runs
            ' while the fields are being filled.
            UC_ID.Content.children(0).text = sender.tag(0)
            UC_Name.Content.children(0).text = sender.tag(1)
            UC_Von.Content.children(0).SelectedDateTime = sender.tag(2)
            UC_Bis.Content.children(0).SelectedDateTime = sender.tag(3)
            UC_Pause.Content.children(0).value = sender.tag(4)
            UC_Stunden.Content.children(0).text = sender.tag(5)

            ' Tag index 6 always holds a colour string, because LoadElements puts in the grey
            ' fallback for rows without one.
            Dim SCbrush As SolidColorBrush = New BrushConverter().ConvertFromString(sender.tag(6))
            btnColor.Background = SCbrush
        End If
    End Sub
#End Region

#Region "Private_Funktionen"
    ''' <summary>
    ''' Returns True when no daily report uses the model, so it may be deleted and its times
    ''' changed. Returns False when a report references it. If the query throws, the message is
    ''' shown and the result is False.
    ''' </summary>
    Private Function CheckArbeitszeit(TypID As Long) As Boolean
        ' Starts as True and is only lowered when the query finds a row or throws.
        CheckArbeitszeit = True

        Try
            Using sqlCN As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The temporary table collects each distinct date and person pair with this model
                ' from the working-time view, and its primary key on both columns removes
                ' duplicates. The final select checks whether any pair also has a calendar entry
                ' and a post-calculation sheet listing that person by name on the same date.
                Dim strCheckArbeitszeit As String = "IF OBJECT_ID('tempdb..#arbZeitTyp7') IS NOT NULL DROP TABLE #arbZeitTyp7; CREATE TABLE #arbZeitTyp7( date DATETIME NOT NULL ,persNr NVARCHAR(200) NOT NULL ,PRIMARY KEY(date, persNr));
                INSERT INTO #arbZeitTyp7 (date, persNr)
                SELECT DISTINCT Date ,PersNr
                FROM dbo.vw_Arbeitszeiten
                WHERE TypID = @TypID
                SELECT TOP 1 arbZeitDates.PersNr
                FROM #arbZeitTyp7 arbZeitDates INNER JOIN dbo.tblKalenderdetails kalDetail ON kalDetail.Date = arbZeitDates.Date INNER JOIN dbo.[tbl Nachkalkulation] nachkal ON kalDetail.Date = nachkal.Datum INNER JOIN dbo.[tbl Nachk Personal] nachkalPers ON arbZeitDates.PersNr = nachkalPers.Name AND nachkal.[Blatt Nr] = nachkalPers.[Blatt Nr]"

                Using sqlCMDCheckExisting As New SqlCommand(strCheckArbeitszeit, sqlCN)
                    sqlCMDCheckExisting.Parameters.AddWithValue("@TypID", TypID)
                    Using sqlDRCheckExisting As SqlDataReader = sqlCMDCheckExisting.ExecuteReader
                        ' One matching row is enough: TOP 1 stops the search, and HasRows turns it
                        ' into False.
                        If sqlDRCheckExisting.HasRows = True Then
                            CheckArbeitszeit = False
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Failures count as "in use", so deletion and time editing stay blocked and the error
            ' text is shown to the user.
            CheckArbeitszeit = False
            MsgBox(ex.Message)
        End Try
    End Function
#End Region
End Class
