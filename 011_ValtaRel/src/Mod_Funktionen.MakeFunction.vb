' Resolves a menu entry's stored action text to a public method on ClsDynamicFunctions and invokes
' it through reflection, and removes a dashboard widget for the current user. MakeFunction opens a
' SQLite connection and may write a usage log line. It reads the action text and the IsModulAccess
' flag for the given DBObjectID, enforces module visibility and access, then splits the text into
' a method name and an argument string before invoking. OpenArgs reaches the target method only
' through the shared strActOpenArgs. DeleteWidget asks for confirmation, deletes the row in the
' SQL Server database, then refreshes the portal widgets.
Imports System.Reflection
Imports System.Windows.Controls.Primitives
Imports cyneren.base
Imports Syncfusion.Data.Extensions


Partial Module Mod_Funktionen

    Public Async Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")

        Dim strFunction As String
        Using mySQLConnection As System.Data.SQLite.SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)

            ' The log line is written only when the domain matches, the share answers within 500
            ' ms, and the user is not the excluded account. An empty module name falls back to the
            ' numeric ID.
            If Environment.UserDomainName.ToLower = "cyneren" Then
                Dim strModuleName As String = cyneren.base.SQLite.GetModulName(DBObjectID, mySQLConnection)
                If Len(strModuleName) = 0 Then strModuleName = CStr(DBObjectID)
                If Functions.FileExistsWithTimeOut("", "\\192.168.1.5\Daten", 500) Then
                    If Environment.UserName.ToLower <> "j.doe" Then

                        Log.WriteLog("- " & Now & " | Modul: " & strModuleName & " | User: " & Environment.UserName & " | Client: " & strActClientname, "\\192.168.1.5\Daten\Mitarbeiter\JDoe\Base_Log\")
                    End If

                End If
            End If

            strFunction = ""

            ' The action text has a form such as "OpenForm(Kunden)" or "Refresh". A missing row or
            ' NULL becomes an empty string, which stops the call with a message.
            Dim strSQL0 As String = "SELECT ObjectCodeDescription
            FROM tblDBObject
            WHERE (((DBObjectID)=@id))"
            Using cmd0 As New System.Data.SQLite.SQLiteCommand(strSQL0, mySQLConnection)

                cmd0.Parameters.Add("@id", DbType.Int64).Value = DBObjectID

                Dim result0 As Object = cmd0.ExecuteScalar()

                Dim str0 As String
                If result0 IsNot Nothing AndAlso Not result0 Is DBNull.Value Then
                    str0 = Convert.ToString(result0)
                Else
                    str0 = String.Empty
                End If


                strFunction = str0
            End Using


            If Len(strFunction) = 0 Then
                Await ShowMessageBox(CurrentWindow, "Abbruch", "Zu diesem Menüpunkt wurden noch keine Aktionen hinterlegt.")
                Exit Sub
            End If


            ' Access is checked only for positive IDs and only when IsModulAccess is true. Failing
            ' either CheckIsModulShow or CheckIsModulAccess blocks the call, but domain users may
            ' confirm and continue.
            If DBObjectID > 0 Then

                Dim IsModulCheck As Boolean = False

                Dim SQL As String = "SELECT IsModulAccess
                FROM tblDBObject
                WHERE DBObjectID = @id;"
                Using sqlCommand As New System.Data.SQLite.SQLiteCommand(SQL, mySQLConnection)
                    sqlCommand.Parameters.Add("@id", DbType.Int64).Value = DBObjectID

                    Dim result As Object = sqlCommand.ExecuteScalar()

                    If result IsNot Nothing AndAlso Not result Is DBNull.Value Then
                        IsModulCheck = Convert.ToBoolean(result)
                    End If

                End Using

                If IsModulCheck AndAlso (Not CheckIsModulShow(DBObjectID) Or Not CheckIsModulAccess(DBObjectID)) Then
                    If Environment.UserDomainName.ToLower = "cyneren" Then
                        Dim accessView As Boolean = Await ShowMessageBox(CurrentWindow, "Zugriff eingeschränkt", "Dieses Modul ist für Sie derzeit nicht freigegeben oder Sie verfügen nicht über ausreichende Berechtigungen." & vbCrLf & "Als CYNEREN-Benutzer können Sie das Modul dennoch öffnen. Möchten Sie fortfahren?", "Ja", "Nein")
                        If accessView = False Then
                            Exit Sub
                        End If
                    Else
                        Await ShowMessageBox(CurrentWindow, "Zugriff nicht möglich", "Dieses Modul ist für Sie entweder nicht freigegeben oder Sie verfügen nicht über ausreichende Benutzerberechtigungen.")
                        Exit Sub
                    End If
                End If

            End If


            Dim dynFunctions As New ClsDynamicFunctions
            Dim arguments = ""
            Dim funcType As System.Type = dynFunctions.GetType
            Dim method As MethodInfo
            Dim params() As ParameterInfo

            If InStr(strFunction, "(") > 0 Then
                ' Keeps the text after the first "(" and removes every ")", so "OpenForm(Kunden)"
                ' yields "Kunden".
                arguments = Replace(Right(strFunction, Len(strFunction) - InStr(strFunction, "(")), ")", "")
                If Len(OpenArgs) > 0 Then
                    ' strActOpenArgs is set only when the action text has parentheses. Otherwise
                    ' it keeps whatever value an earlier call left.
                    strActOpenArgs = OpenArgs
                Else
                    strActOpenArgs = ""
                End If
                ' Everything from the first "(" on is dropped and the rest trimmed, so
                ' "OpenForm(Kunden)" becomes "OpenForm".
                strFunction = Trim(Left(strFunction, InStr(strFunction, "(") - 1))
            End If


            ' The lookup is by name only and finds public methods. If more than one method has
            ' this name, GetMethod throws AmbiguousMatchException.
            method = funcType.GetMethod(strFunction)

            If method Is Nothing Then
                Await ShowMessageBox(CurrentWindow, "Fehler", "Die Funktion '" & strFunction & "' wurde nicht gefunden.")
                Exit Sub
            Else
                params = method.GetParameters()
            End If

            If Len(arguments) > 0 Then
                ' Exactly one string is passed, made of the argument text, a pipe and the ID, for
                ' example "Kunden|42". The target must therefore take a single string parameter.
                method.Invoke(dynFunctions, {arguments & "|" & DBObjectID})
            ElseIf params.Length = 0 Then
                method.Invoke(dynFunctions, Nothing)
            Else
                ' When every parameter is optional, each one receives Type.Missing, so the
                ' declared defaults apply.
                If params.All(Function(p) p.IsOptional) Then
                    Dim values(params.Length - 1) As Object
                    For i = 0 To params.Length - 1
                        values(i) = Type.Missing
                    Next
                    method.Invoke(dynFunctions, values)
                Else
                    Await ShowMessageBox(CurrentWindow, "Fehler", "Die Funktion '" & strFunction & "' benötigt Parameter.")
                    Exit Sub
                End If
            End If

            dynFunctions = Nothing

        End Using

    End Sub

    Public Async Sub DeleteWidget(WidgetID As Long)

        ' Nothing is deleted unless the user answers "Ja".
        Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Widget entfernen", "Soll dieses Widget wirklich entfernt werden?", "Ja", "Nein")

        If result Then

            ' Only the current user's row for this widget is removed, matched on lngActUserID and
            ' WidgetID.
            strSQL = "DELETE FROM tblDBUserWidgets
            WHERE(((tblDBUserWidgets.UserID) = " & lngActUserID & ") And ((tblDBUserWidgets.DBWidgetID) =" & WidgetID & "))"

            Using _connectionMainDB As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Try
                    cyneren.base.SQL.ExecuteSQLString(strSQL, _connectionMainDB)
                Catch ex As Exception
                    ' A failure only shows its message, and the widget refresh below still runs.
                    MsgBox(ex.Message)
                End Try

            End Using

            ' Rebuilds the portal widgets so the removed one no longer appears.
            Page_Portal_Global.SetWidgets()

        End If

    End Sub

End Module
