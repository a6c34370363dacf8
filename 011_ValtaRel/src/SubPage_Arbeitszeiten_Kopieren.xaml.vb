' Copies one person's working times, or framework working times, from a start date to the end of
' that year onto other people that the user picks. Page_Initialized reads the source person, start
' date and person source from strActOpenArgs, then LoadElements lists every other person as a
' checked entry whose Tag holds its PersNr. A debounced search box hides entries that don't match.
' btnSave_Click collects the checked PersNr values and passes them to a stored procedure inside
' one transaction. It then reports any persons the procedure returns as not copied and refreshes
' the planner grid.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL
Imports cyneren.base.GetValues

Public Class SubPage_Arbeitszeiten_Kopieren
    Private strTitle As String
    Private TxtSearch As TextBox
    Private TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer
    Private ToCopyPersNr As String = ""
    Private FromCopyDate As DateTime
    Private ToCopyDate As DateTime
    Private strSource As String = ""
    ''' <summary>
    ''' strActOpenArgs is expected as "PersNr|Date|Source". It is cleared after parsing so a later
    ''' page does not pick up the same arguments.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ToCopyPersNr = Split(strActOpenArgs, "|")(0)
        FromCopyDate = CDate(Split(strActOpenArgs, "|")(1))
        ' The copy range always ends on 31 December of the start date's year. A start in March of
        ' a year gives an end of 31 December of that same year. Parsing the built "31.12.yyyy"
        ' string relies on a day-first date culture.
        ToCopyDate = CDate("31.12." & FromCopyDate.Year)
        strSource = Split(strActOpenArgs, "|")(2)
        strActOpenArgs = ""
        ' The object ID selects both the title text here and the stored procedure in
        ' btnSave_Click.
        If lngActDBObjectID = eObjectIDs.Arbeitszeiten Then
            strTitle = "Arbeitszeit"
        Else
            strTitle = "Rahmenarbeitszeit"
        End If

        TeBloTitle.Text = strTitle & " für alle einfügen"
        LoadElements()

        ' The handler is attached only after LoadElements, so the text reset inside the first
        ' LoadElements call does not start a search.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch. The source person is excluded by the WHERE clause, and every
    ''' entry starts checked, so saving without changes copies to everyone listed.
    ''' </summary>
    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT PersNr, Name FROM " & strSource & " WHERE PersNr<>@PersNr ORDER BY Name"

        Using mySQLConnection As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mySQLCommand As New SqlClient.SqlCommand(strSQL, mySQLConnection)
                mySQLCommand.Parameters.AddWithValue("@PersNr", ToCopyPersNr)
                Using myReader As SqlClient.SqlDataReader = mySQLCommand.ExecuteReader
                    While myReader.Read
                        Dim stTitle As String = myReader("Name")

                        Dim ucElement As New UC_ElementAssigned With {.UC_Title = stTitle,
                                                                          .UC_SubTitle = "",
                                                                          .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                          .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                          .UC_ShowMouseOverEffect = True,
                                                                          .UC_IsCheckBoxVisibility = Visibility.Visible,
                                                                          .UC_IsChecked = True
                                                                          }
                        ' The PersNr kept in Tag is what btnSave_Click later reads to build the
                        ' target list.
                        ucElement.Tag = myReader("PersNr")
                        SP_Elements.Children.Add(ucElement)

                    End While
                End Using
            End Using
        End Using

        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' The count shows all loaded entries. Search overwrites it with the number still visible.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    ''' <summary>
    ''' Column order and types must match the dbo table type named in btnSave_Click, because the
    ''' rows are passed as a structured parameter. Each PersNr is paired with the current client ID.
    ''' </summary>
    Private Function CreateDataTableFromValues(lstValues As List(Of String)) As DataTable
        Dim dt As New DataTable

        dt.Columns.Add("persNr", GetType(String))
        dt.Columns.Add("clientId", GetType(Integer))

        For Each k As String In lstValues
            dt.Rows.Add(k, lngActClientID)
        Next

        Return dt
    End Function
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString)
    End Sub
    ''' <summary>
    ''' Debounce: each keystroke stops the previous timer and starts a new one. An empty box fires
    ''' at once to show everything again, while typed text waits one second after the last change.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Stopping the timer in its own Tick keeps Search from repeating every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub
    Private Sub Search()
        Dim Anz As Long
        If Not IsNothing(TxtSearch) Then
            For Each myChild As UC_ElementAssigned In SP_Elements.Children
                ' The match is a case-insensitive substring test on title or subtitle. InStr
                ' returns 0 only when the text is absent. An empty search string returns 1, so
                ' every entry becomes visible.
                If (InStr(myChild.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0) Or (InStr(myChild.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0) Then
                    myChild.Visibility = Visibility.Visible
                    Anz = Anz + 1
                Else
                    myChild.Visibility = Visibility.Collapsed
                End If
            Next
        End If
        TeBloAnzahl.Text = "Anzahl: " & Anz
    End Sub
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim StatusMessage As String = ""
        Using mySQLConnection As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mySQLTransaction As SqlClient.SqlTransaction = mySQLConnection.BeginTransaction
                Try
                    Dim tableName As String
                    Dim proc As String
                    If lngActDBObjectID = eObjectIDs.Arbeitszeiten Then
                        tableName = "tblt_AZ_PersNr"
                        proc = "AZ_copyArbTypPers"
                    Else
                        tableName = "tblt_AZ_PersNr"
                        proc = "RAZ_copyRahmenArbTypPers"
                    End If

                    ' Only checked entries are targets. Entries hidden by the search still count
                    ' if they are checked.
                    Dim lstPersNr As New List(Of String)
                    For i As Integer = 0 To SP_Elements.Children.Count - 1
                        Dim uc As UC_ElementAssigned = SP_Elements.Children(i)
                        If uc.UC_IsChecked Then
                            lstPersNr.Add(uc.Tag)
                        End If
                    Next

                    ' Each value becomes a ('PersNr', clientId) tuple. Single quotes are doubled
                    ' so a PersNr containing a quote stays one SQL literal.
                    Dim persNrPlaceholders As String = String.Join(",", lstPersNr.Select(Function(v) $"('{Replace(v, "'", "''")}', " & lngActClientID & ")"))

                    strSQL = $"DECLARE @meinePersNrn [dbo].[{tableName}]
                    INSERT INTO @meinePersNrn(persNr, clientId)
                    VALUES {persNrPlaceholders};"
                    ExecuteSQLString(strSQL, mySQLConnection, 0, mySQLTransaction)

                    strSQL = $"DECLARE @RC INT EXECUTE @RC = [dbo].[{proc}] 
                    @persNr,
                    @clientId,
                    @fromDate,
                    @toDate,
                    @replicateFor"

                    Using mySQLCommand As New SqlClient.SqlCommand(strSQL, mySQLConnection, mySQLTransaction)
                        mySQLCommand.Parameters.Add("@persNr", SqlDbType.NVarChar, 50).Value = ToCopyPersNr
                        mySQLCommand.Parameters.Add("@clientId", SqlDbType.Int).Value = lngActClientID
                        mySQLCommand.Parameters.Add("@fromDate", SqlDbType.Date).Value = FromCopyDate
                        mySQLCommand.Parameters.Add("@toDate", SqlDbType.Date).Value = ToCopyDate
                        ' The target list goes to the procedure as a table-valued parameter built
                        ' by CreateDataTableFromValues.
                        Dim [paramArray] = New SqlClient.SqlParameter("@replicateFor", SqlDbType.Structured)
                        [paramArray].TypeName = "dbo." + tableName + ""
                        [paramArray].Value = CreateDataTableFromValues(lstPersNr)
                        mySQLCommand.Parameters.Add([paramArray])

                        ' Each row the procedure returns names a person whose times could not be
                        ' copied. Those rows feed the status message.
                        Using myReader As SqlClient.SqlDataReader = mySQLCommand.ExecuteReader
                            While myReader.Read
                                Dim PersNr As String = myReader("PersNr")
                                ' The name lookup gets its own connection because mySQLConnection
                                ' is still busy with the open reader.
                                Using SQL2 As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                                    Dim PersName As String = GetPersName(PersNr, lngActYear, lngActClientID, SQL2)
                                    ' Commas inside a name are removed so that ", " separates
                                    ' persons clearly. For example, "Meier, Hans" and "Huber, Eva"
                                    ' become "Meier Hans, Huber Eva, ".
                                    StatusMessage += Replace(PersName, ",", "") & ", "
                                End Using
                            End While
                        End Using
                    End Using

                    mySQLTransaction.Commit()
                Catch ex As Exception
                    MsgBox(ex.Message)
                    mySQLTransaction.Rollback()
                End Try
            End Using
        End Using

        ' The grid refresh, clearing of the copied PersNr and screen switch run whether the
        ' transaction committed or rolled back.
        Dim myUC As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
        myUC.RefreshGrid()
        myUC.strCopiedArbeitszeitPersNr = ""

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString)
        If Len(StatusMessage) > 0 Then
            ' The trailing ", " is cut and replaced by a period, so the example above ends as
            ' "Meier Hans, Huber Eva.".
            StatusMessage = Left(StatusMessage, Len(StatusMessage) - 2) & "."
            Await ShowMessageBox(CurrentWindow, "Kopiervorgang abgeschlossen", "Bei den nachfolgenden Personen konnten die Zeiten nicht kopiert werden:" & vbNewLine & StatusMessage)
        Else
            ShowStatusInfo(strTitle & " kopiert!", "Green")
        End If
    End Sub
End Class
