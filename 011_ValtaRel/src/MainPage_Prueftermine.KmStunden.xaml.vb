' Builds the service panel of the Prüftermine page from one SQL batch: for each returned row, one
' card goes into the kilometre list and another into the operating-hours list. Each card shows a
' gauge, an inspection type, the plate and description, and the remaining distance or hours, plus
' red overdue or yellow missing-data notices. An optional operating-branch filter comes from the
' checked dropdown item and is sent as a parameter. Visible-card counts decide whether the two
' no-data placeholders appear and are written into the Service tab header. ChangeStatus_Click
' forwards a clicked element's Tag to ChangeStatus.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports cyneren.base


Partial Public Class MainPage_Prueftermine
#Region "KM_Std"

	''' <summary>
	''' Declared Async Sub, so callers cannot await it, and any exception inside the Try is shown in
	''' a message box rather than passed on. Both panels are cleared first, so each call rebuilds
	''' the lists from scratch.
	''' </summary>
	Public Async Sub LoadElements_KM()
		' Counts kilometre cards that end up visible, and later drives the KM placeholder and the
		' header total.
		Dim intValuNotOKCount As Integer
		Dim intValueOKCount As Integer
		' Same role as the KM counter, but for the operating-hours list.
		Dim intValuNotOKCount_Std As Integer


		SP_Elements_KM.Children.Clear()
		SP_Elements_Std.Children.Clear()

		' -1 means no branch filter; it is later sent as DBNull.
		Dim lngBetriebsID As Long = -1

		Try

			Using Conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

				' Wenn Betriebsbereiche vorgegeben sind
				If DDB_BetriebszweigService.Visibility = Visibility.Visible Then

					' The loop does not stop at a match, so when several items are checked the
					' last checked one wins.
					For i As Integer = 0 To DDB_BetriebszweigService.Items.Count - 1

						If DDB_BetriebszweigService.Items(i).ischecked Then
							' The tag must look like "x|id". The second part is converted to Long
							' implicitly, so a tag without "|" throws an index error, which lands
							' in the outer Catch.
							lngBetriebsID = Split(CStr(DDB_BetriebszweigService.Items(i).tag), "|")(1)
						End If

					Next i

				End If


				' The temp table is created empty with the column layout of the table type via
				' SELECT INTO from the unfilled variable. The procedure runs between creation and
				' the final SELECT. Rows come back with data-missing rows first, then by remaining
				' km, remaining hours and plate.
				strSQL = "DECLARE @equipWithoutMaintDataResultType AS dbo.tblt_Prueftermine_getUnresolvedMaintenenceEntriesResult;
                IF OBJECT_ID('tempdb..#Prueftermine_getUnresolvedMaintenenceEntriesResults') IS NOT NULL DROP TABLE #Prueftermine_getUnresolvedMaintenenceEntriesResults;
                SELECT 	* INTO #Prueftermine_getUnresolvedMaintenenceEntriesResults FROM @equipWithoutMaintDataResultType;
                EXEC Prueftermine_getUnresolvedMaintenenceEntries @intClientID = @ClientID, @intBetriebsID = @BetriebsID;
                SELECT * FROM #Prueftermine_getUnresolvedMaintenenceEntriesResults ORDER BY	dataMissing desc, KMBisTermin,BetrStdBisTermin, Kennzeichen"

				' Created outside the Using header; the following Using cmd still disposes it when
				' the block ends.
				Dim cmd As New SqlCommand(strSQL, Conn)

				Using cmd
					cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

					' With no branch chosen, the procedure receives NULL for @intBetriebsID
					' instead of -1.
					If lngBetriebsID = -1 Then
						cmd.Parameters.AddWithValue("@BetriebsID", DBNull.Value)
					Else
						cmd.Parameters.AddWithValue("@BetriebsID", lngBetriebsID)
					End If

					Using readerMaint As SqlDataReader = Await cmd.ExecuteReaderAsync()

						Do While Await readerMaint.ReadAsync()

							' CBool on a DBNull value throws, which ends the whole load via the
							' Catch.
							Dim blnDataMissing As Boolean = CBool(readerMaint.Item("dataMissing"))
							'#########################################################################################
							' Sekundenzu KM
							'#########################################################################################
							Dim lngKMtoService As Long = Nz(readerMaint.Item("KMBisTermin"), 0)
							' Starts as the current reading and has the remaining km added below,
							' giving the gauge's upper bound. Example: current 48,000 and 2,000
							' remaining give a range of 0–50,000 with value 48,000.
							Dim lngTotalKMtoNextService As Long = Nz(readerMaint.Item("aktKMStand"), 0)
							Dim lngAktKM As Long = Nz(readerMaint.Item("aktKMStand"), 0)

							lngTotalKMtoNextService += lngKMtoService

							' Zero remaining km is treated as "no km-based date", so no KM card is
							' made for the row. A null value falls back to 0 and is skipped the
							' same way.
							If Not lngKMtoService = 0 Then

								Dim brdKM As New Border With {
								.Background = clsThememanager.White,
								.CornerRadius = New CornerRadius(2.5),
								.BorderBrush = clsThememanager.BorderLine_GrayLight,
								.BorderThickness = New Thickness(1),
								.Margin = New Thickness(0, 2.5, 0, 2.5)
							}

								Dim spBase As New StackPanel With {
								.Orientation = Orientation.Horizontal,
								.Margin = New Thickness(2.5)
							}

								Dim spLeft As New StackPanel With {
								.Orientation = Orientation.Vertical,
								.VerticalAlignment = VerticalAlignment.Center
							}


								' When the service is overdue (remaining negative), the upper
								' bound drops below the value. For example, 48,000 with -300 gives
								' To = 47,700.
								Dim gaugeKM As New LiveCharts.Wpf.Gauge With {
									.From = 0,
									.To = lngTotalKMtoNextService,
									.Value = lngAktKM,
									.FromColor = clsThememanager.Color_Default_Green,
									.ToColor = clsThememanager.Color_Default_Red,
									.Height = 35,
									.Width = 35,
									.Margin = New Thickness(5, 0, 10, 0),
									.Uses360Mode = True,
									.Foreground = clsThememanager.Default_Transparent
}

								' The same PrüfTerminID is read here with CLng and stored later as
								' the card's Tag.
								Dim tbPrüfart As New TextBlock With {
								.Text = GetPrüfart(CLng(readerMaint.Item("PrüfTerminID"))),
								.Foreground = clsThememanager.Default_Black,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 13
							}

								' Missing plate or description falls back to Nothing, which &
								' turns into empty text, leaving e.g. " ()".
								Dim tbKZBesch As New TextBlock With {
								.Text = Nz(readerMaint.Item("Kennzeichen"), Nothing) & " (" & Nz(readerMaint.Item("Fahrzeugbeschreibung"), Nothing) & ")",
								.Foreground = clsThememanager.Default_SlateGray,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 11
							}

								Dim tbKMLeft As New TextBlock With {
								.Text = "Nächster Service in " & lngKMtoService.ToString("N0") & " km",
								.Foreground = clsThememanager.Default_SlateGray,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 11
							}

								' The 500 threshold also catches negative values, so overdue cards
								' get red text as well, even though that text is hidden below.
								If lngKMtoService < 500 Then tbKMLeft.Foreground = clsThememanager.Default_Red

								spLeft.Children.Add(tbPrüfart)
								spLeft.Children.Add(tbKZBesch)
								spLeft.Children.Add(tbKMLeft)


								spBase.Children.Add(gaugeKM)
								spBase.Children.Add(spLeft)

								brdKM.Child = spBase

								' The row's PrüfterminID is kept on the border for the shared
								' mouse handlers attached next.
								brdKM.Tag = readerMaint.Item("PrüfterminID")

								AddHandler brdKM.MouseDown, AddressOf JumpToID_MouseDown
								AddHandler brdKM.MouseEnter, AddressOf Brd_MouseEnter
								AddHandler brdKM.MouseLeave, AddressOf Brd_MouseLeave

								'####################################################################
								If lngKMtoService < 0 Then
									Dim spAddInfo As New StackPanel With {
								.Orientation = Orientation.Horizontal
							}
									spAddInfo.Children.Add(New Image With {
									.Height = 11,
									.Width = 11,
									.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_red_16px.png"))
								})

									spAddInfo.Children.Add(New TextBlock With {
									.Text = "Service um " & (lngKMtoService * -1).ToString("N0") & " km überschritten!",
									.Margin = New Thickness(5, 0, 0, 0),
									.FontWeight = FontWeights.SemiBold,
									.Foreground = clsThememanager.Default_Red,
									.FontSize = 11
								})

									spLeft.Children.Add(spAddInfo)

									' Hidden rather than Collapsed, so the replaced line still
									' takes up its space in the card layout.
									tbKMLeft.Visibility = Visibility.Hidden

								End If
								'####################################################################

								If blnDataMissing Then
									Dim spAddInfo As New StackPanel With {
								.Orientation = Orientation.Horizontal
							}
									spAddInfo.Children.Add(New Image With {
									.Height = 11,
									.Width = 11,
									.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"))
								})

									spAddInfo.Children.Add(New TextBlock With {
									.Text = "Fehlende Wartungsdaten (Tankliste)",
									.Margin = New Thickness(5, 0, 0, 0),
									.FontWeight = FontWeights.SemiBold,
									.Foreground = clsThememanager.Default_SlateGray,
									.FontSize = 11
								})

									spLeft.Children.Add(spAddInfo)

									tbKMLeft.Visibility = Visibility.Hidden

									' Marks the inner panel of data-missing cards with the text
									' "Warning".
									spBase.Tag = "Warning"

									' Cards with missing maintenance data are shown and counted
									' only while the checkbox is ticked. Otherwise they are added
									' collapsed and left out of the count, so the placeholder can
									' appear even though collapsed cards exist.
									If chkNoMaintenenceEntries.IsChecked Then
										brdKM.Visibility = Visibility.Visible
										intValuNotOKCount += 1
									Else
										brdKM.Visibility = Visibility.Collapsed
									End If

								Else
									' Every card with complete data is counted.
									intValuNotOKCount += 1
									intValueOKCount += 1
								End If

								' The card is added even when collapsed, so the panel's child
								' count can exceed the visible count.
								SP_Elements_KM.Children.Add(brdKM)

							End If

							'#########################################################################################
							' Sekundenzu Betrieb
							'#########################################################################################
							Dim lngStdtoService As Long = Nz(readerMaint.Item("BetrStdBisTermin"), 0)
							' Operating-hours section mirroring the KM block, using
							' BetrStdBisTermin and aktBetrStand. A row can produce a KM card, an
							' hours card, both, or neither.
							Dim lngTotalStdtoNextService As Long = Nz(readerMaint.Item("aktBetrStand"), 0)
							Dim lngAktStd As Long = Nz(readerMaint.Item("aktBetrStand"), 0)
							lngTotalStdtoNextService += lngStdtoService

							' Zero remaining hours means no hours card for this row.
							If Not lngStdtoService = 0 Then

								Dim brdStd As New Border With {
								.Background = clsThememanager.White,
								.CornerRadius = New CornerRadius(2.5),
								.BorderBrush = clsThememanager.BorderLine_GrayLight,
								.BorderThickness = New Thickness(1),
								.Margin = New Thickness(0, 2.5, 0, 2.5)
							}

								Dim spBase As New StackPanel With {
								.Orientation = Orientation.Horizontal,
								.Margin = New Thickness(2.5)
							}

								Dim spLeft As New StackPanel With {
								.Orientation = Orientation.Vertical,
								.VerticalAlignment = VerticalAlignment.Center
							}


								Dim gaugeStd As New LiveCharts.Wpf.Gauge With {
									.From = 0,
									.To = lngTotalStdtoNextService,
									.Value = lngAktStd,
									.FromColor = clsThememanager.Color_Default_Green,
									.ToColor = clsThememanager.Color_Default_Red,
									.Height = 35,
									.Width = 35,
									.Margin = New Thickness(5, 0, 10, 0),
									.Uses360Mode = True,
									.Foreground = clsThememanager.Default_Transparent
								}

								Dim tbPrüfart As New TextBlock With {
								.Text = GetPrüfart(CLng(readerMaint.Item("PrüfTerminID"))),
								.Foreground = clsThememanager.Default_Black,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 13
							}

								Dim tbKZBesch As New TextBlock With {
								.Text = Nz(readerMaint.Item("Kennzeichen"), Nothing) & " (" & Nz(readerMaint.Item("Fahrzeugbeschreibung"), Nothing) & ")",
								.Foreground = clsThememanager.Default_SlateGray,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 11
							}

								Dim tbLeftStd As New TextBlock With {
								.Text = "Nächster Service in " & lngStdtoService.ToString("N0") & " Betriebsstunden",
								.Foreground = clsThememanager.Default_SlateGray,
								.FontWeight = FontWeights.SemiBold,
								.FontSize = 11
							}

								' The same 500 threshold is applied to hours as to kilometres.
								If lngStdtoService < 500 Then tbLeftStd.Foreground = clsThememanager.Default_Red

								spLeft.Children.Add(tbPrüfart)
								spLeft.Children.Add(tbKZBesch)
								spLeft.Children.Add(tbLeftStd)

								spBase.Children.Add(gaugeStd)
								spBase.Children.Add(spLeft)

								brdStd.Child = spBase

								brdStd.Tag = readerMaint.Item("PrüfterminID")
								AddHandler brdStd.MouseDown, AddressOf JumpToID_MouseDown
								AddHandler brdStd.MouseEnter, AddressOf Brd_MouseEnter
								AddHandler brdStd.MouseLeave, AddressOf Brd_MouseLeave

								'####################################################################
								If lngStdtoService < 0 Then
									Dim spAddInfo As New StackPanel With {
								.Orientation = Orientation.Horizontal
							}
									spAddInfo.Children.Add(New Image With {
									.Height = 11,
									.Width = 11,
									.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_red_16px.png"))
								})

									spAddInfo.Children.Add(New TextBlock With {
									.Text = "Service um " & (lngStdtoService * -1).ToString("N0") & " Betriebsstunden überschritten!",
									.Margin = New Thickness(5, 0, 0, 0),
									.FontWeight = FontWeights.SemiBold,
									.Foreground = clsThememanager.Default_Red,
									.FontSize = 11
								})

									spLeft.Children.Add(spAddInfo)

									tbLeftStd.Visibility = Visibility.Hidden

								End If
								'####################################################################

								If blnDataMissing Then
									Dim spAddInfo As New StackPanel With {
								.Orientation = Orientation.Horizontal
							}
									spAddInfo.Children.Add(New Image With {
									.Height = 11,
									.Width = 11,
									.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_16px.png"))
								})

									spAddInfo.Children.Add(New TextBlock With {
									.Text = "Fehlende Wartungsdaten (Tankliste)",
									.Margin = New Thickness(5, 0, 0, 0),
									.FontWeight = FontWeights.SemiBold,
									.Foreground = clsThememanager.Default_SlateGray,
									.FontSize = 11
								})

									spLeft.Children.Add(spAddInfo)

									tbLeftStd.Visibility = Visibility.Hidden

									spBase.Tag = "Warning"

									' Same checkbox rule as for KM: data-missing hour cards count
									' only when shown.
									If chkNoMaintenenceEntries.IsChecked Then
										intValuNotOKCount_Std += 1
										brdStd.Visibility = Visibility.Visible
									Else
										brdStd.Visibility = Visibility.Collapsed
									End If

								Else
									intValuNotOKCount_Std += 1
									intValueOKCount += 1
								End If

								SP_Elements_Std.Children.Add(brdStd)

							End If


						Loop

					End Using

				End Using

			End Using

		Catch ex As Exception
			' After an error the method still goes on to set the placeholders and header, using
			' whatever was counted before the failure. The panels may then be only partly filled.
			MsgBox(ex.Message)
		End Try

		' The placeholder depends on counted cards, not on panel children, so a list holding only
		' collapsed cards still shows it.
		If intValuNotOKCount = 0 Then
			UC_NoData_KM.Visibility = Visibility.Visible
		Else
			UC_NoData_KM.Visibility = Visibility.Hidden
		End If

		If intValuNotOKCount_Std = 0 Then
			UC_NoData_Std.Visibility = Visibility.Visible
		Else
			UC_NoData_Std.Visibility = Visibility.Hidden
		End If


		' Header example: 3 visible KM cards and 2 visible hour cards give "Service (5)".
		mti_Service.Header.uc_Title = "Service (" & intValuNotOKCount + intValuNotOKCount_Std & ")"

	End Sub

	''' <summary>
	''' The sender's Tag is read late-bound and converted with CStr. There is no Await, so
	''' ChangeStatus runs synchronously on the click.
	''' </summary>
	Private Async Sub ChangeStatus_Click(sender As Object, e As RoutedEventArgs)
		ChangeStatus(CStr(sender.tag))
	End Sub


#End Region

End Class
