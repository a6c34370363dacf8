' Fills a warning list when the page initializes. It adds an entry for every non-deleted person of
' the active client and year who has no row in tblRahmenzeitTypPersNr. The RIGHT JOIN with the
' HAVING test on a Null PersNr keeps only those people, and each name becomes a clickable
' UC_ElementAssigned in SP_Elements. Clicking an entry calls SwitchLockScreen with False and then
' MakeFunction with 130.
Imports System.Data.SqlClient
Imports System.Windows
Imports cyneren.base
Imports PageBuchen = ValtaRel.PageBuchen

Public Class SubPage_PlanerWarnings
	Private Sub Page_Initialized(sender As Object, e As EventArgs)
		LoadElements()
	End Sub

	Private Sub LoadElements()
		' Clearing first makes a repeated call rebuild the list instead of appending duplicates.
		SP_Elements.Children.Clear()

		' GROUP BY makes each combination of client, year, name, PersNr and deletion flag appear
		' once, and the names come back sorted.
		strSQL = "SELECT vw_Personaldaten.NameVorname
        FROM tblRahmenzeitTypPersNr RIGHT JOIN vw_Personaldaten ON tblRahmenzeitTypPersNr.PersNr = vw_Personaldaten.PersNr
        GROUP BY vw_Personaldaten.ClientID, vw_Personaldaten.Year, vw_Personaldaten.NameVorname, tblRahmenzeitTypPersNr.PersNr, vw_Personaldaten.IsDeleted
        HAVING (((vw_Personaldaten.ClientID)=@ClientID) AND ((vw_Personaldaten.Year)=@Year) AND ((tblRahmenzeitTypPersNr.PersNr) Is Null) AND ((vw_Personaldaten.IsDeleted)=0))
        ORDER BY vw_Personaldaten.NameVorname"

		' The nested Using blocks dispose the reader, command and connection even when reading
		' throws.
		Using conn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
			Using Comm As SqlCommand = New SqlCommand(strSQL, conn)

				' The active client and year are sent as typed parameters rather than spliced into
				' the SQL text.
				Comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
				Comm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

				Using DR As SqlDataReader = Comm.ExecuteReader
					Do While DR.Read

						Dim UC_Warning As String = "Rahmenarbeitszeit fehlt"
						' The reader value is converted to String implicitly, so a NULL
						' NameVorname would raise an exception here.
						Dim UC_PersName As String = DR("NameVorname")

						Dim NewAssignedUC As New UC_ElementAssigned With {.UC_Title = UC_PersName,
                                                                      .UC_SubTitle = UC_Warning,
                                                                      .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                      .UC_ImageHeight = 16,
                                                                      .UC_ImageSource = "/Medien/Icons/warning_yellow_32px.png",
                                                                      .UC_IsImageVisibility = Visibility.Visible,
                                                                      .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                      .UC_ShowMouseOverEffect = True
                                                                      }

						' Every entry shares this handler, which does not look at which entry was
						' clicked.
						AddHandler NewAssignedUC.MouseLeftButtonUp, AddressOf MakeFunction_Click
						SP_Elements.Children.Add(NewAssignedUC)
					Loop
				End Using
			End Using
		End Using


	End Sub


	Private Sub Abort(sender As Object, e As RoutedEventArgs)
		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
	End Sub

    Private Async Sub MakeFunction_Click(sender As Object, e As RoutedEventArgs)
		' Abort ignores its arguments, so passing Nothing is enough; the lock screen is switched
		' before MakeFunction runs with an empty string.
		Call Abort(Nothing, Nothing)

		Call MakeFunction(130, "")

	End Sub

End Class
