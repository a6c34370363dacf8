' Holds the program's shared session state as module-level fields and the helpers that read it.
' The state covers connection settings, folder paths, the current user, client and module, and
' references to the main window and pages. The helpers drive the main window's loading overlays
' and user badge, check module visibility, access and read-only mode against SQL Server, look up
' an ID in the local SQLite file, repair kataster field values and check the licence. The helpers
' read these fields rather than taking parameters, so callers must fill the server and credential
' fields, the current IDs and MainWindow_Global / Page_Portal_Global before calling them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Diagnostics
Imports System.Diagnostics.EventLog
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports Newtonsoft.Json
Partial Module Mod_Funktionen
    Private ReadOnly strSearchBack As String

    Public Sl_Zoom As Slider


    Public MainWindow_IsMouseDown As Boolean
    Public strPublicProductKey As String
    Public strPublicLicenseKey As String

    Public byteModus_Parameter As Byte
    Public strModulname_Parameter As String
    Public lngClientID_Parameter As String
    Public lngUserID_Parameter As Long
    Public lngLoadID_Parameter As Long
    Public lngDBObjectID_Parameter As Long
    Public lngYear_Parameter As Long
    Public lngOpenFromDesktop_Parameter As Long
    Public boolLogUser_Parameter As Boolean = True
    Public strSpecialArguments As String = ""

    Public ParameterArgs As New List(Of String)

    Public strSQLConnection_AppStart As String = ""
    Public LstCreateFlexiEinträge As New List(Of String)
    Public LstCreateFlexiEinträge_Start As New List(Of String)

    ''' <summary>
    ''' When True, SetLoadingMainWindow returns at once. It then neither changes the text nor shows
    ''' or hides the overlay.
    ''' </summary>
    Public boolAbortLoading As Boolean = False
    Public strActlstOpenArgs As New List(Of String)
    ''' <summary>
    ''' These defaults, together with strActServer, are the credentials passed to every SQL Server
    ''' connection opened in this module.
    ''' </summary>
    Public strActDatabase As String = "Dinob"

    Public strActSQLUser As String = "Dinob"

    Public strActSQLUser_ServerRoll As String = "Dinob"

    Public strActSQLPassword As String = ""

    Public strActDriver As String = "SQL Server"

    ''' <summary>
    ''' -1 until a user is set. Queries in this module pass the value as it stands, so with -1 the
    ''' per-user checks get no user-specific rows.
    ''' </summary>
    Public lngActUserID As Long = -1

    ''' <summary>
    ''' This field and strActKuerzel are read once, when the module initialises, and do not follow
    ''' later changes of the Windows user.
    ''' </summary>
    Public strActNTUser As String = System.Environment.UserName

    Public strActKuerzel As String = System.Environment.UserName

    Public strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Built by plain concatenation, which relies on BaseDirectory ending with a path separator, as
    ''' it normally does.
    ''' </summary>
    Public strActApplicationTempPath As String = AppDomain.CurrentDomain.BaseDirectory & "Temp\"

    Public strActApplicationLogPath As String = AppDomain.CurrentDomain.BaseDirectory & "Log\"

    Public strActApplicationTitle As String = "DINOB"
    ''' <summary>
    ''' Read when the module is initialised. If ValtaRel.exe is not in the application directory,
    ''' GetVersionInfo throws and the module cannot initialise.
    ''' </summary>
    Private ReadOnly Info As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppDomain.CurrentDomain.BaseDirectory & "ValtaRel.exe")
    ''' <summary>
    ''' Module fields initialise top to bottom, so this must stay below Info. If the file has no
    ''' version resource, FileVersion is Nothing and ToString throws during initialisation.
    ''' </summary>
    Public strActVersionsNumber As String = Info.FileVersion.ToString
    ''' <summary>
    ''' Fixed at module initialisation, so a session running past New Year keeps the earlier year.
    ''' </summary>
    Public lngActYear As Long = Now.Year

    Public strActFrontendPathBasis As String = ""

    Public strActBackendPath As String = ""

    Public strActBackendPathINI As String = ""

    Public strActTelematikPath As String = ""

    Public strActPWCPath As String = ""

    ''' <summary>
    ''' Relies on the domain's friendly name being the executable's file name in the base directory.
    ''' Otherwise GetVersionInfo throws while the module initialises.
    ''' </summary>
    Public ActAppInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppDomain.CurrentDomain.BaseDirectory & AppDomain.CurrentDomain.FriendlyName)

    Public lstActFlexiTables As New List(Of String)
    Public strActPW_DA As String = "PASSWORD_PLACEHOLDER"

    Public boolPasswordLogin As Boolean = True

    Public strActProxyServer As String
    Public strActProxyPort As String
    Public strActProxyUser As String
    Public strActProxyPassword As String
    Public boolUseProxy As Boolean
    Public boolProxyRestart As Boolean
    Public boolFindServerSettings As Boolean
    Public boolServerConnection As Boolean
    Public boolBackendConnection As Boolean
    Public boolBackendAuthorizion As Boolean
    Public boolLicense As Boolean

    Public boolNoLogin As Boolean
    Public boolSingleMode As Boolean
    Public boolFromDinobWithStartMenu As Boolean
    Public boolTerminal As Boolean


    Public boolAutostart As Boolean
    Public boolOfflineMode As Boolean
    Public boolTabletMode As Boolean
    Public boolOpenMaximized As Boolean
    Public boolShowNotifications As Boolean
    Public boolShrinkPics As Boolean
    Public lngShrinkPics As Long

    Public boolSaveGridSplitterPositions As Boolean

    Public DicTeleEinsatzTypColors As New Dictionary(Of String, SolidColorBrush)

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Old Verwaltung by Theme
    Public boolAdminMode As Boolean   'TEMP
    Public boolDarkMode As Boolean   'TEMP
    Public boolOpenOnlyOne As Boolean    'TEMP
    Public DT_UrlaubUeberstunden As DataTable

    Public DicOld_Color As New Dictionary(Of String, String)
    Public DicOld_SolidColorBrush As New Dictionary(Of String, String)

    Public byteOldIndex As Byte = 0
    Public DicLockObjects As New Dictionary(Of Long, List(Of Object))
    Public intMTILastSelectedIndex As Integer = -1

    ''' <summary>
    ''' Win32 call used by Thread_FlushMemory. Passing -1 as both the minimum and the maximum asks
    ''' Windows to trim the process working set as far as it can.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, ByVal minimumWorkingSetSize As IntPtr, ByVal maximumWorkingSetSize As IntPtr) As Int32

    ''' <summary>
    ''' Runs a full collection and waits for pending finalizers before trimming, so memory freed by
    ''' finalizers is already released when the working set is trimmed. The platform check keeps the
    ''' kernel32 call to Windows NT systems.
    ''' </summary>
    Public Sub Thread_FlushMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then

            SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, New IntPtr(-1), New IntPtr(-1))

        End If
    End Sub
    ''' <summary>
    ''' Compares the Windows login name with the NT user stored for lngActUserID. On a mismatch the
    ''' badge is red and hit-testable, so its tooltip can be hovered. On a match it is green and not
    ''' hit-testable. The mismatch branch does not set BadgeFontWeight, so the badge keeps whatever
    ''' weight an earlier call left. Needs MainWindow_Global to be set.
    ''' </summary>
    Private Sub SetUserBadge(SQLConn As SqlConnection)
        Try
            If System.Environment.UserName <> GetValues.GetNTUser(lngActUserID, SQLConn) Then
                MainWindow_Global.BadgeUser.Badge = "!"
                MainWindow_Global.BadgeUser.BadgeFontFamily = New FontFamily("Segoe UI")
                MainWindow_Global.BadgeUser.ToolTip = "  Der Dinob-User stimmt nicht mit Ihrem NT-User überein!  "
                MainWindow_Global.BadgeUser.BadgeBackground = clsThememanager.Default_Red
                MainWindow_Global.BadgeUser.Visibility = Visibility.Visible
                MainWindow_Global.BadgeUser.IsHitTestVisible = True
            Else
                MainWindow_Global.BadgeUser.Badge = "ü"
                MainWindow_Global.BadgeUser.BadgeFontFamily = New FontFamily("Wingdings")
                MainWindow_Global.BadgeUser.BadgeFontWeight = FontWeights.Normal
                MainWindow_Global.BadgeUser.ToolTip = "  Der Dinob-User stimmt mit Ihrem NT-User überein!  "
                MainWindow_Global.BadgeUser.BadgeBackground = clsThememanager.Default_Green
                MainWindow_Global.BadgeUser.Visibility = Visibility.Visible
                MainWindow_Global.BadgeUser.IsHitTestVisible = False

            End If
        Catch ex As Exception
            ' Any failure of the lookup hides the badge.
            MainWindow_Global.BadgeUser.Badge = "ü"
            MainWindow_Global.BadgeUser.BadgeFontFamily = New FontFamily("Wingdings")
            MainWindow_Global.BadgeUser.BadgeFontWeight = FontWeights.Normal
            MainWindow_Global.BadgeUser.ToolTip = "  Der Dinob-User stimmt mit Ihrem NT-User überein!  "
            MainWindow_Global.BadgeUser.BadgeBackground = clsThememanager.Default_Green
            MainWindow_Global.BadgeUser.Visibility = Visibility.Hidden
            MainWindow_Global.BadgeUser.IsHitTestVisible = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the full loading overlay on MainWindow_Global, and always updates the text
    ''' first, including on hide. With RecalcAll False on show, brdLoadingStart's visibility is left
    ''' as it was. A call that only updates the text or progress therefore does not re-show a hidden
    ''' overlay.
    ''' </summary>
    Public Sub SetLoadingMainWindow(Show As Boolean, Optional Loadingtext As String = "Daten werden geladen...", Optional SleepTime As Integer = 30, Optional ShowProgressbar As Boolean = False, Optional dblProgress As Double = 0, Optional RecalcAll As Boolean = True)
        If boolAbortLoading = False Then
            MainWindow_Global.txtLoading.Text = Loadingtext
            If Show = True Then
                MainWindow_Global.MTI_LoadingScreen.TabIndex = 1
                If ShowProgressbar = True Then
                    MainWindow_Global.PB_Loading.Value = dblProgress
                    ' Concatenation formats the number with the current culture, so 42.5 becomes
                    ' "42,5%" under a German culture.
                    MainWindow_Global.Percent_Loading.Text = dblProgress & "%"
                    MainWindow_Global.PB_Loading.Visibility = Visibility.Visible
                    MainWindow_Global.Percent_Loading.Visibility = Visibility.Visible
                Else
                    MainWindow_Global.PB_Loading.Visibility = Visibility.Hidden
                    MainWindow_Global.Percent_Loading.Visibility = Visibility.Hidden
                End If
                If RecalcAll = True Then
                    ' Stretches the border over grid rows 0 to 14 with a 10-unit margin on the
                    ' left, right and bottom. Hiding restores the -45 top margin.
                    MainWindow_Global.brdLoadingStart.Visibility = Visibility.Visible
                    Grid.SetRow(MainWindow_Global.brdLoadingStart, 0)
                    Grid.SetRowSpan(MainWindow_Global.brdLoadingStart, 15)
                    MainWindow_Global.brdLoadingStart.Margin = New Thickness(10, 0, 10, 10)
                End If

                ' Sleeps four times and pumps pending window messages after each, so the overlay
                ' can repaint before the caller continues working on the UI thread. With the
                ' default SleepTime of 30 this blocks for about 120 ms.
                For i = 0 To 3
                    System.Threading.Thread.Sleep(SleepTime)
                    System.Windows.Forms.Application.DoEvents()
                Next
            Else
                ' During autostart the overlay is never hidden here, so it stays up until
                ' something else hides it. TabIndex is not reset on hide.
                If boolAutostart = False Then
                    MainWindow_Global.brdLoadingStart.Visibility = Visibility.Hidden
                    MainWindow_Global.PB_Loading.Visibility = Visibility.Hidden
                    MainWindow_Global.Percent_Loading.Visibility = Visibility.Hidden
                    Grid.SetRow(MainWindow_Global.brdLoadingStart, 0)
                    Grid.SetRowSpan(MainWindow_Global.brdLoadingStart, 15)
                    MainWindow_Global.brdLoadingStart.Margin = New Thickness(0, -45, 0, 0)

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the small overlay only while the full overlay is not visible, so a call made during a
    ''' full load changes nothing, not even the cursor. Hiding always resets the cursor to Arrow and
    ''' hides the mini grid, even if the show call set neither.
    ''' </summary>
    Public Sub SetLoadingMainWindowMini(Show As Boolean, Optional Loadingtext As String = "Daten werden geladen...", Optional SleepTime As Integer = 30, Optional ShowWaitCursor As Boolean = True)
        If Show = True Then
            If MainWindow_Global.brdLoadingStart.Visibility <> Visibility.Visible Then
                If ShowWaitCursor = True Then
                    MainWindow_Global.Cursor = Input.Cursors.Wait
                End If
                MainWindow_Global.txtLoadingMini.Text = Loadingtext
                MainWindow_Global.GrLoadingMini.Visibility = Visibility.Visible
                ' A SleepTime of 0 or less skips the message pumping, so the overlay may not paint
                ' until the caller yields.
                If SleepTime > 0 Then
                    For i = 0 To 3
                        System.Threading.Thread.Sleep(SleepTime)
                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If
            End If

        Else
            MainWindow_Global.Cursor = Input.Cursors.Arrow
            MainWindow_Global.GrLoadingMini.Visibility = Visibility.Hidden
        End If
    End Sub

    Public strActEditControl As String

    ''' <summary>
    ''' Removes one favourite menu entry of the current user and then reloads the portal's
    ''' favourites. The query is concatenated, but both inserted values are Long, so only digits and
    ''' a sign reach the SQL text.
    ''' </summary>
    Public Sub DeleteFavMenu(MenuID As Long)
        strSQL = "DELETE FROM tblDBUserFavMenu
        WHERE UserID = " & lngActUserID & " AND DBObjectMenuID =" & MenuID & ""

        ' Only the execution is inside Try. If opening the connection throws, the exception
        ' reaches the caller and the favourites are not reloaded. A failed DELETE is shown in a
        ' message box and the reload still runs.
        Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Try
                SQL.ExecuteSQLString(strSQL, SQLconn)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Using
        Page_Portal_Global.LoadElements_Favoriten()
    End Sub

    ''' <summary>
    ''' Reads from the local SQLite file named by strActSQLiteDatabase. Returns 0 when no row
    ''' matches or the value is NULL. If several rows match, the last non-NULL value read wins.
    ''' </summary>
    Public Function GetDinobObjectID(DBObjectID As Long) As Long
        Dim lngDinobObjectID As Long
        Dim strSQLite As String = "SELECT DinobObjectID FROM tblDBObject WHERE DBObjectID=@DBObjectID"
        Using SQLiteConn = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using SQLiteCmd As New SQLiteCommand(strSQLite, SQLiteConn)
                SQLiteCmd.Parameters.AddWithValue("@DBObjectID", DBObjectID)
                Using SQLiteReader = SQLiteCmd.ExecuteReader
                    While SQLiteReader.Read
                        If Not IsDBNull(SQLiteReader.GetValue(0)) Then
                            lngDinobObjectID = CLng(SQLiteReader.GetValue(0))
                        End If
                    End While
                End Using
            End Using
        End Using
        Return lngDinobObjectID
    End Function

    ''' <summary>
    ''' Returns a boxed Boolean. Admin mode and the four listed object IDs are always shown.
    ''' Otherwise the object is shown if any user at all has an access row for it that also joins to
    ''' a customer row, because, unlike CheckIsModulAccess, this query has no UserID filter.
    ''' </summary>
    Public Function CheckIsModulShow(DBObjectID As Long) As Object
        Dim boolShow As Boolean = False
        If boolAdminMode = True Then
            Return True
        ElseIf (New List(Of Long) From {83, 81, 87, 119}).Contains(DBObjectID) Then
            Return True
        Else
            Dim strSQLShow As String = "SELECT tblSQLObject.DBObjectID, tblUserObjectAccess.UserID, DinobObjectID
        FROM tblSQLObject
        INNER JOIN tblUserObjectAccess ON tblSQLObject.DinobObjectID = tblUserObjectAccess.ObjectID
        INNER JOIN dbo.tblSQLObjectCustomer ON tblSQLObjectCustomer.DBObjectCustomerID = tblUserObjectAccess.DBObjectCustomerID
        WHERE (((tblSQLObject.DBObjectID)=@ObjectID))"
            Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd As New SqlCommand(strSQLShow, SQLconn)
                    SQLCmd.Parameters.AddWithValue("@ObjectID", DBObjectID)
                    Using SQLReader = SQLCmd.ExecuteReader
                        If SQLReader.HasRows Then
                            boolShow = True
                        End If
                    End Using
                End Using
            End Using
            Return boolShow
        End If
    End Function

    ''' <summary>
    ''' Same bypasses as CheckIsModulShow. Otherwise grants access only if the access row for
    ''' lngActUserID joins to a customer row. Passing 83, for example, returns True without any
    ''' query.
    ''' </summary>
    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        If boolAdminMode = True Then
            Return True
        ElseIf (New List(Of Long) From {83, 81, 87, 119}).Contains(DBObjectID) Then
            Return True
        Else
            Dim boolAccess As Boolean = False
            strSQL = "SELECT tblSQLObject.DBObjectID, tblUserObjectAccess.UserID, DinobObjectID
        FROM tblSQLObject
        INNER JOIN tblUserObjectAccess ON tblSQLObject.DinobObjectID = tblUserObjectAccess.ObjectID
        INNER JOIN dbo.tblSQLObjectCustomer ON tblSQLObjectCustomer.DBObjectCustomerID = tblUserObjectAccess.DBObjectCustomerID
        WHERE (((tblSQLObject.DBObjectID)=@ObjectID) AND ((tblUserObjectAccess.UserID)=@UserID))"
            Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd As New SqlCommand(strSQL, SQLconn)
                    SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    SQLCmd.Parameters.AddWithValue("@ObjectID", DBObjectID)
                    Using SQLReader = SQLCmd.ExecuteReader
                        If SQLReader.HasRows Then
                            boolAccess = True
                        End If
                    End Using
                End Using
            End Using
            Return boolAccess
        End If
    End Function

    ''' <summary>
    ''' Takes no parameter. It checks lngActDBObjectID, so callers must set that field to the module
    ''' being opened first. Admin mode is never read-only. Only the first matching row counts: Modus
    ''' 1 gives True, and 0, any other value or no row gives False. The query does not join the
    ''' customer table.
    ''' </summary>
    Public Function CheckIsModulLesend() As Boolean
        If boolAdminMode = True Then
            Return False
        Else
            Dim boolLesend As Boolean = False
            Dim strSQLLesend As String = "SELECT tblUserObjectAccess.Modus
        FROM tblSQLObject INNER JOIN tblUserObjectAccess ON tblSQLObject.DinobObjectID = tblUserObjectAccess.ObjectID
        WHERE (tblSQLObject.DBObjectID = @ObjectID) AND (tblUserObjectAccess.UserID = @UserID);"
            Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd As New SqlCommand(strSQLLesend, SQLconn)
                    SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    SQLCmd.Parameters.AddWithValue("@ObjectID", lngActDBObjectID)
                    Using SQLReader = SQLCmd.ExecuteReader
                        If SQLReader.Read Then
                            Select Case CByte(Functions.Nz(SQLReader("Modus"), Nothing))
                                Case 0
                                    boolLesend = False
                                Case 1
                                    boolLesend = True
                            End Select
                        End If
                    End Using
                End Using
            End Using
            Return boolLesend
        End If
    End Function

    ''' <summary>
    ''' Gives every ObjectArt value of the current client in group "&lt;short name&gt;|ObjectArt" a
    ''' colour in secondFieldValue if it lacks one. A stored value counts as a colour only if it is
    ''' non-empty and starts with "#". Updates run on SQLConn while its reader is still open, so the
    ''' caller's connection must allow multiple active result sets.
    ''' </summary>
    Public Sub CheckKatasterColors(strKatasterShortName As String, SQLConn As SqlConnection)
        Dim strSQLColors As String
        Dim DicUsedColors As New Dictionary(Of String, String)
        ' Palette of 45 entries. New colours are drawn from it at random.
        Dim lstColors As New List(Of String) From {"#1A76C7", "#60A4DF", "#1C81D9", "#264259", "#1662A6", "#1CB07E", "#67DFB7", "#23D99C", "#295949", "#1BA677", "#00f200", "#43DF43", "#00D900", "#1B591B", "#00A600", "#f28e00", "#DF9E43", "#D97E00", "#593F1B", "#A66100", "#E42E49", "#DF7080", "#D92B45", "#592D33", "#A62135", "#AD68AE", "#DFC9DF", "#D782D9", "#595059", "#A563A6", "#ed6ea7", "#DFAAC2", "#D96498", "#59444D", "#A64C75", "#20F7EA", "#60DFD7", "#1CD9CC", "#265956", "#16A69C", "#ffff00", "#DFDF43", "#D9D900", "#59591B", "#A6A600"}
        strSQLColors = "SELECT secondFieldValue, FieldValue
        FROM tblFieldValue
        WHERE (ClientID = @ClientID) AND ([Group] = @Group)"
        Dim boolNoColor As Boolean
        Dim strColor As String
        Dim strFieldValue As String
        Dim RandomColor As New Random
        Dim intRandomIndex As Integer
        Dim strNewColor As String
        Dim lngTries As Long
        Using SQLCmd As New SqlCommand(strSQLColors, SQLConn)
            SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
            SQLCmd.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
            Using SQLReader = SQLCmd.ExecuteReader
                While SQLReader.Read
                    boolNoColor = False
                    strColor = CStr(Functions.Nz(SQLReader.GetValue(0), ""))
                    If Len(strColor) > 0 Then
                        If Left(strColor, 1) <> "#" Then
                            strColor = "#404040"
                            boolNoColor = True
                        End If
                    Else
                        strColor = "#404040"
                        boolNoColor = True
                    End If
                    ' The result is discarded, so this only validates. A value that starts with
                    ' "#" but is not a parseable colour throws here and ends the whole method, and
                    ' the caller receives the exception.
                    System.Drawing.ColorTranslator.FromHtml(strColor)
                    If boolNoColor = True Then
                        strFieldValue = CStr(Functions.Nz(SQLReader.GetValue(1), ""))
                        intRandomIndex = RandomColor.Next(0, lstColors.Count)
                        strNewColor = lstColors(intRandomIndex)
                        ' DicUsedColors holds only colours assigned during this call, not colours
                        ' already stored. So a new colour can still equal one that another row
                        ' already has.
                        If DicUsedColors.ContainsKey(strNewColor) Then
                            While DicUsedColors.ContainsKey(strNewColor)
                                intRandomIndex = RandomColor.Next(0, lstColors.Count)
                                strNewColor = lstColors(intRandomIndex)
                                lngTries += 1
                                ' lngTries is not reset per row and counts redraws across the
                                ' whole call. Once 45 redraws have been made in total, each later
                                ' collision gets a single redraw before falling through to the
                                ' fallback below.
                                If lngTries >= lstColors.Count Then
                                    Exit While
                                End If
                            End While
                        End If
                        If DicUsedColors.ContainsKey(strNewColor) Then
                            While DicUsedColors.ContainsKey(strNewColor)
                                ' Fallback when the palette draw still collides. The WPF Color
                                ' string includes alpha, so these values look like "#FF1A2B3C"
                                ' with eight hex digits, unlike the six-digit palette entries.
                                strNewColor = Color.FromRgb(CByte(RandomColor.Next(256)), CByte(RandomColor.Next(256)), CByte(RandomColor.Next(256))).ToString
                            End While
                        End If
                        DicUsedColors.Add(strNewColor, "0")
                        strSQLColors = "UPDATE tblFieldValue SET secondFieldValue=@SecondFieldValue
                        WHERE (ClientID = @ClientID) AND ([Group] = @Group) AND (FieldValue=@FieldValue)"
                        Try
                            Using SQLCmdUpdate As New SqlCommand(strSQLColors, SQLConn)
                                SQLCmdUpdate.Parameters.AddWithValue("@SecondFieldValue", strNewColor.ToString)
                                SQLCmdUpdate.Parameters.AddWithValue("@ClientID", lngActClientID)
                                SQLCmdUpdate.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
                                SQLCmdUpdate.Parameters.AddWithValue("@FieldValue", strFieldValue)
                                SQLCmdUpdate.ExecuteNonQuery()
                            End Using
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    End If
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Strips apostrophes from the ObjectArt values of the current client's group, so "Baum'X" is
    ''' stored as "BaumX". Rows are updated by FieldValueID while the reader is still open, which
    ''' again needs multiple active result sets on SQLConn. Each failed update is shown in a message
    ''' box and the loop continues.
    ''' </summary>
    Public Sub CheckKatasterObjectArten(strKatasterShortName As String, SQLConn As SqlConnection)
        Dim strSQLObjectArten As String = "SELECT FieldValue, FieldValueID
        FROM tblFieldValue
        WHERE (ClientID = @ClientID) AND ([Group] = @Group)"
        Using SQLCmd As New SqlCommand(strSQLObjectArten, SQLConn)
            SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
            SQLCmd.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
            Using SQLReader = SQLCmd.ExecuteReader
                While SQLReader.Read
                    Dim strFieldValue As String = CStr(Functions.Nz(SQLReader.GetValue(0), ""))
                    If InStr(strFieldValue, "'") > 0 Then
                        strSQLObjectArten = "UPDATE tblFieldValue SET FieldValue=@FieldValue
                        WHERE (ClientID = @ClientID) AND ([Group] = @Group) AND (FieldValueID=@FieldValueID)"
                        Try
                            Using SQLCmdUpdate As New SqlCommand(strSQLObjectArten, SQLConn)
                                SQLCmdUpdate.Parameters.AddWithValue("@FieldValue", Replace(strFieldValue, "'", ""))
                                SQLCmdUpdate.Parameters.AddWithValue("@ClientID", lngActClientID)
                                SQLCmdUpdate.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
                                SQLCmdUpdate.Parameters.AddWithValue("@FieldValueID", SQLReader.GetValue(1))
                                SQLCmdUpdate.ExecuteNonQuery()
                            End Using
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    End If
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Passes without any check when the Windows domain is "dinob" in any letter case, or in
    ''' offline mode. Otherwise it delegates to clsLicense with the public product and licence keys.
    ''' A failure to open the connection reaches the caller instead of returning False.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        Dim boolLicenseOK As Boolean = False
        If System.Environment.UserDomainName.ToLower = "dinob" Then
            Return True
        ElseIf boolOfflineMode = True Then
            Return True
        Else
            Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                boolLicenseOK = clsLicense.CheckLicense(strPublicProductKey, strPublicLicenseKey, "00007", False, SQLconn)
            End Using
            Return boolLicenseOK
        End If
    End Function

    Public strActGISVersion As String
    Public lngActGISVersion As Long
#Region ""
    Public strActDownloadFile As String
    Public strActDownloadDestPath As String
    Public strActDownloadDestFile As String
    Public boolLandBayern As Boolean

    Public WMSSender As Object
    Public LastSync_DatWeatherData As Date
    Public LastSync_StrWeatherData As WeatherData
    Public ActFrameSmallCenter As Frame
    Public strOldUri As String
    Public boolAllowUC_Map As Boolean
    Public boolLockRefreshDG As Boolean
    Public boolAllowWriteHistory As Boolean

    Public strFavDragDropObject As String

    ''' <summary>
    ''' Must be set before SetUserBadge, SetLoadingMainWindow or SetLoadingMainWindowMini is called,
    ''' because they use it without a null check.
    ''' </summary>
    Public MainWindow_Global As MainWindow
    Public MainSubWindow_Global As MetroWindow
    Public CurrentWindow As MetroWindow
    ''' <summary>
    ''' DeleteFavMenu reloads favourites through this reference after every call, so it must be set
    ''' before then.
    ''' </summary>
    Public Page_Portal_Global As Page_Portal
    Public PageSearchResults_Global As Page_SearchResults
    Public MainPage_Global_Ressourcenmanager As MainPage_Ressourcenmanager
    Public MainPage_Global_Kataster As MainPage_Kataster
    Public MainPage_Global_FavoritePictures As Widget_FavoritePicture

    Public DicPages As New Dictionary(Of Long, String)
    Public lstAllMenus As New List(Of MenuItem)
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public DicSubPages As New Dictionary(Of Long, Object)
    Public DicClsMainBUColumnDetails As New Dictionary(Of Long, BUColumnDetails)
    Public DicPageUCs As New Dictionary(Of Long, List(Of UserControl))
    Public lstAllModules As New List(Of MenuItem)

    Public lstAllMenusForUser As New List(Of Long)
    Public ActFavMenuExpandMode As Boolean
    Public brdToolTipHinweis As Border
    Public strLastFilterGeneratorID As String

    Public strActOpenArgs As String
    Public ObjActOpenArgsObject As Object
    Public strActModul As String
    Public strLastActModul As String
    Public lngActModulID As Long
    ''' <summary>
    ''' Read by CheckIsModulLesend in place of a parameter.
    ''' </summary>
    Public lngActDBObjectID As Long
    Public strActFlexiModul As String
    Public lngActSourceID As Long
    Public lngActSourceZusatzID As Long

    Public lstBrdToolTipsHinweis As New List(Of Border)

    ''' <summary>
    ''' Server name for every SQL Server connection opened in this module, combined with
    ''' strActDatabase and the SQL user fields.
    ''' </summary>
    Public strActServer As String
    ''' <summary>
    ''' Path of the local SQLite file opened by GetDinobObjectID.
    ''' </summary>
    Public strActSQLiteDatabase As String
    Public strActLogicalName_Logfile As String
    Public strActLogicalName_Database As String
    Public strActDatabase_Owner As String
    Public strActDatabase_RecoveryModel As String
    Public strActDatabase_CompatibilityLevel As String

    Public strActClientname As String
    Public lngActCustomerID As Long
    Public strActClientBundesland As String
    Public strActKunde As String
    Public strActUsername As String
    Public strActUserTemplatepath As String
    ''' <summary>
    ''' Client filter for the kataster colour and ObjectArt checks. The default of 0 is used as it
    ''' stands if no client has been set.
    ''' </summary>
    Public lngActClientID As Long
    Public strActFrontendPath As String
    Public strActTemplatepath As String
    Public strActIniPath As String
    Public lngActUserClientAccessID As Long
    Public dblActZoomValue As Double
    Public ActBorderLock As Border
    Public ActBorderSmallCenter As Border
#End Region
End Module
