' Lists the contact persons of the customer in MainPagePropertys.lngActID as cards in
' SP_Ansprechpartner, using tblLieferantenAnsprech rows joined to tblKunden. Each card and its
' edit and delete menu items carry the row's AnsprechJD value in Tag. Edit or a click on the card
' puts that value in strActOpenArgs and switches to the contact subpage. Delete asks for
' confirmation, deletes through SQL_DeleteAnsprechpartner and rebuilds the list. Save-and-next
' sets boolSaveAndNext before saving and clears it again if the save fails.
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Runtime.Remoting.Messaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Syncfusion.Windows.Controls.Grid

Partial Public Class MainPage_Kunden
    Inherits Page


#Region "Subs / Functions"

    Private Async Sub SetAnsprechpartner()
        ' Clearing first means a rebuild, such as the one after a delete, replaces the cards
        ' instead of adding duplicates.
        SP_Ansprechpartner.Children.Clear()

        Using AdHCC = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Dim SQLString As String = "SELECT AnsprechAnrede, AnsprechAbteilung, AnsprechPartner, AnsprechTel, " &
            "AnsprechTel2, AnsprechMail, AnsprechFax, AnsprechJD
            FROM tblLieferantenAnsprech
            INNER JOIN tblKunden ON tblLieferantenAnsprech.KundenID = tblKunden.Kundennummer
            WHERE KundenID=" & MainPagePropertys.lngActID

            ' The query runs on a worker thread so the UI stays responsive. After the Await, the
            ' loop runs back in the page's context, which allows cards to be added to
            ' SP_Ansprechpartner.
            Dim mySQLReader = Await Task.Run(Function() SQL.ExecuteSQLReader(SQLString, CommandType.Text, AdHCC))

            While mySQLReader.Read
                ' The column indexes follow the SELECT order, with 0 to 6 being the visible fields
                ' and 7 being AnsprechJD.
                Dim strAnsprechAnrede As String = Nz(mySQLReader.GetValue(0))
                Dim strAnsprechAbteilung As String = Nz(mySQLReader.GetValue(1))
                Dim strAnsprechPartner As String = Nz(mySQLReader.GetValue(2))
                Dim strAnsprechTel As String = Nz(mySQLReader.GetValue(3))
                Dim strAnsprechTel2 As String = Nz(mySQLReader.GetValue(4))
                Dim strAnsprechMail As String = Nz(mySQLReader.GetValue(5))
                Dim strAnsprechFax As String = Nz(mySQLReader.GetValue(6))

                ' Trim removes the joining space when one part is empty. For example, Anrede ""
                ' and Partner "Meier" give " Meier", which becomes "Meier", and with Abteilung
                ' "Einkauf" the title becomes "Meier (Einkauf)".
                Dim stTitle As String = Trim(strAnsprechAnrede & " " & strAnsprechPartner)
                If Len(strAnsprechAbteilung) > 0 Then
                    stTitle = stTitle & " (" & strAnsprechAbteilung & ")"
                End If

                ' Each non-empty value adds one labelled line, and a line break goes only before
                ' entries after the first. For example, an empty phone number, Mail "a@b" and Fax
                ' "123" give "Mail: a@b", a line break, then "Fax: 123".
                Dim strSubtitle As String = ""
                If Len(strAnsprechTel) > 0 Then strSubtitle = "Telefon: " & strAnsprechTel
                If Len(strAnsprechTel2) > 0 Then
                    If Len(strSubtitle) > 0 Then
                        strSubtitle = strSubtitle & vbNewLine & "Mobil: " & strAnsprechTel2
                    Else
                        strSubtitle = strSubtitle & "Mobil: " & strAnsprechTel2
                    End If
                End If
                If Len(strAnsprechMail) > 0 Then
                    If Len(strSubtitle) > 0 Then
                        strSubtitle = strSubtitle & vbNewLine & "Mail: " & strAnsprechMail
                    Else
                        strSubtitle = strSubtitle & "Mail: " & strAnsprechMail
                    End If
                End If
                If Len(strAnsprechFax) > 0 Then
                    If Len(strSubtitle) > 0 Then
                        strSubtitle = strSubtitle & vbNewLine & "Fax: " & strAnsprechFax
                    Else
                        strSubtitle = strSubtitle & "Fax: " & strAnsprechFax
                    End If
                End If
                If Not IsNothing(strSubtitle) Then strSubtitle = Trim(strSubtitle)
                Dim myAnsprechpartnerElement As New UC_ElementAssigned With {
                    .UC_Title = stTitle,
                    .UC_SubTitle = strSubtitle,
                    .Margin = New Thickness(0, 5, 0, 5),
                    .UC_IsEditDDBVisibility = Visibility.Visible,
                    .UC_ShowMouseOverEffect = True,
                    .UC_ElementBackground = FindResource("Default_Blue_Light")}

                myAnsprechpartnerElement.UC_IsImageVisibility = Visibility.Visible
                myAnsprechpartnerElement.UC_ImageSource = "pack://application:,,,/ValtaRel;component/Medien/Images/account_gray_16px.png"
                myAnsprechpartnerElement.UC_ImageHeight = 14
                myAnsprechpartnerElement.UC_IsBorderVisibility = Visibility.Collapsed

                CType(myAnsprechpartnerElement.ObjDDB, ItemsControl).Items.Clear()
                ' The edit item, the delete item (83) and the card itself (86) all get the same
                ' AnsprechJD value, because each handler reads its key from sender.tag.
                Dim myMI_Edit = New MenuItem With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit"), .Tag = Nz(mySQLReader.GetValue(7))}
                CType(myAnsprechpartnerElement.ObjDDB, ItemsControl).Items.Add(myMI_Edit)

                Dim myMI_Delete = New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete"), .Tag = Nz(mySQLReader.GetValue(7))}
                CType(myAnsprechpartnerElement.ObjDDB, ItemsControl).Items.Add(myMI_Delete)

                myAnsprechpartnerElement.Tag = myMI_Edit.Tag

                AddHandler myMI_Edit.Click, AddressOf MI_Edit_Click
                AddHandler myMI_Delete.Click, AddressOf MI_DeleteAnsprechpartner_Click
                ' A mouse-down anywhere on the card opens the same edit page, which works because
                ' the card's Tag was set at 86.
                AddHandler myAnsprechpartnerElement.MouseDown, AddressOf MI_Edit_Click

                SP_Ansprechpartner.Children.Add(myAnsprechpartnerElement)
            End While
            ' The reader is closed before SetComboSource reuses the same AdHCC connection inside
            ' the Using block.
            mySQLReader.Close()
            '   Combobox Ansprechpartner SetComboSource
            SetComboSource(UC_BT_Ansprechpartner.Content.children(0), "SELECT AnsprechPartner from tblLieferantenAnsprech where KundenID=" & MainPagePropertys.lngActID, "AnsprechPartner|Text", "AnsprechPartner", "AnsprechPartner", AdHCC)
        End Using

        ' The header count equals the number of rows read, because exactly one card is added per
        ' row.
        CType(mti_Ansprechpartner.Header, UC_TabItemHaeder).UC_Title = "Ansprechpartner (" & SP_Ansprechpartner.Children.Count & ")"

        If SP_Ansprechpartner.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

    End Sub

#End Region

#Region "Ansprechpartner"

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' sender can be either a MenuItem or the card, so Tag is read late-bound and both cases
        ' supply the AnsprechJD value.
        strActOpenArgs = sender.tag
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Kunden/SubPage_Kunden_Ansprechpartner.xaml")
    End Sub

    Private Async Sub MI_DeleteAnsprechpartner_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Löschen", "Soll der Ansprechpartner wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) = True Then
            UC_Flexi.GetDGMain()
            ' The status message and the reload happen only when the delete reports more than
            ' zero. Otherwise the list stays as it is and no message is shown.
            If Await SQL_DeleteAnsprechpartner(sender.tag) > 0 Then
                ShowStatusInfo("Ansprechpartner gelöscht")
                ' SetAnsprechpartner is an Async Sub and is not awaited, so the status message
                ' appears before the list has finished reloading.
                SetAnsprechpartner()
            End If
        End If
    End Sub

#End Region

#Region "Kontakte"

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        '   Datensatz speichern...
        MainPagePropertys.boolSaveAndNext = True
        ' A result of zero or less counts as a failed save.
        Dim myReturn = Await SaveWithoutLockScreen()
        If myReturn <= 0 Then
            ' The flag is reset so that a later ordinary save is not handled as save-and-next.
            MainPagePropertys.boolSaveAndNext = False
            ' The red status only appears when strCheckBeforeSave is empty.
            If Len(strCheckBeforeSave) = 0 Then
                ShowStatusInfo("Datensatz nicht gespeichert", "Red")
            End If
            Exit Sub
        End If
        '   Datensatz gespeichert...
        ShowStatusInfo("Datensatz gespeichert")
        ' After a successful save, the page's fields are put into new-record state, and the
        ' buttons are updated for that state on the next line.
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)
    End Sub

#End Region

End Class
