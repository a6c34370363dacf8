Imports System.Data.SqlClient

''' <summary>
''' Column settings of the current page's Flexi list for the logged-in user. Each column is a
''' Border (Tag = FlexiColumnID) holding a Grid whose first child is the check box (Tag = primary
''' key, which Mod_DragAndDrop keeps in the first slot). Saving writes the order and the shown
''' state to tblFlexiColumnUserSettings, which UC_Flexi.CreateList reads; the reset deletes them.
''' </summary>
Public Class Page_FlexiSettings

    ''' <summary>
    ''' Flexi control of the page that was current when this page opened; saving, reset and the
    ''' final refresh all act on it.
    ''' </summary>
    Private ucFlexi As UC_Flexi

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The list is built from the Flexi's lstClsColSettings in that list's order, so its
        ' current column order is what the user starts reordering from.
        ucFlexi = DicMainPages(lngActDBObjectID).GetUC_Flexi()
        TeBloTitle.Text = "Spalteneinstellungen | " & strActModul
        SP_Columns.Children.Clear()

        For Each col As FlexiColumnDetails In ucFlexi.lstClsColSettings
            ' Technically hidden columns (Visible = False) are not the user's choice.
            If Not col.Visible Then Continue For
            ' Tag keeps the column's PrimaryKey flag, and the primary key column's box is always
            ' disabled, so its shown state cannot be switched off here.
            Dim cb As New CheckBox With {.Content = col.ColumnCaption, .IsChecked = col.Show, .Tag = col.PrimaryKey,
                                         .IsEnabled = col.AllowChangeVisibility AndAlso Not col.PrimaryKey,
                                         .Margin = New Thickness(5), .VerticalAlignment = VerticalAlignment.Center}
            Dim gr As New Grid
            gr.Children.Add(cb)
            ' Each Border's Tag (FlexiColumnID) is what btnSave_Click reads, and it expects the
            ' Border to keep this Grid with the check box as Children(0); changing this nesting
            ' breaks saving.
            Dim brd As New Border With {.Child = gr, .Tag = col.FlexiColumnID, .Margin = New Thickness(0, 2, 0, 2),
                                        .BorderThickness = New Thickness(1), .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                        .Background = clsThememanager.White, .Cursor = Cursors.SizeNS}
            ' The Preview event tunnels to the Border before the check box sees the press, so a
            ' drag can start even when the click lands on the box.
            AddHandler brd.PreviewMouseLeftButtonDown, AddressOf Column_MouseDown
            AddHandler brd.MouseMove, AddressOf Column_MouseMove
            SP_Columns.Children.Add(brd)
        Next
    End Sub

    Private Sub Column_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Panel_ReorderDrag(sender, e, Me)
    End Sub

    Private Sub Column_MouseMove(sender As Object, e As MouseEventArgs)
        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)
    End Sub

    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Positions follow the Borders' current panel order, so the top row gets 0, the next
            ' 1, and so on; columns skipped as technically hidden get no row here.
            Dim intPosition As Integer = 0
            For Each brd In SP_Columns.Children.OfType(Of Border)()
                Dim cb As CheckBox = CType(CType(brd.Child, Grid).Children(0), CheckBox)
                ' DefaultWidth 0 keeps the column's own width (CreateList takes a user width only above 0).
                Using cmd As New SqlCommand("DELETE FROM tblFlexiColumnUserSettings WHERE UserID=@UserID AND FlexiColumnID=@FlexiColumnID;
                    INSERT INTO tblFlexiColumnUserSettings (UserID, FlexiColumnID, OrderPosition, DefaultWidth, Show) VALUES (@UserID, @FlexiColumnID, @OrderPosition, 0, @Show)", conn)
                    ' The DELETE and INSERT run as one batch per column, so saving twice leaves a
                    ' single row for each user and column.
                    cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    cmd.Parameters.AddWithValue("@FlexiColumnID", CLng(brd.Tag))
                    cmd.Parameters.AddWithValue("@OrderPosition", intPosition)
                    ' IsChecked is a nullable Boolean; only True is saved as shown (1), and False
                    ' or an unset state both give 0.
                    cmd.Parameters.AddWithValue("@Show", If(cb.IsChecked = True, 1, 0))
                    cmd.ExecuteNonQuery()
                End Using
                intPosition += 1
            Next
        End Using
        ' Runs only after every column has been written, so the refreshed Flexi reads the complete
        ' new order.
        CloseAndRefresh()
    End Sub

    Private Async Sub btnReset_Click(sender As Object, e As RoutedEventArgs)
        ' Answering "Nein" returns before any row is deleted.
        If Not Await ShowMessageBox(CurrentWindow, "Spalteneinstellungen", "Sollen die Standard-Spalteneinstellungen wiederhergestellt werden?", "Ja", "Nein") Then Exit Sub
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Deletes the rows of every column in the list, including the technically hidden ones
            ' that have no check box, so none of the user's stored values stay behind.
            For Each col As FlexiColumnDetails In ucFlexi.lstClsColSettings
                Using cmd As New SqlCommand("DELETE FROM tblFlexiColumnUserSettings WHERE UserID=@UserID AND FlexiColumnID=@FlexiColumnID", conn)
                    cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    cmd.Parameters.AddWithValue("@FlexiColumnID", col.FlexiColumnID)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        CloseAndRefresh()
    End Sub

    Private Sub CloseAndRefresh()
        ' Closes this page through SwitchLockScreen with its own source, then refreshes the Flexi
        ' so it reads the changed user settings.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
        ucFlexi.RefreshUCFlexi()
    End Sub

    ''' <summary>
    ''' Closes without writing anything; the stored settings stay as they were.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
    End Sub
End Class
