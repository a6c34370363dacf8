' A WPF page lets the user pick street filter rows in a mini grid and writes the chosen rows'
' "Schnitt" values for the current user into the table tmptblTeleStrassenFilterIDUser, then closes
' the host window. Initialization builds the grid and caches it in DG, which the save and mouse
' handlers read. The save button stays disabled until a mouse release finds a selection. Saving
' sets ReturnedValue to an empty list, while aborting sets it to Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports OsmSharp
Imports Syncfusion.Data.Extensions
Imports Syncfusion.Windows.Controls.Notification
Imports Syncfusion.XlsIO
Imports System.Data.SqlClient

Public Class SubPage_Einsatzmanager_Strassenfilter
    Private intPrüfTerminID As Integer

    Private _returnValue As List(Of String)
    Private DG As DataGrid

    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set
            _returnValue = Value
        End Set
    End Property


    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        FlexiMini_Strassenfilter.BuildGrid_Mini(51, Nothing, False) 'Alle
        ' DG must be assigned here before any save or mouse-up handler runs, because those
        ' handlers read its SelectedItems.
        DG = FlexiMini_Strassenfilter.GetDGMain
        btnSave.IsEnabled = False
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        CType(MainSubWindow_Global, Window).Close()

    End Sub

    ''' <summary>
    ''' Builds an in-memory table with one row per selected item, pairing the user ID with the
    ''' item's IDColumn value, and copies it to the server in one transaction.
    ''' </summary>
    Private Sub BulkInsert_StrassenFilterPK(ByVal DGList As System.Collections.IList, SQLCon As SqlConnection, IDColumn As String, ByVal lngActUserID As Long)
        Dim table As New DataTable
        table.Columns.AddRange(New DataColumn() {New DataColumn("UserID", GetType(Integer)), New DataColumn("StrassenFilterPK", GetType(Integer))})

        For i = 0 To DGList.Count - 1 Step 1
            Dim lngSchnitt As Long = nz(DGList(i)(IDColumn), 0)

            table.Rows.Add(lngActUserID, lngSchnitt)
        Next

        ' If WriteToServer throws, the transaction is disposed without Commit, so none of the rows
        ' stay.
        Using TheTransaction As SqlTransaction = SQLCon.BeginTransaction
            Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SQLCon, SqlBulkCopyOptions.Default, TheTransaction)
                '' my DataTable column names match my SQL Column names, so I simply made this loop. However if your column names don't match, just pass in which datatable name matches the SQL column name in Column Mappings
                bulkCopy.DestinationTableName = "tmptblTeleStrassenFilterIDUser"

                For Each col As String In New String() {"UserID", "StrassenFilterPK"}
                    bulkCopy.ColumnMappings.Add(col, col)
                Next
                ' For example, 4500 selected rows are sent in batches of 2000, 2000 and 500.
                bulkCopy.BatchSize = 2000
                '' This setting is important such that that SQL Server doesn't timeout...
                bulkCopy.BulkCopyTimeout = 0
                ''Finally, write the records in the DataTable to the database table
                bulkCopy.WriteToServer(table)
            End Using
            TheTransaction.Commit()
        End Using
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Pressing Enter runs the same path as clicking save, including its empty-selection check.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)


        ' With nothing selected, nothing is written and the window stays open.
        If DG.SelectedItems.Count = 0 Then Exit Sub

        Using SQLCon = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The user's earlier rows are removed first, so the table holds only this save's
            ' selection for the user.
            ExecuteSQLString("DELETE FROM tmptblTeleStrassenFilterIDUser WHERE UserID=" & lngActUserID & "", SQLCon, 0, Nothing)
            BulkInsert_StrassenFilterPK(DG.SelectedItems, SQLCon, "Schnitt", lngActUserID)
        End Using

        Dim clsFeedBack = New List(Of String)
        ReturnedValue = clsFeedBack

        CType(MainSubWindow_Global, Window).Close()

    End Sub

    ''' <summary>
    ''' Runs after each mouse release on the grid, so the button's state follows the current
    ''' selection.
    ''' </summary>
    Private Sub FlexiMini_Strassenfilter_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        If DG.SelectedItems.Count = 0 Then
            btnSave.IsEnabled = False
        Else
            btnSave.IsEnabled = True
        End If
    End Sub
End Class
