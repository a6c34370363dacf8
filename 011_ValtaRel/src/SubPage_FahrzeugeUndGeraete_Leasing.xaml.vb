' WPF page for a vehicle key that it takes from the shared open-arguments string, and it closes
' its shared sub-window on save, abort or Enter. Startup opens a SQL connection only to hand it to
' SetComboboxen. Abort clears ReturnedValue, while save leaves it unchanged.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_FahrzeugeUndGeraete_Leasing

#Region "Eigenschaften"
    Private _returnValue As List(Of String)

    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(ByVal value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private strKFZ As String

#End Region


#Region "Startup"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        strKFZ = strActOpenArgs
        ' Cleared after copying, so a later page reading the shared argument does not see this
        ' value.
        strActOpenArgs = ""
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase,
                                                                      strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' The Using block disposes the connection once SetComboboxen returns.
            SetComboboxen(SQLConn)
        End Using


    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub
#End Region


#Region "Page Klick"
    Private Sub Abort(sender As Object, e As RoutedEventArgs) Handles btnAbort.Click
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub
    Private Sub Page_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs)
        ' Enter goes through the save handler, so it also closes the window.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub
#End Region

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        MainSubWindow_Global.Close()

    End Sub

End Class
