' Startup and user-interface helpers for a WPF module. MainInitialized finds a usable SQLite
' database file, then fills shared global fields with client, customer and user data over one SQL
' Server connection and applies the stored zoom level. ReadProxy reads the proxy settings from the
' application's .config file, compares them with a per-user, per-machine value in the database and
' restarts the program after saving a change. MakeSum totals one numeric column of a DataGrid, and
' RemoveTabItem closes the selected tab once the user agrees to discard unsaved changes.
' MainInitialized and ReadProxy are Async Sub, so callers cannot await their completion.
Imports System.IO
Imports System.Printing
Imports System.Windows.Threading
Imports System.Xml
Imports cyneren.base.Functions
Imports cyneren.base.GetValues
Imports cyneren.base.SharedConstructions
Imports cyneren.base.SharedDeclarations
Imports cyneren.base.Variables
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Cyneren.base.SQLite
Imports Cyneren.base.SQL

Partial Module Mod_Funktionen

    Public Async Sub MainInitialized()
        'Aufgaben nachdem Mainwindow_global gefüllt wurde

        'Test, ob eine SQLite-Datenbank besteht, Neueinlesen
        Try
            ' Opening and then closing the connection only checks that the configured SQLite path
            ' can be opened; any exception switches to the fallback path below.
            Dim SQLiteConnection = Cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase)
            SQLiteConnection.Open()
            SQLiteConnection.Close()
        Catch ex As Exception
            ' Without a frontend base path there is no fallback, so only the error and the failing
            ' path are shown and strActSQLiteDatabase keeps its old value.
            If Len(strActFrontendPathBasis + "") > 0 Then
                Dim NewPath = strActFrontendPathBasis + "Module\ValtaRel\Base.db"
                Dim SQLiteConnection = Cyneren.base.SQLite.MakeNewSQLiteConnection(NewPath)
                ' This second attempt is not inside a Try, so a failure here escapes the method.
                SQLiteConnection.Open()
                SQLiteConnection.Close()
                ' The new path is stored only after it has opened successfully.
                strActSQLiteDatabase = NewPath
            Else
                MsgBox(ex.Message + vbNewLine + "SQLite-Pfad:" + strActSQLiteDatabase)
            End If
        End Try

        ' All lookups below share this one connection, which is disposed at End Using.
        Using SQLCon = Cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            'Felder checken und initialisieren
            strActClientname = GetClientName(lngActClientID, SQLCon)
            strActClientBundesland = GetClientBundesland(SQLCon)
            strActKunde = GetKunde(SQLCon)
            lngActCustomerID = GetCustomerID(strActKunde)
            ' A customer ID of 0 means the name returned by GetKunde was not found in the internal
            ' customer table.
            If lngActCustomerID = 0 Then
                MsgBox(strActKunde + " wurde nicht in der internen Kundentabelle gefunden." + vbNewLine + "Programm wird nun beendet.", , "Kunde nicht gefunden")
                CloseApplication()
            End If
            DeleteOtherCustomers()

            ' The user is looked up by name only when no positive ID is known yet, and the badge
            ' is set only in that case.
            If lngActUserID <= 0 Then
                lngActUserID = GetUserID(strActUsername, lngActClientID, SQLCon)
                SetUserBadge(SQLCon)
            End If

            ' This second check catches a lookup that found no user.
            If lngActUserID <= 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Der Benutzer " + strActUsername + " konnte in der Datenbank nicht gefunden werden!")
                CloseApplication()
            End If

            lngActUserClientAccessID = GetUserClientAccessID(lngActUserID, lngActClientID, SQLCon)

            ' A default zoom of "1" is written when none is stored, so the read below finds an
            ' element at index 0.
            If GetFieldValue("", "", lngActClientID, lngActUserID, "", "DBZoomLevel", "", "", SQLCon).Count = 0 Then Cyneren.base.Functions.SetFieldValue("", "1", lngActClientID, lngActUserID, "", "DBZoomLevel", "", "", SQLCon)
            ' The first stored value is converted to Double, so "1" becomes 1.0.
            dblActZoomValue = GetFieldValue("", "", lngActClientID, lngActUserID, "", "DBZoomLevel", "", "", SQLCon)(0)


            'Fenster-Zoom setzen
            Dim dynamicFunctions As New ClsDynamicFunctions
            ' This runs only after dblActZoomValue has been loaded.
            dynamicFunctions.SetWindowZoom()
        End Using 'SQLConnection
    End Sub

    ''' <summary>
    ''' Index is a position in each row's ItemArray. The function contains no Await, so it runs
    ''' synchronously and returns a completed task.
    ''' </summary>
    Public Async Function MakeSum(DG As DataGrid, Index As Long) As Task(Of Double)
        Dim TotalSum As Double = 0
        For i = 0 To DG.Items.Count - 1
            Try
                ' Rows are reached late-bound through .row. Any item that lacks this, or an
                ' out-of-range Index, throws and is skipped by the empty Catch.
                Dim Value = Nz(DG.Items(i).row.itemarray(Index))
                ' Date-like strings count as numeric, so they are excluded. For example, 1.234 and
                ' 2.5 add up to 3.734.
                If IsNumeric(Value) AndAlso Not IsDate(Value) Then TotalSum += Value
            Catch ex As Exception
            End Try
        Next
        ' 3.734 rounds to 3.73, and a midpoint such as 2.125 rounds away from zero to 2.13.
        TotalSum = Math.Round(TotalSum, 2, MidpointRounding.AwayFromZero)
        Return TotalSum
    End Function


    Public Async Sub ReadProxy()
        'Proxy ermitteln

        boolProxyRestart = False
        ' For a program named App.exe, this builds App.exe.config in the base directory.
        Dim strAppDomain = AppDomain.CurrentDomain.BaseDirectory + AppDomain.CurrentDomain.FriendlyName + ".config"
        If Not File.Exists(strAppDomain) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Die " + AppDomain.CurrentDomain.FriendlyName + ".config-Datei wurde nicht in unter " + AppDomain.CurrentDomain.BaseDirectory + " gefunden!")
            Exit Sub
        End If
        Dim configXML As New XmlDocument
        Try
            configXML.Load(strAppDomain)
        Catch ex As Exception
            MessageBox.Show("Fehler beim Anlegen des Nutzers")
            Exit Sub
        End Try

        Dim boolExist = False
        ' The empty Catch keeps any values already found before an error.
        Try
            'Fide root entry
            For Each x As Object In configXML.DocumentElement.ChildNodes()
                If x.Name.ToLower = "system.net" Then
                    boolExist = True
                    'Search enabled state
                    For Each xi In x.ChildNodes
                        ' Only the first attribute of each child is checked, and its text is
                        ' converted to Boolean.
                        If xi.Attributes IsNot Nothing AndAlso xi.Attributes.Count > 0 AndAlso xi.Attributes(0).name.tolower = "enabled" Then boolUseProxy = xi.Attributes(0).value
                        ' If several grandchildren carry proxyaddress, the last one wins.
                        For Each xii In xi.childnodes
                            'Search name property
                            If xii.Attributes IsNot Nothing AndAlso xii.Attributes.Count > 0 AndAlso xii.Attributes(0).name.tolower = "proxyaddress" Then
                                strActProxyServer = xii.Attributes(0).value
                            End If
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
        ' A missing system.net section is reported only to users outside the cyneren domain.
        If boolExist = False Then
            If System.Environment.UserDomainName.ToLower <> "cyneren" Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Die Eintragungen für Proxy wurden nicht gefunden!")
            End If
        Else
            Using SQLCon = Cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                ' The stored value is keyed by Windows user name, client, machine name and the key
                ' ValtaRel|Proxyserver, with -1 in place of a user ID.
                Dim lstProxy = GetFieldValue(Environment.UserName, "", lngActClientID, -1, "", "ValtaRel|Proxyserver", Environment.MachineName, "", SQLCon)
                If lstProxy.Count > 0 Then
                    ' The config is rewritten only when the database value differs from the value
                    ' read from the file. Element 4 of the same list supplies the enabled flag.
                    If lstProxy(0) <> strActProxyServer Then
                        strActProxyServer = lstProxy(0)
                        boolUseProxy = lstProxy(4)
                        ' After a successful save, a new instance is started so that it reads the
                        ' changed config, and the current WPF application is then shut down.
                        If SaveProxy() Then
                            boolProxyRestart = True
                            System.Windows.Forms.Application.Restart()
                            Application.Current.Shutdown()
                        End If
                    End If
                End If
            End Using
        End If

    End Sub
    Public Async Sub RemoveTabItem()
        'TabItem schließen (CloseButton)

        Dim seletedtabitem = TryCast(MainWindow_Global.TabControl_Main.SelectedItem, TabItem)

        If seletedtabitem Is Nothing Then Exit Sub
        If CheckNotSavedBeforeClose() Then
            Dim dialog = Await ShowMessageBox(CurrentWindow, "Änderungen verwerfen?", "Sie haben Änderungen vorgenommen, die noch nicht gespeichert wurden. Möchten Sie dennoch fortfahren?", "Ja", "Nein")
            ' Choosing "Nein" returns False and leaves the tab open.
            If dialog = False Then Exit Sub
        End If


        ' The page entry is removed by the current lngActDBObjectID, not by the tab, and this
        ' happens before the tab itself is removed.
        DicMainPages.Remove(lngActDBObjectID)

        MainWindow_Global.TabControl_Main.Items.Remove(seletedtabitem)
    End Sub
End Module
