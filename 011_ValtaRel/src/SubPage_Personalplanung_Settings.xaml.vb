' Settings page for a planner grid: the user picks which planner columns are shown and in what
' order, and maintains the working-time types stored in tblArbeitszeitTyp for the current client.
' On initialization the column list is built from the planner's grid table and its column
' dictionary, handlers are wired to the time pickers, pause field and search box, and the stored
' types are loaded. A second tab (MATC index 1) edits one type; its hours field is recomputed from
' start, end and pause whenever they change. Saving there inserts or updates by ByteStatus, while
' saving from the column tab writes the column order and visibility as one string and refreshes
' the planner.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base
Imports MahApps.Metro.Controls

Public Class SubPage_Personalplanung_Settings
    ''' <summary>
    ''' Selects the save path in SaveProcess: 1 inserts a new row, 2 updates the row whose id is in
    ''' UC_ID. In the code here only btnNew_Click assigns it, always to 1.
    ''' </summary>
    Dim ByteStatus As Byte = 1
    ''' <summary>
    ''' Inner text box of UC_Search, assigned in SetHandler; Search does nothing while it is
    ''' Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box; it is replaced by a new instance on every text change.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer

#Region "Formularsteuerung"

    ''' <summary>
    ''' SetColumns reads the planner before any handler exists; SetHandler runs before LoadElements,
    ''' so the search-box reset inside LoadElements already goes through the debounced search.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetColumns()
        MTC.SelectedIndex = 0
        MATC.SelectedIndex = 0
        MTI.Visibility = Windows.Visibility.Visible
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetColumns()
        SP_Columns.Children.Clear()
        ' The planner control comes from the main page registered under the current object id; the
        ' lookup throws if that key is absent.
        Dim mUC_Planer As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
        Dim dt As DataTable = mUC_Planer.Planer_DT_Grid
        Dim dic As Dictionary(Of String, Boolean) = mUC_Planer.GetDicSpalten
        For i = 0 To dt.Columns.Count - 1
            ' Numeric column names are skipped, so only named columns get a checkbox entry.
            If IsNumeric(dt.Columns(i).ColumnName) = False Then
                ' Line breaks in column names become underscores; this same title is the key into
                ' dic below and is what btnSave_Click writes back.
                Dim TempUC As New UC_ElementAssigned With {.UC_Title = Replace(dt.Columns(i).ColumnName, Environment.NewLine, "_"), .UC_ElementBackground = clsThememanager.Default_Blue, .UC_IsCheckBoxVisibility = Visibility.Visible, .Margin = New Thickness(0, 0, 0, 5), .UC_ShowMouseOverEffect = True}
                SP_Columns.Children.Add(TempUC)

                ' The Name column is dimmed and disabled so it can't be unchecked, yet it still
                ' takes part in reordering and in the saved string.
                If dt.Columns(i).ColumnName = "Name" Then
                    TempUC.Opacity = 0.5
                    TempUC.IsEnabled = False
                End If
                ' These columns are collapsed with zero height and margin, so they stay invisible
                ' but remain children of SP_Columns and are still written out on save.
                If (dt.Columns(i).ColumnName = "Year" Or dt.Columns(i).ColumnName = "ClientID" Or dt.Columns(i).ColumnName = "PersNr") Then
                    TempUC.Visibility = Visibility.Collapsed
                    TempUC.Margin = New Thickness(0)
                    TempUC.Height = 0
                End If

                ' Only an explicit False in the dictionary unchecks an entry; a title missing from
                ' dic raises KeyNotFoundException.
                If dic(Replace(dt.Columns(i).ColumnName, Environment.NewLine, "_").ToString) = False Then TempUC.UC_IsChecked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts a drag reorder of the column entries; the shared helper receives this page as
    ''' context.
    ''' </summary>
    Public Sub MenuItem_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Panel_ReorderDrag(sender, e, Me)
    End Sub

    Public Sub MenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    ''' <summary>
    ''' On the editor tab this only returns to the list without saving; otherwise it leaves the page
    ''' by unlocking the screen for the current module.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If MATC.SelectedIndex = 1 Then
            MATC.SelectedIndex = 0
            Exit Sub
        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Each time the page becomes visible again, the main tab index is restored from byteOldIndex.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            MTC.SelectedIndex = CInt(byteOldIndex)
        End If
    End Sub

    ''' <summary>
    ''' After Panel_Drop reorders the panel, the dropped element flashes from white to light blue
    ''' and back; with AutoReverse the 0.4 s duration runs twice, 0.8 s in total. DroppedData is
    ''' late-bound, so its Background is set at runtime.
    ''' </summary>
    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)
        Dim DroppedData = e.Data.GetData("ReOrderData")
        'Erledigt eine dezente Animation
        Dim fltSeconds As Double = 0.4

        Dim MyBrush As New SolidColorBrush()
        Dim MyAnimation As New ColorAnimation() With {.Duration = New Duration(TimeSpan.FromSeconds(fltSeconds)), .AutoReverse = True, .From = clsThememanager.Color_White, .To = clsThememanager.Color_Default_Blue_Light3}
        MyBrush.BeginAnimation(SolidColorBrush.ColorProperty, MyAnimation)
        DroppedData.Background = MyBrush
    End Sub

    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub

    ''' <summary>
    ''' Prepares the editor for a new type: switches to tab 1, clears all inputs, resets the pause
    ''' to 0 and the color to the Default_Orange resource, and re-enables the fields.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        brdHinweis.Visibility = Visibility.Hidden
        UC_Name.Content.children(0).text = ""
        UC_Von.Content.children(0).SelectedDateTime = Nothing
        UC_Bis.Content.children(0).SelectedDateTime = Nothing
        UC_Pause.Content.children(0).value = "0"
        UC_Stunden.Content.children(0).text = ""
        btnColor.Background = Me.FindResource("Default_Orange")
        UC_Von.IsEnabled = True
        UC_Bis.IsEnabled = True
        UC_Pause.IsEnabled = True
        btnColor.IsEnabled = True
    End Sub

    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        Dim dlg As New System.Windows.Forms.ColorDialog()
        ' A picked color named Black is ignored and the button keeps its previous brush; otherwise
        ' only the RGB channels are copied, so alpha is dropped.
        If dlg.ShowDialog() Then
            If dlg.Color.Name <> "Black" Then
                btnColor.Background = New SolidColorBrush(Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or a German message for the first failed check;
    ''' btnSave_Click shows that message and stays on the editor. Checks run in order: both times
    ''' set, name and pause non-empty, hours above zero.
    ''' </summary>
    Private Function SaveProcess() As String
        If IsNothing(UC_Von.Content.children(0).SelectedDateTime) Or IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Return "Es wurden nicht alle Pflichtfelder ausgefüllt."
        End If
        If Len(UC_Name.Content.children(0).text) = 0 Or Len(UC_Pause.Content.children(0).value) = 0 Then
            Return "Es wurden nicht alle Pflichtfelder ausgefüllt."
        End If
        ' Nz falls back to 0 for a null hours text, so an empty or zero field yields the hours
        ' message.
        If Nz(UC_Stunden.Content.children(0).text, 0) <= 0 Then
            Return "Die Stunden müssen > als 0 sein."
        End If
        Select Case ByteStatus
            Case 1
                Dim dicuString As New Dictionary(Of String, String)

                ' Values in dicuString are ready SQL fragments: strings carry their own quotes,
                ' and the times keep only the clock part behind a fixed date prefix.
                dicuString.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                dicuString.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                ' Apostrophes in the name are doubled so the quoted literal stays intact.
                dicuString.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                ' Decimal commas become dots for the SQL literal, e.g. "7,5" becomes 7.5.
                dicuString.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                dicuString.Add("ClientID", lngActClientID)
                ' The brush's ToString gives the color as a hex string, which LoadElements parses
                ' back with BrushConverter.
                dicuString.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                dicuString.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))
                dicuString.Add("Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'")
                dicuString.Add("UserID", lngActUserID)

                Using sqlcon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                    InsertInto("tblArbeitszeitTyp", dicuString, sqlcon)
                End Using
            ' Same columns as the insert; the row is chosen by TypID, read from UC_ID's text,
            ' which must convert to Long.
            Case 2
                Dim dicuString As New Dictionary(Of String, String)

                dicuString.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                dicuString.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                dicuString.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                dicuString.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                dicuString.Add("ClientID", lngActClientID)
                dicuString.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                dicuString.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))
                dicuString.Add("Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'")
                dicuString.Add("UserID", lngActUserID)

                Using sqlcon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                    UpdateTable("tblArbeitszeitTyp", "TypID", CLng(UC_ID.Content.children(0).text), "", dicuString, sqlcon)
                End Using
        End Select
        ' Reloads the list after either path so the new or changed type appears.
        LoadElements()

        Return ""
    End Function

    ''' <summary>
    ''' Each change stops the pending timer and creates a new one: an empty box searches on the next
    ''' dispatcher tick, otherwise after one second without typing. Attaching Tick after Start still
    ''' works because the tick is raised later on the dispatcher.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stops the timer first, so each timer triggers the filter only once.
    ''' </summary>
    Private Sub SearchFields(ByVal sender As Object, ByVal e As EventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            ' Case-insensitive substring match on title or subtitle; InStr returns 1 for an empty
            ' search string, so clearing the box shows every entry again.
            For Each mUC_Pr As UC_ElementAssigned In SP_Elements.Children
                If InStr(mUC_Pr.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(mUC_Pr.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    mUC_Pr.Visibility = Visibility.Visible
                Else
                    mUC_Pr.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handlers are attached in code because the actual inputs sit inside the UC_ wrapper controls;
    ''' any change to start, end or pause recomputes the hours.
    ''' </summary>
    Private Sub SetHandler()
        'Função criada para associar as mudanças ocorridas nos campos uc_Von/uc_Bis e uc_Pause
        AddHandler CType(UC_Von.Content.children(0), TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler CType(UC_Bis.Content.children(0), TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler CType(UC_Pause.Content.children(0), NumericUpDown).ValueChanged, AddressOf NUD_ValueChanged

        'Tirando a limpeza automátiva default do campo search e criando a minha
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ''' <summary>
    ''' Recomputes the hours on text changes as well.
    ''' </summary>
    Private Sub Txt_TextChanged(sender As Object, e As TextChangedEventArgs)
        CalculateStunden()
    End Sub

    Private Sub TP_SelectedDateTimeChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Nullable(Of DateTime)))
        CalculateStunden()
    End Sub

    Private Sub NUD_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Nullable(Of Double)))
        CalculateStunden()
    End Sub
    ''' <summary>
    ''' Rebuilds SP_Elements from all tblArbeitszeitTyp rows of the current client, clearing the
    ''' search box first so no earlier filter hides new entries.
    ''' </summary>
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblArbeitszeitTyp WHERE ClientID=@ClientID"

        Using sqlcon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using sqlcmd As New SqlCommand(strSQL, sqlcon)
                ' The client id is passed as a typed Int parameter.
                sqlcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using sqlDR As SqlDataReader = sqlcmd.ExecuteReader
                    Do While sqlDR.Read
                        ' A null HexFarbe falls back to a fixed grey hex value; otherwise the
                        ' stored string is parsed into the element's brush.
                        Dim colorBrush As SolidColorBrush = New BrushConverter().ConvertFromString(If(sqlDR("HexFarbe") Is Nothing OrElse IsDBNull(sqlDR("HexFarbe")), "#8e8e93", sqlDR("HexFarbe")))
                        Dim uc_Element As New UC_ElementAssigned With {.UC_Title = sqlDR("Typ").ToString, .UC_SubTitle = sqlDR("NettoStd").ToString & " Std.", .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True, .UC_ElementBackground = colorBrush}
                        ' Each element gets edit and delete entries in its dropdown, wired to
                        ' MI_Edit_Click and MI_Delete_Click.
                        With CType(uc_Element.ObjDDB, ItemsControl)
                            Dim miEdit As New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                            .Items.Add(miEdit)
                            Dim miDelete As New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                            .Items.Add(miDelete)
                            AddHandler miEdit.Click, AddressOf MI_Edit_Click
                            AddHandler miDelete.Click, AddressOf MI_Delete_Click
                        End With
                        SP_Elements.Children.Add(uc_Element)
                    Loop
                End Using
            End Using
        End Using
        ' The no-data notice shows only when no row was loaded.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    'Função para calcular as horas da arbeitszeit
#End Region

#Region "Funktionen"

    ''' <summary>
    ''' Runs only when both times are set; the pause is in hours. Example: 08:00 to 16:30 with pause
    ''' 0.5 gives 8:30 minus 0:30 = 8:00, so 8. If the end lies before the start the result is
    ''' negative and SaveProcess later rejects it. Any exception leaves the previous hours text
    ''' unchanged.
    ''' </summary>
    Private Sub CalculateStunden()
        If Not IsNothing(UC_Von.Content.children(0).SelectedDateTime) And Not IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Try
                ' Dots are turned into commas before the value is converted to Double.
                Dim mPause As Double = Nz(Replace(UC_Pause.Content.children(0).value, ".", ","), 0)
                Dim mUhrzeitVon As DateTime = UC_Von.Content.children(0).SelectedDateTime
                Dim mUhrzeitBis As TimeSpan = CDate(UC_Bis.Content.children(0).SelectedDateTime) - mUhrzeitVon
                Dim difference As TimeSpan = mUhrzeitBis.Subtract(TimeSpan.FromHours(mPause))
                UC_Stunden.Content.children(0).Text = Dezimalwert(difference.Hours, difference.Minutes)
            Catch

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts whole hours and minutes to decimal hours, e.g. 7 and 45 give 7.75.
    ''' </summary>
    Public Function Dezimalwert(ByVal stunden As Integer, ByVal minuten As Integer) As Decimal
        Return stunden + (minuten / 60)
    End Function

    ''' <summary>
    ''' Returns False when at least one record in vw_Arbeitszeiten with this type joins to calendar
    ''' and post-calculation rows, True otherwise.
    ''' </summary>
    Private Function CheckArbeitszeit(TypID As Long) As Boolean
        CheckArbeitszeit = True

        Using sqlcon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Dim sSQL As String = "SELECT TOP 1 vw_Arbeitszeiten.PersNr 
            FROM ((tblKalenderdetails INNER JOIN [tbl Nachkalkulation] ON tblKalenderdetails.Date = [tbl Nachkalkulation].Datum) INNER JOIN vw_Arbeitszeiten ON tblKalenderdetails.Date = vw_Arbeitszeiten.Date) INNER JOIN [tbl Nachk Personal] ON (vw_Arbeitszeiten.PersNr = [tbl Nachk Personal].Name) AND ([tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]) 
            WHERE (vw_Arbeitszeiten.TypID = @TypID)"
            Using sqlcmd = New SqlCommand(sSQL, sqlcon)

                sqlcmd.Parameters.AddWithValue("@TypID", TypID)
                Using sqlDR As SqlDataReader = sqlcmd.ExecuteReader
                    ' TOP 1 limits the query to one row, so HasRows alone decides the result.
                    If sqlDR.HasRows Then
                        CheckArbeitszeit = False
                    End If

                End Using
            End Using
        End Using
    End Function

    'Speichern-Button
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        ' On the editor tab this saves the working-time type; on the column tab it stores the
        ' column layout.
        If MATC.SelectedIndex = 1 Then
            Dim strResult As String = SaveProcess()
            If Len(strResult) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", strResult, "Ok", "", "", "", 0)
            Else
                MATC.SelectedIndex = 0
            End If
        Else
            ShowLoading_Page(True, brdLoading)
            Dim mString As String = ""
            Dim mUC_Planer As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
            mString = ""
            ' The loop follows the current child order of SP_Columns, so the dragged order is what
            ' gets saved; entries A checked and B unchecked give "A=1|B=0".
            For i = 0 To SP_Columns.Children.Count - 1
                Dim mUC_Assigned As UC_ElementAssigned = SP_Columns.Children(i)
                Dim mBit As Byte = 0
                If mUC_Assigned.UC_IsChecked = True Then mBit = 1
                mString &= mUC_Assigned.UC_Title & "=" & mBit & "|"
            Next
            ' Strips the trailing separator.
            mString = Left(mString, Len(mString) - 1)
            ' The string is stored as FieldValue under Planer_Spaltenreihenfolge for the current
            ' client, user and object, then the planner redraws its grid from it.
            UpdateFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", "FieldValue", mString, False, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1))
            mUC_Planer.RefreshGrid()

            ' The page is unlocked and left before the loading overlay is hidden.
            SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

            ShowLoading_Page(False, brdLoading)
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

End Class
