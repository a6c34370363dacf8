' Handles two planner grid actions for working times: remembering a copied range and rolling a
' marked week forward to a chosen end date. Copying checks that all selected cells belong to one
' person number and stores that person and the dates of the first and last selected columns in
' fields of the control; those columns' mapping names are dates in ddMMyyyy form. Rolling forward
' checks that one row's Monday-to-Sunday week is marked and asks for the end date in an input
' window. It then runs a booking stored procedure and writes any returned errors back into the
' grid. Rolling forward overwrites the shared end-date field with the chosen target date.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Windows.Threading
Imports cyneren.base
Imports DotSpatial.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports LiveCharts
Imports LiveCharts.Wpf
Imports NetTopologySuite.Operation.Overlay.Snap
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Syncfusion.Charts
Imports Syncfusion.UI.Xaml.Charts
Imports Syncfusion.Windows.PdfViewer
Imports Syncfusion.XlsIO.Implementation.XmlSerialization
Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl


    Private Async Sub CopyArbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        ' The copied state is cleared first, so a rejected selection leaves nothing copied instead
        ' of keeping the previous copy.
        Me.strCopiedArbeitszeitPersNr = ""
        Me.datCopiedArbeitszeitStart = Nothing
        Me.datCopiedArbeitszeitEnde = Nothing


        Dim strPersNr As String = ""
        For i% = 0 To Me.DGMain.GetSelectedCells.Count - 1
            Dim strCurrentPersNr As String = CType(Me.DGMain.GetSelectedCells.Item(i).RowData, DataRowView).Row.ItemArray(ePsColums.PersNr)
            ' The first cell's person number becomes the reference, and any later cell with
            ' another number ends the handler with the fields still empty.
            If Len(strPersNr) = 0 Then
                strPersNr = strCurrentPersNr
            End If

            If strPersNr <> strCurrentPersNr Then
                Await ShowMessageBox(CurrentWindow, "Hinweis", "Es darf nur eine Zeile kopiert werden.", "Ok", "", "", "", 0)
                Exit Sub
            End If

            strPersNr = strCurrentPersNr

        Next

        Me.strCopiedArbeitszeitPersNr = strPersNr
        ' Start is parsed from the first selected cell's column and end from the last selected
        ' cell's column.
        Me.datCopiedArbeitszeitStart = Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(0).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing)
        Me.datCopiedArbeitszeitEnde = Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(Me.DGMain.GetSelectedCells.Count - 1).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing)
    End Sub

    ''' <summary>
    ''' Fortschreiben einer Woche
    ''' </summary>
    Private Async Sub ArbeitszeitenFortschreiben_Click(sender As Object, e As RoutedEventArgs)

        ' The week is checked from the first cell's date plus the cell count minus one. For
        ' example, seven cells starting on a Monday end on a Sunday and pass, while eight cells
        ' end on a Monday and are rejected.
        If Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(0).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing).DayOfWeek.ToString <> "Monday" Or Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(0).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing).AddDays(Me.DGMain.GetSelectedCells.Count - 1).DayOfWeek.ToString <> "Sunday" Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", "Zum Fortschreiben muss eine Woche von " & vbNewLine & "Montag bis Sonntag markiert werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        'prüfen ob nur eine Zeile markiert wurde

        Dim aRows As New List(Of Long)
        For x% = 0 To Me.DGMain.GetSelectedCells.Count - 1
            Dim cit As Syncfusion.UI.Xaml.Grid.GridCellInfo = Me.DGMain.GetSelectedCells.Item(x)
            ' Date columns have numeric mapping names, so only cells in date columns of data rows
            ' are counted.
            If IsNumeric(CType(cit.Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName) AndAlso cit.IsDataRowCell Then
                Dim strID As Integer = Syncfusion.UI.Xaml.Grid.GridIndexResolver.ResolveToRowIndex(Me.DGMain, cit.RowData)
                ' Distinct resolved row indices are collected, so several cells in one row count
                ' as a single row.
                If aRows.Contains(strID) = False Then
                    aRows.Add(strID)
                End If
            End If
        Next

        If aRows.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Es darf nur eine Zeile fortgeschrieben werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' The mode text and start date are handed to the input window through strActOpenArgs. The
        ' returned list's second item is later read as the target end date, and a Nothing result
        ' skips all work.
        strActOpenArgs = "Modell fortschreiben|" & CDate(Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(0).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing))
        Dim arr As List(Of String) = LoadInputWindow(New SubPage_Planer_VonBisDate, False)

        If IsNothing(arr) = False Then
            If boolAdminMode = True Then
                ' In admin mode the user must confirm; answering No exits before the loading state
                ' is set.
                If Await ShowMessageBox(CurrentWindow, "Admin-Modus aktiv", "Der Admin-Modus ist aktiviert." & vbNewLine & "Bei dieser Buchung werden keine Plausibilisierungen berücksichtigt." & vbNewLine & "Möchten Sie fortfahren?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
            End If

            Me.SetLoading(True, "Modell fortschreiben...")

            Dim boolErrors As Boolean = False
            Dim strAZBuchung As String = "AZ_Buchung"
            ' Object Arbeitszeiten uses RAZ_Buchung, and every other object uses AZ_Buchung.
            If lngActDBObjectID = eObjectIDs.Arbeitszeiten Then
                strAZBuchung = "RAZ_Buchung"
            End If

            Dim aChangedPersons As New List(Of String)
            Dim datTo As Date = CDate(arr.Item(1))


            ' The shared end-date field now holds the chosen target date, which is passed to the
            ' procedure as @copyDatumTo.
            Me.datCopiedArbeitszeitEnde = CDate(arr.Item(1))

            Using sqlMyConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Error rows for the current user are deleted first, using a separate new
                ' connection rather than sqlMyConnection.
                strSQL = "DELETE FROM tblPlanerError
            WHERE UserID=" & lngActUserID & ""
                cyneren.base.SQL.ExecuteSQLString(strSQL, cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)

                ' The Exit For at the end makes the body run only for the first selected cell.
                ' Because only one row may be marked, that cell supplies the person number and the
                ' week's Monday.
                For i% = 0 To Me.DGMain.GetSelectedCells.Count - 1

                    Dim strPersnr As String = CType(Me.DGMain.GetSelectedCells.Item(i).RowData, DataRowView).Row.ItemArray(ePsColums.PersNr)
                    Dim datEinsatz As Date = Date.ParseExact(CType(Me.DGMain.GetSelectedCells.Item(0).Column, Syncfusion.UI.Xaml.Grid.GridColumnBase).MappingName, "ddMMyyyy", Nothing)

                    ' The same person is both copy source and target. The source range runs from
                    ' datEinsatz over the cell count minus one days, which is seven days for a
                    ' valid week.
                    Dim dsAZ As DataTable = cyneren.base.SQL.GetValuesFromSQLDT("EXECUTE [dbo].[" & strAZBuchung & "] 
                @intClientID = " & lngActClientID & ",
                @intYear = " & lngYear & ",
                @copyFromPersNr='" & Replace(strPersnr, "'", "''") & "',
                @strPerNr='" & Replace(strPersnr, "'", "''") & "',
                @intUserID=" & lngActUserID & ",
                @copyDatumTo= '" & cyneren.base.Functions.FormatDateToSQLDate(Me.datCopiedArbeitszeitEnde) & "' ,
                @datvonDatum = '" & cyneren.base.Functions.FormatDateToSQLDate(datEinsatz) & "' ,
                @datbisDatum = '" & cyneren.base.Functions.FormatDateToSQLDate(datEinsatz.AddDays(Me.DGMain.GetSelectedCells.Count - 1)) & "' ,
                @boolAdminMode = " & boolAdminMode & "", sqlMyConnection, 0)

                    If aChangedPersons.Contains(strPersnr) = False Then
                        aChangedPersons.Add(strPersnr)
                    End If

                    ' The grid is refreshed before error markers are written into Planer_DT_Grid
                    ' below.
                    Me.RefreshGrid()


                    If IsNothing(dsAZ) = False Then
                        For z% = 0 To dsAZ.Rows.Count - 1
                            ' The first ten characters of the second result column, with dots
                            ' removed, give the column key. For example, a value in dd.MM.yyyy
                            ' form becomes ddMMyyyy.
                            Dim strColVon As String = Replace(Left(dsAZ.Rows(z).ItemArray(1), 10), ".", "")
                            Dim lngBuchungID As Long = CLng(dsAZ.Rows(z).ItemArray(0))
                            ' A value of 1 in the ninth result column flags an error. The tenth
                            ' and eleventh columns then supply the message and detail stored on
                            ' the matching booking.
                            If dsAZ.Rows(z).ItemArray(8) = 1 Then
                                boolErrors = True
                                'Errortext hinzufügen
                                Dim aBuchung As List(Of String) = Nothing
                                If Me.DicBuchungen.TryGetValue(lngBuchungID, aBuchung) Then
                                    Me.DicBuchungen(lngBuchungID).Item(eAZBuchungDic.Fehlermeldung_Detail) = dsAZ.Rows(z).ItemArray(10)
                                    Me.DicBuchungen(lngBuchungID).Item(eAZBuchungDic.Fehlermeldung) = dsAZ.Rows(z).ItemArray(9)
                                End If


                                Dim colid% = Me.GetColumnIndex(strColVon)
                                ' The grid row is looked up from the person number in the first
                                ' result row's third column.
                                Dim rowid% = Me.GetRowIndex_ByPersNr(dsAZ.Rows(0).ItemArray(2))
                                If colid = -1 Or rowid = -1 Then
                                    MsgBox("Fehler, ID nicht gefunden")
                                Else
                                    ' The column index is shifted by the count of DicSpalten minus
                                    ' lstFixColumns. For example, 10 entries and 3 fixed columns
                                    ' move index 2 to table column 9.
                                    Me.Planer_DT_Grid.Rows(rowid).Item(colid + (Me.DicSpalten.Count - Me.lstFixColumns.Count)) = "   X      |" & lngBuchungID & "|-99"
                                End If


                            End If
                        Next
                    End If

                    Exit For
                Next


            End Using


            For i% = 0 To aChangedPersons.Count - 1
                ' The first non-empty CheckRAZ text is shown, and the remaining persons are not
                ' checked.
                Dim strRAZ As String = Me.CheckRAZ(aChangedPersons.Item(i))

                If Len(strRAZ) > 0 Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", strRAZ, "Ok", "", "", "", 0)
                    Exit For
                End If
            Next


            Me.GetSelectedIDs()

            Me.SetInfo()
            ' On any flagged error, the info checkbox is switched on, the second tab of
            ' TabControl_More is selected, and the errors are listed.
            If boolErrors = True Then
                If Not Me.cb_Info.IsChecked Then Me.cb_Info.IsChecked = True

                Me.TabControl_More.SelectedIndex = 1
                Me.SetErrors()
            End If


            Me.SetLoading(False, "")
        End If

    End Sub

End Class
