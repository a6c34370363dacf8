' Records resources handed out of stock (material, vehicles/devices by Kennzeichen, or articles)
' as rows of tblFreieLagerausgabe, with a grid of existing rows and an input form beside it.
' Selecting a grid row loads it into the form: SetRessource first resets the fields for the row's
' category, SetFields then fills them, and SetBlocked locks rows already billed. Handlers on the
' quantity, price, material, vehicle and order inputs fill in the unit, unit price, total and
' recipient. Saving goes through SaveWithoutLockScreen, which writes with SaveData and then
' recalculates material stock. Deleting and the cost statement act on all selected grid rows.
' MainPagePropertys.boolAllowChanges is True only while a grid row is being loaded, and the order
' and vehicle handlers do nothing while it is set, so loaded values are not overwritten.
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports cyneren.base.GetValues
Imports cyneren.base.SetValues
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Windows.Markup

Public Class MainPage_Ressourcenmanager2
    ''' <summary>
    ''' Shared page state used by the helper routines: lngActID is read from the strTableIDField
    ''' column of the selected grid row, and DGFlexi is the grid the page reads its selection from.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(106) With {.lngSourceID = 35, .lngAreaID = 0, .strTableIDField = "FreieLagerID", .ObjPage = Me}
    Private strModulNavigationForNew As String = "/ValtaRel;component/Module/Ressourcenmanager/SubPage_Ressourcenmanager_Neu.xaml"

    ' Mod_Lockscreen
    Public boolShowLockScreen As Boolean = False

    ''' <summary>
    ''' Target table passed to SaveData; deletes and the statistics query name the same table
    ''' directly.
    ''' </summary>
    Private strSaveTablename As String = "tblFreieLagerausgabe"
    Private TimerSetData As DispatcherTimer = New DispatcherTimer() With {.Tag = "Start"}
    ''' <summary>
    ''' Result of the last save attempt, read by btnSaveAndNext_Click: empty after a successful
    ''' save, otherwise the validation text or "save_abort".
    ''' </summary>
    Private strCheckBeforeSave As String = ""

    Public datDate As Date
    Public strPersID As String
    Public lngKundennummer As Long
    Private rowValues As IEnumerable
    ''' <summary>
    ''' True when the shown record's Abgerechnet value is anything other than "Nein"; set only on
    ''' grid selection and reset by btnNew_Click.
    ''' </summary>
    Private boolBlocked As Boolean
    ''' <summary>
    ''' Suppresses the missing-date warning in TBMenge_TextChanged while save-and-next clears the
    ''' form.
    ''' </summary>
    Private boolDontCheckMaterialMenge As Boolean

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Each UC_ wrapper holds its real input control as the first child of its content, so the
        ' combo boxes and text boxes are fetched that way throughout the page.
        Dim combo As ComboBox = UC_Material.Content.children(0)
        Dim combo2 As ComboBox = UC_Artikel.Content.children(0)
        Dim combo3 As ComboBox = UC_Kennzeichen.Content.children(0)

        ' State after starting Page
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)

        ' Startwerte für Status setzen
        SetStatistik()

        ' Handlers are attached in code because the inner controls only exist inside the wrappers.
        AddHandler combo.SelectionChanged, AddressOf cboMaterial_SelectionChanged
        AddHandler combo3.SelectionChanged, AddressOf cboKennzeichen_SelectionChanged
        AddHandler combo2.SelectionChanged, AddressOf cboArtikel_SelectionChanged

        ' A mouse press on the resource chooser is routed to SetDDBToNew, which opens the help
        ' dropdown when the chooser has no items yet.
        AddHandler UC_ChooseRessource.PreviewMouseDown, AddressOf SetDDBToNew

        'Mengen- und Bestellfeld Zahl Validierung
        Dim combo4 As ComboBox = UC_AuftragserinnID.Content.children(0)
        AddHandler combo4.SelectionChanged, AddressOf cboAuftrag_SelectionChanged

        Dim tb As TextBox = UC_Menge.Content.children(0)
        Dim tb2 As TextBox = UC_EPreis.Content.children(0)
        AddHandler tb.TextChanged, AddressOf TBMenge_TextChanged
        AddHandler tb2.TextChanged, AddressOf TBEPreis_TextChanged


        ' With an empty grid no selection handler runs, so the form is put into the "choose a
        ' resource" state and the storage list is built for an empty material here.
        If MainPagePropertys.DGFlexi.Items.Count = 0 Then
            SetRessource("")
            SetMateriallager()
        End If

        ' Hides the loading overlay once the page has been set up.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
        'Source, ValueProperty, DisplayMemberPath, SelectedValuePath, Value für _ 
        'vorselektierung, Client-ID, ob Alles/Beide anzeigen, SQL-Verbindung, Gültigkeitsdatum
        'Prüfungsdatum, Spälte für SicherheitsDate

        SetComboSource_Kunden(UC_Empfänger.Content.children(0), "Name|Text", "Name", "Kundennummer", lngActClientID, SQLConn)
        ' Issuer list is filled from personnel, with both date parameters given as Date.MinValue.
        SetComboSource_Personaldaten(UC_Herausgeber.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn, "Personal", Date.MinValue, Date.MinValue)
        SetComboSource_Aufträge_Ressourcenmanager(UC_AuftragserinnID.Content.children(0), "Kombo|Text", "Kombo", "AuftragsErinnID", lngActClientID, SQLConn)

        ' Material and Artikel are filled from the same material source, so both lists offer the
        ' same items; the vehicle list is limited to the current year.
        SetComboSource_Material(UC_Material.Content.children(0), "Kombo|Text", "Kombo", "Material", lngActClientID, SQLConn, lngActYear)
        SetComboSource_FahrzeugeUndGeräte(UC_Kennzeichen.Content.children(0), "Kennzeichen|Text", "Kennzeichen", "Kennzeichen", lngActClientID, SQLConn, lngActYear)
        SetComboSource_Material(UC_Artikel.Content.children(0), "Kombo|Text", "Kombo", "Material", lngActClientID, SQLConn, lngActYear)
    End Sub

    Public Sub SetLastID(SQLConn As SqlConnection)
        ' Takes the highest order ID in tblAuftragserinnerung and preselects it in the order combo
        ' box.
        Dim lngID As Long = GetSingleIntFromSQL("SELECT Max(tblAuftragserinnerung.AuftragsErinnID) AS MaxvonAuftragsErinnID FROM tblAuftragserinnerung", SQLConn, 0)
        UC_AuftragserinnID.Content.children(0).selectedvalue = lngID
    End Sub


    ''' <summary>
    ''' Total = quantity × unit price, e.g. Menge 3 and EPreis 2.5 give 7.5. If either text cannot
    ''' be converted, the exception is swallowed and the total keeps its old value.
    ''' </summary>
    Private Sub SetGesamtpreis()
        Try
            Dim Menge As Double = Nz(UC_Menge.Content.children(0).text, 0)
            Dim EPreis As Double = Nz(UC_EPreis.Content.children(0).text, 0)

            UC_Gesamt.Content.children(0).text = Menge * EPreis
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On a new material the unit is looked up from tblMaterial for the current client, and the
    ''' quantity is cleared.
    ''' </summary>
    Private Sub cboMaterial_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim mat As String

        ' Clears the error marks left by a previous failed validation.
        ResetFieldsForErrors(Me)

        ' Single quotes in the material value are doubled so that the value stays inside the SQL
        ' string literal.
        mat = "SELECT Einheit FROM dbo.tblMaterial WHERE ClientID = " & lngActClientID & " AND Material = '" & Replace(UC_Material.Content.children(0).selectedvalue & "", "'", "''") & "'"

        UC_Einheit.Content.children(0).text = GetMatEinheit(mat)
        ' TextChanged only fires when the text actually changes, so setting "1" first makes sure
        ' that clearing the box runs TBMenge_TextChanged, and with it the price and total update,
        ' even if the box was already empty.
        UC_Menge.Content.children(0).text = 1
        UC_Menge.Content.children(0).text = ""

    End Sub

    Private Function GetMatEinheit(Source As String) As String
        Dim Einheit As String
        ' Each lookup opens its own new connection through MakeNewSQLConnection.
        Einheit = GetSingleStringFromSQL(Source, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)
        Return Einheit
    End Function

    Private Function GetMatEPreis(Material As String, Datum As Date, Menge As Double) As Double
        Dim SQLString As String

        ' The quantity is formatted with the invariant culture, so 2,5 entered under a German
        ' culture is sent as 2.5. The date goes through FormatDateToSQLDate.
        SQLString = "EXECUTE [dbo].[MaterialAbgang] @strMaterial = '" & Replace(Material, "'", "''") & "',
        @strHerkunft = 'Freie_Lagerausgabe',
        @dateDatum = '" & FormatDateToSQLDate(Datum) & "',
        @intClientID = " & lngActClientID & ",
        @dblBuchMenge = " & Menge.ToString(Globalization.CultureInfo.InvariantCulture) & ",
        @nurPreisErmittlung = 1,
        @intUserID = " & lngActUserID & ",
        @intBuchPK = 0,
        @dblaktEPreis = 0"


        Dim EPreis As Double = Nz(GetSingleStringFromSQL(SQLString, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0), 0)

        Return EPreis

    End Function

    ''' <summary>
    ''' Articles get no derived values; the handler is attached but empty.
    ''' </summary>
    Public Sub cboArtikel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

    End Sub

    Public Sub cboAuftrag_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim SQLString As String
        ' The order's Kostenträger, Kostenstelle and intern/extern, by which a vehicle is priced (cboKennzeichen_SelectionChanged).
        If sender.selectedindex >= 0 Then GetAuftrDetails(sender.selectedValue)

        ' Only reacts to user changes, not to grid loading. An order with a selection sets the
        ' recipient to that order's Kundennummer and locks the recipient field. Clearing the order
        ' unlocks the field.
        If MainPagePropertys.boolAllowChanges = False Then

            If UC_AuftragserinnID.Content.children(0).selectedindex >= 0 Then
                SQLString = "SELECT Kundennummer from tblAuftragserinnerung
            WHERE AuftragsErinnID=" & sender.selectedValue & ""

                ' Kundennummer setzen
                UC_Empfänger.Content.children(0).selectedValue = GetSingleIntFromSQL(SQLString, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)

                ' Combobox (Kunde) deaktivieren
                UC_Empfänger.IsEnabled = False
            Else
                ' Combobox (Kunde) aktivieren
                UC_Empfänger.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only applies when the sender is a UC_Combobox whose inner combo box has no ItemsSource: the
    ''' combo box is disabled and DDB_Help2 is opened instead, unless it is already open.
    ''' </summary>
    Private Sub SetDDBToNew(sender As Object, e As MouseButtonEventArgs)
        If TypeOf sender Is UC_Combobox Then
            Dim Combobox As ComboBox = sender.Content.children(0)
            If IsNothing(Combobox.ItemsSource) Then
                If DDB_Help2.IsExpanded = False Then
                    Combobox.IsEnabled = False
                    DDB_Help2.IsExpanded = True
                End If
            End If
        End If
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' State if Page is visible
        If e.NewValue = True Then
            ' Each time the page becomes visible again its shared state is restored by
            ' PageVisibleChange_ToVisible.
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Bei neuem Datensatz
        ' Aktiviert die Felder der Page für Neueingabe
        ' Setzt actID auf Null und Blockiert die Manipulation von Flexi-Daten
        ' Setzt StandardWert für Datum
        ' Setzt Benutzer der Neueingabe

        If btnNew.Visibility = Visibility.Collapsed Then
            Exit Sub
        End If

        ' Blocking is cleared and the form goes back to the resource chooser before the fields are
        ' emptied. Pending changes are dropped so nothing from the previous record is saved with
        ' the new one.
        MainPagePropertys.boolNew = True
        boolBlocked = False
        SetBlocked()
        SetRessource("")
        MainPagePropertys.lstCheckChanges.Clear()

        If boolShowLockScreen = False Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, boolShowLockScreen, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        Else
            ' In lock screen mode the input is handled by the separate new-record page instead of
            ' this form.
            SwitchLockScreen(strActModul, strModulNavigationForNew, True)
        End If

        ' Setzt Datumsfeld auf aktuelles Datum
        UC_Datum.Content.children(0).text = Now.ToShortDateString
    End Sub

    ''' <summary>
    ''' Runs MaterialRecalc for one material from Dat onwards on the caller's connection. Both save
    ''' and delete call it after changing rows so that the stock figures stay current.
    ''' </summary>
    Private Sub RecalcMaterial(Material As String, Dat As Date, SQLConn As SqlConnection)
        Dim SQLString As String

        SQLString = "EXECUTE [dbo].[MaterialRecalc] @strMaterial = '" & Replace(Material, "'", "''") & "',
        @dateInitDatum = '" & FormatDateToSQLDate(Dat) & "',
        @intClientID = " & lngActClientID & ",
        @intUserID = " & lngActUserID & ",
        @strHerkunft = 'Freie_Lagerausgabe'"
        GetSingleStringFromSQL(SQLString, SQLConn, 0)
    End Sub

    ''' <summary>
    ''' Copying only starts when there are no unsaved changes. btnNew_Click empties the form,
    ''' SetFields then reloads the current record's values into it, and boolCopy marks the next
    ''' SaveData call as a copy.
    ''' </summary>
    Public Sub CopyFlexiRow()
        ' Bei Copy zu "New" wechseln

        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            ' Springt nach "Neu"
            btnNew_Click(Nothing, Nothing)

            ' Fügt Datensatz ein
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        'save flexi data
        'Alle Felder vom ControlType TextBox, UC_CheckBox, UC_Textblock und UC_Combobox prüfen ob sich geändert
        'haben. Hat sich einer geändert, in Sammelstring schreiben. Bei Save in Datenbank speichern


        If boolShowLockScreen = False Then

            ' A save that throws (e.g. no connection to the server) is reported as not saved.
            Try
                ' SaveWithoutLockScreen reports its own validation and price errors; only an
                ' exception reaches the handler below.
                Await SaveWithoutLockScreen()
            Catch ex As Exception
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End Try

        Else
            ' With the lock screen the save is left to the new-record page, so the new flag is
            ' reset before switching.
            MainPagePropertys.boolNew = False
            SwitchLockScreen(strActModul, strModulNavigationForNew, True)
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected row into the form. boolAllowChanges stays True for the whole load, so the
    ''' order and vehicle handlers ignore the values SetFields writes.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Hauptfunktion: Zeigt für gewählten Datensatz die Felder im 2. Bereich an
        ' Setzt auch Werte für 1.Tab und 2.Tab

        MainPagePropertys.boolAllowChanges = True

        ' Skipped while selection changes are disallowed or when nothing is selected, for example
        ' during a grid rebuild.
        If MainPagePropertys.boolDontAllowSelectionChange = False AndAlso Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

            ' PK aus Flexi lesen
            MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem.Item(MainPagePropertys.strTableIDField)
            ' lngOldID keeps the selected record so that BtnAbort_Click can return to it.
            MainPagePropertys.lngOldID = MainPagePropertys.lngActID

            UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True)

            ' SetRessource has to run before SetFields, because it clears unit, quantity and price
            ' and resets the resource combo box, and SetFields then fills them from the record.
            ' The category comes from the row's ResKat value.
            SetRessource(MainPagePropertys.DGFlexi.SelectedItem.Item("ResKat"))
            SetMateriallager()

            SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "tblfreieLagerausgabe", True)

            ' Only the exact value "Nein" leaves a record editable; any other Abgerechnet value
            ' blocks it.
            If MainPagePropertys.DGFlexi.SelectedItem.Item("Abgerechnet") = "Nein" Then
                boolBlocked = False
            Else
                boolBlocked = True
            End If

            SetBlocked()


            ' A record tied to an order keeps its recipient locked, as cboAuftrag_SelectionChanged
            ' does for new input.
            If Nz(MainPagePropertys.DGFlexi.SelectedItem.Item("AuftragsErinnID"), 0) > 0 Then
                UC_Empfänger.IsEnabled = False
            Else
                UC_Empfänger.IsEnabled = True
            End If
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Blocked records get the overlay and a disabled input tab. boolBlocked is also checked by
    ''' the cost statement.
    ''' </summary>
    Private Sub SetBlocked()
        If boolBlocked = True Then
            brd_Blocked.Visibility = Visibility.Visible
            MTC.IsEnabled = False
        Else
            brd_Blocked.Visibility = Visibility.Collapsed
            MTC.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds one tile per storage place that holds the selected row's material in the current
    ''' year, with the buffer amount and the remaining stock. With no selection the material is
    ''' empty and the query filters on an empty material name.
    ''' </summary>
    Private Sub SetMateriallager()
        'Flyouts für Materiallager erstellen
        Dim Material As String = ""

        ' Old tiles are removed first, because the list is rebuilt on every selection.
        SP_Materiallager.Children.Clear()

        If MainPagePropertys.DGFlexi.SelectedItems.Count > 0 Then
            Material = Nz(MainPagePropertys.DGFlexi.SelectedItem.Item("Material"), "")
        End If

        ' Storage names longer than 19 characters are cut to 19 characters followed by "...".
        ' Column positions 0 to 6 are read by index below, so the select list order must not
        ' change.
        Dim strSQL As String = "SELECT IIf(Len([tblLagerart].[Lagerart])>19,Left([tblLagerart].[Lagerart],19)+'...',[tblLagerart].[Lagerart]) AS LAGER, tblLagerMaterial.Material, tblLagerMaterial.LagerMatPuffer AS PUFFER, tblLagerMaterial.LagerID, tblLagerart.Farbe, vw_LagerMaterialJahressummen.Restmeng, vw_LagerMaterialJahressummen.Einheit
        FROM vw_LagerMaterialJahressummen INNER JOIN (tblLagerMaterial INNER JOIN tblLagerart ON (tblLagerart.ClientID = tblLagerMaterial.ClientID) AND (tblLagerMaterial.LagerID = tblLagerart.LagerArtID)) ON (tblLagerMaterial.ClientID = vw_LagerMaterialJahressummen.ClientID) AND (vw_LagerMaterialJahressummen.LagerMatID = tblLagerMaterial.LagerMatID)
        WHERE (((tblLagerMaterial.Material)='" & Replace(Material, "'", "''") & "') AND ((vw_LagerMaterialJahressummen.Year)=" & lngActYear & ") AND ((tblLagerart.ClientID)=" & lngActClientID & "))"

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                Using SQLReaderFlyout As SqlDataReader = SQLCmd.ExecuteReader
                    Do While SQLReaderFlyout.Read = True
                        Dim Title As String = Nz(SQLReaderFlyout.GetValue(0), "")
                        ' Stock colour: above 0 is green, exactly 0 is slate gray, below 0 is red.
                        ' For example Restmeng -2.5 with Einheit "kg" shows "-2.5 kg" in red.
                        Dim LagerBestand As Double = Nz(SQLReaderFlyout.GetValue(5), "0")
                        Dim LagerBestandText As String = CStr(Nz(SQLReaderFlyout.GetValue(5), "0")) & " " & CStr(Nz(SQLReaderFlyout.GetValue(6), ""))

                        Dim ColorType As SolidColorBrush
                        If LagerBestand > 0 Then
                            ColorType = clsThememanager.Default_Green
                        Else
                            If LagerBestand = 0 Then
                                ColorType = clsThememanager.Default_SlateGray
                            Else
                                ColorType = clsThememanager.Default_Red
                            End If
                        End If


                        Dim ColorResultConverter As New BrushConverter
                        ' The storage type's Farbe is a colour string for the BrushConverter; if
                        ' it is null, "#14A4F9" is used.
                        Dim ColorResult As SolidColorBrush = ColorResultConverter.ConvertFromString(Nz(SQLReaderFlyout.GetValue(4), "#14A4F9"))

                        Dim UC_ElementAssigned As New UC_ElementAssigned With {.UC_Title = Title,
                            .UC_SubTitle = "Puffer: " & CStr(Nz((SQLReaderFlyout.GetValue(2)), "0")),
                            .UC_SubTitleRight = LagerBestandText,
                            .UC_ElementBackground = ColorResult,
                            .UC_SubTitleRightForeground = ColorType,
                            .Margin = New Thickness(0, 5, 0, 5),
                            .UC_IsEditDDBVisibility = Visibility.Collapsed}

                        SP_Materiallager.Children.Add(UC_ElementAssigned)
                    Loop
                End Using
            End Using
        End Using

        ' The tab header shows the tile count, e.g. "Lager (3)". The placeholder is shown only
        ' when there are no tiles.
        CType(mti_Materiallager.Header, UC_TabItemHaeder).UC_Title = "Lager (" & SP_Materiallager.Children.Count & ")"

        If SP_Materiallager.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Ranks resources by total quantity issued for the current client. Each row is labelled with
    ''' the first non-empty of Kennzeichen, Material and Artikel, or '?' if all are empty, and rows
    ''' are sorted from the highest sum down.
    ''' </summary>
    Private Sub SetStatistik()
        ' Ressourcen mit der höchsten Vergaberate
        Dim SQL As String = "Select IIf(Len([kennzeichen])>0,[Kennzeichen],IIf(Len([Material])>0,[Material],IIf(Len([Artikel])>0,[Artikel],'?'))) AS Ressource, Sum(tblfreieLagerausgabe.Menge) AS SummevonMenge
        FROM tblfreieLagerausgabe
        GROUP BY IIf(Len([kennzeichen])>0,[Kennzeichen],IIf(Len([Material])>0,[Material],IIf(Len([Artikel])>0,[Artikel],'?'))), tblfreieLagerausgabe.ClientID
        HAVING (((tblfreieLagerausgabe.ClientID)=" & lngActClientID & "))
        ORDER BY Sum(tblfreieLagerausgabe.Menge) DESC"

        ' The query is handed to the page's chart control together with the label and value column
        ' names.
        UCChart.SetStatistik(SQL, "Ressource", "Ressource", "SummevonMenge", 3, "", 2, True)
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map

    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Function GetDate() As Date
        ' Returns the date field as typed, with Nz falling back to Nothing.
        Return Nz(UC_Datum.Content.children(0).text, Nothing)
    End Function

    Public Function GetPersNr() As String
        Return Nz(UC_Herausgeber.Content.children(0).selectedValue, Nothing)
    End Function

    Public Function GetKundennummer() As Long
        Return Nz(UC_Empfänger.Content.children(0).selectedValue, Nothing)
    End Function

    Public Sub RefreshPage()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Finds the storage ID for the selected material in the current client and year. Every row is
    ''' read and only the last LagerID is kept; with no rows the result is 0.
    ''' </summary>
    Private Function GetLagerArtID() As Long
        Dim LagerArtID As Long
        Dim SQLString As String = "SELECT vw_LagerMaterialJahressummen.LagerID
        FROM vw_LagerMaterialJahressummen
        WHERE (((vw_LagerMaterialJahressummen.Material)='" & Replace(UC_Material.Content.children(0).selectedValue & "", "'", "''") & "') AND ((vw_LagerMaterialJahressummen.ClientID)=" & lngActClientID & ") AND ((vw_LagerMaterialJahressummen.[Year])=" & lngActYear & "))"

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmdLagerart As New SqlCommand(SQLString, SQLConn)
                Using SQLReaderLagerart As SqlDataReader = SQLCmdLagerart.ExecuteReader
                    Do While SQLReaderLagerart.Read
                        LagerArtID = SQLReaderLagerart.GetValue(0)
                    Loop
                End Using
            End Using
        End Using

        Return LagerArtID

    End Function

    Private Sub DDB_Fahrzeuge_Click(sender As Object, e As RoutedEventArgs)
        ' State if DDB Fahrzeuge/Geräte clicked
        ' Gets Value of clicked Dropdown button
        ' Adapt view for selected type

        SetRessource("Fahrzeuge")

        ' Opens the vehicle list only when entering a new record; the focus moves to it in both
        ' cases. The material and article buttons below work the same way.
        If MainPagePropertys.boolNew = True Then
            UC_Kennzeichen.Content.children(0).IsDropDownOpen = True
        End If
        UC_Kennzeichen.Content.children(0).focus()

    End Sub

    Private Sub DDB_Material_Click(sender As Object, e As RoutedEventArgs)
        ' State if DDB Material clicked
        ' Gets Value of clicked Dropdown button
        ' Adapt view for selected type

        SetRessource("Material")
        If MainPagePropertys.boolNew = True Then
            UC_Material.Content.children(0).IsDropDownOpen = True
        End If
        UC_Material.Content.children(0).focus()
    End Sub

    Private Sub DDB_Artikel_Click(sender As Object, e As RoutedEventArgs)
        ' State if DDB Artikel clicked
        ' Gets Value of clicked Dropdown button
        ' Adapt view for selected type

        SetRessource("Artikel")

        If MainPagePropertys.boolNew = True Then
            UC_Artikel.Content.children(0).IsDropDownOpen = True
        End If
        UC_Artikel.Content.children(0).focus()
    End Sub

    ''' <summary>
    ''' For material issues each quantity change asks MaterialAbgang for the unit price on the
    ''' entered date. Without a date the user is told so and the price is not fetched. Any other
    ''' failure, such as an unparsable date, is swallowed and the old price stays. The total is
    ''' recalculated for every resource type.
    ''' </summary>
    Private Async Sub TBMenge_TextChanged(sender As Object, e As TextChangedEventArgs)
        If SP_Material.Visibility = Visibility.Visible Then
            ' Ohne Datum kann kein Preis ermittelt werden
            If Len(UC_Datum.Content.children(0).text & vbNullString) = 0 And Not boolDontCheckMaterialMenge Then
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Es wurde kein Datum eingegeben." & vbCrLf & "Tragen Sie das Datum ein und versuchen es dann erneut.", "Ok", "", "", "", 0)
                Exit Sub
            End If

            Try
                Dim Material As String = Nz(UC_Material.Content.children(0).selectedvalue, "")
                Dim Datum As Date = Nz(UC_Datum.Content.children(0).text, "")
                Dim Menge As Double = Nz(UC_Menge.Content.children(0).text, 0)

                ' Writing the price fires TBEPreis_TextChanged, which also recalculates the total.
                UC_EPreis.Content.children(0).text = GetMatEPreis(Material, Datum, Menge)
            Catch ex As Exception
            End Try
        End If

        SetGesamtpreis()
    End Sub

    Private Async Sub TBEPreis_TextChanged(sender As Object, e As TextChangedEventArgs)
        SetGesamtpreis()
    End Sub

    ''' <summary>
    ''' Only for user changes: the vehicle's price for the year in
    ''' Mod_Ressourcenmanager_Funktionen.intYear is copied into the unit price field. The "intern"
    ''' case reads the Preis column and every other value reads Extern.
    ''' </summary>
    Public Async Sub cboKennzeichen_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim SQLString As String

        If MainPagePropertys.boolAllowChanges = False Then
            If UC_Kennzeichen.Content.children(0).selectedindex >= 0 Then

                ' Preis je nach intern/extern ermitteln
                If Mod_Ressourcenmanager_Funktionen.strIntExt = "intern" Then
                    SQLString = "SELECT Preis FROM dbo.tblFahrzeugeundGeräte WHERE Kennzeichen = '" & Replace(UC_Kennzeichen.Content.children(0).SelectedValue & "", "'", "''") & "' AND ClientID = " & lngActClientID & " AND Year = " & Mod_Ressourcenmanager_Funktionen.intYear & ""
                Else
                    SQLString = "SELECT Extern FROM dbo.tblFahrzeugeundGeräte WHERE Kennzeichen = '" & Replace(UC_Kennzeichen.Content.children(0).SelectedValue & "", "'", "''") & "' AND ClientID = " & lngActClientID & " AND Year = " & Mod_Ressourcenmanager_Funktionen.intYear & ""
                End If

                UC_EPreis.Content.children(0).Text = GetSingleStringFromSQL(SQLString, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)

                ' An empty price (or Einheit "0") only produces a warning; the vehicle stays
                ' selected.
                If UC_EPreis.Content.children(0).Text = "" Or UC_Einheit.Content.children(0).Text = "0" Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", "Das Fahrzeug kann nicht gebucht werden, da kein Preis angegeben wurde." & vbCrLf & "Tragen Sie den Preis bitte in den Fahrzeugstammdaten nach und versuchen es dann erneut.", "Ok", "", "", "", 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes all selected grid rows together. Material rows are first collected by material and
    ''' date so that their stock can be recalculated after the delete.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim strIDs As String = ""
        Dim lstMaterial As New List(Of String)
        Dim lstDatum As New List(Of Date)

        For Each row As Object In MainPagePropertys.DGFlexi.SelectedItems
            ' IDs are joined with a trailing comma that is removed later, e.g. rows 12 and 15 give
            ' "12,15".
            strIDs &= row("FreieLagerID") & ","

            ' Für Material Bestand neu berechnen
            If row("ResKat") = "Material" Then
                lstMaterial.Add(row("Material"))
                lstDatum.Add(row("Datum"))
            End If

            ' Each selected row's own Abgerechnet value counts, not only the record shown; as on
            ' selection, only "Nein" leaves it deletable.
            If row("Abgerechnet") <> "Nein" Then
                ' The check runs inside the loop, so one billed row stops the delete before any
                ' confirmation is asked.
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Mindestens einer der gewählten Datensätze wurde bereits abgerechnet." & vbCrLf & "Abgerechnete Datensätze können nicht gelöscht werden.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        Next

        ' The confirmation text differs for one row and for several rows; answering "Nein" leaves
        ' everything unchanged.
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen diese Datensätze wirklich gelöscht werden?" & vbCrLf & "Gelöschte Datensätze können nicht wiederhergestellt werden!", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        Else
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Soll dieser Datensatz wirklich gelöscht werden?" & vbCrLf & "Gelöschte Datensätze können nicht wiederhergestellt werden!", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        ' The current ID is kept before the grid rebuild below, because the rebuild changes the
        ' selection, and the ID is still needed to update the Merkliste.
        Dim lngID As Long = MainPagePropertys.lngActID
        strIDs = strIDs.Substring(0, strIDs.Length - 1)

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The delete and the recalculation for each material row share one connection. Rows
            ' with the same material each run their own recalculation from their own date.
            ExecuteSQLString("DELETE FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID IN (" & strIDs & ")", SQLConn, 0, Nothing)

            For i As Integer = 0 To lstMaterial.Count - 1
                RecalcMaterial(lstMaterial(i), lstDatum(i), SQLConn)
            Next
        End Using

        SetStatistik()
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)

        Try
            ' Selects the first row after the rebuild; the exception from an empty grid is
            ' ignored.
            MainPagePropertys.DGFlexi.SelectedIndex = 0
        Catch ex As Exception
        End Try

        If MainPagePropertys.lstMerkliste.Contains(lngID) Then
            MainPagePropertys.lstMerkliste.Remove(lngID)
            UC_Flexi.ReloadMerkliste()
        End If

        ShowStatusInfo("Datensatz gelöscht", "Green", 2, False)
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Asks for confirmation only when there are unsaved changes. The save buttons are then
        ' hidden and lngOldID is passed on, the record that was shown before editing began.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        ShowPageSaveButton(False, Me, boolShowLockScreen, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)

        If boolShowLockScreen = False Then
            SetFields_LockVisibility(Visibility.Collapsed, Me)
        End If
    End Sub

    ''' <summary>
    ''' Sets the form up for one resource category ("Material", "Fahrzeuge" or "Artikel"). The
    ''' shared fields are re-enabled and emptied first; any other value, "" included, hides all
    ''' three inputs and shows the resource chooser.
    ''' </summary>
    Private Async Sub SetRessource(Ressource As String)

        ' Checked Buttons zurücksetzen
        DDB_Fahrzeuge.IsChecked = False
        DDB_Material.IsChecked = False
        DDB_Artikel.IsChecked = False

        ' Alle Elemente auf default setzen
        UC_Material.IsEnabled = True
        UC_Einheit.IsEnabled = True
        UC_EPreis.IsEnabled = True
        UC_Menge.IsEnabled = True
        DDB_Help2.IsEnabled = True

        ' Clearing Menge fires TBMenge_TextChanged while the material input may still be visible.
        UC_Einheit.Content.children(0).text = ""
        UC_Menge.Content.children(0).text = ""
        UC_EPreis.Content.children(0).text = ""
        UC_RueckstellMenge.Content.children(0).text = ""

        UC_Empfänger.IsEnabled = True


        ' State on waiting menue Open for selecting Ressource
        SP_ChooseRessource.Visibility = Visibility.Collapsed

        Select Case Ressource
            Case "Material"

                ' Set Visibity of Stackpanel and it's children
                SP_Material.Visibility = Visibility.Visible
                ' Only the visible category's title shows its required-field marker; the other two
                ' are hidden with their panels.
                CType(SP_Material.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Visible

                SP_Artikel.Visibility = Visibility.Collapsed
                CType(SP_Artikel.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                SP_Kennzeichen.Visibility = Visibility.Collapsed
                CType(SP_Kennzeichen.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                CType(SP_Material.Children(0), UC_TextblockTitle).uc_text = "Ressource (" & Ressource & ")"

                ' Zustand SelectedIndex ursprünglich laden
                Dim cboRessource As ComboBox = UC_Material.Content.children(0)
                ' Clears the selection so that a resource from the previous record is not kept;
                ' SetFields sets it again when a record is loaded.
                cboRessource.SelectedIndex = -1

                ' Set state of DropDownButton (editmode)
                DDB_Material.IsChecked = True
                cboRessource.IsEnabled = True

                ' Set Einheit and Menge to Not accesible
                UC_Einheit.IsEnabled = False
                UC_EPreis.IsEnabled = False
                ' Set fixed measure (for no edit mode)
                If MainPagePropertys.boolNew = False Then
                    UC_Menge.IsEnabled = False
                    UC_Material.IsEnabled = False
                    DDB_Help2.IsEnabled = False

                    If cboRessource.SelectedIndex >= 0 Then
                        cboRessource.IsEnabled = False
                    End If
                End If

            Case "Fahrzeuge"
                ' Set Visibity of Stackpanel and it's children
                SP_Kennzeichen.Visibility = Visibility.Visible
                CType(SP_Kennzeichen.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Visible

                SP_Artikel.Visibility = Visibility.Collapsed
                CType(SP_Artikel.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                SP_Material.Visibility = Visibility.Collapsed
                CType(SP_Material.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                CType(SP_Kennzeichen.Children(0), UC_TextblockTitle).uc_text = "Ressource (" & Ressource & ")"

                ' Zustand SelectedIndex ursprünglich laden
                Dim cboRessource As ComboBox = UC_Kennzeichen.Content.children(0)
                cboRessource.SelectedIndex = -1

                ' Set state of DropDownButton (editmode)
                DDB_Fahrzeuge.IsChecked = True
                cboRessource.IsEnabled = True

                ' Set Einheit and Menge to Not accesible
                UC_Einheit.IsEnabled = False
                UC_EPreis.IsEnabled = False


                ' Set fixed measure std
                UC_Einheit.Content.children(0).Text = "Std"

            Case "Artikel"

                ' Set Visibity of Stackpanel and it's children
                SP_Artikel.Visibility = Visibility.Visible
                CType(SP_Artikel.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Visible

                SP_Material.Visibility = Visibility.Collapsed
                CType(SP_Material.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                SP_Kennzeichen.Visibility = Visibility.Collapsed
                CType(SP_Kennzeichen.Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = Visibility.Collapsed

                CType(SP_Artikel.Children(0), UC_TextblockTitle).uc_text = "Ressource (" & Ressource & ")"

                ' Zustand SelectedIndex ursprünglich laden
                Dim cboRessource As ComboBox = UC_Artikel.Content.children(0)
                cboRessource.SelectedIndex = -1

                ' Set state of DropDownButton (editmode)
                DDB_Artikel.IsChecked = True
                cboRessource.IsEnabled = True


            ' Used for new records and an empty grid: the user first picks a category in
            ' SP_ChooseRessource.
            Case Else
                ' Set Visibity of Stackpanel and it's children
                SP_Material.Visibility = Visibility.Collapsed
                SP_Artikel.Visibility = Visibility.Collapsed
                SP_Kennzeichen.Visibility = Visibility.Collapsed
                SP_ChooseRessource.Visibility = Visibility.Visible
        End Select


    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' boolSaveAndNext makes SaveWithoutLockScreen keep the lock fields as pending changes for
        ' the next record.
        MainPagePropertys.boolSaveAndNext = True
        boolDontCheckMaterialMenge = True
        Await SaveWithoutLockScreen()

        ' Non-empty means validation failed, the unit price was rejected or nothing was saved. The
        ' entered values then stay in the form for correction.
        If Len(strCheckBeforeSave) > 0 Then
            Exit Sub
        End If

        ' After a successful save the form is emptied for the next entry, the date is reset and
        ' the category chooser is shown again.
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        UC_Datum.Content.children(0).text = Now.ToShortDateString
        SetRessource("")

        ShowPageSaveButton(True, Me, boolShowLockScreen, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        boolDontCheckMaterialMenge = False
    End Sub

    ''' <summary>
    ''' Saves the form. First it checks the input with CheckBeforeSave and requires a unit price
    ''' above 0. It then clears an old resource assignment if the resource changed, writes with
    ''' SaveData, recalculates material stock and refreshes the statistics. strCheckBeforeSave is
    ''' left empty only when the record was saved.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        Dim SQLConn As SqlConnection
        Dim lngSaved As Long

        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            ' A failed check also ends save-and-next, so that the lock fields are not carried
            ' over.
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

        ' A price of 0 or less stops the save before anything is written. For example a vehicle
        ' whose price is missing from its master data can't be saved.
        If CDbl(UC_EPreis.Content.children(0).text) <= 0 Then
            Await ShowMessageBox(CurrentWindow, "Kein E-Preis", "Der Wert in dem Feld E-Preis ist ungültig.", "Ok", "", "", "", 0)
            strCheckBeforeSave = "save_abort"
            Exit Function
        End If

        If MainPagePropertys.boolNew = False Then
            For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                Select Case CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                    Case "1574312433", "810759559", "1064809148"
                        Exit For
                End Select
            Next
        End If

        ' Bei geänderter Ressource alte Zuordnung entfernen
        For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
            ' Each changed control is expected to sit three levels below a StackPanel whose first
            ' child is its UC_TextblockTitle; the title's UC_ColumnID identifies the field.
            Dim TextblockTitle As UC_TextblockTitle = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle)

            Select Case TextblockTitle.UC_ColumnID
                Case "1254346648", "1440239291", "-1856673822"
                    ' Only an existing row can hold an old assignment; a new row has none to
                    ' clear.
                    If MainPagePropertys.boolNew = False Then
                        ExecuteSQLString("UPDATE tblfreieLagerausgabe SET tblfreieLagerausgabe.Artikel = Null, tblfreieLagerausgabe.Kennzeichen = Null, tblfreieLagerausgabe.Material = Null, tblfreieLagerausgabe.LagerArtID = 0
                        WHERE (((tblfreieLagerausgabe.FreieLagerID)=" & MainPagePropertys.lngActID & "))", SQLConn, 0, Nothing)
                    End If

                    ' For this field the storage ID is derived again from the selected material,
                    ' so that SaveData writes it along with the other changes.
                    If TextblockTitle.UC_ColumnID = "1440239291" Then
                        UC_LagerArtID.Content.children(0).text = GetLagerArtID()
                    End If
            End Select
        Next

        ' lngSaved is SaveData's result; a value of 0 or below is treated as not saved further
        ' down.
        lngSaved = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

        ' Stock is recalculated for a material issue (the material field shown, as SetRessource
        ' shows it for the grid row's ResKat and for a new one). The recalculation starts at the
        ' record's date.
        If SP_Material.Visibility = Visibility.Visible Then
            RecalcMaterial(UC_Material.Content.children(0).selectedValue, UC_Datum.Content.children(0).text, SQLConn)
        End If

        SQLConn.Close()
        SQLConn.Dispose()

        ' The statistics are refreshed even when SaveData saved nothing.
        SetStatistik()

        ' Nothing saved: edit mode and the pending changes stay, and save-and-next keeps the input.
        If lngSaved <= 0 Then
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            strCheckBeforeSave = "save_abort"
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        If MainPagePropertys.boolSaveAndNext = True Then
            ' With save-and-next only the fields returned by SetFields_NoticeLockFields stay as
            ' pending changes; otherwise the list is emptied.
            Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For i As Integer = 0 To lstLockFields.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, boolShowLockScreen, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)

        MainPagePropertys.boolSaveAndNext = False
    End Function

    ''' <summary>
    ''' Hands the selected rows of one order to the object from GetAccessObject for a cost
    ''' statement, then reloads the grid. Unbilled rows need confirmation first, because they are
    ''' locked afterwards.
    ''' </summary>
    Public Async Sub MenuItem_Kostenaufstellung_Click(sender As Object, e As RoutedEventArgs)
        Dim strIDs As String = ""
        Dim i As Integer
        Dim boolAbgerechnet As Boolean
        Dim objAccess As Object
        Dim strAuftragsErinnID As String = Nz(MainPagePropertys.DGFlexi.SelectedItem("AuftragsErinnID"), "0")

        ' The order is taken from the current row; a row without an order, read as "0", stops
        ' here.
        If strAuftragsErinnID = "0" Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Eine Kostenaufstellung ist nur möglich, wenn der Datensatz einem Auftrag zugewiesen wurde.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If boolBlocked = False Then
            If Await ShowMessageBox(CurrentWindow, "Kostenaufstellung", "Soll dieser Auftrag wirklich abgerechnet werden?" & vbCrLf & "Die markierten Datensätze sind anschließend gesperrt.", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        Try
            For Each row As Object In MainPagePropertys.DGFlexi.SelectedItems
                ' i runs alongside the For Each so that the same row is read by index. Each row
                ' must belong to the same order, and its billed state ("ja", compared
                ' case-insensitively) must match boolBlocked of the shown record.
                If MainPagePropertys.DGFlexi.SelectedItems(i)("AuftragsErinnID") <> strAuftragsErinnID Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", "Für die Kostenaufstellung müssen alle markierten Datensätze zu einem Auftrag gehören.", "Ok", "", "", "", 0)
                    Exit Sub
                End If

                ' IDs are collected with a trailing comma, e.g. "7,9,"; the comma is removed after
                ' the loop.
                strIDs &= MainPagePropertys.DGFlexi.SelectedItems(i)("FreieLagerID") & ","

                boolAbgerechnet = False
                If MainPagePropertys.DGFlexi.SelectedItems(i)("Abgerechnet").tolower = "ja" Then
                    boolAbgerechnet = True
                End If

                If boolAbgerechnet <> boolBlocked Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", "Abgerechnete und nicht-abgerechnete Datensätze können nicht gemischt werden.", "Ok", "", "", "", 0)
                    Exit Sub
                End If

                i += 1
            Next
        Catch ex As Exception
            MsgBox("Fehler beim Öffnen der Kostenaufstellung. " & ex.Message)
        End Try

        SetLoadingMainWindow(True, "Daten werden geladen...", 30, False, 0, True)

        strIDs = strIDs.Substring(0, strIDs.Length - 1)

        ' The object is looked up from strActFrontendPath; if none comes back, the loading overlay
        ' is removed and a message is shown instead.
        objAccess = GetAccessObject(strActFrontendPath)

        If objAccess Is Nothing Then
            SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Fehler beim Weiterleiten der Daten an DINOB.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Try
            ' Errors from the run are swallowed. The Finally block always rebuilds the grid, so
            ' changed billing states show, and refocuses the record that was current before the
            ' rebuild.
            objAccess.Run("docRechnungWarenausgabe", strIDs)
        Catch ex As Exception
        Finally
            Dim lngID As Long = MainPagePropertys.lngActID
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
            UC_Flexi.SetFocusonID(lngID, 0, "", True)
        End Try

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub


End Class
