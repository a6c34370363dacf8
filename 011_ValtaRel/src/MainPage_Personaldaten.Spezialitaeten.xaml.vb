' Builds the grouped list of personnel specialties for the current person, year and client, and
' handles this page's menu, button and hover events. SetSpezialitäten reads rows sorted by group
' name, starts a new expander whenever the group changes and fills it with element controls. It
' then updates the tab header count and the no-data hint. Most menu handlers forward a numeric
' function ID to MakeFunction or switch to a sub page. The overtime handlers set the button text
' and ÜStdDDB before calling SetStatistik_ÜStd.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports cyneren.base
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports MahApps.Metro
Imports MahApps.Metro.Controls.Dialogs
Imports System.Timers
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.ComponentModel


Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page

#Region "Properties"

#Region "Spezialitäten"

    ''' <summary>
    ''' Rebuilds the panel from scratch on every call. lstGroups records group names already seen,
    ''' and ExpGroup with SP_GroupChildren holds the group being filled until the next group starts.
    ''' </summary>
    Private Sub SetSpezialitäten()
        SP_Spezialitäten.Children.Clear()
        Dim lstGroups As New List(Of String)
        Dim lstCHeck As New List(Of String)
        Dim ExpGroup As Expander
        Dim SP_GroupChildren As StackPanel


        ' Counts every row that gets past the group counting, across all groups, and becomes the
        ' total shown in the tab header.
        Dim lngElementCounter As Long
        ' Suspends dispatcher processing while the panel is rebuilt; leaving the Using block
        ' resumes it.
        Using DPD = Dispatcher.DisableProcessing
            SP_Spezialitäten.BeginInit()

            ' Joins assigned parts to their details, group and person, where Kennzeichen holds the
            ' personnel number. The HAVING clause keeps only 'Personal' groups for this year,
            ' person and client, excluding records with Löschen set. Sorting by group name puts
            ' each group's rows together, which the loop needs because it closes a group on the
            ' first row of a different name.
            Dim strSQL As String = "SELECT tblFahrzeugeErsatzteile.FzErsatzDetID, tblErsatzteilGruppe.ErsatzGrID, [tbl Personaldaten].[Pers Nr],  [tbl Personaldaten].Name + ' ' + [tbl Personaldaten].Vorname AS Nam, tblFahrzeugeErsatzteile.Besonderheiten, tblFahrzeugeErsatzteile.Datum, tblErsatzteilDetails.Sonstiges, tblErsatzteilDetails.Langtext, tblErsatzteilDetails.ArtNr, tblErsatzteilGruppe.Ersatzteilgruppe, tblFahrzeugeErsatzteile.FzErsatzDetail
            FROM tblFahrzeugeErsatzteile INNER JOIN tblErsatzteilDetails INNER JOIN tblErsatzteilGruppe ON tblErsatzteilDetails.ErsatzGrID = tblErsatzteilGruppe.ErsatzGrID ON tblFahrzeugeErsatzteile.FzErsatzDetail = tblErsatzteilDetails.ErsatzDetID INNER JOIN [tbl Personaldaten] ON tblFahrzeugeErsatzteile.Kennzeichen = [tbl Personaldaten].[Pers Nr]
            GROUP BY tblFahrzeugeErsatzteile.FzErsatzDetID, tblErsatzteilGruppe.ErsatzGrID, tblFahrzeugeErsatzteile.Besonderheiten, tblFahrzeugeErsatzteile.Datum, tblErsatzteilDetails.Sonstiges, tblErsatzteilDetails.Langtext, tblErsatzteilDetails.ArtNr, tblErsatzteilGruppe.Ersatzteilgruppe, [tbl Personaldaten].ClientID, [tbl Personaldaten].Löschen, tblFahrzeugeErsatzteile.FzErsatzDetail, tblErsatzteilGruppe.Ressource, tblErsatzteilGruppe.ClientID, [tbl Personaldaten].[Pers Nr], [tbl Personaldaten].Name + ' ' + [tbl Personaldaten].Vorname, [tbl Personaldaten].Year
            HAVING (tblErsatzteilGruppe.Ressource = 'Personal') AND [tbl Personaldaten].Year = @Year AND [tbl Personaldaten].[Pers Nr]=@PersNr AND (tblErsatzteilGruppe.ClientID = @ClientID) AND ([tbl Personaldaten].ClientID = @ClientID) AND ([tbl Personaldaten].Löschen = 0)
            ORDER BY tblErsatzteilGruppe.Ersatzteilgruppe"



            Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    ' The personnel number is read late-bound from the text of the first child
                    ' inside UC_PersNr's content.
                    SQLCommand.Parameters.AddWithValue("@PersNr", UC_PersNr.Content.children(0).text)

                    Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader

                        While SQLReader.Read
                            ' A row that throws anywhere in this block is skipped and the loop
                            ' moves on to the next row.
                            Try
                                ' The title is Langtext, or "?" when null, with Besonderheiten
                                ' appended in parentheses when present.
                                Dim strTitle As String = Nz(SQLReader("Langtext"), "?")
                                If Len(Nz(SQLReader("Besonderheiten"), "")) > 0 Then strTitle = strTitle & " (" & SQLReader("Besonderheiten") & ")"
                                Dim strSubTitle As String = ""
                                If Len(Nz(SQLReader("Sonstiges"), Nothing)) > 0 Then strSubTitle = "Sonstiges: " & SQLReader("Sonstiges")
                                ' When both Sonstiges and ArtNr are filled, this assignment
                                ' replaces the Sonstiges text, so only the article number is
                                ' shown.
                                If Len(Nz(SQLReader("ArtNr"), "")) > 0 Then strSubTitle = "Artikelnummer: " & SQLReader("ArtNr")

                                ' UC_IDOpen 102 is the same function ID the edit menu passes to
                                ' MakeFunction, and UC_IDOpenDataID carries this row's
                                ' FzErsatzDetID.
                                Dim UC_ElementAssigned As New UC_ElementAssigned With {
                                    .UC_Title = strTitle,
                                    .UC_SubTitle = strSubTitle,
                                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                    .UC_ShowMouseOverEffect = True,
                                    .UC_IDOpen = 102,
                                    .UC_IDOpenDataID = SQLReader("FzErsatzDetID")
                                }
                                ' lstCHeck keeps every group name read so far, so counting matches
                                ' gives the running position within the current group. For
                                ' example, the third row of group "A" yields "A (3)", and the
                                ' header ends up showing the group's full count.
                                lstCHeck.Add(SQLReader("Ersatzteilgruppe"))
                                Dim intElementCount As Integer = lstCHeck.FindAll(Function(strGroup) strGroup = SQLReader("Ersatzteilgruppe")).Count


                                lngElementCounter += 1

                                If Not lstGroups.Contains(SQLReader("Ersatzteilgruppe")) Then
                                    lstGroups.Add(SQLReader("Ersatzteilgruppe"))

                                    ' A new group name means the previous group is finished, so
                                    ' its panel is attached and its expander added. On the first
                                    ' group there is no previous expander yet.
                                    If Not IsNothing(ExpGroup) Then
                                        ExpGroup.Content = SP_GroupChildren
                                        SP_Spezialitäten.Children.Add(ExpGroup)
                                    End If

                                    ExpGroup = New Expander With {
                                        .Header = SQLReader("Ersatzteilgruppe") & " (" & intElementCount & ")",
                                        .FontWeight = FontWeights.SemiBold,
                                        .VerticalAlignment = VerticalAlignment.Center,
                                        .FontSize = 13,
                                        .Padding = New Thickness(2.5, 0, 2.5, 0),
                                        .Margin = New Thickness(0, 0, 0, 15),
                                        .Foreground = clsThememanager.Default_Black,
                                        .IsExpanded = True,
                                        .Style = Me.FindResource("StatusGroupExpander")
                                    }

                                    ' The negative top margin pulls the child list up toward the
                                    ' expander header.
                                    SP_GroupChildren = New StackPanel With {
                                        .Margin = New Thickness(0, -2.5, 0, 0)
                                    }
                                    SP_GroupChildren.Children.Add(UC_ElementAssigned)
                                Else
                                    ExpGroup.Header = SQLReader("Ersatzteilgruppe") & " (" & intElementCount & ")"
                                    SP_GroupChildren.Children.Add(UC_ElementAssigned)

                                End If
                            Catch ex As Exception

                            End Try
                        End While
                    End Using
                End Using
            End Using

            ' The last group is never closed inside the loop, so it is attached here. With no
            ' rows, SP_GroupChildren stays Nothing and nothing is added.
            If Not IsNothing(SP_GroupChildren) Then
                ExpGroup.Content = SP_GroupChildren
                SP_Spezialitäten.Children.Add(ExpGroup)
            End If
            ' The tab title shows the total count from all groups, not the number of groups.
            CType(mti_Spezialitäten.Header, UC_TabItemHaeder).UC_Title = "Personaldetails" & " (" & CStr(lngElementCounter) & ")"

            ' The no-data hint appears only when no expander was added.
            If SP_Spezialitäten.Children.Count = 0 Then
                UC_NoData_Spezialitäten.Visibility = Visibility.Visible
            Else
                UC_NoData_Spezialitäten.Visibility = Visibility.Collapsed
            End If

            ' Pairs with BeginInit above so the panel initializes once with all its children.
            SP_Spezialitäten.EndInit()
        End Using
    End Sub

#End Region


#End Region

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    ''' <summary>
    ''' Always returns Nothing; this page supplies no map control.
    ''' </summary>
    Public Function GetUC_Map() As UC_Map
        Return Nothing
    End Function
    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
#Region "Menuabfragen"

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub


    Private Sub MI_EditSpezialitäten_Click(sender As Object, e As RoutedEventArgs)
        ' Function 102 is also the ID set on each specialty element, with an empty argument here.
        MakeFunction(102, "")
    End Sub
    ''' <summary>
    ''' Returns the Transponder value of the first matching row for this person, year and client. If
    ''' no row matches, it returns the empty string it started with.
    ''' </summary>
    Private Function GetTransponder(PersNr As String) As String
        Dim Str_Trans As String = ""
        Dim strsql As String = "SELECT Transponder FROM tblPersonaldetails WHERE [Pers Nr]=@PersNr and Year=@Year and ClientID=@ClientID"
        Using MySQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using MySQLCommand As New SqlCommand(strsql, MySQLConnection)

                MySQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                MySQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                MySQLCommand.Parameters.AddWithValue("@PersNr", PersNr)

                Using MySqlDatareader As SqlDataReader = MySQLCommand.ExecuteReader
                    If MySqlDatareader.Read Then

                        ' Nz covers a database null in the column.
                        Str_Trans = Nz(MySqlDatareader("Transponder"), Nothing)

                    End If
                End Using

            End Using
        End Using
        Return Str_Trans
    End Function

    Private Sub MI_Arbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(121, "")
    End Sub
    Private Sub MI_Rahmenarbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(130, "")
    End Sub
    Private Sub MI_EditWegegeld_Click(sender As Object, e As RoutedEventArgs)
        ' Switches the lock screen to the travel allowance types sub page within the active
        ' module.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_Wegegeldtypen.xaml", True)
    End Sub
    Private Sub btn_AdminEditModellID_Click(sender As Object, e As RoutedEventArgs)
        ' Switches the lock screen to the sub page for differing working times.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_AbweichendeArbeitszeit.xaml", True)
    End Sub

#End Region
#Region "General"
    Private Sub Info_ArbeitszeitVorhanden_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The sender's Tag supplies the function ID, and the argument is the person's name
        ' followed by the first name, read from the first children of those controls.
        MakeFunction(sender.Tag, UC_Name.Content.children(0).text & " " & UC_Vorname.Content.children(0).text)
    End Sub

    Private Sub Info_KeineArbeitszeit_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Dims the info element while the pointer is over it; the MouseLeave handlers restore full
        ' opacity.
        sender.opacity = 0.75
    End Sub
    Private Sub Info_ArbeitszeitVorhanden_MouseEnter(sender As Object, e As MouseEventArgs)
        sender.opacity = 0.75
    End Sub
    Private Sub Info_KeineArbeitszeit_MouseLeave(sender As Object, e As MouseEventArgs)
        sender.opacity = 1
    End Sub
    Private Sub Info_ArbeitszeitVorhanden_MouseLeave(sender As Object, e As MouseEventArgs)
        sender.opacity = 1
    End Sub
#End Region
    Private Sub MI_Zugang_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 1 marks additions and gets a light blue background before the statistic is
        ' refreshed.
        DDB_ÜStd.Content = "Zugang "
        ÜStdDDB = 1
        brdZuAbgang.Background = clsThememanager.Default_Blue_Light
        SetStatistik_ÜStd()
    End Sub

    Private Sub MI_Abgang_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 2 marks deductions and gets a red background.
        DDB_ÜStd.Content = "Abgang "
        ÜStdDDB = 2
        brdZuAbgang.Background = clsThememanager.Default_Red
        SetStatistik_ÜStd()
    End Sub

    Private Sub MI_Rest_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 3 leaves brdZuAbgang's background unchanged, so it keeps the colour of whichever
        ' mode was chosen before.
        DDB_ÜStd.Content = "Rest "
        ÜStdDDB = 3
        SetStatistik_ÜStd()
    End Sub

    Private Sub UC_Geburtstag_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        If IsDate(sender.SelectedDate) Then
            Dim myDate As DateTime = sender.SelectedDate
            ' Starts from the difference in calendar years. If the birthday shifted by that many
            ' years still lies after today, it has not happened yet this year, so one is
            ' subtracted. For example, someone born in June is counted one year younger when the
            ' date is in March.
            Dim birthday As Integer = DateTime.Now.Year - myDate.Year
            If (myDate > DateTime.Now.AddYears(-birthday)) Then
                birthday -= 1
            End If
            UC_TitleGeburtstag.UC_InfoToolTip = "Alter: " & birthday.ToString & " Jahre"
        Else
            ' An empty or invalid date clears the age tooltip.
            UC_TitleGeburtstag.UC_InfoToolTip = ""
        End If
    End Sub

    Private Sub btnPersonalplaner_Click(sender As Object, e As RoutedEventArgs)
        Dim ActFunctions As New ClsDynamicFunctions
        ' Opens the personnel planner with "0", today's short date, and the active year, client
        ' and record ID, all passed as strings.
        ActFunctions.OpenPersonalplaner("0", Now.ToShortDateString, CStr(lngActYear), CStr(lngActClientID), MainPagePropertys.strActID)
    End Sub

    Private Sub btnUrlaubÜberstunden_Click(sender As Object, e As RoutedEventArgs)
        ' Opens function 197 with no argument.
        MakeFunction(197, "")
    End Sub
End Class
