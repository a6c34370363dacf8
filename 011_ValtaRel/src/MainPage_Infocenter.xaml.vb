' A WPF page showing a calendar of information entries. Page_Initialized loads month names and
' numbers for the active year, then SetMonthComplete draws a month, marks its days through Fill
' and lists the month's entries by day through SetMonthInfo. MarkActDate highlights one day and
' calls SetCalenderInfos, which lists that day's entries by module and then calls SetWeekInfo for
' the surrounding Monday-to-Sunday week. Every query joins the view with tblUserObjectAccess on
' the current user id, and every reader drops modules named in the pipe-separated
' "strHiddenCategories" page setting. DicMonthNumbers and IntActMonth link the month menu, the
' previous/next buttons and refresh.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports cyneren.base

Public Class MainPage_Infocenter

    ''' <summary>
    ''' Holds one row of the month query so that SetMonthInfo can group the rows by calendar day
    ''' before building the cards.
    ''' </summary>
    Private Class MonthInfoItem    'Private Klasse, die immer nur in diesem xaml.vb bekannt ist - wenn sie innerhalb des Namespace auftauchen soll, dann Public Class, dann ist das im Namespace sichtbar
        Public Property Modul As String
        Public Property Auftrag As String
        Public Property Termin As Date
    End Class

    ''' <summary>
    ''' Page state shared with the shared helpers. The boolNew and boolSaveAndNext flags and the
    ''' lstCheckChanges list control the save and abort handlers below.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(76) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    ''' <summary>
    ''' Table name that SaveWithoutLockScreen passes to SaveData.
    ''' </summary>
    Private strSaveTablename As String = "tbl?"

    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Set by SetCalenderInfos each time a day is shown. SetWeekInfo works out the week to display
    ''' from this value.
    ''' </summary>
    Public ActMarkDate As Date     'Markiertes Datum (rote Umrandung) merken
    ''' <summary>
    ''' German month name currently shown. It must be a key of DicMonthNumbers.
    ''' </summary>
    Public strActMonth As String
    ''' <summary>
    ''' Declared as String but holds the month number from DicMonthNumbers. MoveMonth and
    ''' btnRefresh_Click do arithmetic on it through implicit conversion.
    ''' </summary>
    Public IntActMonth As String
    Public ActTermin As String     'merkt sich den aktuellen Text eines TeBlo... FÜR "Sonstiges" 
    Private DicPageSettings As Dictionary(Of String, String)

    ''' <summary>
    ''' Maps month name to month number, filled once in Page_Initialized in ascending month order.
    ''' MoveMonth and btnRefresh_Click pick a key by its position (number minus 1), so they depend
    ''' on this insertion order and on all twelve months being present.
    ''' </summary>
    Private DicMonthNumbers As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Starts at 0. GetWeekOfYear never returns 0, so the first call to SetWeekInfo always builds
    ''' the week panel.
    ''' </summary>
    Private intOldKW As Integer    'Alte Kalenderwoche, die aktuell angezeigt wird (dient zum verhindern des doppelten Updates der Kalenderwoche)

#Region "Page-Events"
    ''' <summary>
    ''' The order of steps matters. The base page setup runs first, then the month table is loaded,
    ''' then the current month is built, and only then is today marked. MarkActDate looks for the
    ''' day borders that the month build creates.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Call PageLoadStartParameter(MainPagePropertys,
                                     txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, TabControl_More,
                                     btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True,
                                     Nothing, 0, DDB_Help, False)

        ' Returns one row per month of the active year, ordered by month number. Column 0 is the
        ' number and column 1 is the name.
        strSQL = "SELECT tblKalenderdetails.Month, tblKalenderdetails.MonthName
        FROM tblKalenderdetails
        WHERE (((tblKalenderdetails.KWYear)=@Year))
        GROUP BY tblKalenderdetails.Month, tblKalenderdetails.MonthName
        ORDER BY tblKalenderdetails.Month"
        Using MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using MyCommand As New Data.SqlClient.SqlCommand(strSQL, MyConnection)
                MyCommand.Parameters.AddWithValue("@Year", lngActYear)
                Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                    While MyReader.Read
                        ' The name is the key because menu headers and DDB_Month.Content carry
                        ' names. Add throws if two rows have the same month name.
                        DicMonthNumbers.Add(MyReader.GetValue(1), MyReader.GetValue(0))
                    End While
                End Using
            End Using
        End Using

        'Monatsname des aktuellen Monats holen
        Dim info As New CultureInfo("de-DE")
        ' Uses German names, for example month 3 gives "März". These names must match the
        ' MonthName column, or the lookup in SetMonthComplete fails.
        strActMonth = info.DateTimeFormat.GetMonthName(Now.Month)
        Call SetMonthComplete(strActMonth)

        ' Now() includes the time of day. This does not matter because MarkActDate compares only
        ' the short date strings.
        Call MarkActDate(Now())
        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    ''' <summary>
    ''' Loads the settings of the current module into DicPageSettings. The hidden-category filters
    ''' in Fill, SetCalenderInfos, SetWeekInfo and SetMonthInfo read this dictionary.
    ''' </summary>
    Public Sub SetPageSettings()
        'Settings aufrufen
        Dicpagesettings = LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub

    ''' <summary>
    ''' NewValue is a boxed Boolean. The visible-state helper runs only when the page becomes
    ''' visible, not when it is hidden.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' SubPage_Infocenter_Neu takes the marked day (ActMarkDate) for the new entry.
        MainPagePropertys.boolNew = True
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Infocenter/SubPage_Infocenter_Neu.xaml", True)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Await SaveWithoutLockScreen()
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when lstCheckChanges has pending entries. If the user declines,
    ''' the changes and the boolNew flag are kept.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            Dim Answer As Boolean = Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)
            If Not Answer Then
                Exit Sub
            End If
        End If

        ' After the changes are discarded, the page leaves new mode and the lock fields are hidden
        ' again.
        MainPagePropertys.lstCheckChanges.Clear()
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    ''' <summary>
    ''' SaveWithoutLockScreen sets boolSaveAndNext back to False only when validation passes. If the
    ''' flag is still True here, validation failed, so the flag is reset and the fields are left as
    ''' they are instead of being prepared for the next record.
    ''' </summary>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        If MainPagePropertys.boolSaveAndNext Then
            MainPagePropertys.boolSaveAndNext = False
            Exit Sub
        End If
        SetFields_ToNew(Me, False, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs CheckBeforeSave first. A non-empty result is a list of validation messages: it is shown
    ''' and nothing is saved. Otherwise the page state goes to SaveData, which returns the saved id.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        Dim strCheck As String = CheckBeforeSave(Me, False, True)
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
        Else
            ' The connection is closed and disposed in Finally, so it is released even when
            ' SaveData throws. The exception then still reaches the caller.
            Dim MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lngSavedID As Long
            Try
                lngSavedID = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, MyConnection, True)
            Finally
                MyConnection.Close()
                MyConnection.Dispose()
            End Try

            ' In save-and-next mode, lstCheckChanges is refilled with the lock fields returned by
            ' SetFields_NoticeLockFields, so those fields stay marked as changed for the next
            ' record. Otherwise the list is cleared.
            If MainPagePropertys.boolSaveAndNext Then
                Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For intCount As Integer = 0 To lstLockFields.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstLockFields(intCount))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            MainPagePropertys.boolNew = False
            ' A returned id of 0 or less is reported as not saved. The page has already left new
            ' mode at this point.
            If lngSavedID > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
            ' Resetting this flag tells btnSaveAndNext_Click that validation passed and the save
            ' was attempted.
            MainPagePropertys.boolSaveAndNext = False
        End If
    End Function

    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Infocenter/SubPage_Infocenter_Settings.xaml", True)
    End Sub

    ''' <summary>
    ''' Rebuilds the current month from its position. For example, IntActMonth 5 selects the key at
    ''' index 4, the fifth month name. SetMonthComplete shows and hides the mini loading overlay
    ''' itself as well.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        Call SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        Call SetMonthComplete(DicMonthNumbers.Keys(IntActMonth - 1))

        Call SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
    End Function

    Function GetDicPageSettings() As Dictionary(Of String, String)
        Return Me.DicPageSettings
    End Function

    ''' <summary>
    ''' Replacing the dictionary only affects later fill calls. Panels that are already built keep
    ''' their current filtering.
    ''' </summary>
    Public Function SetDicPageSettings(Dic As Dictionary(Of String, String))
        Me.DicPageSettings = Dic
    End Function


    Function GetDGFlexi() As DataGrid
    End Function


    ''' <summary>
    ''' The header of the clicked menu item is the month name. It is read late-bound from the
    ''' sender.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        Call SetMonthComplete(sender.header)
    End Sub

    ''' <summary>
    ''' Marks the calendar days that have entries. The month number comes from the text on
    ''' DDB_Month. Rows are read for the previous, current and next month of the active year, and
    ''' UC_Calendar.FillCalender is called once per remaining date and module.
    ''' </summary>
    Public Sub Fill()
        Try
            ' Spaces are removed before the lookup, so a name in the button content still matches
            ' its key in DicMonthNumbers when it carries spaces.
            Dim MonthName = Replace(Convert.ToString(DDB_Month.Content), " ", "")

            Dim monthNumber As Integer
            ' An unknown name gives 0, which the range check below turns into an early return with
            ' no marking.
            If Not DicMonthNumbers.TryGetValue(MonthName, monthNumber) Then
                monthNumber = 0
            End If

            If (monthNumber < 1) OrElse (monthNumber > 12) Then
                Return
            End If

            Dim hiddenCategories As HashSet(Of String) = GetHiddenCategories()

            ' Clamped at both ends. January gives months (1, 1, 2) and December gives (11, 12,
            ' 12). Neighbouring months in another year are not queried, because the year filter
            ' stays at lngActYear.
            Dim monthBefore As Integer = Math.Max(1, monthNumber - 1)
            Dim monthAfter As Integer = Math.Min(12, monthNumber + 1)

            Using MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using MyCommand As New SqlCommand("SELECT DISTINCT vw_Infocenter.Termin, vw_Infocenter.Modul, vw_Infocenter.Sort
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @ClientID
            AND vw_Infocenter.[Year] = @Year
            AND MONTH(vw_Infocenter.Termin) IN (@MonthBefore, @Month, @MonthAfter)
            AND tblUserObjectAccess.UserID = @UserID
            GROUP BY vw_Infocenter.Modul, vw_Infocenter.Sort, vw_Infocenter.Termin
            ORDER BY vw_Infocenter.Sort", MyConnection)

                    MyCommand.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                    MyCommand.Parameters.Add("@Year", SqlDbType.BigInt).Value = lngActYear
                    MyCommand.Parameters.Add("@MonthBefore", SqlDbType.Int).Value = monthBefore
                    MyCommand.Parameters.Add("@Month", SqlDbType.Int).Value = monthNumber
                    MyCommand.Parameters.Add("@MonthAfter", SqlDbType.Int).Value = monthAfter
                    MyCommand.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID

                    Using MyReader = MyCommand.ExecuteReader
                        While MyReader.Read
                            Dim infoDate As Date = MyReader("Termin")
                            Dim Modul As String = Convert.ToString(MyReader("Modul"))

                            ' GetHiddenCategories stores lower-case names, so the module name is
                            ' lower-cased before the lookup.
                            If hiddenCategories IsNot Nothing AndAlso hiddenCategories.Contains(Modul.ToLowerInvariant()) Then
                                Continue While
                            End If

                            Call UC_Calendar.FillCalender(infoDate, Modul)

                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Any failure, including a missing DicPageSettings, is shown in a message box. Days
            ' already marked stay marked, and the remaining rows are skipped.
            MsgBox(ex.Message, , "Infocenter")
        End Try
    End Sub

#End Region


    Public Function GetUC_Calendar() As UC_Calendar
        Return Me.UC_Calendar
    End Function

#Region "Detail-Daten eines Tages anzeigen"
    ''' <summary>
    ''' Shows the chosen day: its German weekday name and date, then one card per module listing
    ''' that day's entries. Then SetWeekInfo runs. ActMarkDate is updated here and is the source of
    ''' the date that SetWeekInfo uses.
    ''' </summary>
    Public Sub SetCalenderInfos(datDate As Date)

        Try
            Dim info As New CultureInfo("de-DE")
            TeBlo_AktDay.Text = info.DateTimeFormat.GetDayName(datDate.DayOfWeek) + ", "
            TeBlo_AktDate.Text = datDate.ToShortDateString

            ActMarkDate = datDate    'aktuellen Tag ausgeben für spätere Speicherung

            ' Removes the previous day's cards or placeholder before the new content is added.
            SP_DetailsOfDay.Children.Clear()

            ' This filter ignores case through OrdinalIgnoreCase, so here the module names are not
            ' lower-cased, unlike in Fill and SetMonthInfo.
            Dim hiddenCategories As HashSet(Of String) = Nothing
            If DicPageSettings.ContainsKey("strHiddenCategories") Then
                Dim rawHidden As String = Convert.ToString(DicPageSettings("strHiddenCategories"))
                If Not String.IsNullOrWhiteSpace(rawHidden) Then
                    hiddenCategories = New HashSet(Of String)(rawHidden.Split("|"c) _
                        .Where(Function(x) Not String.IsNullOrWhiteSpace(x)) _
                        .Select(Function(x) x.Trim()), StringComparer.OrdinalIgnoreCase)
                End If
            End If

            ' Keys ignore case, so rows whose module differs only in case are collected under the
            ' first spelling read.
            Dim dicModuleTermine As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            ' Keeps the modules in first-seen order, which follows the query's Sort, Modul
            ' ordering. The loop below renders from this list instead of enumerating the
            ' dictionary.
            Dim modules As New List(Of String)()

            Using MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using MyCommand As New SqlCommand("SELECT DISTINCT
                vw_Infocenter.Modul,
                vw_Infocenter.Auftrag,
                vw_Infocenter.Sort
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess
                ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @ClientID
              AND vw_Infocenter.[Year] = @Year
              AND vw_Infocenter.Termin >= @DateFrom
              AND vw_Infocenter.Termin < @DateTo
              AND tblUserObjectAccess.UserID = @UserID
            ORDER BY vw_Infocenter.Sort, vw_Infocenter.Modul, vw_Infocenter.Auftrag;", MyConnection)

                    MyCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    MyCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    ' Half-open day range. A day D picked at 14:30 queries from D 00:00 up to, but
                    ' not including, D+1 00:00, so entries at any time on D are included.
                    MyCommand.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = datDate.Date
                    MyCommand.Parameters.Add("@DateTo", SqlDbType.DateTime).Value = datDate.Date.AddDays(1)
                    MyCommand.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID

                    Using MyReader = MyCommand.ExecuteReader()
                        While MyReader.Read
                            Dim modul As String = Convert.ToString(MyReader("Modul"))
                            Dim auftrag As String = Convert.ToString(MyReader("Auftrag"))
                            If hiddenCategories IsNot Nothing AndAlso hiddenCategories.Contains(modul) Then
                                Continue While
                            End If

                            If Not dicModuleTermine.ContainsKey(modul) Then
                                dicModuleTermine.Add(modul, New List(Of String))
                                modules.Add(modul)
                            End If

                            dicModuleTermine(modul).Add(auftrag)
                        End While
                    End Using
                End Using
            End Using
            ' When every row was hidden or none was found, a centred placeholder is shown instead
            ' of cards.
            If dicModuleTermine.Count = 0 Then
                ShowNoAppointments()

            Else
                ' ShowNoAppointments centres the panel, so the top alignment is restored whenever
                ' cards are shown.
                SP_DetailsOfDay.VerticalAlignment = VerticalAlignment.Top

                For Each modul In modules
                    AddDetailGroup(modul, dicModuleTermine(modul))
                Next

            End If

            ' Runs after ActMarkDate has been updated. It rebuilds the week panel only if the new
            ' day falls in a different week.
            Call SetWeekInfo()

        Catch ex As Exception
            MsgBox(ex.Message, , "Infocenter")
        End Try

    End Sub


    ''' <summary>
    ''' Builds one card: a coloured dot for the module, a header such as "Sonstiges (3)" for three
    ''' entries, then one trimmed line per entry. Only entries of module "Sonstiges" get the
    ''' click-to-edit and hover handlers.
    ''' </summary>
    Private Sub AddDetailGroup(modul As String, details As List(Of String))
        ' FindResource throws if the colour key is not defined in reachable resources. The
        ' exception ends up in the catch of SetCalenderInfos.
        Dim drpEffect As New System.Windows.Media.Effects.DropShadowEffect With {.BlurRadius = 2.5, .Color = FindResource("Color_Default_Gray_Light1"), .RenderingBias = Effects.RenderingBias.Performance, .ShadowDepth = 0.0
        }

        Dim brd As New Border With {
            .CornerRadius = New CornerRadius(2.5),
            .Background = clsThememanager.White, .Margin = New Thickness(5),
            .Effect = drpEffect
            }

        Dim spMain As New StackPanel With {
            .Margin = New Thickness(2.5)
                    }

        Dim spModul As New StackPanel With {
            .Orientation = Orientation.Horizontal
            }

        Dim brdIR As New Border With {
            .Height = 10, .Width = 10, .CornerRadius = New CornerRadius(10),
            .Margin = New Thickness(2.5, 0, 2.5, 0), .Background = cyneren.base.Colors.GetColors_Infocenter(modul)
        }
        Dim TeBloModul As New TextBlock With {
            .Text = modul & " (" & details.Count & ")", .Padding = New Thickness(2.5),
            .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black
            }

        spModul.Children.Add(brdIR)
        spModul.Children.Add(TeBloModul)
        spMain.Children.Add(spModul)

        For Each detail As String In details
            Dim TeBloDetail As New TextBlock With {
                .Text = detail,
                .TextTrimming = TextTrimming.CharacterEllipsis,
                .Margin = New Thickness(2.5, 0, 2.5, 0),
                .FontSize = 13,
                .Foreground = clsThememanager.Default_SlateGray
                    }
            If modul = "Sonstiges" Then
                AddHandler TeBloDetail.MouseDown, AddressOf EditSonstiges
                AddHandler TeBloDetail.MouseEnter, AddressOf TeBloEdit_MouseEnter
                AddHandler TeBloDetail.MouseLeave, AddressOf TeBloEdit_MouseLeave
                TeBloDetail.ToolTip = "Klicken zum Bearbeiten"
            End If
            spMain.Children.Add(TeBloDetail)
        Next

        brd.Child = spMain

        Me.SP_DetailsOfDay.Children.Add(brd)
    End Sub

    ''' <summary>
    ''' Shows the "no entries" text and centres the day panel vertically. SetCalenderInfos sets it
    ''' back to top alignment when cards follow.
    ''' </summary>
    Private Sub ShowNoAppointments()
        Dim spNoInfos As New StackPanel
        Dim txtFirst As New TextBlock With {.Text = "Keine Termine gefunden", .FontSize = 16, .TextWrapping = TextWrapping.Wrap,
            .TextAlignment = TextAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.SemiBold}
        Dim txtSecond As New TextBlock With {.Text = "Zu dem gewählten Tag konnten leider keine Termine gefunden werden", .TextWrapping = TextWrapping.Wrap,
            .FontSize = 11, .Margin = New Thickness(15, 5, 15, 5), .TextAlignment = TextAlignment.Center,
            .Foreground = clsThememanager.Default_SlateGray_Subtitle, .FontWeight = FontWeights.SemiBold}

        spNoInfos.Children.Add(txtFirst)
        spNoInfos.Children.Add(txtSecond)

        Me.SP_DetailsOfDay.VerticalAlignment = VerticalAlignment.Center
        Me.SP_DetailsOfDay.Children.Add(spNoInfos)
    End Sub

    ''' <summary>
    ''' Lists the week around ActMarkDate as collapsed cards, one per day with entries. Rows come
    ''' ordered by day, and entries are buffered until the day changes. The buffered day is then
    ''' drawn as a card and the buffers restart with the current row. The last day is drawn after
    ''' the loop.
    ''' </summary>
    Public Sub SetWeekInfo()
        Try
            'Kalenderwochen-AdHoc-Detail-Info anzeigen
            Dim datAct As Date = ActMarkDate.Date
            ' Weeks start on Monday, and week 1 is the first week with at least four days in the
            ' year.
            Dim intActWeek As Integer = CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(datAct, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)

            'Datum von und bis errechnen
            If Me.intOldKW = intActWeek Then Exit Sub
            ' The week is stored before the query runs. If the query fails, calls for the same
            ' week still return early until a day in another week is chosen.
            Me.intOldKW = intActWeek

            ' DayOfWeek runs from Sunday = 0 to Saturday = 6, so Monday to Saturday already give 1
            ' to 6.
            Dim intDayOfWeek As Integer = datAct.DayOfWeek
            If intDayOfWeek = DayOfWeek.Sunday Then intDayOfWeek = 7   'Sonntag -> 0 -> 7

            ' Goes back to Monday. A Wednesday (3) gives date − 2. A Sunday, remapped to 7, gives
            ' date − 6. datTo is the following Sunday.
            Dim datFrom As Date = datAct.AddDays(1 - intDayOfWeek)
            Dim datTo As Date = datFrom.AddDays(6)
            TeBlo_AktWeek.Text = datFrom.ToShortDateString & " - " & datTo.ToShortDateString & " (KW " & intActWeek & ")"

            SP_DetailsOfWeek.Children.Clear()
            ' lstDates holds the entry texts (Auftrag) and lstModuls holds their modules. The two
            ' lists are parallel, with the same index for each entry.
            Dim expDate As Expander, spModuls As StackPanel, Tblo As TextBlock, lstDates As List(Of String) = Nothing
            Dim lstModuls As List(Of String) = Nothing, actModul As String = "", oldDate As Date = Nothing, drpEffect As System.Windows.Media.Effects.DropShadowEffect

            drpEffect = New System.Windows.Media.Effects.DropShadowEffect With {.BlurRadius = 2.5, .Color = clsThememanager.Color_BorderLine_GrayLight,
                .RenderingBias = Effects.RenderingBias.Performance, .ShadowDepth = 0.0
                }

            Dim lstHiddenCategories As String() = Nothing
            If DicPageSettings.ContainsKey("strHiddenCategories") Then
                Dim hiddenCategories As String = Convert.ToString(DicPageSettings("strHiddenCategories"))

                If Not String.IsNullOrWhiteSpace(hiddenCategories) Then
                    ' Names are lower-cased and trimmed to match the strModul.ToLower comparison
                    ' below. Empty pieces from "||" are dropped.
                    lstHiddenCategories = hiddenCategories.ToLower.Split("|"c).Select(Function(x) x.Trim()).Where(Function(x) x.Length > 0).ToArray()
                End If
            End If

            Dim strSQL As String = "SELECT DISTINCT
                vw_Infocenter.Modul,
                vw_Infocenter.Auftrag,
                vw_Infocenter.Sort,
                CAST(vw_Infocenter.Termin AS date) AS Termin
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess
                ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @ClientID
              AND vw_Infocenter.[Year] = @Year
              AND vw_Infocenter.Termin >= @DatVon
              AND vw_Infocenter.Termin < @DatBis
              AND tblUserObjectAccess.UserID = @UserID
            ORDER BY CAST(vw_Infocenter.Termin AS date), vw_Infocenter.Sort, vw_Infocenter.Modul, vw_Infocenter.Auftrag"
            Using MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using MyCommand As New SqlCommand(strSQL, MyConnection)
                    MyCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    MyCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    MyCommand.Parameters.Add("@DatVon", SqlDbType.DateTime).Value = datFrom.Date
                    ' Adding one day to Sunday makes the upper bound exclusive, so entries at any
                    ' time on Sunday are included.
                    MyCommand.Parameters.Add("@DatBis", SqlDbType.DateTime).Value = datTo.Date.AddDays(1)
                    MyCommand.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID
                    Using MyReader = MyCommand.ExecuteReader
                        While MyReader.Read

                            Dim strModul As String = Convert.ToString(MyReader("Modul"))
                            Dim strAuftrag As String = Convert.ToString(MyReader("Auftrag"))
                            ' The query casts Termin to date, so every row of one day compares
                            ' equal, whatever its time.
                            Dim datDate As Date = CType(MyReader("Termin"), Date).Date

                            If Not IsNothing(lstHiddenCategories) Then
                                If lstHiddenCategories.Contains(strModul.ToLower) Then Continue While
                            End If

                            ' oldDate = Nothing means no visible row has been handled yet. The
                            ' buffers are created only here, so lstDates stays Nothing when no row
                            ' survives the filter, and that selects the placeholder branch below.
                            If oldDate = Nothing Then
                                lstDates = New List(Of String)
                                lstModuls = New List(Of String)
                            End If

                            ' A new day after at least one earlier row: the buffered earlier day
                            ' is drawn, then the buffers restart with this row.
                            If oldDate <> datDate AndAlso oldDate <> Nothing Then
                                'altes Datum
                                If lstDates.Count > 0 Then
                                    'Bereits ein Eintrag vorhanden
                                    Dim brd As New Border With {
                                            .Background = clsThememanager.White, .BorderThickness = New Thickness(0),
                                            .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                            .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(5), .Effect = drpEffect
                                            }

                                    ' The header shows the day and its entry count. IsExpanded
                                    ' ends as False, so every day card starts collapsed.
                                    expDate = New Expander With {.Header = oldDate.ToShortDateString & " (" & lstDates.Count & ")", .IsExpanded = True, .Margin = New Thickness(5)}
                                    expDate.Style = FindResource("StatusGroupExpander")
                                    expDate.IsExpanded = False
                                    spModuls = New StackPanel With {.Margin = New Thickness(2.5)}

                                    actModul = ""
                                    For intCount As Integer = 0 To lstDates.Count - 1
                                        ' A bold module header is written whenever the module
                                        ' changes from the previous entry. Headers after the first
                                        ' get a top margin of 10 to separate the groups.
                                        If lstModuls(intCount) <> actModul OrElse Len(actModul) = 0 Then
                                            Tblo = New TextBlock With {.Text = lstModuls(intCount), .Foreground = clsThememanager.Default_Black, .Margin = New Thickness(2.5, 0, 0, 0), .FontSize = 13, .FontWeight = FontWeights.SemiBold}
                                            If Len(actModul) > 0 Then Tblo.Margin = New Thickness(2.5, 10, 0, 0)
                                            spModuls.Children.Add(Tblo)
                                        End If

                                        Dim sp As New StackPanel With {.Orientation = Orientation.Horizontal}
                                        Dim brdIR As New Border With {
                                                .Height = 10, .Width = 10, .CornerRadius = New CornerRadius(10),
                                                .Margin = New Thickness(2.5, 0, 2.5, 0),
                                                .Background = cyneren.base.Colors.GetColors_Infocenter(lstModuls(intCount))
                                            }
                                        Tblo = New TextBlock With {.Text = lstDates(intCount), .Margin = New Thickness(2.5, 0, 2.5, 0), .FontSize = 13, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.Normal}
                                        sp.Children.Add(brdIR)
                                        sp.Children.Add(Tblo)
                                        spModuls.Children.Add(sp)
                                        actModul = lstModuls(intCount)
                                    Next

                                    expDate.Content = spModuls

                                    brd.Child = expDate
                                    SP_DetailsOfWeek.Children.Add(brd)
                                End If

                                ' The buffers restart with the current row as the first entry of
                                ' the new day.
                                lstDates.Clear()
                                lstDates.Add(strAuftrag)
                                lstModuls.Clear()
                                lstModuls.Add(strModul)
                            Else
                                lstDates.Add(strAuftrag)
                                lstModuls.Add(strModul)
                            End If

                            oldDate = datDate
                        End While
                    End Using
                End Using
            End Using

            ' After the loop the last buffered day has not been drawn yet, so it is drawn here in
            ' the same way.
            If Not IsNothing(lstDates) Then
                If lstDates.Count > 0 Then
                    '...and now the last date
                    Dim brd As New Border With {.Background = clsThememanager.White,
                        .BorderThickness = New Thickness(0),
                        .BorderBrush = clsThememanager.BorderLine_GrayLight,
                        .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(5),
                        .Effect = drpEffect}

                    expDate = New Expander With {.Header = oldDate.ToShortDateString & " (" & lstDates.Count & ")", .IsExpanded = True, .Margin = New Thickness(5)}
                    expDate.Style = FindResource("StatusGroupExpander")
                    expDate.IsExpanded = False

                    spModuls = New StackPanel With {.Margin = New Thickness(2.5)}

                    actModul = ""
                    For intCount As Integer = 0 To lstDates.Count - 1
                        If lstModuls(intCount) <> actModul OrElse Len(actModul) = 0 Then
                            Tblo = New TextBlock With {.Text = lstModuls(intCount), .Foreground = clsThememanager.Default_Black, .Margin = New Thickness(2.5, 0, 0, 0), .FontSize = 13, .FontWeight = FontWeights.SemiBold}
                            If Len(actModul) > 0 Then Tblo.Margin = New Thickness(2.5, 10, 0, 0)
                            spModuls.Children.Add(Tblo)
                        End If

                        Dim sp As New StackPanel With {.Orientation = Orientation.Horizontal}
                        Dim brdIR As New Border With {.Height = 10, .Width = 10, .CornerRadius = New CornerRadius(10), .Margin = New Thickness(2.5, 0, 2.5, 0),
                            .Background = cyneren.base.Colors.GetColors_Infocenter(lstModuls(intCount))}
                        Tblo = New TextBlock With {.Text = lstDates(intCount), .Margin = New Thickness(2.5, 0, 2.5, 0), .FontSize = 13, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.Normal}
                        sp.Children.Add(brdIR)
                        sp.Children.Add(Tblo)
                        spModuls.Children.Add(sp)
                        actModul = lstModuls(intCount)
                    Next

                    expDate.Content = spModuls

                    brd.Child = expDate
                    SP_DetailsOfWeek.Children.Add(brd)
                End If

                SP_DetailsOfWeek.VerticalAlignment = VerticalAlignment.Top

            Else
                ' Reached only when no visible row was read for the week.
                Dim spNoInfos As New StackPanel
                Dim txtFirst As New TextBlock With {.Text = "Keine Termine gefunden", .FontSize = 16, .TextWrapping = TextWrapping.Wrap,
                    .TextAlignment = TextAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.SemiBold}
                Dim txtSecond As New TextBlock With {.Text = "Zu dem gewählten Tag konnten leider keine Termine gefunden werden", .TextWrapping = TextWrapping.Wrap,
                    .FontSize = 11, .Margin = New Thickness(15, 5, 15, 5), .TextAlignment = TextAlignment.Center,
                    .Foreground = clsThememanager.Default_SlateGray_Subtitle, .FontWeight = FontWeights.SemiBold}

                spNoInfos.Children.Add(txtFirst)
                spNoInfos.Children.Add(txtSecond)

                SP_DetailsOfWeek.VerticalAlignment = VerticalAlignment.Center
                SP_DetailsOfWeek.Children.Add(spNoInfos)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, , "Infocenter")
        End Try

    End Sub

    ''' <summary>
    ''' Lists every entry of month IntActMonth in the active year, grouped into one collapsed card
    ''' per calendar day in date order. Rows come ordered by Termin, so within a day the modules can
    ''' alternate, and AddDateGroup then starts a new header at each change.
    ''' </summary>
    Public Sub SetMonthInfo()
        Try
            ' The panel is cleared and set to top alignment first. The empty case below switches
            ' it back to centred.
            SP_DetailsOfMonth.Children.Clear()
            SP_DetailsOfMonth.VerticalAlignment = VerticalAlignment.Top
            Dim hiddenCategories As HashSet(Of String) = GetHiddenCategories()
            Dim items As New List(Of MonthInfoItem)()

            Using MyConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using MyCommand As New SqlCommand("SELECT DISTINCT vw_Infocenter.Modul, vw_Infocenter.Auftrag, vw_Infocenter.Sort, vw_Infocenter.Termin FROM vw_Infocenter INNER JOIN tblUserObjectAccess ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID WHERE MONTH(vw_Infocenter.Termin) = @Month AND vw_Infocenter.ClientID = @ClientID AND vw_Infocenter.[year] = @Year AND tblUserObjectAccess.UserID = @UserID GROUP BY vw_Infocenter.Modul, vw_Infocenter.Auftrag, vw_Infocenter.Sort, vw_Infocenter.Termin ORDER BY vw_Infocenter.Termin", MyConnection)
                    MyCommand.Parameters.Add("@Month", SqlDbType.Int).Value = IntActMonth
                    MyCommand.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                    MyCommand.Parameters.Add("@Year", SqlDbType.BigInt).Value = lngActYear
                    MyCommand.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID

                    Using MyReader = MyCommand.ExecuteReader
                        While MyReader.Read
                            Dim modulEntry As String = Convert.ToString(MyReader("Modul"))

                            If hiddenCategories IsNot Nothing AndAlso hiddenCategories.Contains(modulEntry.ToLowerInvariant()) Then
                                Continue While
                            End If

                            items.Add(New MonthInfoItem With {
                                .Modul = modulEntry,
                                .Auftrag = Convert.ToString(MyReader("Auftrag")),
                                .Termin = MyReader("Termin")
                            })
                        End While
                    End Using
                End Using
            End Using

            ' Nothing visible for the month: the placeholder is shown and no cards are built.
            If items.Count = 0 Then
                AddEmptyMonthInfo()
                Return
            End If

            ' Groups by day without time. Rows at 08:00 and 10:00 on D and one row on D+1 give two
            ' cards, "D (2)" and "D+1 (1)".
            For Each grouping In items.GroupBy(Function(x) x.Termin.Date).OrderBy(Function(x) x.Key)
                AddDateGroup(grouping.Key, grouping.ToList())
            Next

        Catch ex As Exception
            MsgBox(ex.Message, , "Infocenter")
        End Try
    End Sub

    ''' <summary>
    ''' Parses the pipe-separated setting into trimmed lower-case names, without empty ones. For
    ''' example, " Urlaub | |Sonstiges" gives {"urlaub", "sonstiges"}. Returns Nothing when the key
    ''' is missing or no name remains, so callers can skip filtering with one check.
    ''' </summary>
    Private Function GetHiddenCategories() As HashSet(Of String)
        If Not DicPageSettings.ContainsKey("strHiddenCategories") Then
            Return Nothing
        End If

        Dim hiddenCategories = Convert.ToString(DicPageSettings("strHiddenCategories")) _
            .Split("|"c) _
            .Select(Function(x) x.Trim().ToLowerInvariant()) _
            .Where(Function(x) x.Length > 0)

        Dim [set] = New HashSet(Of String)(hiddenCategories)
        If [set].Count = 0 Then
            Return Nothing
        End If

        Return [set]
    End Function

    ''' <summary>
    ''' Builds one collapsed card for a day: the header shows the date and its item count, and the
    ''' items are listed with a module header whenever the module changes.
    ''' </summary>
    Private Sub AddDateGroup(dat As Date, items As List(Of MonthInfoItem))
        Dim drpEffect As New System.Windows.Media.Effects.DropShadowEffect With {
            .BlurRadius = 2.5,
            .Color = clsThememanager.Color_BorderLine_GrayLight,
            .RenderingBias = Effects.RenderingBias.Performance,
            .ShadowDepth = 0.0
        }

        Dim brd As New Border With {.Background = clsThememanager.White,
                .BorderThickness = New Thickness(0),
                .BorderBrush = clsThememanager.BorderLine_GrayLight,
                .CornerRadius = New CornerRadius(2.5),
                .Margin = New Thickness(5),
                .Effect = drpEffect}

        Dim exp As New Expander With {
            .Header = dat.ToShortDateString & " (" & items.Count & ")",
            .IsExpanded = False,
            .Margin = New Thickness(5),
            .Style = FindResource("StatusGroupExpander")
        }

        Dim spModuls As New StackPanel With {.Margin = New Thickness(2.5)}

        ' Starts as Nothing, so the first header gets no top margin and later headers get a margin
        ' of 10.
        Dim actModul As String = Nothing
        For Each item In items
            If item.Modul <> actModul Then
                Dim tbloModul As New TextBlock With {
                    .Text = item.Modul,
                    .Foreground = clsThememanager.Default_Black,
                    .Margin = If(String.IsNullOrEmpty(actModul), New Thickness(2.5, 0, 0, 0), New Thickness(2.5, 10, 0, 0)),
                    .FontSize = 13,
                    .FontWeight = FontWeights.SemiBold
                }
                spModuls.Children.Add(tbloModul)
                actModul = item.Modul
            End If

            Dim sp As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim brdIR As New Border With {
                .Height = 10,
                .Width = 10,
                .CornerRadius = New CornerRadius(10),
                .Margin = New Thickness(2.5, 0, 2.5, 0),
                .Background = cyneren.base.Colors.GetColors_Infocenter(item.Modul)
            }
            Dim tblo As New TextBlock With {
                .Text = item.Auftrag,
                .Margin = New Thickness(2.5, 0, 2.5, 0),
                .FontSize = 13,
                .Foreground = clsThememanager.Default_SlateGray,
                .FontWeight = FontWeights.Normal
            }
            sp.Children.Add(brdIR)
            sp.Children.Add(tblo)
            spModuls.Children.Add(sp)
        Next

        exp.Content = spModuls
        brd.Child = exp
        SP_DetailsOfMonth.Children.Add(brd)
    End Sub

    Private Sub AddEmptyMonthInfo()
        Dim spNoInfos As New StackPanel
        Dim txtFirst As New TextBlock With {
            .Text = "Keine Termine gefunden",
            .FontSize = 16,
            .TextWrapping = TextWrapping.Wrap,
            .TextAlignment = TextAlignment.Center,
            .Foreground = clsThememanager.Default_SlateGray,
            .FontWeight = FontWeights.SemiBold
        }
        Dim txtSecond As New TextBlock With {
            .Text = "Zu dem gewählten Monat konnten leider keine Termine gefunden werden",
            .TextWrapping = TextWrapping.Wrap,
            .FontSize = 11,
            .Margin = New Thickness(15, 5, 15, 5),
            .TextAlignment = TextAlignment.Center,
            .Foreground = clsThememanager.Default_SlateGray_Subtitle,
            .FontWeight = FontWeights.SemiBold
        }

        spNoInfos.Children.Add(txtFirst)
        spNoInfos.Children.Add(txtSecond)

        Me.SP_DetailsOfMonth.VerticalAlignment = VerticalAlignment.Center
        Me.SP_DetailsOfMonth.Children.Add(spNoInfos)
    End Sub

    ''' <summary>
    ''' Hover styling for editable "Sonstiges" entries. MouseLeave restores the normal cursor,
    ''' weight and colour.
    ''' </summary>
    Private Sub TeBloEdit_MouseEnter(sender As Object, e As MouseEventArgs)
        Me.Cursor = Cursors.Hand

        Dim tblo As TextBlock = CType(sender, TextBlock)
        tblo.FontWeight = FontWeights.SemiBold
        tblo.Foreground = clsThememanager.Default_Blue
    End Sub

    Private Sub TeBloEdit_MouseLeave(sender As Object, e As MouseEventArgs)
        Me.Cursor = Nothing

        Dim tblo As TextBlock = CType(sender, TextBlock)
        tblo.FontWeight = FontWeights.Normal
        tblo.Foreground = clsThememanager.Default_SlateGray
    End Sub

    ''' <summary>
    ''' Remembers the clicked text and clears boolNew, then opens SubPage_Infocenter_Neu to edit that entry.
    ''' </summary>
    Private Sub EditSonstiges(sender As Object, e As RoutedEventArgs)
        ' The sender is always one of the "Sonstiges" entry TextBlocks, because AddDetailGroup
        ' attaches this handler only to those.
        Dim tblo As TextBlock = CType(sender, TextBlock)

        ActTermin = tblo.Text

        ' Setting boolNew to False means editing, as opposed to btnNew_Click, which opens the same
        ' subpage with boolNew set to True.
        MainPagePropertys.boolNew = False
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Infocenter/SubPage_Infocenter_Neu.xaml", True)
    End Sub

    Private Sub btnMonth_Previous_Click(sender As Object, e As RoutedEventArgs)
        Call MoveMonth(-1)
    End Sub

    Private Sub btnMonth_Next_Click(sender As Object, e As RoutedEventArgs)
        Call MoveMonth(1)
    End Sub

    ''' <summary>
    ''' Moves one month within the active year only. For example, 12 + 1 = 13 is ignored, while 3 −
    ''' 1 = 2 selects the key at index 1, the second month name.
    ''' </summary>
    Private Sub MoveMonth(Add As Integer)
        'Monat wechseln
        Dim intNewMonth As Integer = IntActMonth + Add
        If intNewMonth > 12 Or intNewMonth < 1 Then
        Else
            Call SetMonthComplete(DicMonthNumbers.Keys(intNewMonth - 1))
        End If
    End Sub

    ''' <summary>
    ''' The single place where a month is switched. It sets the button text and current month
    ''' fields, checks the matching menu item, rebuilds the calendar, then runs Fill and
    ''' SetMonthInfo. Fill reads the month back from DDB_Month.Content, so the content must be set
    ''' first.
    ''' </summary>
    Public Sub SetMonthComplete(Monthname As String)
        Call SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        DDB_Month.Content = Monthname
        strActMonth = Monthname
        ' Throws KeyNotFoundException for a name not loaded in Page_Initialized. This method has
        ' no catch.
        IntActMonth = DicMonthNumbers(strActMonth)
        TeBlo_AktMonth.Text = strActMonth
        TeBlo_AktYear.Text = lngActYear

        For intCount As Integer = 0 To Me.DDB_Month.Items.Count - 1
            ' Menu items are matched by header text through late binding. The matching item is
            ' checked and coloured blue, and all others are unchecked.
            If strActMonth = Me.DDB_Month.Items(intCount).header Then
                Me.DDB_Month.Items(intCount).IsChecked = True
                Me.DDB_Month.Items(intCount).Foreground = clsThememanager.Default_Blue
            Else
                Me.DDB_Month.Items(intCount).ischecked = False
                Me.DDB_Month.Items(intCount).Foreground = clsThememanager.Default_SlateGray
            End If
        Next

        ' The calendar is rebuilt before Fill, because Fill marks days through
        ' UC_Calendar.FillCalender.
        Call UC_Calendar.BuildCalender(strActMonth, lngActYear)
        Call Fill()
        Call SetMonthInfo()
        Call SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub

    ''' <summary>
    ''' Finds every Border on the page whose Tag equals the short date string of SearchDate. For a
    ''' match, all calendar day borders are reset, the match is highlighted and that day's details
    ''' are loaded. If no border matches, nothing changes.
    ''' </summary>
    Public Sub MarkActDate(SearchDate As Date)
        For Each MyChild As Object In Mod_Funktionen.FindLogicalChildren(Of System.Windows.Controls.Border)(Me)
            If MyChild.tag = SearchDate.ToShortDateString Then
                'Markierung löschen
                For intCount2 As Integer = 0 To Me.UC_Calendar.lstBorders.Count - 1
                    Me.UC_Calendar.lstBorders(intCount2).Background = clsThememanager.White
                    Me.UC_Calendar.lstBorders(intCount2).BorderThickness = New Thickness(0)
                Next

                MyChild.Background = clsThememanager.Default_Blue_Light3
                MyChild.BorderThickness = New Thickness(2)
                MyChild.borderbrush = clsThememanager.Default_Blue
                ' The Tag is a short date string. It is converted back to a Date for
                ' SetCalenderInfos, so it must parse in the current culture.
                SetCalenderInfos(MyChild.tag)
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Opens the own-note function for this page's database object.
    ''' </summary>
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        'Notizen
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    ''' <summary>
    ''' Fills the help dropdown with the own-note entries.
    ''' </summary>
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        'Help-Notes
        Call SetDDB_OwnNotes(sender)
    End Sub

End Class
