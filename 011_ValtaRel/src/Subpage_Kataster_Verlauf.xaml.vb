' Shows the generation history of the currently selected object: each time the page becomes
' visible it reloads the history, so the view is rebuilt on every show. LoadVerlauf reads the
' object's control records for the active year, newest generation first, and groups consecutive
' rows by generation. Each group becomes a bordered, expanded Expander with an inspector and
' control-type line followed by one TextBlock per detail field, built by CreateDetailObject. The
' object IDs come from the active main page's entry in DicMainPages, and the server credentials,
' year and client ID come from shared globals. If no rows match, a "no generation data" element is
' shown instead.
Imports System.Data.SqlClient
Imports cyneren.base

Public Class SubPage_Kataster_Verlauf

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the transition to visible triggers a load; hiding the page does nothing.
        If CBool(e.NewValue) Then
            LoadVerlauf()
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Mod_LockScreen.SwitchLockScreen("Generationsverlauf", NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Renders one detail value. Boolean-like captions (true/false/wahr/falsch, any case) become a
    ''' coloured symbol glyph followed by the title, green for true and red for false. Anything else
    ''' becomes "Title: Caption" with all colons removed from both parts, e.g. Title "Tiefe:" and
    ''' Caption "1,2" give "Tiefe: 1,2".
    ''' </summary>
    Private Function CreateDetailObject(Title As String, Caption As String) As TextBlock
        Dim TbOut As New TextBlock With {.Margin = New Thickness(15, 0, 0, 0)}
        Dim strCaption As String = CStr(Nz(Caption, ""))
        Select Case strCaption.ToLower
            Case "false", "true", "falsch", "wahr"
                If strCaption.ToLower = "true" Or strCaption.ToLower = "wahr" Then
                    TbOut.Inlines.Add(New Run("P"))
                    TbOut.Inlines.FirstInline.FontSize = 11
                    TbOut.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    TbOut.Inlines.FirstInline.FontFamily = New FontFamily("Wingdings 2")
                    TbOut.Inlines.FirstInline.Foreground = clsThememanager.Default_Green
                    TbOut.Inlines.Add(New Run(" " & Title))
                    TbOut.Inlines.LastInline.FontSize = 11
                    TbOut.Inlines.LastInline.Foreground = clsThememanager.Default_SlateGray
                Else
                    TbOut.Inlines.Add(New Run("Î"))
                    TbOut.Inlines.FirstInline.FontSize = 11
                    TbOut.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                    TbOut.Inlines.FirstInline.FontFamily = New FontFamily("Wingdings 2")
                    TbOut.Inlines.FirstInline.Foreground = clsThememanager.Default_Red
                    TbOut.Inlines.Add(New Run(" " & Title))
                    TbOut.Inlines.LastInline.FontSize = 11
                    TbOut.Inlines.LastInline.Foreground = clsThememanager.Default_SlateGray
                End If
            Case Else
                ' Builds a fresh TextBlock instead of reusing TbOut, so it repeats the 15-pixel
                ' left margin. The text uses the raw Caption rather than strCaption.
                TbOut = New TextBlock With {.Text = Replace(Title, ":", "") & ": " & Replace(Caption, ":", ""), .Foreground = clsThememanager.Default_SlateGray, .TextWrapping = TextWrapping.Wrap, .FontSize = 11, .Margin = New Thickness(15, 0, 0, 0)}
        End Select
        Return TbOut
    End Function

    ''' <summary>
    ''' Async Sub with no awaits, so the whole load runs synchronously on the UI thread.
    ''' </summary>
    Private Async Sub LoadVerlauf()
        Dim lngObjectID As Long
        Dim lngObjectKatasterID As Long
        Dim strKatasterShortName As String = ""
        ' If the active main page entry cannot be read, the method returns before the panel is
        ' cleared, so the previous history stays on screen.
        Try
            lngObjectID = DicMainPages(lngActDBObjectID).GetActObjectID
            lngObjectKatasterID = DicMainPages(lngActDBObjectID).ActObjectKatasterID
            strKatasterShortName = DicMainPages(lngActDBObjectID).strActKatasterShortName
        Catch ex As Exception
            Exit Sub
        End Try

        Dim intRowCount As Integer
        Dim lngActKatalog As Long
        Dim datLastRun As Date
        ' The objLast and datLastRun variables always hold values from the most recently read row.
        ' When a group is flushed, they therefore describe that group's last row.
        Dim objLastKontrollArt As Object = 0
        Dim objLastKontrolleur As Object = ""
        Dim strLastKontrollart As String = ""
        Try
            With SP_Verlauf
                ' Cleared on every load so that repeated visibility changes do not stack duplicate
                ' groups.
                .Children.Clear()
            End With
            Dim TbColl As New List(Of TextBlock)
            ' Generation 1 is excluded, and rows are ordered by generation descending so that rows
            ' of one generation arrive together and the newest group is built first. Field
            ' captions are LEFT joined, so a field without a caption still yields a row.
            Dim Sql As String = "SELECT tblObject.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID, tblObjectKontrolle.Generation, tblObjectServerKontrollField.LabelCaption, tblObjectKontrollDetail.Value, tblObjectKontrolle.KontrollDatum, tblObjectKontrolle.ObjectKontrollArtID, vw_Personaldaten.NameVorname
            FROM tblObjectKontrollRelation INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID INNER JOIN vw_Personaldaten ON tblObjectKontrolle.PersNr = vw_Personaldaten.PersNr LEFT OUTER JOIN tblObjectServerKontrollField ON vw_Personaldaten.ClientID = tblObjectServerKontrollField.ClientID AND tblObjectKontrollDetail.ObjectKontrollFieldID = tblObjectServerKontrollField.ObjectKontrollFieldID
            WHERE (tblObject.ObjectKatasterID = @ObjectKatasterID) AND (tblObject.deleteUserID = 0) AND (tblObject.ObjectID = @ObjectID) AND (tblObjectKontrolle.Generation > 1) AND (vw_Personaldaten.Year = @Year)
            ORDER BY tblObjectKontrolle.Generation DESC"
            Using MyConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using MyCommand As New SqlCommand(Sql, MyConnection)
                    MyCommand.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKatasterID)
                    MyCommand.Parameters.AddWithValue("@ObjectID", lngObjectID)
                    MyCommand.Parameters.AddWithValue("@Year", lngActYear)
                    Using MyReader As SqlDataReader = MyCommand.ExecuteReader
                        Do While MyReader.Read

                            ' Seeding lngActKatalog with the first row's generation stops that row
                            ' from triggering a flush of the still-empty collection.
                            If intRowCount = 0 Then
                                lngActKatalog = MyReader.GetValue(2)
                                datLastRun = MyReader.GetValue(5)
                            End If

                            ' A change of generation closes the previous group. For example, with
                            ' generations 3, 3, 2 the third row flushes a "Generation 3" block
                            ' holding rows one and two, headed by row two's date and inspector.
                            If lngActKatalog <> MyReader.GetValue(2) Then

                                Dim BrGen As New Border With {.Background = clsThememanager.White,
                                     .BorderThickness = New Thickness(1),
                                     .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                     .CornerRadius = New CornerRadius(2.5),
                                     .Margin = New Thickness(5)}
                                Dim ExpGen As New Expander With {.Header = "Generation " & lngActKatalog & " (" & datLastRun & ")",
                                        .IsExpanded = True,
                                        .Margin = New Thickness(5)}
                                With ExpGen
                                    .Style = FindResource("StatusGroupExpander")
                                End With

                                Dim GrpStack As New StackPanel With {.Orientation = Orientation.Vertical}

                                ' The control type is resolved through the same open connection,
                                ' so the lookup happens while the reader is still active.
                                Dim strKontrollart As String = cyneren.base.Kataster.GetKontrollart(strKatasterShortName, lngActClientID, objLastKontrollArt, MyConnection)

                                Dim InfoKontrolle As New TextBlock With {.Text = "Kontrolleur: " & objLastKontrolleur & " | " & "Kontrollart: " & strKontrollart,
                                     .FontSize = 11,
                                     .Foreground = clsThememanager.Default_SlateGray,
                                     .Margin = New Thickness(15, 0, 5, 5)}
                                GrpStack.Children.Add(InfoKontrolle)

                                For l = 0 To TbColl.Count - 1
                                    GrpStack.Children.Add(TbColl.Item(l))
                                Next

                                ExpGen.Content = GrpStack
                                BrGen.Child = ExpGen
                                SP_Verlauf.Children.Add(BrGen)

                                ' Emptied only after the group is added, so the current row below
                                ' starts the new group.
                                TbColl.Clear()
                            End If
                            ' Added after any flush, so every row lands in the group of its own
                            ' generation.
                            TbColl.Add(CreateDetailObject(Nz(MyReader.GetValue(3), "?"), MyReader.GetValue(4)))

                            lngActKatalog = MyReader.GetValue(2)
                            datLastRun = MyReader.GetValue(5)
                            objLastKontrollArt = Nz(MyReader.GetValue(6), 0)
                            objLastKontrolleur = MyReader.GetValue(7)
                            intRowCount += 1

                        Loop
                        ' The last group's control type is resolved here, while the connection is
                        ' still open, because the final flush below runs after the Using blocks
                        ' have disposed it.
                        If intRowCount > 0 Then
                            strLastKontrollart = cyneren.base.Kataster.GetKontrollart(strKatasterShortName, lngActClientID, objLastKontrollArt, MyConnection)
                        End If
                    End Using
                End Using
            End Using

            ' Flushes the last group, which the loop never closes because no later generation
            ' follows it. TbColl is empty only when no row was read.
            If TbColl.Count > 0 Then
                Dim BrGen As New Border With {.Background = clsThememanager.White,
                                 .BorderThickness = New Thickness(1),
                                 .BorderBrush = clsThememanager.BorderLine_GrayLight,
                                 .CornerRadius = New CornerRadius(2.5),
                                 .Margin = New Thickness(5)}
                Dim ExpGen As New Expander With {.Header = "Generation " & lngActKatalog & " (" & datLastRun & ")",
                                        .IsExpanded = True,
                                        .Margin = New Thickness(5)}
                With ExpGen
                    .Style = FindResource("StatusGroupExpander")
                End With
                Dim GrpStack As New StackPanel With {.Orientation = Orientation.Vertical}
                Dim InfoKontrolle As New TextBlock With {.Text = "Kontrolleur: " & objLastKontrolleur & " | " & "Kontrollart: " & strLastKontrollart,
                     .FontSize = 11,
                     .Foreground = clsThememanager.Default_SlateGray,
                     .Margin = New Thickness(15, 0, 5, 5)}
                GrpStack.Children.Add(InfoKontrolle)
                For l = 0 To TbColl.Count - 1
                    GrpStack.Children.Add(TbColl.Item(l))
                Next
                ExpGen.Content = GrpStack
                BrGen.Child = ExpGen
                SP_Verlauf.Children.Add(BrGen)
                ' Groups stack from the top, while the placeholder below is centred vertically.
                SP_Verlauf.VerticalAlignment = VerticalAlignment.Top
            Else
                Dim uc As New UC_ElementNotAssigned With {.UC_Title = "Keine Generationsdaten gefunden",
                                                           .UC_SubTitle = "Zu diesem Objekt wurden keine Generationsdaten gefunden."}
                SP_Verlauf.Children.Add(uc)
                SP_Verlauf.VerticalAlignment = VerticalAlignment.Center
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
