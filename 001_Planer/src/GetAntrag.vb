''' <summary>
''' Keeps the rows returned by the stored procedure Planer_GetAntraege and shows them as
''' CustomListEntry2 items in PanelAntrag. fillAntraege must run first: it reads every row into a
''' list of column values. drawAntraege then rebuilds the panel from that list, filters the rows by
''' grid mode, and sizes the panel and its entries to the BorderRight area.
''' </summary>
Module getAntrag
    ''' <summary>
    ''' One ArrayList per result row, with columns in result order; drawAntraege reads indexes 0 to
    ''' 5.
    ''' </summary>
    Dim arrayAntraege As New ArrayList

    Public Sub fillAntraege()
        Dim strSQl As String
        ' In column-group mode, globKolID is passed as a third argument with its single quotes
        ' doubled.
        If boolKolonneOnly Or boolAntragKolonne Then
            strSQl = "EXEC Planer_GetAntraege '" & intPARClient & "','" & intShownYear & "','" & Replace(globKolID, "'", "''") & "'"
        Else
            strSQl = "EXEC Planer_GetAntraege '" & intPARClient & "','" & intShownYear & "'"
        End If
        ' Filled into a new list that replaces arrayAntraege at the end, so a reload thread and the
        ' UI thread loading at once cannot add the rows twice. Errors are swallowed.
        Dim arrayNeu As New ArrayList
        Try
            Dim Index As Integer = 0
            Using conn_SQL = MakeNewConnection()
                conn_SQL.Open()
                ' The connection is already open, so GetSQLDataReader leaves it with this Using
                ' block. If the reader is Nothing, HasRows throws, the error is ignored, and the
                ' list ends up empty.
                Using datareaderSQL = GetSQLDataReader(strSQl, conn_SQL)
                    If datareaderSQL.HasRows Then
                        Do While datareaderSQL.Read
                            Dim subArray As New ArrayList
                            For subIndex As Int16 = 0 To datareaderSQL.FieldCount - 1
                                subArray.Add(datareaderSQL.GetValue(subIndex))
                            Next
                            arrayNeu.Add(subArray)
                        Loop
                    End If
                End Using
            End Using

        Catch ex As Exception

        End Try
        arrayAntraege = arrayNeu
    End Sub

    Public Sub drawAntraege()
        PanelAntrag.Visible = False
        ' Disposing a control removes it from PanelAntrag, so the count drops each time and the
        ' loop ends.
        Do While PanelAntrag.Controls.Count > 0
            PanelAntrag.Controls(0).Dispose()
        Loop
        PanelAntrag.Controls.Clear()
        Dim entryAntrag As CustomListEntry2
        For Each Antrag As ArrayList In arrayAntraege
            ' And binds tighter than Or, so mode 0 shows every row, and mode 8 shows only rows
            ' whose column 3 equals strPARPersNr.
            If intPARGridMode = 0 Or intPARGridMode = 8 And Antrag(3) = strPARPersNr Then
                entryAntrag = New CustomListEntry2
                entryAntrag.lblName.Text = Antrag(0)
                entryAntrag.lblCount.Text = Antrag(1)
                entryAntrag.lblDate.Text = Antrag(2)
                entryAntrag.lblName.Tag = Antrag(3)
                entryAntrag.lblDate.Tag = Antrag(4)
                entryAntrag.Tag = Antrag(5)
                AddHandler entryAntrag.lblCount.Click, AddressOf Click_Antrag
                AddHandler entryAntrag.lblDate.Click, AddressOf Click_Antrag
                AddHandler entryAntrag.lblName.Click, AddressOf Click_Antrag
                PanelAntrag.Controls.Add(entryAntrag)
            End If

        Next
        ' The panel takes 90% of BorderRight's width and 83% of its height. Example: with a width
        ' of 200, the panel is 180 wide at x 10, and each entry is 162 wide.
        PanelAntrag.Size = New Size(BorderRight.Width * 0.9, BorderRight.Height * 0.83)
        PanelAntrag.Location = New Point(BorderRight.Width * 0.05, BorderRight.Height * 0.09)
        For Each Antrag As CustomListEntry2 In PanelAntrag.Controls
            Antrag.Width = PanelAntrag.Width - 18
            Antrag.lblName.Font = fontUnscaledStandard
            Antrag.lblDate.Font = fontUnscaledStandard
            Antrag.lblCount.Font = fontUnscaledStandard

            ' Names wider than their label get a 60-pixel entry with room for a second line; other
            ' entries are 40 pixels high.
            If TextRenderer.MeasureText(Antrag.lblName.Text, fontUnscaledStandard).Width > Antrag.lblName.Width Then
                Antrag.Height = 60
            Else
                Antrag.Height = 40
            End If

        Next
        PanelAntrag.Visible = True
    End Sub

End Module
