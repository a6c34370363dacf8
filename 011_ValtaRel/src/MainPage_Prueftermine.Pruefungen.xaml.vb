' Handles inspection appointments on this page: starting new or copied entries, loading the record
' picked in the grid, showing its status on the DDB drop-down, and booking changes through the
' stored procedure Prueftermine_Buchung. The booking functions build an EXECUTE string and run it
' on a new connection. They read two columns from each result row into a list of strings, and an
' exception raised by the command adds "-1" and the exception message instead. State is shared
' through MainPagePropertys: the current and old ID, the ID column name, the grid and the change
' flags. Carrying a record forward first asks an input window for the new values, then books them
' for every selected grid row when more than one row is selected.
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports ValtaRel.clsDatagridFormatting
Imports ValtaRel.ComboBox
Imports ValtaRel.Data
Imports ValtaRel.Databases.SQLite
Imports ValtaRel.SharedFilterSettings
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports MahApps.Metro.Controls
Imports System.Windows.Media
Imports MahApps.Metro.IconPacks
Imports OsmSharp
Imports Syncfusion.Data
Imports Syncfusion.UI.Xaml.Grid


Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

#Region "Prüftermine"

    ''' <summary>
    ''' Runs only while the New button is visible, so a call from code such as CopyFlexiRow, which
    ''' passes Nothing for sender and e, does nothing while that button is collapsed. It sets
    ''' boolNew, clears the month label, hides the warnings, resets the fields through
    ''' SetFields_ToNew and switches the buttons to save mode.
    ''' </summary>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If btnNew.Visibility <> Visibility.Collapsed Then
            UC_InfoHasFolgeTermin.Visibility = Visibility.Collapsed
            WP_Basis.IsEnabled = True
            MainPagePropertys.boolNew = True

            TeBloSelectedMonth.Text = ""

            UC_WarningInfos.Visibility = Visibility.Collapsed
            ' The status drop-down stays disabled while a new entry is edited, so the user cannot
            ' pick a status for it here.
            DDB.IsEnabled = False

            SetFields_ToNew(Me, False, UC_Kennzeichen.Content.children(0), MTC, MainPagePropertys.DGFlexi)

            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub
    ''' <summary>
    ''' Copies only when lstCheckChanges is empty. The order matters: btnNew_Click first resets the
    ''' fields to a new entry, and SetFields then refills them from lngActID. Swapping the two calls
    ''' would wipe the copied values.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            ' lngActID goes in as the fourth argument, where the selection handler passes 0.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)

            MainPagePropertys.boolCopy = True

            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)

        End If
    End Sub

    ''' <summary>
    ''' Saving is handed to SaveWithoutLockScreen.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveWithoutLockScreen()
    End Sub
    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs and is set back to False at the end.
    ''' When boolDontAllowSelectionChange is set, the whole selection change is ignored.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True

        If MainPagePropertys.boolDontAllowSelectionChange = False Then

            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' The ID is read from the selected row under the column named by strTableIDField.
                ' lngOldID gets the same value, so both hold the newly selected record.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                TeBloSelectedMonth.Text = ""
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

                ' Nz turns an empty or null text into 0, so lngActAuftragsErinnID is 0 when the
                ' control shows nothing.
                lngActAuftragsErinnID = Nz(UC_AuftragsErinnID.Content.children(0).text, 0)
            End If

            ' The timer is started even when nothing is selected, as long as selection changes are
            ' allowed.
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub
    ''' <summary>
    ''' The status text is lowercased before matching, so "ERLEDIGT" and "erledigt" both give green,
    ''' "Erledigt" and Tag "2". Any other text gives yellow, "Offen" and Tag "1".
    ''' </summary>
    Private Sub SetPrüfstatus()
        Select Case CStr(Nz(UC_Auftragsstatus.Content.children(0).text, "")).ToLower
            Case "erledigt"
                brdAuftragsstatus.Background = clsThememanager.Default_Green
                DDB.Content = "Erledigt"
                DDB.Tag = "2"
            Case "offen"
                brdAuftragsstatus.Background = clsThememanager.Default_Yellow
                DDB.Content = "Offen"
                DDB.Tag = "1"
            ' This branch repeats "offen", so an empty or unknown status is shown as open.
            Case Else
                brdAuftragsstatus.Background = clsThememanager.Default_Yellow
                DDB.Content = "Offen"
                DDB.Tag = "1"

        End Select
    End Sub
    ''' <summary>
    ''' Gives callers outside the page access to the UC_Flexi control.
    ''' </summary>
    Public Function GetUC_Flexi() As UC_Flexi
        'https://stackoverflow.com/questions/4596939/how-to-refer-to-a-control-in-another-control-wpf-xaml
        'https://stackoverflow.com/questions/8846827/how-to-reference-a-control-inside-a-user-control

        Return UC_Flexi
    End Function
    ''' <summary>
    ''' Returns the grid kept in MainPagePropertys, not a control looked up on the page.
    ''' </summary>
    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    ''' <summary>
    ''' Reloads the combo boxes over a short-lived connection, then the Betriebszweig and year
    ''' drop-downs, then the monthly and KM elements.
    ''' </summary>
    Public Sub RefreshPage()
        Using cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

#Disable Warning BC42016 ' Implizite Konvertierung von "Boolean" in "Long?".
            ' boolAllowChanges is raised only around SetComboboxen, so only the combo reload runs
            ' with it set.
            MainPagePropertys.boolAllowChanges = True
            SetComboboxen(cnn)
            MainPagePropertys.boolAllowChanges = False
#Enable Warning BC42016 ' Implizite Konvertierung von "Boolean" in "Long?".

        End Using
        ' These calls come after End Using, so they run after the connection is disposed.
        SetDDB_Betriebszweig()
        SetDDB_Year()

        LoadElements_Monthly()
        LoadElements_KM()
    End Sub
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Integer arguments are concatenated straight into the command text. Text values go in as SQL
    ''' parameters. The result holds two entries for each row the procedure returns.
    ''' </summary>
    Private Function Prüfung_Insert(intUpdDelStatement As Integer,
                                    intPrüfterminID As Integer, intPrüfStatus As Integer, strPrüftermin As String,
                                    strKennzeichen As String, intPrüfID As Integer, intKM As String, intStd As String, strNotiz As String) As List(Of String)

        Dim lst As New List(Of String)
        Dim Cmd As String = "EXECUTE [dbo].[Prueftermine_Buchung] @intPrüfTerminID=" & intPrüfterminID &
                            ", @tintUpdDel=" & intUpdDelStatement &
                            ", @strKennzeichen=@pKennzeichen" &
                            ", @datPrüfTermin=@pPruefTermin" &
                            ", @intPrüfID=" & intPrüfID &
                            ", @intPrüfstatusID=" & intPrüfStatus &
                            ", @intBetrStd=@pBetrStd" &
                            ", @intkm=@pKM" &
                            ", @strNotiz=@pNotiz" &
                            ", @intClientID=" & lngActClientID &
                            ", @strUsername=@pUsername"

        Try
            ' The connection is opened inside the Try, so a failure to connect is also returned as
            ' "-1" plus the message.
            Using Cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using myCommand As New SqlClient.SqlCommand(Cmd, Cnn)
                    myCommand.Parameters.AddWithValue("@pKennzeichen", If(strKennzeichen, ""))
                    ' An empty date string becomes DBNull, so the procedure receives NULL.
                    myCommand.Parameters.AddWithValue("@pPruefTermin", If(strPrüftermin = "", CObj(DBNull.Value), strPrüftermin))
                    ' intStd and intKM are strings. In Visual Basic, Nothing compares equal to "",
                    ' so both an empty string and Nothing are sent as NULL.
                    myCommand.Parameters.AddWithValue("@pBetrStd", If(intStd <> "", CObj(intStd), DBNull.Value))
                    myCommand.Parameters.AddWithValue("@pKM", If(intKM <> "", CObj(intKM), DBNull.Value))
                    myCommand.Parameters.AddWithValue("@pNotiz", If(strNotiz, ""))
                    myCommand.Parameters.AddWithValue("@pUsername", If(strActUsername, ""))
                    Using myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
                        While myReader.Read()
                            ' With late binding, each item is converted to String on Add. A row
                            ' holding 5 and "x" adds "5" and then "x".
                            lst.Add(myReader.Item(0))
                            lst.Add(myReader.Item(1))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' -1 is stored as "-1" and the exception message follows it. Both come after any rows
            ' read before the failure.
            lst.Add(-1)
            lst.Add(ex.Message)
        End Try

        Return lst
    End Function
    ''' <summary>
    ''' Builds and runs the same command as Prüfung_Insert. The connection, however, is opened
    ''' outside the Try, so a failure to connect reaches the caller as an exception instead of a
    ''' "-1" entry.
    ''' </summary>
    Public Function Prüfung_Update(intUpdDelStatement As Integer,
                                    intPrüfterminID As Integer, intPrüfStatus As Integer, strPrüftermin As String,
                                    strKennzeichen As String, intPrüfID As Integer, intKM As String, intStd As String, strNotiz As String) As List(Of String)

        Dim lst As New List(Of String)
        Using Cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim Cmd As String = "EXECUTE [dbo].[Prueftermine_Buchung] @intPrüfTerminID=" & intPrüfterminID &
                                ", @tintUpdDel=" & intUpdDelStatement &
                                ", @strKennzeichen=@pKennzeichen" &
                                ", @datPrüfTermin=@pPruefTermin" &
                                ", @intPrüfID=" & intPrüfID &
                            ", @intPrüfstatusID=" & intPrüfStatus &
                                ", @intBetrStd=@pBetrStd" &
                                ", @intkm=@pKM" &
                                ", @strNotiz=@pNotiz" &
                                ", @intClientID=" & lngActClientID &
                                ", @strUsername=@pUsername"

            Try
                Using myCommand As New SqlClient.SqlCommand(Cmd, Cnn)
                    myCommand.Parameters.AddWithValue("@pKennzeichen", If(strKennzeichen, ""))
                    myCommand.Parameters.AddWithValue("@pPruefTermin", If(strPrüftermin = "", CObj(DBNull.Value), strPrüftermin))
                    myCommand.Parameters.AddWithValue("@pBetrStd", If(intStd <> "", CObj(intStd), DBNull.Value))
                    myCommand.Parameters.AddWithValue("@pKM", If(intKM <> "", CObj(intKM), DBNull.Value))
                    myCommand.Parameters.AddWithValue("@pNotiz", If(strNotiz, ""))
                    myCommand.Parameters.AddWithValue("@pUsername", If(strActUsername, ""))
                    Using myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
                        While myReader.Read()
                            lst.Add(myReader.Item(0))
                            lst.Add(myReader.Item(1))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                lst.Add(-1)
                lst.Add(ex.Message)
            End Try
        End Using

        Return lst
    End Function
    ''' <summary>
    ''' Asks SubPage_Prueftermine_SetHistoryValues for the new values. If it returns Nothing, the
    ''' result is just "-1". Otherwise the values from that window replace the intKM and intStd
    ''' arguments. Index 0 is sent as erledigtPersNr, index 1 as the date, index 2 as hours and
    ''' index 3 as km.
    ''' </summary>
    Public Function Prüfung_Fortschreiben(intUpdDelStatement As Integer,
                                    intPrüfterminID As Integer, intPrüfStatus As Integer, strPrüftermin As String,
                                    strKennzeichen As String, intPrüfID As Integer, intKM As String, intStd As String, strNotiz As String) As List(Of String)
        Dim lstRet As New List(Of String)

        ' The ID is stored in the shared strActOpenArgs before the input window is opened.
        strActOpenArgs = intPrüfterminID

        Dim tmpList = LoadInputWindow(New SubPage_Prueftermine_SetHistoryValues, False)

        If IsNothing(tmpList) Then

            lstRet.Clear()
            lstRet.Add(-1)

            Return lstRet
        Else
            Dim intActStd As String = tmpList(2)
            Dim intActKM As String = tmpList(3)

            ' The date from the input window is converted once with FormatDateToSQLDate and used
            ' for every row booked below.
            Dim strPrüftermin1 As String = FormatDateToSQLDate(tmpList(1))

            ' The loading overlay is shown here and always hidden again in the Finally, including
            ' when an exception escapes the loop.
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            Try


            ' With two or more selected rows, each row is booked separately. With one or none, the
            ' arguments passed in are used.
            If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
                For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    ' For each row, the arguments are overwritten by the row's ID column and its
                    ' Kennzeichen, AktPrüfDatum and PrüfID values. Each row gets its own
                    ' connection.
                    intPrüfterminID = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)
                    strKennzeichen = MainPagePropertys.DGFlexi.SelectedItems(i).row("Kennzeichen")
                    strPrüftermin = MainPagePropertys.DGFlexi.SelectedItems(i).row("AktPrüfDatum")
                    intPrüfID = MainPagePropertys.DGFlexi.SelectedItems(i).row("PrüfID")

                    Using Cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Dim Cmd As String = "EXECUTE [dbo].[Prueftermine_Buchung] @intPrüfTerminID=" & intPrüfterminID &
                                ", @tintUpdDel=" & intUpdDelStatement &
                                ", @strKennzeichen=@pKennzeichen" &
                                ", @datPrüfTermin=@pPruefTermin" &
                                ", @intPrüfID=" & intPrüfID &
                            ", @intPrüfstatusID=" & intPrüfStatus &
                                ", @intBetrStd=@pBetrStd" &
                                ", @intkm=@pKM" &
                                ", @strNotiz=@pNotiz" &
                                ", @intClientID=" & lngActClientID &
                                ", @strUsername=@pUsername" &
                                ", @erledigtPersNr=@pErledigtPersNr" &
                                ", @erledigtDatum=@pErledigtDatum"

                        Try
                            Using myCommand As New SqlClient.SqlCommand(Cmd, Cnn)
                                myCommand.Parameters.AddWithValue("@pKennzeichen", If(strKennzeichen, ""))
                                ' The row's old date only decides between NULL and a value. When
                                ' AktPrüfDatum is empty, NULL is sent. Otherwise the new date from
                                ' the input window is sent, whatever the old date was.
                                myCommand.Parameters.AddWithValue("@pPruefTermin", If(strPrüftermin = "", CObj(DBNull.Value), If(strPrüftermin1, "")))
                                myCommand.Parameters.AddWithValue("@pBetrStd", If(intActStd <> "", CObj(intActStd), DBNull.Value))
                                myCommand.Parameters.AddWithValue("@pKM", If(intActKM <> "", CObj(intActKM), DBNull.Value))
                                myCommand.Parameters.AddWithValue("@pNotiz", If(strNotiz, ""))
                                myCommand.Parameters.AddWithValue("@pUsername", If(strActUsername, ""))
                                myCommand.Parameters.AddWithValue("@pErledigtPersNr", If(tmpList(0), ""))
                                ' erledigtDatum receives the same converted date from index 1 that
                                ' is used for @pPruefTermin.
                                myCommand.Parameters.AddWithValue("@pErledigtDatum", If(FormatDateToSQLDate(tmpList(1)), ""))
                                Using myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
                                    While myReader.Read()
                                        lstRet.Add(myReader.Item(0))
                                        lstRet.Add(myReader.Item(1))
                                    End While
                                End Using
                            End Using
                        Catch ex As Exception
                            ' A failure on one row adds "-1" plus the message and the loop moves
                            ' on. The returned list can therefore mix procedure results and error
                            ' entries.
                            lstRet.Add(-1)
                            lstRet.Add(ex.Message)
                        End Try
                    End Using
                Next
            Else

                ' Single-record path: the ID, Kennzeichen, old date and PrüfID come from the
                ' arguments, and the values come from the input window.
                Using Cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Dim Cmd As String = "EXECUTE [dbo].[Prueftermine_Buchung] @intPrüfTerminID=" & intPrüfterminID &
                                ", @tintUpdDel=" & intUpdDelStatement &
                                ", @strKennzeichen=@pKennzeichen" &
                                ", @datPrüfTermin=@pPruefTermin" &
                                ", @intPrüfID=" & intPrüfID &
                            ", @intPrüfstatusID=" & intPrüfStatus &
                                ", @intBetrStd=@pBetrStd" &
                                ", @intkm=@pKM" &
                                ", @strNotiz=@pNotiz" &
                                ", @intClientID=" & lngActClientID &
                                ", @strUsername=@pUsername" &
                            ", @erledigtPersNr=@pErledigtPersNr" &
                                ", @erledigtDatum=@pErledigtDatum"

                    Try
                        Using myCommand As New SqlClient.SqlCommand(Cmd, Cnn)
                            myCommand.Parameters.AddWithValue("@pKennzeichen", If(strKennzeichen, ""))
                            myCommand.Parameters.AddWithValue("@pPruefTermin", If(strPrüftermin = "", CObj(DBNull.Value), If(strPrüftermin1, "")))
                            myCommand.Parameters.AddWithValue("@pBetrStd", If(intActStd <> "", CObj(intActStd), DBNull.Value))
                            myCommand.Parameters.AddWithValue("@pKM", If(intActKM <> "", CObj(intActKM), DBNull.Value))
                            myCommand.Parameters.AddWithValue("@pNotiz", If(strNotiz, ""))
                            myCommand.Parameters.AddWithValue("@pUsername", If(strActUsername, ""))
                            myCommand.Parameters.AddWithValue("@pErledigtPersNr", If(tmpList(0), ""))
                            myCommand.Parameters.AddWithValue("@pErledigtDatum", If(FormatDateToSQLDate(tmpList(1)), ""))
                            Using myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
                                While myReader.Read()
                                    lstRet.Add(myReader.Item(0))
                                    lstRet.Add(myReader.Item(1))
                                End While
                            End Using
                        End Using
                    Catch ex As Exception
                        lstRet.Add(-1)
                        lstRet.Add(ex.Message)
                    End Try
                End Using
            End If

            Finally
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            End Try
            Return lstRet
        End If
    End Function
    ''' <summary>
    ''' Sends only the ID and the action code, with no SQL parameters. Because the connection is
    ''' opened outside the Try, only command failures are returned as "-1".
    ''' </summary>
    Private Function Prüfung_Delete(intUpdDelStatement As Integer, intPrüfterminID As Integer) As List(Of String)

        Dim lst As New List(Of String)
        Using Cnn As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim Cmd As String = "EXECUTE [dbo].[Prueftermine_Buchung] @intPrüfTerminID=" & intPrüfterminID &
                            ", @tintUpdDel=" & intUpdDelStatement & ""

            Try
                Using myCommand As New SqlClient.SqlCommand(Cmd, Cnn)
                    Using myReader As SqlClient.SqlDataReader = myCommand.ExecuteReader()
                        While myReader.Read()
                            lst.Add(myReader.Item(0))
                            lst.Add(myReader.Item(1))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                lst.Add(-1)
                lst.Add(ex.Message)
            End Try
        End Using

        Return lst
    End Function

    ''' <summary>
    ''' Acts only when sender is Nothing, meaning a call from code and not from a routed event. The
    ''' text of UC_NextDate is converted implicitly to Date, and the label shows the full month name
    ''' for the current culture, followed by the year.
    ''' </summary>
    Private Sub RefreshMonth(sender As Object, e As RoutedEventArgs)
        If IsNothing(sender) = True Then
            If Len(UC_NextDate.Content.children(0).text) > 0 Then
                Dim dateSendDate As Date = UC_NextDate.Content.children(0).text
                TeBloSelectedMonth.Text = MonthName(dateSendDate.Month, False) &
                                                        " " & dateSendDate.Year
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a header with a star-sized column for the title and an auto-sized column that holds
    ''' the overdue label only when Warning is True. The TextBlock sets no column, so it sits in
    ''' column 0.
    ''' </summary>
    Private Function SetExpHeader(Title As String, Warning As Boolean) As Object
        Dim grdMain As New Grid
        Dim col_1 As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)}
        Dim col_2 As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)}
        grdMain.ColumnDefinitions.Add(col_1)
        grdMain.ColumnDefinitions.Add(col_2)
        Dim tbl As New TextBlock With {.Text = Title}

        grdMain.Children.Add(tbl)

        If Warning = True Then
            Dim uc As New UC_InfoLabel With {.UC_Title = "Überfällige Termine!", .Margin = New Thickness(7.5, 2.5, 0, 0)}
            ' The label is placed in the auto-sized second column through the Grid.Column attached
            ' property.
            uc.SetValue(Grid.ColumnProperty, 1)
            grdMain.Children.Add(uc)
        End If

        Return grdMain
    End Function

#Region "Monatsanzeige Hintergrund"
    ''' <summary>
    ''' sender must be a Border, or the assignment fails at runtime. A new brush is created and
    ''' animated from the white resource to the light blue theme color over 0.1 seconds, then
    ''' assigned as the background.
    ''' </summary>
    Private Sub Brd_MouseEnter(sender As Object, e As MouseEventArgs)

        Me.Cursor = Cursors.Hand
        Dim strBorder As Border = sender
        Dim aniDefault_Center As New ColorAnimation With {.Duration = New Duration(TimeSpan.FromSeconds(0.1)), .AutoReverse = False,
                                            .From = FindResource("Color_ConstantWhite"),
                                              .To = clsThememanager.Color_Default_Blue_Light3}

        Dim brushDefaultWhite As New SolidColorBrush
        brushDefaultWhite.BeginAnimation(SolidColorBrush.ColorProperty, aniDefault_Center)

        strBorder.Background = brushDefaultWhite

    End Sub
    ''' <summary>
    ''' Reverses the hover effect, animating from light blue back to the white resource over 0.15
    ''' seconds and restoring the arrow cursor.
    ''' </summary>
    Private Sub Brd_MouseLeave(sender As Object, e As MouseEventArgs)

        Me.Cursor = Cursors.Arrow
        Dim strBorder As Border = sender
        Dim aniDefault_Center As New ColorAnimation With {.Duration = New Duration(TimeSpan.FromSeconds(0.15)), .AutoReverse = False,
                                            .From = clsThememanager.Color_Default_Blue_Light3,
                                              .To = FindResource("Color_ConstantWhite")}

        Dim brushDefaultWhite As New SolidColorBrush
        brushDefaultWhite.BeginAnimation(SolidColorBrush.ColorProperty, aniDefault_Center)

        strBorder.Background = brushDefaultWhite
    End Sub
    ''' <summary>
    ''' Reacts only to the left button and passes the sender's Tag as the ID to
    ''' UC_Flexi.SetFocusonID.
    ''' </summary>
    Private Sub JumpToID_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.ChangedButton.ToString = "Left" Then
            UC_Flexi.SetFocusonID(sender.tag, 0, "", True)
        End If
    End Sub
#End Region

#End Region

End Class
