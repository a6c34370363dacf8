' Code-behind for the inspection-dates page: hover styling for clickable text blocks, a colour
' scale for gauges, filtering of service entries, month selection for a calendar subpage, and a
' debounced text search over vehicle expanders. Several functions query the vw_Prüftermine view
' through a new connection built from the shared strAct* settings. CheckMassenänderung and
' ValidateBeforeSave check records before bulk or single saves and return messages instead of
' throwing. btnOpenCalendar reads the month label that SetCalendarDate writes and
' btnDeleteCalendar clears.
#Region "Imports"
Imports System.Data.SqlClient
Imports Syncfusion.Windows.Controls.Notification
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.UI.Xaml.Charts
Imports MahApps.Metro.Controls
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Web
Imports System.Windows.Media
Imports System.Net.Mail
Imports Syncfusion.Windows.Tools.Controls
Imports Syncfusion.Pdf
Imports Syncfusion.Pdf.Grid
Imports Syncfusion.Pdf.Graphics
Imports Esri.ArcGISRuntime.Geometry
Imports Syncfusion.XlsIO
Imports DotSpatial
Imports System.ComponentModel.DataAnnotations
#End Region

Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Hover feedback for clickable text blocks; sender is late-bound, so any element exposing
    ''' FontWeight works, and MouseLeave reverses both changes.
    ''' </summary>
    Private Sub TeBlo_MouseEnter(sender As Object, e As MouseEventArgs)
        'Change the cursor
        Me.Cursor = Cursors.Hand
        sender.FontWeight = FontWeights.SemiBold
    End Sub

    Private Sub TeBlo_MouseLeave(sender As Object, e As MouseEventArgs)
        'Change the cursor
        Me.Cursor = Cursors.Arrow
        sender.FontWeight = FontWeights.Normal
    End Sub

    ''' <summary>
    ''' Maps a value's share of maxValue to a traffic-light colour, e.g. value 30 of max 40 gives 75
    ''' percent, which is dark yellow; a maxValue of zero or less returns slate gray before the
    ''' division is reached.
    ''' </summary>
    Private Function GetGaugeColor(ByVal value As Double, ByVal maxValue As Double) As Color
        If maxValue <= 0 Then Return clsThememanager.Color_Default_SlateGray

        Dim percentage = (value / maxValue) * 100

        ' 100 percent or more, including values above the maximum, is red; 50 up to just under 100
        ' is dark yellow; anything lower, including negative values, is green.
        If percentage >= 100 Then
            Return clsThememanager.Color_Default_Red
        ElseIf percentage >= 50 Then
            Return clsThememanager.Color_Default_Yellow_Dark
        Else
            Return clsThememanager.Color_Default_Green   ' Grün

        End If
    End Function

    ''' <summary>
    ''' Shows entries tagged "Warning" only while the checkbox is checked, then recounts what is
    ''' visible; borders without that tag keep their current visibility but are still counted.
    ''' </summary>
    Private Sub chkNoMaintenenceEntries_Click(sender As Object, e As RoutedEventArgs)
        Dim cntKM As Integer
        Dim cntStd As Integer
        For iIndex As Integer = 0 To SP_Elements_KM.Children.Count - 1
            Dim bld As Border = SP_Elements_KM.Children(iIndex)
            If CType(bld.Child, StackPanel).Tag = "Warning" Then
                If chkNoMaintenenceEntries.IsChecked Then
                    bld.Visibility = Visibility.Visible

                Else
                    bld.Visibility = Visibility.Collapsed

                End If
            End If
            ' The count runs after the visibility change, so it reflects the new state, e.g. 3
            ' visible km entries plus 2 hour entries make the header "Service (5)".
            If bld.Visibility = Visibility.Visible Then cntKM += 1
        Next

        For iIndex As Integer = 0 To SP_Elements_Std.Children.Count - 1
            Dim bld As Border = SP_Elements_Std.Children(iIndex)
            If CType(bld.Child, StackPanel).Tag = "Warning" Then
                If chkNoMaintenenceEntries.IsChecked Then
                    bld.Visibility = Visibility.Visible

                Else
                    bld.Visibility = Visibility.Collapsed

                End If
            End If
            If bld.Visibility = Visibility.Visible Then cntStd += 1
        Next

        ' Each panel gets its own no-data placeholder, shown only when none of its entries remain
        ' visible.
        If cntKM = 0 Then
            '-Wenn keine Element zu sehen sind, dann die Meldung, dass keine Element vorhanden sind anzeigen
            UC_NoData_KM.Visibility = Visibility.Visible

        Else
            UC_NoData_KM.Visibility = Visibility.Collapsed

        End If

        If cntStd = 0 Then
            '-Wenn keine Element zu sehen sind, dann die Meldung, dass keine Element vorhanden sind anzeigen
            UC_NoData_Std.Visibility = Visibility.Visible

        Else
            UC_NoData_Std.Visibility = Visibility.Collapsed

        End If

        mti_Service.Header.uc_Title = "Service (" & cntKM + cntStd & ")"
    End Sub

    ''' <summary>
    ''' Writes the month label and the first day of that month into the date control; the month
    ''' number is not zero-padded.
    ''' </summary>
    Public Sub SetCalendarDate(intMonth As Integer, strMonth As String, Year As Long)

        TeBloSelectedMonth.Text = strMonth & " " & Year
        UC_NextDate.Content.children(0).text = "01." & intMonth & "." & Year
    End Sub

    ''' <summary>
    ''' The month label is handed over through strActOpenArgs before the calendar subpage is opened;
    ''' with no label it falls back to the current month name and lngActYear.
    ''' </summary>
    Private Sub btnOpenCalendar_Click(sender As Object, e As RoutedEventArgs)
        If Len(TeBloSelectedMonth.Text) > 0 Then
            strActOpenArgs = TeBloSelectedMonth.Text
        Else
            '- Setzen des Buttons auf den anstehendes Jahr
            strActOpenArgs = MonthName(Now.Month) & " " & lngActYear
        End If

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_Prueftermine_Calendar.xaml", True)

    End Sub

    ''' <summary>
    ''' Debounces the search: each keystroke stops the previous timer and starts a new one, so
    ''' filtering runs only once typing pauses for one second. Clearing the box uses a zero interval
    ''' so every entry reappears on the next dispatcher pass.
    ''' </summary>
    Private Sub TxtSearch_Jahresübersicht_TextChanged(sender As Object, e As TextChangedEventArgs)

        If Not TimerSearch_Jahresübersicht Is Nothing Then
            TimerSearch_Jahresübersicht.Stop()

        End If
        '- Starten mit längerer Zeitverzögerung, da Datensätze neu geladen werden müssen
        If Len(TxtSearch_Jahresübersicht.Text & "") = 0 Then
            TimerSearch_Jahresübersicht = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}

        Else
            TimerSearch_Jahresübersicht = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearch_Jahresübersicht.Start()
        AddHandler TimerSearch_Jahresübersicht.Tick, AddressOf SearchFields_Jahresübersicht

    End Sub

    ''' <summary>
    ''' Stopping the timer here makes each debounce cycle run the filter exactly once.
    ''' </summary>
    Private Sub SearchFields_Jahresübersicht(sender As Object, e As EventArgs)
        If Not TimerSearch_Jahresübersicht Is Nothing Then
            TimerSearch_Jahresübersicht.Stop()
        End If

        '- Nach Text durchsuchen
        If Not IsNothing(TxtSearch_Jahresübersicht) Then
            ' Only Expander children with a Tag are filtered; the match is a case-insensitive
            ' substring test on the Tag, and an empty search string matches every non-empty tag.
            For Each bld In SP_Elements.Children
                If bld.GetType.Name = "Expander" Then
                    Dim bldFzg As Expander = bld

                    If Not IsNothing(bldFzg.Tag) Then
                        If InStr(bldFzg.Tag.ToLower, TxtSearch_Jahresübersicht.Text.ToLower) > 0 Or InStr(bldFzg.Tag.ToLower, TxtSearch_Jahresübersicht.Text.ToLower) > 0 Then
                            bld.Visibility = Visibility.Visible
                        Else
                            bld.Visibility = Visibility.Collapsed
                        End If
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' If several rows match, the last one read wins; with no row the Long stays 0 and is returned
    ''' as the string "0".
    ''' </summary>
    Private Function GetPrüfstatus(ByVal PrüfterminID As Long) As String
        Dim Prüfstatus As Long = Nothing

        Dim strSQL$ = "SELECT * FROM vw_Prüftermine WHERE PrüfTerminID=@PrüfterminID"
        Using SQLConnect = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using objSQLCmd As New SqlCommand(strSQL, SQLConnect)
                objSQLCmd.Parameters.AddWithValue("@PrüfterminID", PrüfterminID)
                Using ObjSQLReader As SqlDataReader = objSQLCmd.ExecuteReader()
                    While ObjSQLReader.Read()
                        Prüfstatus = ObjSQLReader("PrüfStatusID")
                    End While
                End Using
            End Using
        End Using

        Return Prüfstatus
    End Function

    ''' <summary>
    ''' With no matching row the variable is never assigned and the function returns Nothing.
    ''' </summary>
    Private Function GetPrüfart(ByVal PrüfterminID As Long) As String
        Dim strPrüfart As String

        Dim strSQL$ = "SELECT Prüfart FROM vw_Prüftermine WHERE PrüfTerminID=@PrüfterminID"
        Using SQLConnect = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using objSQLCmd As New SqlCommand(strSQL, SQLConnect)
                objSQLCmd.Parameters.AddWithValue("@PrüfterminID", PrüfterminID)
                Using ObjSQLReader As SqlDataReader = objSQLCmd.ExecuteReader()
                    While ObjSQLReader.Read()
                        strPrüfart = ObjSQLReader("Prüfart")
                    End While
                End Using
            End Using
        End Using

        Return strPrüfart
    End Function

    ''' <summary>
    ''' Returns an empty string when every selected grid row may be bulk-edited, otherwise a warning
    ''' text. A row qualifies only if it has no km or operating-hours service, an interval above
    ''' zero and status 1.
    ''' </summary>
    Private Function CheckMassenänderung() As String
        CheckMassenänderung = ""

        '- Prüfen, ob sich PrüfterminID bereits vorhanden ist
        Using SQLConnect = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' One connection is shared by all per-row queries; a single failing row is enough to
            ' set the message.
            For iRowIndex As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                Dim _PrüfterminID As Long = MainPagePropertys.DGFlexi.SelectedItems(iRowIndex).row(MainPagePropertys.strTableIDField)
                Dim strSQLCheck As String = "SELECT PrüfTerminID FROM vw_Prüftermine 
                WHERE PrüfTerminID=@PrüfterminID AND KMService is null AND BetrStdService is null AND IntervallinJahren>0 AND PrüfStatusID=1"

                Using objSQLCmdCheck As New SqlCommand(strSQLCheck, SQLConnect)
                    objSQLCmdCheck.Parameters.AddWithValue("@PrüfterminID", _PrüfterminID)

                    Using objSQLReaderCheck As SqlDataReader = objSQLCmdCheck.ExecuteReader()
                        If Not objSQLReaderCheck.HasRows Then
                            CheckMassenänderung = "Es wurden Datensätze erkannt, die nicht für eine Massenänderung freigegeben sind!" & vbNewLine & "Es könnte sich dabei um Service-Termine handeln."
                        End If
                    End Using
                End Using
            Next
        End Using
    End Function

    ''' <summary>
    ''' Runs the server-side validation and returns a flat list of pairs: error number, then error
    ''' text. An empty list means the final SELECT returned no rows. Without a selected row when
    ''' editing, a message box appears and the function returns Nothing.
    ''' </summary>
    Public Function ValidateBeforeSave(intUpdDelStatement As Integer, boolNew As Boolean, intPrüfStatus As Integer, intPrüfterminID As Integer, strKennzeichen As String, strPrüftermin As String, intPrüfID As Integer, intKM As String, intStd As String, strNotiz As String) As List(Of String)

        '- Prüfen, ob Datensatz markiert ist
        If MainPagePropertys.DGFlexi.SelectedIndex = -1 And boolNew = False Then
            MsgBox("Markieren Sie einen Datensatz")
            Exit Function

        End If

        Dim strMessage As New List(Of String)

        '- In allen Fällen Nach Löschvorgängen überprüfen
        Using SQLConnect = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The temp table is created empty with the shape of the table type, and the final
            ' SELECT reads errorNumber and errorText from it. An empty date, hours or km string
            ' puts a NULL literal in place of its parameter name.
            Dim strSQLCheck As String = "DECLARE @Prueftermine_Buchung_Parameter_ValidationResults AS dbo.tblt_Prueftermine_Buchung_Parameter_ValidationResult;
            IF OBJECT_ID('tempdb..#Prueftermine_Buchung_Parameter_ValidationResults') IS NOT NULL
            DROP TABLE #Prueftermine_Buchung_Parameter_ValidationResults;
            SELECT * INTO #Prueftermine_Buchung_Parameter_ValidationResults FROM @Prueftermine_Buchung_Parameter_ValidationResults

            DECLARE @intPrüfTerminID INT
            DECLARE @tintUpdDel TINYINT
            DECLARE @strKennzeichen NVARCHAR(255)
            DECLARE @datPrüfTermin DATE
            DECLARE @intPrüfID INT
            DECLARE @intPrüfstatusID INT
            DECLARE @intBetrStd INT
            DECLARE @intkm INT
            DECLARE @intClientID INT
            DECLARE @throwError BIT

            EXEC dbo.Prueftermine_Buchung_Parameter_Validation
            @intPrüfTerminID = " & intPrüfterminID & ",
            @tintUpdDel = " & intUpdDelStatement & ",
            @strKennzeichen = @pKennzeichen,
            @datPrüfTermin = " & If(strPrüftermin = "", " NULL", "@pPrüfTermin") & ",
            @intPrüfID = " & intPrüfID & ",
            @intPrüfstatusID = " & intPrüfStatus & ",
            @intBetrStd = " & If(intStd <> "", "@pBetrStd", " NULL") & ",  
            @intkm = " & If(intKM <> "", "@pKM", " NULL") & ",            
            @intClientID = " & lngActClientID & ",      
            @throwError = 0

            SELECT errorNumber, errorText FROM #Prueftermine_Buchung_Parameter_ValidationResults"

            Try
                Using objSQLCmdCheck As New SqlCommand(strSQLCheck, SQLConnect)
                    ' All four parameters are always added, even when the text substitutes NULL
                    ' for one of them.
                    objSQLCmdCheck.Parameters.AddWithValue("@pKennzeichen", strKennzeichen & "")
                    objSQLCmdCheck.Parameters.AddWithValue("@pPrüfTermin", strPrüftermin & "")
                    objSQLCmdCheck.Parameters.AddWithValue("@pBetrStd", intStd & "")
                    objSQLCmdCheck.Parameters.AddWithValue("@pKM", intKM & "")
                    Using objSQLReaderCheck As SqlDataReader = objSQLCmdCheck.ExecuteReader()
                        While objSQLReaderCheck.Read()
                            ' Each result row adds two list entries, so the list length is twice
                            ' the row count.
                            strMessage.Add(objSQLReaderCheck(0))
                            strMessage.Add(objSQLReaderCheck(1))
                        End While
                    End Using
                End Using

            Catch ex As Exception
                ' Exceptions keep the same pair layout, with -1 as the number and the exception
                ' message as the text.
                strMessage.Add(-1)
                strMessage.Add(ex.Message)
            End Try
        End Using

        ValidateBeforeSave = strMessage

    End Function

    ''' <summary>
    ''' Always reports True whatever ID is passed.
    ''' </summary>
    Public Function DataExists(Optional DBObjectID As Long = 0) As Boolean
        DataExists = True

    End Function

    ''' <summary>
    ''' Builds a readable SQL string by replacing each parameter name with its formatted value. The
    ''' replacement is plain text, so every occurrence of the name anywhere in the command is
    ''' substituted.
    ''' </summary>
    Private Function GetFullSqlText(cmd As SqlCommand) As String
        Dim sql As String = cmd.CommandText

        For Each p As SqlParameter In cmd.Parameters
            sql = sql.Replace(p.ParameterName, GetFormattedValue(p))
        Next
        Return sql
    End Function

    ''' <summary>
    ''' DBNull becomes NULL, strings are wrapped in single quotes (ABC becomes 'ABC'), and other
    ''' values use ToString, so 5 stays 5.
    ''' </summary>
    Private Function GetFormattedValue(param As SqlParameter) As String
        If param.Value Is DBNull.Value Then
            Return "NULL"
        ElseIf TypeOf param.Value Is String Then
            Return String.Format("'{0}'", param.Value)
        Else
            Return param.Value.ToString()
        End If
    End Function

    ''' <summary>
    ''' Clears the selected date, its text and the month label; with the label empty,
    ''' btnOpenCalendar falls back to the current month.
    ''' </summary>
    Private Sub btnDeleteCalendar_Click(sender As Object, e As RoutedEventArgs)
        CType(UC_NextDate.Content.children(0), DatePicker).SelectedDate = Nothing
        UC_NextDate.Content.children(0).text = ""
        TeBloSelectedMonth.Text = ""
    End Sub
End Class
