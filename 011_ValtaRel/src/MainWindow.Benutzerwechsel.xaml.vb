' Handles switching the logged-in user and the prompt for a new update in the main window, and
' adds a minimal command wrapper. Changing user shows a login page; a returned list supplies the
' new user ID, while cancelling asks whether to quit. InitializedUser then reloads the NT
' username, short code and user image, and reruns startup procedures if a user was set before.
' After that it either resets the portal or, in single mode, clears every tab except the start
' menu and reopens the page named on the command line.
Imports System.IO.Compression
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports DotSpatial.Data
Imports EInvoiceValidator_4_8
Imports ESRI.ArcGISRuntime.Geometry
Imports ESRI.ArcGISRuntime.Mapping
Imports ESRI.ArcGISRuntime.UI
Imports ESRI.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.IconPacks
Imports Microsoft.Win32
Imports Newtonsoft
Imports Syncfusion.UI.Xaml.Grid


Partial Public Class MainWindow
    Inherits MetroWindow

#Region "Rest"

    Private Async Sub BrdNewUpdateAvailable_Click(sender As Object, e As RoutedEventArgs)
        ' Accepting stops the update timer so no further check fires during the download. The
        ' three download fields are set before MakeFunction(84, "") runs; user 42, for example,
        ' gets ValtaRel_42_.zip in the application path.
        If Await ShowMessageBox(CurrentWindow, "Es stehen Updates zur Verfügung", "Es wurden Updates gefunden." & vbNewLine & "Soll das Update nun heruntergeladen werden?", "Ja", "Nein", "", "", 0) Then
            TimerCheckForUpdates.Stop()
            strActDownloadFile = "https://updates.example/downloads/ValtaRel/ValtaRel.zip"
            strActDownloadDestFile = strActApplicationPath & "ValtaRel_" & lngActUserID & "_.zip"
            strActDownloadDestPath = strActBackendPath.TrimEnd("\"c) & "\FE\Module\ValtaRel"
            MakeFunction(84, "")
        End If
    End Sub

    ''' <summary>
    ''' Fields keep declaration order: a pointer-sized value, a 32-bit length and a data pointer.
    ''' </summary>
    Public Structure COPYDATASTRUCT
        Dim dwData As IntPtr
        Dim cbData As Int32
        Dim lpData As IntPtr
    End Structure

    Public Async Sub MI_ChangeUser_Click(sender As Object, e As RoutedEventArgs)
        brdLoadingStart.Visibility = Visibility.Visible
        Dim lstReturn = LoadInputWindow(New Page_Login, True)
        If IsNothing(lstReturn) Then

            If Await ShowMessageBox(CurrentWindow, "Beenden", "Möchten Sie dieses Modul wirklich beenden?", "Ja", "Nein", "", "", 1) Then
                CloseApplication()
            Else
                ' Refusing to quit reopens the login by calling this handler again, with the
                ' loading overlay still visible; each refusal adds another nested call.
                MI_ChangeUser_Click(Nothing, Nothing)
                Exit Sub
            End If
        Else
            brdLoadingStart.Visibility = Visibility.Collapsed

            If IsNothing(lstReturn) Then
                Exit Sub
            End If
            ' The first element of the returned list is taken as the user ID.
            lngActUserID = CLng(lstReturn(0))
            Await InitializedUser()
        End If
    End Sub

    Private Async Function InitializedUser() As Task
        Dim boolDeleteOldReports As Boolean = False
        ' A non-Nothing username means a user was already active, so startup procedures rerun only
        ' on a real switch.
        If Not IsNothing(strActUsername) Then
            boolDeleteOldReports = True
        End If

        Using SQLCon As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            strActUsername = GetValues.GetNTUser(lngActUserID, SQLCon)
        End Using
        ' The short code is derived from the username, so the username must be loaded first.
        strActKuerzel = GetValues.GetUserKuerzel(strActUsername)
        SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)

        If boolDeleteOldReports Then
            Await MainWindow_Global.ExecStartUpProcedures(False)
        End If

        If boolSingleMode = False Then
            If Not IsNothing(Page_Portal_Global) Then
                ResetAndGoBackToStartMenu()
            End If
        Else
            ' Tabs are collected first and removed afterwards, because removing while indexing
            ' would shift items and skip some.
            Dim lstTabItem As New List(Of MetroTabItem)
            For i = 0 To MainWindow_Global.TabControl_Main.Items.Count - 1
                If Not "_Startmenü".Equals(MainWindow_Global.TabControl_Main.Items(i).header) Then
                    Dim ThisTabItem As MetroTabItem = MainWindow_Global.TabControl_Main.Items(i)
                    lstTabItem.Add(ThisTabItem)
                End If
            Next

            For i = 0 To lstTabItem.Count - 1
                MainWindow_Global.TabControl_Main.Items.Remove(lstTabItem(i))
            Next

            ' The fifth pipe-separated field of the first argument names the page; a missing
            ' argument or fewer fields throws an index error.
            Dim strPageFullName As String = Split(Environment.GetCommandLineArgs(1), "|")(4)
            MakeFunction(lngActDBObjectID, strPageFullName)
        End If
    End Function

#End Region

End Class

''' <summary>
''' Always executable; Execute passes the parameter to the stored action, and CanExecuteChanged is
''' never raised.
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _execute As Action(Of Object)
    Public Sub New(execute As Action(Of Object))
        _execute = execute
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute.Invoke(parameter)
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

End Class
