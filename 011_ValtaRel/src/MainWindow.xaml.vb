' Holds part of the main window's startup and upkeep logic. The window hooks its message loop once
' a handle exists and binds its XAML to itself. It keeps the SQL field-value store in line with
' the local SQLite service list. It also runs maintenance steps on a background task, so that one
' failing step is logged and the next still runs. Connection details come from the shared strAct*
' and lngAct* values, which the background path copies before it starts.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions

Partial Public Class MainWindow


    Inherits MetroWindow

#Region "Variablen"

    Public TimerTimeout As New DispatcherTimer
    Public TimerTimeout_StartTime As Date
    Public boolOpenSingleMode As Boolean = True
    Public lngUserTimeout As Long 'Timeout In Minuten

    Public IsClosed As Boolean

#End Region

    Private ReadOnly TimerCheckForUpdates As New DispatcherTimer
    Private TimerSearchResults As New DispatcherTimer

    Private boolTimerTimeout12Hours As Boolean = False
    Private boolShowUpdateHinweis As Boolean = False

    Private boolIsApplicationRunning As Boolean = False
    Private _backgroundStartupTask As Task
    Private _notificationStartupTask As Task

    ''' <summary>
    ''' The HwndSource exists only after the window handle is created, so the WndProc hook is
    ''' attached here rather than in the constructor, where PresentationSource.FromVisual would not
    ''' yet find a source.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        Dim source As System.Windows.Interop.HwndSource = TryCast(PresentationSource.FromVisual(Me), System.Windows.Interop.HwndSource)
        source.AddHook(AddressOf WndProc)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Bindings in the XAML resolve against the window itself, which is how they reach
        ' properties such as CloseTabCommand.
        Me.DataContext = Me
    End Sub

    REM //!! Commands !!\\

    REM *************************

#Region "RELAY COMMANDS"
    Public ReadOnly Property CloseTabCommand As ICommand
        Get
            ' Each read of the property builds a new RelayCommand around CloseTab, so separate
            ' bindings get separate command instances.
            Return New RelayCommand(AddressOf CloseTab)
        End Get
    End Property
#End Region

#Region "RELAY PARAMETER COMMANDS"

#End Region


    Private Sub RemoveStartmenü()
        For Each Item As Object In TabControl_Main.Items
            ' Calling Equals on the literal means a tab whose header is Nothing simply yields
            ' False.
            If "_Startmenü".Equals(Item.header) Then


                TabControl_Main.Items.Remove(Item)
                ' Leaving right after Remove is required, because changing Items and then
                ' continuing the For Each would break the enumerator.
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Works in two phases on the given open connection: first it inserts or updates one
    ''' Dienst_Soll_Version entry per SQLite service, then it deletes entries whose service name no
    ''' longer appears in SQLite.
    ''' </summary>
    Private Sub CheckServices(SQLConn As SqlConnection)


        Try
            ' The set ignores case, so a stored name "ServiceA" matches a SQLite row "servicea"
            ' and is kept rather than deleted.
            Dim tblServicesExistingServicenames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            REM Soll-Dienste aus SQLite nach SQL spiegeln.
            Using conn = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
                Dim strSelectServices As String = "SELECT Servicename, ValidFrom FROM tblServices"
                Using cmd As New SQLiteCommand(strSelectServices, conn)
                    Using reader As SQLiteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim strServicename As String = reader("Servicename").ToString().Trim()
                            Dim strValidFrom As String = reader("ValidFrom").ToString().Trim()
                            tblServicesExistingServicenames.Add(strServicename)

                            Dim fields = GetFieldValue(strServicename, , "1000000", , , "Dienst_Soll_Version", , , SQLConn)

                            If fields Is Nothing OrElse fields.Count = 0 Then
                                SetFieldValue(strServicename, strValidFrom, "1000000", , , "Dienst_Soll_Version", , , SQLConn)
                            Else
                                ' An existing entry's ID is read from fields(1) and converted to
                                ' Int64, and only its FieldValue is overwritten with the SQLite
                                ' ValidFrom text.
                                UpdateFieldValue(Convert.ToInt64(fields(1)), , , , , , , , , "FieldValue", strValidFrom, False, SQLConn)
                            End If

                        End While
                    End Using
                End Using
            End Using

            REM Alte Soll-Dienste entfernen.
            Dim lngFieldValuesToDelete As New List(Of Long)
            ' Only rows of the current client in the Dienst_Soll_Version group are checked, and
            ' their trimmed secondFieldValue is compared against the collected names.
            Dim strSelectFieldValues As String = "SELECT FieldValueID, secondFieldValue
            FROM tblFieldValue
            WHERE ClientID = @ClientID AND [Group] = @Group"

            Using cmd As New SqlCommand(strSelectFieldValues, SQLConn)
                cmd.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = lngActClientID
                cmd.Parameters.Add("@Group", SqlDbType.NVarChar).Value = "Dienst_Soll_Version"

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim lngFieldValueID As Long = Convert.ToInt64(reader("FieldValueID"))
                        Dim strCurrentFieldValueServicename As String = reader("secondFieldValue").ToString().Trim()

                        If Not tblServicesExistingServicenames.Contains(strCurrentFieldValueServicename) Then
                            lngFieldValuesToDelete.Add(lngFieldValueID)

                        End If

                    End While
                End Using
            End Using

            ' The IDs are collected first and deleted only after the reader is closed, because a
            ' connection cannot run another command while a data reader is still open on it unless
            ' multiple result sets are enabled.
            For Each lngFieldValueID In lngFieldValuesToDelete
                DeleteFieldValue(lngFieldValueID, , , , , , , , , SQLConn)

            Next

        Catch ex As Exception
            ' A bare Throw passes the exception to the caller with its original stack trace.
            Throw

        End Try

    End Sub

    Private Function RunBackgroundStartupProceduresAsync() As Task
        ' The global connection values are copied into locals before Task.Run, so the steps that
        ' use them work with the values that were current at call time.
        Dim strServer = strActServer
        Dim strDatabase = strActDatabase
        Dim strSQLUser = strActSQLUser
        Dim strSQLPassword = strActSQLPassword
        Dim lngClientID = lngActClientID
        Dim lngYear = lngActYear

        ' The steps run in order on one thread-pool task. CleanWidgets uses its own connection,
        ' and the other three share backgroundConn. If opening backgroundConn throws, that is not
        ' caught here, so the returned Task faults and the remaining three steps are skipped.
        Return Task.Run(Sub()
                            Me.RunBackgroundStartupStep(
                                        "CleanWidgets",
                                        Sub() CleanWidgets())

                            Using backgroundConn = SQL.MakeNewSQLConnection(
                                        strServer,
                                        strDatabase,
                                        strSQLUser,
                                        strSQLPassword)


                                Me.RunBackgroundStartupStep(
                                            "CleanOldTransfers",
                                            Sub() CleanOldTransfers(backgroundConn, True))

                                Me.RunBackgroundStartupStep(
                                            "StartUpdate",
                                            Sub() StartUpdate(backgroundConn))

                                Me.RunBackgroundStartupStep(
                                            "CheckBackupRestore",
                                            Sub() CheckBackupRestore(strServer, strDatabase, strSQLUser, strSQLPassword, backgroundConn))
                            End Using
                        End Sub)

    End Function

    ''' <summary>
    ''' Wraps one step so that its exception is logged under the step's name instead of ending the
    ''' whole background sequence.
    ''' </summary>
    Private Sub RunBackgroundStartupStep(stepName As String, action As Action)
        Try
            action.Invoke()
        Catch ex As Exception
            LogBackgroundStartupError(stepName, ex)
        End Try
    End Sub

    Private Sub LogBackgroundStartupError(stepName As String, ex As Exception)
        Dim strMessage As String = "Hintergrundroutine '" & stepName & "' fehlgeschlagen: " & ex.ToString()

        Try
            WriteErrorLog(strMessage)
        Catch
        End Try
    End Sub

    Private Sub CleanWidgets()
        ' REPLACE changes every occurrence in matching rows, for example 'FavPage_Home' becomes
        ' 'Widget_Home'.
        Dim strSQL As String = "UPDATE dbo.tblDBUserWidgets
        SET PageName = REPLACE(PageName, 'FavPage_', 'Widget_')
        WHERE PageName LIKE 'FavPage_%';"
        Using backgroundConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        Using cmd As New SqlCommand(strSQL, backgroundConn)
            cmd.Parameters.AddWithValue("@Year", lngActYear)
            cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
            cmd.ExecuteNonQuery()
        End Using
        End Using
    End Sub

    Private Sub SetChangeTrackingOn(SQLConn As SqlConnection)

        Dim dbName As String = SQLConn.Database
        ' The database name cannot be passed as a parameter to ALTER DATABASE, so it is
        ' concatenated. Doubling each ']' keeps the name inside the bracketed identifier, for
        ' example "a]b" becomes [a]]b].
        Dim dbNameEscaped As String = dbName.Replace("]", "]]")

        ' The existence check uses the parameter, so the ALTER runs only when change tracking is
        ' not yet on, and repeated calls do nothing.
        Dim sql As String =
                                              "IF NOT EXISTS (" & vbLf &
        "        SELECT 1" & vbLf &
        "        FROM sys.change_tracking_databases" & vbLf &
        "        WHERE database_id = DB_ID(@DatabaseName))" & vbLf &
        "        BEGIN" & vbLf &
        "        ALTER DATABASE [" & dbNameEscaped & "]" & vbLf &
        "        SET CHANGE_TRACKING = ON (CHANGE_RETENTION = 40 DAYS, AUTO_CLEANUP = ON);" & vbLf &
        "        End"

        REM Direkt aktivieren, falls noch nicht schon gemacht
        Using cmd As New SqlCommand(sql, SQLConn)
            cmd.Parameters.Add("@DatabaseName", SqlDbType.NVarChar, 128).Value = dbName
            cmd.ExecuteNonQuery()
        End Using

    End Sub

    Private Sub SetDefaultRegion(SQLConn As SqlConnection)
        ' Looks up the client's stored default map region. When none is found, SetFieldValue
        ' writes the fixed value for the current client and user.
        Dim fields = GetFieldValue(, , lngActClientID, , , "UCMap_DefaultRegion", , , SQLConn)

        If fields.Count = 0 Then
            Dim DefaultRegion As String = "6848270,57978529"

            SetFieldValue(DefaultRegion, , lngActClientID, lngActUserID,
                              ,
                              "UCMap_DefaultRegion",
                              "1114304,32110948|6665219,8069206",
                              "False",
                          SQLConn)
        End If

    End Sub

End Class
