' Code-behind for the personnel data page: it wires the page into the shared page framework, fills
' the lookup combo boxes, and reacts when a row is selected in the Flexi grid. Selecting a row
' loads its fields and restarts TimerSetData. When the timer fires, GoSetData queues the loaders
' for the side panels, such as vacation, overtime, absences, travel allowance, working time,
' specialities, media and favourite image. The time-recording fields are enabled or disabled from
' the transponder text and the selected logic. MainPagePropertys carries the current and previous
' record IDs and the edit flags that all handlers share.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base

Partial Public Class MainPage_Personaldaten
    Inherits Page

    ''' <summary>
    ''' Shared page state: area 1, source 4, and PersID as the key column read from the selected
    ''' grid row; ObjPage lets the framework reach back to this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(9) With {.lngSourceID = 4, .lngAreaID = 1, .strTableIDField = "PersID", .ObjPage = Me}
    ''' <summary>
    ''' Defers loading the side panels after a selection change; GoSetData stops it before doing the
    ''' work.
    ''' </summary>
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    Public strCheckBeforeSave As String = ""
    ''' <summary>
    ''' Starts False; no code here changes it.
    ''' </summary>
    Private boolUseRahmenarbeitszeit As Boolean = False
    ''' <summary>
    ''' Chooses the overtime series in SetStatistik_ÜStd: 1 = additions, 2 = deductions, 3 =
    ''' remainder.
    ''' </summary>
    Private ÜStdDDB As Integer = 1

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Runs once: framework startup, then binding of the shared controls and the timer, then the
    ''' search handler, then a first data load.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        ' Passes the shared grid, tab controls, toolbar buttons and TimerSetData, so the framework
        ' can drive selection and deferred loading for this page.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser,
                               Grid_Page, UC_Flexi, UC_Search.Content.children(0),
                               MTC, TabControl_More, btnClosePage,
                               btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData,
                               0, DDB_Help, True)
        ''Handler links up, weil User kann Daten von irgendwoher eingeben, d.h. Change_SelectionChange wird nicht ausgelöst
        AddHandler CType(UC_Search_Spezialitäten.Content.children(0), TextBox).TextChanged, AddressOf Search_Spezialitäten_TextChanged

        ''Generell werden die IDs in der Flexiüberischt mit Null gefüllt, dann wenn Kurzinfos erstellt wurden
        ''Übergabe Null, um dort zu setzen
        GoSetData(Nothing, Nothing)
        ' Updates the main window's loading indicator once the data loaders are queued.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
        SetAltersentwicklung()
    End Sub

    ''' <summary>
    ''' Either way SetPZE re-reads the combo box itself, so the enabled state follows the new
    ''' selection.
    ''' </summary>
    Public Sub PZE_Logik_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If sender.selectedindex = 1 Then
            SetPZE()
        Else
            SetPZE()
        End If
    End Sub

    ''' <summary>
    ''' The transponder text decides whether the time-recording fields may be edited at all; SetPZE
    ''' reads the text again itself.
    ''' </summary>
    Private Sub Transponder_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Len(sender.text) > 0 Then
            SetPZE()
        Else
            SetPZE()
        End If
    End Sub

    ''' <summary>
    ''' Empty or whitespace transponder: only the transponder box stays enabled and the break rule
    ''' is disabled. Otherwise the six time-recording boxes are enabled. The break rule is enabled
    ''' only when the logic index is 1. Example: transponder "123" with index 0 leaves Pausenregel
    ''' disabled. If the logic control is not a ComboBox, the index is Nothing, the comparisons are
    ''' not true, and Pausenregel is disabled.
    ''' </summary>
    Private Sub SetPZE()
        Dim transponder As String = TryCast(UC_Transponder.Content.Children(0), TextBox)?.Text
        Dim pzeLogik As ComboBox = TryCast(UC_PZELogik.Content.Children(0), ComboBox)
        Dim pzeLogikIndex As Integer? = pzeLogik?.SelectedIndex

        If String.IsNullOrWhiteSpace(transponder) Then
            UC_Transponder.IsEnabled = True
            UC_PZELogik.IsEnabled = False
            UC_KommtRundung.IsEnabled = False
            UC_GehtRundung.IsEnabled = False
            UC_KommtPuffer.IsEnabled = False
            UC_GehtPuffer.IsEnabled = False
            UC_PZEVerarbeitung.IsEnabled = False
            SetOtherFields(False)
        Else
            UC_Transponder.IsEnabled = True
            UC_PZELogik.IsEnabled = True
            UC_KommtRundung.IsEnabled = True
            UC_GehtRundung.IsEnabled = True
            UC_KommtPuffer.IsEnabled = True
            UC_GehtPuffer.IsEnabled = True
            UC_PZEVerarbeitung.IsEnabled = True

            If pzeLogikIndex = 1 Then
                SetAllFields(True)
            ElseIf pzeLogikIndex = 0 OrElse pzeLogikIndex = -1 Then
                SetOtherFields(False)
            Else
                SetOtherFields(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the transponder, the six time-recording boxes and the break rule together.
    ''' </summary>
    Private Sub SetAllFields(enabled As Boolean)
        UC_Transponder.IsEnabled = enabled
        UC_PZELogik.IsEnabled = enabled
        UC_KommtRundung.IsEnabled = enabled
        UC_GehtRundung.IsEnabled = enabled
        UC_KommtPuffer.IsEnabled = enabled
        UC_GehtPuffer.IsEnabled = enabled
        UC_PZEVerarbeitung.IsEnabled = enabled
        SetOtherFields(enabled)
    End Sub

    ''' <summary>
    ''' Only the break-rule box depends on the logic choice, separately from the other
    ''' time-recording fields.
    ''' </summary>
    Private Sub SetOtherFields(enabled As Boolean)
        UC_Pausenregel.IsEnabled = enabled
    End Sub

    ''' <summary>
    ''' Counts PersIDs in the current client and year whose Euro is 0 or NULL, or whose PersExtern
    ''' is 0 or NULL. Any one of the four conditions is enough.
    ''' </summary>
    Private Function Anz0er() As Long
        Dim strSQL As String = "SELECT Count(vw_Personaldaten.PersID) AS AnzahlvonPersID
        FROM vw_Personaldaten
        WHERE (((vw_Personaldaten.Year)=@Year) 
		AND ((vw_Personaldaten.ClientID)=@ClientID) 
		AND ((vw_Personaldaten.Euro)=0)) 
		OR (((vw_Personaldaten.Year)=@Year) 
		AND ((vw_Personaldaten.ClientID)=@ClientID) 
		AND ((vw_Personaldaten.Euro) Is Null)) 
		OR (((vw_Personaldaten.Year)=@Year) 
		AND ((vw_Personaldaten.ClientID)=@ClientID) 
		AND ((vw_Personaldaten.PersExtern)=0)) 
		OR (((vw_Personaldaten.Year)=@Year) 
		AND ((vw_Personaldaten.ClientID)=@ClientID) 
		AND ((vw_Personaldaten.PersExtern) Is Null))"
        ' Opens a separate connection with the current server credentials; the Using blocks close
        ' it even on the early Return.
        Using Conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Command As New SqlClient.SqlCommand(strSQL, Conn)
                Command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Command.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using Reader As SqlClient.SqlDataReader = Command.ExecuteReader
                    While Reader.Read
                        ' COUNT always yields one row, so the first Read returns the count,
                        ' converted to Long.
                        Return Reader("AnzahlvonPersID")
                    End While
                End Using
            End Using
        End Using
        ' Reached only if the reader yields no row.
        Return 0
    End Function

    ''' <summary>
    ''' Case-insensitive substring filter over the speciality elements. An element stays visible if
    ''' the text occurs in its title or its subtitle. An empty search text matches any non-empty
    ''' title, so clearing the box shows those elements again.
    ''' </summary>
    Private Overloads Sub Search_Spezialitäten_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not IsNothing(sender) Then
            For Each Ucx As UC_ElementAssigned In SP_Spezialitäten.Children
                If InStr(Ucx.UC_Title.ToLower, sender.Text.ToLower) > 0 _
                    Or InStr(Ucx.UC_SubTitle.ToLower, sender.Text.ToLower) > 0 Then
                    ''Findet den Text im Titel oder SubTitle
                    Ucx.Visibility = Visibility.Visible
                Else
                    Ucx.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the saved layout settings for the active module.
    ''' </summary>
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' Fills every lookup list through the caller's connection; each list shows one column and
    ''' stores another as its value.
    ''' </summary>
    Public Sub SetComboboxen(ByVal SQLConn As SqlClient.SqlConnection)
        Dim strSQL As String = ""

        SetComboSource_Betriebszweige(UC_BetriebsID.Content.children(0),
                                     "NameVorname|Text", "NameVorname", "BetriebsID", lngActClientID, SQLConn)

        SetComboSource_Personalkolonne(UC_KolID.Content.children(0),
                                       "Kolonne|Text", "Kolonne", "KolID", lngActClientID, SQLConn)

        SetComboSource_Personengruppe(UC_Personengruppe.Content.children(0),
                                       "Personengruppe|Text", "Personengruppe", "Personengruppe", SQLConn)

        SetComboSource_Kostenstellen(UC_VerwKostenstID.Content.children(0),
                                      "KST|Text", "KST", "VerwKostenstID", lngActClientID, SQLConn,
                                      lngActYear)


        SetComboSource_FahrzeugeUndGeräte(UC_Kennzeichen.Content.children(0),
                              "Kennzeichen|Text", "Kennzeichen", "Kennzeichen", lngActClientID, SQLConn,
                              lngActYear)


        ' Technical areas of the current client, in code order, showing the description and
        ' storing VerwFachberID.
        Dim comboBox As ComboBox = CType(UC_VerwFachberID.Content.children(0), ComboBox)
        strSQL = "SELECT tblVerwFachbereiche.VerwFachberID, tblVerwFachbereiche.VerwFachberBeschreib" &
                " FROM dbo.tblVerwFachbereiche" &
                " WHERE tblVerwFachbereiche.ClientID = " & lngActClientID &
                " ORDER BY tblVerwFachbereiche.VerwFachberCode"
        SetComboSource(comboBox, strSQL, "VerwFachberBeschreib|Text", "VerwFachberBeschreib", "VerwFachberID", SQLConn)

        Dim comboBox1 As ComboBox = CType(UC_ModellID.Content.children(0), ComboBox)
        ' Builds the label from start, end and hours; for example von 07:00, bis 15:30, Std 8
        ' gives "07:00 - 15:30 = 8 Std.".
        strSQL = "SELECT tblArbeitszeit.ID, " &
            "Format(tblArbeitszeit.von,'HH:mm') + ' - ' + FORMAT(tblArbeitszeit.bis ,'HH:mm') + ' = ' + CAST(tblArbeitszeit.Std AS NVARCHAR(10)) + ' Std.' AS Val" &
             " FROM dbo.tblArbeitszeit" &
             " WHERE tblArbeitszeit.ClientID = " & lngActClientID &
             ""
        SetComboSource(comboBox1, strSQL, "Val|Text", "Val", "ID", SQLConn)

        Dim comboBox2 As ComboBox = CType(UC_LohngruppeZuschlagsrelevant.Content.children(0), ComboBox)
        ' GROUP BY with HAVING yields each non-null wage group once for the current client and
        ' year.
        strSQL = "SELECT tblLohnzuschläge.Lohngruppe FROM tblLohnzuschläge WHERE" &
            " (((tblLohnzuschläge.ClientID) = " & lngActClientID & ") AND ((tblLohnzuschläge.Year) = " & lngActYear & "))" &
            " GROUP BY tblLohnzuschläge.Lohngruppe HAVING (((tblLohnzuschläge.Lohngruppe) IS NOT NULL));"
        SetComboSource(comboBox2, strSQL, "Lohngruppe|Text", "Lohngruppe", "Lohngruppe", SQLConn)

        Dim comboBox3 As ComboBox = CType(UC_NTUser.Content.children(0), ComboBox)
        ' Users with access to this client, not deleted and with LastYear equal to the current
        ' year; GROUP BY removes duplicate NTUser values.
        strSQL = "SELECT tblUser.NTUser" &
            " FROM dbo.tblUser" &
            " INNER JOIN dbo.tblUserClientAccess ON tblUserClientAccess.UserID = tblUser.UserID" &
            " WHERE tblUserClientAccess.ClientID = " & lngActClientID & " AND tblUser.isDeleted = 0 AND tblUser.LastYear=" & lngActYear &
            " GROUP BY tblUser.NTUser" &
            " ORDER BY tblUser.NTUser"
        SetComboSource(comboBox3, strSQL, "NTUser|Text", "NTUser", "NTUser", SQLConn)
        ' Removing the handler first means repeated calls to SetComboboxen never attach it twice.
        RemoveHandler comboBox3.SelectionChanged, AddressOf UC_NTUser_SelectionChanged
        AddHandler comboBox3.SelectionChanged, AddressOf UC_NTUser_SelectionChanged


        ' Each of the following time-recording lists reads tblPZE_Einstellungen filtered by
        ' PZE_Kategorie. Each shows PZE_Wert_Erläuterung and stores PZE_Buch_Wert.
        Dim comboBoxPZELogi As ComboBox = UC_PZELogik.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='PZELogik'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxPZELogi, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)

        Dim comboBoxPausenreg As ComboBox = UC_Pausenregel.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='PausenRegel'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxPausenreg, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)


        Dim comboBoxPZEVerarbeitung As ComboBox = UC_PZEVerarbeitung.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='PZEVerarbeitung' " &
             " ORDER BY PZE_Wert_Erläuterung "
        SetComboSource(comboBoxPZEVerarbeitung, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)

        Dim comboBoxGehtPuffer As ComboBox = UC_GehtPuffer.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='GehtPuffer'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxGehtPuffer, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)

        Dim comboBoxKommtPuffer As ComboBox = UC_KommtPuffer.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='KommtPuffer'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxKommtPuffer, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)


        Dim comboBoxGehtRundung As ComboBox = UC_GehtRundung.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='GehtRundung'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxGehtRundung, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)

        Dim comboBoxKommtRundung As ComboBox = UC_KommtRundung.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='KommtRundung'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxKommtRundung, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)

        Dim comboBoxLohn As ComboBox = UC_Lohnverarbeitung.Content.children(0)
        strSQL = "SELECT *" &
             " FROM tblPZE_Einstellungen" &
             " WHERE PZE_Kategorie='Lohnverarbeitung'" &
             " ORDER BY PZE_Wert_Erläuterung"
        SetComboSource(comboBoxLohn, strSQL, "PZE_Wert_Erläuterung|Text", "PZE_Wert_Erläuterung", "PZE_Buch_Wert", SQLConn)
    End Sub

    ''' <summary>
    ''' Acts only when the page becomes visible, not when it is hidden.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then PageVisibleChange_ToVisible(MainPagePropertys)
    End Sub

    ''' <summary>
    ''' Copies only when no unsaved changes are pending. The form is first reset as a new record,
    ''' then filled from the record that is still in lngActID. boolCopy marks the result as a copy.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub

    ''' <summary>
    ''' The visibility check also guards calls from CopyFlexiRow, which do nothing while the New
    ''' button is hidden.
    ''' </summary>
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If Not btnNew.Visibility = Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, UC_Vorname.Content.children(0), MTC, MainPagePropertys.DGFlexi)
            ' New records default to the person group "Personal".
            DirectCast(UC_Personengruppe.Content.children(0), ComboBox).SelectedValue = "Personal"
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    ''' <summary>
    ''' boolAllowChanges is True only while the handler runs, so field updates made here count as
    ''' loading, not as user edits.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True
        ' While the framework blocks selection changes, neither fields nor timer are touched.
        If Not MainPagePropertys.boolDontAllowSelectionChange Then
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' Takes the ID from the row column named by strTableIDField (PersID) and keeps a
                ' copy as the old ID for later comparison.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

                ' strActID holds the personnel number read from the filled field; the statistics
                ' query filters on it.
                MainPagePropertys.strActID = UC_PersNr.Content.children(0).text
                MainPagePropertys.strOldID = MainPagePropertys.strActID
            End If

            ' Restarts the timer so that fast scrolling through rows leads to one GoSetData call
            ' after the selection settles.
            SetPagePrecedureTimer(TimerSetData)
        End If

        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Also called directly with Nothing from Page_Initialized. Stopping the timer makes one
    ''' selection cause one load.
    ''' </summary>
    Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        ''Wichtig, weil Trigger auf Search_Controls
        UC_Search_Spezialitäten.Content.children(0).text = ""
        '''Richte Dispatcher ein, um asynchrone Prozesse zu ermöglichen

        Me.Dispatcher.InvokeAsync(Sub()
                                      SetUrlaub()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetUeberstunden()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetFehlzeiten()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetFehlzeitenentwicklung()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetWegegeld()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      CheckArbeitszeit()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      CheckRahmenArbeitszeit()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetSpezialitäten()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      ' Looks up media by area and the personnel number currently
                                      ' in the PersNr field.
                                      UC_Media.SearchMedia(MainPagePropertys.lngAreaID, 0, UC_PersNr.Content.children(0).text,
                                       TabControl_More, False, True, True)

                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      CheckFavImage()
                                  End Sub)
    End Sub
    ''' <summary>
    ''' Shows the favourite image for this page's area and the current personnel number.
    ''' </summary>
    Private Sub CheckFavImage()
        UC_FavPic.SetImage(0, MainPagePropertys.lngAreaID, UC_PersNr.Content.children(0).text, Nothing)
    End Sub

#Region "Statistiken"


    ''Überstunden

    Private Sub SetStatistik_ÜStd()
        ' Only ÜStdDDB values 1 to 3 set the column, the query and the colour. For example, 2
        ' selects ÜStdAbgang in red.
        Dim strValueField As String = ""
        Dim FarbeAlt As Color

        Select Case ÜStdDDB
            Case 1
                strValueField = "ÜStdZugang"
                ' Month numbers become names through DATEFROMPARTS(year, month, 1), so month 3
                ' appears as the server's name for March. Apostrophes in the personnel number are
                ' doubled, so A'1 is sent as 'A''1'.
                strSQL = "SELECT DATENAME(MONTH, DATEFROMPARTS(" & lngActYear & ", vw_Salden_Monatsstand.Month, 1)) AS MonthName, vw_Salden_Monatsstand." & strValueField & "
                FROM vw_Salden_Monatsstand
                WHERE vw_Salden_Monatsstand.PersNr = '" & Replace(MainPagePropertys.strActID, "'", "''") & "' AND vw_Salden_Monatsstand.ClientID = " & lngActClientID & " AND vw_Salden_Monatsstand.Year = " & lngActYear & ""
                FarbeAlt = clsThememanager.Color_Default_Blue_Light
            Case 2
                strValueField = "ÜStdAbgang"
                strSQL = "SELECT DATENAME(MONTH, DATEFROMPARTS(" & lngActYear & ", vw_Salden_Monatsstand.Month, 1)) AS MonthName, vw_Salden_Monatsstand." & strValueField & "
                FROM vw_Salden_Monatsstand
                WHERE vw_Salden_Monatsstand.PersNr = '" & Replace(MainPagePropertys.strActID, "'", "''") & "' AND vw_Salden_Monatsstand.ClientID = " & lngActClientID & " AND vw_Salden_Monatsstand.Year = " & lngActYear & ""
                FarbeAlt = clsThememanager.Color_Default_Red
            Case 3
                strValueField = "ÜStdRest"
                strSQL = "SELECT DATENAME(MONTH, DATEFROMPARTS(" & lngActYear & ", vw_Salden_Monatsstand.Month, 1)) AS MonthName, vw_Salden_Monatsstand." & strValueField & "
                FROM vw_Salden_Monatsstand
                WHERE vw_Salden_Monatsstand.PersNr = '" & Replace(MainPagePropertys.strActID, "'", "''") & "' AND vw_Salden_Monatsstand.ClientID = " & lngActClientID & " AND vw_Salden_Monatsstand.Year = " & lngActYear & ""
                FarbeAlt = clsThememanager.Color_Default_Blue_Light
        End Select
        ' Draws the chart with month names as labels and the chosen column as values, with the
        ' unit " Std" and 2 decimals.
        UC_Statistik_Überstunden.SetStatistik(strSQL, "MonthName", "MonthName", strValueField, 1, " Std", 2, False, FarbeAlt)
    End Sub

#End Region

End Class
