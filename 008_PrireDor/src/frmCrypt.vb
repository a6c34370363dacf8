Imports System.IO

Public Class frmCrypt
    Public colorCynerenOrange = Color.FromArgb(242, 142, 0)
    ''' <summary>
    ''' Drives the dot animation in TimerWorking_Tick. The loops in the handlers declare their own
    ''' local intCounter.
    ''' </summary>
    Private intCounter As Int16 = 0
    Private intmode As Integer

    Public arylstElementeUebergeben As ArrayList
    Public arylstElementeAnzeigenGesamt As New ArrayList
    Public strElementeAnzeigenEinzel As String = String.Empty

    Public sysofdDateienSuchen As New OpenFileDialog

    Public arylstDateienHinzufuegenGesamtEnt As New ArrayList
    Public arylstDateienHinzufuegenGesamtVer As New ArrayList
    Public bolZaehlerHinuzfuegen As Boolean = False
    Public intZaehlerHinuzfuegen As Integer = 0
    Public strDoppeteDateien As String = String.Empty

    Public lvwDateiListeLesen As ListView.ListViewItemCollection
    Public lvwZuLoeschendeElemente As ListView.SelectedListViewItemCollection

    Public arylstLoeschen As New ArrayList
    Public arylstBehalten As New ArrayList
    Public bolZaehlerLoschen As Boolean = False

    Public DragDropElementeGesamt As DataObject
    Public bolDragDropBereitsVorhanden As Boolean = False

    '###############'
    ' Allgemeines  '
    '###############'

    '##########'
    ' Events  '
    '##########'
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        LabelInfoLeft.Width = 383
    End Sub

    Private Sub FrmCrypt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strPath As String = Environment.CommandLine

        Try
            ' Set before parsing so that any failure below leaves -1, which starts the interactive
            ' mode with the password panel.
            intmode = -1 'Reset
            ' Example: the command line "C:\Tools\app.exe" 1;C:\a.txt;D:\b becomes 1;C:\a.txt;D:\b
            ' after these three steps. Field 0 is the mode and every later field is a path.
            strPath = strPath.Substring(strPath.IndexOf(".exe"))
            strPath = strPath.Replace("""", "")
            strPath = strPath.Replace(".exe ", "")
            ' Without arguments the remaining text is ".exe", which cannot be converted to
            ' Integer. The Catch then keeps intmode at -1 and adds no items.
            intmode = strPath.Split(";")(0)

            ' Count is the number of characters here, so a bare mode such as "1" adds nothing,
            ' while "1;C:\a" adds one item.
            If strPath.Count > 2 Then
                ' Field 0 is the mode, so paths start at index 1. The Int16 counter limits this to
                ' 32767 fields.
                For intCounter As Int16 = 1 To strPath.Split(";").Count - 1
                    lvwDateien.Items.Add(strPath.Split(";")(intCounter))
                Next
            End If
        Catch ex As Exception
        End Try

        ' Any parsed mode other than -1 processes the listed items without asking for the
        ' password. It then ends the process before the form is shown, with exit code 1 when
        ' DoBoth throws and 0 otherwise.
        If intmode <> -1 Then
            boolDelete = False
            Try
                DoBoth()
            Catch ex As Exception
                Environment.Exit(1)
            End Try
            Environment.Exit(0)
        Else
            ' The panel is 1x1 and hidden in the designer. Docked to Fill, it covers every other
            ' control until the password is accepted.
            Panel_Password.Visible = True
            Panel_Password.Dock = DockStyle.Fill
        End If

    End Sub

    ''' <summary>
    ''' Diese Funktion wird Aufgerufen um die Auflistung (Listview) autaktualisieren falls neue Dateien/Ordner hinzugefügt
    ''' wurden - Oder entfernt.
    ''' </summary>
    ''' <param name="arylstElementeUebergeben">Es wird erwartet ein Arraylist zu übergeben</param>
    ''' <param name="lvwDateien">Es wird erwartet ein Listview zu übergeben</param>
    Private Sub ListeAnzeigen(ByVal arylstElementeUebergeben As ArrayList, ByVal lvwDateien As ListView)
        'alten Inhalt der globalen Variable wieder ausleeren
        strElementeAnzeigenEinzel = String.Empty
        'nun der globalen Variable das uebergebene Array zuweisen. Sonst kraeht es dann beim zugriff im For next??
        arylstElementeAnzeigenGesamt = arylstElementeUebergeben
        lvwDateien.Clear()
        'einzeln an globale Variable anhaengen ' - nun ueber die globale Variable die einzelnen Werte ueber die Schleife addieren
        For intCounter As Int32 = 0 To arylstElementeAnzeigenGesamt.Count - 1
            ' The passed list is assigned, not copied, so arylstElementeAnzeigenGesamt keeps
            ' referring to it after this call.
            lvwDateien.Items.Add(arylstElementeAnzeigenGesamt.Item(intCounter))
        Next
    End Sub
    ''' <summary>
    ''' Fügt dem Listview und der Arraylist die Elemente hinzu. Werden durch den Nutzer in einem OpenFileDialog ausgewählt
    ''' </summary>
    ''' <param name="sender">Btn_OpenFileDialog</param>
    ''' <param name="e">Fügt werte in der Arraylist & Listview hinzu</param>
    Private Sub BtnDateienHinzufuegen_Click(sender As Object, e As EventArgs) Handles btnDateienHinzufuegenVer.Click
        'Lokale Variable
        Dim lvwDateien As ListView = Me.lvwDateien
        ' This local refers to the same ArrayList as the field, so Clear below empties the field
        ' too.
        Dim arylstDateienHinzufuegenGesamt As ArrayList = arylstDateienHinzufuegenGesamtVer

        'Optionen für den OpenDialog festlegen.
        sysofdDateienSuchen.Filter = "Alle Dateien (*.*)|*.*"
        sysofdDateienSuchen.Title = "Datei auswählen"
        sysofdDateienSuchen.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        'Option zum mehr Dateien auswählbar setzen
        sysofdDateienSuchen.Multiselect = True
        'globale Variablen leeren, so das die nächste Ausgabe am folgenden Code nur diese erneut aufgerufenen Dateien anzeigt.
        'z.B. Zähler für Ausgaben von Hinweise bei doppelt hinzugefügten Daten
        intZaehlerHinuzfuegen = 0
        strDoppeteDateien = String.Empty

        'überprüfen, ob der Benutzer noch weitere Dateien hinzufügen möchte, dann diese anzeigen und hinzufügen. Benötige eneut einne Schleife, da sonst meinen array noch leer ist, wenn zukünftig doppelte Dateien hinzuegfügt werden :o?!
        '
        'Auflistung vor Erweiterung/dem Öffnen des Dialogs auslesen
        arylstDateienHinzufuegenGesamt.Clear()
        ' The ListView is the lasting state. This list is rebuilt from it, so removals and drops
        ' made elsewhere are taken into account.
        For intCounter As Int32 = 0 To lvwDateien.Items.Count - 1
            arylstDateienHinzufuegenGesamt.Add(lvwDateien.Items(intCounter).SubItems(0).Text.ToString)
        Next
        'Folgeaktion bei Auswahl/Drücken von OK
        If sysofdDateienSuchen.ShowDialog = DialogResult.OK Then
            'schleife Durchlaufen um alle Elemente einzeln anzuzeigen
            For intCounter As Int32 = 0 To sysofdDateienSuchen.FileNames.Length() - 1

                ' The duplicate check scans every entry, so it does not depend on this order.
                arylstDateienHinzufuegenGesamt.Sort()
                'Prüfen einer definierten Bedingung, welche angefügt wird. Und dies dann wiederum abgleichen, ob diese Datei bereits am Ziel / in der Liste existiert.
                For intCounter2 As Integer = 0 To arylstDateienHinzufuegenGesamt.Count - 1
                    If arylstDateienHinzufuegenGesamt.Item(intCounter2) = sysofdDateienSuchen.FileNames(intCounter) Then
                        bolZaehlerHinuzfuegen = True
                    End If
                Next
                'nun nach dem foor next abgleichen, ob die Datei bereits vorhanden war
                If bolZaehlerHinuzfuegen = True Then
                    'Erstmal zählen wieviele bereits vorhanden sind um dann die User entsprechend die Antwort zu übergeben
                    intZaehlerHinuzfuegen += 1
                    ' Paths are collected one per line for the message below.
                    ' intZaehlerHinuzfuegen decides between singular and plural wording.
                    strDoppeteDateien = strDoppeteDateien + sysofdDateienSuchen.FileNames(intCounter) & vbNewLine
                Else
                    If bolZaehlerHinuzfuegen = False Then
                        arylstDateienHinzufuegenGesamt.Add(Me.sysofdDateienSuchen.FileNames(intCounter))
                    End If
                End If
                'Am Ende der Schleife bolZähler wieder auf False setzen, sonst ist folge Abschnitt wieder True, egal ob ne doppelte da war oder net
                bolZaehlerHinuzfuegen = False
            Next

            If strDoppeteDateien <> String.Empty Then
                If intZaehlerHinuzfuegen = 1 Then
                    MessageBox.Show("Die Datei " & vbNewLine & vbNewLine & strDoppeteDateien & vbNewLine & "wurde nicht hinzugefügt, da sie bereits in der Auflistung enthalten ist.")
                ElseIf intZaehlerHinuzfuegen > 1 Then
                    MessageBox.Show("Die Dateien " & vbNewLine & vbNewLine & strDoppeteDateien & vbNewLine & "wurden nicht hinzugefügt, da sie bereits in der Auflistung enthalten sind.")
                End If
            End If
        End If


        ' This also runs when the dialog is cancelled. The list then equals the ListView contents
        ' and is shown unchanged.
        ListeAnzeigen(arylstDateienHinzufuegenGesamt, lvwDateien)
    End Sub

    ''' <summary>
    ''' Entfernt die markierten Elemente im Listview Dateien
    ''' </summary>
    ''' <param name="sender">btnAuswahlLoeschenVer</param>
    ''' <param name="e">Befehl zum löschen von Elementen wurde ausgeführt</param>
    Private Sub BtnAuswahlLoeschen_Click(sender As Object, e As EventArgs) Handles btnAuswahlLoeschenVer.Click
        'lokale Variablen hier auch auf ViewVariable setzen
        Dim lvwDateien As ListView = Me.lvwDateien
        'markierte Elemente auslesen
        lvwZuLoeschendeElemente = lvwDateien.SelectedItems

        'für debugging Zweck mein Array ausleeren
        arylstLoeschen.Clear()
        arylstBehalten.Clear()

        'über MSDN die aktuell vorhandenen Elenete im listview auslsen
        lvwDateiListeLesen = lvwDateien.Items
        For intC As Integer = 0 To lvwDateiListeLesen.Count - 1
            'Prüfen einer definierten Bedingung, Liste ARRAY ausleeren und mit neuen Werten füllen
            For intD As Integer = 0 To lvwZuLoeschendeElemente.Count - 1
                ' An item is removed if any selected item has its index. Example: with five items
                ' and indexes 1 and 3 selected, items 0, 2 and 4 are kept.
                If lvwZuLoeschendeElemente.Item(intD).Index = intC Then
                    bolZaehlerLoschen = True
                End If
            Next
            'nun nach dem FOR next abgleichen, ob der wert zu löschen war
            If bolZaehlerLoschen = True Then
                arylstLoeschen.Add(lvwDateiListeLesen.Item(intC).SubItems(0).Text.ToString)
            Else
                If bolZaehlerLoschen = False Then
                    arylstBehalten.Add(lvwDateiListeLesen.Item(intC).SubItems(0).Text.ToString)
                End If
            End If
            'Am Ende der Schleife bolZähler wieder auf False setzen, sonst ist folge Abschnitt wieder True, egal ob ne doppelte da war oder net
            bolZaehlerLoschen = False
        Next

        ' Only the kept items are passed on, so the ListView ends up holding them alone.
        ListeAnzeigen(arylstBehalten, lvwDateien)
    End Sub

    Private Sub LvwDateien_DragDrop(sender As Object, e As DragEventArgs) Handles lvwDateien.DragDrop
        Dim lvwDateien As ListView = Me.lvwDateien
        Dim arylstDateienHinzufuegenGesamt As ArrayList = arylstDateienHinzufuegenGesamtVer

        'Erstmal das Array leeren und Parameteranpassen
        arylstDateienHinzufuegenGesamt.Clear()
        'Auflistung vor Erweiterung/dem Öffnen des Dialogs auslesen
        For intCounter As Int32 = 0 To lvwDateien.Items.Count - 1
            arylstDateienHinzufuegenGesamt.Add(lvwDateien.Items(intCounter).SubItems(0).Text.ToString)
        Next

        DragDropElementeGesamt = TryCast(e.Data, DataObject)
        ' The drop list as a string array: Mono hands it over in this form only (GetFileDropList throws there).
        For Each itemDragDrop In CType(DragDropElementeGesamt.GetData(DataFormats.FileDrop), String())

            'Addiere aktuelkl bestehende ListviewItems + 1 - bei leer ist alles ok ds die Schleife nicht ausgefüpt wird
            If lvwDateien.Items.Count = 0 Then

            ElseIf lvwDateien.Items.Count >= 1 Then
                For intCounter2 As Integer = 0 To lvwDateien.Items.Count - 1
                    ' Each path is compared with the current ListView items, including those added
                    ' earlier in this same drop, so it appears at most once. Duplicates are
                    ' skipped without a message, unlike in the dialog.
                    If lvwDateien.Items(intCounter2).SubItems(0).Text.ToString = itemDragDrop Then
                        bolDragDropBereitsVorhanden = True
                    End If
                Next
            End If
            If bolDragDropBereitsVorhanden = False Then
                lvwDateien.Items.Add(itemDragDrop)
            End If

            'bolwert wieder zurücksetzen
            bolDragDropBereitsVorhanden = False
        Next

    End Sub

    Private Sub lvwDateien_DragOver(sender As Object, e As DragEventArgs) Handles lvwDateien.DragOver
        DragDropElementeGesamt = TryCast(e.Data, DataObject)
        If DragDropElementeGesamt IsNot Nothing Then
            If DragDropElementeGesamt.ContainsFileDropList() Then
                ' Only file drops get the Copy effect. Anything else keeps None, so DragDrop is
                ' raised only with a DataObject holding a file drop list.
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub


    Private Sub DoBoth() Handles btnCrypt.Click
        Try
            LabelInfoLeft.Visible = True
            LabelInfoLeft.BackColor = colorCynerenOrange
            TimerWorking.Start()
            For Each Element As ListViewItem In lvwDateien.Items
                ' GetAttributes throws for a missing path. The Catch below then skips all
                ' remaining items, and the list is not cleared.
                If File.GetAttributes(Element.Text).HasFlag(FileAttributes.Directory) Then ' Ordner?
                    ' DirSearch returns the complete file list of the folder tree before any file
                    ' is processed, so files written during this loop are not visited again.
                    For Each FileName As String In DirSearch(Element.Text)
                        If FileName.EndsWith(".cyneren") Then
                            AES_Decrypt(FileName)
                        Else
                            AES_Encrypt(FileName)
                        End If
                    Next
                Else 'File
                    If Element.Text.EndsWith(".cyneren") Then
                        AES_Decrypt(Element.Text)
                    Else
                        AES_Encrypt(Element.Text)
                    End If
                End If
            Next

            If boolError = True Then
                ShowInfo(LabelInfoLeft, "Fehler!")
                lvwDateien.Clear()
            Else
                ShowInfo(LabelInfoLeft, "Alle Dateien verarbeitet.")
                lvwDateien.Clear()
            End If

        Catch ex As Exception
            If intmode <> -1 Then Throw
            MsgBox("Fehler beim Verschlüsseln. " & ex.Message)
        End Try

        ' This runs after the Try, so in the interactive mode the dots animation also stops when
        ' processing fails.
        TimerWorking.Stop()
    End Sub

    Private Function DirSearch(ByVal sDir As String) As List(Of String)
        Dim files As New List(Of String)
        Try
            For Each f As String In Directory.GetFiles(sDir)
                files.Add(f)
            Next
            For Each d As String In Directory.GetDirectories(sDir)
                files.AddRange(DirSearch(d))
            Next
        Catch excpt As Exception
            MessageBox.Show(excpt.Message)
        End Try
        Return files
    End Function

    Private Sub ShowInfo(lblShow As Label, strText As String)
        ' The colour follows boolError. TimerResetHighlight hides the label again after 2500 ms.
        If boolError = True Then
            lblShow.BackColor = Color.Red
        Else
            lblShow.BackColor = Color.Green
        End If

        lblShow.Visible = True
        lblShow.Text = strText
        TimerResetHighlight.Start()
    End Sub

    Private Sub BtnClearVer_Click(sender As Object, e As EventArgs) Handles btnClearVer.Click
        lvwDateien.Clear()
    End Sub

    Private Sub TimerResetHighlight_Tick(sender As Object, e As EventArgs) Handles TimerResetHighlight.Tick
        LabelInfoLeft.Visible = False
        Label_PWInfo.Visible = False
        TimerResetHighlight.Stop()
    End Sub

    Private Sub Button_PWAbort_Click(sender As Object, e As EventArgs) Handles Button_PWAbort.Click
        ' Button_PWAbort is also the form's CancelButton, so Esc ends the program as well.
        Environment.Exit(0)
    End Sub

    Private Sub Button_PWOK_Click(sender As Object, e As EventArgs) Handles Button_PWOK.Click
        If TextBoxPassword.Text = "<PASSWORT>" Then
            Panel_Password.Visible = False
            ' The designer makes Button_PWOK the AcceptButton. Clearing it stops Enter from
            ' reaching the hidden password button after unlocking.
            Me.AcceptButton = Nothing
        Else
            Label_PWInfo.Visible = True
            TimerResetHighlight.Start()
            ' A wrong entry is cleared, and Label_PWInfo stays visible until TimerResetHighlight
            ' hides it.
            TextBoxPassword.Text = ""
            TextBoxPassword.Focus()
        End If
    End Sub

    Private Sub frmCrypt_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Focus is set here rather than in Load because a control cannot take focus before the
        ' form is visible.
        TextBoxPassword.Focus()
    End Sub

    Private Sub TimerWorking_Tick(sender As Object, e As EventArgs) Handles TimerWorking.Tick
        Dim strText As String = ""
        ' The counter cycles 1, 2, 3, 0, so the loop below writes 2, 3, 4 and then 1 dot, one step
        ' every 350 ms.
        If intCounter < 3 Then
            intCounter += 1
        Else
            intCounter = 0
        End If
        For x = 0 To intCounter
            strText += "."
        Next

        strText = "Daten werden verarbeitet " & strText
        LabelInfoLeft.Text = strText
    End Sub

End Class
