' Sets up the customer page when it opens, then provides the deletion of a contact person.
' Initialization first checks whether the page may open at all. It then takes a pending customer
' ID, runs the start-up procedures and hands the page controls to the shared page-load routine.
' The start-up steps fill the year drop-down, may prepare the module's data on first use, and can
' switch e-invoicing off for users without permission. Contact deletion runs a stored procedure
' inside a transaction and turns the rows it returns into a result ID or a message box.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports Syncfusion.Data.Extensions
Partial Public Class MainPage_Kunden
    Inherits Page

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Both blocking checks show the same message, close the tab and stop before any data or
        ' handler setup happens.
        If AllowToOpen() = False Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Leider ist die neue Kundenmaske nicht mehr kompatibel mit dem Friedhofsmodul! Bitte nutzen Sie daher die alte Kunden-Maske im DINOB!", "Ok", "", "", "", 0)
            RemoveTabItem()
            Exit Sub
        End If

        If strActClientname = "Stadt Raldador" Or strActClientname = "Stadt Belverix" Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Leider ist die neue Kundenmaske nicht mehr kompatibel mit dem Friedhofsmodul! Bitte nutzen Sie daher die alte Kunden-Maske im DINOB!", "Ok", "", "", "", 0)
            RemoveTabItem()
            Exit Sub
        End If

        Dim _lngActCustomerID As Long = 0
        ' The open arguments carry the customer ID as a string; it is implicitly converted to Long
        ' and then cleared, so a later page open does not reuse it.
        If Len(MainPagePropertys.strOpenArgs) > 0 Then
            _lngActCustomerID = MainPagePropertys.strOpenArgs
            MainPagePropertys.strOpenArgs = ""
        End If

        UseERechnung = CheckIsModulAccess(167)
        ' This Async Sub is not awaited, so initialization continues as soon as it reaches its
        ' first Await. Later steps can therefore run before its database work and dialogs finish.
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh,
                               btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, _lngActCustomerID, DDB_Help, True)

        ' The search text box is the first child of the user control's content, and its text
        ' changes are routed to the shared search handler.
        TxtSearch_Ansprechpartner = UC_Search_Ansprechpartner.Content.children(0)
        AddHandler TxtSearch_Ansprechpartner.TextChanged, AddressOf TxtSearch_TextChanged
        If UseERechnung = False Then
            MTI_Businessterms.Visibility = Visibility.Collapsed
        End If
        SetStatistik()
        SetBTPflichtfelder()
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    ''' <summary>
    ''' Rebuilds the year drop-down with one menu item per row of tblYear. The item whose year
    ''' equals lngActYear is checked, and that year is also written to the button's Tag.
    ''' </summary>
    Private Async Sub FillDDB_Jahre()
        ' DDB Jahre filtern
        DDB_Jahre.Items.Clear()

        ' Set before the query, so the button shows the current year even if no row matches it;
        ' Tag is left unset in that case.
        DDB_Jahre.Content = "Jahr: " & lngActYear

        strSQL = "SELECT * FROM tblYear"
        Using _SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using _SQLCommand As New SqlClient.SqlCommand(strSQL, _SQLConnection)
                Using SQLReader As SqlClient.SqlDataReader = Await _SQLCommand.ExecuteReaderAsync()
                    Do While Await SQLReader.ReadAsync
                        Dim mnuItem As New MenuItem With {.Header = SQLReader("Year"), .Tag = SQLReader("Year"), .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .IsChecked = False}
                        ' Nz maps a database null to Nothing before the comparison with the active
                        ' year.
                        If Nz(SQLReader("Year"), Nothing) = lngActYear Then
                            DDB_Jahre.Content = "Jahr: " & lngActYear
                            DDB_Jahre.Tag = lngActYear
                            mnuItem.IsChecked = True
                        End If
                        AddHandler mnuItem.Click, AddressOf DDB_Years_Click
                        DDB_Jahre.Items.Add(mnuItem)
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' FillDDB_Jahre is also an Async Sub and is not awaited, so the geography check starts while
    ''' the years are still loading.
    ''' </summary>
    Private Async Sub ExecStartUpProcedures()
        FillDDB_Jahre()

        Using _SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            clsGEO.CheckAndReorientGeotypes("tblKunden", "Geography", _SQLConnection)
        End Using

        Dim list_Executed_Switch_Anrede As List(Of String), list_Executed_Switch_Bt As List(Of String)
        Using SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Reads the "executed" entries of the two preparation scripts for the active client.
            ' The first-use dialog below depends on both lists.
            list_Executed_Switch_Anrede = GetFieldValue("", "executed", lngActClientID, "", "", "ValtaRel_KundenAnredeSwitch", "", "", SQLConnection)
            list_Executed_Switch_Bt = GetFieldValue("", "executed", lngActClientID, "", "", "ValtaRel_KundenBTs", "", "", SQLConnection)
        End Using

        ' Both lists empty means neither script has ever run. Since And does not short-circuit,
        ' both counts are always evaluated.
        If list_Executed_Switch_Anrede.Count = 0 And list_Executed_Switch_Bt.Count = 0 Then
            ' wenn das Skript wenn komplett leer ist, ist es noch nie vorbereitet worden.
            If Await ShowMessageBox(CurrentWindow, "Modul für erste Verwendung vorbereiten",
                                 $"Soll das Modul jetzt für die erste Verwendung vorbereitet werden?{vbNewLine}Die Datenanpassung kann je nach Datenmenge eine Weile dauern.", "Ja", "Nein", "", "", 0) = True Then
                ' Anpassungen / Veränderungen nur ausführen, wenn der User das so wünscht.
                CreateTempTableAfterSwitch()
                ' Runs only after the user answers Yes; the temp table is created first, then
                ' salutations and business terms are filled, and finally the flexible control is
                ' refreshed.
                FillAndUpdateAnrede()
                FillBTsFirstTime()
                UC_Flexi.RefreshUCFlexi()
            End If
        End If

        ' Street, mail and phone text boxes share one handler for the business-term fields.
        AddHandler CType(UC_Straße.Content.children(0), TextBox).TextChanged, AddressOf BT_TextChanged
        AddHandler CType(UC_Mail.Content.children(0), TextBox).TextChanged, AddressOf BT_TextChanged
        AddHandler CType(UC_Telefon.Content.children(0), TextBox).TextChanged, AddressOf BT_TextChanged

        If boolAdminMode = False Then
            Using _SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Only checked outside admin mode; a missing permission for this page's object
                ' turns e-invoicing off for the session.
                If CheckBenutzerberechtigung(lngActUserID, GetDinobObjectID(lngActDBObjectID), _SQLConnection) = False Then
                    ' berechtigung fehlt -> eRechnung BT raus nehmen
                    UseERechnung = False
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Löschen der Ansprechpartner
    ''' </summary>
    ''' <param name="AnsprechID"></param>
    ''' <returns></returns>
    Private Async Function SQL_DeleteAnsprechpartner(AnsprechID As Long) As Task(Of Long)
        ' Sends the contact ID as a one-row table-valued parameter to the delete procedure,
        ' together with the acting user. The procedure answers with rows of message number, type
        ' and text.
        Dim SQLStr As String = ""
        Dim return_ID As Long = 0
        Dim Err_Title As String = ""
        Dim Err_Msg As String = ""
        Dim msgType As String = ""
        SQLStr = "DECLARE @valToInsert dbo.tblt_Kunden_ansprechJds
        INSERT INTO  @valToInsert(ansprechJD)
        VALUES (" & AnsprechID & ")
	    EXEC dbo.Kunden_DeleteAnsprech
		@ansprechJdsToDelete  = @valToInsert, @userID  = " & lngActUserID & ""

        Using _SQLConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The transaction wraps the whole batch, so a rollback undoes the procedure's work.
            Dim pgTrans As SqlClient.SqlTransaction = _SQLConnection.BeginTransaction(IsolationLevel.ReadCommitted)
            Using Cmd As New SqlClient.SqlCommand(SQLStr, _SQLConnection, pgTrans)
                Try
                    Using _SqlDataReader = Cmd.ExecuteReader
                        While _SqlDataReader.Read
                            Dim msgNumber As String = _SqlDataReader("msgNumber")
                            msgType = _SqlDataReader("msgType")
                            ' Rows are handled in order, and msgType keeps the type of the last
                            ' row read, which decides the final result. For example, a single row
                            ' of type "ok" with text "57" returns 57.
                            Select Case msgType.ToLower
                                Case "ok"
                                    If IsNumeric(_SqlDataReader("msgText")) Then
                                        return_ID = _SqlDataReader("msgText")
                                    End If
                                Case "warning"
                                    Err_Msg = _SqlDataReader("msgText")
                                    ' Shows the warning as a yes/no question. On No, the reader is
                                    ' closed before rolling back, and 0 is returned at once. On
                                    ' Yes, reading continues with the next row.
                                    Dim result = Await ShowMessageBox(CurrentWindow, "Frage", Err_Msg, "Ja", "Nein", "", "", 0)
                                    If result = False Then
                                        _SqlDataReader.Close()
                                        pgTrans.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    ' Error texts are joined with line breaks, so several errors
                                    ' appear in one message box. Text already held from a warning
                                    ' is kept at the front.
                                    If Len(Err_Msg) = 0 Then
                                        Err_Msg = _SqlDataReader("msgText")
                                    Else
                                        Err_Msg = Err_Msg & vbNewLine & _SqlDataReader("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    ' Committed only after the reader has been disposed, because the connection
                    ' cannot run the commit while a reader is still open on it.
                    pgTrans.Commit()
                Catch sqlEx As Exception
                    ' Any exception is treated as an error: its message is shown below and the
                    ' transaction is rolled back.
                    msgType = "Error"
                    Err_Msg = sqlEx.Message
                    pgTrans.Rollback()
                End Try
            End Using
        End Using

        ' Returns the ID only when the last row was "ok". An error shows the collected text and
        ' returns 0. Any other last type, including an accepted warning or no rows at all, also
        ' yields 0.
        Select Case msgType.ToLower
            Case "ok"
                Return return_ID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", Err_Msg, "Ok", "", "", "", 0)
                Return 0
            Case Else
                Return 0
        End Select
    End Function


End Class
