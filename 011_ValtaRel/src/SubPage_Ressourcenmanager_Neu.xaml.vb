' Code-behind for a WPF page that walks the user through creating a resource record in tab steps
' of MTC. Step 0 collects date, recipient and issuer. Step 1 chooses sale ("VK") or loan ("Leih").
' Step 2 inserts a new order into dbo.tblAuftragserinnerung or picks an existing one. Step 3 picks
' the resource type. Each step writes its result into shared values (datNEWDate,
' strNEWEmpfängerID, strNEWHerausgeberID, strNEWMode, strNEWAuftrID, strNEWType), which
' MainPage_Global_Ressourcenmanager reads afterwards. The flags boolSpecialNewAuftrag and
' boolOpenAuftragDirect, read when the page becomes visible, shorten the path to the order step
' alone.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls

''' <summary>
''' Wizard page whose step controls are wrappers; the real TextBox, ComboBox or date picker is
''' reached late-bound through Content.children(0).
''' </summary>
Public Class SubPage_Ressourcenmanager_Neu
    ''' <summary>
    ''' True when sale ("VK") was chosen, False for loan. btnWeiter_Vergabe_Click and
    ''' StepBackRessource read it to decide whether the order step is included in the path.
    ''' </summary>
    Dim boolVK As Boolean
    ''' <summary>
    ''' The inner TextBox of tb_Text only exists once the page content is built, so the TextChanged
    ''' hook is attached here rather than in XAML.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Every change of the order text re-evaluates whether the order-step buttons may be
        ' enabled.
        AddHandler CType(tb_Text.Content.children(0), TextBox).TextChanged, AddressOf AuftragstextChanged
    End Sub
    ''' <summary>
    ''' Shared exit path for cancel and direct save. It unlocks the screen via SwitchLockScreen with
    ''' False.
    ''' </summary>
    Private Sub Abort()
        ' btnSave_AuftragDirect is only visible in direct-order mode. Its visibility therefore
        ' tells whether the main grid was locked for the wizard and must be re-enabled.
        If btnSave_AuftragDirect.Visibility <> Visibility.Visible Then
            MainPage_Global_Ressourcenmanager.GetDGFlexi.IsEnabled = True
        End If
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Resets the whole wizard each time the page is shown in the Ressourcenmanager module. Hiding
    ''' the page (NewValue False) does nothing.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        If strActModul = "Ressourcenmanager" Then

            If e.NewValue Then

                '----------------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------------
                'Steuerelemente freigeben
                '----------------------------------------------------------------------------------------
                MTC.SelectedIndex = 0
                ' Every "next" button starts disabled and is re-enabled only by the selection and
                ' text handlers once their step's required inputs are present.
                btnWeiter.IsEnabled = False
                btnWeiter_Ressource.IsEnabled = False
                btnWeiter_Auftraege.IsEnabled = False
                btnWeiter_Vergabe.IsEnabled = False
                btnSave_AuftragDirect.IsEnabled = False
                RB_Leih.IsChecked = False
                RB_VK.IsChecked = False
                RB_A.IsChecked = False
                RB_F.IsChecked = False
                RB_M.IsChecked = False
                ' Restores full opacity in case a previous loan run dimmed the order tab.
                MTI_Auftrag.Opacity = 1
                Tab_Auftraege.SelectedIndex = 0
                cb_IntExt.SelectedItem = Nothing

                cb_Kostenstelle.Content.children(0).SelectedItem = Nothing
                cb_Kostenträger.Content.children(0).SelectedItem = Nothing
                ' The VAT box defaults to 0. btnWeiter_Auftraege_Click also falls back to 0 when
                ' it is empty.
                tb_MWST.Content.children(0).Text = 0
                tb_Text.Content.children(0).Text = ""
                cb_Kostenstelle.Content.children(0).ItemsSource = dtKostenstelle.DefaultView
                cb_Kostenträger.Content.children(0).ItemsSource = dtKostenträger.DefaultView
                cb_Auftrag.Content.children(0).ItemsSource = dtAuftrID.DefaultView

                ' When a new order is requested for existing data, the "vorhanden" (existing
                ' order) option is hidden, so only a new order can be created.
                If boolSpecialNewAuftrag = True Then
                    vorhanden.Visibility = Visibility.Collapsed
                Else
                    vorhanden.Visibility = Visibility.Visible
                End If

                ' Display and value columns are set per combo. SelectedValue then yields the ID
                ' column that the INSERT and the shared ID values need.
                Dim cbKostenträger As ComboBox = cb_Kostenträger.Content.children(0)
                cbKostenträger.DisplayMemberPath = "Beschreibung"
                cbKostenträger.SelectedValuePath = "VerwHauhsID"
                cbKostenträger.Tag = "Beschreibung|Text"
                ' This handler runs on every showing, so each handler is removed before it is
                ' added again. Without that, one more duplicate subscription would pile up per
                ' visit, and Cb_LostFocus would show its message several times.
                RemoveHandler cbKostenträger.LostFocus, AddressOf Cb_LostFocus
                AddHandler cbKostenträger.LostFocus, AddressOf Cb_LostFocus

                Dim cbKostenstelle As ComboBox = cb_Kostenstelle.Content.children(0)
                cbKostenstelle.DisplayMemberPath = "Beschreibung"
                cbKostenstelle.SelectedValuePath = "VerwKostenstID"
                cbKostenstelle.Tag = "Beschreibung|Text"
                RemoveHandler cbKostenstelle.LostFocus, AddressOf Cb_LostFocus
                AddHandler cbKostenstelle.LostFocus, AddressOf Cb_LostFocus
                Dim cbAuftrag As ComboBox = cb_Auftrag.Content.children(0)
                cbAuftrag.DisplayMemberPath = "Beschreibung"
                cbAuftrag.SelectedValuePath = "AuftragsErinnID"
                cbAuftrag.Tag = "Beschreibung|Text"
                RemoveHandler cbAuftrag.LostFocus, AddressOf Cb_LostFocus
                AddHandler cbAuftrag.LostFocus, AddressOf Cb_LostFocus
                ' Only an existing-order selection can enable the order-step buttons. This handler
                ' never disables them.
                RemoveHandler cbAuftrag.SelectionChanged, AddressOf Cb_Auftrag_SelectionChanged
                AddHandler cbAuftrag.SelectionChanged, AddressOf Cb_Auftrag_SelectionChanged

                Dim cbHerausgeber As ComboBox = cb_Herausgeber.Content.children(0)
                cbHerausgeber.DisplayMemberPath = "Name"
                ' The brackets make the binding path an indexer lookup on the DataRowView, which
                ' allows the space in the column name.
                cbHerausgeber.SelectedValuePath = "[Pers Nr]"
                cbHerausgeber.Tag = "Name|Text"
                RemoveHandler cbHerausgeber.LostFocus, AddressOf Cb_LostFocus
                AddHandler cbHerausgeber.LostFocus, AddressOf Cb_LostFocus
                ' Issuer and recipient share SelectionChange, so changing either one re-checks all
                ' three step-0 inputs.
                RemoveHandler cbHerausgeber.SelectionChanged, AddressOf SelectionChange
                AddHandler cbHerausgeber.SelectionChanged, AddressOf SelectionChange

                Dim cbEmpfänger As ComboBox = cb_Empfänger.Content.children(0)
                cbEmpfänger.DisplayMemberPath = "Name"
                cbEmpfänger.SelectedValuePath = "Kundennummer"
                cbEmpfänger.Tag = "Name|Text"
                RemoveHandler cbEmpfänger.LostFocus, AddressOf Cb_LostFocus
                AddHandler cbEmpfänger.LostFocus, AddressOf Cb_LostFocus
                RemoveHandler cbEmpfänger.SelectionChanged, AddressOf SelectionChange
                AddHandler cbEmpfänger.SelectionChanged, AddressOf SelectionChange


                ' Today is the default date. In special mode it is overwritten further down with
                ' the stored datNEWDate.
                UC_Date.Content.children(0).SelectedDate = Now()
                cb_Empfänger.Content.children(0).SelectedItem = Nothing
                cb_Herausgeber.Content.children(0).SelectedItem = Nothing

                ' SelectedItem is cleared before the new ItemsSource is assigned. The stored IDs
                ' below are applied only after the rows are loaded, so SelectedValue can find
                ' them.
                cb_Herausgeber.Content.children(0).ItemsSource = dtHerausgeber.DefaultView
                cb_Empfänger.Content.children(0).ItemsSource = dtEmpfänger.DefaultView
                If boolSpecialNewAuftrag = True Then
                    cb_Empfänger.Content.children(0).SelectedValue = strNEWEmpfängerID
                    cb_Herausgeber.Content.children(0).SelectedValue = strNEWHerausgeberID
                    UC_Date.Content.children(0).SelectedDate = datNEWDate
                End If

                ' Direct-order mode hides the sale/loan and resource steps and swaps the step-0
                ' and order-step buttons for their direct variants. These are
                ' btnWeiter_AuftragDirect (jump to the order step) and btnSave_AuftragDirect
                ' (insert and close).
                If boolOpenAuftragDirect = True Then
                    TeBloTitle.Text = "Neuer Auftrag"
                    MTI_Ressource.Visibility = Visibility.Collapsed
                    MTI_Vergabe.Visibility = Visibility.Collapsed
                    vorhanden.Visibility = Visibility.Collapsed
                    StepBackAufträge.Visibility = Visibility.Collapsed
                    btnWeiter_Auftraege.Visibility = Visibility.Collapsed
                    btnWeiter.Visibility = Visibility.Collapsed
                    btnSave_AuftragDirect.Visibility = Visibility.Visible
                    btnWeiter_AuftragDirect.Visibility = Visibility.Visible

                    MTC.SelectedIndex = 0

                Else
                    TeBloTitle.Text = "Neuer Datensatz"
                    MTI_Ressource.Visibility = Visibility.Visible
                    MTI_Vergabe.Visibility = Visibility.Visible
                    ' In special mode the existing-order option stays hidden, even in the normal
                    ' layout.
                    If boolSpecialNewAuftrag = False Then vorhanden.Visibility = Visibility.Visible
                    StepBackAufträge.Visibility = Visibility.Visible
                    btnWeiter.Visibility = Visibility.Visible
                    btnWeiter_Auftraege.Visibility = Visibility.Visible
                    btnSave_AuftragDirect.Visibility = Visibility.Collapsed
                    btnWeiter_AuftragDirect.Visibility = Visibility.Collapsed

                End If
                ' Going back from the resource step is allowed again. btnWeiter_Auftraege_Click
                ' disables it after an order row is created.
                btnBack_Ressource.IsEnabled = True
                ' Direct mode is one-shot: it is cleared after being applied, so the next showing
                ' uses the normal layout unless the flag is set again.
                boolOpenAuftragDirect = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as AuftragstextChanged: both an internal/external choice and a non-empty order
    ''' text are needed. For example, choosing "intern" with an empty text keeps both buttons
    ''' disabled.
    ''' </summary>
    Private Sub Cb_IntExt_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If sender.selectedindex >= 0 And Len(tb_Text.Content.children(0).text) > 0 Then
            btnWeiter_Auftraege.IsEnabled = True
            btnSave_AuftragDirect.IsEnabled = True
        Else
            btnWeiter_Auftraege.IsEnabled = False
            btnSave_AuftragDirect.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Choosing an existing order (AuftragsErinnID) is enough to enable the buttons on the
    ''' existing-order tab.
    ''' </summary>
    Private Sub Cb_Auftrag_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If sender.selectedindex >= 0 Then
            btnWeiter_Auftraege.IsEnabled = True
            btnSave_AuftragDirect.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Step 0 is complete only when date, recipient and issuer are all set. The same test is
    ''' repeated at the end of Cb_LostFocus, because a rejected entry there clears a combo.
    ''' </summary>
    Private Sub SelectionChange()
        If IsNothing(UC_Date.Content.children(0).SelectedDate) = False And IsNothing(cb_Empfänger.Content.children(0).SelectedItem) = False And IsNothing(cb_Herausgeber.Content.children(0).SelectedItem) = False Then
            btnWeiter.IsEnabled = True
            btnWeiter_AuftragDirect.IsEnabled = True
        Else
            btnWeiter.IsEnabled = False
            btnWeiter_AuftragDirect.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Via Handles this runs for RB_F and RB_A. The radio's Tag becomes strNEWType, which the
    ''' resource step passes on through FillPageWithNew.
    ''' </summary>
    Private Sub RB_M_Checked(sender As Object, e As RoutedEventArgs) Handles RB_F.Checked, RB_A.Checked
        strNEWType = sender.tag
        btnWeiter_Ressource.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Via Handles this runs for RB_Leih. The Tag "VK" or "Leih" sets boolVK. The order tab is
    ''' dimmed to 0.5 for a loan, because that path skips it.
    ''' </summary>
    Private Sub RB_VK_Checked(sender As Object, e As RoutedEventArgs) Handles RB_Leih.Checked
        Select Case sender.tag
            Case Is = "VK"
                boolVK = True
                MTI_Auftrag.Opacity = 1
            Case Is = "Leih"
                boolVK = False
                MTI_Auftrag.Opacity = 0.5
        End Select
        btnWeiter_Vergabe.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Sale goes from step 1 to step 2 (order). Loan jumps straight to step 3 (resource), so no
    ''' order is created or selected.
    ''' </summary>
    Private Sub btnWeiter_Vergabe_Click(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Seite blätter
        '----------------------------------------------------------------------------------------
        If boolVK = True Then
            strNEWMode = "VK"
            MTC.SelectedIndex += 1
        Else
            strNEWMode = "Leih"
            MTC.SelectedIndex = 3
        End If

    End Sub
    ''' <summary>
    ''' Plain one-step back within the tab control.
    ''' </summary>
    Private Sub StepBack()
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Step Back
        '----------------------------------------------------------------------------------------
        MTC.SelectedIndex -= 1

    End Sub
    ''' <summary>
    ''' Mirrors the forward jump in btnWeiter_Vergabe_Click. With a sale the step before the
    ''' resource is the order (2). With a loan it is the sale/loan choice (1).
    ''' </summary>
    Private Sub StepBackRessource()
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Step Back
        '----------------------------------------------------------------------------------------
        If boolVK = True Then
            MTC.SelectedIndex = 2
        Else
            MTC.SelectedIndex = 1
        End If

    End Sub
    Private Sub StepBackAuftraege()
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Step Back
        '----------------------------------------------------------------------------------------
        MTC.SelectedIndex -= 1

    End Sub
    ''' <summary>
    ''' The last step hands over to MainPage_Global_Ressourcenmanager, which builds the new record
    ''' from the shared values, and then unlocks the screen.
    ''' </summary>
    Private Sub btnWeiter_Ressource_Click(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Zur Aufstellung
        '----------------------------------------------------------------------------------------
        MainPage_Global_Ressourcenmanager.FillPageWithNew()
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)


    End Sub
    ''' <summary>
    ''' The shared values are normally filled by NextPage. The direct path skips NextPage, so they
    ''' are captured here before the insert reads them.
    ''' </summary>
    Private Sub btnSave_AuftragDirect_Click(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Auftrag direkt speichern Click
        '----------------------------------------------------------------------------------------
        datNEWDate = (UC_Date.Content.children(0).SelectedDate)
        strNEWEmpfängerID = cb_Empfänger.Content.children(0).SelectedValue
        strNEWHerausgeberID = cb_Herausgeber.Content.children(0).SelectedValue



        ' btnWeiter_Auftraege_Click is an Async Sub, so this call returns at its first Await. On
        ' the new-order tab in direct mode no Await is reached, so the INSERT finishes before
        ' Abort and LoadAufträge run.
        btnWeiter_Auftraege_Click(sender, e)
        Abort()
        MainPage_Global_Ressourcenmanager.LoadAufträge()

    End Sub
    ''' <summary>
    ''' In direct mode steps 1 and 3 are hidden, so step 0 jumps straight to the order step.
    ''' NextPage is not used on this path.
    ''' </summary>
    Private Sub btnWeiter_AuftragDirect_Click(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Auftrag direkt neu Click
        '----------------------------------------------------------------------------------------
        MTC.SelectedIndex = 2
    End Sub
    ''' <summary>
    ''' Hooked in Page_Initialized to the inner TextBox. It also fires when MTC_SelectionChanged
    ''' fills in the default order text.
    ''' </summary>
    Private Sub AuftragstextChanged()
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Auftragstext changed
        '----------------------------------------------------------------------------------------
        If cb_IntExt.SelectedIndex >= 0 And Len(tb_Text.Content.children(0).text) > 0 Then
            btnWeiter_Auftraege.IsEnabled = True
            btnSave_AuftragDirect.IsEnabled = True
        Else
            btnWeiter_Auftraege.IsEnabled = False
            btnSave_AuftragDirect.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' On the new-order tab it inserts an order and stores its identity in strNEWAuftrID. On the
    ''' existing-order tab it stores the chosen ID. Either way it then advances one step.
    ''' </summary>
    Private Async Sub btnWeiter_Auftraege_Click(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Neuen Auftrag anlegen...
        '----------------------------------------------------------------------------------------
        Dim intType As Int16
        If Tab_Auftraege.SelectedIndex = 0 Then
            ' Required-field checks run only in normal mode. In direct mode the save button is
            ' enabled only under the same rule by AuftragstextChanged and
            ' Cb_IntExt_SelectionChanged.
            If btnSave_AuftragDirect.Visibility <> Visibility.Visible Then
                If IsNothing(cb_IntExt.SelectedItem) = True Then
                    Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Hinweis", "Um fortfahren zu können, müssen alle Pflichtfelder gefüllt sein!", "Ok", "", "", "", enuMessageBoxStyleSignal.Green)
                    Exit Sub
                Else
                    If Len(tb_Text.Content.children(0).text) = 0 Then
                        Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Hinweis", "Um fortfahren zu können, müssen alle Pflichtfelder gefüllt sein!", "Ok", "", "", "", enuMessageBoxStyleSignal.Green)
                        Exit Sub
                    End If
                End If
            End If
            If String.IsNullOrEmpty(tb_MWST.Content.children(0).Text) = True Then tb_MWST.Content.children(0).Text = 0
            ' "intern" maps to AuftragFür 2. Any other choice, including "extern", maps to 1.
            If cb_IntExt.Text = "intern" Then intType = 2 Else intType = 1
            strIntExt = cb_IntExt.Text
            ' AuftrUnterscheid is fixed at 1000, and KeinSchaden and Erledigt start at 0. The
            ' appended SELECT SCOPE_IDENTITY() returns the identity created by this INSERT in the
            ' same batch. The INSERT itself returns no result set, so ExecuteScalar yields that
            ' identity.
            strSQL = "INSERT INTO dbo.tblAuftragserinnerung(Name, VerwHauhsID, AuftrUnterscheid, Kundennummer, MWSt, Auftrag, AuftragsDatum, TimeStamp, ClientID, KeinSchaden, Erledigt, AuftragFür, MerkDatum, VerwKostenstID)"
            strSQL = strSQL & " VALUES(@Name, @VerwHauhsID, 1000, @Kundennummer, @MWSt, @Auftrag,"
            strSQL = strSQL & " @AuftragsDatum, GETDATE(), @ClientID, 0, 0, @AuftragFuer, @MerkDatum, @VerwKostenstID)"
            strSQL = strSQL & " SELECT SCOPE_IDENTITY()"
            Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                If sqlConn.State <> ConnectionState.Open Then sqlConn.Open()
                Using sqlCmd As New SqlCommand(strSQL, sqlConn)
                    ' @Name receives the issuer's "[Pers Nr]" value taken from cb_Herausgeber's
                    ' SelectedValue, not a display name.
                    sqlCmd.Parameters.AddWithValue("@Name", Convert.ToString(strNEWHerausgeberID))
                    sqlCmd.Parameters.AddWithValue("@VerwHauhsID", ToDbValue(cb_Kostenträger.Content.children(0).SelectedValue))
                    sqlCmd.Parameters.AddWithValue("@Kundennummer", ToDbValue(strNEWEmpfängerID))
                    sqlCmd.Parameters.AddWithValue("@MWSt", Convert.ToString(tb_MWST.Content.children(0).Text))
                    ' An empty text falls back to a fixed order text, so the column is never
                    ' empty.
                    sqlCmd.Parameters.AddWithValue("@Auftrag", If(String.IsNullOrEmpty(tb_Text.Content.children(0).Text), "Auftrag aus Ressourcenmanager", Convert.ToString(tb_Text.Content.children(0).Text)))
                    sqlCmd.Parameters.AddWithValue("@AuftragsDatum", ToDbValue(datNEWDate))
                    sqlCmd.Parameters.AddWithValue("@ClientID", ToDbValue(lngActClientID))
                    sqlCmd.Parameters.AddWithValue("@AuftragFuer", intType)
                    sqlCmd.Parameters.AddWithValue("@MerkDatum", ToDbValue(Functions.FormatDateToSQLDate(datNEWDate)))
                    sqlCmd.Parameters.AddWithValue("@VerwKostenstID", ToDbValue(cb_Kostenstelle.Content.children(0).SelectedValue))
                    Dim objNewID As Object = sqlCmd.ExecuteScalar()
                    ' SCOPE_IDENTITY() comes back as a decimal, hence CInt. A missing or NULL
                    ' result leaves strNEWAuftrID at 0.
                    strNEWAuftrID = If(objNewID Is Nothing OrElse IsDBNull(objNewID), 0, CInt(objNewID))
                End Using
            End Using
            ' Once the row exists, stepping back from the resource step is blocked until the page
            ' is shown again (Page_IsVisibleChanged re-enables it).
            btnBack_Ressource.IsEnabled = False
            ' In special mode the new order is handed to the main page by FillAuftrag, the flag is
            ' cleared and the screen unlocked. The step index is still advanced below.
            If boolSpecialNewAuftrag = True Then
                MainPage_Global_Ressourcenmanager.FillAuftrag()
                boolSpecialNewAuftrag = False
                SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
            End If
        Else
            If IsNothing(cb_Auftrag.Content.children(0).SelectedItem) = True Then
                Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Hinweis", "Um fortfahren zu können, müssen alle Felder gefüllt sein!", "Ok", "", "", "", enuMessageBoxStyleSignal.Green)
                Exit Sub
            Else
                ' The selected row's AuftragsErinnID becomes the order used for the rest of the
                ' wizard.
                strNEWAuftrID = cb_Auftrag.Content.children(0).SelectedValue
            End If
        End If
        MTC.SelectedIndex += 1
    End Sub
    ''' <summary>
    ''' ADO.NET does not send a parameter whose value is Nothing, and the command then fails for a
    ''' missing parameter. DBNull.Value makes it an explicit SQL NULL instead.
    ''' </summary>
    Private Shared Function ToDbValue(value As Object) As Object
        Return If(value Is Nothing, DBNull.Value, value)
    End Function
    ''' <summary>
    ''' Completes step 0. It validates the three inputs again, stores them in the shared values and
    ''' moves on. In special mode it jumps straight to the order step (2) and skips the sale/loan
    ''' choice.
    ''' </summary>
    Private Async Sub NextPage()
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'NextPage Klick
        '----------------------------------------------------------------------------------------
        If (IsNothing(UC_Date.Content.children(0).SelectedDate)) Or IsNothing(cb_Empfänger.Content.children(0).SelectedItem) Or IsNothing(cb_Herausgeber.Content.children(0).SelectedItem) = True Then
            Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Hinweis", "Es wurden nicht alle Eingabefelder vollständig ausgefüllt!", "Ok", "", "", "", enuMessageBoxStyleSignal.Green)
            Exit Sub
        End If
        datNEWDate = (UC_Date.Content.children(0).SelectedDate)
        strNEWEmpfängerID = cb_Empfänger.Content.children(0).SelectedValue
        strNEWHerausgeberID = cb_Herausgeber.Content.children(0).SelectedValue
        If boolSpecialNewAuftrag = True Then
            MTC.SelectedIndex = 2
        Else
            MTC.SelectedIndex += 1
        End If
    End Sub
    ''' <summary>
    ''' Runs when a lookup combo loses focus. Typed text that Check_Combobox_input rejects is
    ''' cleared together with the selection, so only listed values remain.
    ''' </summary>
    Private Async Sub Cb_LostFocus(sender As Object, e As RoutedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'Combobox check
        '----------------------------------------------------------------------------------------
        If sender.text = "" OrElse (sender.tag = "cb_Ressource" And strType = "A") Then Exit Sub
        If Check_Combobox_input(sender, e) = False Then
            sender.selectedItem = Nothing
            sender.text = ""
            Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Hinweis", "Es können nur Werte eingegeben werden, die auch in der Auswahl vorhanden sind!", "Ok", "", "", "", enuMessageBoxStyleSignal.Green)
        End If
        ' A rejected entry may have just cleared the recipient or issuer, so the step-0 buttons
        ' are recomputed here rather than left as they were.
        If IsNothing(UC_Date.Content.children(0).SelectedDate) = False And IsNothing(cb_Empfänger.Content.children(0).SelectedItem) = False And IsNothing(cb_Herausgeber.Content.children(0).SelectedItem) = False Then
            btnWeiter.IsEnabled = True
            btnWeiter_AuftragDirect.IsEnabled = True
        Else
            btnWeiter.IsEnabled = False
            btnWeiter_AuftragDirect.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' When the order step (index 2) is entered with an empty order text, a default text for the
    ''' current client and object is loaded.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        '----------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------
        'MTC.SelectionChanged()
        '----------------------------------------------------------------------------------------
        If MTC.SelectedIndex = 2 Then
            ' Any error while loading the default text is swallowed, so the text box simply stays
            ' empty and the user types the text.
            Try
                ' Text the user already entered is kept, so moving back and forth does not
                ' overwrite it.
                If tb_Text.Content.children(0).text = "" Then
                    Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        tb_Text.Content.children(0).text = GetValues.GetDefaultOrderText(lngActClientID, lngActDBObjectID, sqlConn)
                    End Using

                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
