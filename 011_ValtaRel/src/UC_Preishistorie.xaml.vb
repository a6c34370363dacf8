' Shows the price history of one record as a stack of price entries and as a line chart, and asks
' for new prices and validity dates through input dialogs. SetPreishistorie picks one of four
' queries by the global object type, reads the rows ordered by start date, builds one list entry
' per row and feeds the prices of the last key group into the chart. The record ID it gets is kept
' in a field, so the Intern/Extern menu can reload with ID 0 and still show the same record. The
' newest row's price is also kept and offered as the default when a new price is added.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports LiveCharts
Imports LiveCharts.Wpf
Public Class UC_Preishistorie
    ''' <summary>
    ''' ID of the record shown. It is set only by a call to SetPreishistorie with an ID above 0, so
    ''' a call with 0 reloads the last record.
    ''' </summary>
    Dim lngRememberID As Long
    ''' <summary>
    ''' Rounded price of the last row read, which is the one with the latest start date. It is the
    ''' default text for a new price and keeps its old value if a reload returns no rows.
    ''' </summary>
    Dim dblActPreis As Double

    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub OpenPreisverwaltung_Click(sender As Object, e As RoutedEventArgs)
        ' Passes the current module and the page path of the validity management to
        ' SwitchLockScreen.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Gueltigkeiten.xaml", True)
    End Sub
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the clicked entry first. The header of any entry other than "Extern" selects the
        ' intern price column.
        CheckDDB(sender)
        Dim Preisart As String = "InternEPreis"
        If sender.header = "Extern" Then Preisart = "ExternEPreis"
        ' Passing 0 keeps lngRememberID, so only the price column changes for the same record.
        SetPreishistorie(0, Preisart)
    End Sub
    ''' <summary>
    ''' Checks and colours blue the menu entry whose header matches the clicked item, and greys out
    ''' the others. It also copies the header, plus a trailing space, into the button content.
    ''' Button_Click strips that space again for its dialog title.
    ''' </summary>
    Private Sub CheckDDB(Item As Object)
        For iColDDB As Integer = 0 To DDB_Preisart.Items.Count - 1
            ' Headers are read late-bound. An item that lacks these members throws, and the catch
            ' skips that item without stopping the loop.
            Try
                'Setzt DDB-Header
                If DDB_Preisart.Items(iColDDB).header = Item.header Then
                    DDB_Preisart.Items(iColDDB).ischecked = True
                    DDB_Preisart.Items(iColDDB).Foreground = clsThememanager.Default_Blue
                    DDB_Preisart.Content = Item.header & " "
                Else
                    DDB_Preisart.Items(iColDDB).ischecked = False
                    DDB_Preisart.Items(iColDDB).Foreground = clsThememanager.Default_SlateGray
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Preisart must name a price column ("InternEPreis" or "ExternEPreis"), because each row is
    ''' indexed by that name. Every query puts the record key in column 1 and the start and end of
    ''' validity in columns 4 and 5, which the reading loop depends on.
    ''' </summary>
    Public Async Sub SetPreishistorie(lngID As Long, Optional Preisart As String = "InternEPreis")
        'Setzt STP und Chart zurück
        If lngID > 0 Then lngRememberID = lngID
        ' Old series and entries are removed before the query runs, so a reload never shows rows
        ' from the record before it.
        Chart.Series.Clear()
        SP_Preishistorie.Children.Clear()
        Dim strSQLString As String = ""
        Dim strConnID As String = ""
        Dim strKennzeichen As String = ""
        Dim dblValues As New List(Of Double)
        Dim strZeitSpanne As New List(Of String)
        Dim ChartValues As New SeriesCollection
        Dim UCExceptions As New List(Of Object)
        Dim UC_TempVal As UC_ElementAssigned = Nothing
        Using ConnSTPPreisHistorie As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ''''''SQL_String je Objekt erstellen
            Select Case lngActDBObjectID
                ' The numeric IDs are placed straight into the SQL text as Long values. Only the
                ' string key in the last case needs its single quotes doubled to stay inside the
                ' literal.
                Case 9
                    strSQLString =
                                "SELECT tblEPreisHistorie.HistID, tblEPreisHistorie.PersNr, tblEPreisHistorie.InternEPreis, tblEPreisHistorie.ExternEPreis, tblEPreisHistorie.GueltigVon, tblEPreisHistorie.GueltigBis, tblEPreisHistorie.ProzZuschlag
                    FROM tblEPreisHistorie INNER JOIN vw_Personaldaten ON (vw_Personaldaten.ClientID = tblEPreisHistorie.ClientID) AND (tblEPreisHistorie.PersNr = vw_Personaldaten.PersNr)
                    WHERE (((vw_Personaldaten.PersID)=" & lngRememberID & ") AND ((vw_Personaldaten.ClientID)=" & lngActClientID & "))
                    ORDER BY tblEPreisHistorie.GueltigVon"
                Case 18
                    strSQLString = "SELECT tblEPreisHistorie.HistID, tblEPreisHistorie.Kennzeichen, tblEPreisHistorie.InternEPreis, tblEPreisHistorie.ExternEPreis, tblEPreisHistorie.GueltigVon, tblEPreisHistorie.GueltigBis, tblEPreisHistorie.ProzZuschlag
                    FROM tblEPreisHistorie INNER JOIN tblFahrzeugeundGeräte ON (tblFahrzeugeundGeräte.ClientID = tblEPreisHistorie.ClientID) AND (tblEPreisHistorie.Kennzeichen = tblFahrzeugeundGeräte.Kennzeichen)
                    WHERE (((tblFahrzeugeundGeräte.FuGID)=" & lngRememberID & ") AND ((tblFahrzeugeundGeräte.ClientID)=" & lngActClientID & "))
                    ORDER BY tblEPreisHistorie.GueltigVon"
                Case 21
                    strSQLString = "SELECT tblEPreisHistorie.HistID, tblEPreisHistorie.Material, tblEPreisHistorie.InternEPreis, tblEPreisHistorie.ExternEPreis, tblEPreisHistorie.GueltigVon, tblEPreisHistorie.GueltigBis, tblEPreisHistorie.ProzZuschlag
                    FROM tblEPreisHistorie INNER JOIN tblMaterial ON (tblMaterial.ClientID = tblEPreisHistorie.ClientID) AND (tblEPreisHistorie.Material = tblMaterial.Material)
                    WHERE (((tblMaterial.TBID)=" & lngRememberID & ") AND ((tblMaterial.ClientID)=" & lngActClientID & "))
                    ORDER BY tblEPreisHistorie.GueltigVon"
                Case Else
                    ' The default case looks up the record's key through GetValues.GetPersNr and
                    ' matches it against StrPK in vw_EPreise.
                    strSQLString = "SELECT vw_EPreise.ClientID, vw_EPreise.StrPK, vw_EPreise.InternEPreis,vw_EPreise.ExternEPreis, vw_EPreise.Gueltigvon, vw_EPreise.GueltigBis
                    FROM vw_EPreise
                    WHERE (((vw_EPreise.StrPK)='" & Replace(GetValues.GetPersNr(lngRememberID, ConnSTPPreisHistorie), "'", "''") & "') AND ((vw_EPreise.ClientID)=" & lngActClientID & "))
                    ORDER BY vw_EPreise.Gueltigvon"

            End Select

            ' The reader is fetched through Task.Run and awaited, so the UI thread stays free. The
            ' rest of this Async Sub resumes on the UI context, which lets it add controls.
            Using STPPreisHistorie As SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQLString, ConnSTPPreisHistorie, 0))

                'Je Historie-Objekt
                While STPPreisHistorie.Read
                    ' The first row starts the first group with its key from column 1.
                    If strKennzeichen = "" Then
                        strKennzeichen = STPPreisHistorie.GetValue(1)
                        strConnID = STPPreisHistorie.GetValue(1)
                    End If

                    ' Rows with the same key add one chart point. The first label of the list uses
                    ' the start date (column 4), and every later label uses the end date (column
                    ' 5). Example: rows (01.01–31.03, 10) and (01.04–30.06, 12) give the points 10
                    ' and 12 with the labels "01.01" and "30.06".
                    If STPPreisHistorie.GetValue(1) = strKennzeichen Then
                        strKennzeichen = STPPreisHistorie.GetValue(1)
                        strConnID = STPPreisHistorie.GetValue(1)
                        'Je Last-Modified-Element (Preis+Zeitraum) ein Punkt für den vorherigen Preis
                        dblValues.Add(STPPreisHistorie(Preisart))
                        If strZeitSpanne.Count = 0 Then
                            strZeitSpanne.Add(STPPreisHistorie.GetValue(4))
                        Else
                            strZeitSpanne.Add(STPPreisHistorie.GetValue(5))
                        End If

                    Else
                        Dim ItemValues As ChartValues(Of Double) = New ChartValues(Of Double)()
                        For icollegtableidx = 0 To dblValues.Count - 1
                            ItemValues.Add(dblValues.Item(icollegtableidx))
                        Next
                        ' When the key changes, the collected points and labels are discarded.
                        ' Only the last key group therefore reaches the chart, and its first label
                        ' is an end date.
                        dblValues.Clear()
                        strZeitSpanne.Clear()
                        strKennzeichen = STPPreisHistorie.GetValue(1)
                        strConnID = STPPreisHistorie.GetValue(1)
                        'Je Modified-Element (Preis+Zeitraum) ein Punkt für den vorherigen Preis
                        dblValues.Add(STPPreisHistorie(Preisart))
                        strZeitSpanne.Add(STPPreisHistorie.GetValue(5))
                    End If
                    'Je Preis-Zeitraum-Objekt ein Element für das Stackpanel:

                    ''' Preis und Gültigkeit ermitteln 
                    Dim UC_Temp As New UC_ElementAssigned With {
                        .UC_Title = Math.Round(STPPreisHistorie(Preisart), 2, MidpointRounding.AwayFromZero) & " €",
                        .UC_SubTitle = "Gültig von " & STPPreisHistorie.GetValue(4) & " - " & STPPreisHistorie.GetValue(5),
                        .Margin = New Thickness(0, 2.5, 0, 2.5),
                        .UC_IsEditDDBVisibility = Visibility.Collapsed,
                        .UC_ElementBackground = clsThememanager.Default_Red
                    }
                    ' Each new entry overwrites this variable, so after the loop it holds the
                    ' entry of the last row, which has the latest start date.
                    UC_TempVal = UC_Temp
                    With UC_TempVal.ObjDDB
                        .Items.Clear()
                        Dim DDB_Items As New MenuItem With {
                          .Header = "Preis anpassen",
                          .Template = FindResource("Template_DDBMenuItem"),
                          .Tag = Math.Round(STPPreisHistorie(Preisart), 2, MidpointRounding.AwayFromZero) & " €"
                      }
                        .Items.Add(DDB_Items)
                        AddHandler DDB_Items.Click, AddressOf MI_EditPreis_Click

                        Dim DDB_ItemsGültigkeit As New MenuItem With {
                            .Header = "Gültigkeit anpassen",
                            .Template = FindResource("Template_DDBMenuItem")
                           }
                        .Items.Add(DDB_ItemsGültigkeit)
                        AddHandler DDB_ItemsGültigkeit.Click, AddressOf MI_EditGültigkeit_Click
                    End With
                    UCExceptions.Add(UC_Temp)
                    dblActPreis = Math.Round(STPPreisHistorie(Preisart), 2, MidpointRounding.AwayFromZero)
                End While
            End Using
            With UCExceptions
                ' Only the newest entry turns green and shows its edit menu. All the others stay
                ' red with the menu collapsed. When no rows were read, nothing is changed.
                If Not IsNothing(UC_TempVal) Then
                    UC_TempVal.UC_ElementBackground = clsThememanager.Default_Green
                    UC_TempVal.UC_IsEditDDBVisibility = Visibility.Visible
                End If
            End With
        End Using

        ' Entries were collected oldest first, so adding them in reverse puts the newest price at
        ' the top of the panel.
        For icollegtableidx = UCExceptions.Count - 1 To 0 Step -1
            SP_Preishistorie.Children.Add(UCExceptions(icollegtableidx))
        Next

        ' Built from what is left in dblValues after the loop, which is the last key group. Its
        ' title is that group's key.
        Dim ItemValues2 As ChartValues(Of Double) = New ChartValues(Of Double)()
        For icollegtableidx = 0 To dblValues.Count - 1
            ItemValues2.Add(dblValues.Item(icollegtableidx))
        Next
        Dim lineSeries As New LineSeries With {
        .Title = strConnID,
        .DataLabels = True,
        .Values = ItemValues2,
        .Stroke = FindResource("Default_Blue_Light")
    }
        lineSeries.Fill = New SolidColorBrush With {
        .Color = FindResource("Color_Default_Blue_Light"),
        .Opacity = 0.15
    }
        Dim series = lineSeries
        ChartValues.Add(series)

        ' Y-axis labels are rounded to two places with a "€" appended, for example 3.456 becomes
        ' "3.46€".
        AxisY.LabelFormatter = Function(value) Math.Round(value, 2, MidpointRounding.AwayFromZero).ToString + "€"
        ' The labels match the chart points by index, one label per point of the last group.
        AxisX.Labels = strZeitSpanne
        Chart.Series = ChartValues
    End Sub
    Private Async Sub MI_EditPreis_Click(sender As Object, e As RoutedEventArgs)
        Dim controller As LoginDialogSettings
        Dim NewInputVal As String
        ' Removing "€" from the Tag text (for example "9.88 €") leaves the number, which is
        ' converted implicitly to Double under the current culture.
        Dim dblZuschlag As Double = Replace(sender.tag, "€", "")
        controller = New LoginDialogSettings With {
                  .AffirmativeButtonText = "Speichern",
                  .NegativeButtonText = "Abbrechen",
                  .AnimateHide = False,
                  .AnimateShow = False,
                  .DefaultText = dblZuschlag,
                  .NegativeButtonVisibility = Visibility.Visible
              }
        NewInputVal = Await DialogManager.ShowInputAsync(MainWindow_Global, "Preis anpassen", "Bitte tragen Sie hier den neuen €-Preis ein.", settings:=controller)

        ' A cancelled dialog returns Nothing. The VB string comparison treats Nothing and ""
        ' alike, so empty input also ends the handler.
        If NewInputVal = Nothing Then Exit Sub
        If IsNumeric(NewInputVal) = False Then
            Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf NewInputVal <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Der Wert muss > 0 sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If
    End Sub

    Private Async Sub MI_EditGültigkeit_Click(sender As Object, e As RoutedEventArgs)
        Dim controller As LoginDialogSettings
        Dim NewInputVal As String
        ' Converting the short date string back to Date drops the time of day, so the default text
        ' is today's date.
        Dim utcNow As Date = Now.ToShortDateString
        controller = New LoginDialogSettings With {
                  .AffirmativeButtonText = "Speichern",
                  .NegativeButtonText = "Abbrechen",
                  .AnimateHide = False,
                  .AnimateShow = False,
                  .DefaultText = utcNow,
                  .NegativeButtonVisibility = Visibility.Visible
              }
        NewInputVal = Await DialogManager.ShowInputAsync(MainWindow_Global, "Gültigkeit anpassen", "Bitte tragen Sie hier die neue Gültigkeit ein.", settings:=controller)

        If NewInputVal = Nothing Then Exit Sub
        If IsDate(NewInputVal) = False Then
            Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Datumsformat", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CDate(NewInputVal) < Now.ToShortDateString Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Das Datum muss > als das Heutige sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Adds a price in two steps: first the amount, with the current price as default, then the
    ''' date it takes effect from. Cancelling or failing either step ends the handler.
    ''' </summary>
    Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim controller As LoginDialogSettings
        Dim NewInputVal As String
        controller = New LoginDialogSettings With {
                 .AffirmativeButtonText = "Speichern",
                 .NegativeButtonText = "Abbrechen",
                 .AnimateHide = False,
                 .AnimateShow = False,
                 .DefaultText = dblActPreis,
                 .NegativeButtonVisibility = Visibility.Visible
        }
        ' The title names the chosen price type, taken from the button content without spaces, for
        ' example "Neuen Preis hinzufügen (Extern)".
        NewInputVal = Await DialogManager.ShowInputAsync(MainWindow_Global, "Neuen Preis hinzufügen (" _
                                                         & Replace(DDB_Preisart.Content, " ", "") _
                                                         & ")", "Bitte tragen Sie hier den neuen €-Preis ein.", settings:=controller)

        If NewInputVal = Nothing Then Exit Sub
        If IsNumeric(NewInputVal) = False Then
            Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf NewInputVal <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Der Wert muss > 0 sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If
        ' Second step, reached only after a valid positive price. It uses the same date default
        ' and checks as MI_EditGültigkeit_Click.
        Dim utcNow As Date = Now.ToShortDateString
        controller = New LoginDialogSettings With {
                  .AffirmativeButtonText = "Speichern",
                  .NegativeButtonText = "Abbrechen",
                  .AnimateHide = False,
                  .AnimateShow = False,
                  .DefaultText = utcNow,
                  .NegativeButtonVisibility = Visibility.Visible
              }
        NewInputVal = Await DialogManager.ShowInputAsync(MainWindow_Global, "Gültigkeit setzen", "Bitte tragen Sie hier ein, ab wann der neue Preis Gültigkeit sein soll.", settings:=controller)
        If NewInputVal = Nothing Then Exit Sub
        If IsDate(NewInputVal) = False Then
            Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Datumsformat", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf CDate(NewInputVal) < Now.ToShortDateString Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Das Datum muss > als das Heutige sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If
    End Sub
End Class
