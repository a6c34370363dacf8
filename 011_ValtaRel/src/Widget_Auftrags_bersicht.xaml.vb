' A WPF widget that lists up to 50 rows of vw_Aufträge_ohne_Prüftermine for one status of the
' current client. The status comes from a saved field value, falling back to "angefragt", and can
' be changed from a drop-down whose entries show per-status counts. Choosing a status saves it and
' rebuilds the list. SetAufträge gets the rows from LoadAufträgeAsync and uses a version counter
' so that only the newest load writes to the panel and hides the loading label. Double-clicking an
' entry opens it through a one-shot dispatcher timer that calls MakeFunction.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports cyneren.base


Public Class Widget_Auftragsuebersicht
    ''' <summary>
    ''' Both close handlers pass this ID to DeleteWidget.
    ''' </summary>
    Private Const lngWidgetID As Long = 22
    Private Const MaxRows As Integer = 50
    ''' <summary>
    ''' Awaited only on the first load, while the query already runs, so the list is built after
    ''' this wait or after the query, whichever takes longer.
    ''' </summary>
    Private Const PortalAnimationWaitMilliseconds As Integer = 420

    ''' <summary>
    ''' Selected status. It is set in Page_Initialized, replaced by DDB_Items_Click, and copied into
    ''' a local at the start of each SetAufträge call.
    ''' </summary>
    Private strActStatus As String

    ''' <summary>
    ''' One row as read by LoadAufträgeAsync. MerkDatum is kept as the text from Convert.ToString
    ''' and shown unformatted.
    ''' </summary>
    Private Class AuftragItem
        Public Property AuftragsErinnID As Long
        Public Property Auftrag As String
        Public Property ErstelltName As String
        Public Property MerkDatum As String
    End Class

    ''' <summary>
    ''' One drop-down entry: a status value and the number of view rows that have it. A count of 0
    ''' disables the entry.
    ''' </summary>
    Private Class AuftragsstatusItem
        Public Property FieldValue As String
        Public Property Anzahl As Long
    End Class

    ''' <summary>
    ''' Set before the first load is awaited, so a repeated Loaded event never starts a second
    ''' initial load.
    ''' </summary>
    Private boolDataLoaded As Boolean
    ''' <summary>
    ''' Raised by each SetAufträge call. A call whose captured copy no longer matches has been
    ''' superseded and stops before changing the UI.
    ''' </summary>
    Private intLoadVersion As Integer

    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

    Private Sub Page_Initialized(ByVal sender As Object, ByVal e As System.EventArgs)
        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Element 5 of the stored values is used as the saved status only when at least one
            ' value exists; otherwise strActStatus stays Nothing.
            Dim listFieldsValue As List(Of String) = Functions.GetFieldValue("", CStr(lngActDBObjectID), CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_WidgetsAuftragsuebersicht", "", "", cnn)

            If listFieldsValue.Count > 0 Then strActStatus = listFieldsValue(5)
        End Using


        ' Nothing and an empty string both fall back to "angefragt", so SetAufträge always queries
        ' with a non-empty status.
        If IsNothing(strActStatus) Then
            strActStatus = "angefragt"
        Else
            If Len(strActStatus) = 0 Then strActStatus = "angefragt"
        End If


    End Sub

    ''' <summary>
    ''' The sender's Tag holds the AuftragsErinnID set in SetAufträge. A 1 ms dispatcher timer
    ''' carries it, so the open runs after the double-click event has been handled.
    ''' </summary>
    Public Sub OpenAuftrag(sender As Object, e As MouseButtonEventArgs)
        Dim dispatcherTimer As New System.Windows.Threading.DispatcherTimer
        dispatcherTimer.Tag = sender.tag
        dispatcherTimer.Interval = New TimeSpan(0, 0, 0, 0, 1)
        dispatcherTimer.Start()
        AddHandler dispatcherTimer.Tick, AddressOf StartOpen
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes it tick only once. The stored ID is then handed to
    ''' MakeFunction together with the code 67.
    ''' </summary>
    Private Sub StartOpen(sender As Object, e As EventArgs)
        sender.stop()
        Call MakeFunction(67, sender.tag)
        sender = Nothing
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub

    Private Sub ScrollViewer_ScrollChanged(sender As Object, e As ScrollChangedEventArgs)

    End Sub

    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        If boolDataLoaded Then Exit Sub
        boolDataLoaded = True
        ' DelayUiBuild is True only here, so the wait constant applies only to the initial build.
        Await SetAufträge(True)

    End Sub

    ''' <summary>
    ''' Rebuilds the menu on every click. Old items are cleared first, so entries never accumulate.
    ''' </summary>
    Private Async Sub DDB_Auftragsstatus_Click(sender As Object, e As RoutedEventArgs)
        DDB_Auftragsstatus.Items.Clear()
        Dim listStatus As New List(Of AuftragsstatusItem)

        Dim lngClientID As Long = lngActClientID

        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            Await cnn.OpenAsync()

            ' Lists every status configured for the client and left-joins per-status counts from
            ' the view, so statuses with no rows appear with 0. 'angefragt' gets the sort key
            ' '00'; the rest are ordered by FieldIdentity.
            Using cmdStatus As New SqlCommand("SELECT fv.FieldIdentity, fv.FieldValue, ISNULL(a.Anzahl, 0) AS Anzahl
        FROM
        (
            SELECT FieldIdentity, FieldValue
            FROM tblFieldValue
            WHERE [Group]='Auftragsstatus' AND ClientID=@ClientID
            GROUP BY FieldIdentity, FieldValue
        ) fv
        LEFT JOIN
        (
            SELECT Auftragsstatus, COUNT(AuftragsErinnID) AS Anzahl
            FROM vw_Aufträge_ohne_Prüftermine
            WHERE ClientID=@ClientID
            GROUP BY Auftragsstatus
        ) a ON a.Auftragsstatus=fv.FieldValue
        ORDER BY CASE WHEN fv.FieldValue='angefragt' THEN '00' ELSE fv.FieldIdentity END", cnn)
                ' Uses the client ID captured when the handler started.
                cmdStatus.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID

                Using statusReader As SqlDataReader = Await cmdStatus.ExecuteReaderAsync()
                    While Await statusReader.ReadAsync()
                        listStatus.Add(New AuftragsstatusItem With {
                                       .FieldValue = Convert.ToString(statusReader("FieldValue")),
                                       .Anzahl = Convert.ToInt64(statusReader("Anzahl"))})
                    End While
                End Using
            End Using

            ' The connection stays open for this loop because GetAuftragsColors reads each status
            ' colour through it.
            For Each element As AuftragsstatusItem In listStatus
                ' Tag carries the status value that DDB_Items_Click reads. With a count of 3, the
                ' label reads "<status> (3)" and the entry is enabled.
                Dim MI_Items As New MenuItem With {
                    .Tag = element.FieldValue,
                    .Foreground = clsThememanager.Default_SlateGray,
                    .FontSize = 13,
                    .FontWeight = FontWeights.SemiBold,
                    .IsEnabled = element.Anzahl > 0
                  }

                Dim StackPanel1 As New StackPanel With {.Orientation = Orientation.Horizontal}

                Dim brBorder As New Border With {
                    .Background = cyneren.base.Colors.GetAuftragsColors(element.FieldValue, lngClientID, cnn),
                    .BorderThickness = New Thickness(1),
                    .BorderBrush = clsThememanager.BorderLine_GrayLight,
                    .Height = 15,
                    .Width = 15,
                    .CornerRadius = New CornerRadius(15)
                    }

                Dim txbStatus As New TextBlock With {.Text = element.FieldValue & " (" & element.Anzahl & ")",
                                                     .IsHitTestVisible = False,
                                                     .Margin = New Thickness(10, 0, 0, 0),
                                                     .FontWeight = FontWeights.SemiBold,
                                                     .FontSize = 13,
                                                     .TextAlignment = TextAlignment.Center,
                                                     .Foreground = clsThememanager.Default_SlateGray
                                                    }

                StackPanel1.Children.Add(brBorder)
                StackPanel1.Children.Add(txbStatus)

                MI_Items.Header = StackPanel1

                ' Each entry gets its own handler subscription. The items are recreated on every
                ' open, so the old subscriptions go away with them.
                AddHandler MI_Items.Click, AddressOf DDB_Items_Click

                DDB_Auftragsstatus.Items.Add(MI_Items)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Stores the chosen status, then persists it. If a saved record exists, its secondFieldValue
    ''' is updated; otherwise a new record is written.
    ''' </summary>
    Private Async Sub DDB_Items_Click(sender As Object, e As RoutedEventArgs)
        strActStatus = CStr(sender.tag)

        Try
            Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                If Functions.GetFieldValue("", CStr(lngActDBObjectID), CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_WidgetsAuftragsuebersicht", "", "", cnn).Count > 0 Then
                    Functions.UpdateFieldValue(0, "", CStr(lngActDBObjectID), CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_WidgetsAuftragsuebersicht", "", "", "secondFieldValue", strActStatus, False, cnn)
                Else
                    Functions.SetFieldValue(strActStatus, CStr(lngActDBObjectID), CStr(lngActClientID), CStr(lngActUserID), "", "ValtaRel_WidgetsAuftragsuebersicht", "", "", cnn)
                End If
            End Using
        Catch ex As Exception
        End Try

        Await SetAufträge()
    End Sub

    ''' <summary>
    ''' Snapshots status and client, starts the query, optionally waits, then builds one
    ''' UC_ElementAssigned per row into SP_Aufträge. Each entry gets a detailed tooltip and a
    ''' double-click handler.
    ''' </summary>
    Private Async Function SetAufträge(Optional DelayUiBuild As Boolean = False) As Task
        lblLoading.Visibility = Visibility.Visible
        intLoadVersion += 1
        ' Captured version, compared after each await to detect a newer call.
        Dim intVersion As Integer = intLoadVersion

        Try
            Dim strStatus As String = strActStatus
            Dim lngClientID As Long = lngActClientID
            ' The query starts before the optional delay, so fetching and waiting overlap.
            Dim loadTask = LoadAufträgeAsync(strStatus, lngClientID)

            If DelayUiBuild Then
                Await Task.Delay(PortalAnimationWaitMilliseconds)
            End If

            Dim listAufträge As List(Of AuftragItem) = Await loadTask
            ' A newer call has started since this one began, so its result is dropped and the
            ' panel is left to the newer call.
            If intVersion <> intLoadVersion Then Exit Function
            SP_Aufträge.Children.Clear()

            Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                Await cnn.OpenAsync()
                ' Checked again because opening the connection is a further await during which a
                ' newer load may begin.
                If intVersion <> intLoadVersion Then Exit Function

                ' All rows share the selected status, so one colour is computed once. Its reverse,
                ' with factor 0.55, is used for the badge text.
                Dim brColor As SolidColorBrush = cyneren.base.Colors.GetAuftragsColors(strStatus, lngClientID, cnn)
                Dim ReverseClolor As SolidColorBrush = cyneren.base.Colors.GetReverseColor(brColor, 0.55)

                For Each element In listAufträge

                    ' For ID 1234 the title becomes "1234  " followed by the Auftrag text, with
                    ' two spaces between.
                    Dim strText As String = CStr(element.AuftragsErinnID) & "  " & element.Auftrag
                    Dim element1 As New UC_ElementAssigned With {
                        .UC_Title = strText,
                        .ToolTip = strText,
                        .UC_SubTitle = "",
                        .Margin = New Thickness(-5, 0, -5, 0),
                        .UC_ElementBackground = brColor,
                        .UC_ShowMouseOverEffect = True,
                        .UC_BorderThickness = New Thickness(0)
                    }

                    Dim StackPanel1 As New StackPanel With {
                        .Width = 300,
                        .Margin = New Thickness(0, 5, 0, 5)
                    }

                    Dim txb0 As New TextBlock With {
                        .Text = "Auftrag " & CStr(element.AuftragsErinnID),
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 16
                    }
                    StackPanel1.Children.Add(txb0)

                    Dim txb1 As New TextBlock With {
                        .Text = "vom: " & element.MerkDatum,
                        .FontSize = 11,
                        .TextWrapping = TextWrapping.Wrap
                    }
                    StackPanel1.Children.Add(txb1)

                    Dim txb2 As New TextBlock With {
                        .Text = "Erstellt von: " & element.ErstelltName,
                        .FontSize = 11,
                        .TextWrapping = TextWrapping.Wrap
                    }
                    StackPanel1.Children.Add(txb2)

                    ' The badge carries the status name. The top margin of -50 pulls it up beside
                    ' the heading lines, and the left margin of 185 moves it toward the right edge
                    ' of the 300-wide tooltip.
                    Dim brBorder As New Border With {
                                .CornerRadius = New CornerRadius(2.5),
                        .Background = brColor,
                                .Width = 100,
                                .Height = 20,
                                .HorizontalAlignment = HorizontalAlignment.Center,
                                .VerticalAlignment = VerticalAlignment.Center,
                                .Margin = New Thickness(185, -50, 0, 0)
                      }


                    Dim tbx As New TextBlock With {
                                .Text = strStatus,
                                .Foreground = ReverseClolor,
                                .FontSize = 11,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .TextAlignment = TextAlignment.Center,
                                .VerticalAlignment = VerticalAlignment.Center
                        }

                    brBorder.Child = tbx
                    StackPanel1.Children.Add(brBorder)

                    StackPanel1.Children.Add(New Separator With {
                        .Margin = New Thickness(0, 5, 0, 5),
                        .Background = clsThememanager.Default_Blue,
                        .Height = 0.5
                        })

                    Dim txb5 As New TextBlock With {
                        .Text = element.Auftrag,
                        .FontSize = 11,
                        .TextWrapping = TextWrapping.Wrap,
                        .Margin = New Thickness(0, 0, 0, 5)
                    }
                    StackPanel1.Children.Add(txb5)

                    ' Replaces the plain-text tooltip set in the initializer with the detailed
                    ' panel.
                    element1.ToolTip = StackPanel1
                    ' OpenAuftrag forwards this ID through the timer to MakeFunction.
                    element1.Tag = CLng(element.AuftragsErinnID)

                    AddHandler element1.MouseDoubleClick, AddressOf OpenAuftrag
                    SP_Aufträge.Children.Add(element1)
                Next
            End Using

            ' The no-data hint appears only when the query returned zero rows.
            TeBloNoData.Visibility = If(listAufträge.Count = 0, Visibility.Visible, Visibility.Collapsed)
            DDB_Auftragsstatus.Content = "Auftragsstatus: " & strStatus & " "
        Finally
            ' Only the newest call hides the label, so a superseded call that finishes early
            ' leaves it visible while the newer load is still running.
            If intVersion = intLoadVersion Then lblLoading.Visibility = Visibility.Collapsed
        End Try


    End Function

    ''' <summary>
    ''' Uses its own connection, separate from the one SetAufträge opens later for colours.
    ''' </summary>
    Private Async Function LoadAufträgeAsync(Status As String, ClientID As Long) As Task(Of List(Of AuftragItem))
        Dim listAufträge As New List(Of AuftragItem)

        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            Await cnn.OpenAsync()

            ' Grouping by all four selected columns folds duplicate view rows into one. The
            ' highest IDs are returned first, capped at MaxRows.
            Using cmdAufträge As New SqlCommand("SELECT TOP (@MaxRows) AuftragsErinnID, Auftrag, ErstelltName, MerkDatum
        FROM vw_Aufträge_ohne_Prüftermine
        WHERE Auftragsstatus=@Auftragsstatus AND ClientID=@ClientID
        GROUP BY AuftragsErinnID, Auftrag, ErstelltName, MerkDatum
        ORDER BY AuftragsErinnID DESC", cnn)
                cmdAufträge.Parameters.Add("@MaxRows", SqlDbType.Int).Value = MaxRows
                ' Compared with the view's Auftragsstatus, so only rows whose status equals the
                ' selected status text are returned.
                cmdAufträge.Parameters.Add("@Auftragsstatus", SqlDbType.NVarChar, 255).Value = Status
                cmdAufträge.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID

                Using sdrAufträge As SqlDataReader = Await cmdAufträge.ExecuteReaderAsync()
                    While Await sdrAufträge.ReadAsync()
                        listAufträge.Add(New AuftragItem With {
                            .AuftragsErinnID = Convert.ToInt64(sdrAufträge("AuftragsErinnID")),
                            .Auftrag = Convert.ToString(sdrAufträge("Auftrag")),
                            .ErstelltName = Convert.ToString(sdrAufträge("ErstelltName")),
                            .MerkDatum = Convert.ToString(sdrAufträge("MerkDatum"))
                        })
                    End While
                End Using
            End Using
        End Using

        ' Returns an empty list when nothing matches, which SetAufträge shows as the no-data hint.
        Return listAufträge
    End Function

End Class
