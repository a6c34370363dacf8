' Shows the e-mail recipients for the customer open on the active main page. Two fields read the
' customer number from DicMainPages when the page is constructed. On initialization, LoadElements
' queries the contacts joined to that customer for the active client and builds one
' UC_ElementAssigned card per row. Each card carries two checkboxes, "Rechnungsstellung" and
' "Statuswechsel". Contacts without an address get a red badge and a warning instead of the
' checkboxes. The save and abort handlers make the same lock-screen call.
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports Syncfusion.Windows.Tools.Controls
Imports ValtaRel.clsFUEMessage
Imports Esri.ArcGISRuntime.Mapping
Imports ValtaRel.clsVariables
Imports ValtaRel.clsThememanager
Imports cyneren.base
Imports ControlzEx.Native

Public Class SubPage_Auftragsmanager_MailEmpfaenger

    ''' <summary>
    ''' Field initializers run once at construction, so both values come from the main page selected
    ''' by lngActDBObjectID at that time; a later change of lngActDBObjectID does not affect an
    ''' existing instance.
    ''' </summary>
    Dim lngID As Long = DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid
    Dim lngKundennummer As Long = DicMainPages(lngActDBObjectID).lngactKundennummer

    ''' <summary>
    ''' The card list is built once, when the page initializes.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub
    Private Sub LoadElements()
        ' Clearing first means a repeated call rebuilds the list rather than appending duplicate
        ' cards.
        SP_Elements.Children.Clear()
        Dim Query As String = "SELECT *
        FROM tblLieferantenAnsprech INNER JOIN tblKunden ON tblLieferantenAnsprech.KundenID = tblKunden.Kundennummer
        WHERE (((tblKunden.ClientID)=@ClientID) AND ((tblKunden.Kundennummer)=@Kundennummer))"
        Using conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(Query, conn)
                ' Both parameters restrict the join to the active client's customer, so every row
                ' shares one Kundennummer.
                cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                cmd.Parameters.AddWithValue("@Kundennummer", lngKundennummer)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim Kundenname As String = reader.Item("Name")
                        ' Every row sets the same customer name. If the query returns no rows, the
                        ' title keeps whatever text it had before.
                        TeBloTitle.Text = "Mail-Empfänger (" & Kundenname & ")"

                        ' Nz gives Nothing for a missing contact name and "" for a missing
                        ' address. Len then returns 0 for either a missing or an empty address.
                        Dim strAnsprechpartner As String = Functions.Nz(reader.Item("AnsprechPartner"), Nothing)
                        Dim strMail As String = Functions.Nz(reader.Item("AnsprechMail"), "")
                        Dim col As SolidColorBrush = Default_SlateGray
                        ' The right-hand badge is red when the address is empty and slate gray
                        ' otherwise.
                        If Len(strMail) = 0 Then col = Default_Red

                        Dim BoEleActive2 As New UC_ElementAssigned With {.UC_Title = strAnsprechpartner,
                                                                           .UC_SubBorderRightText = strMail,
                                                                           .UC_SubBorderRightVisible = Visibility.Visible,
                                                                           .UC_SubBorderRightBackcolor = col,
                                                                           .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                           .UC_ShowMouseOverEffect = True,
                                                                           .UC_IsBorderVisibility = Visibility.Collapsed}
                        Dim GrInnerObjecte = BoEleActive2.GrObjects

                        Dim StPaCheckboxes As New StackPanel With {.Margin = New Thickness(5),
                                                                   .Orientation = Orientation.Horizontal}

                        ' Without an address, the card shows a warning and hides both the badge
                        ' and GrObjects. The checkboxes added below still exist but stay
                        ' invisible, and the hover effect is switched off.
                        If Len(strMail) = 0 Then
                            BoEleActive2.TeBloSubTitle2.Text = "Es wurde keine Mailadresse hinterlegt!"
                            BoEleActive2.UC_SubBorderRightVisible = Visibility.Collapsed
                            GrInnerObjecte.Visibility = Visibility.Collapsed
                            BoEleActive2.UC_ShowMouseOverEffect = False
                        End If

                        Dim newText As New TextBlock With {
                            .Text = "Rechnungsstellung",
                            .FontSize = 11,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = Default_SlateGray
                        }

                        Dim newChbRechnung As New CheckBox With {
                            .Content = newText,
                            .Margin = New Thickness(0, 0, 0, 0)
                        }

                        Dim newTextStatus As New TextBlock With {
                            .Text = "Statuswechsel",
                            .FontSize = 11,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = Default_SlateGray
                        }

                        Dim newChbStatus As New CheckBox With {
                            .Content = newTextStatus,
                            .Margin = New Thickness(15, 0, 0, 0)
                        }

                        ' The two checkboxes sit side by side. The 15-unit left margin on the
                        ' second one separates them.
                        StPaCheckboxes.Children.Add(newChbRechnung)
                        StPaCheckboxes.Children.Add(newChbStatus)

                        GrInnerObjecte.Children.Add(StPaCheckboxes)

                        SP_Elements.Children.Add(BoEleActive2)
                    Loop
                End Using
            End Using
        End Using

        ' The count is 0 only when the reader returned no rows, for example a customer with no
        ' contacts. In that case the UC_NoData placeholder replaces the empty list.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Passes the module and the current page's navigation source with False, exactly as Abort
    ''' does.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Mod_LockScreen.SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Mod_LockScreen.SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
End Class
