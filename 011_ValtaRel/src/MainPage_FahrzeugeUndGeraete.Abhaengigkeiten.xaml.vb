' Runs two checks before a record is saved, each returning a Boolean where False stops the caller.
' CheckKalkulation compares the external price with the internal price plus a percentage markup,
' and asks the user whether to recalculate it when the two disagree. SQL_CheckAbhaengigkeiten
' sends the changed field values as a table-valued parameter to a validation stored procedure. It
' reads that procedure's first result set as error and warning messages. Every later result set
' holds dependent values, which are passed row by row to a second procedure on the same
' connection.
Option Explicit On
Option Infer Off


Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Imports System.Data.SqlClient

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

    '-------------------------------------------------------------------------------------
    ' Check ob die Kalkulationspreise noch plausibel sind
    '-------------------------------------------------------------------------------------
    Private Async Function CheckKalkulation() As Task(Of Boolean)

        ' An empty percent field is filled with 0, so the check treats a missing markup as zero
        ' percent instead of failing on the conversion below.
        If Len(Nz(UC_txtProzente.Content.children(0).text, "")) = 0 Then UC_txtProzente.Content.children(0).text = 0

        ' Each control's text is converted implicitly to Decimal. Non-numeric text makes the
        ' conversion throw, and the returned task then faults.
        Dim decistatusValue As Decimal = UC_Preis.Content.children(0).text
        Dim decistatusProzent As Decimal = UC_txtProzente.Content.children(0).text
        Dim decKalk As Decimal = UC_Extern.Content.children(0).text


        ' This is the expected external price: internal price plus percent of it, rounded to two
        ' decimals. With price 100 and 19 %, the expected value is 119.00, so a stored external
        ' price of 118.50 opens the dialog. Any nonzero difference counts, even 0.01.
        If Math.Abs(Math.Round(decistatusValue + (decistatusValue * (decistatusProzent / 100)), 2, MidpointRounding.AwayFromZero) - decKalk) <> 0D Then

            'intern ermitteln
            Dim decIstwert As Decimal = decistatusValue * (decistatusProzent / 100)
            Dim decIstbetrag As Decimal = decistatusValue + decistatusProzent

            ' This is the value the dialog proposes. It uses the same formula as the check.
            ' AwayFromZero rounding means price 0.10 with 5 % gives 0.105, which becomes 0.11, not
            ' the banker's 0.10.
            Dim decCalculationExtern As Decimal = Math.Round(decistatusValue + ((decistatusValue * decistatusProzent) / 100), 2, MidpointRounding.AwayFromZero)

            Dim mySettings As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein",
                .FirstAuxiliaryButtonText = "Abbrechen",
                .AnimateHide = False,
                .AnimateShow = False}
            ' "Ja" gets the focus, so pressing Enter accepts the recalculation.
            mySettings.DefaultButtonFocus = MessageDialogResult.Affirmative

            ' CStr of the MahApps MessageDialogResult yields its numeric value: Negative is 0,
            ' Affirmative is 1 and FirstAuxiliary is 2.
            Select Case CStr(Await DialogManager.ShowMessageAsync(CurrentWindow, "Plausibilisierungsfehler", "Es wurde festgestellt, dass die Kalkulationspreise mathematisch unstimmig sind." & vbNewLine & "Möchten Sie den externen Preis (" & decKalk.ToString("N2") & "€) nun anhand des internen Preises (" & decistatusValue.ToString("N2") & "€ ) und der Differenz (" & decistatusProzent & "%) vor dem Speichern neu berechnen lassen?" & vbNewLine & vbNewLine & "Preis (extern) alt: " & decKalk.ToString("N2") & "€" & vbNewLine & "Preis (extern) neu: " & decCalculationExtern.ToString("N2") & "€", MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, mySettings))
                ' "Nein" keeps the mismatched external price and still lets the save continue.
                Case "0"
                    Return True
                Case "1"
                    ' "Ja" writes the recalculated, rounded price back into the external price
                    ' field, so the save uses the consistent value.
                    UC_Extern.Content.children(0).text = Math.Round(decistatusValue + ((decistatusValue * decistatusProzent) / 100), 2, MidpointRounding.AwayFromZero)
                    Return True
                ' "Abbrechen" is the only answer that stops the save.
                Case "2"
                    Return False
                ' Any other result, such as a dialog closed without a button, is treated like
                ' "Nein".
                Case Else
                    Return True
            End Select

        End If

        Return True

    End Function

    '-------------------------------------------------------------------------------------
    ' Überprüft ob ggf. andere Save Actions von Nöten sind, wenn andere Felder betroffen sind oder nicht
    '-------------------------------------------------------------------------------------
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)

        Dim boolResult As Boolean = True

        ' A record with ID 0 skips the dependency check and passes.
        If lngID = 0 Then
            Return boolResult
        End If

        Dim strMessageText As String = ""

        Dim lstCheckChanges As List(Of String)

        If lngID = 0 Then
            lstCheckChanges = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, strActUsername, Now, True)
        Else
            ' Each returned entry is a string of three "|"-separated parts: ID, column name and
            ' value.
            lstCheckChanges = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, , , True)
        End If

        '-------------------------------------------------------------------------------------
        ' SQL CALL
        '-------------------------------------------------------------------------------------
        Try

            'Abhängigkeiten checken
            Dim proc_updateAbhängigkeiten As New clsSQL_Proc()
            With proc_updateAbhängigkeiten
                .ProcName = "dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation"
                .TableTypeName = "dbo.tblt_FahrzeugUndGeraete_Values"
                .ProcParameterName = "@fugValuesToValidateAndCheckForDepend"

                .DT.Columns.Add(.CreateColumn("FuGID", GetType(Integer)))
                .DT.Columns.Add(.CreateColumn("fugColumnName", GetType(String)))
                .DT.Columns.Add(.CreateColumn("fugValue", GetType(String)))

                ' Each entry becomes one row of the table-valued parameter. An entry with fewer
                ' than three parts throws here, and the Catch below turns that into False.
                For i As Integer = 0 To lstCheckChanges.Count - 1
                    .CreateRow()
                    .SetRowValue("FuGID", Split(lstCheckChanges(i), "|")(0))
                    .SetRowValue("fugColumnName", Split(lstCheckChanges(i), "|")(1))
                    .SetRowValue("fugValue", Split(lstCheckChanges(i), "|")(2))
                    .AddRow(.DataRow)
                Next
            End With

            ' The Using blocks dispose the reader and connection even when a message below causes
            ' an early Return.
            Using SQLConnectionYear As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                Using cmd As New SqlCommand(proc_updateAbhängigkeiten.ProcName, SQLConnectionYear)
                    cmd.CommandType = CommandType.StoredProcedure
                    Dim param As SqlParameter = cmd.Parameters.AddWithValue(proc_updateAbhängigkeiten.ProcParameterName, proc_updateAbhängigkeiten.DT)
                    param.SqlDbType = SqlDbType.Structured
                    param.TypeName = proc_updateAbhängigkeiten.TableTypeName
                    Dim lngResultSetNumber As Long = 0

                    '-----------------------------------------------------------------------------------------
                    ' Nehme alle Ergebnistabellen
                    '-----------------------------------------------------------------------------------------
                    Using dr As SqlDataReader = cmd.ExecuteReader
                        ' Result set 0 holds validation messages. Every later result set holds
                        ' dependency rows to update, so the counter decides how each set is read.
                        Do

                            '------------------------------------------------------------------
                            ' Checke auf Fehler
                            '------------------------------------------------------------------
                            If lngResultSetNumber = 0 Then

                                If dr.HasRows = True Then
                                    Do While dr.Read

                                        ' msgType is compared in lower case, so "Error" and
                                        ' "ERROR" also match. Other message types are skipped.
                                        strMessageText = CType(dr("msgType"), String)

                                        'Fehler
                                        If strMessageText.ToLower = "error" Then

                                            'Ok
                                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", CheckAndOptimizeMessageText(MainPagePropertys.lngSourceID, CType(dr("fugColumnName"), String), CType(dr("msgText"), String)), "Ok")
                                            ' The first error ends the whole check, and the
                                            ' remaining rows and result sets are not read.
                                            Return False

                                            'Warnung
                                        ElseIf strMessageText.ToLower = "warning" Then

                                            ' "Ja" moves on to the next message row. "Nein" aborts
                                            ' the check.
                                            Select Case Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", CType(dr("msgText"), String), "Ja", "Nein")
                                                Case False
                                                    ' The delete flag is set only when CheckIsDeleted
                                                    ' returns False for the "löschen|" marker.
                                                    If CheckIsDeleted(MainPagePropertys, "löschen|") = False Then
                                                        MainPagePropertys.boolDelete = True
                                                    End If

                                                    Return False

                                                Case True
                                            End Select
                                        End If

                                    Loop
                                End If

                                '------------------------------------------------------------------
                                ' Checke auf Änderungen
                                '------------------------------------------------------------------
                            ElseIf lngResultSetNumber > 0 Then
                                If dr.HasRows = True Then

                                    ' A new table is built for each result set, so rows from one
                                    ' set are never sent together with rows from another.
                                    Dim proc_UpdateValues As New clsSQL_Proc()
                                    With proc_UpdateValues
                                        .ProcName = "dbo.FahrzeugUndGeraete_updateDependencies"
                                        .TableTypeName = "dbo.tblt_FahrzeugUndGeraete_checkForDependenciesResult"
                                        .ProcParameterName = "@dependenciesToUpdate"
                                        .DT.Columns.Add(.CreateColumn("FuGID", GetType(Integer)))
                                        .DT.Columns.Add(.CreateColumn("tableName", GetType(String)))
                                        .DT.Columns.Add(.CreateColumn("ColumnName", GetType(String)))
                                        .DT.Columns.Add(.CreateColumn("dependentTableName", GetType(String)))
                                        .DT.Columns.Add(.CreateColumn("dependentColumnName", GetType(String)))
                                        .DT.Columns.Add(.CreateColumn("currentValue", GetType(String)))
                                        .DT.Columns.Add(.CreateColumn("newValue", GetType(String)))

                                        Do While dr.Read
                                            .CreateRow()
                                            .SetRowValue("FuGID", CStr(dr("FugID")))
                                            .SetRowValue("tableName", CStr(dr("tableName")))
                                            .SetRowValue("ColumnName", CStr(dr("ColumnName")))
                                            .SetRowValue("dependentTableName", CStr(dr("dependentTableName")))
                                            .SetRowValue("dependentColumnName", CStr(dr("dependentColumnName")))
                                            .SetRowValue("currentValue", CStr(dr("currentValue")))
                                            .SetRowValue("newValue", CStr(dr("newValue")))
                                            .AddRow(.DataRow)

                                            ' The procedure runs once per row read, each time with
                                            ' every row collected so far in this set. Three rows
                                            ' give three calls carrying 1, 2 and 3 rows.
                                            Using cmd2 As New SqlCommand(.ProcName, SQLConnectionYear)
                                                cmd2.CommandType = CommandType.StoredProcedure
                                                Dim param2 As SqlParameter = cmd2.Parameters.AddWithValue(.ProcParameterName, .DT)
                                                param2.SqlDbType = SqlDbType.Structured
                                                param2.TypeName = .TableTypeName
                                                cmd2.ExecuteNonQuery()
                                            End Using

                                        Loop
                                    End With
                                End If
                            End If

                            ' The counter is incremented after each set, so every set after the
                            ' first is handled as dependency updates.
                            lngResultSetNumber += 1

                        Loop While dr.NextResult()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any exception is shown, and the function then returns False.
            MsgBox(ex.Message)
            boolResult = False
        End Try

        ' True is returned when all messages were passed or accepted and every update call
        ' succeeded.
        Return boolResult

    End Function

End Class
