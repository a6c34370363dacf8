' Code-behind for a WPF page: on initialization it opens a SQL connection, applies field settings
' using the required-fields list, and passes the connection to SetComboboxen before it is
' disposed. Save and Abort both call SwitchLockScreen with the active module and the page's
' navigation source; Save wraps that call in the brdLoading indicator.
Imports System
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls

Imports Microsoft.Win32

Imports cyneren.base

Public Class SubPage_Personalplanung_Anträge

    ''' <summary>
    ''' Filled or read only by SetAllFieldSettings_NEW during Page_Initialized.
    ''' </summary>
    Dim lstPflichtfelder As New List(Of Object)
    Dim strModulname As String = "Material"
    Dim strTablename As String = "tblMaterial"
    Dim strTableIDField As String = "TBID"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection is disposed at End Using, so SetComboboxen must finish all its queries
        ' before returning.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
            SetComboboxen(SQLConn)
        End Using
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim usrc As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer

        ShowLoading_Page(True, brdLoading)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)

    End Sub

    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

    End Sub

    ''' <summary>
    ''' Passes sender and event args through unchanged to SetMTCForecolor.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

End Class
