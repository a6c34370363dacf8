' Two admin actions live here. RefreshFirstKatasterGeneration asks for confirmation, then runs a
' stored procedure and a delete on the SQL Server database, and reports when done. MakeFunction
' reads an action text for a DBObjectID from the local SQLite database and splits it into a method
' name and optional parameter text. It then finds that public method on ClsDynamicFunctions by
' reflection and invokes it.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports cyneren.base.SQL
Imports cyneren.base.SQLite
Imports cyneren.base.Functions
Imports System.Windows

Partial Public Class clsDynamicAdminFunctions

    'In diesem Unterprogramm erstellen wir einmalig relevante Stammdaten und füllen die Auswahllisten, die bei der Ersterfassung abgefragt werden
    Public Async Sub RefreshFirstKatasterGeneration()

        If Not Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) Then Exit Sub

        Try
            Using c As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                ' The procedure runs first, then the KatasterCheck rows are deleted on the same
                ' connection.
                ExecuteStoredProcedure("Kataster_FillFirstGenValues", c, Nothing, 0, "")
                ExecuteSQLString("DELETE FROM tblFieldValue
            WHERE [Group] = 'KatasterCheck'", c, 0, Nothing)
            End Using

            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen." & vbNewLine & "Starten Sie DINOB einmal neu, um die Prozedur abzuschließen.", "Ok", "", "", "", 0)
        Catch ex As Exception
            ' A failure in the connection, the procedure or the delete ends up here, so the
            ' completion message is skipped.
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Async Sub MakeFunction(DBObjectID As Object)

        Dim strQuery As String
        Dim strFunction As String = ""
        Dim clsActions As ClsDynamicFunctions

        Dim strParameter As String
        strQuery = "SELECT ObjectCodeDescription
        FROM tblDBObject
        WHERE (((DBObjectID)=@DBObjectID))"

        Using conn As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmd As SQLiteCommand = New SQLiteCommand(strQuery, conn)
                cmd.Parameters.AddWithValue("@DBObjectID", DBObjectID)
                Using dr As SQLiteDataReader = cmd.ExecuteReader()
                    ' If several rows match, the last value read is kept; with no row, strFunction
                    ' stays empty.
                    While dr.Read
                        strFunction = Nz(dr.GetValue(0), "")

                    End While
                End Using
            End Using
        End Using

        If Len(strFunction & "") = 0 Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", "Zu diesem Menüpunkt wurden noch keine Aktionen hinterlegt.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        clsActions = New ClsDynamicFunctions

        strParameter = ""

        Dim t As Type = clsActions.GetType()

        If InStr(strFunction, "(") > 0 Then
            ' For "Foo(abc)", "(" is at position 4 of 8 characters, so the right 4 are "abc)".
            ' Stripping ")" gives "abc", and the left 3 give "Foo".
            strParameter = Replace(Right(strFunction, Len(strFunction) - InStr(strFunction, "(")), ")", "")
            strFunction = Trim(Left(strFunction, InStr(strFunction, "(") - 1))
        End If

        ' The lookup is by name only and is case-sensitive.
        Dim method As System.Reflection.MethodInfo = t.GetMethod(strFunction)

        If method Is Nothing Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", "Die hinterlegte Aktion wurde nicht gefunden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Len(strParameter & "") > 0 Then
            ' The parameter and ID travel as one string, such as "abc|17", so the target method
            ' must take one argument.
            method.Invoke(clsActions, New Object() {strParameter & "|" & DBObjectID})
        Else
            method.Invoke(clsActions, Nothing)
        End If


    End Sub

End Class
