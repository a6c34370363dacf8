' Shows and edits the surcharge or discount percentages for one record, one row per resource of
' the current resource kind. The record id and resource kind are read once from the shared page
' dictionary when the page is built, and both the load and save queries use them as their key.
' SetRabatte fills the stack panel with UC_Rabatte rows; btnSave_Click reads those same rows back
' and replaces the stored rows for the record as a whole. Saving and aborting both release the
' lock screen.
Imports System.Data.SqlClient
Imports Syncfusion.Windows.Tools.Controls
Imports DotSpatial.Projections
Imports DotSpatial.Data
Imports Newtonsoft.Json
Imports OsmSharp
Imports OsmSharp.API
Imports Esri.ArcGISRuntime.Symbology
Imports ControlzEx.Standard
Imports System.Windows.Threading
Imports Syncfusion.Windows.Data
Imports cyneren.base

Public Class Page_Rabatte

    ''' <summary>
    ''' Field initializers run when the page is constructed, before Initialized fires, so
    ''' DicMainPages must already hold an entry for lngActDBObjectID.
    ''' </summary>
    Dim lngID As Long = DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid
    Dim strRabRessourceArt As String = DicMainPages(lngActDBObjectID).strRabRessourceArt
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetRabatte()
        TeBloTitle.Text = "Rabatte für " & strRabRessourceArt & " " & lngID
    End Sub

    ''' <summary>
    ''' Rebuilds the panel, so calling it again does not duplicate rows.
    ''' </summary>
    Private Sub SetRabatte()
        SP_Main.Children.Clear()
        Dim strSQL As String = "SELECT * FROM tblRabattRessourcen WHERE RabRessourceArt=@RabRessourceArt"
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using MyCommand2 As New SqlCommand(strSQL, conn)
                MyCommand2.Parameters.AddWithValue("@RabRessourceArt", If(strRabRessourceArt, ""))
                Using dr2 As SqlDataReader = MyCommand2.ExecuteReader()
                    Do While dr2.Read()
                        Dim boolisInRemarks As Boolean = True
                        Dim dblRabatt As Double = 0
                        Dim ElementBackground As Object = Nothing
                        ' Picks the row's background from the resource name. Unknown names fall to
                        ' the pink default.
                        Select Case dr2("RabRessource")
                            Case "Personal"
                                ElementBackground = clsThememanager.Default_Yellow_Dark
                            Case "Fahrzeuge", "Kundenrabatt"
                                ElementBackground = FindResource("Default_Blue_Light")
                            Case "Material"
                                ElementBackground = FindResource("Default_Brown")
                            Case "Fremdkosten"
                                ElementBackground = FindResource("Default_Orange")
                            Case "Sonstiges"
                                ElementBackground = FindResource("Default_Lila")
                            Case "FreiLager"
                                ElementBackground = clsThememanager.Default_Green
                            Case Else
                                ElementBackground = FindResource("Default_Rosa")
                        End Select
                        ' This inner query runs while the outer reader is still open on the same
                        ' connection.
                        strSQL = "SELECT tblRabattZuschlag.VisibleInRechnung, tblRabattZuschlag.RabZuschlProz
                        FROM tblRabattZuschlag INNER JOIN tblRabattRessourcen ON tblRabattZuschlag.RabResID = tblRabattRessourcen.RabResID
                        WHERE (((tblRabattZuschlag.RabKategoriePK)=@RabKategoriePK) AND ((tblRabattZuschlag.RabKategorie)=@RabKategorie) AND ((tblRabattRessourcen.RabRessource)=@RabRessource))"
                        Using MyCommand As New SqlCommand(strSQL, conn)
                            MyCommand.Parameters.AddWithValue("@RabKategoriePK", lngID)
                            MyCommand.Parameters.AddWithValue("@RabKategorie", If(strRabRessourceArt, ""))
                            MyCommand.Parameters.AddWithValue("@RabRessource", dr2("RabRessource"))
                            Using dr As SqlDataReader = MyCommand.ExecuteReader()
                                ' With no stored row, the defaults of 0 percent and "visible on
                                ' invoice" are kept. With several rows, the last one read wins.
                                Do While dr.Read()
                                    boolisInRemarks = dr("VisibleInRechnung")
                                    dblRabatt = dr("RabZuschlProz")
                                Loop
                            End Using

                        End Using


                        SP_Main.Children.Add(New UC_Rabatte With {.UC_Title = dr2("RabRessource"), .UC_Rabatt = dblRabatt, .UC_ElementBackground = ElementBackground, .Margin = New Thickness(5), .UC_RabResID = dr2("RabResID"), .UC_IsChecked = boolisInRemarks})
                    Loop
                End Using
            End Using

        End Using
    End Sub
    ''' <summary>
    ''' Saving replaces the record's rows as a set. It first deletes every stored row for this
    ''' record id and kind, then inserts the current values.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ShowLoading_Page(True, brdLoading)

            ' The apostrophe is doubled so a kind name that contains one still gives a valid
            ' string literal.
            SQL.ExecuteSQLString("DELETE FROM tblRabattZuschlag WHERE RabKategoriePK=" & lngID & " AND RabKategorie='" & Replace(strRabRessourceArt, "'", "''") & "'", conn, 0, Nothing)
            For i As Integer = 0 To SP_Main.Children.Count - 1
                ' The cast relies on SetRabatte having put only UC_Rabatte controls into SP_Main.
                Dim ElementUC As UC_Rabatte = CType(SP_Main.Children(i), UC_Rabatte)
                ' Rows with 0 percent are not stored. On reload they come back as 0 and checked,
                ' through the defaults in SetRabatte.
                If ElementUC.UC_Rabatt <> 0 Then
                    Dim dic As New Dictionary(Of String, String)
                    ' Invariant culture keeps the decimal point independent of the UI language, so
                    ' 2,5 is written as 2.5.
                    dic.Add("RabZuschlProz", ElementUC.UC_Rabatt.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    ' The dictionary values are used as SQL literal text. The string gets its own
                    ' quotes here, while the numbers stay bare.
                    dic.Add("RabKategorie", "'" & Replace(strRabRessourceArt, "'", "''") & "'")
                    dic.Add("RabResID", ElementUC.UC_RabResID)
                    dic.Add("RabKategoriePK", lngID)
                    If ElementUC.UC_IsChecked = True Then
                        dic.Add("VisibleInRechnung", 1)
                    Else
                        dic.Add("VisibleInRechnung", 0)
                    End If
                    SQL.InsertInto("tblRabattZuschlag", dic, conn)
                End If
            Next
        End Using

        ' Clearing the change list and the new flag marks the page as unchanged once the write has
        ' finished.
        DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
        DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
        ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub
    ''' <summary>
    ''' Abort only releases the lock. The edited values stay on screen and are not reloaded.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
End Class
