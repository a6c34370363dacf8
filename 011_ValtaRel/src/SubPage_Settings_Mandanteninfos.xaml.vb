' Shows a client's master data (company names, tax numbers, address, contact and bank details) and
' writes it back as business-term values stored per client with validity dates. On initialization
' one connection fills the country combobox and then each field is loaded, using the business-term
' key held in the control's Tag. Saving walks the page's user controls and reads each control's
' text or combobox selection. Each value is passed to a validate routine that inserts, updates or
' deletes the stored record. Errors from those database routines collect in strErrorMessage, which
' the save handler clears first and shows at the end; Abort is called only when the string stays
' empty.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Microsoft.SqlServer.Types
Imports cyneren.base

Public Class SubPage_Settings_Mandanteninfos

    Dim lngActID As Long
    Dim lngActParentID As Long
    Dim boolNew As Boolean = True
    Dim lstCheckChanges As New List(Of Object)
    ''' <summary>
    ''' Passed to SubPageLoadStartParameter when the page starts and handed to the help center as
    ''' its open arguments.
    ''' </summary>
    Dim lngDBObjectID As Long = 166
    ''' <summary>
    ''' Shared error buffer: the validate, insert, update and delete routines append to it instead
    ''' of throwing, so one save can gather messages from several fields.
    ''' </summary>
    Dim strErrorMessage As String = ""

    ''' <summary>
    ''' Comboboxes are filled before SetValues runs, because SetValues selects a combobox entry by
    ''' matching against its items; with the order reversed the country combobox would have no items
    ''' and would stay unselected.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "Mandanteninfos", True)

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)
        End Using

        SetValues()

    End Sub

    ''' <summary>
    ''' Loads the value of every listed field for the current client, using the value valid at the
    ''' current time.
    ''' </summary>
    Private Sub SetValues()


        Try
            'var defintions
            Dim lstUCs As New List(Of UserControl)

            lstUCs.Add(UC_Unternehmen)
            lstUCs.Add(UC_Handelsname)
            lstUCs.Add(UC_UmsatzsteuerID)
            lstUCs.Add(UC_Steuernummer)
            lstUCs.Add(UC_RechtlicheInformationen)
            lstUCs.Add(UC_ElektronischeAdresse)
            lstUCs.Add(UC_StraßeUndHausnummer)
            lstUCs.Add(UC_PLZ)
            lstUCs.Add(UC_Ort)
            lstUCs.Add(UC_Bundesland)
            lstUCs.Add(UC_Land)
            lstUCs.Add(UC_NameAnsprechpartner)
            lstUCs.Add(UC_Mail)
            lstUCs.Add(UC_Telefon)
            lstUCs.Add(UC_Kontoname)
            lstUCs.Add(UC_IBAN)
            lstUCs.Add(UC_BIC)


            ' One connection serves all seventeen lookups and is disposed after the loop.
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                For i = 0 To lstUCs.Count - 1
                    Dim ParentCTRL As Object = lstUCs(i)
                    ' The control's Tag holds the business-term key. Members are reached through
                    ' Object, so they are late-bound and resolved only at run time.
                    Dim strBT As String = ParentCTRL.Tag
                    Dim strVal As Object = clsEinvoice.GetCynerenKundeBusinessTermValue(strBT, lngActClientID, Now, SQLConn)

                    ' Combobox items are data rows, and the first column of each row is compared
                    ' with the stored value. The selection is reset to -1 first, so a stored value
                    ' with no matching row leaves the box empty; for example, a stored "DE"
                    ' selects the first row whose first column is "DE".
                    If TypeOf (ParentCTRL) Is UC_Combobox Then
                        Dim CBO As ComboBox = ParentCTRL.content.children(0)
                        CBO.SelectedIndex = -1

                        For j = 0 To CBO.Items.Count - 1
                            If CBO.Items(j).row.itemarray(0) = strVal Then
                                CBO.SelectedIndex = j
                                Exit For
                            End If
                        Next

                    Else
                        ' Every other control is expected to have, as the first child of its
                        ' content, an element with a Text property that takes the value.
                        ParentCTRL.content.children(0).text = strVal
                    End If
                Next

            End Using


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the country combobox needs items from the database on this page.
    ''' </summary>
    Sub SetComboboxen(ByVal SQLConn As SqlClient.SqlConnection)
        SetLänderkennung(UC_Land.Content.children(0), SQLConn)
    End Sub

    ''' <summary>
    ''' Looks up the record for this term and client that is valid at ActDate. If a record exists,
    ''' an empty Value deletes it and a non-empty Value updates it. If no record exists, a non-empty
    ''' Value is inserted and an empty one does nothing. Errors are appended to strErrorMessage
    ''' rather than raised.
    ''' </summary>
    Private Sub ValidateCynerenKundeBusinessTermValue(ByVal BT As String, ByVal Value As String,
                                            ByVal ClientID As Long, ByVal ActDate As Date, ByVal ValidFrom As Date, ByVal ValidTo As Date, ByVal SQLConn As SqlClient.SqlConnection)
        Dim sql As String
        Dim btId As SqlHierarchyId
        Try
            sql = "SELECT *
            FROM tbl_CynerenKunde_businessTerms 
            WHERE businessterm=@BT
            AND ClientID=@ClientID
            AND validFrom <= @ValidDate
            AND validTo >= @ValidDate"

            Using SQLCmd As New SqlClient.SqlCommand(sql, SQLConn)
                SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
                SQLCmd.Parameters.AddWithValue("@BT", BT)
                SQLCmd.Parameters.AddWithValue("@ValidDate", FormatDateToSQLDate(ActDate))
                Using SQLReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    If SQLReader.HasRows Then
                        ' If several rows match, the btId of the last row read is the one used.
                        While SQLReader.Read
                            btId = SQLReader("btId")
                        End While
                        If Len(Value) = 0 Then
                            DeleteCynerenKundeBusinessTermValue(btId, BT, ClientID, ActDate, ValidFrom, ValidTo, SQLConn)
                        Else
                            UpdateCynerenKundeBusinessTermValue(Value, btId, BT, ClientID, ActDate, ValidFrom, ValidTo, SQLConn)
                        End If
                    Else
                        If Len(Value) > 0 Then
                            InsertCynerenKundeBusinessTermValue(BT, Value, ClientID, ActDate, ValidFrom, ValidTo, SQLConn)
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            strErrorMessage &= ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Runs one batch: it asks a stored procedure for the next btId, puts a single row into a
    ''' table-valued variable and calls the insert procedure. A temp table shaped like the empty
    ''' result variable is created beforehand, and its rows are selected back at the end.
    ''' </summary>
    Private Sub InsertCynerenKundeBusinessTermValue(ByVal BT As String, ByVal Value As String,
                                                  ByVal ClientID As Long, ByVal ActDate As Date, ByVal ValidFrom As Date, ByVal ValidTo As Date, ByVal SQLConn As SqlClient.SqlConnection)
        Dim SQL As String

        Try
            SQL = "
            DECLARE @btId HIERARCHYID;
            DECLARE @cynerenKundeBusinessTermsToInsert [dbo].[tblt_CynerenKunde_buinessTerm_Values];
            DECLARE @tmpBtInsertRes tblt_CynerenKunde_businessTerms_ValidateResult;
            IF OBJECT_ID('tempdb..#CynerenKunde_update_businessTermsResults') IS NOT NULL
                DROP TABLE #CynerenKunde_update_businessTermsResults;
            SELECT * INTO #CynerenKunde_update_businessTermsResults FROM @tmpBtInsertRes;

            EXEC [dbo].CynerenKunde_businessTerm_getNextBtId 
            @clientId = @ClientID,
            @businessTerm = @businessTerm,
            @nextBtId = @btId OUTPUT;

            INSERT INTO @cynerenKundeBusinessTermsToInsert (
                ClientID, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @ClientID, @btId, @businessTerm, @businessTermValue, @ValidFrom, @ValidTo
            );

            EXEC [dbo].CynerenKunde_insert_businessTerms 
            @cynerenKundeBusinessTermsToInsert = @cynerenKundeBusinessTermsToInsert;
            SELECT *
            FROM #CynerenKunde_update_businessTermsResults;
            "
            Using SQLCmd As New SqlClient.SqlCommand(SQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
                SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
                SQLCmd.Parameters.AddWithValue("@businessTermValue", Value)
                SQLCmd.Parameters.AddWithValue("@ValidFrom", ValidFrom)
                SQLCmd.Parameters.AddWithValue("@ValidTo", ValidTo)
                ' Only result rows whose msgType equals "error", ignoring case, and whose text is
                ' not empty are added to strErrorMessage; rows of any other type are passed over.
                Using SQLReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    While SQLReader.Read
                        Dim msgNumber As String = SQLReader("msgNumber")
                        Dim msgType As String = SQLReader("msgType")
                        Dim msgText = SQLReader("msgText")
                        Select Case msgType.ToLower
                            Case "error"
                                If Len(msgText) > 0 Then strErrorMessage &= msgText
                        End Select
                    End While
                End Using
            End Using
        Catch ex As Exception
            strErrorMessage &= ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same batch pattern as the insert, but it reuses the existing btId, so the stored
    ''' row keeps its identity while its value and dates change.
    ''' </summary>
    Private Sub UpdateCynerenKundeBusinessTermValue(ByVal Value As String, ByVal HierarchyID As SqlHierarchyId, ByVal BT As String,
                                                  ByVal ClientID As Long, ByVal ActDate As Date, ByVal ValidFrom As Date, ByVal ValidTo As Date, ByVal SQLConn As SqlClient.SqlConnection)
        Dim SQL As String
        Try
            SQL = "
            DECLARE @cynerenKundeBusinessTermsToUpdate [dbo].[tblt_CynerenKunde_buinessTerm_Values];
            DECLARE @tmpBtInsertRes tblt_CynerenKunde_businessTerms_ValidateResult;

            INSERT INTO @cynerenKundeBusinessTermsToUpdate (
                ClientID, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @ClientID, @HierarchyID, @businessTerm, @businessTermValue, @ValidFrom, @ValidTo
            );

            IF OBJECT_ID('tempdb..#CynerenKunde_update_businessTermsResults') IS NOT NULL
                DROP TABLE #CynerenKunde_update_businessTermsResults;

            SELECT * INTO #CynerenKunde_update_businessTermsResults FROM @tmpBtInsertRes;

            EXECUTE [dbo].CynerenKunde_update_businessTerms 
                @cynerenKundeBusinessTermsToUpdate = @cynerenKundeBusinessTermsToUpdate;
            SELECT *
            FROM #CynerenKunde_update_businessTermsResults;
            "
            Using SQLCmd As New SqlClient.SqlCommand(SQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
                SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
                SQLCmd.Parameters.AddWithValue("@businessTermValue", Value)
                SQLCmd.Parameters.AddWithValue("@ValidFrom", FormatDateToSQLDate(ValidFrom))
                SQLCmd.Parameters.AddWithValue("@ValidTo", FormatDateToSQLDate(ValidTo))
                ' The hierarchyid is sent as a UDT parameter with its type name set, so the server
                ' receives it as HIERARCHYID.
                Dim param As New SqlClient.SqlParameter("@HierarchyID", System.Data.SqlDbType.Udt)
                param.UdtTypeName = "HIERARCHYID"
                param.Value = HierarchyID
                SQLCmd.Parameters.Add(param)
                Using SQLReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    While SQLReader.Read
                        Dim msgNumber As String = SQLReader("msgNumber")
                        Dim msgType As String = SQLReader("msgType")
                        Dim msgText = SQLReader("msgText")
                        Select Case msgType.ToLower
                            Case "error"
                                If Len(msgText) > 0 Then strErrorMessage &= msgText
                        End Select
                    End While
                End Using
            End Using
        Catch ex As Exception
            strErrorMessage &= ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Sends the row with a NULL value to the delete procedure. ExecuteNonQuery reads no result
    ''' rows, so only exceptions reach strErrorMessage here.
    ''' </summary>
    Private Sub DeleteCynerenKundeBusinessTermValue(HierarchyID As SqlHierarchyId, ByVal BT As String,
                                                  ByVal ClientID As Long, ByVal ActDate As Date, ByVal ValidFrom As Date, ByVal ValidTo As Date, ByVal SQLConn As SqlClient.SqlConnection)
        Dim SQL As String
        Try
            SQL = "
            DECLARE @cynerenKundeBusinessTermsToDelete [dbo].[tblt_CynerenKunde_buinessTerm_Values];
            DECLARE @tmpBtInsertRes tblt_CynerenKunde_businessTerms_ValidateResult;

            INSERT INTO @cynerenKundeBusinessTermsToDelete (
                ClientID, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @ClientID, @HierarchyID, @businessTerm, NULL, @ValidFrom, @ValidTo
            );

            IF OBJECT_ID('tempdb..#CynerenKunde_delete_businessTermsResults') IS NOT NULL
                DROP TABLE #CynerenKunde_delete_businessTermsResults;

            SELECT * INTO #CynerenKunde_delete_businessTermsResults FROM @tmpBtInsertRes;

            EXEC [dbo].CynerenKunde_delete_businessTerms
            @cynerenKundeBusinessTermsToDelete = @cynerenKundeBusinessTermsToDelete;"

            Using SQLCmd As New SqlClient.SqlCommand(SQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
                SQLCmd.Parameters.AddWithValue("@businessTerm", BT)
                SQLCmd.Parameters.AddWithValue("@ValidFrom", FormatDateToSQLDate(ValidFrom))
                SQLCmd.Parameters.AddWithValue("@ValidTo", FormatDateToSQLDate(ValidTo))
                Dim param As New SqlClient.SqlParameter("@HierarchyID", System.Data.SqlDbType.Udt)
                param.UdtTypeName = "HIERARCHYID"
                param.Value = HierarchyID
                SQLCmd.Parameters.Add(param)
                SQLCmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            strErrorMessage &= ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Calls SwitchLockScreen with False for the current module and this page's source. The save
    ''' handler also calls it after a save with no errors.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' The help center picks up the page's object id through strActOpenArgs, so it must be set
    ''' before OpenHelpcenter is called.
    ''' </summary>
    Private Sub MI_Helpcenter_Click(sender As Object, e As RoutedEventArgs)
        strActOpenArgs = lngDBObjectID

        OpenHelpcenter()
    End Sub

    ''' <summary>
    ''' The save handler first runs the page-wide check, then saves each field in turn, and finally
    ''' reports all collected database errors together.
    ''' </summary>
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        strErrorMessage = ""

        'via checkbeforesave wird eine widerspruchvalidierung gemacht
        Dim tmpMsg As String = CheckBeforeSave(Me, False, True)

        ' A non-empty result from CheckBeforeSave blocks every database write.
        If Len(tmpMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow,
                                         "Plausibilisierungsfehler",
                                         tmpMsg, "Ok", "", "", "", 0)
        Else
            ' Every value is saved as valid over the whole range, so a save replaces the value
            ' instead of adding a dated one. The dates are built from their parts, so they do not
            ' depend on the current culture.
            Dim dtValidFrom = New Date(1900, 1, 1)
            Dim dtValidTo = New Date(9999, 12, 31)
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Only controls whose type name is in lstUC are saved; all other user controls on
                ' the page are skipped.
                For Each tmpUC As Object In FindLogicalChildren(Of UserControl)(Me)
                    If lstUC.Contains(tmpUC.GetType.Name) Then
                        Dim strBillName As String = tmpUC.tag
                        Dim strBillvalue As String = ""

                        If TypeOf (tmpUC) Is UC_Combobox Then

                            Dim CBO As ComboBox = tmpUC.content.children(0)
                            ' With nothing selected, SelectedValue is Nothing. Len(Nothing) is 0,
                            ' so the validate routine treats the field as empty and deletes any
                            ' stored record.
                            strBillvalue = CBO.SelectedValue
                        Else
                            strBillvalue = tmpUC.content.children(0).text
                        End If

                        ' The value for this term must start with two letters: "DE123456789"
                        ' passes, while "123" shows the message. The validate call below runs in
                        ' either case.
                        If strBillName = "BT-31" Then
                            If Len(strBillvalue) > 0 Then
                                If strBillvalue.Length >= 2 AndAlso Char.IsLetter(strBillvalue(0)) AndAlso Char.IsLetter(strBillvalue(1)) Then

                                Else
                                    Await ShowMessageBox(CurrentWindow,
                                                         "Plausibilitätskonflikt",
                                                         "Keine gültige Steuernummer!", "Ok", "", "", "", 0)
                                End If
                            End If
                        End If

                        ' Passing Now means the lookup finds the record valid today, while the new
                        ' or updated record gets the full date range.
                        ValidateCynerenKundeBusinessTermValue(strBillName, strBillvalue,
                                            lngActClientID, Now, dtValidFrom, dtValidTo, SQLConn)


                    End If
                Next
            End Using

            ' Messages from all fields appear in a single box; the page is left through Abort only
            ' when no field reported an error.
            If Len(strErrorMessage) > 0 Then
                Await ShowMessageBox(CurrentWindow,
                                         "Plausibilitätskonflikt",
                                         strErrorMessage, "Ok", "", "", "", 0)

            Else
                Abort(Nothing, Nothing)

            End If

        End If


    End Sub

    ''' <summary>
    ''' After the user confirms, sample values are written into the fields. Nothing reaches the
    ''' database until the user saves.
    ''' </summary>
    Private Async Sub btnFillDefault_Click(sender As Object, e As RoutedEventArgs)
        Dim MyMsg As Boolean = Await ShowMessageBox(CurrentWindow,
                                     "Defaultwerte setzen",
                                     "Sollen die Defaultwerte nun gesetzt werden?",
                                     "Ja",
                                     "Nein", "", "", 0)

        If MyMsg Then
            UC_Unternehmen.Content.children(0).text = "cyneren GmbH"
            UC_UmsatzsteuerID.Content.children(0).text = "DE123456789"
            UC_StraßeUndHausnummer.Content.children(0).text = "Musterstraße 1"
            UC_PLZ.Content.children(0).text = "12345"
            UC_Ort.Content.children(0).text = "Musterstadt"
            ' The country is set by its position in the combobox, so it depends on the order of
            ' the items loaded by SetLänderkennung.
            UC_Land.Content.children(0).selectedindex = 61
            UC_Ort.Content.children(0).text = "Musterstadt"
            UC_Kontoname.Content.children(0).text = "Volksbank"
            UC_IBAN.Content.children(0).text = "DE89 3704 0044 0532 0130 00"
            UC_NameAnsprechpartner.Content.children(0).text = "Herr Mustermann"
            UC_Telefon.Content.children(0).text = "0123456789"
            UC_Mail.Content.children(0).text = "test@test.example"
            UC_ElektronischeAdresse.Content.children(0).text = "info@test.example"
        End If
    End Sub

End Class
