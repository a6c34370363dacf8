' Collects new operating-hours and kilometre readings, a person and a date for one test
' appointment, and passes them back to whoever opened MainSubWindow_Global through ReturnedValue.
' Initialization takes the appointment id from the shared strActOpenArgs and runs a stored
' procedure. The first two columns of that procedure decide whether the hours and km inputs are
' shown. Visible inputs get a tooltip with last-service and current values read from
' vw_Prüftermine. Save and Abort both close the window. Save leaves a list, Abort leaves Nothing,
' and the Enter key triggers save.
Imports System.Data.SqlClient
Imports System.Windows

Public Class SubPage_Vorlage_InputWindow

    Private intPrüfTerminID As Integer
    Private _returnValue As List(Of String)

    Public Property ReturnedValue() As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The shared string is converted implicitly to an integer and then cleared, so a later
        ' page opened through the same variable does not get this id.
        intPrüfTerminID = strActOpenArgs
        strActOpenArgs = ""

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim loadStr As String

            loadStr = "EXEC dbo.Prueftermine_Buchung_getNeededFortschreibenInfo @intPrüfTerminID = @PruefTerminID"

            Try
                Using command As New SqlCommand(loadStr, SQLConn)
                    command.Parameters.AddWithValue("@PruefTerminID", intPrüfTerminID)

                    Using sqlData As SqlDataReader = command.ExecuteReader
                        While sqlData.Read
                            ' A column 0 value above zero shows the hours input and its tooltip.
                            ' Zero or less collapses both.
                            If sqlData(0) > 0 Then
                                SP_StdNew.Visibility = Visibility.Visible
                                UC_TeBlo_Std.UC_IsAllowNullVisibility = Windows.Visibility.Visible
                                UC_TeBlo_Std.UC_ToolTip = GetActBSSValues(intPrüfTerminID, SQLConn)
                            Else
                                SP_StdNew.Visibility = Visibility.Collapsed
                                UC_TeBlo_Std.UC_IsAllowNullVisibility = Windows.Visibility.Collapsed
                            End If

                            ' Column 1 controls the km input in the same way.
                            If sqlData(1) > 0 Then
                                SP_KmNew.Visibility = Visibility.Visible
                                UC_TeBlo_KM.UC_IsAllowNullVisibility = Windows.Visibility.Visible
                                UC_TeBlo_KM.UC_ToolTip = GetActKMValues(intPrüfTerminID, SQLConn)
                            Else
                                SP_KmNew.Visibility = Visibility.Collapsed
                                UC_TeBlo_KM.UC_IsAllowNullVisibility = Windows.Visibility.Collapsed
                            End If
                        End While
                    End Using
                End Using
            Catch ex As Exception
                ' A failure is only shown in a message box. The person list and date below are
                ' still filled.
                MsgBox(ex.Message)
            End Try

            cyneren.base.SetValues.SetComboSource_Personaldaten(UC_PersNr.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn, "Personal", Date.MinValue, Date.MinValue)
        End Using

        ' The date field starts at the current time.
        UC_Datum.Content.children(0).text = Now()
    End Sub

    ''' <summary>
    ''' Builds the km tooltip from the first matching row only. It returns inside the read loop,
    ''' giving text of the form "Letzter Service: … km | Aktueller Stand: … km" with each column
    ''' passed through Nz and "?". It returns "" when no row matches.
    ''' </summary>
    Private Function GetActKMValues(ByVal PrüfTerminID As Integer, SQLConn As SqlConnection) As String
        Dim getStr As String = "SELECT KMService, aktKMStand FROM vw_Prüftermine WHERE PrüfTerminID = @PrüfTerminID"
        Using command As New SqlCommand(getStr, SQLConn)
            command.Parameters.AddWithValue("@PrüfTerminID", PrüfTerminID)
            Using sqlData As SqlDataReader = command.ExecuteReader
                While sqlData.Read
                    Return "Letzter Service: " & cyneren.base.Functions.Nz(sqlData("KMService"), "?") & " km | Aktueller Stand: " & cyneren.base.Functions.Nz(sqlData("aktKMStand"), "?") & " km"
                End While
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Same as GetActKMValues, but reads service and current operating hours and uses "Std." as the
    ''' unit.
    ''' </summary>
    Private Function GetActBSSValues(ByVal PrüfTerminID As Integer, SQLConn As SqlConnection) As String
        Dim getStr As String = "SELECT BetrStdService, aktBetrStand FROM vw_Prüftermine WHERE PrüfTerminID = @PrüfTerminID"
        Using command As New SqlCommand(getStr, SQLConn)
            command.Parameters.AddWithValue("@PrüfTerminID", PrüfTerminID)
            Using sqlData As SqlDataReader = command.ExecuteReader
                While sqlData.Read
                    Return "Letzter Service: " & cyneren.base.Functions.Nz(sqlData("BetrStdService"), "?") & " Std. | Aktueller Stand: " & cyneren.base.Functions.Nz(sqlData("aktBetrStand"), "?") & " Std."
                End While
            End Using
        End Using
        Return ""
    End Function

    Private Sub Abort(sender As Object, e As Windows.RoutedEventArgs)
        ' Nothing tells the caller the input was cancelled.
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' The list order is hours (if entered), km (if entered), person, date. Two items means no
        ' reading was entered. Three means exactly one was entered, but position alone does not
        ' say which.
        Dim newStd As New List(Of String)

        If Not UC_StdNew.UC_IsEmpty Then
            newStd.Add(UC_StdNew.UC_Content)
        End If
        If Not UC_KmNew.UC_IsEmpty Then
            newStd.Add(UC_KmNew.UC_Content)
        End If
        newStd.Add(UC_PersNr.UC_Content)
        ' An entry that is not a valid date is replaced with the current time, so the last item is
        ' always a date.
        If Not IsDate(UC_Datum.UC_Content) Then
            UC_Datum.UC_Content = Now
        End If
        newStd.Add(UC_Datum.UC_Content)
        ReturnedValue = newStd

        MainSubWindow_Global.Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs)
        ' The key is compared by its enum name, so only the Return key saves.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

End Class
