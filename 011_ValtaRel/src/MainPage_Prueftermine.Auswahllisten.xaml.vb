' Fills the inspection-date page's drop-down menus from SQL Server. A year picker is built from
' the distinct years in vw_Prüftermine for the current client. Two parallel branch menus are built
' from tblBetriebszweige. Both methods read shared page state (server, database, credentials,
' lngActClientID, lngActYear) and open a fresh connection with a 5-second setting on each call.
' Every menu entry stores its selection value in Tag and routes its Click to a handler, and each
' method clears its menus before refilling, so repeated calls rebuild the lists rather than
' append.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base


Partial Public Class MainPage_Prueftermine
    Inherits Page

#Region "Functions - Prüfung - Elemente - Combobox"
    ''' <summary>
    ''' Lists only years that have at least one row for the client with FZGelöscht equal to 0, and
    ''' the HAVING clause drops NULL years. This method assigns the shared strSQL rather than a
    ''' local one.
    ''' </summary>
    Private Async Sub SetDDB_Year()

        DDB_Jahre.Items.Clear()
        ' Set before querying so the button still shows the current year when no returned year
        ' matches it or the query yields no rows.
        DDB_Jahre.Content = "Jahr: " & lngActYear

        'SQL Vorhandene Prüfjahre
        strSQL = "SELECT PrüfJahr
        FROM vw_Prüftermine
        WHERE ClientID=@ClientID AND FZGelöscht=@IsDeleted
        GROUP BY PrüfJahr
        HAVING (NOT (PrüfJahr IS NULL))
        ORDER BY PrüfJahr"

        Using SQL_Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQL_Cmd As New SqlCommand(strSQL, SQL_Con)

                ' Typed Int parameter. The flag below uses AddWithValue, which infers the type
                ' from the boxed integer 0.
                SQL_Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQL_Cmd.Parameters.AddWithValue("@IsDeleted", 0)

                Using SQL_Rst As SqlDataReader = Await SQL_Cmd.ExecuteReaderAsync
                    Do While Await SQL_Rst.ReadAsync

                        'https://stackoverflow.com/questions/48620317/menuitem-checked-is-unset-by-binding

                        Dim DDI_Year As New MenuItem With {
                            .Header = SQL_Rst("PrüfJahr"),
                            .Tag = SQL_Rst("PrüfJahr"),
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = False
                        }
                        ' Nz turns a DBNull year into Nothing before the comparison. When the
                        ' row's year equals lngActYear, that one item starts checked and all
                        ' others stay unchecked, as set in the initializer.
                        If cyneren.base.Functions.Nz(SQL_Rst("PrüfJahr"), Nothing) = lngActYear Then
                            DDB_Jahre.Content = "Jahr: " & lngActYear
                            DDI_Year.IsChecked = True
                        End If

                        AddHandler DDI_Year.Click, AddressOf DDB_Years_Click

                        DDB_Jahre.Items.Add(DDI_Year)
                    Loop
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Builds two menus with the same entries, differing only in click handler: DDB_Items_Click for
    ''' DDB_Betriebszweig and DDB_ItemsService_Click for DDB_BetriebszweigService. Tags use the form
    ''' "Name|ID": "Alle|-1" for everything, "Ohne Betriebszweig|0" for entries without a branch,
    ''' and "NameVorname|BetriebsID" per database row.
    ''' </summary>
    Private Async Sub SetDDB_Betriebszweig()
        ' Local variable that shadows the shared strSQL, so this method leaves that field
        ' untouched.
        Dim strSQL As String

        ' Both menus are emptied together so their entries stay aligned one-to-one after every
        ' rebuild.
        DDB_Betriebszweig.Items.Clear()
        DDB_BetriebszweigService.Items.Clear()

        strSQL = "SELECT NameVorname,BetriebsID  FROM tblBetriebszweige
        WHERE ClientID=@ClientID AND NOT NameVorname IS NULL"

        Using SQL_Con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQL_Cmd As New SqlCommand(strSQL, SQL_Con)

                SQL_Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using SQL_Rst As SqlDataReader = Await SQL_Cmd.ExecuteReaderAsync

                    ' With no rows, the menus stay empty and no "Alle" or "Ohne Betriebszweig"
                    ' entries are added. Visibility is also left as it was, since it is only
                    ' switched on here.
                    If SQL_Rst.HasRows = True Then

                        DDB_Betriebszweig.Visibility = Visibility.Visible
                        DDB_BetriebszweigService.Visibility = Visibility.Visible

                        'MasterMenü
                        Dim mnu_DDI_BZ As New MenuItem With {
                            .Header = "Alle",
                            .Tag = "Alle" & "|" & -1,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = True
                        }
                        ' "Alle" starts checked in both menus, so the initial selection is the -1
                        ' entry, not a specific branch.
                        AddHandler mnu_DDI_BZ.Click, AddressOf DDB_Items_Click
                        DDB_Betriebszweig.Items.Add(mnu_DDI_BZ)

                        Dim mnu_DDI_BZService As New MenuItem With {
                            .Header = "Alle",
                            .Tag = "Alle" & "|" & -1,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = True
                        }
                        AddHandler mnu_DDI_BZService.Click, AddressOf DDB_ItemsService_Click
                        DDB_BetriebszweigService.Items.Add(mnu_DDI_BZService)

                        'daten
                        Dim mnu_DDI_BZNull As New MenuItem With {
                            .Header = "Ohne Betriebszweig",
                            .Tag = "Ohne Betriebszweig" & "|" & 0,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = False
                        }
                        AddHandler mnu_DDI_BZNull.Click, AddressOf DDB_Items_Click
                        DDB_Betriebszweig.Items.Add(mnu_DDI_BZNull)

                        'daten
                        Dim mnu_DDI_BZServiceNull As New MenuItem With {
                            .Header = "Ohne Betriebszweig",
                            .Tag = "Ohne Betriebszweig" & "|" & 0,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .IsChecked = False
                        }
                        AddHandler mnu_DDI_BZServiceNull.Click, AddressOf DDB_ItemsService_Click
                        DDB_BetriebszweigService.Items.Add(mnu_DDI_BZServiceNull)

                        ' Each row yields two distinct MenuItem objects because a WPF element can
                        ' have only one logical parent, so one item cannot be placed in both
                        ' menus.
                        Do While Await SQL_Rst.ReadAsync

                            'https://stackoverflow.com/questions/48620317/menuitem-checked-is-unset-by-binding

                            'daten
                            Dim mnu_DDI_BetriebszweigName As New MenuItem With {
                                .Header = SQL_Rst("NameVorname"),
                                .Tag = SQL_Rst("NameVorname") & "|" & SQL_Rst("BetriebsID"),
                                .Foreground = clsThememanager.Default_SlateGray,
                                .FontSize = 13,
                                .FontWeight = FontWeights.SemiBold,
                                .IsChecked = False
                            }
                            AddHandler mnu_DDI_BetriebszweigName.Click, AddressOf DDB_Items_Click
                            DDB_Betriebszweig.Items.Add(mnu_DDI_BetriebszweigName)

                            ' Same header and tag as the item above; only the handler and target
                            ' menu differ, which keeps the two menus' values interchangeable.
                            Dim mnu_DDI_BetriebszweigBetriebsID As New MenuItem With {
                                .Header = SQL_Rst("NameVorname"),
                                .Tag = SQL_Rst("NameVorname") & "|" & SQL_Rst("BetriebsID"),
                                .Foreground = clsThememanager.Default_SlateGray,
                                .FontSize = 13,
                                .FontWeight = FontWeights.SemiBold,
                                .IsChecked = False
                            }
                            AddHandler mnu_DDI_BetriebszweigBetriebsID.Click, AddressOf DDB_ItemsService_Click
                            DDB_BetriebszweigService.Items.Add(mnu_DDI_BetriebszweigBetriebsID)

                        Loop
                    End If

                End Using
            End Using
        End Using

    End Sub

#End Region

End Class
