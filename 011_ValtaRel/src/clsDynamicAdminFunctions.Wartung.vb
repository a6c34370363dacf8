' Administrative maintenance routines run against the current database, using the connection
' settings held in Mod_Funktionen. Each routine opens its own SqlConnection and, where it asks for
' confirmation, does so through Mod_Funktionen.ShowMessageBox; it reports the outcome in a closing
' dialog or a MsgBox. SetDefaultUserPasswords reads the users without a hash and calls PW_set for
' each one. ReorganizeIndizies and RepairImageGeoType turn the busy indicator on with
' SetLoadingMainWindowMini before their database work and off again afterwards.
' UpdatePWCDownloadPath reads, edits and stores one client-specific setting. All routines are
' Async Sub, so callers cannot await them, and exceptions not caught inside them never reach the
' caller.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.IO
Imports ClosedXML
Imports ClosedXML.Excel
Imports System.Windows
Imports Syncfusion.Windows
Imports MahApps.Metro.Controls.Dialogs
Imports cyneren.base

Partial Public Class clsDynamicAdminFunctions
    ''' <summary>
    ''' Setzt für alle User ohne Passwort einen Standard-Wert
    ''' </summary>
    Public Async Sub SetDefaultUserPasswords(ShowMessageboxen As Integer)
        ' With ShowMessageboxen other than 1 the routine runs without any prompt: there is no
        ' confirmation, no error text and no final dialog.
        If ShowMessageboxen = 1 Then
            Dim blnYesNo As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Standard-Passwörter setzen", "Soll nun für alle Personen ohne Passwort ein Standard-Passwort angelegt werden?", "Ja", "Nein")
            If blnYesNo = False Then Exit Sub
        End If

        Try
            ' User names are collected first and the reader's connection is disposed before any
            ' update, so no PW_set call runs while the reader still occupies a connection.
            Dim lstUsers As New List(Of String)
            Dim strSQL As String = "SELECT NTUser FROM tblUser WHERE HashPW IS NULL"
            Using sqlConnectionInformation As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                Using cmd As SqlCommand = New SqlCommand(strSQL, sqlConnectionInformation)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            lstUsers.Add(reader("NTUser"))
                        End While
                    End Using
                End Using
            End Using


            ' Each user gets a fresh connection, and the NTUser value is passed for both the name
            ' and the password parameter; for example, a user "abc" is sent as @strNTUser = abc,
            ' @strPassword = abc. An exception on one user ends the whole loop in the Catch below.
            ' Users handled before it keep their new value, and the remaining users stay without
            ' one.
            For i = 0 To lstUsers.Count - 1
                strSQL = "EXEC [dbo].[PW_set]
                @strNTUser = @Username,
                @strPassword = @PW"

                Using conn As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                    Using cmd As SqlCommand = New SqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@Username", lstUsers(i))
                        cmd.Parameters.AddWithValue("@PW", lstUsers(i))
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Next
        Catch ex As Exception
            If ShowMessageboxen = 1 Then
                MsgBox(ex.Message)
            End If
        End Try

        ' This closing dialog also appears when the Catch above has just shown an error.
        If ShowMessageboxen = 1 Then
            Dim blnReturn As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Fertig", " Vorgang abgeschlossen.", "Ok", "")
        End If
    End Sub
    ''' <summary>
    ''' Reorganisiert die Indizes für alle Tabellen
    ''' </summary>
    Public Async Sub ReorganizeIndizies()
        Dim blnYesNo As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Indizes reorganisieren", "Sollen die Indizes nun reorganisert werden?", "Ja", "Nein")
        If blnYesNo = False Then Exit Sub


        ' The indicator is switched off in both the Catch and the normal path. The Catch exits
        ' early, so a failure never reaches the success dialog.
        SetLoadingMainWindowMini(True, "Indizes werden reorganisiert...")
        Try
            Using sqlConnectionIndexReorganization As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 100, True)
                Using SqlCommandIndexReorganization As SqlCommand = New SqlCommand("Cyneren_MaintainIndexes", sqlConnectionIndexReorganization)
                    SqlCommandIndexReorganization.CommandType = CommandType.StoredProcedure
                    ' CommandTimeout counts seconds, so after 100 seconds the call is abandoned
                    ' with an exception, which the Catch below displays.
                    SqlCommandIndexReorganization.CommandTimeout = 100
                    SqlCommandIndexReorganization.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            SetLoadingMainWindowMini(False, "Daten werden geladen...")
            MsgBox(ex.Message)
            Exit Sub
        End Try
        SetLoadingMainWindowMini(False, "Daten werden geladen...")
        Dim blnReturn As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Funktion ausgeführt", "Die Funktion wurde erfolgreich ausgeführt", "Ok", "")
    End Sub

    ''' <summary>
    ''' Wandelt die Geografie-Typen für alle Punkt- und Flächeninformationen um
    ''' </summary>
    Public Async Sub RepairImageGeoType()
        'https://support.esri.com/en-us/technical-article/000010038
        'https://support.esri.com/en-us/technical-article/000010011

        Dim blnYesNo As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Typen umwandeln", "Sollen die Typen nun umgewandelt werden?", "Ja", "Nein")
        If blnYesNo = False Then Exit Sub

        SetLoadingMainWindowMini(True, "Typen werden umgewandelt...")

        Dim strSql As String
        ' The errors of the column adds and of the fill, shown instead of the success message.
        Dim strError As String = ""
        ' Every statement shares this one connection and runs in a fixed order: the four columns
        ' are dropped, then added back as GEOGRAPHY, then tblBUVersion is emptied, and finally the
        ' new columns are filled.
        Using sqlConnectionDataTypeDelete As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 100, True)
            ' Drop failures are swallowed, so a column that is already missing does not stop the
            ' routine.
            Try
                strSql = "ALTER TABLE [dbo].[tblTelePOI] DROP COLUMN [POIGeography]"
                Using SqlCommandPOIGeoDelete As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandPOIGeoDelete.ExecuteNonQuery()
                End Using
            Catch
            End Try
            Try
                strSql = "ALTER TABLE [dbo].[tblTelePOI] DROP COLUMN [POIGeographyArea]"
                Using SqlCommandPOIGeoAreaDelete As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandPOIGeoAreaDelete.ExecuteNonQuery()
                End Using
            Catch
            End Try
            Try
                strSql = "ALTER TABLE [dbo].[tbl NK Abschnitte] DROP COLUMN [NKGeography]"
                Using SqlCommandNKGeoDelete As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandNKGeoDelete.ExecuteNonQuery()
                End Using
            Catch ex As Exception
            End Try
            Try
                strSql = "ALTER TABLE [dbo].[tbl NK Abschnitte] DROP COLUMN [NKGeographyArea]"
                Using SqlCommandNKGeoAreaDelete As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandNKGeoAreaDelete.ExecuteNonQuery()
                End Using
            Catch
            End Try


            ' Add failures are appended to strError. If a drop above failed for some other reason,
            ' the column still exists and its add fails here, which makes that case visible in the
            ' final message.
            Try
                strSql = "ALTER TABLE [dbo].[tblTelePOI] ADD [POIGeography] GEOGRAPHY"
                Using SqlCommandPOIGeoAdd As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandPOIGeoAdd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                strError &= ex.Message & vbCrLf
            End Try

            Try
                strSql = "ALTER TABLE [dbo].[tblTelePOI] ADD [POIGeographyArea] GEOGRAPHY"
                Using SqlCommandPOIGeoAreaAdd As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandPOIGeoAreaAdd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                strError &= ex.Message & vbCrLf
            End Try

            Try
                strSql = "ALTER TABLE [dbo].[tbl NK Abschnitte] ADD [NKGeography] GEOGRAPHY"
                Using SqlCommandNKGeoAdd As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandNKGeoAdd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                strError &= ex.Message & vbCrLf
            End Try
            Try
                strSql = "ALTER TABLE [dbo].[tbl NK Abschnitte] ADD [NKGeographyArea] GEOGRAPHY"
                Using SqlCommandNKGeoAreaAdd As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandNKGeoAreaAdd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                strError &= ex.Message & vbCrLf
            End Try

            Try
                ' Errors from emptying tblBUVersion are ignored and never reach strError.
                strSql = "TRUNCATE TABLE tblBUVersion"
                Using SqlCommandNKGeoAreaAdd As SqlCommand = New SqlCommand(strSql, sqlConnectionDataTypeDelete)
                    SqlCommandNKGeoAreaAdd.ExecuteNonQuery()
                End Using
            Catch
            End Try

            Try
                ' fillGeography runs last, only after the columns have been re-created, and its
                ' error text is appended in the same way as the errors of the adds.
                SQL.ExecuteSQLString("EXECUTE [fillGeography]", sqlConnectionDataTypeDelete, 100)
            Catch ex As Exception
                strError &= ex.Message & vbCrLf
            End Try
        End Using

        SetLoadingMainWindowMini(False, "Daten werden geladen...")
        ' Any collected error replaces the success dialog. For example, two failed adds produce a
        ' MsgBox with two messages, each followed by vbCrLf.
        If Len(strError) > 0 Then
            MsgBox(strError)
            Exit Sub
        End If

        Dim blnReturn As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Funktion ausgeführt", "Die Funktion wurde erfolgreich ausgeführt", "Ok", "")
    End Sub

    ''' <summary>
    ''' Lets the user view and change the path stored as field ValtaRel_PWCDownloadPath for
    ''' lngActClientID, and saves it only if the directory exists.
    ''' </summary>
    Public Async Sub UpdatePWCDownloadPath()

        Using sqlConnectionIndexReorganization As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 100)
            Dim lstParameter As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_PWCDownloadPath", "", "", sqlConnectionIndexReorganization)
            Dim strPWCDownloadPath As String = ""
            ' An empty lookup result leaves the dialog's default text empty and later sends the
            ' save through SetFieldValue instead of UpdateFieldValue.
            If lstParameter.Count > 0 Then
                strPWCDownloadPath = lstParameter(0)
            End If

            Dim settings As New LoginDialogSettings With {.AffirmativeButtonText = "Speichern", .NegativeButtonText = "Abbrechen", .AnimateHide = False, .AnimateShow = False, .DefaultText = strPWCDownloadPath, .NegativeButtonVisibility = Visibility.Visible}
            Dim strpfad As String = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "PWC-Downloadpfad hinterlegen", "Tragen Sie hier den PWC-Downloadpfad ein, von dem die Daten in das Backend kopiert werden sollen.", settings)

            ' ShowInputAsync returns Nothing when the dialog is cancelled. VB's = comparison with
            ' Nothing also matches an empty entry, so both cases end here without saving.
            If strpfad = Nothing Then
                Dim blnContinue As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "")
                Exit Sub
            ElseIf Directory.Exists(strpfad) = False Then
                Dim blnContinue As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Pfad nicht gefunden.", "Ok", "")
                Exit Sub
            Else
                ' The Count from the earlier lookup chooses between UpdateFieldValue on the
                ' existing entry and SetFieldValue for a new one. Both calls reuse the connection
                ' that is still open.
                If lstParameter.Count > 0 Then
                    Functions.UpdateFieldValue(0, "", "", lngActClientID, "", "", "ValtaRel_PWCDownloadPath", "", "", "FieldValue", strpfad, , sqlConnectionIndexReorganization)
                Else
                    Functions.SetFieldValue("", strpfad, lngActClientID, "", "", "ValtaRel_PWCDownloadPath", "", "", sqlConnectionIndexReorganization)
                End If
            End If
        End Using

        ' Reached only after a save, because both abort branches leave the method first.
        Dim blnReturn As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Funktion ausgeführt", "Die Funktion wurde erfolgreich ausgeführt", "Ok", "")
    End Sub

End Class
