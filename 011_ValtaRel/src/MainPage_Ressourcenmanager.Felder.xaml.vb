' Drives the entry form for one record of dbo.tblfreieLagerausgabe: clearing it, loading a record
' by strFreieLagerID, preparing a new entry, and switching between browse and edit states. Each
' input is reached through Content.children(0), so the first child of every wrapper control is the
' real input. Shared flags connect the methods: boolPendingChange marks unsaved work, and
' boolSelectionChange tells SomethingChanged that values are being loaded rather than edited. The
' type code "M", "A" or "F" picks the cb_Ressource column and locks unit and price for "M" and
' "F". Button visibility toggles between Save/Abort and New.
Imports ValtaRel.dinob.base
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainPage_Ressourcenmanager
    Inherits Page


    ''' <summary>
    ''' Returns the form to browse state. Inputs are emptied, the block and pending flags are reset,
    ''' only New is shown, and every registered field is disabled. FillFields and FillPageWithNew
    ''' both start from this state.
    ''' </summary>
    Private Sub ClearFields()
        Me.UC_Date.Content.children(0).SelectedDate = Nothing
        Me.cb_Ressource.Content.children(0).SelectedValue = Nothing
        Me.tb_EPreis.Content.children(0).Text = ""
        Me.tb_Einheit.Content.children(0).Text = ""
        Me.tb_Menge.Content.children(0).Text = ""
        Me.cb_Herausgeber.Content.children(0).SelectedValue = Nothing
        Me.cb_Empfänger.Content.children(0).SelectedValue = Nothing
        Me.check_SollZurück.IsChecked = False
        Me.tb_geplRückgabe.Content.children(0).Text = ""
        Me.tb_geplRückgabeDatum.Content.children(0).SelectedDate = Nothing
        Me.cb_RückgabeAm.Content.children(0).SelectedDate = Nothing
        Me.cb_Auftrag.Content.children(0).SelectedValue = Nothing

        boolMaterialBlock = False
        boolPendingChange = False

        btnSave.Visibility = Visibility.Collapsed
        btnAbort.Visibility = Visibility.Collapsed
        btnNew.Visibility = Visibility.Visible
        BlockUnblockFields(False)
    End Sub
    Private Sub FillFields()
        ClearFields()
        ' A connection is opened for each call and is closed and disposed in Finally, so the early
        ' Exit Sub below still releases it.
        Dim sqlCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        Dim sqlReader As SqlDataReader = Nothing
        Try
        strSQL = "SELECT Kennzeichen, Zweck, Rückgabe, Menge, EPreis, SollZurück, FreieLagerID, Empfänger, Datum, ClientID, Herausgeber, Year, Material, geplRückgabeTermin, VerwHausID, VerwKostenstID, [User], Timestamp, Auftrag, isChecked, LagerArtID, RechnID, AuftragserinnID, Artikel, Einheit, CONCAT(Artikel,' (',Einheit,' | ',EPreis,' €)') as ArtikelCombo, geplRückgabeDatum"
        strSQL = strSQL & " FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID = @FreieLagerID"
        Dim sqlCmd As New SqlCommand(strSQL, sqlCon)
        ' The ID goes in as a parameter instead of being concatenated into strSQL.
        sqlCmd.Parameters.AddWithValue("@FreieLagerID", strFreieLagerID)
        sqlReader = sqlCmd.ExecuteReader()
        ' Without a row for strFreieLagerID the cleared fields stay. Only the first row is used.
        If Not sqlReader.Read() Then Exit Sub

        ' While this flag is True, change handlers that call SomethingChanged (such as
        ' UC_Date_SelectedDateChanged) keep the New button and the grid active instead of
        ' switching to edit mode.
        boolSelectionChange = True
        If Not IsDBNull(sqlReader("Empfänger")) Then
            Me.cb_Empfänger.Content.children(0).SelectedValue = sqlReader("Empfänger")
        End If

        If Not IsDBNull(sqlReader("AuftragserinnID")) Then
            Me.cb_Auftrag.Content.children(0).SelectedValue = sqlReader("AuftragserinnID")
        End If

        If Not IsDBNull(sqlReader("Herausgeber")) Then
            Me.cb_Herausgeber.Content.children(0).SelectedValue = sqlReader("Herausgeber")
        End If

        ' The combo value is matched against a different column per type. "A" uses ArtikelCombo,
        ' built in the SQL as Artikel (Einheit | EPreis €), so "Schraube", "Stk" and 2 give
        ' "Schraube (Stk | 2 €)". Any other type code leaves the combo empty.
        Select Case strType
            Case "M"
                Me.cb_Ressource.Content.children(0).SelectedValue = sqlReader("Material")
            Case "A"
                Me.cb_Ressource.Content.children(0).SelectedValue = sqlReader("ArtikelCombo")
            Case "F"
                Me.cb_Ressource.Content.children(0).SelectedValue = sqlReader("Kennzeichen")
        End Select


        If Not IsDBNull(sqlReader("Datum")) Then
            Me.UC_Date.Content.children(0).SelectedDate = sqlReader("Datum")
        End If

        If Not IsDBNull(sqlReader("Rückgabe")) Then
            Me.cb_RückgabeAm.Content.children(0).SelectedDate = sqlReader("Rückgabe")
        End If

        If Not IsDBNull(sqlReader("EPreis")) Then
            Me.tb_EPreis.Content.children(0).Text = sqlReader("EPreis")
        End If

        If Not IsDBNull(sqlReader("Einheit")) Then
            Me.tb_Einheit.Content.children(0).Text = sqlReader("Einheit")
        End If

        If Not IsDBNull(sqlReader("Menge")) Then
            Me.tb_Menge.Content.children(0).Text = sqlReader("Menge")
        End If

        If Not IsDBNull(sqlReader("geplRückgabeTermin")) Then
            Me.tb_geplRückgabe.Content.children(0).Text = sqlReader("geplRückgabeTermin")
        End If

        If Not IsDBNull(sqlReader("geplRückgabeDatum")) Then
            Me.tb_geplRückgabeDatum.Content.children(0).SelectedDate = sqlReader("geplRückgabeDatum")
        End If

        Me.check_SollZurück.IsChecked = (sqlReader("SollZurück") = True)
        sqlReader.Close()
        ' This is reset only after all values are written, so that edits made by the user
        ' afterwards enter edit mode again.
        boolSelectionChange = False

        ' For types M and F the unit and price come from the record and stay disabled.
        If strType = "M" Or strType = "F" Then
            Me.tb_Einheit.IsEnabled = False
            Me.tb_EPreis.IsEnabled = False
        End If

        Finally
            ' The reader may already be closed on the normal path; closing a SqlDataReader again
            ' has no effect.
            If sqlReader IsNot Nothing Then sqlReader.Close()
            sqlCon.Close()
            sqlCon.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the radio button that matches strType, then runs LoadType before binding, so
    ''' cb_Ressource gets dtRessource as it stands after that call.
    ''' </summary>
    Private Sub SetType()
        Select Case strType
            Case "M"
                Me.RB_M.IsChecked = True
            Case "A"
                Me.RB_A.IsChecked = True
            Case "F"
                Me.RB_F.IsChecked = True
        End Select
        LoadType()
        Me.cb_Ressource.Content.children(0).ItemsSource = dtRessource.DefaultView
    End Sub

    ''' <summary>
    ''' For type M with a non-empty quantity, the previous timer is stopped and a new one-second
    ''' timer is started. Typing "12" quickly therefore stops the timer from "1", and only the timer
    ''' from "2" reaches GetCynerenMatEpreis.
    ''' </summary>
    Private Sub Tb_Menge_Changed()
        SomethingChanged()
        If Not Me.tb_Menge.Content.children(0).Text = "" Then
            If GetstrType() = "M" Then
                If Not timerSearchNow Is Nothing Then timerSearchNow.Stop()
                timerSearchNow = New System.Windows.Threading.DispatcherTimer()
                With timerSearchNow
                    .Interval = New TimeSpan(0, 0, 1)
                    .Start()
                End With
                AddHandler timerSearchNow.Tick, AddressOf GetCynerenMatEpreis
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the type from the radio buttons and defaults to "A" when neither M nor F is checked.
    ''' It also writes the result back into strType.
    ''' </summary>
    Private Function GetstrType() As String
        Dim strReturn As String
        If Me.RB_M.IsChecked = True Then
            strReturn = "M"
        ElseIf Me.RB_F.IsChecked = True Then
            strReturn = "F"
        Else
            strReturn = "A"
        End If
        strType = strReturn
        Return strReturn
    End Function
    ''' <summary>
    ''' Sets IsEnabled late-bound on every object in listAllFieldObjects and records the state in
    ''' boolFieldsEditable.
    ''' </summary>
    Private Sub BlockUnblockFields(boolisEditable As Boolean)
        boolFieldsEditable = boolisEditable
        For Each xField As Object In listAllFieldObjects
            xField.IsEnabled = boolFieldsEditable
        Next
    End Sub
    ''' <summary>
    ''' Asks the Access object's "checkMWBuchMengen" routine about the resource text and quantity. A
    ''' result of 0 sets the remaining quantity to 0. Any other result shows dblRestMenge and resets
    ''' the entered quantity to 0. A missing Access object or an exception sets boolError.
    ''' </summary>
    Public Sub checkMWBuchMengen()
        Dim dblBestand As Double
        Dim dblRestMenge As Double
        If Me.tb_Menge.Content.children(0).text > 0 Then
            Dim xacc = GetAccessObject()
            If xacc Is Nothing Then
                boolError = True
                Exit Sub
            End If
            Try
                ' dblBestand and dblRestMenge are passed in as arguments to Run; only dblRestMenge
                ' is read afterwards.
                Dim intSollend As Object = xacc.Run("checkMWBuchMengen", Me.cb_Ressource.Content.children(0).Text.ToString(), Convert.ToDouble(tb_Menge.Content.children(0).Text), False, dblBestand, dblRestMenge)
                If intSollend = 0 Then
                    Me.tb_rMenge.Content.children(0).Text = 0
                Else
                    Me.tb_rMenge.Content.children(0).Text = dblRestMenge
                    Me.tb_Menge.Content.children(0).Text = 0
                End If
            Catch ex As Exception
                boolError = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes the year part of the selected date into intYear. A cleared date leaves intYear
    ''' unchanged, but the change is still reported.
    ''' </summary>
    Private Sub UC_Date_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        If Not IsNothing(Me.UC_Date.Content.children(0).SelectedDate) Then
            intYear = Year(Me.UC_Date.Content.children(0).SelectedDate)
        End If
        SomethingChanged()
    End Sub

    ''' <summary>
    ''' Builds a blank entry from the strNEW* defaults. Modes "L" and "Leih" pre-check SollZurück
    ''' and skip loading orders; every other mode loads orders and preselects strNEWAuftrID.
    ''' </summary>
    Public Sub FillPageWithNew()
        ClearFields()

        boolFieldsEditable = True

        If strNEWMode = "L" Or strNEWMode = "Leih" Then
            check_SollZurück.IsChecked = True
        Else
            FillAuftrag()
        End If


        Me.cb_Herausgeber.Content.children(0).SelectedValue = strNEWHerausgeberID
        Me.cb_Empfänger.Content.children(0).SelectedValue = strNEWEmpfängerID
        Me.UC_Date.Content.children(0).SelectedDate = datNEWDate
        ' strType must be set before SetType so that the correct radio button and resource list
        ' are used.
        strType = strNEWType
        SetType()

        BlockUnblockFields(True)

        btnSave.Visibility = Visibility.Visible
        btnAbort.Visibility = Visibility.Visible
        btnNew.Visibility = Visibility.Collapsed

        ' The grid is disabled so that selecting another row cannot replace the unsaved new entry.
        DGFlexi.IsEnabled = False

        If strType = "M" Or strType = "F" Then
            Me.tb_Einheit.IsEnabled = False
            Me.tb_EPreis.IsEnabled = False
        End If
        ' The entry counts as pending even if no field is edited afterwards.
        boolPendingChange = True
        boolFromNew = True
    End Sub
    ''' <summary>
    ''' Marking the event handled drops any typed text that IsTextAllowed rejects, so it never
    ''' reaches tb_Menge.
    ''' </summary>
    Private Sub Tb_Menge_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        e.Handled = Not IsTextAllowed(e.Text)
    End Sub

    ''' <summary>
    ''' boolPendingChange is set in both branches. Only outside loading does the form lock the grid
    ''' and show Save/Abort; during loading the grid stays usable and New is shown.
    ''' </summary>
    Private Sub SomethingChanged()
        boolPendingChange = True
        If boolSelectionChange = False Then
            DGFlexi.IsEnabled = False
            DGFlexi.IsEnabled = False
            btnSave.Visibility = Visibility.Visible
            btnAbort.Visibility = Visibility.Visible
            btnNew.Visibility = Visibility.Collapsed
        Else
            DGFlexi.IsEnabled = True
            btnSave.Visibility = Visibility.Collapsed
            btnAbort.Visibility = Visibility.Collapsed
            btnNew.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' FillTempTable runs before the toggle. "ShowAll" switches to "ShowAssigned", and any other
    ''' value, including the initial one, switches to "ShowAll". The table is then reloaded with the
    ''' new boolAssignedOnly.
    ''' </summary>
    Private Sub TB_Search_Abgerechnet_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        FillTempTable()
        If strShowAbgerechnet = "ShowAll" Then
            strShowAbgerechnet = "ShowAssigned"
            TB_Abgerechnet_SetState()
            Me.UC_Flexi.ReloadTable()
        Else
            strShowAbgerechnet = "ShowAll"
            TB_Abgerechnet_SetState()
            Me.UC_Flexi.ReloadTable()
        End If
    End Sub
    Private Sub TB_Abgerechnet_SetState()
        If strShowAbgerechnet = "ShowAssigned" Then
            boolAssignedOnly = True
        Else
            boolAssignedOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Selects the first grid row whose first column equals strFreieLagerID and scrolls to it. Any
    ''' exception is caught and ignored.
    ''' </summary>
    Public Sub SetFocusOnID()
        Try
            DGFlexi.UnselectAll()
            For i = 0 To DGFlexi.Items.Count - 1
                If DGFlexi.Items(i).row.itemarray(0) = strFreieLagerID Then
                    DGFlexi.SelectedIndex = i
                    Exit For
                End If
            Next
            DGFlexi.ScrollIntoView(DGFlexi.SelectedItem)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Orders are loaded and bound before strNEWAuftrID is selected, so the selected value can
    ''' match an item in the list.
    ''' </summary>
    Public Sub FillAuftrag()
        LoadAufträge()

        Me.cb_Auftrag.Content.children(0).ItemsSource = dtAuftrID.DefaultView
        Me.cb_Auftrag.Content.children(0).SelectedValue = strNEWAuftrID

    End Sub
End Class
