' Dialog page that records the completion of an inspection appointment. It takes the appointment
' ID from strActOpenArgs and asks the database whether operating hours and mileage must be
' entered. It also fills the personnel combo and loads the stored due month. SetHinweis compares
' the month of the chosen completion date with that due month, and blocks saving until a differing
' month is confirmed with the checkbox. Saving puts the entries into ReturnedValue and closes the
' window; aborting leaves ReturnedValue as Nothing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports cyneren.base

Partial Public Class SubPage_Prueftermine_SetHistoryValues

    ''' <summary>
    ''' Raw next-due value of the appointment; SetHinweis reads its first two characters as the
    ''' month and the next two as a two-digit year.
    ''' </summary>
    Private strPrüfMonatFromTable As String
    Private DatErledigungsdate As Windows.Controls.DatePicker
    ''' <summary>
    ''' Appointment ID from strActOpenArgs; it keys every query on the page.
    ''' </summary>
    Dim intPrüfTerminID As Integer
    ''' <summary>
    ''' Backing field for ReturnedValue; Abort sets it to Nothing and BtnSave_Click fills it.
    ''' </summary>
    Private _returnValue As List(Of String)

    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The open-args global carries the ID in and is cleared right away, so the value is
        ' consumed only once.
        intPrüfTerminID = strActOpenArgs
        strActOpenArgs = ""
        ' The date picker is the first child of the UC_Datum content; this reference lets
        ' SetHinweis and BtnSave_Click read its SelectedDate.
        DatErledigungsdate = UC_Datum.Content.children(0)
        AddHandler DatErledigungsdate.LostFocus, AddressOf Dat_Change
        Dim strSQL As String

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' For each returned row, a first column above zero shows the operating-hours input and
            ' a second column above zero shows the mileage input, each with a tooltip giving the
            ' last service and the current reading.
            strSQL = "EXEC dbo.Prueftermine_Buchung_getNeededFortschreibenInfo @intPrüfTerminID = @PruefTerminID"
            Try
                Using SQLComm As New SqlCommand(strSQL, SQLConn)
                    SQLComm.Parameters.AddWithValue("@PruefTerminID", intPrüfTerminID)
                    Using SQLDR As SqlDataReader = SQLComm.ExecuteReader
                        While SQLDR.Read()
                            If SQLDR(0) > 0 Then
                                SP_StdNew.Visibility = Visibility.Visible
                                UC_TeBlo_Std.UC_IsAllowNullVisibility = Visibility.Visible
                                UC_TeBlo_Std.UC_ToolTip = GetActBSSValues(intPrüfTerminID, SQLConn)
                            Else
                                SP_StdNew.Visibility = Visibility.Collapsed
                                UC_TeBlo_Std.UC_IsAllowNullVisibility = Visibility.Collapsed
                            End If
                            If SQLDR(1) > 0 Then
                                SP_KmNew.Visibility = Visibility.Visible
                                UC_TeBlo_KM.UC_IsAllowNullVisibility = Visibility.Visible
                                UC_TeBlo_KM.UC_ToolTip = GetActKMValues(intPrüfTerminID, SQLConn)
                            Else
                                SP_KmNew.Visibility = Visibility.Collapsed
                                UC_TeBlo_KM.UC_IsAllowNullVisibility = Visibility.Collapsed
                            End If
                        End While
                    End Using
                End Using
            Catch ex As Exception
                ' A failure here only shows the message; the combo below is still filled and the
                ' page still opens.
                MsgBox(ex.Message)
            End Try
            SetValues.SetComboSource_Personaldaten(UC_PersNr.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn, "Personal", Date.MinValue, Date.MinValue)
        End Using

        ' Prefilling today gives SetHinweis, at the end of initialization, a date to compare
        ' against.
        UC_Datum.Content.children(0).text = Now

        strSQL = "SELECT nächsterPrüftermin FROM tblFahrzeugPrüfTermine
        WHERE PrüfTerminID=@PrüfterminID"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.AddWithValue("@PrüfterminID", intPrüfTerminID)
                Using SQLDR As SqlDataReader = SQLComm.ExecuteReader
                    While SQLDR.Read()
                        ' Null becomes an empty string, which makes SetHinweis skip the month
                        ' check; with several rows the last one wins.
                        strPrüfMonatFromTable = Functions.Nz(SQLDR("nächsterPrüftermin"), "")
                    End While
                End Using
            End Using
        End Using

        SetHinweis()
    End Sub

    Private Sub SetHinweis()
        CB_NewErledigungsdate.Visibility = Visibility.Collapsed
        btnSave.IsEnabled = True
        ' Without a stored due month or a selected date there is nothing to compare, so saving
        ' stays allowed.
        If Len(strPrüfMonatFromTable) = 0 OrElse Not IsDate(DatErledigungsdate.SelectedDate) Then Exit Sub
        Dim datEingabeDatum = CDate(DatErledigungsdate.SelectedDate)

        ' Only the months are compared, not the years: "0325" against 14.04.2025 gives "03" vs
        ' "04" and requires confirmation, while a March date of any year passes.
        Dim strMonthOn_Date As String = Left(strPrüfMonatFromTable, 2)
        Dim strMonthFromSelectedDate As String = datEingabeDatum.ToString("MM")
        If strMonthOn_Date <> strMonthFromSelectedDate Then
            CB_NewErledigungsdate.Visibility = Visibility.Visible
            CB_NewErledigungsdate.IsChecked = False
            btnSave.IsEnabled = False

            Dim month As Integer = Integer.Parse(strPrüfMonatFromTable.Substring(0, 2))
            ' Continuing the example, "0325" gives month 3 and year 2025, formatted with the
            ' German culture as "März 2025" for the message.
            Dim year As Integer = 2000 + Integer.Parse(strPrüfMonatFromTable.Substring(2, 2))
            Dim strNextPrüftermin = New DateTime(year, month, 1).ToString("MMMM", New CultureInfo("de-DE")) + " " + CStr(year)
            CB_NewErledigungsdate.Content.text = "Das Erledigungsdatum weicht von dem ursprünglichen Termin (" + strNextPrüftermin + ") ab. Bitte bestätigen Sie das neue Erledigungsdatum."
        End If
    End Sub

    ''' <summary>
    ''' Hooked to the picker's LostFocus in Page_Initialized, so the check runs when focus leaves
    ''' the picker rather than on each selection.
    ''' </summary>
    Public Sub Dat_Change(sender As Object, e As RoutedEventArgs)
        SetHinweis()
    End Sub

    ''' <summary>
    ''' Runs on the caller's open connection and returns text built from the first row only; null
    ''' columns show as "?", and no row yields an empty tooltip.
    ''' </summary>
    Private Function GetActKMValues(PrüfTerminID As Integer, SQLConn As SqlConnection) As String
        Dim strSQL As String = "SELECT KMService, aktKMStand FROM vw_Prüftermine WHERE PrüfTerminID = @PrüfTerminID"
        Using SQLComm As New SqlCommand(strSQL, SQLConn)
            SQLComm.Parameters.AddWithValue("@PrüfTerminID", PrüfTerminID)
            Using SQLDR As SqlDataReader = SQLComm.ExecuteReader
                While SQLDR.Read()
                    Return "Letzter Service: " & Functions.Nz(SQLDR("KMService"), "?") & " km | Aktueller Stand: " & Functions.Nz(SQLDR("aktKMStand"), "?") & " km"
                End While
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Same pattern as GetActKMValues, for operating hours instead of kilometres.
    ''' </summary>
    Private Function GetActBSSValues(PrüfTerminID As Integer, SQLConn As SqlConnection) As String
        Dim strSQL As String = "SELECT BetrStdService, aktBetrStand FROM vw_Prüftermine WHERE PrüfTerminID = @PrüfTerminID"
        Using SQLComm As New SqlCommand(strSQL, SQLConn)
            SQLComm.Parameters.AddWithValue("@PrüfTerminID", PrüfTerminID)
            Using SQLDR As SqlDataReader = SQLComm.ExecuteReader
                While SQLDR.Read()
                    Return "Letzter Service: " & Functions.Nz(SQLDR("BetrStdService"), "?") & " Std. | Aktueller Stand: " & Functions.Nz(SQLDR("aktBetrStand"), "?") & " Std."
                End While
            End Using
        End Using
        Return ""
    End Function

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Nothing lets the caller tell a cancel from a save, which sets a four-entry list.
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Enter anywhere in the page goes through the same save path as the button.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Sub CB_NewErledigungsdate_Click(sender As Object, e As RoutedEventArgs)
        ' IsChecked is a nullable Boolean; the button is enabled only while the confirmation box
        ' is ticked.
        btnSave.IsEnabled = CB_NewErledigungsdate.IsChecked
    End Sub

    ' Hands the entered values to Prüfung_Fortschreiben in the order it reads them: 0 the personnel
    ' number, 1 the date, 2 the operating hours, 3 the mileage.
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Missing entries become empty strings and a missing date falls back to the current time,
        ' so the list always holds four strings; CStr formats the date in the current culture.
        ReturnedValue = New List(Of String) From {
            CStr(Functions.Nz(UC_PersNr.Content.children(0).SelectedValue, "")),
            CStr(Functions.Nz(DatErledigungsdate.SelectedDate, Now)),
            CStr(Functions.Nz(UC_StdNew.Content.children(0).Text, "")),
            CStr(Functions.Nz(UC_KmNew.Content.children(0).Text, ""))}
        MainSubWindow_Global.Close()
    End Sub
End Class
