' Loads the overtime balance and the travel-allowance list on the personnel page, deletes
' allowance entries, and handles save-and-next. SetUeberstunden reads the year balance for the
' current person, year and client, shows four hour values, then refreshes the overtime statistics.
' SetWegegeld rebuilds the allowance list from a join and gives each entry a delete menu item
' whose Tag holds the assignment key. MI_Delete_Click deletes by that key and queues SetWegegeld
' to rebuild the list. btnSaveAndNext_Click saves and, on success, resets the page for a new
' record.
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports ValtaRel.Word
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.CodeDom
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports ClosedXML.Excel
Imports System.Drawing.Imaging
Imports System.Net.Mime.MediaTypeNames

Partial Public Class MainPage_Personaldaten
    Inherits Page

    ''' <summary>
    ''' Opens its own connection. The loop writes every row it reads into the same four text blocks,
    ''' so if the view returns several rows for person, year and client, the last row read is what
    ''' is shown.
    ''' </summary>
    Private Async Sub SetUeberstunden()

        Dim strSQL As String = "SELECT Ü,Gearbt,Abgef,Rest
        FROM vw_Salden_Jahresstand
        WHERE PersNr=@PersNr AND [Year]=@Year AND ClientID=@ClientID"

        'Datenbankverbindung herstellen
        Using objSQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using objSQLCommand As New SqlCommand(strSQL, objSQLConnection)

                objSQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                objSQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                objSQLCommand.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)


                Using objReader As SqlDataReader = Await objSQLCommand.ExecuteReaderAsync

                    ' With no matching row all four fields show "?", so a missing balance can be
                    ' told apart from a real balance of zero.
                    If objReader.HasRows Then

                        Do While Await objReader.ReadAsync
                            Dim db As Double
                            Dim v_txt As String

                            ' Nz turns a database null into 0, which is then shown as "0,00 Std.".
                            ' With de-DE and "F2", a value of 12.5 becomes "12,50 Std." (comma
                            ' decimal, two places).
                            db = Nz(objReader("Ü"), 0)
                            v_txt = db.ToString("F2", CultureInfo.GetCultureInfo("de-DE"))
                            TeBlo_ÜberstundenVorjahr.Text = v_txt & " Std."

                            db = Nz(objReader("Gearbt"), 0)
                            v_txt = db.ToString("F2", CultureInfo.GetCultureInfo("de-DE"))
                            TeBlo_ÜberstundenGeleistet.Text = v_txt & " Std."

                            db = Nz(objReader("Abgef"), 0)
                            v_txt = db.ToString("F2", CultureInfo.GetCultureInfo("de-DE"))
                            TeBlo_ÜberstundenAbgefeiert.Text = v_txt & " Std."

                            db = Nz(objReader("Rest"), 0)
                            v_txt = db.ToString("F2", CultureInfo.GetCultureInfo("de-DE"))
                            TeBlo_ÜberstundenRestÜStd.Text = v_txt & " Std."
                        Loop
                    Else
                        TeBlo_ÜberstundenVorjahr.Text = "?"
                        TeBlo_ÜberstundenGeleistet.Text = "?"
                        TeBlo_ÜberstundenAbgefeiert.Text = "?"
                        TeBlo_ÜberstundenRestÜStd.Text = "?"
                    End If
                End Using
            End Using
        End Using

        ' Runs after the reader and connection are disposed, and also when no balance row was
        ' found.
        SetStatistik_ÜStd()

    End Sub

    Private Async Sub SetFehlzeiten()

    End Sub

    Public Async Sub SetFehlzeitenentwicklung()

    End Sub

    Private Async Sub SetWegegeld()

        ' Clears the old entries and the search box first, so entries and the filter text from the
        ' previous person do not stay on screen.
        SP_Wegegeld.Children.Clear()
        UC_Search.Content.children(0).text = ""


        strSQL = "SELECT tblWegegeld.Strecke, tblWegegeldPersonal.km, tblWegegeldPersonal.KMKosten, tblWegegeldPersonal.WegePersID, tblWegegeld.PrivDienstKFZ, tblWegegeldPersonal.WegeGeldID, [Strecke] + ' (' + convert(nvarchar,[Vergütung]) + ' €)' AS Anz
        FROM tblWegegeldPersonal INNER JOIN tblWegegeld ON tblWegegeldPersonal.WegegeldID = tblWegegeld.WegegeldID
        WHERE (((tblWegegeldPersonal.[Pers Nr])=@PersNr) AND ((tblWegegeldPersonal.ClientID)=@ClientID))"

        'Datenbankverbindung herstellen
        Using objSQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using objSQLCommand As New SqlCommand(strSQL, objSQLConnection)

                objSQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The person number is read from the page entry stored in DicMainPages under
                ' lngActDBObjectID, not from this page's MainPagePropertys as in SetUeberstunden.
                objSQLCommand.Parameters.AddWithValue("@PersNr", DicMainPages(lngActDBObjectID).MainPagePropertys.strActID)


                Using objReader As SqlDataReader = Await objSQLCommand.ExecuteReaderAsync

                    Do While objReader.Read
                        Dim strTitle As String = Nz(objReader("Anz"))
                        ' The subtitle joins km, cost with a euro sign and the PrivDienstKFZ
                        ' value, separated by " | ".
                        Dim strSubTitle As String = "KM: " & Nz(objReader("km")) & " | Kosten: " & Nz(objReader("KMKosten") & "€") & " | " & Nz(objReader("PrivDienstKFZ"))

                        Dim UC As New UC_ElementAssigned() With {.UC_Title = strTitle, .UC_SubTitle = strSubTitle, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_ShowMouseOverEffect = True}

                        Dim item_Delete As New MenuItem() With {.Header = "Löschen", .Template = CType(FindResource("Template_DDBMenuItem_Delete"), ControlTemplate)}
                        UC.ObjDDB.Items.Add(item_Delete)


                        ' Tag order matters: index 0 is WegePersID, which MI_Delete_Click reads as
                        ' sender.tag(0), index 1 is WegegeldID and index 2 is km. The same list
                        ' object is set on both the menu item and the element.
                        Dim lstTag As New List(Of String)
                        lstTag.Add(objReader("WegePersID"))
                        lstTag.Add(Nz(objReader("WegegeldID")))
                        lstTag.Add(Nz(objReader("km")))

                        item_Delete.Tag = lstTag
                        UC.Tag = lstTag


                        ' Each rebuild creates new elements and menu items after the Clear above,
                        ' so each menu item gets exactly one handler.
                        AddHandler item_Delete.Click, AddressOf MI_Delete_Click

                        SP_Wegegeld.Children.Add(UC)
                    Loop


                End Using
            End Using
        End Using


        ' The tab header shows the number of entries now in the list, e.g. "Wegegeld (3)".
        CType(mti_Wegegeld.Header, ValtaRel.UC_TabItemHaeder).UC_Title = "Wegegeld (" & SP_Wegegeld.Children.Count & ")"

        ' The placeholder is shown only when the list is empty. Its texts are set in both
        ' branches, but the placeholder is collapsed in the second one.
        If SP_Wegegeld.Children.Count = 0 Then
            UC_NoData_Wegegeld.Visibility = Visibility.Visible
            UC_NoData_Wegegeld.UC_Title = "Kein Wegegeld vorhanden"
            UC_NoData_Wegegeld.UC_SubTitle = "Es existiert kein Wegegeld"
        Else
            UC_NoData_Wegegeld.Visibility = Visibility.Collapsed
            UC_NoData_Wegegeld.UC_Title = "Kein Wegegeld zugeordnet"
            UC_NoData_Wegegeld.UC_SubTitle = "Zu dieser Person wurde kein Wegegeld zugewiesen"
        End If

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The delete runs only if the user confirms the dialog.
        Dim Res = Await ShowMessageBox(CurrentWindow, "Wegegeld löschen", "Möchten Sie wirklich dieses Wegegeld löschen?", "Ja", "Nein", , , MessageDialogStyle.Affirmative)
        If Res Then
            Using objSQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using objSQLCommand As New SqlCommand("DELETE FROM tblWegegeldPersonal WHERE WegePersID=@WegePersID", objSQLConnection)
                    ' Late-bound access to the first Tag element, the WegePersID of the entry
                    ' whose menu item was clicked.
                    objSQLCommand.Parameters.AddWithValue("@WegePersID", sender.tag(0))
                    objSQLCommand.ExecuteNonQuery()
                End Using
            End Using
            ' Queued on the dispatcher rather than awaited. The list and the tab count are rebuilt
            ' from the database after the row is gone.
            Me.Dispatcher.InvokeAsync(AddressOf SetWegegeld)

        End If
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        ' The flag is set before saving and reset if the save fails.
        MainPagePropertys.boolSaveAndNext = True

        Dim lng As Long = Await SaveWithoutLockScreen()

        ' A result of zero or less counts as not saved. The red status text is shown only when
        ' strCheckBeforeSave is empty.
        If lng <= 0 Then
            MainPagePropertys.boolSaveAndNext = False
            If Len(strCheckBeforeSave) = 0 Then
                'Msgbox user
                Call ShowStatusInfo("Datensatz nicht gespeichert", "Red")
            End If
            Exit Sub
        End If

        ' Only after a successful save are the fields reset for a new record and the page buttons
        ' updated.
        Call ShowStatusInfo("Datensatz gespeichert", "Green")

        'Set new Fields
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)

        'Buttons aktualisieren
        ShowPageSaveButton(True, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

    End Sub

End Class
