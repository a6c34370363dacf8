' Loads diagnostics for the SQL Server connection described by the current fields in
' Mod_Funktionen and renders them into the page's tile controls, each with a dropdown of
' maintenance actions. SetSQLServer first runs a size query on one connection and stores logical
' names, owner, recovery model, compatibility level and server role back into Mod_Funktionen. It
' then opens a fresh short-lived connection per section to fill the server, database, log, temp
' database, session, CPU, RAM and disk tiles. The boolSQLServerLoading flag makes a call that
' arrives during a running pass do nothing, and boolSQLServerLoaded is set when a pass ends.
' MI_SQL_CheckDB_Click routes the CheckDB menu entry to CheckDB.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Windows.Media.Animation
Imports cyneren.base
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports PdfSharp.Drawing
Imports Syncfusion
Imports Syncfusion.Windows.Controls.Notification

Partial Public Class MainPage_MainSettings
    Inherits Page


#Region "Einstellungen SQL-Server"
    ''' <summary>
    ''' Rebuilds every tile on each call. Each menu is cleared before its items are added, and disk
    ''' tiles tagged "Dynamic" are removed before new ones are inserted, so repeated calls do not
    ''' duplicate entries. An exception not caught by the inner disk-space block ends the pass by
    ''' adding one "Keine Berechtigungen" tile, and the page is still marked loaded.
    ''' </summary>
    Private Async Sub SetSQLServer()
        ' Guard against overlapping passes. The Finally at the end always clears the flag, so a
        ' failed pass does not block later ones.
        If Not (boolSQLServerLoading) Then
            boolSQLServerLoading = True
            Try
                ' The batch sums data-file and log-file sizes from sys.sysfiles separately and
                ' tells them apart by the .ldf extension. Sizes there are counted in 8 KB pages,
                ' so dividing by 128.0 gives megabytes; for example, 12800 pages give 100 MB. A
                ' maxsize of -1 marks unlimited growth. MIN over the data files is therefore -1 if
                ' any data file is unlimited, and the final SELECT turns that into the text
                ' 'unlimited'. The temp table is dropped first if it exists, so the batch can run
                ' again on the same session.
                Dim strSQLSizeinfo = "-- derived/taken from https://www.qvera.com/kb/index.php/840/how-to-check-the-current-and-max-size-the-databases-sql-server
	        if object_id('tempdb..#dbsize') is not null
		        DROP table #dbsize;
    
            create table #dbsize ( 
		        currrent_size int, 
		        max_size int, 
		        is_unlimited int, 
		        current_log_size int, 
		        max_log_size int, 
		        is_log_unlimited INT
	        );

	        INSERT INTO #dbsize (
	            currrent_size
	           ,max_size
	           ,is_unlimited
	           ,current_log_size
	           ,max_log_size
	           ,is_log_unlimited
	        )	
	        select
		        sum(case when filename like '%.ldf' then 0 else size end)
		        ,SUM(case when filename like '%.ldf' then 0 else maxsize end)
		        ,MIN(case when filename like '%.ldf' then 0 else maxsize end)
		        ,SUM(case when filename like '%.ldf' then size else 0 end)
		        ,SUM(case when filename like '%.ldf' then maxsize else 0 end)
		        ,MIN(case when filename like '%.ldf' then maxsize else 0 END)
	        FROM 
		        sys.sysfiles

	        SELECT
		        currrent_size / 128.0 AS CurrentDBSize
	           ,CASE
			        WHEN is_unlimited = -1
				        THEN
				        'unlimited'
			        ELSE
				        STR(max_size / 128.0)
		        END AS MaxDBSize
	           ,current_log_size / 128.0 AS CurrentLogSize
	           ,CASE
			        WHEN is_log_unlimited = -1
				        THEN
				        'unlimited'
			        ELSE
				        STR(max_log_size / 128.0)
		        END AS MaxLogSize
		        ,CASE
			        WHEN is_unlimited = -1
				        THEN NULL
			        ELSE
				        (max_size - current_log_size - currrent_size) / 128
		        END AS SpaceLeft
	        FROM
		        #dbsize;"
                ' These are declared as Long, so the decimal megabyte values from the query are
                ' converted to whole numbers when they are assigned.
                Dim dblDBSize As Long = 0
                Dim strDBMaxSize As String = ""
                Dim dblLogSize As Long = 0
                Dim strLogMaxSize As String = ""
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
                                                               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    Using sqlCommand As New SqlCommand(strSQLSizeinfo, sqlConnection)
                        ' The final SELECT yields one row. The loop keeps the last row's values if
                        ' more rows come back, and it leaves the defaults 0 and "" if none do.
                        Using recData = sqlCommand.ExecuteReader
                            Do While recData.Read
                                dblDBSize = recData("CurrentDBSize")
                                strDBMaxSize = recData("MaxDBSize")
                                dblLogSize = recData("CurrentLogSize")
                                strLogMaxSize = recData("MaxLogSize")
                            Loop
                        End Using
                    End Using

                    ' These lookups reuse the size-query connection and write into shared fields
                    ' of Mod_Funktionen. The log tile, owner, compatibility, recovery and role
                    ' sections below read those fields, so these assignments must stay ahead of
                    ' them.
                    Mod_Funktionen.strActLogicalName_Logfile = GetLogicalName_Logfile(Mod_Funktionen.strActDatabase, sqlConnection)
                    Mod_Funktionen.strActLogicalName_Database = GetLogicalName_Database(Mod_Funktionen.strActDatabase, sqlConnection)
                    Mod_Funktionen.strActDatabase_Owner = GetDBOwner(Mod_Funktionen.strActDatabase, sqlConnection)
                    Mod_Funktionen.strActDatabase_RecoveryModel = GetRecoveryModel(Mod_Funktionen.strActDatabase, sqlConnection)
                    Mod_Funktionen.strActDatabase_CompatibilityLevel = GetCompatibilityLevel(Mod_Funktionen.strActDatabase, sqlConnection)
                    Mod_Funktionen.strActSQLUser_ServerRoll = GetServerRoll(Mod_Funktionen.strActSQLUser, sqlConnection)
                End Using

                'SQL-Server
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser,
                                                               Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    ' Each section opens its own connection, and the Using block disposes it when
                    ' the section ends.
                    UC_SQLServer.UC_SubTitle = "Name: " & Mod_Funktionen.strActServer & vbNewLine &
                        "Version: " & GetSQLServerInfos(sqlConnection)
                End Using

                'Database
                UC_Database.UC_SubTitle = "Name: " & Mod_Funktionen.strActDatabase
                ' Shows the whole-megabyte data size read by the size query at the start.
                UC_Database.UC_SubTitleRight = Functions.GetThousandsPoints(dblDBSize, False) & " MB"
                Using sqlconnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
                                                               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    UC_Database.UC_SubTitle2 = GetInfoDatabase(strActSQLUser, sqlconnection)
                End Using

                'Füllen des Kontextmenüs von UC_Database
                Dim objDDBDatabase As ItemsControl = UC_Database.ObjDDB
                ' Clearing first makes a reload show the three entries once. Each handler is
                ' attached to a newly created MenuItem, so the old items are dropped together with
                ' their handlers.
                objDDBDatabase.Items.Clear()
                ' FindResource throws if the template key cannot be found, and that error would
                ' land in the outer Catch. Icon is given as a relative path string.
                Dim Mi_DatabaseGrowth = New MenuItem With {.Header = "Automatische Dateivergrößerung anpassen", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_DatabaseGrowth.Click, AddressOf MI_DatabaseGrowth_Click
                objDDBDatabase.Items.Add(Mi_DatabaseGrowth)
                Dim Mi_DatabaseScale = New MenuItem With {.Header = "Datenbankgröße anpassen", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_DatabaseScale.Click, AddressOf MI_DatabaseScale_Click
                objDDBDatabase.Items.Add(Mi_DatabaseScale)
                Dim Mi_DatabaseReorganized = New MenuItem With {.Header = "Indizes reorganisieren", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_DatabaseReorganized.Click, AddressOf MI_DatabaseReorganized_Click
                objDDBDatabase.Items.Add(Mi_DatabaseReorganized)

                'Logfile
                UC_Logfile.UC_SubTitle = "Name: " & Mod_Funktionen.strActLogicalName_Logfile
                ' The log size comes from the same size query as the database size.
                UC_Logfile.UC_SubTitleRight = Functions.GetThousandsPoints(dblLogSize, False) & " MB"
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
                                                               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    UC_Logfile.UC_SubTitle2 = GetInfoLogFiles(strActSQLUser, sqlConnection)
                End Using

                'Füllen des Kontextmenüs von UC_Logfile
                Dim objDDBLogfile As ItemsControl = UC_Logfile.ObjDDB
                ' Uses the same clear-and-rebuild pattern as the database menu, with the growth
                ' and scale entries bound to the log-file handlers.
                objDDBLogfile.Items.Clear()
                Dim Mi_LogfileGrowth = New MenuItem With {.Header = "Automatische Dateivergrößerung anpassen", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_LogfileGrowth.Click, AddressOf MI_LogfileGrowth_Click
                objDDBLogfile.Items.Add(Mi_LogfileGrowth)
                Dim Mi_LogfileScale = New MenuItem With {.Header = "Datenbankgröße anpassen", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_LogfileScale.Click, AddressOf MI_LogfileScale_Click
                objDDBLogfile.Items.Add(Mi_LogfileScale)

                'temp-DB
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser,
                                                               Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The count, the list and the size of the temp databases all come from this
                    ' one connection.
                    UC_TempDBs.UC_Title = "Temp-DB's (" & GetTempDBCount(sqlConnection) & ")"
                    UC_TempDBs.UC_SubTitle = GetAllTempDBs(sqlConnection)
                    UC_TempDBs.UC_SubTitleRight = GetTempDBSize(sqlConnection)
                End Using

                'Füllen des Kontextmenüs von UC_TempDBs
                Dim objDDBTempDBs As ItemsControl = UC_TempDBs.ObjDDB
                objDDBTempDBs.Items.Clear()

                Dim Mi_ShowTempDBs = New MenuItem With {.Header = "TempDB's anzeigen", .Template = FindResource("Template_DDBMenuItem"),
                    .Icon = "Medien\Images\admin_gray_24px.png"}
                objDDBTempDBs.Items.Add(Mi_ShowTempDBs)

                'Database Owner
                UC_DBOwner.UC_SubTitle = Mod_Funktionen.strActDatabase_Owner
                ' The owner check ignores case because the owner is lowercased before it is
                ' compared with the fixed name. Any other owner gets the red warning icon.
                If Mod_Funktionen.strActDatabase_Owner.ToLower = "dinob" Then
                    UC_DBOwner.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
                Else
                    UC_DBOwner.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/warning_red_32px.png"
                End If
                Dim objDDBDBOwner As ItemsControl = UC_DBOwner.ObjDDB
                objDDBDBOwner.Items.Clear()
                Dim Mi_DBOwnerChange = New MenuItem With {.Header = "Besitzer ändern", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_DBOwnerChange.Click, AddressOf MI_ChangeDBOwner_Click
                objDDBDBOwner.Items.Add(Mi_DBOwnerChange)

                'Database Compatibility Level
                UC_CompatibilityLevel.UC_SubTitle = Mod_Funktionen.strActDatabase_CompatibilityLevel
                ' This is an exact string comparison. Only the text "130" gets the green check;
                ' any other value, even one that differs only by whitespace, gets the warning.
                If Mod_Funktionen.strActDatabase_CompatibilityLevel = "130" Then
                    UC_CompatibilityLevel.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
                Else
                    UC_CompatibilityLevel.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/warning_red_32px.png"
                End If
                Dim objDDBCompatibilityLevel As ItemsControl = UC_CompatibilityLevel.ObjDDB
                objDDBCompatibilityLevel.Items.Clear()
                Dim Mi_ChangeCompatibilityLevel = New MenuItem _
                    With {.Header = "Kompatibilitätslevel ändern", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler Mi_ChangeCompatibilityLevel.Click, AddressOf MI_ChangeCompatibilityLevel_Click
                objDDBCompatibilityLevel.Items.Add(Mi_ChangeCompatibilityLevel)

                'Database Recovery Model
                UC_RecoveryModel.UC_SubTitle = Mod_Funktionen.strActDatabase_RecoveryModel
                ' Only the simple recovery model is marked green, and the comparison ignores case.
                If Mod_Funktionen.strActDatabase_RecoveryModel.ToLower = "simple" Then
                    UC_RecoveryModel.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
                Else
                    UC_RecoveryModel.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/warning_red_32px.png"
                End If
                Dim objDDBRecoveryModel As ItemsControl = UC_RecoveryModel.ObjDDB
                objDDBRecoveryModel.Items.Clear()
                Dim MI_ChangeRecoveryModel = New MenuItem With {.Header = "Wiederherstellungsmodell ändern", .Template = FindResource("Template_DDBMenuItem"), .Icon = "Medien\Images\admin_gray_24px.png"}
                AddHandler MI_ChangeRecoveryModel.Click, AddressOf MI_ChangeRecoveryModel_Click
                objDDBRecoveryModel.Items.Add(MI_ChangeRecoveryModel)

                'Server Rolle
                UC_ServerRole.UC_SubTitle = Mod_Funktionen.strActSQLUser_ServerRoll
                ' InStr returns 0 when the text is absent, so any role text that contains sysadmin
                ' anywhere gives the green check. Otherwise the info icon is shown rather than a
                ' warning.
                If InStr(Mod_Funktionen.strActSQLUser_ServerRoll.ToLower, "sysadmin") > 0 Then
                    UC_ServerRole.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
                Else
                    UC_ServerRole.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/info_32px.png"
                End If

                'active sessions
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
                                                               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The active-session and blocking-session counts each get their own
                    ' connection.
                    UC_SQL_Sessions_Active.UC_SubBorderRightText = GetSessions_Active(sqlConnection)
                End Using

                'blocking sessions
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
                                                               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    UC_SQL_Sessions_Blocking.UC_SubBorderRightText = GetSessions_Blocking(sqlConnection)
                End Using


                'performancetest
                UC_SQL_Performancetest.UC_SubTitle = "noch nicht ausgeführt"
                ' The performance tile returns to its not-run state on every reload. The test
                ' itself starts only from the menu handler.
                Dim objDDBSQLPerformancetest As ItemsControl = UC_SQL_Performancetest.ObjDDB
                objDDBSQLPerformancetest.Items.Clear()
                Dim Mi_SQL_Performancetest = New MenuItem With
                        {.Header = "Performancetest starten",
                        .Template = FindResource("Template_DDBMenuItem"),
                        .Icon = "Medien/Icons/einsatzstatus_24px.png"}
                AddHandler Mi_SQL_Performancetest.Click, AddressOf MI_SQL_Performancetest_Click
                objDDBSQLPerformancetest.Items.Add(Mi_SQL_Performancetest)

                'CPU
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser,
                                                               Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    ' A negative result is treated as missing permission. In that case the tile
                    ' shows "Keine Berechtigungen" with a smaller title margin instead of a value.
                    ' The gauge receives the result of a separate call to GetUsedSQLCPU.
                    If GetUsedSQLCPU(sqlConnection) >= 0 Then
                        UC_SQL_CPU.UC_GaugeValue = GetUsedSQLCPU(sqlConnection)
                        UC_SQL_CPU.UC_SubTitle = ""
                        UC_SQL_CPU.UC_TitleMargin = New Thickness(5, 7, 0, 7)
                    Else
                        UC_SQL_CPU.UC_TitleMargin = New Thickness(5, 0, 0, 0)
                        UC_SQL_CPU.UC_SubTitle = "Keine Berechtigungen"
                    End If
                End Using

                'RAM
                Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser,
                                                               Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The list is read at positions 1 and 2: the element at 1 feeds the total in
                    ' the subtitle, and the element at 2 feeds the gauge. Nothing is shown when
                    ' the list is Nothing or empty.
                    Dim lstResultMB = GetUsedSQLRAM(sqlConnection)
                    If Not (IsNothing(lstResultMB)) AndAlso lstResultMB.Count > 0 Then
                        UC_SQL_RAM.UC_SubTitle = "Gesamt: " & Functions.GetThousandsPoints(lstResultMB(1), False) & " MB"
                        UC_SQL_RAM.UC_GaugeValue = lstResultMB(2)
                    End If
                End Using

                'Speicherplatz
                Try
                    ' Disk tiles from an earlier pass carry Tag "Dynamic". They are collected
                    ' first and removed afterwards, because removing from Children while
                    ' enumerating it would break the enumeration. The For Each cast throws if a
                    ' child is not a UC_ElementAssigned.
                    Dim lstSQLSpeicher As New List(Of UC_ElementAssigned)
                    For Each sopChild As UC_ElementAssigned In SP_SQLServer3.Children
                        If sopChild.Tag = "Dynamic" Then
                            lstSQLSpeicher.Add(sopChild)
                        End If
                    Next
                    For intRemove = 0 To lstSQLSpeicher.Count - 1
                        SP_SQLServer3.Children.Remove(lstSQLSpeicher(intRemove))
                    Next

                    ' Any error in this block, including a failing procedure call, is absorbed by
                    ' the empty Catch. The rest of the method still runs, but the disk tiles may
                    ' then be missing or only partly added.
                    Dim dtbFreeSpace = New DataTable
                    Using sqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser,
                                                                   Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                        ' The procedure's rows must provide Drive, TotalGB and PercentFree
                        ' columns. Loading them into a DataTable lets the connection close before
                        ' any controls are built.
                        Using sqlCommand = New SqlCommand("Dinob_GetDiskFreeSpace", sqlConnection)
                            sqlCommand.CommandType = CommandType.StoredProcedure
                            Using sqlDataReader = sqlCommand.ExecuteReader()
                                dtbFreeSpace.Load(sqlDataReader)
                            End Using
                        End Using
                    End Using
                    For Each dtrRow As DataRow In dtbFreeSpace.Rows
                        Dim strLW = dtrRow("Drive").ToString
                        Dim decGB As Decimal = dtrRow("TotalGB")
                        Dim dblProzentFrei As Decimal = dtrRow("PercentFree")
                        ' Math.Round on a Decimal rounds a half to the nearest even number: 36.5
                        ' becomes 36 and 37.5 becomes 38. The gauge then shows the used share, so
                        ' 37.4 percent free rounds to 37 and displays 63.
                        dblProzentFrei = Math.Round(dblProzentFrei)
                        Dim ucSingleSpace = New UC_ElementAssigned With {
                                        .UC_Title = "SQL-Speicherbelegung (Laufwerk " & strLW & ":\)",
                                        .UC_SubTitle = "Gesamt: " & Functions.GetThousandsPoints(Convert.ToDouble(decGB), False) & " GB",
                                        .UC_IsGaugeVisibility = Visibility.Visible,
                                        .UC_GaugeValue = Convert.ToDouble(100 - dblProzentFrei),
                                        .UC_IsBorderVisibility = Visibility.Collapsed,
                                        .Margin = New Thickness(0),
                                        .UC_BorderThickness = New Thickness(0, 0, 0, 1)}
                        ' The tag lets the next reload find and remove this tile.
                        ucSingleSpace.Tag = "Dynamic"
                        SP_SQLServer3.Children.Add(ucSingleSpace)
                    Next
                Catch ex As Exception
                End Try

                'CheckDB
                Dim objDDBSQLCheckDB As ItemsControl = UC_SQL_CheckDB.ObjDDB
                ' The CheckDB menu is rebuilt the same way, and its handler is defined at the end
                ' of this file.
                objDDBSQLCheckDB.Items.Clear()
                Dim Mi_SQL_CheckDB = New MenuItem With
                        {.Header = "Datenbankzustand prüfen",
                        .Template = FindResource("Template_DDBMenuItem"),
                        .Icon = "Medien/Icons/einsatzstatus_24px.png"}
                AddHandler Mi_SQL_CheckDB.Click, AddressOf MI_SQL_CheckDB_Click
                objDDBSQLCheckDB.Items.Add(Mi_SQL_CheckDB)

                ' This line is reached only when every step outside the inner disk-space Try has
                ' succeeded.
                boolSQLServerLoaded = True
            Catch ex As Exception
                ' The fallback tile is also tagged "Dynamic", so the cleanup in the next pass
                ' removes it. Tiles already filled before the failure keep their new values.
                Dim ucSingleSpace = New UC_ElementAssigned With {
                                .UC_Title = "SQL-Auslastung",
                                .UC_SubTitle = "Keine Berechtigungen",
                                .UC_IsGaugeVisibility = Visibility.Visible,
                                .UC_GaugeValue = 0,
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .Margin = New Thickness(0),
                                .UC_BorderThickness = New Thickness(0, 0, 0, 1)}
                ucSingleSpace.Tag = "Dynamic"
                SP_SQLServer3.Children.Add(ucSingleSpace)
                boolSQLServerLoaded = True
                ' Exit Sub still runs the Finally block, so the loading flag is reset.
                Exit Sub
            Finally
                ' Because this runs in Finally, the guard is released on success, on failure and
                ' on Exit Sub alike.
                boolSQLServerLoading = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Calls CheckDB; the sender and the event arguments are not used.
    ''' </summary>
    Private Async Sub MI_SQL_CheckDB_Click(sender As Object, e As RoutedEventArgs)
        CheckDB()
    End Sub

#End Region

End Class
