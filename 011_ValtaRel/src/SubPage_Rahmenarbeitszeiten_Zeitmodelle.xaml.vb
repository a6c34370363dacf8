' Lists the current client's working-time models from tblRahmenZeitTyp as coloured, checkable
' elements and lets the user create, edit and delete them in a two-tab view. LoadElements builds
' each element and attaches one shared tag list that every handler reads by position (0 TypID, 1
' Typ, 2 UhrzeitVon, 3 UhrzeitBis, 4 Pause, 5 NettoStd, 6 HexFarbe). Editing and creating switch
' MATC to the form tab and set ByteStatus, which SaveData reads to choose between insert and
' update. Net hours are recomputed from the form fields on every change. Models that daily reports
' already use cannot be deleted, and their times cannot be edited.
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports cyneren.base
Imports System.Windows.Media.Animation
Imports Syncfusion.Windows.Controls.Grid.ContextMenu
Imports System.Data
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.Windows.Shared
Imports System.Drawing

Public Class SubPage_Rahmenarbeitszeiten_Zeitmodelle


    ''' <summary>
    ''' Save mode read by SaveData: 1 inserts a new model (set in btnNew_Click), 2 updates the one
    ''' in UC_ID (set in MI_Edit_Click), and 0 before either runs, in which case SaveData only
    ''' reloads.
    ''' </summary>
    Dim ByteStatus As Byte = 0

    Dim clsSearch As clsSearch_UCElementsAssigned

    ''' <summary>
    ''' Set once at initialisation; when True, the new, edit and delete handlers show a permission
    ''' message and stop.
    ''' </summary>
    Dim boolReadOnly As Boolean = False


#Region "Page - Funktion"

    ''' <summary>
    ''' Puts the list tab in front, wires the form controls' change events, fills the list and then
    ''' reads the permission flag.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0

        SetHandler()
        LoadElements()

        boolReadOnly = CheckIsModulLesend()
    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Created on each load and released on unload, so one search helper at a time filters
        ' SP_Elements from the search box text.
        clsSearch = New clsSearch_UCElementsAssigned(UC_Search.Content.children(0), SP_Elements)
    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(clsSearch) Then
            clsSearch.Unload()
            clsSearch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The time pickers and the number box sit inside wrapper controls, so their events are reached
    ''' through Content.children(0) and wired in code.
    ''' </summary>
    Private Sub SetHandler()
        AddHandler CType(UC_Von.Content.children(0), MahApps.Metro.Controls.TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler CType(UC_Bis.Content.children(0), MahApps.Metro.Controls.TimePicker).SelectedDateTimeChanged, AddressOf TP_SelectedDateTimeChanged
        AddHandler CType(UC_Pause.Content.children(0), MahApps.Metro.Controls.NumericUpDown).ValueChanged, AddressOf NUD_ValueChanged
    End Sub

    Private Sub Txt_TextChanged(sender As Object, e As TextChangedEventArgs)
        CalculateStunden()
    End Sub

    Private Sub TP_SelectedDateTimeChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Date?))
        CalculateStunden()
    End Sub

    Private Sub NUD_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double?))
        CalculateStunden()
    End Sub

    ''' <summary>
    ''' Recomputes net hours whenever a time or the break changes; nothing happens until both times
    ''' are set, and any exception is swallowed so UC_Stunden keeps its previous text.
    ''' </summary>
    Private Sub CalculateStunden()
        If Not IsNothing(UC_Von.Content.children(0).SelectedDateTime) And Not IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Try
                ' The break value has its dot replaced by a comma before conversion, and an empty
                ' value counts as 0.
                Dim Pause As Double = cyneren.base.Functions.Nz(Replace(UC_Pause.Content.children(0).value, ".", ","), 0)

                Dim dtUhrzeitVon As Date = UC_Von.Content.children(0).SelectedDateTime
                Dim dtUhrzeitBis As Date = UC_Bis.Content.children(0).SelectedDateTime

                ' An end time shown as 23:59 is treated as midnight of the next day, so the shift
                ' runs to the end of the day: from 08:00 to 23:59 with a 0.5 h break gives 16 h
                ' minus 0.5 h, which is 15.5 h.
                If dtUhrzeitBis.ToShortTimeString = "23:59" Then
                    dtUhrzeitBis = dtUhrzeitBis.Date.AddDays(1)
                End If

                Dim ts As TimeSpan = dtUhrzeitBis - dtUhrzeitVon
                Dim ts2 As TimeSpan = ts.Subtract(TimeSpan.FromHours(Pause))

                ' The span after the break is passed to GetDeziStunden and the result is written
                ' into the hours field, which SaveData later checks and stores as NettoStd.
                UC_Stunden.Content.children(0).Text = GetValues.GetDeziStunden(ts2, 4)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole element panel from the database and clears the search text, so the list
    ''' and filter always reflect the stored rows.
    ''' </summary>
    Sub LoadElements()
        Dim objMain As UC_PlanerGrid = DicMainPages.Item(lngActDBObjectID).GetUC_Planer

        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblRahmenZeitTyp WHERE ClientID=@ClientID order by TypID"

        Using con As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using reader As SqlDataReader = cmd.ExecuteReader
                    While reader.Read
                        Dim strTitle2 As String = ""
                        If Nz(reader("Pause"), 0) > 0 Then
                            ' The subtitle is the first five characters of each stored time, e.g.
                            ' "08:00 - 16:30".
                            strTitle2 = Left(reader("UhrzeitVon"), 5) & " - " & Left(reader("UhrzeitBis"), 5)
                        Else
                            strTitle2 = Left(reader("UhrzeitVon"), 5) & " - " & Left(reader("UhrzeitBis"), 5)
                        End If

                        Dim cls As New BrushConverter
                        ' Rows without a colour fall back to grey, and the same fallback goes into
                        ' the tag so the edit form shows the same colour.
                        Dim ElementColor As System.Windows.Media.SolidColorBrush = cls.ConvertFromString(If(Not IsDBNull(reader("HexFarbe")), reader("HexFarbe"), "#8e8e93"))

                        Dim uc As UC_ElementAssigned = New UC_ElementAssigned With {.UC_Title = reader("Typ"), .UC_SubTitle = strTitle2, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_ShowMouseOverEffect = True, .UC_ElementBackground = ElementColor, .UC_IsCheckBoxVisibility = Visibility.Visible}

                        ' Only types listed in the planner's invisible list are unchecked here;
                        ' the planner list is the shared state that CBSetVisibility changes.
                        If objMain.lstInvisibleTypIDs.Contains(reader("TypID")) Then
                            uc.UC_IsChecked = False
                        End If

                        ' The checkbox is found by its position inside the element's template, so
                        ' a change to that template's layout breaks this cast.
                        Dim cb As CheckBox = uc.Content.child.children(0).children(1)
                        AddHandler cb.Click, AddressOf CBSetVisibility

                        'Edit Menüitem
                        Dim cmenu As ItemsControl = uc.ObjDDB
                        Dim a As New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        cmenu.Items.Add(a)

                        Dim d As New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        cmenu.Items.Add(d)

                        ' The order of these entries is the index contract used by
                        ' CBSetVisibility, MI_Edit_Click and MI_Delete_Click.
                        Dim lsttags As New List(Of String)
                        lsttags.Add(reader("TypID"))
                        lsttags.Add(reader("Typ"))
                        lsttags.Add(reader("UhrzeitVon"))
                        lsttags.Add(reader("UhrzeitBis"))
                        lsttags.Add(Nz(reader("Pause"), 0))
                        lsttags.Add(Nz(reader("NettoStd"), 0))
                        lsttags.Add(If(Not IsDBNull(reader("HexFarbe")), reader("HexFarbe"), "#8e8e93"))

                        ' The same list instance is shared by the menu items, the checkbox and the
                        ' element, so any sender gives the same data.
                        a.Tag = lsttags
                        d.Tag = lsttags
                        cb.Tag = lsttags
                        uc.Tag = lsttags

                        AddHandler a.Click, AddressOf MI_Edit_Click
                        ' Clicking anywhere on the element opens the edit form, just like the menu
                        ' item.
                        AddHandler uc.MouseUp, AddressOf MI_Edit_Click

                        AddHandler d.Click, AddressOf MI_Delete_Click

                        SP_Elements.Children.Add(uc)
                    End While
                End Using
            End Using
        End Using

        ' The empty-state placeholder is shown only when the query returned no rows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Toggles the type's ID in the planner's invisible list; the list entry is flipped, not set
    ''' from the checkbox state, so both stay in step only while every change goes through this
    ''' handler.
    ''' </summary>
    Private Sub CBSetVisibility(sender As Object, e As RoutedEventArgs)
        Dim Objmain As UC_PlanerGrid = DicMainPages.Item(lngActDBObjectID).GetUC_Planer
        If Objmain.lstInvisibleTypIDs.Contains(CLng(sender.tag(0))) Then
            Objmain.lstInvisibleTypIDs.Remove(CLng(sender.tag(0)))
        Else
            Objmain.lstInvisibleTypIDs.Add(CLng(sender.tag(0)))
        End If
    End Sub

    ''' <summary>
    ''' SaveData is an Async Sub and is not awaited, so the code below runs as soon as SaveData
    ''' reaches its first awaited message box. When no message box appears, the save has already
    ''' finished before the planner cache is reloaded.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As Windows.RoutedEventArgs)
        SaveData()
        Dim objmain As UC_PlanerGrid = DicMainPages.Item(lngActDBObjectID).GetUC_Planer
        objmain.ReloadCache()

        LoadElements()
    End Sub

    Private Sub btnColor_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim dlg As New System.Windows.Forms.ColorDialog()
        Dim result As Boolean? = dlg.ShowDialog()

        If result Then
            ' A colour named Black is ignored, leaving the button's previous colour in place.
            If dlg.Color.Name <> "Black" Then
                btnColor.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B))
            End If
        End If

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Validates in order: both times set, then name and break non-empty, then computed net hours
    ''' above zero. Each failure shows a message and returns without writing anything.
    ''' </summary>
    Private Async Sub SaveData()
        If IsNothing(UC_Von.Content.children(0).SelectedDateTime) Or IsNothing(UC_Bis.Content.children(0).SelectedDateTime) Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)

            Exit Sub
        End If
        If Len(UC_Name.Content.children(0).text) = 0 Or Len(UC_Pause.Content.children(0).value) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)

            Exit Sub
        End If

        ' An empty hours field counts as 0, so a missing or negative result stops the save.
        If CDbl(cyneren.base.Functions.Nz(UC_Stunden.Content.children(0).text, 0)) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Die Bis-Zeit muss größer als die Von-Zeit sein.", "Ok", "", "", "", 0)

            Exit Sub
        End If

        Select Case ByteStatus
            'create
            Case 1
                ' Only new models are checked for a colour already used by the same client;
                ' updates skip this check. The colour is compared as the brush's string form, the
                ' same form stored in HexFarbe below.
                Using conold As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Dim strSQL As String = "SELECT tblRahmenZeitTyp.HexFarbe
                    FROM tblRahmenZeitTyp
                    WHERE (((tblRahmenZeitTyp.HexFarbe)=@HexFarbe) AND ((tblRahmenZeitTyp.ClientID)=@ClientID))"

                    Using cmd As New SqlCommand(strSQL, conold)
                        cmd.Parameters.AddWithValue("@HexFarbe", btnColor.Background.ToString)
                        cmd.Parameters.AddWithValue("@ClientID", lngActClientID)

                        Using rd As SqlDataReader = cmd.ExecuteReader
                            If rd.HasRows Then
                                Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Diese Farbe wurde bereits zugewiesen.", "Ok", "", "", "", 0)

                                ' Leaving here also leaves the Using blocks, so the reader and the
                                ' connection are disposed.
                                Exit Sub
                            End If
                        End Using
                    End Using

                    Dim ValueList1 As New Dictionary(Of String, String)
                    ' Values are SQL literal fragments: each time is stored on the fixed date
                    ' 30.12.1899, so rows differ only in the time of day.
                    ValueList1.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                    ValueList1.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                    ' Single quotes in the name are doubled so the name stays inside the quoted
                    ' literal.
                    ValueList1.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                    ' Decimal commas in the hours and the break are turned into dots for the SQL
                    ' number literals.
                    ValueList1.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                    ValueList1.Add("ClientID", lngActClientID)
                    ValueList1.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")

                    ValueList1.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))

                    cyneren.base.SQL.InsertInto("tblRahmenZeitTyp", ValueList1, conold)
                End Using
            'update
            Case 2
                Dim ValueList1 As New Dictionary(Of String, String)
                ValueList1.Add("UhrzeitVon", "'30.12.1899 " & UC_Von.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                ValueList1.Add("UhrzeitBis", "'30.12.1899 " & UC_Bis.Content.children(0).SelectedDateTime.ToLongTimeString & "'")
                ValueList1.Add("Typ", "'" & Replace(UC_Name.Content.children(0).text, "'", "''") & "'")
                ValueList1.Add("NettoStd", Replace(UC_Stunden.Content.children(0).Text, ",", "."))
                ValueList1.Add("ClientID", lngActClientID)
                ValueList1.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")

                ValueList1.Add("Pause", Replace(UC_Pause.Content.children(0).value, ",", "."))

                Using con As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The row is selected by the TypID that MI_Edit_Click placed in UC_ID.
                    cyneren.base.SQL.UpdateTable("tblRahmenZeitTyp", "TypID", UC_ID.Content.children(0).text, "", ValueList1, con)
                End Using
        End Select

        ' After a write, the list is rebuilt and the list tab is shown again.
        LoadElements()

        MATC.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Prepares the form for a new model: ByteStatus 1, empty fields, a zero break, the default
    ''' colour, and the time fields enabled again in case an edit had locked them.
    ''' </summary>
    Private Async Sub btnNew_Click(sender As Object, e As Windows.RoutedEventArgs)

        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ByteStatus = 1
        MATC.SelectedIndex = 1
        brdHinweis.Visibility = Visibility.Collapsed

        UC_Name.Content.children(0).text = ""
        UC_Von.Content.children(0).SelectedDateTime = Nothing
        UC_Bis.Content.children(0).SelectedDateTime = Nothing
        UC_Pause.Content.children(0).value = "0"
        UC_Stunden.Content.children(0).text = ""

        btnColor.Background = Me.FindResource("Default_Orange")

        UC_Von.IsEnabled = True
        UC_Bis.IsEnabled = True
        UC_Pause.IsEnabled = True
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' A False result means daily reports already refer to this model, and deleting it is
        ' refused.
        If CheckRahmenArbeitszeit(sender.tag(0)) = False Then
            Await ShowMessageBox(CurrentWindow, "Zeitmodell löschen", "Das Löschen dieses Zeitmodells ist nicht möglich, da es schon Tagesberichte mit Bezug auf dieses Zeitmodell gibt." & vbNewLine &
                                "Erst wenn die entsprechenden Tagesberichte gelöscht werden, ist eine Löschung möglich.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' The row is deleted only after the user confirms with Ja.
        Dim boolResult As Boolean = Await ShowMessageBox(CurrentWindow, "Zeitmodell löschen", "Möchten Sie wirklich das Zeitmodell löschen?", "Ja", "Nein", "", "", 0)

        If boolResult Then
            Using con As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The ID is passed through CLng before being joined into the statement, so only a
                ' number reaches the SQL text.
                cyneren.base.SQL.ExecuteSQLString("DELETE FROM tblRahmenZeitTyp WHERE TypID=" & CLng(sender.tag(0)) & "", con, 0, Nothing)
            End Using

            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Fills the form from the sender's tag list and sets ByteStatus 2, so the next save updates
    ''' this TypID.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        If boolReadOnly Then
            Await ShowMessageBox(CurrentWindow, "Berechtigungskonflikt", "Es fehlen Berechtigungen, um diese Funktion auszuführen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Dim boolCheckArbeitszeit As Boolean = CheckRahmenArbeitszeit(sender.tag(0))

        ' When reports already use this model, a hint is shown and the time, break and hours
        ' fields are disabled, so only the name and colour can change.
        If CheckRahmenArbeitszeit(sender.tag(0)) = False Then
            brdHinweis.Visibility = Visibility.Visible
        Else
            brdHinweis.Visibility = Visibility.Collapsed
        End If

        'Edit
        UC_Von.IsEnabled = boolCheckArbeitszeit
        UC_Bis.IsEnabled = boolCheckArbeitszeit
        UC_Pause.IsEnabled = boolCheckArbeitszeit
        UC_Stunden.IsEnabled = boolCheckArbeitszeit

        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Name.Content.children(0).text = sender.tag(1)
        UC_Von.Content.children(0).SelectedDateTime = sender.tag(2)
        UC_Bis.Content.children(0).SelectedDateTime = sender.tag(3)
        UC_Pause.Content.children(0).value = sender.tag(4)
        UC_Stunden.Content.children(0).text = sender.tag(5)

        ' Recalculating overwrites the loaded NettoStd with the value derived from the loaded
        ' times and break.
        CalculateStunden()

        Dim cls As New BrushConverter
        ' The stored colour string, or the grey fallback, is converted back into a brush for the
        ' colour button.
        Dim ElementColor As System.Windows.Media.SolidColorBrush = cls.ConvertFromString(sender.tag(6))

        btnColor.Background = ElementColor
    End Sub

    ''' <summary>
    ''' Returns True when no daily report uses the type. It looks for a person and date assigned
    ''' this TypID whose daily report, for the same client and date, has a personnel line with that
    ''' personnel number; one match is enough to return False.
    ''' </summary>
    Private Function CheckRahmenArbeitszeit(TypID As Long) As Boolean
        Dim boolValue As Boolean = True

        Using con As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "SELECT TOP 1 [tbl Nachkalkulation].Datum
            FROM dbo.tblRahmenzeitTypPersNr INNER JOIN dbo.[tbl Nachkalkulation] ON [tbl Nachkalkulation].ClientID = tblRahmenzeitTypPersNr.ClientID AND [tbl Nachkalkulation].Datum = tblRahmenzeitTypPersNr.Datum INNER JOIN dbo.[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr] AND [tbl Nachk Personal].Name = tblRahmenzeitTypPersNr.PersNr
            WHERE tblRahmenzeitTypPersNr.TypID = @TypID"
            Using cmd As New SqlCommand(strSQL, con)
                cmd.Parameters.AddWithValue("@TypID", TypID)

                Using rd As SqlDataReader = cmd.ExecuteReader
                    If rd.HasRows Then
                        boolValue = False
                    End If
                End Using
            End Using
        End Using

        Return boolValue
    End Function


#End Region
End Class
