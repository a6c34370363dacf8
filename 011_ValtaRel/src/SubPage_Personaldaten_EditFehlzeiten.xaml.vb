' Manages the current client's absence types (Fehlzeiten) on a page with two tabs in MATC: tab 0
' is the list and tab 1 is the create/edit form. Page_Initialized wires the search box, fills both
' combo boxes and builds the list. Typing in the search box hides non-matching list elements after
' a short delay. Saving validates the form, rejects a duplicate name and calls a stored procedure,
' while deleting first checks for existing bookings. Both then rebuild the list from the database,
' and every query is scoped by the shared server, credential, client and year values.
Imports System.Data.SqlClient
Imports System.Threading.CancellationToken
Imports System.Threading.CancellationTokenSource
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base


Public Class SubPage_Personaldaten_EditFehlzeiten

    ' Für die Suche
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced on every keystroke in TxtSearch_TextChanged, so it only ever refers to the most
    ''' recent debounce timer.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    'for the ComboBoxes
    Private boolChangeData As Boolean = False
    Dim cboProbNr As ComboBox
    Dim cboReferenz As ComboBox


    ''' <summary>
    ''' The combo fields are taken from their wrappers before SetComboboxen runs, because it binds
    ''' data to them and would otherwise get Nothing.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        ' Eventhandler
        SetHandler()
        ' Comboboxen initialisieren
        cboProbNr = UC_ProbNr.Content.children(0)
        cboReferenz = UC_Referenz.Content.children(0)

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            SetComboboxen(SQLConn)
        End Using
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' The search TextBox is the first child of the UC_Search wrapper's content. Search reads
        ' it through this field.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
        Dim SQLString As String

        ' Only absence types with isAntragTyp=0 are offered as reference. SaveData later reads the
        ' combo's SelectedValue as the FehlzeitenID passed to the stored procedure.
        SQLString = "SELECT Fehlzeiten, FehlzeitenID " &
                        "FROM tblFehlzeiten " &
                        "WHERE ClientID=" & lngActClientID & " AND isAntragTyp=0"
        SetComboSource(cboReferenz, SQLString, "Fehlzeiten|Text", "Fehlzeiten", "FehlzeitenID", SQLConn)

        ' Limits performance areas to the client's non-deleted entries of the active year.
        ' SaveData sends the selected ProbNr to the stored procedure.
        SQLString = "SELECT * FROM vw_Leistungsbereiche WHERE ClientID=" & lngActClientID & " AND IsDeleted=0 AND Year=" & lngActYear & ""
        SetComboSource(cboProbNr, SQLString, "Kombo|Text", "Kombo", "ProbNr", SQLConn)
    End Sub

    Private Sub LoadElements()

        SP_Elements.Children.Clear()

        ' Clearing the search text fires TxtSearch_TextChanged, so a zero-interval filter pass
        ' runs right after the list is rebuilt.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblFehlzeiten WHERE ClientID=@ClientID"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using SQLRead As SqlDataReader = SQLCmd.ExecuteReader()

                    Dim UC_Element As UC_ElementAssigned

                    While SQLRead.Read
                        Dim strKurzBez As String = Nz(SQLRead.Item("Kurzbez"), Nothing)
                        Dim strTitle As String = Nz(SQLRead.Item("Fehlzeiten"), Nothing)
                        Dim colFarbe As SolidColorBrush = Nothing
                        Try
                            ' HexFarbe takes precedence, and the numeric Farbe column is only
                            ' converted via GetHexFromAccess when HexFarbe is NULL.
                            If SQLRead.Item("HexFarbe") IsNot Nothing AndAlso Not IsDBNull(SQLRead.Item("HexFarbe")) Then
                                colFarbe = CType((New BrushConverter().ConvertFromString(SQLRead.Item("HexFarbe").ToString())), SolidColorBrush)
                            Else
                                Dim lngFarbe As Integer = Nz(SQLRead.Item("Farbe"), Nothing)
                                If Len(lngFarbe) > 0 Then
                                    Dim strHEX As String = cyneren.base.Colors.GetHexFromAccess(lngFarbe)

                                    colFarbe = CType((New BrushConverter().ConvertFromString(strHEX)), SolidColorBrush)
                                End If
                            End If
                        Catch ex As Exception

                        End Try


                        UC_Element = New UC_ElementAssigned With {
                                        .UC_Title = strTitle,
                                        .UC_SubTitle = strKurzBez,
                                        .UC_IsBorderVisibility = Visibility.Visible,
                                        .Margin = New Thickness(5, 2.5, 5, 2.5),
                                        .UC_ElementBackground = colFarbe
                                    }

                        SP_Elements.Children.Add(UC_Element)

                    End While
                End Using
            End Using
        End Using

        ' The no-data hint and the "Anzahl" count reflect all loaded rows, not the rows left
        ' visible by a later search.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Looks for an exact name match within the current client and returns True as soon as the
    ''' reader has any row. SaveData uses it to block a second type with the same name.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL = "SELECT FehlzeitenID
        FROM tblFehlzeiten
        WHERE ClientID=@ClientID AND Fehlzeiten=@Fehlzeit"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@Fehlzeit", UC_Fehlzeit.Content.children(0).text)

                Using Sqlreader As SqlDataReader = SQLCmd.ExecuteReader
                    If Sqlreader.HasRows Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        End Using
    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' ByteStatus marks the form mode: 1 when opened via btnNew, 2 when opened via
        ' MI_Edit_Click.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The parent page is only refreshed when this page actually saved something.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        ' The menu item's Tag is indexed as 0 = ID, 1 = absence name and 2 = short name.
        ' MI_Delete_Click reads the same positions.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Fehlzeit.Content.children(0).text = sender.tag(1)
        UC_Kurzbezeichnung.Content.children(0).Text = sender.tag(2)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the previous timer ensures that only the last keystroke leads to a search.
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Empty text filters immediately with a zero interval. Any other text waits one second,
        ' e.g. typing "Url" quickly triggers only one search.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached to the newly created timer, since each keystroke creates a fresh
        ' instance.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire once instead of repeating at its interval.
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            Dim UC As UC_ElementAssigned
            For Each UC In SP_Elements.Children
                ' The match is case-insensitive against title or subtitle. An empty search text
                ' matches every element, because InStr with an empty pattern returns 1.
                If InStr(UC.UC_Title.ToLower(), TxtSearch.Text.ToLower()) > 0 Or InStr(UC.UC_SubTitle.ToLower(), TxtSearch.Text.ToLower()) > 0 Then
                    UC.Visibility = Visibility.Visible
                Else
                    UC.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub


    Private Async Sub SaveData()
        ' CheckBeforeSave returns an error text, and any non-empty result aborts before the
        ' duplicate check and the database write.
        Dim strValidateValues As String = CheckBeforeSave(Me)
        If Len(strValidateValues) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strValidateValues)
            Exit Sub
        End If
        If CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Fehlzeit existiert bereits.")
            Exit Sub
        Else
            Dim strFehlzeit As String = UC_Fehlzeit.Content.children(0).text
            Dim strKurzbez As String = UC_Kurzbezeichnung.Content.children(0).text
            Dim strProbNr As String = cboProbNr.SelectedValue
            ' The switch's IsOn value becomes 1 or 0 for the stored procedure's bit parameter.
            Dim boolOhneLohn As Byte = Convert.ToByte(UC_OhneLFZ.Content.children(0).ison)
            ' If no reference is selected, SelectedValue is Nothing and converts to 0.
            Dim lngFehlzeitID As Integer = cboReferenz.SelectedValue

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd As New SqlCommand("Planer_Create_Fehlzeit", SQLConn)
                    SQLCmd.CommandType = CommandType.StoredProcedure

                    SQLCmd.Parameters.AddWithValue("@strFehlzeit", strFehlzeit)
                    SQLCmd.Parameters.AddWithValue("@strProbNr", strProbNr)
                    SQLCmd.Parameters.AddWithValue("@intCLientID", lngActClientID)
                    SQLCmd.Parameters.AddWithValue("@intYear", lngActYear)
                    SQLCmd.Parameters.AddWithValue("@strKurzBez", strKurzbez)
                    SQLCmd.Parameters.AddWithValue("@bitOhneLohnfortzahlung", boolOhneLohn)
                    SQLCmd.Parameters.AddWithValue("@intAntragFehlzeitID", lngFehlzeitID)
                    SQLCmd.Parameters.AddWithValue("@strUserName", strActUsername)

                    SQLCmd.ExecuteNonQuery()
                End Using
            End Using

            ' The list is rebuilt and the view returns to tab 0, so the new type appears with its
            ' color and the count is updated.
            LoadElements()
            MATC.SelectedIndex = 0

            boolChangeData = True
        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' Tag(1) supplies the displayed name, and the deletion only proceeds when the dialog
        ' answer is "Ja".
        If Await ShowMessageBox(CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein") Then
            Dim strSQL As String
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' Deletion only goes ahead when no booking of the client lies on a performance area of this type.
                strSQL = "SELECT [tbl Nachkalkulation].[Blatt Nr] FROM [tbl Nachkalkulation] INNER JOIN [tbl Leistungsbereiche] ON [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr AND [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID AND [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year WHERE [tbl Leistungsbereiche].Besonderheiten=@FehlzeitenID AND [tbl Nachkalkulation].ClientID=@ClientID"

                Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' Tag(0) is the FehlzeitenID, matched against the Besonderheiten column of the
                    ' performance areas.
                    SQLCmd.Parameters.AddWithValue("@FehlzeitenID", sender.tag(0))

                    Using Sqlreader As SqlDataReader = SQLCmd.ExecuteReader
                        If Sqlreader.HasRows Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.")
                        Else
                            ' The type and its special (tblBesonderheiten) share the ID, as Planer_Create_Fehlzeit made them.
                            Using SQLDelCmd As New SqlCommand("DELETE FROM tblFehlzeiten WHERE FehlzeitenID=@FehlzeitenID AND ClientID=@ClientID; DELETE FROM tblBesonderheiten WHERE BesonderheitenID=@FehlzeitenID AND ClientID=@ClientID", SQLConn)
                                SQLDelCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                                SQLDelCmd.Parameters.AddWithValue("@FehlzeitenID", sender.tag(0))
                                SQLDelCmd.ExecuteNonQuery()
                            End Using
                        End If
                    End Using
                End Using
            End Using
            ' The list is reloaded after confirmation whether or not the deletion happened.
            LoadElements()
        End If
    End Sub


End Class
