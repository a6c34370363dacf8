' Lists the current client's rows from tblWegegeld as clickable elements, filters them by text,
' and inserts, updates or deletes rows through a two-tab layout. Initialization wires up the
' search box, fills the category combo from tblFieldValue and then builds the list. Each element
' carries a four-string tag that the edit and delete handlers read by position. ByteStatus records
' whether the form on tab 1 was opened for a new row (1) or for an edit (2), and SaveData uses it
' to choose between insert and update. After every save or delete the list is rebuilt from the
' database, and boolChangeData tells Abort whether the parent page must be refreshed.
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.Windows.Threading
Imports Syncfusion.Windows.Controls.Grid
Imports System.Linq

Imports dinob
Imports cyneren.base
Imports System.Windows.Controls.Primitives
Imports System.Globalization

Public Class SubPage_Personaldaten_Wegegeldtypen

    ''' <summary>
    ''' Set to 1 by btnNew_Click and to 2 by MI_Edit_Click. SaveData's Select Case acts only on
    ''' these two values, so with the initial 0 a save writes nothing.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box. It is replaced on every keystroke, so only the timer from
    ''' the last keystroke reaches Search.
    ''' </summary>
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Set to True after a successful save, so that Abort refreshes the parent page only when data
    ''' was written.
    ''' </summary>
    Dim boolChangeData As Boolean = False

#Region "Form Properties"

    ''' <summary>
    ''' The order matters. The search handler is attached before LoadElements clears the search
    ''' text, and the combo is filled before any edit can set its SelectedValue.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        SetCombos()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' The search box is taken as the first child of the search user control's content panel.
        ' The other UC_ fields in this page are reached the same way.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub SetCombos()
        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim comBoxPrivDienstKFZ As ComboBox = UC_PrivDienstKFZ.Content.children(0)
            ' The query selects the category values whose group is 'Wegegeld|Kategorie' for the
            ' current client. FieldValue serves as both the display text and the SelectedValue
            ' that SaveData stores in PrivDienstKFZ.
            strSQL = "SELECT tblFieldValue.FieldValue
            FROM tblFieldValue
            WHERE (((tblFieldValue.[Group])='Wegegeld|Kategorie') AND ((tblFieldValue.ClientID)=" & lngActClientID & "))"
            SetValues.SetComboSource(comBoxPrivDienstKFZ, strSQL, "FieldValue|Text", "FieldValue", "FieldValue", SQLConnection)
        End Using
    End Sub

    Private Sub LoadElements()

        ' The list is rebuilt from scratch on each call. Clearing the search text fires
        ' TextChanged, which schedules a zero-delay search, so every fresh element is shown.
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT WegegeldID, Strecke, PrivDienstKFZ, Vergütung
        FROM tblWegegeld WHERE ClientID=@ClientID"

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@PersNr", DicMainPages.Item(lngActDBObjectID).MainPagePropertys.strActID)
                Using SQLDataReader As SqlDataReader = SQLCommand.ExecuteReader
                    While SQLDataReader.Read
                        ' The title combines route and rate, for example a Strecke "Büro" with
                        ' Vergütung 0.30 shows as "Büro (0.30 €)". Search matches against this
                        ' text as well as the subtitle.
                        Dim strTitle As String = Functions.Nz(SQLDataReader.Item("Strecke"), Nothing) & " (" & Functions.Nz(SQLDataReader.Item("Vergütung"), Nothing) & " €)"
                        Dim strSubTitle As String = Functions.Nz(SQLDataReader.Item("PrivDienstKFZ"), Nothing)
                        Dim newElement As New UC_ElementAssigned With {.UC_Title = strTitle, .UC_SubTitle = strSubTitle, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        Dim comboBox As ItemsControl = newElement.ObjDDB

                        Dim comboBoxItemEdit As New MenuItem
                        comboBoxItemEdit.Header = "Editieren"
                        comboBoxItemEdit.Template = Me.FindResource("Template_DDBMenuItem_Edit")
                        comboBox.Items.Add(comboBoxItemEdit)

                        Dim comboBoxItemDelete As New MenuItem
                        comboBoxItemDelete.Header = "Löschen"
                        comboBoxItemDelete.Template = Me.FindResource("Template_DDBMenuItem_Delete")
                        comboBox.Items.Add(comboBoxItemDelete)

                        ' The order is fixed: 0 = WegegeldID, 1 = Strecke, 2 = PrivDienstKFZ, 3 =
                        ' Vergütung. MI_Edit_Click and MI_Delete_Click index into this list by
                        ' those positions.
                        Dim TaggerList As New List(Of String)
                        TaggerList.Add(SQLDataReader.Item("WegegeldID"))
                        TaggerList.Add(Functions.Nz(SQLDataReader.Item("Strecke"), Nothing))
                        TaggerList.Add(Functions.Nz(SQLDataReader.Item("PrivDienstKFZ"), Nothing))
                        TaggerList.Add(Functions.Nz(SQLDataReader.Item("Vergütung"), Nothing))

                        comboBoxItemEdit.Tag = TaggerList
                        comboBoxItemDelete.Tag = TaggerList
                        ' The same list is shared by both menu items and the element itself, so a
                        ' menu click and a plain mouse-up on the element both give MI_Edit_Click
                        ' the same data.
                        newElement.Tag = TaggerList

                        AddHandler comboBoxItemEdit.Click, AddressOf MI_Edit_Click
                        AddHandler comboBoxItemDelete.Click, AddressOf MI_Delete_Click
                        AddHandler newElement.MouseUp, AddressOf MI_Edit_Click
                        SP_Elements.Children.Add(newElement)

                    End While
                End Using
            End Using
        End Using

        ' The "no data" hint and the count both use all loaded children, so a later search filter
        ' does not change either of them.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

#End Region

#Region "Save Data and Edit Data"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Function GetKosten(KM As Double, WegegeldID As Long) As Double

        Dim strExec As String = "SELECT Vergütung FROM tblWegegeld WHERE WegegeldID=@WegegeldID and ClientID=@ClientID"

        Using SQLConnetction As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlCommand(strExec, SQLConnetction)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@WegegeldID", WegegeldID)
                Using SQLDataReader As SqlDataReader = SQLCommand.ExecuteReader
                    While SQLDataReader.Read
                        Dim dblEinzelkosten As Double = Functions.Nz(SQLDataReader.Item("Vergütung"), 0)
                        Return Math.Round(KM * dblEinzelkosten, 2, MidpointRounding.AwayFromZero)
                    End While
                End Using
            End Using
        End Using

        Return 0

    End Function

    Private Function CheckDublette()

    End Function

    Private Function ToSqlNumber(strValue As String) As String
        Dim styles As NumberStyles = NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowExponent
        ' The value may use '.' or the current culture's decimal separator; empty text throws
        ' FormatException. The result goes into SQL unquoted, and "0.30" stays "0.30".
        Dim decValue As Decimal
        ' The invariant culture is tried first. "0,30" fails there because thousands separators
        ' are not allowed, then parses as 0.30 under a comma-decimal culture and returns "0.30".
        ' AllowExponent also lets "1e2" become "100".
        If Not Decimal.TryParse(strValue, styles, CultureInfo.InvariantCulture, decValue) Then
            decValue = Decimal.Parse(strValue, styles, CultureInfo.CurrentCulture)
        End If
        Return decValue.ToString(CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "Button New + Reset Button"
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    ''' <summary>
    ''' The lock screen is released in every case. The parent page is reloaded only if a save set
    ''' boolChangeData.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

#End Region

#Region "MetroAnimatedTabControl"

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

#End Region

#Region "Search Element"
    Private Sub TxtSearch_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' An empty box gets a zero interval so that clearing the search shows everything at once.
        ' Typed text waits one second, and each further keystroke restarts the wait.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' The timer is stopped so that each Tick runs Search once rather than repeating every
        ' interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each UC_Element As UC_ElementAssigned In SP_Elements.Children
                ' The match is a case-insensitive substring check on the title or subtitle. InStr
                ' returns a 1-based position, or 0 when the text is absent. With empty search text
                ' InStr returns 1, so every element becomes visible.
                If InStr(UC_Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                                InStr(UC_Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    UC_Element.Visibility = Visibility.Visible
                Else
                    UC_Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

#Region "Delete Data"
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        ' The row is deleted only when the dialog returns True, which is the "Ja" button. The list
        ' is then reloaded, which also updates the count and the no-data hint.
        If Await ShowMessageBox(CurrentWindow, "Wegegeldtyp löschen", "Möchten Sie wirklich den Wegegeldtyp löschen?", "Ja", "Nein", "", "", 0) = True Then

            Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The ID comes from position 0 of the tag list that LoadElements attached to the
                ' menu item.
                SQL.ExecuteSQLString("DELETE FROM tblWegegeld WHERE WegegeldID=" & CLng(sender.tag(0)) & "", SQLConnection, 0, Nothing)
            End Using

            LoadElements()

        End If

    End Sub

    Private Async Sub SaveData()

        ' A non-empty string from CheckBeforeSave stops the save and is shown to the user as is.
        Dim strValidationError As String = CheckBeforeSave(Me, True, False)
        If Len(strValidationError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strValidationError, "Ok", "", "", "", 0)
            Exit Sub
        End If

        If CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1
                    ' Text values are wrapped in single quotes with embedded quotes doubled, for
                    ' example O'Neil becomes 'O''Neil'. Vergütung is passed unquoted as the
                    ' invariant-culture number from ToSqlNumber. Only inserts set ClientID.
                    SQL.InsertInto("tblWegegeld",
                                   New Dictionary(Of String, String) From {
                                       {"Strecke", "'" & Replace(UC_Strecke.Content.children(0).text, "'", "''") & "'"},
                                       {"Vergütung", ToSqlNumber("" & UC_Vergütung.Content.children(0).text)},
                                       {"PrivDienstKFZ", "'" & Replace(UC_PrivDienstKFZ.Content.children(0).SelectedValue, "'", "''") & "'"},
                                       {"ClientID", "" & lngActClientID}
                                   },
                                   SQLConnection)
                Case 2
                    ' The row is identified by the ID held in the hidden UC_ID field, which
                    ' MI_Edit_Click filled. CLng throws if that text is not numeric.
                    SQL.UpdateTable("tblWegegeld",
                                    "WegegeldID", CStr(CLng(UC_ID.Content.children(0).text)), "",
                                        New Dictionary(Of String, String) From {
                                            {"Strecke", "'" & Replace(UC_Strecke.Content.children(0).text, "'", "''") & "'"},
                                            {"Vergütung", ToSqlNumber("" & UC_Vergütung.Content.children(0).text)},
                                            {"PrivDienstKFZ", "'" & Replace(UC_PrivDienstKFZ.Content.children(0).SelectedValue, "'", "''") & "'"}
                                        },
                                        SQLConnection)
            End Select

        End Using

        ' Reloading the list shows the saved values, and switching to tab 0 closes the form.
        LoadElements()
        MATC.SelectedIndex = 0
        boolChangeData = True

    End Sub
#End Region

#Region "Edit Data"

    ''' <summary>
    ''' The sender is either a menu item or the list element itself. Both carry the same tag list,
    ''' so the form is filled identically in each case.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        ByteStatus = 2
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Strecke.Content.children(0).text = sender.tag(1)
        ' The category is selected by value, so it shows only if the stored PrivDienstKFZ is among
        ' the values SetCombos loaded.
        UC_PrivDienstKFZ.Content.children(0).SelectedValue = sender.tag(2)
        UC_Vergütung.Content.children(0).text = sender.tag(3)

    End Sub

#End Region

End Class
