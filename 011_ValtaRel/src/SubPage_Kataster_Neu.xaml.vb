' Drives a WPF page that either records a new cadastre object with its first inspection or saves
' an inspection for one or many objects selected in the main page's grid. Page_Initialized caches
' the inner controls of the layout's wrapper controls and wires the change handlers.
' Page_IsVisibleChanged reloads the lookup lists and switches between new and edit mode using the
' shared main page entry keyed by lngActDBObjectID. The tab control steps through header data (tab
' 0), dynamically built inspection fields (tab 1) and a summary and save tab (tab 2), whose
' handler collects the entered values into lstCheckChanges. Validation helpers enable the buttons,
' CheckNextVisitDate asks the Kataster module for the next date whenever inputs change, and
' BtnSave_Click writes through Kataster, refreshes the grid, resets the shared state and hands
' control back through SwitchLockScreen.
Imports System.Threading
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Data
Imports cyneren.base

Public Class SubPage_Kataster_Neu


#Region "Variablen"
    ''' <summary>
    ''' Direct references to the inner controls of the header wrapper controls, assigned in
    ''' Page_Initialized. Every handler and check below reads these, so Page_Initialized must have
    ''' run before any of them fires.
    ''' </summary>
    Private txt_Kopfdaten_ObjectID As TextBox
    Private txt_Kopfdaten_ExternObjectID As TextBox
    Private cbo_Kopfdaten_Kontrolleur As ComboBox
    Private cbo_Kopfdaten_Objectart As ComboBox
    Private cbo_Kopfdaten_Ortsdetails As ComboBox
    Private txt_Kopfdaten_Kilometer As TextBox
    Private txt_Kopfdaten_Längengrad As TextBox
    Private txt_Kopfdaten_Breitengrad As TextBox

    ''' <summary>
    ''' Save-tab controls. The next-visit picker is written by CheckNextVisitDate and read back as
    ''' date text by CheckSave and the save routine.
    ''' </summary>
    Private dat_Save_Datum As DatePicker
    Private dat_Save_NächstesKontrolldatum As DatePicker
    Private cbo_Save_Kontrolleur As ComboBox
    Private cbo_Save_Kontrollart As ComboBox

    ''' <summary>
    ''' Findings entered in the dynamic fields in new mode, one entry per non-empty control, as
    ''' 'ControlType|Label|FieldID|Value', for example 'UC_TextboxNumbers|Label|42|7'. The list is
    ''' rebuilt each time tab 2 is shown, and CheckNextVisitDate and BtnSave_Click look up values by
    ''' the field ID in part 2.
    ''' </summary>
    Private ReadOnly lstCheckChanges As New List(Of String)
    ''' <summary>
    ''' Field changes to persist, as 'FieldID|Value'. The list is created fresh in BtnSave_Click,
    ''' rewritten by CheckSpecialFields and cleared after saving. Boolean values arrive here as
    ''' 'Wahr' or 'Falsch'.
    ''' </summary>
    Private lstChanges As List(Of String)

#End Region
#Region "Events"

    ''' <summary>
    ''' Runs when the page is created. It fills the inspector and section lookup combos, resolves
    ''' each wrapper's first child into the typed fields above and attaches the handlers that keep
    ''' the buttons and the next-visit date in step.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            '/// Kontrolleur
            If DicMainPages(lngActDBObjectID).boolShowVerwaltungspersonal Then
                SetValues.SetComboSource_Personaldaten(UC_Save_Kontrolleur.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, conn, "Personal','Verwaltung")
                SetValues.SetComboSource_Personaldaten(UC_Kopfdaten_Kontrolleur.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, conn, "Personal','Verwaltung")
            Else
                SetValues.SetComboSource_Personaldaten(UC_Save_Kontrolleur.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, conn, "Personal")
                SetValues.SetComboSource_Personaldaten(UC_Kopfdaten_Kontrolleur.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, conn, "Personal")
            End If
            '/* Ortsdetails
            SetValues.SetComboSource_NKAbschnitte(UC_Kopfdaten_Ortsdetails.Content.children(0), "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, conn)

        End Using
        '/* KOPFDATEN
        txt_Kopfdaten_ObjectID = UC_Kopfdaten_ObjectID.Content.children(0)
        ' SelectionChanged on a TextBox fires on caret and text changes, so the header check runs
        ' again while the user types.
        AddHandler txt_Kopfdaten_ObjectID.SelectionChanged, AddressOf Txt_LostFocus
        txt_Kopfdaten_ExternObjectID = UC_Kopfdaten_ExternObjectID.Content.children(0)
        AddHandler txt_Kopfdaten_ExternObjectID.SelectionChanged, AddressOf Txt_LostFocus

        cbo_Kopfdaten_Kontrolleur = UC_Kopfdaten_Kontrolleur.Content.children(0)
        AddHandler cbo_Kopfdaten_Kontrolleur.SelectionChanged, AddressOf Cbo_Kopfdaten_SelectionChanged
        cbo_Kopfdaten_Objectart = UC_Kopfdaten_Objectart.Content.children(0)
        AddHandler cbo_Kopfdaten_Objectart.SelectionChanged, AddressOf Cbo_Kopfdaten_SelectionChanged
        cbo_Kopfdaten_Ortsdetails = UC_Kopfdaten_Ortsdetails.Content.children(0)
        AddHandler cbo_Kopfdaten_Ortsdetails.SelectionChanged, AddressOf Cbo_Kopfdaten_SelectionChanged
        '/* SPEICHERN
        dat_Save_Datum = UC_Save_Datum.Content.children(0)
        AddHandler dat_Save_Datum.SelectedDateChanged, AddressOf Dat_LostFocus
        dat_Save_NächstesKontrolldatum = UC_Save_NextVisitDate.Content.children(0)
        ' Marks this picker so that Dat_LostFocus does not recompute the next visit date when this
        ' date itself changed. CheckNextVisitDate writes into this picker, and without the tag
        ' that write would start the calculation again.
        dat_Save_NächstesKontrolldatum.Tag = ("NextVisitDate")
        AddHandler dat_Save_NächstesKontrolldatum.SelectedDateChanged, AddressOf Dat_LostFocus

        cbo_Save_Kontrolleur = UC_Save_Kontrolleur.Content.children(0)
        AddHandler cbo_Save_Kontrolleur.SelectionChanged, AddressOf Cbo_Save_SelectionChanged
        cbo_Save_Kontrollart = UC_Save_Kontrollart.Content.children(0)
        AddHandler cbo_Save_Kontrollart.SelectionChanged, AddressOf Cbo_Save_SelectionChanged

        ' These three boxes are read on save and in ResetFields but get no handler, because they
        ' play no part in enabling the buttons.
        txt_Kopfdaten_Kilometer = UC_Kopfdaten_KM.Content.children(0)
        txt_Kopfdaten_Längengrad = UC_Kopfdaten_Laengengrad.Content.children(0)
        txt_Kopfdaten_Breitengrad = UC_Kopfdaten_Breitengrad.Content.children(0)

    End Sub

    ''' <summary>
    ''' Re-initialises the page each time it becomes visible, and only for modules named
    ''' 'Kataster-…'. The control-type and object-type lists depend on the current cadastre and are
    ''' reloaded every time. Then boolNew of the shared main page entry chooses between capturing a
    ''' new object and inspecting existing grid rows.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' The prefix is exactly nine characters, so Left(…, 9) matches it. Elsewhere Replace
        ' strips the same prefix to get the cadastre name: 'Kataster-X' gives 'X'.
        If Left(strActModul, 9) = "Kataster-" Then
            If CBool(e.NewValue) Then
                Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    '/* Kontrollart
                    SetValues.SetComboSource_Kataster_KontrollArten(UC_Save_Kontrollart.Content.children(0), "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, DicMainPages(lngActDBObjectID).strActKatasterShortName, conn)
                    '/* Objectart
                    SetValues.SetComboSource_Kataster_ObjektArten(UC_Kopfdaten_Objectart.Content.children(0), "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, DicMainPages(lngActDBObjectID).strActKatasterShortName, conn)
                End Using

                '/// Erfassung
                If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then
                    ' New mode shows a blank form on tab 0 and locks the save tab until
                    ' CheckKopfdaten passes. The control type is fixed to first capture.
                    TeBloTitle.Text = "Neuer Datensatz"
                    brdTitle.Background = clsThememanager.Default_Blue
                    '/* Fields
                    ResetFields()
                    '/* Tab 1
                    mti_Kopfdaten.Visibility = Visibility.Visible
                    mti_Ersterfassung.Visibility = Visibility.Collapsed
                    '/* Tab 3

                    btnBack_Speichern.Content = "Zurück"
                    btnBack_Speichern.Tag = "/ValtaRel;component/Medien/Icons/back_16px.png"
                    ' The combo is disabled and gets text rather than a selected index. CheckSave
                    ' has a separate branch that accepts the text 'Ersterfassung' even when no
                    ' item is selected.
                    cbo_Save_Kontrollart.Text = "Ersterfassung"
                    cbo_Save_Kontrollart.IsEnabled = False
                    cbo_Save_Kontrolleur.IsEnabled = False
                    btnAddObject.IsEnabled = False
                    btnSave.IsEnabled = False
                    mti_Speichern.IsEnabled = False
                    TabControl_More.SelectedIndex = 0
                    btnAddFeststellungen.Visibility = Visibility.Visible

                    ' Precomputes the next object number. The visible ID box holds it and the
                    ' hidden one mirrors it, so both header texts are filled in either mode and
                    ' CheckKopfdaten's test on the extern ID passes.
                    If DicMainPages(lngActDBObjectID).boolUseOwnObjectID Then
                        txt_Kopfdaten_ExternObjectID.Text = Kataster.GetMaxExternObjectID(Kataster.GetObjectKatasterID(Replace(strActModul, "Kataster-", ""), lngActClientID, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False)), SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        txt_Kopfdaten_ObjectID.Text = txt_Kopfdaten_ExternObjectID.Text

                        CObj(UC_Kopfdaten_ObjectID.Parent).Visibility = Visibility.Collapsed
                        CObj(UC_Kopfdaten_ExternObjectID.Parent).Visibility = Visibility.Visible
                    Else
                        txt_Kopfdaten_ObjectID.Text = Kataster.GetMaxObjectID(Kataster.GetObjectKatasterID(Replace(strActModul, "Kataster-", ""), lngActClientID, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False)), SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        txt_Kopfdaten_ExternObjectID.Text = txt_Kopfdaten_ObjectID.Text

                        CObj(UC_Kopfdaten_ExternObjectID.Parent).Visibility = Visibility.Collapsed
                        CObj(UC_Kopfdaten_ObjectID.Parent).Visibility = Visibility.Visible
                    End If

                    ' Only the caption of the distance field changes. BtnSave_Click passes the
                    ' same number to CreateObject either way.
                    If DicMainPages(lngActDBObjectID).boolShowStation Then
                        UC_Kopfdaten_KM_Title.UC_Text = "Station"
                    Else
                        UC_Kopfdaten_KM_Title.UC_Text = "KM"
                    End If

                Else
                    '/* TAB 1
                    mti_Kopfdaten.Visibility = Visibility.Collapsed
                    mti_Ersterfassung.Visibility = Visibility.Collapsed

                    btnBack_Speichern.Content = "Abbrechen"
                    btnBack_Speichern.Tag = "/ValtaRel;component/Medien/Icons/cancel_16px.png"
                    cbo_Save_Kontrollart.SelectedIndex = -1
                    cbo_Save_Kontrolleur.SelectedIndex = -1
                    cbo_Save_Kontrollart.IsEnabled = True
                    cbo_Save_Kontrolleur.IsEnabled = True
                    TSBCreateAuftrag.IsOn = False

                    cbo_Save_Kontrollart.Text = ""
                    cbo_Save_Kontrollart.SelectedIndex = -1
                    ' Going through index 0 first guarantees a SelectionChanged to index 2 even if
                    ' tab 2 was already selected. This rebuilds the summary for the current grid
                    ' selection.
                    TabControl_More.SelectedIndex = 0
                    TabControl_More.SelectedIndex = 2
                    btnAddFeststellungen.Visibility = Visibility.Collapsed


                    If DicMainPages(lngActDBObjectID).boolSaveWithoutFeststellung Then
                        TeBloTitle.Text = "Speichern ohne Feststellung"
                    Else
                        TeBloTitle.Text = "Speichern"
                    End If

                    ' More than one selected grid row means the save applies to every selected row
                    ' (mass change). A red title bar marks this.
                    If DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItems.Count > 1 Then
                        brdTitle.Background = clsThememanager.Default_Red
                        TeBloTitle.Text = TeBloTitle.Text & " | Massenänderung"
                    Else
                        brdTitle.Background = clsThememanager.Default_Blue
                    End If

                    ' Defaults the inspection date to now and derives the next visit date from it
                    ' before the user touches anything.
                    If Len(dat_Save_Datum.Text & "") = 0 Then dat_Save_Datum.Text = Now.ToString
                    CheckNextVisitDate()

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Collects the current field values and save-tab choices as 'key|value' strings and lets
    ''' Kataster.GetNextVisitDate compute the next visit date, which is written into the next-visit
    ''' picker. An error in any step is shown in a message box and leaves the picker unchanged. It
    ''' runs after each relevant change, so it sees partly filled forms.
    ''' </summary>
    Private Sub CheckNextVisitDate()
        Try
            Dim lst As New List(Of String)
            ' New mode makes one entry per known cadastre field, taking the value from
            ' lstCheckChanges by field ID or using an empty string. Field 42 with the entry
            ' 'UC_TextboxNumbers|Label|42|7' gives '42|7', and a field with no entry gives '42|'.
            ' Edit mode takes the captured changes as they are.
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then
                For i = 0 To DicMainPages(lngActDBObjectID).DicKatasterIDFields.Count - 1



                    With CType(DicMainPages(lngActDBObjectID).DicKatasterIDFields, Dictionary(Of Long, String))
                        Dim lngKey As Long = .Keys(i)
                        Dim strValue As String = ""
                        For j = 0 To lstCheckChanges.Count - 1
                            If CLng(Split(lstCheckChanges(j), "|")(2)) = lngKey Then
                                ' Boolean text becomes the German words, so 'True' turns into
                                ' 'Wahr' and 'False' into 'Falsch'. BtnSave_Click applies the same
                                ' conversion to the values it saves.
                                strValue = Replace(Replace(Split(lstCheckChanges(j), "|")(3), "True", "Wahr"), "False", "Falsch")
                                Exit For
                            End If
                        Next
                        lst.Add(.Keys(i) & "|" & strValue)
                    End With

                Next
            Else
                For i = 0 To DicMainPages(lngActDBObjectID).DicCheckChanges.Count - 1
                    With CType(DicMainPages(lngActDBObjectID).DicCheckChanges, Dictionary(Of Long, String))
                        lst.Add(.Keys(i) & "|" & Replace(Replace(.Values(i), "True", "Wahr"), "False", "Falsch"))
                    End With
                Next
            End If

            ' An empty date text falls back to now before conversion. Text that is not a date
            ' throws and ends in the message box.
            Dim dtDate As Date = CDate(Functions.Nz(dat_Save_Datum.Text, Now))
            Dim lngObjectKatasterID As Long = Kataster.GetObjectKatasterID(Replace(strActModul, "Kataster-", ""), lngActClientID, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
            Dim lngID As Long
            ' With no grid row selected, indexing SelectedItem fails and the object ID becomes 0,
            ' as in new mode.
            Try
                lngID = DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItem("ObjectID")
            Catch ex As Exception
                lngID = 0
            End Try


            ' Inspector, control type and last inspection date are added under fixed names after
            ' the numeric field entries, each only when it is set. For both combos, column 1 of
            ' the selected row is the value appended.
            If Not IsNothing(UC_Save_Kontrolleur.Content.children(0).SelectedItem) Then
                lst.Add("Kontrolleur|" & UC_Save_Kontrolleur.Content.children(0).SelectedItem.row(1).ToString)
            End If
            '/* Kontrollart
            If Not IsNothing(UC_Save_Kontrollart.Content.children(0).SelectedItem) Then
                lst.Add("KontrollArt|" & UC_Save_Kontrollart.Content.children(0).SelectedItem.row(1).ToString)
            End If
            '/* Datum der letzten Kontrolle
            Dim pDatumLetzteKontrolle As DatePicker = UC_Save_Datum.Content.children(0)
            If Not IsNothing(pDatumLetzteKontrolle) Then
                If Len(pDatumLetzteKontrolle.Text & "") > 0 Then
                    If IsDate(pDatumLetzteKontrolle.Text) Then
                        ' The date is formatted from SelectedDate, not from the text, and only
                        ' after the text has been checked to parse.
                        lst.Add("Letzte_Kontrolle|" & Functions.FormatDateToSQLDate(pDatumLetzteKontrolle.SelectedDate))
                    End If
                End If
            End If




            Dim dtmNextVisit As Date = Kataster.GetNextVisitDate(lngObjectKatasterID, DicMainPages(lngActDBObjectID).strActKatasterShortName, lngActClientID, dtDate, lngID, lst, strActServer, strActDatabase, strActSQLUser, strActSQLPassword, "kontrolle")
            ' Writing the picker raises SelectedDateChanged. Its handler recognises the
            ' 'NextVisitDate' tag and does not call back here.
            dat_Save_NächstesKontrolldatum.Text = dtmNextVisit.ToString
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Rewrites the values of fields whose type in DicKatasterFieldTypes is 6, 9 or 10, replacing
    ''' the whole value with the text inside its parentheses. For example, '12|Name (34)' becomes
    ''' '12|34'. It works directly on the lstChanges field.
    ''' </summary>
    Private Sub CheckSpecialFields(lst As List(Of String))
        Dim dictFields As Dictionary(Of Long, Long) = DicMainPages(lngActDBObjectID).DicKatasterFieldTypes
        Dim lstDeleteChangedFields As New List(Of String)
        Try
            ' The For bound is evaluated once, so replacement entries appended inside the loop are
            ' not visited again. The originals are removed only after the loop, which keeps the
            ' indexes stable while it runs.
            For x = 0 To lstChanges.Count - 1
                Dim lngFieldID As Long = Split(lstChanges(x), "|")(0)
                If dictFields.ContainsKey(lngFieldID) Then
                    Select Case dictFields(lngFieldID)
                        Case 6, 9, 10
                            If Len(Split(lstChanges(x), "|")(1) & "") > 0 Then
                                Dim strText As String = lstChanges(x)
                                ' Splitting on '(' takes the text after the first opening
                                ' parenthesis and drops every ')'. A value without '(' throws here
                                ' and lands in the Catch.
                                Dim strReplace_Text As String = Split(lstChanges(x), "|")(0) & "|" & Replace(Split(strText, "(")(1), ")", "")
                                lstDeleteChangedFields.Add(strText)
                                lstChanges.Add(strReplace_Text)
                            End If

                    End Select

                End If
            Next
        Catch ex As Exception
            ' Any failure empties lstChanges. Both callers treat an empty list as a failed save
            ' and stop.
            MsgBox("Ein Feld mit der ID 6,9 oder 10 konnte nicht gespeichert werden!")
            lstChanges.Clear()
            Exit Sub
        End Try
        ' Remove drops the first equal string, so each recorded original takes exactly one entry
        ' out.
        For y = 0 To lstDeleteChangedFields.Count - 1
            lstChanges.Remove(lstDeleteChangedFields(y))
        Next
    End Sub
    ''' <summary>
    ''' Seeds DicKatasterIDFields with one entry per defined control field of the current cadastre,
    ''' keyed by field ID, before a first capture. The starting value follows the first three
    ''' letters of the field name: empty for text, memo, list and combo fields, and False for check
    ''' boxes. Other prefixes get no entry.
    ''' </summary>
    Private Sub GetDefaultValues()
        Dim dt As DataTable = Nothing
        ' Columns by position are: 0 category, 1 label, 2 field name, 3 parameter type, 4 default,
        ' 5 field ID, 6 standard ID and 7 special flag. The code below and the tab 1 builder read
        ' them by these indexes. The cadastre name is a parameter, while the client ID is
        ' concatenated as a number.
        Dim strSQLString As String = "" &
            "SELECT tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ AS Type, tblObjectServerKontrollParameter.DefaultValue, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.FieldSpecial
            FROM tblObjectServerKontrollField INNER JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
            WHERE (tblObjectServerKontrollField.Deleted = 0) AND (tblObjectServerKontrollField.ClientID = " & lngActClientID & ") AND (tblObjectServerKontrollField.KatasterName = @KatasterName)
            GROUP BY tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ, tblObjectServerKontrollParameter.DefaultValue, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.TabIndex, tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.FieldSpecial
            HAVING (tblObjectServerKontrollParameter.Typ IS NOT NULL)
            ORDER BY tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.TabIndex"

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd = New SqlCommand(strSQLString, conn)
                cmd.Parameters.AddWithValue("@KatasterName", DicMainPages(lngActDBObjectID).strActKatasterShortName & "")
                Using reader As SqlDataReader = cmd.ExecuteReader
                    If IsNothing(dt) Then
                        dt = New DataTable With {.TableName = "DT"}
                        dt.Load(reader)
                    End If
                End Using
            End Using
        End Using

        For i = 0 To dt.Rows.Count - 1
            ' Column 2 is the field name, and its three-letter prefix gives the control kind; a
            ' name starting with 'chk' is a check box.
            Dim strType As String = Left(dt.Rows(i)(2), 3)
            '/* ObjectKontrollFieldID
            Dim lngFieldID As Long = dt.Rows(i)(5)
            '/* Prüfen ob Textbox oder Memo
            If strType = "txt" Or strType = "mem" Then
                ' The caller runs this only on an empty dictionary, so Add meets no existing keys
                ' unless the query returns the same field ID twice.
                DicMainPages(lngActDBObjectID).DicKatasterIDFields.Add(lngFieldID, "")
                '/* CheckBox
            ElseIf strType = "chk" Then
                DicMainPages(lngActDBObjectID).DicKatasterIDFields.Add(lngFieldID, False)
                '/* Liste oder Combobox
            ElseIf strType = "lst" Or strType = "cbo" Then
                DicMainPages(lngActDBObjectID).DicKatasterIDFields.Add(lngFieldID, "")
            End If
        Next
        dt = Nothing
    End Sub
    ''' <summary>
    ''' Wired to SelectionChanged of both ID boxes. It only re-evaluates the header buttons.
    ''' </summary>
    Private Sub Txt_LostFocus(sender As Object, e As RoutedEventArgs)
        CheckKopfdaten()
    End Sub
    ''' <summary>
    ''' Handles SelectedDateChanged of both save pickers. The save button is checked again every
    ''' time, while the next visit date is recomputed only for the inspection date and only when its
    ''' text is not empty.
    ''' </summary>
    Private Sub Dat_LostFocus(sender As Object, e As RoutedEventArgs)
        CheckSave()

        ' And evaluates both sides. The inspection-date picker has no tag, and a Nothing tag
        ' compares unequal to 'NextVisitDate', so that picker passes the first test.
        If sender.tag <> "NextVisitDate" And Len(sender.text & "") > 0 Then
            CheckNextVisitDate()
        End If
    End Sub

    Private Sub Cbo_Kopfdaten_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        CheckKopfdaten()
    End Sub
    ''' <summary>
    ''' A change of inspector or control type updates both the save-button state and the next visit
    ''' date.
    ''' </summary>
    Private Sub Cbo_Save_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        CheckSave()
        CheckNextVisitDate()
    End Sub
    ''' <summary>
    ''' The outer test passes when a control type is selected, or when the text is 'Ersterfassung'
    ''' with an inspector and a parseable next date. And binds tighter than Or, so a selected
    ''' control type with no inspector passes the outer test but fails the inner one. Either path
    ''' therefore needs an inspector, and BtnSave_Click reads that selected row.
    ''' </summary>
    Private Sub CheckSave()

        If cbo_Save_Kontrollart.SelectedIndex > -1 Or cbo_Save_Kontrollart.Text = "Ersterfassung" And cbo_Save_Kontrolleur.SelectedIndex > -1 And IsDate(dat_Save_NächstesKontrolldatum.Text) Then
            If cbo_Save_Kontrolleur.SelectedIndex > -1 Then
                btnSave.IsEnabled = True
            Else
                btnSave.IsEnabled = False
            End If
        Else
            btnSave.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Enables the add button and the save tab once the extern ID has text and the inspector,
    ''' object type and section are all chosen. Any missing choice disables both.
    ''' </summary>
    Private Sub CheckKopfdaten()
        If Len(txt_Kopfdaten_ObjectID.Text & "") > -1 And Len(txt_Kopfdaten_ExternObjectID.Text & "") > 0 And cbo_Kopfdaten_Kontrolleur.SelectedIndex > -1 And cbo_Kopfdaten_Objectart.SelectedIndex > -1 And cbo_Kopfdaten_Ortsdetails.SelectedIndex > -1 Then
            btnAddObject.IsEnabled = True
            mti_Speichern.IsEnabled = True
        Else
            btnAddObject.IsEnabled = False
            mti_Speichern.IsEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Clears the header inputs, the next visit date and all dynamically built fields. Emptying
    ''' WP_KatasterFields makes tab 1 build its controls again on its next visit.
    ''' </summary>
    Private Sub ResetFields()
        txt_Kopfdaten_ObjectID.Text = ""
        txt_Kopfdaten_ExternObjectID.Text = ""
        cbo_Kopfdaten_Kontrolleur.SelectedIndex = -1
        cbo_Kopfdaten_Objectart.SelectedIndex = -1
        cbo_Kopfdaten_Ortsdetails.SelectedIndex = -1
        txt_Kopfdaten_Längengrad.Text = ""
        txt_Kopfdaten_Breitengrad.Text = ""
        txt_Kopfdaten_Kilometer.Text = ""
        dat_Save_NächstesKontrolldatum.Text = ""
        WP_KatasterFields.Children.Clear()
        mti_Kopfdaten.Visibility = Visibility.Visible
        mti_Speichern.Visibility = Visibility.Visible
        TSBCreateAuftrag.IsOn = False
    End Sub
    ''' <summary>
    ''' Updates the progress bar and pumps pending window messages four times, pausing 5 ms each
    ''' time, so the bar repaints while the save runs on the UI thread. Other input, such as clicks,
    ''' can also be processed during these pumps.
    ''' </summary>
    Private Sub RefreshLoading(Value As Long)
        PB_Loading.Value = Value
        For z = 0 To 3
            Thread.Sleep(5)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub
    ''' <summary>
    ''' Clears the collected findings, restores the tabs hidden by AddFeststellungen and returns to
    ''' tab 2. The tab 2 handler collects the findings again from the field controls.
    ''' </summary>
    Private Sub BtnBack_Felder_Click(sender As Object, e As RoutedEventArgs)
        lstCheckChanges.Clear()
        mti_Kopfdaten.Visibility = Visibility.Visible
        mti_Speichern.Visibility = Visibility.Visible
        TabControl_More.SelectedIndex = 2
        CheckNextVisitDate()
    End Sub
    ''' <summary>
    ''' Returns from the field form to the save tab with the hidden tabs restored. The tab 2 handler
    ''' then collects the findings and the next visit date is recomputed.
    ''' </summary>
    Private Sub BtnNext_Felder_Click(sender As Object, e As RoutedEventArgs)
        mti_Kopfdaten.Visibility = Visibility.Visible
        mti_Speichern.Visibility = Visibility.Visible
        TabControl_More.SelectedIndex = 2
        CheckNextVisitDate()
    End Sub
    ''' <summary>
    ''' In new mode the back button returns to the header tab. In edit mode it cancels through
    ''' Abort.
    ''' </summary>
    Private Sub BtnBack_Speichern_Click(sender As Object, e As RoutedEventArgs)
        If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then
            TabControl_More.SelectedIndex = 0
        Else
            Abort()
        End If
    End Sub
    ''' <summary>
    ''' Runs the setup for each tab when the selection changes. Tab 2 builds the summary and checks
    ''' the save conditions, tab 1 builds the dynamic field form, and tab 0 prepares the date
    ''' options for mass change.
    ''' </summary>
    Private Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' SelectionChanged bubbles up from combos and grids inside the tabs. Only events raised by
        ' the tab control itself pass this test.
        If e.OriginalSource.GetType().Name = "MetroAnimatedTabControl" Then
            SetMTCForecolor(sender, Nothing)
            Select Case sender.selectedIndex
                Case 2

                    ' The count label is shown only for saves that cover several rows.
                    If DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItems.Count > 1 Then
                        TeBloMassenaenderung.Visibility = Visibility.Visible
                        TeBloMassenaenderung.Text = "Markierte Objekte: " & DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItems.Count
                    Else
                        TeBloMassenaenderung.Visibility = Visibility.Collapsed
                    End If

                    If Len(dat_Save_Datum.Text & "") = 0 Then dat_Save_Datum.Text = Now
                    If Len(dat_Save_NächstesKontrolldatum.Text & "") = 0 Then
                        CheckNextVisitDate()
                    End If

                    ' Copies the header inspector into the save combo by matching column 1 of both
                    ' rows. Both combos share the same source, so equal values mean the same
                    ' person.
                    For i = 0 To cbo_Save_Kontrolleur.Items.Count - 1
                        If Not IsNothing(cbo_Kopfdaten_Kontrolleur.SelectedItem) Then
                            If cbo_Save_Kontrolleur.Items(i).row.itemarray(1) = cbo_Kopfdaten_Kontrolleur.SelectedItem.row.itemarray(1) Then
                                cbo_Save_Kontrolleur.SelectedIndex = i
                                Exit For
                            End If
                        End If
                    Next

                    CheckSave()
                    SP_CheckChanges.Children.Clear()
                    lstCheckChanges.Clear()

                    ' In new mode this walks the generated form (Border, then GroupBox, then
                    ' WrapPanel, then one panel per field holding a label and an input) and
                    ' records every non-empty input. The panel Tag carries the field ID set in tab
                    ' 1. A switch counts only when it is on, so turning one off removes its
                    ' finding.
                    If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then
                        '/* Prüfen ob die Textbox und das Datum geladen wird.
                        For i = 0 To WP_KatasterFields.Children.Count - 1
                            Dim cmdGrid As WrapPanel = CType(CType(WP_KatasterFields.Children(i), Border).Child, GroupBox).Content
                            For j = 0 To cmdGrid.Children.Count - 1
                                Dim cmdPanel As VirtualizingPanel = cmdGrid.Children(j)
                                Dim cmdLabel As Label = cmdPanel.Children(0)
                                Dim cmdUserControl As Object = cmdPanel.Children(1)
                                Dim strTyp As String = cmdUserControl.GetType.Name

                                Select Case strTyp
                                    Case "UC_TextboxText", "UC_TextboxTextAutosize"
                                        Dim txt As TextBox = cmdUserControl.content.children(0)
                                        If Len(txt.Text & "") > 0 Then
                                            lstCheckChanges.Add(cmdUserControl.GetType.Name & "|" & cmdLabel.Content.uc_text & "|" & cmdPanel.Tag & "|" & txt.Text)
                                        End If
                                    Case "UC_TextboxNumbers"
                                        Dim txt As TextBox = cmdUserControl.content.children(0)
                                        If Len(txt.Text & "") > 0 Then
                                            lstCheckChanges.Add(cmdUserControl.GetType.Name & "|" & cmdLabel.Content.uc_text & "|" & cmdPanel.Tag & "|" & txt.Text)
                                        End If
                                    Case "UC_DatePicker"
                                        Dim dat As DatePicker = cmdUserControl.content.children(0)
                                        If Len(dat.Text & "") > 0 Then
                                            lstCheckChanges.Add(cmdUserControl.GetType.Name & "|" & cmdLabel.Content.uc_text & "|" & cmdPanel.Tag & "|" & dat.Text)
                                        End If
                                    Case "UC_Combobox"
                                        Dim cbo As ComboBox = cmdUserControl.content.children(0)
                                        If Len(cbo.Text & "") > 0 Then
                                            lstCheckChanges.Add(cmdUserControl.GetType.Name & "|" & cmdLabel.Content.uc_text & "|" & cmdPanel.Tag & "|" & cbo.Text)
                                        End If
                                    Case "ToggleSwitch"
                                        Dim cmdToggleSwitch As ToggleSwitch = cmdUserControl
                                        If cmdToggleSwitch.IsOn Then
                                            lstCheckChanges.Add(cmdUserControl.GetType.Name & "|" & cmdLabel.Content.uc_text & "|" & cmdPanel.Tag & "|" & "True")
                                        End If
                                End Select
                            Next
                        Next

                        ' With no findings, a centred placeholder replaces the list and the
                        ' task-creation option is hidden.
                        If lstCheckChanges.Count = 0 Then
                            Dim tbl As New TextBlock With {.Text = "Keine Feststellungen", .FontSize = 13, .FontWeight = FontWeights.SemiBold, .VerticalAlignment = VerticalAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .TextAlignment = TextAlignment.Center}
                            SP_CheckChanges.VerticalAlignment = VerticalAlignment.Center
                            SP_CheckChanges.HorizontalAlignment = HorizontalAlignment.Center
                            SP_CheckChanges.Children.Add(tbl)
                            SP_CheckChangesParent.VerticalAlignment = VerticalAlignment.Center
                            SP_CreateAuftrag.Visibility = Visibility.Collapsed

                            SP_SaveAbort.Margin = New Thickness(5, 15, 5, 5)

                        Else

                            For i = 0 To lstCheckChanges.Count - 1
                                Dim strCategory As String = Split(lstCheckChanges(i), "|")(1)
                                Dim lngKey As Long = Split(lstCheckChanges(i), "|")(2)
                                Dim strValue As String = Split(lstCheckChanges(i), "|")(3)
                                Dim dicCategory As Dictionary(Of String, String) = DicMainPages(lngActDBObjectID).DicKatasterFieldKategories
                                Dim strKategory As String = ""

                                ' A field without a category entry shows an empty subtitle instead
                                ' of failing.
                                Try
                                    strKategory = dicCategory(lngKey)
                                Catch ex As Exception

                                End Try
                                CreateChangesBorder(strKategory, strCategory, strValue)
                            Next

                            SP_CheckChangesParent.VerticalAlignment = VerticalAlignment.Top
                            SP_CheckChanges.HorizontalAlignment = HorizontalAlignment.Stretch
                            SP_CreateAuftrag.Visibility = Visibility.Visible

                            SP_SaveAbort.Margin = New Thickness(5)

                        End If
                    Else
                        ' This overrides the CheckSave result above. In edit mode saving is
                        ' enabled only by a later change of inspector, control type or date. The
                        ' summary comes from DicCheckChanges, with titles from
                        ' DicKatasterFieldTitles.
                        btnSave.IsEnabled = False
                        SP_CheckChanges.Children.Clear()
                        If DicMainPages(lngActDBObjectID).DicCheckChanges.Count = 0 Then
                            Dim tbl As New TextBlock With {.Text = "Keine Feststellungen", .FontSize = 13, .FontWeight = FontWeights.SemiBold, .VerticalAlignment = VerticalAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .TextAlignment = TextAlignment.Center}
                            SP_CheckChanges.VerticalAlignment = VerticalAlignment.Center
                            SP_CheckChanges.HorizontalAlignment = HorizontalAlignment.Center
                            SP_CheckChanges.Children.Add(tbl)
                            SP_CheckChangesParent.VerticalAlignment = VerticalAlignment.Center
                            SP_CreateAuftrag.Visibility = Visibility.Collapsed

                            SP_SaveAbort.Margin = New Thickness(5, 15, 5, 5)

                        Else
                            For i = 0 To DicMainPages(lngActDBObjectID).DicCheckChanges.Count - 1
                                With CType(DicMainPages(lngActDBObjectID).DicCheckChanges, Dictionary(Of Long, String))
                                    Dim lngKey As Long = .Keys(i)
                                    Dim strValue As String = .Item(lngKey)
                                    '/* GET Values
                                    Dim dicFieldTitle As Dictionary(Of String, String) = DicMainPages(lngActDBObjectID).DicKatasterFieldTitles
                                    Dim dicCategory As Dictionary(Of String, String) = DicMainPages(lngActDBObjectID).DicKatasterFieldKategories
                                    Dim strCategory As String = dicFieldTitle(lngKey)
                                    Dim strKategory As String = ""
                                    Try
                                        strKategory = dicCategory(lngKey)
                                    Catch ex As Exception
                                    End Try

                                    CreateChangesBorder(strKategory, strCategory, strValue)
                                End With
                            Next
                            SP_CheckChangesParent.VerticalAlignment = VerticalAlignment.Top
                            SP_CheckChanges.HorizontalAlignment = HorizontalAlignment.Stretch
                            SP_CreateAuftrag.Visibility = Visibility.Visible
                            SP_SaveAbort.Margin = New Thickness(5)
                        End If
                    End If

                    '/* Neuen Datensatz direkt anlegen!
                Case 1
                    ' Tab 1 loads the field definitions for the current cadastre, with the same
                    ' query and column order as GetDefaultValues. Only while the form is still
                    ' empty does it build one input per field, grouped by category.
                    Dim strSQLString As String = "" &
            "SELECT tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ AS Type, tblObjectServerKontrollParameter.DefaultValue,tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.FieldSpecial
                FROM tblObjectServerKontrollField INNER JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
                WHERE (tblObjectServerKontrollField.Deleted = 0) AND (tblObjectServerKontrollField.ClientID = " & lngActClientID & ") AND (tblObjectServerKontrollField.KatasterName = @KatasterName)
                GROUP BY tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ, tblObjectServerKontrollParameter.DefaultValue, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.TabIndex, tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.FieldSpecial
                HAVING (tblObjectServerKontrollParameter.Typ IS NOT NULL)
                ORDER BY tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.TabIndex"

                    Dim dtFields As DataTable
                    Dim Kategorie As String = ""
                    Dim wpContainer As WrapPanel = Nothing
                    Dim Border As GroupBox = Nothing
                    Dim width As Integer = 170
                    Dim lstColumns As New List(Of Object)
                    Dim lstColumnValues As New List(Of String)

                    Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                        Using cmd = New SqlCommand(strSQLString, conn)
                            ' Here the cadastre name comes from the module name, while
                            ' GetDefaultValues uses strActKatasterShortName.
                            cmd.Parameters.AddWithValue("@KatasterName", Replace(strActModul, "Kataster-", "") & "")
                            Using reader As SqlDataReader = cmd.ExecuteReader
                                '/* Datatable laden
                                dtFields = New DataTable With {.TableName = "DT"}
                                dtFields.Load(reader)
                            End Using
                        End Using
                    End Using
                    ' The built form stays in place across tab visits, so entered values survive.
                    ' ResetFields clears it for a new capture.
                    If WP_KatasterFields.Children.Count = 0 Then
                        Dim cmbHeader As GroupBox = Nothing
                        '/* Fields erstellen
                        For i = 0 To dtFields.Rows.Count - 1
                            ' In VB a Dim without an initialiser inside a loop keeps its value
                            ' between iterations. This counter is therefore 0 only for the first
                            ' row, which starts the first group.
                            Dim intFieldCounter As Integer

                            If intFieldCounter = 0 Then
                                Kategorie = dtFields.Rows(i)(0)
                                '/* TitleControl erstellen
                                Dim TeBlo As New TextBlock With {.Text = Kategorie, .ToolTip = Kategorie, .VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis, .FontSize = 13, .Padding = New Thickness(2.5, 1, 2.5, 2.5), .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                                cmbHeader = New GroupBox With {.Header = TeBlo, .HorizontalAlignment = HorizontalAlignment.Stretch, .BorderThickness = New Thickness(0), .Margin = New Thickness(0, 0, 0, 10)}
                                '/* Ressourcen ändern
                                cmbHeader.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, clsThememanager.Default_SlateGray_Light)
                                cmbHeader.SetValue(HeaderedControlHelper.HeaderForegroundProperty, clsThememanager.Default_SlateGray)
                                wpContainer = New WrapPanel With {.HorizontalAlignment = HorizontalAlignment.Center}

                            ElseIf dtFields.Rows(i)(0) <> Kategorie Then

                                If wpContainer.Children.Count > 0 Then

                                    '/* BorderContainer
                                    Dim brdCurrenntPanelContainer = New Border With {.CornerRadius = New CornerRadius(2.5), .Width = 400, .Padding = New Thickness(1), .Margin = New Thickness(10, 0, 10, 10), .Background = clsThememanager.White, .BorderBrush = FindResource("Default_Gray_Light1"), .BorderThickness = New Thickness(1)}
                                    cmbHeader.Content = wpContainer

                                    brdCurrenntPanelContainer.Child = cmbHeader
                                    WP_KatasterFields.Children.Add(brdCurrenntPanelContainer)

                                    Kategorie = dtFields.Rows(i)(0)
                                    '/* TitleControl erstellen
                                    Dim TeBlo As New TextBlock With {.Text = Kategorie, .ToolTip = Kategorie, .VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis, .FontSize = 13, .Padding = New Thickness(2.5, 1, 2.5, 2.5), .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                                    cmbHeader = New GroupBox With {.Header = TeBlo, .BorderThickness = New Thickness(0), .Margin = New Thickness(0, 0, 0, 10)}
                                    '/* Ressourcen ändern
                                    cmbHeader.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, clsThememanager.Default_SlateGray_Light)
                                    cmbHeader.SetValue(HeaderedControlHelper.HeaderForegroundProperty, clsThememanager.Default_SlateGray)
                                End If
                                wpContainer = New WrapPanel With {.HorizontalAlignment = HorizontalAlignment.Center}
                            End If
                            ' Border keeps the most recent header so that the final group can be
                            ' closed after the loop.
                            If Not IsNothing(cmbHeader) Then
                                Border = cmbHeader
                            End If
                            ' Each field is a vertical panel with the label first and the input
                            ' second. Tab 2 reads Children(0) and Children(1) in that order.
                            Dim cmbPanel As New VirtualizingStackPanel With {.Orientation = Orientation.Vertical, .Tag = dtFields.Rows(i)(5), .Margin = New Thickness(10, -5, 10, 0), .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Stretch}
                            Dim cmbLabel As New Label With {.VerticalContentAlignment = VerticalAlignment.Bottom, .HorizontalContentAlignment = HorizontalAlignment.Left, .Height = 40, .Width = width, .Margin = New Thickness(-3.5, 0, 0, -3.5)}
                            Dim tctTitle As New UC_TextblockTitle With {.UC_Text = dtFields.Rows(i)(1), .UC_TextblockWidth = width - 5, .HorizontalAlignment = HorizontalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = FindResource("TextBox_Header")}
                            cmbLabel.Content = tctTitle
                            cmbPanel.Children.Add(cmbLabel)
                            Dim strType As String = Left(dtFields.Rows(i)(2), 3)
                            Dim lngFieldId As Long = dtFields.Rows(i)(5)
                            ' Column 3 is the parameter type code, which picks the text control
                            ' below: 1 gives autosize text, 7 a time box, 4 a date picker, and
                            ' anything else a numeric box.
                            Dim lngFieldTypId As Long = dtFields.Rows(i)(3)
                            Dim strFieldSpecial As String = Functions.Nz(dtFields.Rows(i)(7), 0)
                            '/* Prüfen ob Textbox oder Memo
                            If strType = "txt" Or strType = "mem" Then
                                '/* Textfelder nach Typ generieren!
                                Dim cmbTB

                                Select Case lngFieldTypId
                                    Case "1"
                                        cmbTB = New UC_TextboxTextAutosize With {.Width = width, .HorizontalAlignment = HorizontalAlignment.Left}
                                        cmbTB.Content.children(0).Text = ""

                                        ' The special flag '1' shows the auto-increment control on
                                        ' the title and ties it to this field ID.
                                        If strFieldSpecial = "1" Then
                                            tctTitle.UC_IsAutoHochzählenVisibility = Visibility.Visible
                                            tctTitle.UC_FieldID = lngFieldId
                                        End If
                                    Case "7"
                                        cmbTB = New UC_TextboxTime With {.Width = width, .HorizontalAlignment = HorizontalAlignment.Left}
                                        cmbTB.Content.children(0).Text = ""
                                        '/* Datum spezielle order Uhrzeit Maske!
                                    Case "4"
                                        cmbTB = New UC_DatePicker With {.Width = width, .HorizontalAlignment = HorizontalAlignment.Left}
                                        cmbTB.Content.children(0).Text = ""
                                    Case Else
                                        '/* TextBoxNumber
                                        cmbTB = New UC_TextboxNumbers With {.Width = width, .HorizontalAlignment = HorizontalAlignment.Left}
                                        Dim txtNUM As TextBox = cmbTB.Content.children(0)
                                        ' When own object IDs are in use, the field that stores
                                        ' the object number is locked, because BtnSave_Click fills
                                        ' it from the extern ID.
                                        If lngFieldId = DicMainPages(lngActDBObjectID).lngOwnObject_KontrollFieldID And DicMainPages(lngActDBObjectID).boolUseOwnObjectID Then
                                            txtNUM.IsEnabled = False
                                        End If
                                        txtNUM.Text = ""
                                End Select
                                '/// TextboxFields
                                cmbPanel.Children.Add(cmbTB)
                                '/* CheckBox
                            ElseIf strType = "chk" Then
                                ' A check-box field becomes a switch with no captions, starting
                                ' off. Tab 2 records it only when it is on, with the value 'True'.
                                Dim cmbCheckBox As New ToggleSwitch With {.Header = "", .Margin = New Thickness(0, -24, 0, 0), .OnContent = "", .OffContent = "", .Width = width, .HorizontalAlignment = HorizontalAlignment.Left}
                                cmbCheckBox.IsOn = False
                                cmbPanel.Children.Add(cmbCheckBox)
                                '/* Liste oder Combobox
                            ElseIf strType = "lst" Or strType = "cbo" Then

                                '/// ComboboxFields
                                Dim cmbCombobox As New UC_Combobox With {.Width = width, .HorizontalAlignment = HorizontalAlignment.Left, .UC_boolAbortLostFocus = False, .UC_AllowAllValue = True}
                                Dim cmbCombo As ComboBox = cmbCombobox.Content.children(0)
                                cmbCombo.Text = ""

                                If strType = "lst" Then
                                    ' List fields load their items when they receive focus,
                                    ' through the main page's cboSetListSource. Combo fields get
                                    ' no such handler.
                                    AddHandler cmbCombo.GotFocus, Sub(senderCombo As Object, eCombo As RoutedEventArgs) DicMainPages(lngActDBObjectID).cboSetListSource(senderCombo, eCombo)
                                End If
                                cmbPanel.Children.Add(cmbCombobox)
                            End If

                            ' The Tag is the field ID, which tab 2 reads back as the third part of
                            ' each finding.
                            cmbPanel.Tag = lngFieldId

                            lstColumns.Add(cmbPanel)

                            wpContainer.Children.Add(cmbPanel)

                            intFieldCounter += 1
                        Next
                    End If

                    '/* Border füllen und finale Gruppe erstellen
                    If Not IsNothing(Border) Then
                        If wpContainer.Children.Count > 0 And Not IsNothing(Border) Then
                            '/* BorderContainer
                            Dim brdCurrenntPanelContainer = New Border With {.CornerRadius = New CornerRadius(2.5), .Width = 400, .Padding = New Thickness(1), .Margin = New Thickness(10, 0, 10, 10), .Background = clsThememanager.White, .BorderBrush = FindResource("Default_Gray_Light1"), .BorderThickness = New Thickness(1)}
                            Border.Content = wpContainer

                            brdCurrenntPanelContainer.Child = Border

                            WP_KatasterFields.Children.Add(brdCurrenntPanelContainer)
                            '/* TitleControl erstellen
                            Dim TeBlo As New TextBlock With {.Text = Kategorie, .ToolTip = Kategorie, .VerticalAlignment = VerticalAlignment.Center, .TextTrimming = TextTrimming.CharacterEllipsis, .FontSize = 13, .Padding = New Thickness(2.5, 1, 2.5, 2.5), .Foreground = clsThememanager.Default_SlateGray}
                            Border = New GroupBox With {.Header = TeBlo, .BorderThickness = New Thickness(0), .Margin = New Thickness(0, 0, 0, 15)}
                            '/* Ressourcen ändern
                            Border.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, clsThememanager.Default_SlateGray_Light)
                            Border.SetValue(HeaderedControlHelper.HeaderForegroundProperty, clsThememanager.Default_SlateGray)

                        End If
                    End If

                ' Tab 0 in a mass change switches both boxes on and then off. They end unchecked
                ' after passing through the checked state, so both their Checked and Unchecked
                ' events have fired and both date options are shown. For a single row the options
                ' are hidden and both pickers are enabled.
                Case 0
                    If DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItems.Count > 1 Then
                        chkDate_IsActive.IsChecked = True
                        chkNextVisitDate_IsActive.IsChecked = True
                        chkDate_IsActive.IsChecked = False
                        chkNextVisitDate_IsActive.IsChecked = False
                        chkDate_IsActive.Visibility = Visibility.Visible
                        chkNextVisitDate_IsActive.Visibility = Visibility.Visible
                    Else
                        UC_Save_NextVisitDate.IsEnabled = True
                        UC_Save_Datum.IsEnabled = True
                        chkDate_IsActive.Visibility = Visibility.Collapsed
                        chkNextVisitDate_IsActive.Visibility = Visibility.Collapsed
                    End If

            End Select
        End If

    End Sub
    ''' <summary>
    ''' Adds one summary row, showing the field title and category with the value in green. A value
    ''' containing 'true' or 'false' is lowercased and those words become 'Aktiviert' or
    ''' 'Deaktiviert', so 'True' gives 'Aktiviert'. An empty value shows '-'.
    ''' </summary>
    Private Sub CreateChangesBorder(Kategorie As String, Title As String, Value As String)

        Dim NewElement As New UC_ElementAssigned With {.UC_Title = Title, .UC_SubTitle = Kategorie, .UC_ElementBackground = clsThememanager.Default_Green, .Margin = New Thickness(0, 2.5, 0, 2.5), .UC_IsBorderVisibility = Visibility.Collapsed}
        Dim TeBloValue As New TextBlock With {.FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Green, .Margin = New Thickness(5, 0, 0, 0)}

        '/* Change Boolean To String
        If Len(Value) > 0 Then
            If InStr(Value.ToLower, "true") > 0 Or InStr(Value.ToLower, "false") > 0 Then
                TeBloValue.Text = Replace(Replace(Value.ToLower, "true", "Aktiviert").ToLower, "false", "Deaktiviert")
            Else
                TeBloValue.Text = Value
            End If
        Else
            TeBloValue.Text = "-"
        End If

        NewElement.GrObjects.Children.Add(TeBloValue)
        SP_CheckChanges.Children.Add(NewElement)
    End Sub
    ''' <summary>
    ''' Opens the field form on tab 1 with the header and save tabs hidden. The user comes back
    ''' through the field buttons, which restore them.
    ''' </summary>
    Private Sub AddFeststellungen(sender As Object, e As RoutedEventArgs)
        mti_Kopfdaten.Visibility = Visibility.Collapsed
        mti_Speichern.Visibility = Visibility.Collapsed
        TabControl_More.SelectedIndex = 1
    End Sub

#End Region

#Region "Buttons"
    ''' <summary>
    ''' Saves either a new object with its first inspection or an inspection for every selected grid
    ''' row, then refreshes the grid, resets the shared page state and leaves the page. The exits at
    ''' the confirmation prompts happen before the progress overlay appears. The later exits hide
    ''' the overlay again.
    ''' </summary>
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        '/// Warnung ausgeben
        Dim boolWithoutFeststellung As Boolean = False
        ' A save covering several rows asks for confirmation first. It also turns on the per-row
        ' date options that the update loop reads.
        If DicMainPages(lngActDBObjectID).GetDGFlexi.SelectedItems.Count > 1 Then
            If Not Await ShowMessageBox(CurrentWindow, "Massenänderung", "Möchten Sie wirklich alle ausgewählten Objekte speichern?", "Ja", "Nein") Then
                Exit Sub
            End If
            boolWithoutFeststellung = True
        End If
        '/// Datum prüfen
        Try
            ' A future inspection date needs confirmation. Text that does not parse skips the
            ' question.
            If CDate(dat_Save_Datum.Text) > Now.Date Then
                If Not Await ShowMessageBox(CurrentWindow, "Datum liegt in der Zukunft", "Das Datum liegt in der Zukunft." & vbCrLf & "Soll dennoch gespeichert werden?", "Ja", "Nein") Then
                    Exit Sub
                End If
            End If

        Catch ex As Exception

        End Try


        Dim int_Progress As Double = 0
        brdLoading.Visibility = Visibility.Visible
        RefreshLoading(int_Progress)

        ' One connection serves the object creation, the inspection saves and the grid refresh,
        ' and it is closed at the end.
        Dim conn_update = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

        lstChanges = New List(Of String)
        Dim dg As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
        ' Column 0 of the selected save inspector row is the name stored with the inspection.
        ' CheckSave keeps saving disabled while no inspector is selected.
        Dim strCurrentUserName As String = cbo_Save_Kontrolleur.SelectedItem.Row.ItemArray(0)
        Dim lngKatasterID As Long = DicMainPages(lngActDBObjectID).ActObjectKatasterID
        Dim lstCreateFlexi As New List(Of Long)
        Dim lngKontrollArtID As Long
        Dim lngNewObjectID As Long

        If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then

            Dim value As Long = cbo_Kopfdaten_Ortsdetails.SelectedItem.row.itemarray(1)
            ' The extern ID text is converted straight to Long, so it must be numeric. Distance
            ' and coordinates fall back to 0 when empty.
            Dim lngExternObjectID As Long = txt_Kopfdaten_ExternObjectID.Text
            Dim dblKM As Double = Functions.Nz(txt_Kopfdaten_Kilometer.Text, 0)
            Dim dblLaenge As Double = Functions.Nz(txt_Kopfdaten_Längengrad.Text, 0)
            Dim dblBreite As Double = Functions.Nz(txt_Kopfdaten_Breitengrad.Text, 0)
            Dim lngObjectArt As Long = cbo_Kopfdaten_Objectart.SelectedItem.Row.ItemArray(0)
            lngKontrollArtID = DicMainPages(lngActDBObjectID).lngErsterfassungKontrollartID

            '/* DIC für Logbuch füllen
            If DicMainPages(lngActDBObjectID).DicKatasterIDFields.count = 0 Then
                GetDefaultValues()
            End If
            ' Builds the full field list: every known field gets an entry, valued from
            ' lstCheckChanges or left empty. With own object IDs, field
            ' lngOwnObject_KontrollFieldID receives the extern ID instead, so extern ID 1005 gives
            ' '<field ID>|1005'.
            For x = 0 To DicMainPages(lngActDBObjectID).DicKatasterIDFields.Count - 1
                With CType(DicMainPages(lngActDBObjectID).DicKatasterIDFields, Dictionary(Of Long, String))
                    Dim lngKey As Long = .Keys(x)
                    Dim strValue As String = ""
                    '/* Änderungen prüfen
                    For y = 0 To lstCheckChanges.Count - 1
                        If CLng(Split(lstCheckChanges(y), "|")(2)) = lngKey Then
                            strValue = Replace(Replace(Split(lstCheckChanges(y), "|")(3), "True", "Wahr"), "False", "Falsch")
                            Exit For
                        End If
                    Next
                    If DicMainPages(lngActDBObjectID).boolUseOwnObjectID Then
                        '/* Wenn zur externen ObjectID das eigene Feld übereinstimmt diese Zuweisung übergeben
                        If .Keys(x) = DicMainPages(lngActDBObjectID).lngOwnObject_KontrollFieldID Then
                            lstChanges.Add(.Keys(x) & "|" & lngExternObjectID)
                        Else
                            lstChanges.Add(.Keys(x) & "|" & strValue)
                        End If
                    Else
                        lstChanges.Add(.Keys(x) & "|" & strValue)
                    End If
                End With
            Next
            '/* Change Values with special Fields
            CheckSpecialFields(lstChanges)
            ' lstChanges is empty here only when CheckSpecialFields cleared it or when no field is
            ' defined.
            If lstChanges.Count = 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fehler beim speichern!", "Ok")
                brdLoading.Visibility = Visibility.Collapsed
                PB_Loading.Value = 0
                boolLockRefreshDG = False
                Exit Sub
            Else

                ' Creates the object first, then its first inspection with the first-capture
                ' control type, then a task if one was requested. Progress moves to 50 and then 70
                ' between these steps.
                lngNewObjectID = Kataster.CreateObject(lngExternObjectID, lngObjectArt, value, lngKatasterID, dblKM, dblLaenge, dblBreite, "", conn_update)
                int_Progress = 50
                RefreshLoading(int_Progress)
                Kataster.SaveKatasterKontrolle(lngNewObjectID, lngKontrollArtID, dat_Save_Datum.Text, dat_Save_NächstesKontrolldatum.Text, strCurrentUserName, lstChanges, False, lngActClientID, lngActUserID, conn_update)
                If TSBCreateAuftrag.IsOn Then
                    Dim TaskID As Long = Kataster.CreateTaskFromKataster(lngNewObjectID, DicMainPages(lngActDBObjectID).strActKatasterShortName, lngActClientID, lngActUserID, strActUsername, strActBackendPath, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))

                    DicMainPages(lngActDBObjectID).SetKartenauschnittToAuftrag(3, TaskID)

                End If
                int_Progress = 70
                RefreshLoading(int_Progress)
                lstCreateFlexi.Add(lngNewObjectID)
                ' Reloads the map's object types. For an object without coordinates (both 0),
                ' SetObjectGeographyFromNKAbschnitt is called for the new object ID.
                Dim intraktiveKarte As UC_Map = DicMainPages(lngActDBObjectID).getUC_Map
                intraktiveKarte.DicKatasterObjektArten.Clear()
                intraktiveKarte.DicKatasterObjektArten = intraktiveKarte.GetKatasterObjektArten(conn_update)

                '/* Interaktive Karte
                If dblLaenge = 0 And dblBreite = 0 Then
                    Dim clsDynamicFunctions As New ClsDynamicFunctions
                    clsDynamicFunctions.SetObjectGeographyFromNKAbschnitt(True, lngNewObjectID)

                End If

            End If
        Else
            ' On the edit path, column 0 of the chosen control type is its ID. The findings come
            ' from DicCheckChanges, with the same True and False wording as CheckNextVisitDate.
            lngKontrollArtID = cbo_Save_Kontrollart.SelectedItem.Row.ItemArray(0)

            '/* Änderungen speichern
            For i = 0 To DicMainPages(lngActDBObjectID).DicCheckChanges.Count - 1
                With CType(DicMainPages(lngActDBObjectID).DicCheckChanges, Dictionary(Of Long, String))

                    lstChanges.Add(.Keys(i) & "|" & Replace(Replace(.Values(i), "True", "Wahr"), "False", "Falsch"))
                End With
            Next

            '/* Übergebene KatasterID
            If DicMainPages(lngActDBObjectID).boolSaveWithoutFeststellung = False Then
                '/* Change Values with special Fields
                CheckSpecialFields(lstChanges)

                ' Unless saving without findings is allowed, an empty change list ends the save
                ' silently. An edit with no findings therefore needs boolSaveWithoutFeststellung
                ' to be set.
                If lstChanges.Count = 0 Then
                    brdLoading.Visibility = Visibility.Collapsed
                    PB_Loading.Value = 0
                    boolLockRefreshDG = False
                    Exit Sub
                End If
            End If


            ' Progress refreshes are spaced out according to the selection size. With 50 rows
            ' lngAddValue is 25, so the first refresh happens on row 26 at CLng(26*75/50) = 39.
            ' With 10 rows or fewer the bar updates on every row from the second one on.
            Dim int_Increment As Long = 1
            Dim lngAddValue As Long = 10
            int_Progress = 0


            If dg.SelectedItems.Count <= 10 Then
                lngAddValue = 1
            ElseIf dg.SelectedItems.Count <= 100 Then
                lngAddValue = 25
            ElseIf dg.SelectedItems.Count <= 250 Then
                lngAddValue = 50
            ElseIf dg.SelectedItems.Count <= 500 Then
                lngAddValue = 125
            ElseIf dg.SelectedItems.Count <= 1000 Then
                lngAddValue = 200
            Else
                lngAddValue = 350
            End If
            Dim lngCount As Long = 0
            RefreshLoading(10)

            '/* SQL UPDATE
            For Each itm In dg.SelectedItems
                lngNewObjectID = itm.row.itemarray(0)

                ' Each row starts from the two picker dates. In a mass change, a checked option
                ' keeps that row's own Letzte_Kontrolle or Nächste_Kontrolle value instead.
                Dim dtKontrolle As Date = CDate(dat_Save_Datum.Text)
                Dim dtNextKontrolle As Date = CDate(dat_Save_NächstesKontrolldatum.Text)

                If boolWithoutFeststellung Then
                    If chkDate_IsActive.IsChecked Then
                        Dim date1 = itm.Row.Table.Columns("Letzte_Kontrolle").Ordinal
                        dtKontrolle = CDate(itm.row.itemarray(date1))
                    End If
                    If chkNextVisitDate_IsActive.IsChecked Then
                        Dim date2 = itm.Row.Table.Columns("Nächste_Kontrolle").Ordinal
                        dtNextKontrolle = CDate(itm.row.itemarray(date2))
                    End If
                End If

                ' The connection is created again when its connection string has become empty,
                ' before it is used for this row.
                If Len(conn_update.ConnectionString & "") = 0 Then conn_update = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Kataster.SaveKatasterKontrolle(lngNewObjectID, lngKontrollArtID, dtKontrolle, dtNextKontrolle, strCurrentUserName, lstChanges, True, lngActClientID, lngActUserID, conn_update)

                If TSBCreateAuftrag.IsOn Then
                    Dim TaskID As Long = Kataster.CreateTaskFromKataster(lngNewObjectID, DicMainPages(lngActDBObjectID).strActKatasterShortName, lngActClientID, lngActUserID, strActUsername, strActBackendPath, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                    DicMainPages(lngActDBObjectID).SetKartenauschnittToAuftrag(3, TaskID)

                End If

                ' Every saved ID is collected for the grid refresh below. After the loop,
                ' lngNewObjectID holds the last processed row, which SetFocusonID later selects.
                lstCreateFlexi.Add(lngNewObjectID)
                int_Progress = CLng((int_Increment * 75) / dg.SelectedItems.Count)
                If lngCount >= lngAddValue Then
                    RefreshLoading(int_Progress)
                    lngCount = 0
                End If

                int_Increment += 1
                lngCount += 1
            Next
        End If
        '/* Flexieintrag erstellen oder updaten
        With DicMainPages(lngActDBObjectID)
            Dim boolUseOwnObjectID As Boolean = .boolUseOwnObjectID
        End With
        Dim flx As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi

        ' The grid refresh scales with the number of saved objects. More than 100 rebuilds the
        ' whole grid. Exactly one recreates the flexi entries and refreshes that row, or rebuilds
        ' an empty grid. Between 2 and 100, the source table is loaded once and each row is
        ' refreshed from it.
        If lstCreateFlexi.Count > 0 Then

            Dim dtFlexi = flx.GetDT
            Dim strSourceString As String = flx.GetActFlexiSource

            If lstCreateFlexi.Count > 100 Then
                boolLockRefreshDG = False
                flx.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, , , 0)
            ElseIf lstCreateFlexi.Count = 1 Then
                RefreshLoading(int_Progress)
                If LstCreateFlexiEinträge.Contains(DicMainPages(lngActDBObjectID).strActKatasterShortName) Then
                    LstCreateFlexiEinträge.Remove(DicMainPages(lngActDBObjectID).strActKatasterShortName)
                End If
                DicMainPages(lngActDBObjectID).CreateFlexiEinträge(DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete)
                int_Progress += 10
                RefreshLoading(int_Progress)

                '/* Reload bei neuanlage! existierenden Datensatz aktualisieren
                If flx.GetDGMain.Items.Count = 0 Then
                    boolLockRefreshDG = False
                    flx.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, , , 0)
                Else
                    For i = 0 To lstCreateFlexi.Count - 1
                        flx.RefreshDataTable("ObjectID", lstCreateFlexi(i), strSourceString, dtFlexi, DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew, conn_update)
                    Next

                    flx.SetFlexiLabelAnzahl(dtFlexi.DefaultView, dtFlexi)

                End If


            Else
                ' For edits the source is read once into DT with a 120-second timeout. A failed
                ' load leaves DT as Nothing, and RefreshDataTable receives it as it is.
                boolLockRefreshDG = True
                Dim DT As DataTable = Nothing

                If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew = False Then
                    strSourceString = GetFlexiTableSource(lngActSourceID, False)
                    Try
                        Using cmd = New SqlCommand(strSourceString, conn_update)
                            cmd.CommandTimeout = 120
                            DT = New DataTable With {.TableName = "DT"}
                            DT.BeginLoadData()
                            DT.Load(cmd.ExecuteReader)
                            DT.EndLoadData()
                        End Using
                    Catch ex As Exception

                    End Try
                End If

                For i = 0 To lstCreateFlexi.Count - 1
                    flx.RefreshDataTable("ObjectID", lstCreateFlexi(i), strSourceString, dtFlexi, DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew, conn_update, DT)
                Next
            End If
        End If
        ' Final reset: both change lists are cleared and new mode ends. The cadastre is then
        ' reloaded with rebuilds and selection changes blocked only while ReloadKataster runs.
        int_Progress = 100
        RefreshLoading(int_Progress)
        conn_update.Close()
        conn_update.Dispose()
        lstCheckChanges.Clear()
        lstChanges.Clear()
        DicMainPages(lngActDBObjectID).ShowSaveButton(False)
        DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew = False
        DicMainPages(lngActDBObjectID).boolDontAllowRebuild = True
        DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = True
        DicMainPages(lngActDBObjectID).ReloadKataster(Nothing, Nothing)
        DicMainPages(lngActDBObjectID).MainPagePropertys.boolDontAllowSelectionChange = False
        DicMainPages(lngActDBObjectID).boolDontAllowRebuild = False
        flx.SetFocusonID(lngNewObjectID)
        '/* Slide1_Laeden UserControl inaktiv schalten
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        DicMainPages(lngActDBObjectID).boolSaveWithoutFeststellung = False

        brdLoading.Visibility = Visibility.Collapsed
        PB_Loading.Value = 0
        boolLockRefreshDG = False
    End Sub
    ''' <summary>
    ''' Cancels the page. It asks for confirmation only when findings were collected or an object
    ''' type is chosen, and declining keeps the page open with new mode unchanged.
    ''' </summary>
    Private Async Sub Abort()
        If lstCheckChanges.Count > 0 Or Not cbo_Kopfdaten_Objectart.SelectedIndex = -1 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein") Then

                DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew = False
                '/* Slide1_Laeden UserControl inaktiv schalten
                SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

            End If
        Else
            DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew = False
            '/* Slide1_Laeden UserControl inaktiv schalten
            SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

        End If
    End Sub
    ''' <summary>
    ''' Moves from the header tab to the save tab in new mode. It copies the header inspector into
    ''' the save combo, then rejects distance, longitude or latitude text that IsNumeric refuses,
    ''' naming the wrong field. The header inspector is already selected, because CheckKopfdaten
    ''' enables this button only then.
    ''' </summary>
    Private Async Sub BtnAddObject_Click(sender As Object, e As RoutedEventArgs)

        For i = 0 To cbo_Save_Kontrolleur.Items.Count - 1
            If cbo_Save_Kontrolleur.Items(i).row.itemarray(1) = cbo_Kopfdaten_Kontrolleur.SelectedItem.row.itemarray(1) Then
                cbo_Save_Kontrolleur.SelectedIndex = i
                Exit For
            End If
        Next

        If Len(UC_Kopfdaten_KM.Content.children(0).text) > 0 And Not IsNumeric(UC_Kopfdaten_KM.Content.children(0).text) Then
            Await ShowMessageBox(CurrentWindow, "Falsches Format", "Die Eingabe im KM-Feld beinhaltet ein falsches Format.", "Ok")
            Exit Sub
        End If
        If Len(UC_Kopfdaten_Laengengrad.Content.children(0).text) > 0 And Not IsNumeric(UC_Kopfdaten_Laengengrad.Content.children(0).text) Then
            Await ShowMessageBox(CurrentWindow, "Falsches Format", "Die Eingabe im Längengrad-Feld beinhaltet ein falsches Format.", "Ok")
            Exit Sub
        End If
        If Len(UC_Kopfdaten_Breitengrad.Content.children(0).text) > 0 And Not IsNumeric(UC_Kopfdaten_Breitengrad.Content.children(0).text) Then
            Await ShowMessageBox(CurrentWindow, "Falsches Format", "Die Eingabe im Breitengrad-Feld beinhaltet ein falsches Format.", "Ok")
            Exit Sub
        End If

        TabControl_More.SelectedIndex = 2
        CheckSave()
    End Sub

    ''' <summary>
    ''' When checked, a mass change keeps each row's stored inspection date, so the picker is
    ''' disabled. Unchecking enables it again.
    ''' </summary>
    Private Sub chkDate_IsActive_Checked(sender As Object, e As RoutedEventArgs)
        UC_Save_Datum.IsEnabled = False

    End Sub

    Private Sub chkDate_IsActive_Unchecked(sender As Object, e As RoutedEventArgs)
        UC_Save_Datum.IsEnabled = True

    End Sub
    ''' <summary>
    ''' When checked, a mass change keeps each row's stored next visit date, so the picker is
    ''' disabled. Unchecking enables it again.
    ''' </summary>
    Private Sub chkNextVisitDate_IsActive_Checked(sender As Object, e As RoutedEventArgs)
        UC_Save_NextVisitDate.IsEnabled = False

    End Sub

    Private Sub chkNextVisitDate_IsActive_Unchecked(sender As Object, e As RoutedEventArgs)
        UC_Save_NextVisitDate.IsEnabled = True

    End Sub

    ''' <summary>
    ''' GPS.GetGPS returns a value at index 0 that goes into the longitude box and one at index 1
    ''' that goes into the latitude box. Both location buttons do the same thing.
    ''' </summary>
    Private Sub BtnLiveStandort1_Click(sender As Object, e As RoutedEventArgs)
        Dim ary As Object = GPS.GetGPS("SENSOR", 1000, 100, True)
        UC_Kopfdaten_Laengengrad.Content.children(0).Text = ary(0)
        UC_Kopfdaten_Breitengrad.Content.children(0).Text = ary(1)

    End Sub

    Private Sub BtnLiveStandort2_Click(sender As Object, e As RoutedEventArgs)
        Dim ary As Object = GPS.GetGPS("SENSOR", 1000, 100, True)
        UC_Kopfdaten_Laengengrad.Content.children(0).Text = ary(0)
        UC_Kopfdaten_Breitengrad.Content.children(0).Text = ary(1)

    End Sub
#End Region

End Class
