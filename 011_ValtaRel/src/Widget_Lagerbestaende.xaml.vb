' Shows a dashboard widget that lists storage types with their summed buffer and summed remaining
' quantity for the current year and client. Initialization shows a loading label and starts a
' background thread, which immediately hands LoadAsync back to the main window's dispatcher.
' LoadAsync runs the query from GetSQLString on a pool thread and adds one UC_ElementAssigned per
' row to SP_Lager. It then sets the no-data text and the title count, and hides the loading label.
' The button removes the widget by its ID.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports cyneren

Class Widget_Lagerbestaende
    ''' <summary>
    ''' Fixed ID passed to DeleteWidget to identify this widget.
    ''' </summary>
    Private lngWidgetID As Long = 27

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        lblLoading.Visibility = Visibility.Visible

        ' The thread does no work of its own. Dispatcher.Invoke runs LoadAsync on the UI thread,
        ' which it needs because it touches controls. IsBackground keeps the thread from holding
        ' the process open.
        Dim threadMain As Thread = New Thread(New ThreadStart(Sub()

                                                                  Mod_Funktionen.MainWindow_Global.Dispatcher.Invoke(Sub()
                                                                                                                        LoadAsync()
                                                                                                                    End Sub)
                                                              End Sub))
        threadMain.IsBackground = True
        threadMain.Start()
    End Sub

    Private Async Sub LoadAsync()
        ' Clearing first makes a repeated load replace the entries instead of appending to them.
        SP_Lager.Children.Clear()

        Using SQLConn As SqlConnection = base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True)
            ' A Nothing reader, which GetSQLString returns on any query error, skips the loop, so
            ' the widget then shows its no-data text.
            Using SQLReader As SqlDataReader = Await Task.Run(Function() GetSQLString(SQLConn))

                While SQLReader IsNot Nothing AndAlso SQLReader.Read
                    Dim strLagerName As String = base.Nz(SQLReader.GetValue(0), "")
                    ' Column 3 is read twice: once as a number for the sign check and once as text
                    ' for display, with null becoming "0".
                    Dim sngLagerSumme As Double = base.Nz(SQLReader.GetValue(3), "0")
                    Dim strLagerSumme As String = base.Nz(SQLReader.GetValue(3), "0")

                    Dim bcBackgroundColor As SolidColorBrush
                    ' The sign picks the colour: 12.5 gives green, 0 gives slate gray and -3 gives
                    ' red.
                    If sngLagerSumme > 0 Then
                        bcBackgroundColor = clsThememanager.Default_Green
                    ElseIf sngLagerSumme = 0 Then
                        bcBackgroundColor = clsThememanager.Default_SlateGray
                    Else
                        bcBackgroundColor = clsThememanager.Default_Red
                    End If

                    Dim brushConverter As BrushConverter = New BrushConverter()
                    ' Column 2 holds the storage type's colour string, and a null value falls back
                    ' to the fixed hex colour.
                    Dim bcBackgroundColorEintragung As SolidColorBrush = CType(brushConverter.ConvertFromString(base.Nz(SQLReader.GetValue(2), "#14A4F9")), SolidColorBrush)
                    Dim UC_ElementAssigned As New UC_ElementAssigned With {.UC_Title = strLagerName, .UC_SubTitle = "Puffer: " & base.Nz(SQLReader.GetValue(1), "0"), .UC_ElementBackground = bcBackgroundColorEintragung, .UC_SubTitleRight = strLagerSumme, .UC_SubTitleRightForeground = bcBackgroundColor, .Margin = New Thickness(0, 0, 0, 0), .UC_ShowMouseOverEffect = True, .UC_BorderThickness = New Thickness(0)}

                    SP_Lager.Children.Add(UC_ElementAssigned)
                End While
            End Using
        End Using

        ' The count equals the number of rows rendered, so 4 rows give the title "Lagerbestände
        ' (4)".
        If SP_Lager.Children.Count = 0 Then
            TeBloNoData.Visibility = Visibility.Visible
        Else
            TeBloNoData.Visibility = Visibility.Collapsed
        End If
        TeBloTitle.Text = "Lagerbestände (" & SP_Lager.Children.Count & ")"

        lblLoading.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Storage names longer than 19 characters are cut to 19 characters plus "...". Rows group by
    ''' that name, colour, year and client, and HAVING keeps only lngActYear and lngActClientID.
    ''' </summary>
    Private Async Function GetSQLString(ByVal SQLConn As SqlConnection) As Task(Of SqlDataReader)
        Try
            Dim strSQL = "SELECT IIf(Len([tblLagerart].[Lagerart])>19,Left([tblLagerart].[Lagerart],19)+'...',[tblLagerart].[Lagerart]) AS LAGER, Sum(tblLagerMaterial.LagerMatPuffer) AS PUFFER, tblLagerart.Farbe, Sum(vw_LagerMaterialJahressummen.Restmeng) AS SummevonRestmeng
            FROM vw_LagerMaterialJahressummen INNER JOIN (tblLagerMaterial INNER JOIN tblLagerart ON (tblLagerMaterial.LagerID = tblLagerart.LagerArtID) AND (tblLagerMaterial.ClientID = tblLagerart.ClientID)) ON (vw_LagerMaterialJahressummen.LagerMatID = tblLagerMaterial.LagerMatID) AND (vw_LagerMaterialJahressummen.ClientID = tblLagerMaterial.ClientID)
            GROUP BY IIf(Len([tblLagerart].[Lagerart])>19,Left([tblLagerart].[Lagerart],19)+'...',[tblLagerart].[Lagerart]), tblLagerart.Farbe, vw_LagerMaterialJahressummen.Year, tblLagerart.ClientID
            HAVING (((vw_LagerMaterialJahressummen.Year)=@Year) AND ((tblLagerart.ClientID)=@ClientID))"

            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@Year", lngActYear)
                SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                ' The reader stays tied to SQLConn, which the caller owns and disposes after
                ' reading.
                Return SQLCmd.ExecuteReader()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Mod_Funktionen.DeleteWidget(lngWidgetID)
    End Sub
End Class
