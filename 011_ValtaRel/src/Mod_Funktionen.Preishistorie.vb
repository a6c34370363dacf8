' These routines back UI actions for the active module: recording a dated price history after
' internal or external prices change, copying media entries to a new record, opening the
' change-log page, creating a desktop shortcut that starts the application for the module, and
' opening module-specific help. They share global state for the active client, user, module,
' database object, open arguments and backend path. The price routine asks the user for an
' effective date before it writes anything through a stored procedure on the SQL Server connection
' it is given. Help lookup uses the local SQLite database instead.
Imports System.ComponentModel
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows.Threading
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.SqlServer.Types
Imports System.Data.SQLite
Imports ClosedXML.Excel
Imports System.Windows.Forms
Imports LiveCharts
Imports LiveCharts.Wpf
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports System.Reflection
Imports System.Windows.Controls.Primitives
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Dynamic
Imports cyneren.base

Partial Module Mod_Funktionen


    ''' <summary>
    ''' The prompt appears only for existing records (boolnew False). Each control in
    ''' lstCheckChanges is walked up three parent levels to its StackPanel. When that panel's column
    ''' ID is the internal or external price column, the user is asked for an effective date, and if
    ''' several columns match, the last entered date is used. Cancelling, entering a past date or
    ''' entering an unparsable date ends the function with nothing written.
    ''' </summary>
    Public Async Function CheckEPreisHistory(ByVal strIDValue As String, ByVal strInternValue As String, ByVal strExternValue As String, Kategorie As String, boolnew As Boolean, lstCheckChanges As List(Of Object), ColIDIntern As Long, ColIDExtern As Long, SQLConn As SqlConnection) As Task

        ' This stays at Date.MinValue unless a valid date is accepted, and the check below reads
        ' that default as "no history to write", so new records never write here.
        Dim dateDatumPreis As Date

        If boolnew = False Then
            For i = 0 To lstCheckChanges.Count - 1
                Dim stack As StackPanel

                'Auslesen der Werte im Stack
                stack = CType(CType(CType(lstCheckChanges(i), Object).parent, Object).parent, Object).parent
                ' The panel's first child must be a UC_TextblockTitle carrying the edited column's
                ' ID, or the cast throws.
                Dim ColIDValue As Long = CType(stack.Children(0), UC_TextblockTitle).UC_ColumnID
                If ColIDValue = ColIDIntern OrElse ColIDValue = ColIDExtern Then
                    Dim Result As String
                    Dim SettingsPreisHistorie As LoginDialogSettings = New LoginDialogSettings() With {.AffirmativeButtonText = "Speichern", .NegativeButtonText = "Abbrechen", .AnimateHide = False, .AnimateShow = False}
                    ' The field is prefilled with today's short date, so the user can simply
                    ' confirm.
                    SettingsPreisHistorie.DefaultText = Now.ToShortDateString

                    SettingsPreisHistorie.NegativeButtonVisibility = True
                    ' When the user presses the negative button, ShowInputAsync returns Nothing,
                    ' and the Case Nothing branch handles that.
                    Result = Await DialogManager.ShowInputAsync(MainWindow_Global, "Preisänderung erkannt", "Es wurde erkannt, dass die Interne & Externe Preise verändert wurden." & vbCrLf & "Bitte tragen Sie das Datum ein, ab wann die neuen Preise aktiv werden sollen.", SettingsPreisHistorie)

                    Select Case Result
                        Case Nothing
                            Exit Function
                        Case Else
                            If IsDate(Result) Then
                                ' Today is built by round-tripping through the short date string,
                                ' which drops the time of day. Today is therefore accepted and
                                ' only earlier days are rejected; entering yesterday shows the
                                ' error and aborts.
                                If CDate(Result) < CDate(Now.ToShortDateString) Then
                                    Await ShowMessageBox(CurrentWindow, "Fehler", "Das Datum muss > als das Heutige sein.")
                                    Exit Function
                                Else
                                    dateDatumPreis = CDate(Result)
                                End If
                            Else
                                Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Datumsformat")
                                Exit Function
                            End If
                    End Select
                End If
            Next
        End If

        'Prüfen, ob Preishistorie gefüllt wurde und die Preise aktualisieren
        If dateDatumPreis.Date <> Date.MinValue Then
            'Werte für die SQL-Anweisung absichern
            Dim strIDSql As String = Replace(strIDValue, "'", "''")
            ' Decimal commas become points so the values can be parsed with the invariant culture
            ' and embedded as numeric literals. For example, "12,50" becomes "12.50" and passes,
            ' while "1.234,50" becomes "1.234.50" and fails, which ends the function silently.
            Dim strInternSql As String = Replace(strInternValue, ",", ".")
            Dim strExternSql As String = Replace(strExternValue, ",", ".")
            If Not Double.TryParse(strInternSql, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing) OrElse Not Double.TryParse(strExternSql, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing) Then Exit Function

            ' Kategorie decides which stored procedure parameter receives the ID: @strKennzeichen,
            ' @strMaterial or @strPersNr. Any other category writes nothing.
            Select Case Kategorie
                Case "FahrzeugeUndGeräte"
                    ' The client comes from lngActClientID, the date goes through
                    ' Functions.FormatDateToSQLDate, and the returned string is discarded.
                    SQL.GetSingleStringFromSQL("EXECUTE Set_EPreisHistory @strKennzeichen = '" & strIDSql & "', @dateDatum = '" & Functions.FormatDateToSQLDate(dateDatumPreis) & "', @intClientID = " & lngActClientID & ", @dblInternPreis = " & strInternSql & ", @dblExternPreis = " & strExternSql & "", SQLConn, 0)
                Case "Material"
                    SQL.GetSingleStringFromSQL("EXECUTE Set_EPreisHistory @strMaterial = '" & strIDSql & "', @dateDatum = '" & Functions.FormatDateToSQLDate(dateDatumPreis) & "', @intClientID = " & lngActClientID & ", @dblInternPreis = " & strInternSql & ", @dblExternPreis = " & strExternSql & "", SQLConn, 0)
                Case "Personal"
                    SQL.GetSingleStringFromSQL("EXECUTE Set_EPreisHistory @strPersNr = '" & strIDSql & "', @dateDatum = '" & Functions.FormatDateToSQLDate(dateDatumPreis) & "', @intClientID = " & lngActClientID & ", @dblInternPreis = " & strInternSql & ", @dblExternPreis = " & strExternSql & "", SQLConn, 0)
            End Select
        End If

    End Function


    ''' <summary>
    ''' Kopiert einen Medien Eintrag innerhalb der Tabelle tblMedien
    ''' </summary>
    ''' <param name="lngOldID">Bisheriger Eintrag</param>
    ''' <param name="lngNewID">Neuer Eintrag</param>
    Public Async Function CopyMedia(ByVal AreaID As Long, ByVal lngOldID As Long, ByVal lngNewID As Long, ByVal Conn_SQL As SqlConnection) As Task


        'Suchen der OldID in tblMedien & extrahieren aller Filenamen.

        'Funktionen ausführen
        If AreaID > 0 AndAlso lngOldID > 0 AndAlso lngNewID > 0 Then
            ' This is reached only when all three IDs are positive; otherwise the function returns
            ' without doing anything.
            Try
                ' The media of the old record are read from the active backend path for the
                ' current client.
                Dim lst_files As List(Of String) = DragAndDrop.GetMedia(AreaID, lngOldID, "", strActBackendPath, lngActClientID, Conn_SQL)

                'Anlegen der neuen Media Einträge
                If lst_files.Count > 0 Then
                    ' Each entry is pipe-separated and only its first field, the file name, is
                    ' used. Saves run on a thread-pool task but are awaited one at a time, so they
                    ' never run concurrently on the shared connection.
                    For Each ft As String In lst_files
                        Dim arrfile() As String = ft.Split("|")

                        'Anlegen der neuen Bilddatei
                        Await Task.Run(Sub() DragAndDrop.SaveMedia(AreaID, lngNewID, "", arrfile(0), strActBackendPath, lngActClientID, lngActUserID, strActUsername, Conn_SQL))
                    Next
                End If

            Catch ex As Exception
                ' The rethrow keeps the original stack trace. Files saved before the failure are
                ' not undone here.
                Throw
            End Try

        End If

    End Function

    ''' <summary>
    ''' Öffnet die Seite für das Änderungsprotokoll
    ''' </summary>
    ''' <remarks></remarks>
    Public Async Sub LoadChangeLog()

        ' This replaces the current view of the active module with the admin change-log page.
        Mod_LockScreen.SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Admin/MainPage_Admin_ChangeLog.xaml", True)

    End Sub


    ''' <summary>
    ''' Legt für den Aufruf als Standalone einen Desktop-Shortcut an
    ''' </summary>
    ''' <remarks></remarks>
    Public Async Sub CreateAsStandAlone()

        'Frage ob ein Desktop-Shortcut angelegt werten soll
        Dim result As Boolean = Await ShowMessageBox(CurrentWindow, strActModul & " als Desktopsymbol", "Möchten Sie das Modul " & strActModul & " nun als Desktopsymbol anlegen?", "Ja", "Nein")

        ' Nothing happens unless the user answers "Ja".
        If result = True Then

            Dim CallModul As String = strActModul
            ' The shortcut is placed on the current user's desktop and named after the active
            ' module.
            Dim CallShortcutPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & CallModul & ".lnk"
            Dim strOpenArgs As String = ""

            ' The module ID passed to the shortcut is fixed at 1, whatever module is active.
            Dim ActModulID As Byte = 1

            'Desktopshortcut erstellen
            Dim WshShell As Object = CreateObject("WScript.Shell")

            With WshShell.CreateShortcut(CallShortcutPath)
                .TargetPath = strActApplicationPath & "EvtaLor.exe"
                ' The arguments form a pipe-separated list: module ID, an empty field, client,
                ' user, open arguments (empty here), DB object ID, current year and 1. For
                ' example, client 5, user 12 and object 3 give "1||5|12||3|" followed by the year
                ' and "|1".
                .Arguments() = (ActModulID) & "||" & lngActClientID & "|" & lngActUserID & "|" & strOpenArgs & "|" & lngActDBObjectID & "|" & Now.Year.ToString & "|1"
                Try
                    ' A save failure is shown in a message box instead of being raised, and the
                    ' success status appears only after a successful save.
                    .Save()
                    Call ShowStatusInfo("Desktop-Verknüpfung wurde erstellt", "Green", 1)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End With

        End If

    End Sub


    ''' <summary>
    ''' Öffnet den Helpcenter Link (Gibt es den Modulspezifisch wird dieser in der DB hinterlegt ansonsten Index.html)
    ''' </summary>
    ''' <remarks></remarks>
    Public Async Sub OpenHelpcenter()
        ' An empty value means no module-specific page was found, which triggers the fallback
        ' below.
        Dim helpURL As String = ""

        'Es wird der URL-Eintrag aus der DB gezogen und -falls vorhanden- als Hilfeseite aufgerufen.
        Using conn As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "")
            'Ermitteln des modulspezifischen Sprungziels
            Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT HelpURL" & vbCrLf & "            FROM tblDBObject" & vbCrLf & "            WHERE DBObjectID=@DBObjectID"

            Using sqlComm As New SQLiteCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conn)
                ' Pending open arguments are used once as the object ID and then cleared, so later
                ' calls fall back to lngActDBObjectID.
                If Len(strActOpenArgs) > 0 Then
                    sqlComm.Parameters.AddWithValue("@DBObjectID", strActOpenArgs)
                    strActOpenArgs = ""
                Else
                    sqlComm.Parameters.AddWithValue("@DBObjectID", lngActDBObjectID)
                End If

                Using reader As SQLiteDataReader = sqlComm.ExecuteReader
                    ' If several rows match, the last non-null HelpURL wins.
                    While reader.Read
                        If IsDBNull(reader("HelpURL")) = False Then helpURL = CStr(reader("HelpURL"))

                    End While
                End Using
            End Using
        End Using

        'Öffnen des Browsers
        If Len(helpURL) > 0 Then
            ' The URL is handed to the shell, which opens it in the default browser.
            Process.Start(helpURL)
        Else
            Await ShowMessageBox(CurrentWindow, "Kein Wiki-Eintrag vorhanden", "Zu diesem Modul existiert leider noch kein Eintrag in der CYNEREN-Wiki." & vbCrLf & "Bitte schauen Sie sich in der Zwischenzeit unsere Videoanleitungen an – dort finden Sie möglicherweise bereits hilfreiche Informationen.")
            ' After the notice, a general start page is opened in its place.
            Process.Start("https://wiki.helpcenter.example/start")
        End If

    End Sub

End Module
