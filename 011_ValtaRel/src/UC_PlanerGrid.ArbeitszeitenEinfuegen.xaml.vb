' Pastes a previously copied working-time model onto the cells selected in the planner grid, and
' reloads the in-memory booking dictionary from the database. The click handler reads a person
' number and a date from each selected cell and runs a stored procedure once per cell. It writes
' each saved record back into DicBuchungen and into the grid's data table as a marker string. It
' then clears the copied person number, so every paste needs a fresh copy, and runs CheckRAZ per
' distinct person. ResetDicBuchungen rebuilds DicBuchungen from vw_Planer_Buchungen as string
' lists keyed by DS_PK.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid

Partial Public Class UC_PlanerGrid
    Inherits UserControl

    Private Async Sub ArbeitszeitenInsert_Click(sender As Object, e As RoutedEventArgs)

        ' An empty value means nothing is copied; it is reset to empty after every paste further
        ' down.
        If strCopiedArbeitszeitPersNr = "" Then
            Exit Sub
        End If
        ' In admin mode the user must confirm, because the booking skips plausibility checks;
        ' answering "Nein" leaves before the loading overlay appears.
        If Mod_Funktionen.boolAdminMode Then
            Dim resultAdminMode = Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Admin-Modus aktiv", "Der Admin-Modus ist aktiviert." & vbCrLf & "Bei dieser Buchung werden keine Plausibilisierungen berücksichtigt." & vbCrLf & "Möchten Sie fortfahren?", "Ja", "Nein", "", "", 0)
            If resultAdminMode = False Then
                Exit Sub
            End If
        End If
        SetLoading(True, "Daten werden kopiert...")
        ' The Finally block pairs with SetLoading(True) so the overlay is removed even when an
        ' exception is thrown while copying.
        Try

        Dim strLinkTabelle = "AZ_Buchung"
        ' Object id 130 switches the procedure to RAZ_Buchung; every other id uses AZ_Buchung.
        If Mod_Funktionen.lngActDBObjectID = 130 Then
            strLinkTabelle = "RAZ_Buchung"
        End If

        Dim boolHasSuccessfullyCopiedModels As Boolean = False
        ' Distinct person numbers that were pasted to, checked with CheckRAZ once the connection
        ' is closed.
        Dim lstCheckRAZ As New List(Of String)

        ' Use the Using block for automatic resource disposal
        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim lstPersNr As New List(Of String)
            Dim lstDatum As New List(Of Date)
            Dim boolModelVorHeuteEingefügt As Boolean = False

            For i As Integer = 0 To DGMain.GetSelectedCells.Count - 1
                Dim obj = DGMain.GetSelectedCells()(i)
                lstPersNr.Add(CType(CType(obj.RowData, DataRowView).Row.ItemArray(0), String))
                ' The column's MappingName encodes the day in ddMMyyyy form, so each selected cell
                ' yields one person number from the row's first column and one date.
                lstDatum.Add(Date.ParseExact(CType(obj.Column, GridColumn).MappingName, "ddMMyyyy", Nothing))

                ' Only used further down to explain why nothing was saved when a target date lay
                ' before the copy start.
                If lstDatum(i) < datCopiedArbeitszeitStart Then 'Einfügen vor dem Kopierdatum
                    boolModelVorHeuteEingefügt = True
                End If
            Next

            For j As Integer = 0 To lstPersNr.Count - 1
                Dim strPersNr As String = lstPersNr(j)

                ' Runs once per selected cell, passing the source and target person and the copy
                ' start date, not the cell's own date; single quotes are doubled and the Boolean
                ' is inserted as True or False.
                Dim dt As DataTable = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[" & strLinkTabelle & "] 
                @intClientID = " & lngActClientID & ",
                @intYear = " & lngYear & ",
                @copyFromPersNr='" & Replace(strCopiedArbeitszeitPersNr, "'", "''") & "',
                @strPerNr='" & Replace(strPersNr, "'", "''") & "',
                @intUserID=" & lngActUserID & ",
                @datvonDatum = '" & Functions.FormatDateToSQLDate(datCopiedArbeitszeitStart) & "',
                @boolAdminMode = " & boolAdminMode, conn, 0)

                If Not lstCheckRAZ.Contains(strPersNr) Then
                    lstCheckRAZ.Add(strPersNr)
                End If

                ' The grid is refreshed after each procedure call and before its returned rows are
                ' written back.
                RefreshGrid()

                If Not IsNothing(dt) Then
                    For k As Integer = 0 To dt.Rows.Count - 1
                        ' Takes the first ten characters of the second result column and strips
                        ' the dots, so a dd.MM.yyyy value becomes the ddMMyyyy key that
                        ' GetColumnIndex matches.
                        Dim strMCID = Replace(Left(dt.Rows(k).ItemArray(1), 10), ".", "")
                        Dim lngZeitID As Long = dt.Rows(k).ItemArray(0)

                        ' A value of 1 in column 8 marks a saved record; result columns 10 and 9
                        ' overwrite slots 3 (KurzBez) and 4 (LangBez) of an existing entry, while
                        ' unknown ids are not added.
                        If dt.Rows(k).ItemArray(8) = 1 Then 'Datensatz gespeichert
                            boolHasSuccessfullyCopiedModels = True
                            If DicBuchungen.TryGetValue(lngZeitID, Nothing) = True Then
                                DicBuchungen(lngZeitID)(3) = dt.Rows(k).ItemArray(10)
                                DicBuchungen(lngZeitID)(4) = dt.Rows(k).ItemArray(9)
                            End If

                            Dim columnIndex As Integer = GetColumnIndex(strMCID)
                            Dim rowIndex As Integer = GetRowIndex_ByPersNr(CStr(dt.Rows(0).ItemArray(2)))

                            ' Date columns sit after the non-fixed DicSpalten columns, hence the
                            ' offset; the cell receives a pipe-separated marker holding the time
                            ' id and -99.
                            Planer_DT_Grid.Rows(rowIndex)(columnIndex + (DicSpalten.Count - lstFixColumns.Count)) = "   X      |" & lngZeitID & "|-99"
                        End If
                    Next
                End If

            Next

            ' Shown only when no record was saved and at least one target date preceded the copy
            ' start.
            If Not boolHasSuccessfullyCopiedModels AndAlso boolModelVorHeuteEingefügt Then
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Hinweis", "Sie haben versucht, ein Zeitmodell VOR dem Kopierdatum einzufügen." & vbCrLf & "Das Zeitmodell wurde erst ab dem " & datCopiedArbeitszeitStart.ToShortDateString() & " übernommen.", "Ok", "", "", "", 0)
            End If

        End Using

        strCopiedArbeitszeitPersNr = ""

        For i As Integer = 0 To lstCheckRAZ.Count - 1
            ' Only the first non-empty CheckRAZ text is shown; Exit For skips the remaining
            ' persons.
            Dim strTextCheck As String = CheckRAZ(lstCheckRAZ(i))
            If Len(strTextCheck) > 0 Then
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Hinweis", strTextCheck, "Ok", "", "", "", 0)
                Exit For
            End If
        Next

        ' After a successful copy the info checkbox is ticked, the second tab is selected and the
        ' error list is refreshed.
        If boolHasSuccessfullyCopiedModels = True Then
            If cb_Info.IsChecked = False Then
                cb_Info.IsChecked = True
            End If
            TabControl_More.SelectedIndex = 1
            SetErrors()
        End If

        Finally
            SetLoading(False, "")
        End Try

    End Sub

    Public Async Sub ResetDicBuchungen()
        ' Entries are rebuilt as string lists indexed 0 to 9 as marked below, keyed by DS_PK.
        DicBuchungen.Clear()
        Using cn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The NOT IN filter is added only for a non-empty list, since an empty list would
            ' produce invalid SQL.
            If lstInvisibleTypIDs.Count > 0 Then
                strSQL = "SELECT * FROM vw_Planer_Buchungen" & " WHERE [Year]=@Year AND ClientID=@ClientID AND PlanerArt=@PlanerArt AND TypID Not In (" & String.Join(",", lstInvisibleTypIDs) & ")"
            Else
                strSQL = "SELECT * FROM vw_Planer_Buchungen" & " WHERE [Year]=@Year AND ClientID=@ClientID AND PlanerArt=@PlanerArt"
            End If

            Me.SetReadOnly()
            Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@Year", lngYear)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@PlanerArt", strVWBuchungenFilterKriterium)
                Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()

                    While rdr.Read()
                        Dim lstBuchung As New List(Of String)
                        lstBuchung.Add(rdr("Datum")) '0
                        ' A null strPK is stored as "0".
                        lstBuchung.Add(If(Not IsDBNull(rdr("strPK")), rdr("strPK"), "0")) '1 strPK
                        lstBuchung.Add(rdr("IntPK")) '2 IntPK
                        lstBuchung.Add(Functions.Nz(rdr("KurzBez"), "")) '3 KurzBez / Aufgaben-Nummer
                        lstBuchung.Add(rdr("LangBez")) '4 LangBez
                        ' A HexFarbe without '#' is replaced by #404040; a null HexFarbe falls
                        ' back to converting the numeric Farbe.
                        If IsDBNull(rdr("HexFarbe")) = False Then
                            If InStr(rdr("HexFarbe"), "#") = 0 Then
                                lstBuchung.Add("#404040")
                            Else
                                lstBuchung.Add(rdr("HexFarbe"))
                            End If
                        Else
                            lstBuchung.Add(Colors.GetHexFromLong(rdr("Farbe")))
                        End If '5 HexFarbe
                        lstBuchung.Add(rdr("DBObjectID"))  '6 DBObjectID
                        lstBuchung.Add(0)   '7 NA
                        If IsDBNull(rdr("Beschreibung")) Then
                            lstBuchung.Add("")   '8 Beschreibung
                        Else
                            lstBuchung.Add(rdr("Beschreibung"))   '8 Beschreibung
                        End If
                        If IsDBNull(rdr("Beschreibung2")) Then
                            lstBuchung.Add("")   '9 Beschreibung2
                        Else
                            lstBuchung.Add(rdr("Beschreibung2"))   '9 Beschreibung2
                        End If

                        ' When DS_PK repeats, the first row read is kept and later rows are
                        ' ignored.
                        If DicBuchungen.TryGetValue(rdr("DS_PK"), Nothing) = False Then
                            DicBuchungen.Add(rdr("DS_PK"), lstBuchung)
                        End If
                    End While
                End Using
            End Using
        End Using

    End Sub

End Class
