Imports System.Text.RegularExpressions
Imports System.IO

Imports Ionic.Zip
Imports WinSCP
Imports System.Data.SqlClient

''' <summary>
''' Collects files together with a user name and a reason, packs each file into a 7z archive (with a
''' zip fallback), encrypts each archive through Datacrypt, and uploads the resulting staging folder
''' with WinSCP over FTP, FTPS or SFTP. The upload runs on a worker thread, while ButtonEvent polls
''' the shared flags boolUploadFinished, boolError and boolAbort and the shared value
''' intUploadProgress on the UI thread. Settings live in dictSettings, which ReadSettings fills from
''' the ini file and SaveSettings writes back (ProxyPW encrypted with Crypto3Des); edits in the
''' option controls flow in through UpdateSettings. A command line of the form
''' "mode;name;file;file…" with mode 1 decrypts the listed files without showing the window and ends
''' the process. The options panel also tests the FTP connection, SQL Server logins and a backup
''' path, and it can run a stored procedure whose returned backup file path is added to the upload
''' list.
''' </summary>
Public Class SafeUpload
    ''' <summary>
    ''' ReadSettings falls back to Config.ini_Inactive in the same folder when this file is missing,
    ''' but SaveSettings always writes to this path.
    ''' </summary>
    Dim strIniPath As String = Application.StartupPath + "\Config.ini"
    ''' <summary>
    ''' Filled line by line from the ini file as key=value pairs. Reading a key that the file did
    ''' not contain throws KeyNotFoundException, which the surrounding Try blocks catch.
    ''' </summary>
    Dim dictSettings As New Dictionary(Of String, String)

    ''' <summary>
    ''' Path of the current daily log file, set by CreateLog. WriteToLog relies on the 10 characters
    ''' before ".txt" being the date string, so it can detect a day change.
    ''' </summary>
    Dim strLogPath As String
    ''' <summary>
    ''' Local staging folder with a trailing backslash, created by prepareUpload. The whole folder
    ''' is what PutFiles sends, and it is deleted again on error or abort.
    ''' </summary>
    Dim strUploadDirectory As String
    ''' <summary>
    ''' Same folder name without path or trailing backslash; after PutFiles it names the remote
    ''' subfolder under Upload/ that is moved or removed.
    ''' </summary>
    Dim strUploadFolder As String
    Dim strText As String
    Dim strLogString As String

    Dim intTickcounter As Integer
    ''' <summary>
    ''' -1 when the command line could not be parsed; only 1 changes startup behaviour.
    ''' </summary>
    Dim intMode As Integer

    ''' <summary>
    ''' These flags are written by the upload thread and read by the polling loop in ButtonEvent,
    ''' and the reverse for boolAbort.
    ''' </summary>
    Dim boolError As Boolean
    Dim boolUploadFinished As Boolean
    Dim boolAbort As Boolean

    ''' <summary>
    ''' Percentage from 0 to 100, set by SessionFileTransferProgress on the upload thread.
    ''' </summary>
    Dim intUploadProgress As Integer

    ''' <summary>
    ''' Progress text built by the UI loop; WinSCPUpload inspects it after the transfer to detect a
    ''' run that stayed at 0%.
    ''' </summary>
    Dim strSpecialText As String

    ''' <summary>
    ''' Used as the SFTP host key only when the SSH setting is empty; getHostKey can replace it at
    ''' run time.
    ''' </summary>
    Dim localSshHostKeyFingerprint As String = "ssh-ed25519 255 <HOST_KEY_FINGERPRINT>"
    Dim strHost As String = "upload.example"
    ''' <summary>
    ''' getSessionOptions overwrites this per protocol on every call.
    ''' </summary>
    Dim strUser As String = "uploaduser"
    Dim strPassword As String = "<FTP_PASSWORD>"
    ''' <summary>
    ''' Key for Crypto3Des, which encrypts only the ProxyPW value in the ini file.
    ''' </summary>
    Public str3DesPW As String = "<SETTINGS_KEY>"

    Public boolCrypting = False
    ''' <summary>
    ''' True while ReadSettings assigns values to the option controls, so the TextChanged handlers
    ''' calling UpdateSettings do not copy half-filled controls back into dictSettings.
    ''' </summary>
    Dim boolFirstSetSettings As Boolean = False

    ''' <summary>
    ''' Login used by every SQL connection string in this class.
    ''' </summary>
    Dim strActSQLUser As String = "Cyneren"
    ''' <summary>
    ''' Replaced at run time by whatever is typed into TB_SQLPW; that value is kept only in memory.
    ''' </summary>
    Dim strActSQLPassword As String = "<SQL_PASSWORD>"

    ''' <summary>
    ''' Set by CheckSQLServer when the login failed because of credentials rather than reachability;
    ''' bt_checkSQL_Click then offers the password field.
    ''' </summary>
    Dim boolWrongSQLPW = False

    Dim strName As String

    Dim colorWhite As Color = ColorTranslator.FromHtml("#f8f7fa")
    Dim colorBlack As Color = ColorTranslator.FromHtml("#404040")
    Dim colorGray As Color = ColorTranslator.FromHtml("#708090")
    Dim colorBlue As Color = ColorTranslator.FromHtml("#1970BD")
    Dim colorRed As Color = ColorTranslator.FromHtml("#E42E49")
    Dim colorGreen As Color = ColorTranslator.FromHtml("#00915E")
    Dim colorOrange As Color = ColorTranslator.FromHtml("#F28E00")

    ''' <summary>
    ''' State shared by the list handlers below: ListeAnzeigen, the add and remove buttons, and drag
    ''' and drop all rebuild lvwDateien from these ArrayLists.
    ''' </summary>
    Public arylstElementeUebergeben As ArrayList
    Public arylstElementeAnzeigenGesamt As New ArrayList
    Public strElementeAnzeigenEinzel As String = String.Empty
    Public sysofdDateienSuchen As New OpenFileDialog
    Public arylstDateienHinzufuegenGesamt As New ArrayList
    Public bolZaehlerHinuzfuegen As Boolean = False
    Public intZaehlerHinuzfuegen As Integer = 0
    Public strDoppeteDateien As String = String.Empty
    Public lvwDateiListeLesen As ListView.ListViewItemCollection
    Public lvwZuLoeschendeElemente As ListView.SelectedListViewItemCollection
    Public arylstLoeschen As New ArrayList
    Public arylstBehalten As New ArrayList
    Public bolZaehlerLoschen As Boolean = False
    ''' <summary>
    ''' Snapshot of the list paths taken by ButtonEvent; prepareUpload iterates over it in both
    ''' phases.
    ''' </summary>
    Public arylstDateiListeFertig As New ArrayList
    Public strFehlerUebertragung As String = String.Empty
    Public strFTPPfadQuelle As String = String.Empty
    ''' <summary>
    ''' Remote base folder. getSessionOptions switches it to the SFTP layout when SFTP is chosen,
    ''' and btnTest_Click sets it for each protocol.
    ''' </summary>
    Public strFtpBasePath As String = "/httpdocs/CynerenFTP/"
    Public strFTPDateiName As String = String.Empty
    Public strFTPBenutzerName As String = ""
    Public strFTPBenutzerSchluessel As String = ""
    Public DragDropElementeGesamt As DataObject
    Public bolDragDropBereitsVorhanden As Boolean = False


    ''' <summary>
    ''' Settings are read before the log and command line are handled, so dictSettings exists when
    ''' "Name" is assigned below and when TryFillNamefromSQL builds its connection.
    ''' </summary>
    Private Sub SafeUpload_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblDate.Text = Date.Now.ToString()
        ReadSettings()
        CreateLog()
        showMessage(1)

        Try
            intMode = -1
            ' Environment.CommandLine contains the executable path as well, so everything up to
            ' ".exe" is cut off and quotes and spaces are trimmed. For example, "…\SafeUpload.exe"
            ' 1;User;C:\a.txt becomes 1;User;C:\a.txt, which gives mode 1, name User and one file.
            Dim strCommandLine As String = Environment.CommandLine
            strCommandLine = strCommandLine.Substring(strCommandLine.IndexOf(".exe") + 4).Trim(""""c, " "c)
            ' Without arguments the text is empty, the conversion to Integer throws, and intMode
            ' stays -1; the Catch swallows the error.
            intMode = strCommandLine.Split(";")(0)
            dictSettings("Name") = strCommandLine.Split(";")(1)

            ' Count here is the number of characters in the string, while the loop bound uses the
            ' number of ;-separated parts, so files are taken from the third part onwards.
            If strCommandLine.Count > 2 Then
                For i As Int16 = 2 To strCommandLine.Split(";").Count - 1
                    lvwDateien.Items.Add(strCommandLine.Split(";")(i))
                Next
            End If
        Catch ex As Exception

        End Try
        ' Mode 1 runs without a visible window, decrypts each listed file and ends the process
        ' with exit code 1 on any error and 0 otherwise, so the normal form is never used in this
        ' mode.
        If intMode = 1 Then
            Me.Visible = False

            Try
                For Each item As ListViewItem In lvwDateien.Items
                    Datacrypt.AES_Decrypt(item.Text)
                Next
                If Datacrypt.boolError Then Environment.Exit(1) 'AES_Decrypt meldet eine fehlerhafte Datei nur über boolError
            Catch ex As Exception
                Environment.Exit(1)
            End Try
            Environment.Exit(0)
        End If

        ' Pre-fills the name box from the database; this is skipped in mode 1 because the process
        ' has already exited.
        TryFillNamefromSQL()
    End Sub

    Private Sub Timer_Time_Tick(sender As Object, e As EventArgs) Handles Timer_Time.Tick
        lblDate.Text = Date.Now()
    End Sub

    ''' <summary>
    ''' Codes 2, 3, 4 and 6 show a red message and start Timer_ResetMsg, whose tick restores message
    ''' 1. Code 5 stays green until another message replaces it.
    ''' </summary>
    Private Sub showMessage(intNumber As Int16)
        Select Case (intNumber)
            Case 1
                lblMsg.Text = "Ziehen Sie Dateien zum Hochladen auf das Datenfeld."
                MsgWhite()
            Case 2
                lblMsg.Text = "Bitte tragen sie vor dem Hochladen ihren Namen ein."
                MsgRed()
                Timer_ResetMsg.Start()
            Case 3
                lblMsg.Text = "Bitte tragen sie vor dem Hochladen einen Grund ein."
                MsgRed()
                Timer_ResetMsg.Start()
            Case 4
                lblMsg.Text = "Sie haben keine Dateien zum Hochladen angegeben."
                MsgRed()
                Timer_ResetMsg.Start()
            Case 5
                lblMsg.Text = "Backup wurde erstellt und kann jetzt hochgeladen werden."
                lblMsg.BackColor = colorGreen
                lblMsg.ForeColor = colorWhite
            Case 6
                lblMsg.Text = "Fehler beim Erstellen des Backups."
                MsgRed()
                Timer_ResetMsg.Start()
        End Select
    End Sub
    Private Sub MsgWhite()
        lblMsg.BackColor = colorGray
        lblMsg.ForeColor = colorWhite
    End Sub

    Private Sub MsgRed()
        lblMsg.BackColor = colorRed
        lblMsg.ForeColor = colorWhite
    End Sub

    ''' <summary>
    ''' Toggles the options panel. Closing it saves the settings and re-queries the name. Opening it
    ''' re-reads the ini file, which discards unsaved control edits, and hides the upload button so
    ''' no transfer can start meanwhile.
    ''' </summary>
    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles btnOptions.Click
        Panel_Options.Size = New Size(392, 800)

        If Panel_Options.Visible = True Then
            Panel_Options.Visible = False
            SaveSettings()

            btnDateienUebertragen.Enabled = True
            lblMsg.Visible = True
            btnDateienUebertragen.Visible = True
            grpLog.Visible = True
            btnTest.Visible = False
            bt_CheckPath.Visible = False
            bt_checkSQL.Visible = False
            TryFillNamefromSQL()

        Else
            Panel_Options.Visible = True
            btnTest.Visible = True

            ReadSettings()
            btnDateienUebertragen.Enabled = False
            lblMsg.Visible = False
            btnDateienUebertragen.Visible = False
            grpLog.Visible = False

            ' Which test buttons appear depends on whether the SQL sub-panel or the FTP view was
            ' last selected.
            If Panel_SQLOptionen.Visible = True Then
                btnTest.Visible = False
                bt_CheckPath.Visible = True
                bt_checkSQL.Visible = True
            Else

                bt_CheckPath.Visible = False
                bt_checkSQL.Visible = False
                btnTest.Visible = True
            End If

        End If


    End Sub

    ''' <summary>
    ''' UpdateSettings runs first so the current control values reach dictSettings before the file
    ''' is rewritten. The file is replaced completely with a [Settings] header and one key=value
    ''' line per dictionary entry.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            UpdateSettings()
            Dim crt As New Crypto3Des(str3DesPW)
            Dim writer As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strIniPath, False)
            writer.WriteLine("[Settings]")
            writer.WriteLine("")
            For Each row As KeyValuePair(Of String, String) In dictSettings
                ' Only the proxy password is stored encrypted; every other value is written as
                ' plain text.
                If row.Key = "ProxyPW" Then
                    Dim encPW As String = crt.EncryptData(row.Value)
                    writer.WriteLine(row.Key & "=" & encPW)
                Else
                    writer.WriteLine(row.Key & "=" & row.Value)
                End If
            Next
            writer.Close()
        Catch ex As Exception
            MsgBox("Fehler beim Speichern der Einstellungen. " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears dictSettings and rebuilds it from the file. Lines without '=' (the section header and
    ''' blank lines) are skipped, and a duplicate key makes Add throw, which ends reading silently.
    ''' </summary>
    Private Sub ReadSettings()
        Try
            Dim crt As New Crypto3Des(str3DesPW)

            dictSettings.Clear()
            Dim strPW As String
            Dim IniContent() As String
            If File.Exists(strIniPath) Then
                IniContent = File.ReadAllLines(strIniPath)
            Else
                IniContent = File.ReadAllLines(Replace(strIniPath, "\Config.ini", "\Config.ini_Inactive"))
            End If


            For Each Line In IniContent
                If Line.Contains("=") Then
                    ' The ProxyPW line is handled by removing its prefix instead of splitting on
                    ' '=', so an encrypted value that contains '=' stays whole. An empty value is
                    ' stored without decryption.
                    If Line.Contains("ProxyPW") Then
                        strPW = Replace(Line.ToString, "ProxyPW=", Nothing).Trim
                        If Not strPW = "" Then
                            strPW = crt.DecryptData(strPW)
                        End If
                        dictSettings.Add("ProxyPW", strPW)
                    Else
                        ' For all other lines only the text before the first '=' and up to the
                        ' second '=' is kept, so a value containing '=' is cut short.
                        Dim lineSplit() As String = Line.Split("=")
                        dictSettings.Add(lineSplit(0).Trim, lineSplit(1).Trim)
                    End If
                End If
            Next

            ' Blocks UpdateSettings while the controls below change, because each assignment
            ' raises a change event.
            boolFirstSetSettings = True

            tb_ProxyServer.Text = dictSettings("ProxyServer")
            tb_ProxyUser.Text = dictSettings("ProxyUser")
            tb_ProxyPW.Text = dictSettings("ProxyPW")
            cb_Protocol.SelectedItem = dictSettings("Protocol")
            cb_Proxy.SelectedItem = dictSettings("Proxy")

            ' The SQL keys are read in their own Try, so an ini file without them still loads the
            ' FTP and proxy values.
            Try
                TB_SQL.Text = dictSettings("SQLServer")
                TB_DB.Text = dictSettings("SQLDB")
                TB_Path.Text = dictSettings("BackupPath")
            Catch ex As Exception

            End Try


            boolFirstSetSettings = False
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The ArrayList passed in becomes arylstElementeAnzeigenGesamt by reference, and the list view
    ''' is cleared and refilled from it in order.
    ''' </summary>
    Private Sub ListeAnzeigen(ByVal arylstElementeUebergeben As ArrayList)

        strElementeAnzeigenEinzel = String.Empty
        arylstElementeAnzeigenGesamt = arylstElementeUebergeben
        lvwDateien.Clear()

        For intZaehlerAnzeigen = 0 To arylstElementeAnzeigenGesamt.Count - 1
            lvwDateien.Items.Add(arylstElementeAnzeigenGesamt(intZaehlerAnzeigen))
        Next intZaehlerAnzeigen

    End Sub

    ''' <summary>
    ''' Collects the paths already in the list, then adds each selected file unless the exact same
    ''' path string is already present. Because new paths are appended as they are accepted, a file
    ''' picked twice in one dialog is caught as well.
    ''' </summary>
    Private Sub btnDateienHinzufuegen_Click(sender As Object, e As EventArgs) Handles btnDateienHinzufuegen.Click
        sysofdDateienSuchen.Filter = "Alle Dateien (*.*)|*.*"
        sysofdDateienSuchen.Title = "Datei auswählen"
        sysofdDateienSuchen.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        sysofdDateienSuchen.Multiselect = True
        intZaehlerHinuzfuegen = 0
        strDoppeteDateien = String.Empty
        arylstDateienHinzufuegenGesamt.Clear()

        For intZaehlerDateienHinzufuegen = 0 To lvwDateien.Items.Count - 1
            arylstDateienHinzufuegenGesamt.Add(lvwDateien.Items(intZaehlerDateienHinzufuegen).SubItems(0).Text.ToString)
        Next intZaehlerDateienHinzufuegen

        If sysofdDateienSuchen.ShowDialog = DialogResult.OK Then

            For intZaehlerDateienHinzufuegen = 0 To sysofdDateienSuchen.FileNames.Length - 1
                arylstDateienHinzufuegenGesamt.Sort()
                For intZaehlerBereitVorhanden = 0 To arylstDateienHinzufuegenGesamt.Count - 1

                    ' Plain string equality, so the same file written with different letter case
                    ' counts as a new entry.
                    If (arylstDateienHinzufuegenGesamt(intZaehlerBereitVorhanden) = sysofdDateienSuchen.FileNames(intZaehlerDateienHinzufuegen)) Then
                        bolZaehlerHinuzfuegen = True
                    End If
                Next intZaehlerBereitVorhanden

                If bolZaehlerHinuzfuegen = True Then
                    intZaehlerHinuzfuegen += 1
                    strDoppeteDateien += sysofdDateienSuchen.FileNames(intZaehlerDateienHinzufuegen) & Chr(13) & Chr(10)
                ElseIf bolZaehlerHinuzfuegen = False Then
                    arylstDateienHinzufuegenGesamt.Add(sysofdDateienSuchen.FileNames(intZaehlerDateienHinzufuegen))
                End If

                bolZaehlerHinuzfuegen = False

            Next intZaehlerDateienHinzufuegen
            ' The count chooses the singular or plural wording; rejected paths are listed one per
            ' line.
            If strDoppeteDateien <> String.Empty Then
                If intZaehlerHinuzfuegen = 1 Then
                    MessageBox.Show("Die Datei " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & strDoppeteDateien & Chr(13) & Chr(10) & "wurde nicht hinzugefügt, da sie bereits in der Auflistung enthalten ist.")
                ElseIf intZaehlerHinuzfuegen > 1 Then
                    MessageBox.Show("Die Dateien " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & strDoppeteDateien & Chr(13) & Chr(10) & "wurden nicht hinzugefügt, da sie bereits in der Auflistung enthalten sind.")
                End If
            End If
        End If

        ' Also runs when the dialog is cancelled, which redisplays the current paths.
        ListeAnzeigen(arylstDateienHinzufuegenGesamt)
    End Sub

    ''' <summary>
    ''' Splits the rows by index into keep and delete lists and redisplays only the kept paths. For
    ''' example, with rows 0 to 3 and rows 1 and 3 selected, rows 0 and 2 remain.
    ''' </summary>
    Private Sub btnAuswahlLoeschen_Click(sender As Object, e As EventArgs) Handles btnAuswahlLoeschen.Click
        lvwZuLoeschendeElemente = lvwDateien.SelectedItems
        arylstLoeschen.Clear()
        arylstBehalten.Clear()

        lvwDateiListeLesen = lvwDateien.Items

        For intZaehlerListeLesen = 0 To lvwDateiListeLesen.Count - 1
            For intZaehlerLoeschen = 0 To lvwZuLoeschendeElemente.Count - 1
                If lvwZuLoeschendeElemente(intZaehlerLoeschen).Index = intZaehlerListeLesen Then

                    bolZaehlerLoschen = True
                End If
            Next intZaehlerLoeschen

            If bolZaehlerLoschen = True Then
                arylstLoeschen.Add(lvwDateiListeLesen(intZaehlerListeLesen).SubItems(0).Text.ToString)
            ElseIf bolZaehlerLoschen = False Then
                arylstBehalten.Add(lvwDateiListeLesen(intZaehlerListeLesen).SubItems(0).Text.ToString)
            End If
            bolZaehlerLoschen = False
        Next intZaehlerListeLesen
        ListeAnzeigen(arylstBehalten)
    End Sub


    ''' <summary>
    ''' Adds each dropped path unless a row with the exact same text exists. Rows added earlier in
    ''' the same drop are checked too, so duplicates inside one drop are skipped.
    ''' </summary>
    Private Sub lvwDateien_DragDrop(sender As Object, e As DragEventArgs) Handles lvwDateien.DragDrop
        arylstDateienHinzufuegenGesamt.Clear()
        Dim i As Integer
        For i = 0 To lvwDateien.Items.Count - 1
            arylstDateienHinzufuegenGesamt.Add(lvwDateien.Items(i).SubItems(0).Text.ToString)
        Next i
        DragDropElementeGesamt = TryCast(e.Data, DataObject)
        For Each s As String In DragDropElementeGesamt.GetFileDropList()

            If lvwDateien.Items.Count = 0 Then

            ElseIf lvwDateien.Items.Count > 0 Then
                For intZaehlerDragDropBereitsVorhanden = 0 To lvwDateien.Items.Count - 1
                    If lvwDateien.Items(intZaehlerDragDropBereitsVorhanden).SubItems(0).Text.ToString = s Then
                        bolDragDropBereitsVorhanden = True
                    End If
                Next intZaehlerDragDropBereitsVorhanden
            End If
            If bolDragDropBereitsVorhanden = False Then
                lvwDateien.Items.Add(s)
            End If
            bolDragDropBereitsVorhanden = False
        Next
    End Sub

    ''' <summary>
    ''' Copy is allowed only for file lists; for other data the effect stays at its default and the
    ''' drop is refused.
    ''' </summary>
    Private Sub lvwDateien_DragOver(sender As Object, e As DragEventArgs) Handles lvwDateien.DragOver
        DragDropElementeGesamt = TryCast(e.Data, DataObject)

        If DragDropElementeGesamt IsNot Nothing Then
            If DragDropElementeGesamt.ContainsFileDropList() Then
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub
    ''' <summary>
    ''' The button text acts as the mode: decrypt, encrypt, cancel and exit each short-circuit here,
    ''' and any other text starts a new upload after checking that the name, the reason and the list
    ''' are filled in.
    ''' </summary>
    Private Sub ButtonEvent()
        If btnDateienUebertragen.Text = "Entschlüsseln" Then
            Decrypt()
            Exit Sub
        End If
        If btnDateienUebertragen.Text = "Verschlüsseln" Then
            Encrypt()
            Exit Sub
        End If
        If btnDateienUebertragen.Text = "Abbrechen" Then
            ' The abort runs through Timer_Abort so this click handler returns first; the flag
            ' also lets the progress handler cancel the running transfer.
            boolAbort = True
            Timer_Abort.Start()
            Exit Sub
        End If
        If btnDateienUebertragen.Text = "Beenden" Then
            Environment.Exit(0)
        End If

        If String.IsNullOrEmpty(tbName.Text) Then
            showMessage(2)
            Exit Sub
        End If

        If String.IsNullOrEmpty(tbGrund.Text) Then
            showMessage(3)
            Exit Sub
        End If


        If lvwDateien.Items.Count = 0 Then
            showMessage(4)
            Exit Sub
        End If

        btnDateienUebertragen.Text = "Bitte warten..."
        btnDateienUebertragen.BackColor = Color.FromArgb(0, 102, 153)
        btnDateienUebertragen.ForeColor = Color.FromArgb(153, 204, 255)
        btnOptions.Enabled = False
        Panel_Upload.Visible = True
        Panel_Upload.Size = New Size(392, 285)
        ' Repaints the form before the blocking archive work in prepareUpload.
        Application.DoEvents()

        lvwDateiListeLesen = lvwDateien.Items
        If arylstDateiListeFertig IsNot Nothing Then arylstDateiListeFertig.Clear()
        If lvwDateiListeLesen.Count > 0 Then
            For intZaehlerListeLesen = 0 To lvwDateiListeLesen.Count - 1
                arylstDateiListeFertig.Add(lvwDateiListeLesen(intZaehlerListeLesen).SubItems(0).Text.ToString)
            Next
        End If


        ' Marks the first progress label in Panel_Upload as in progress; each later NextMessage
        ' call advances the step display.
        NextMessage()

        prepareUpload()

        ' prepareUpload reports failure only through boolError; the staging folder is then removed
        ' and the button becomes an exit button.
        If boolError = True Then
            btnDateienUebertragen.Text = "Beenden"
            btnDateienUebertragen.BackColor = Color.FromArgb(0, 143, 215)
            btnDateienUebertragen.ForeColor = Color.FromArgb(248, 247, 250)
            Try
                IO.Directory.Delete(strUploadDirectory, True)
            Catch ex As Exception

            End Try
            Exit Sub
        Else

            btnDateienUebertragen.Text = "Abbrechen"
            btnDateienUebertragen.BackColor = Color.FromArgb(242, 142, 0)
            btnDateienUebertragen.ForeColor = Color.FromArgb(248, 247, 250)
            btnDateienUebertragen.Enabled = True
            btnDateienUebertragen.BringToFront()

            ' Starts the worker thread and spins here until WinSCPUpload sets boolUploadFinished.
            ' DoEvents keeps the form responsive and lets the cancel click reach this handler
            ' again while the loop runs.
            startUpload()
            Do Until boolUploadFinished = True
                strSpecialText = "Dateien hochladen (" & intUploadProgress & "%)"
                lblSpecial4.Text = strSpecialText
                System.Windows.Forms.Application.DoEvents()
            Loop
            If boolError = False Then
                lblSpecial4.Text = "Dateien hochgeladen"
                NextMessage()
            End If


        End If

        btnDateienUebertragen.Text = "Beenden"
        btnDateienUebertragen.BackColor = Color.FromArgb(0, 143, 215)
        btnDateienUebertragen.ForeColor = Color.FromArgb(248, 247, 250)
        btnStartOver.Visible = True
        btnStartOver.BringToFront()
        lblTrenner.Visible = True
        lblTrenner.BringToFront()
        If boolError Then
            lblSpecial3.Visible = True
            lblSpecial3.Text = "Fehler !"
            Try
                IO.Directory.Delete(strUploadDirectory, True)
            Catch ex As Exception

            End Try
            Exit Sub
        Else
            ' Two calls tick off the remaining step labels in Panel_Upload.
            NextMessage()
            NextMessage()

            ' Flashes the window only when it is minimized, so a user who switched away notices
            ' that the upload is complete.
            If Me.WindowState = FormWindowState.Minimized Then
                Dim hwnd As IntPtr = Process.GetCurrentProcess().MainWindowHandle
                WindowsApi.FlashWindow(hwnd, True, True, 5)
            End If
        End If
    End Sub


    Private Sub btnDateienUebertragen_Click(sender As Object, e As EventArgs) Handles btnDateienUebertragen.Click

        ButtonEvent()


    End Sub

    ''' <summary>
    ''' Removes the local staging folder and ends the process with code 1 in every case, including
    ''' when the deletion fails.
    ''' </summary>
    Public Sub AbortUpload()
        Try
            If IO.Directory.Exists(strUploadDirectory) Then
                IO.Directory.Delete(strUploadDirectory, True)
                WriteToLog("--- Datenübertragung wurde vom Nutzer abgebrochen ---")
            End If

            MsgBox("Die Übertragung der Daten wurde abgebrochen.")
        Catch ex As Exception
            MsgBox("Fehler beim löschen der Temporären Dateien. " & ex.Message)
        End Try
        Environment.Exit(1)
    End Sub

    ''' <summary>
    ''' Runs the transfer on its own thread so the polling loop in ButtonEvent can keep the form
    ''' alive.
    ''' </summary>
    Public Sub startUpload()
        Dim UploadThread As New Threading.Thread(AddressOf WinSCPUpload)
        UploadThread.Start()
    End Sub

    ''' <summary>
    ''' Works in two phases. First it creates the staging folder and writes the log and protocol
    ''' file; then it creates an archive of each file and encrypts it. Failure in either phase sets
    ''' boolError and stops.
    ''' </summary>
    Private Sub prepareUpload()
        Dim strFilename As String = ""

        Try
            dictSettings("Name") = tbName.Text
            ' The folder name is the name, the date and the hour followed by the unpadded minutes.
            ' For example, name Test at 14:07 gives Test_<date>_147, and at 9:05 gives
            ' Test_<date>_95.
            strUploadFolder = dictSettings("Name") & "_" & Now.Date & "_" & Now.TimeOfDay.Hours & Now.TimeOfDay.Minutes
            strUploadDirectory = Application.StartupPath & "\" & dictSettings("Name") & "_" & Now.Date & "_" & Now.TimeOfDay.Hours & Now.TimeOfDay.Minutes & "\"
            IO.Directory.CreateDirectory(strUploadDirectory)

            ' This local variable hides the class field, so the AppendAllText calls below write
            ' into Protokoll.txt inside the staging folder, which is uploaded, while WriteToLog
            ' still writes to the daily log.
            Dim strLogPath As String = strUploadDirectory & "Protokoll.txt"
            Dim fst As IO.FileStream = File.Create(strLogPath)
            fst.Close()

            WriteToLog("--------------------------")
            WriteToLog("Datenübertragung:")
            WriteToLog(Date.Now)
            WriteToLog("Name: " & tbName.Text)
            WriteToLog("Grund: " & tbGrund.Text)

            WriteToLog("Dateien:")

            IO.File.AppendAllText(strLogPath, Date.Now)
            IO.File.AppendAllText(strLogPath, Environment.NewLine & "Name: " & tbName.Text)
            IO.File.AppendAllText(strLogPath, Environment.NewLine & "Grund: " & tbGrund.Text)

            IO.File.AppendAllText(strLogPath, Environment.NewLine & "----------------------")

            IO.File.AppendAllText(strLogPath, Environment.NewLine & "Dateien: ")

            For intZaehlerListeLesen = 0 To arylstDateiListeFertig.Count - 1
                ' Takes the part after the last \ or /. For "C:\Data\db.bak" the last separator is
                ' at index 7 and the length is 14, so Substring(8, 6) gives "db.bak".
                strFilename = arylstDateiListeFertig(intZaehlerListeLesen).ToString.Substring(arylstDateiListeFertig(intZaehlerListeLesen).ToString.LastIndexOfAny("\/".ToCharArray) + 1, arylstDateiListeFertig(intZaehlerListeLesen).ToString.Length - 1 - arylstDateiListeFertig(intZaehlerListeLesen).ToString.LastIndexOfAny("\/".ToCharArray))
                Dim infoReader As System.IO.FileInfo
                infoReader = New System.IO.FileInfo(arylstDateiListeFertig(intZaehlerListeLesen).ToString)
                ' For a folder or a missing path, Length throws, so the size is replaced with a
                ' note that the folder size cannot be computed.
                Try
                    WriteToLog(strFilename & " | Änderungsdatum: " & infoReader.LastWriteTime.ToString & " | Größe: " & FormatBytes(infoReader.Length))
                Catch ex As Exception
                    WriteToLog(strFilename & " | Änderungsdatum: " & infoReader.LastWriteTime.ToString & " | Größe: " & "Ordnergröße kann nicht berechnet werden")
                End Try
                Try
                    IO.File.AppendAllText(strLogPath, Environment.NewLine & strFilename & " | Änderungsdatum: " & infoReader.LastWriteTime.ToString & " | Größe: " & FormatBytes(infoReader.Length))
                Catch ex As Exception
                    IO.File.AppendAllText(strLogPath, Environment.NewLine & strFilename & " | Änderungsdatum: " & infoReader.LastWriteTime.ToString & " | Größe: " & "Ordnergröße kann nicht berechnet werden")
                End Try

            Next intZaehlerListeLesen
            NextMessage()
        Catch ex As Exception
            MsgBox("Fehler beim Erstellen des Protokolls" & ex.Message)
            boolError = True
            Exit Sub
        End Try

        Try
            showMessage(5)
            ' Each entry is archived by the 7za.exe next to the executable, started hidden through
            ' cmd. The code waits until it exits and checks that the .7z file exists.
            For intZaehlerListeLesen = 0 To arylstDateiListeFertig.Count - 1

                Dim strZipName = arylstDateiListeFertig(intZaehlerListeLesen).ToString.Substring(arylstDateiListeFertig(intZaehlerListeLesen).ToString.LastIndexOfAny("\/".ToCharArray) + 1, arylstDateiListeFertig(intZaehlerListeLesen).ToString.Length - 1 - arylstDateiListeFertig(intZaehlerListeLesen).ToString.LastIndexOfAny("\/".ToCharArray))
                Dim Zippath As String = strUploadDirectory & strZipName & ".7z"

                Dim procZip As New Process
                Dim startInfo As New ProcessStartInfo
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                startInfo.FileName = "cmd.exe"
                startInfo.Arguments = "/C " & Application.StartupPath & "/7za.exe a -t7z """ & Zippath & """ """ & arylstDateiListeFertig(intZaehlerListeLesen) & """"
                procZip.StartInfo = startInfo
                procZip.Start()
                Dim tmpPath As String = Zippath
                Do Until procZip.HasExited
                Loop

                If File.Exists(tmpPath) Then

                Else
                    ' If 7za produced no archive, a zip made with DotNetZip in the staging folder
                    ' is used instead.
                    tmpPath = ZipAFile(arylstDateiListeFertig(intZaehlerListeLesen))
                End If

                ' Datacrypt signals failure only through boolError, so the flag is checked right
                ' after each call and turned into an exception that ends this phase.
                Datacrypt.AES_Encrypt(tmpPath)
                If Datacrypt.boolError Then Throw New Exception("Die Datei " & tmpPath & " konnte nicht verschlüsselt werden.")
                ' The unencrypted archive is deleted after encryption.
                IO.File.Delete(tmpPath)
                IO.File.Delete(strUploadDirectory & strFilename)
            Next intZaehlerListeLesen
            NextMessage()
        Catch ex As Exception
            MsgBox("Fehler beim Kopieren oder Verschlüsseln der Daten. " & ex.Message)
            boolError = True
        End Try
    End Sub

#Region "FTP"

    ''' <summary>
    ''' Runs on the worker thread. It opens one WinSCP session, uploads the staging folder into
    ''' Upload/ and then moves the folder into Datenbanken_SafeUpload/. Every exit path except the
    ''' abort path sets boolUploadFinished so the UI loop can stop.
    ''' </summary>
    Private Sub WinSCPUpload()
        Dim excp As Exception = Nothing
        Dim strFileNames As New List(Of String)
        Try
            Using ftpSession As New Session()
                With ftpSession

                    ' Attached before Open, so the progress and cancel handling covers the whole
                    ' transfer.
                    AddHandler ftpSession.FileTransferProgress, AddressOf SessionFileTransferProgress
                    ' For SFTP, a separate session first connects and lists the Upload folder; its
                    ' result and excp are not read afterwards.
                    If dictSettings("Protocol") = "SFTP" Then strFileNames = ListFromServer("up", strFtpBasePath & "Upload", excp)

                    ' getSessionOptions also switches strFtpBasePath for SFTP, so the remote paths
                    ' built below use the base path for the chosen protocol.
                    .Open(getSessionOptions())
                    ' The third argument makes WinSCP delete the local files after a successful
                    ' transfer, and Check throws if any single transfer failed. The code then
                    ' expects the folder under Upload/ to be named strUploadFolder.
                    .PutFiles(strUploadDirectory, strFtpBasePath & "Upload/", True, Nothing).Check()
                    ' After a cancel, any partial remote folder is removed and the method returns
                    ' without setting boolUploadFinished; Timer_Abort then ends the process
                    ' through AbortUpload.
                    If boolAbort = True Then
                        If ftpSession.FileExists(strFtpBasePath & "Upload/" & strUploadFolder) Then
                            ftpSession.RemoveFiles(strFtpBasePath & "Upload/" & strUploadFolder)
                        End If
                        Exit Sub
                    End If
                    .MoveFile(strFtpBasePath & "Upload/" & strUploadFolder, strFtpBasePath & "Datenbanken_SafeUpload/")

                    ' strSpecialText is written by the UI loop, so a value still showing 0% after
                    ' the move is treated as a blocked passive-mode data connection.
                    If strSpecialText.Contains("(0%)") Then
                        Throw New Exception("Daten konnte nicht übertragen werden. FTP Passive Ports blockiert.")
                    Else
                    End If
                    .Close()


                End With
            End Using
        Catch ex As Exception
            MsgBox("Fehler beim Übertragen der Daten. " & ex.Message)
            boolError = True
            boolUploadFinished = True
            Exit Sub
        End Try
        boolUploadFinished = True
    End Sub

    ''' <summary>
    ''' OverallProgress runs from 0 to 1. For example, 0.375 times 100 is 37.5, which the Integer
    ''' assignment rounds to 38. Setting Cancel stops the running transfer once an abort was
    ''' requested.
    ''' </summary>
    Private Sub SessionFileTransferProgress(ByVal sender As Object, ByVal e As FileTransferProgressEventArgs)
        intUploadProgress = e.OverallProgress * 100
        If boolAbort = True Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Builds new options on each call. Passive mode is always set: FTP and FTPS use port 21, with
    ''' FTPS using explicit TLS. SFTP switches the user, the base path and the host key. On any
    ''' error the partly filled options are still returned after the message box.
    ''' </summary>
    Private Function getSessionOptions() As SessionOptions
        Dim returnSessionOptions As New SessionOptions
        Try




            With returnSessionOptions
                strUser = "uploaduser"
                .FtpMode = FtpMode.Passive

                Select Case dictSettings("Protocol")
                    Case "FTP"
                        .Protocol = Protocol.Ftp
                        .PortNumber = 21


                    Case "FTPS"
                        .Protocol = Protocol.Ftp
                        .FtpSecure = FtpSecure.Explicit
                        .PortNumber = 21


                    Case "SFTP"
                        .Protocol = Protocol.Sftp
                        strUser = "ssh-uploaduser"
                        strFtpBasePath = "/www/htdocs/uploaduser/httpdocs/CynerenFTP/"
                        ' An SSH host key stored in the settings takes precedence over the
                        ' built-in default.
                        If String.IsNullOrEmpty(dictSettings("SSH")) = True Then
                            .SshHostKeyFingerprint = localSshHostKeyFingerprint
                        Else
                            .SshHostKeyFingerprint = dictSettings("SSH")
                        End If

                        If dictSettings("Proxy") = "Proxy eintragen" Then .AddRawSettings("FSProtocol", "2")

                End Select


                .HostName = strHost
                .UserName = strUser
                .Password = strPassword
                .TimeoutInMilliseconds = 15000


                ' Proxy settings are added only when the proxy choice is the manual-entry item.
                If dictSettings("Proxy") = "Proxy eintragen" Then
                    .AddRawSettings("ProxyMethod", "2") '0 = To not use proxy. 1 = SOCKS4. 2 = SOCKS5, 3 = HTTP-1.1 CONNECT.
                    ' ProxyServer must be host:port; for example "gw:1080" gives host gw and port
                    ' 1080. Without a colon, index 1 throws and the Catch below shows the error.
                    .AddRawSettings("ProxyHost", dictSettings("ProxyServer").Split(":")(0))
                    .AddRawSettings("ProxyPort", dictSettings("ProxyServer").Split(":")(1))
                    ' In VB, comparing a string with Nothing is also true for "", so proxy
                    ' credentials are sent only when both the user and the password are non-empty.
                    If Not dictSettings("ProxyUser") = Nothing And Not dictSettings("ProxyPW") = Nothing Then
                        .AddRawSettings("ProxyUsername", dictSettings("ProxyUser"))
                        .AddRawSettings("ProxyPassword", dictSettings("ProxyPW"))
                        .AddRawSettings("FtpProxyLogonType", "5") '1 = User@Host. 2 = USER fpsd@server, 3 = proxy LOGON, 4 = native OPEN command, 
                        '5 = If login and password are set on proxy authentication is done separately by proxy first and logging in to FTP server by user user@host.
                    Else
                    End If
                End If

            End With


        Catch ex As Exception
            MsgBox("Verbindungseinstellungen wurden nicht richtig gesetzt. " & ex.Message)
        End Try

        Return returnSessionOptions
    End Function

    ''' <summary>
    ''' Used as a connectivity probe: it connects and lists ftpDir. The returned list stays empty,
    ''' and the caller learns the outcome only through ExceptionInfo, which is Nothing on success
    ''' and holds the exception otherwise.
    ''' </summary>
    Private Function ListFromServer(strDirection As String, ftpDir As String, ByRef ExceptionInfo As Exception) As List(Of String)
        ExceptionInfo = Nothing
        Dim localFileListList As New List(Of String)
        Try
            Using ftpSession As Session = New Session()
                ' Connect
                ftpSession.Open(getSessionOptions())
                Dim ftpDirInfo As RemoteDirectoryInfo = ftpSession.ListDirectory(ftpDir)
                ftpSession.Close()
            End Using
        Catch ex As Exception
            ExceptionInfo = ex
        End Try
        Return localFileListList
    End Function

    ''' <summary>
    ''' Extracts an ed25519 fingerprint from a message. For example, "…Host key fingerprint is
    ''' ssh-ed25519 255 abc+/1" yields "ssh-ed25519 255 abc+/1". The key is stored in memory and
    ''' under "SSH", then saved; SaveSettings is needed because UpdateSettings does not write the
    ''' SSH key.
    ''' </summary>
    Private Function getHostKey(hkText As String) As String
        Dim pattern As String = "Host key fingerprint is (ssh-ed25519 \d+ [a-zA-Z0-9+/]+)"
        Dim rgxHostKey As New Regex(pattern)

        Dim mtchHostKey As Match = rgxHostKey.Match(hkText)
        If mtchHostKey.Success Then
            Dim newKey As String = mtchHostKey.Groups(1).Value
            Console.WriteLine("New Host Key: " & newKey)
            localSshHostKeyFingerprint = newKey
            ' config update / save
            dictSettings("SSH") = newKey
            SaveSettings()
        Else
            Console.WriteLine("New host key not found in the error message.")
        End If
    End Function
#End Region

#Region "Log"
    ''' <summary>
    ''' Builds Log\&lt;year&gt;_&lt;month&gt;\&lt;date&gt;.txt below the executable folder, with an
    ''' unpadded month such as _3. The file gets a header line when it is first created. Errors are
    ''' ignored, which leaves strLogPath at its last assigned value.
    ''' </summary>
    Private Sub CreateLog()
        Try
            strLogPath = Application.StartupPath & "\Log\"

            If Not IO.Directory.Exists(strLogPath) Then
                IO.Directory.CreateDirectory(strLogPath)
            End If

            strLogPath = strLogPath & Date.Now.Year & "_" & Date.Now.Month
            If Not IO.Directory.Exists(strLogPath) Then
                IO.Directory.CreateDirectory(strLogPath)
            End If

            strLogPath = strLogPath & "\" & Date.Now.Date & ".txt"
            If Not IO.File.Exists(strLogPath) Then
                Dim fs As IO.FileStream = IO.File.Create(strLogPath)
                fs.Close()
                IO.File.AppendAllText(strLogPath, Date.Now & " Logdatei erstellt.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares the 10 characters before ".txt" in the current path with today's date string; after
    ''' midnight the mismatch makes CreateLog build a new daily path. Each entry starts on a new
    ''' line, and any failure, including an unset path, is ignored.
    ''' </summary>
    Private Sub WriteToLog(strText As String)

        Try
            If Not strLogPath.Substring(strLogPath.Length - 14).Substring(0, 10) = Date.Now.Date Then
                CreateLog()
            End If
            IO.File.AppendAllText(strLogPath, Environment.NewLine & strText)
        Catch ex As Exception

        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Starts a fresh instance before closing this one, which resets all lists, flags and panels.
    ''' </summary>
    Private Sub btnStartOver_Click(sender As Object, e As EventArgs) Handles btnStartOver.Click
        Process.Start(Application.ExecutablePath)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Walks the labels in Panel_Upload in control order. The first label with neither "..." nor a
    ''' check mark gets "...", and labels that still have "..." get a check mark instead. For labels
    ''' A and B, two calls give "A   ✔" and "B...". A "Fertig" label in progress becomes plain
    ''' "Fertig" and ends the walk. Every control in the panel must be a Label, because each one is
    ''' cast.
    ''' </summary>
    Private Sub NextMessage()

        For Each lbl As Label In Panel_Upload.Controls
            If lbl.Text.Contains("...") = False Then
                If lbl.Text.Contains("✔") = False Then
                    lbl.Text += "..."
                    Exit For
                End If
            Else
                If lbl.Text.Contains("Fertig") Then
                    lbl.Text = "Fertig"
                    lbl.Visible = True
                    Exit For
                Else
                    lbl.Text = lbl.Text.Substring(0, lbl.Text.Length - 3) & "   ✔"
                End If
            End If
        Next
        Application.DoEvents()
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim excp As Exception = Nothing
        Dim strFileNames As New List(Of String)
        ' Sets the base path here because getSessionOptions changes it only for SFTP, and a test
        ' after switching back to FTP needs the FTP layout.
        If dictSettings("Protocol") = "SFTP" Then
            strFtpBasePath = "/www/htdocs/uploaduser/httpdocs/CynerenFTP/"
        Else
            strFtpBasePath = "/httpdocs/CynerenFTP/"
        End If
        strFileNames = ListFromServer("up", strFtpBasePath & "Upload", excp)
        If excp IsNot Nothing Then
            lbl_MSG4.Text = "FTP Server nicht erreichbar"
            lbl_MSG4.BackColor = colorRed
            lbl_MSG4.ForeColor = colorWhite
            MsgBox(excp.Message)
        Else
            lbl_MSG4.Text = "FTP Server erreichbar"
            lbl_MSG4.BackColor = colorGreen
            lbl_MSG4.ForeColor = colorWhite
        End If
        lbl_MSG4.Visible = True
        ' The result label stays until Timer_ResetTests hides it.
        Timer_ResetTests.Start()

    End Sub

    Private Sub Timer_ResetTests_Tick(sender As Object, e As EventArgs) Handles Timer_ResetTests.Tick
        lbl_MSG4.Visible = False
        Timer_ResetTests.Stop()
    End Sub

#Region "Settems Changed"
    ''' <summary>
    ''' Copies the option controls into dictSettings unless ReadSettings is filling them. Name and
    ''' SSH are not touched here.
    ''' </summary>
    Private Sub UpdateSettings()
        If boolFirstSetSettings = False Then
            dictSettings("Protocol") = CStr(cb_Protocol.SelectedItem)
            dictSettings("Proxy") = CStr(cb_Proxy.SelectedItem)
            dictSettings("ProxyServer") = tb_ProxyServer.Text
            dictSettings("ProxyUser") = tb_ProxyUser.Text
            dictSettings("ProxyPW") = tb_ProxyPW.Text
            dictSettings("SQLServer") = TB_SQL.Text
            dictSettings("SQLDB") = TB_DB.Text
            dictSettings("BackupPath") = TB_Path.Text
        End If
    End Sub

    Private Sub cb_Protocol_SelectedValueChanged(sender As Object, e As EventArgs) Handles cb_Protocol.SelectedValueChanged
        UpdateSettings()
    End Sub

    Private Sub tb_SSH_TextChanged(sender As Object, e As EventArgs)
        UpdateSettings()
    End Sub

    Private Sub tb_ProxyServer_TextChanged(sender As Object, e As EventArgs) Handles tb_ProxyServer.TextChanged
        UpdateSettings()
    End Sub

    Private Sub tb_ProxyUser_TextChanged(sender As Object, e As EventArgs) Handles tb_ProxyUser.TextChanged
        UpdateSettings()
    End Sub

    Private Sub tb_ProxyPW_TextChanged(sender As Object, e As EventArgs) Handles tb_ProxyPW.TextChanged
        UpdateSettings()
    End Sub

    ''' <summary>
    ''' The proxy fields are hidden for the direct-connection choice; their values stay in
    ''' dictSettings either way.
    ''' </summary>
    Private Sub cb_Proxy_SelectedValueChanged(sender As Object, e As EventArgs) Handles cb_Proxy.SelectedValueChanged
        If cb_Proxy.SelectedItem = "Direkte Verbindung" Then
            Label5.Visible = False
            Label4.Visible = False
            Label7.Visible = False
            tb_ProxyPW.Visible = False
            tb_ProxyServer.Visible = False
            tb_ProxyUser.Visible = False
        Else
            Label5.Visible = True
            Label4.Visible = True
            Label7.Visible = True
            tb_ProxyPW.Visible = True
            tb_ProxyServer.Visible = True
            tb_ProxyUser.Visible = True
        End If
        UpdateSettings()
    End Sub

#End Region

    ''' <summary>
    ''' When the typed text matches the code (case-insensitive), the form switches to decryption.
    ''' The button text then routes ButtonEvent to Decrypt, and the upload-related controls are
    ''' hidden.
    ''' </summary>
    Private Sub tbAdmin_TextChanged(sender As Object, e As EventArgs) Handles tbAdmin.TextChanged
        If tbAdmin.Text.ToLower = "<admin_code>" Then
            lvwDateien.Clear()
            btnDateienUebertragen.Text = "Entschlüsseln"
            lblDecrypt.Size = grpLog.Size
            lblDecrypt.Location = grpLog.Location
            lblDecrypt.Visible = True
            lblDecrypt.Text = "Dateien Entschlüsseln"
            btnOptions.Visible = False
            lblMsg.Visible = False
            Panel_Upload.Visible = False
            Panel_Options.Visible = False
            lblTrenner.Visible = False
            btnStartOver.Visible = False
            btInstuctions.Visible = False

        End If

    End Sub

    Private Sub Timer_ResetMsg_Tick(sender As Object, e As EventArgs) Handles Timer_ResetMsg.Tick
        showMessage(1)
        Timer_ResetMsg.Stop()
    End Sub

    ''' <summary>
    ''' Stops itself first so AbortUpload runs only once.
    ''' </summary>
    Private Sub Timer_Abort_Tick(sender As Object, e As EventArgs) Handles Timer_Abort.Tick
        Timer_Abort.Stop()
        AbortUpload()
    End Sub

    ''' <summary>
    ''' The first call switches to encryption mode by setting the button text that ButtonEvent
    ''' checks; a call while already in that mode restarts the application.
    ''' </summary>
    Private Sub EncryptMode_Click(sender As Object, e As EventArgs)
        If btnDateienUebertragen.Text <> "Verschlüsseln" Then
            lvwDateien.Clear()
            btnDateienUebertragen.Text = "Verschlüsseln"
            lblDecrypt.Size = grpLog.Size
            lblDecrypt.Location = grpLog.Location
            lblDecrypt.Visible = True
            lblDecrypt.Text = "Dateien Verschlüsseln"
            lblEncryptInfo.Text = "Verschlüsselte Dateien können nur von Cyneren Mitarbeitern wieder geöffnet werden."
            lblEncryptInfo.Visible = True
            lblEncryptInfo.Size = New Size(lblDecrypt.Width, 50)
            lblEncryptInfo.Location = New Point(lblDecrypt.Location.X, lblDecrypt.Location.Y + 175)
            lblEncryptInfo.BringToFront()
            btnOptions.Visible = False
            lblMsg.Visible = False
            Panel_Upload.Visible = False
            Panel_Options.Visible = False
            lblTrenner.Visible = False
            btnStartOver.Visible = False
            btInstuctions.Visible = False
        Else

            Process.Start(Application.ExecutablePath)
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Ctrl+Shift+F9 clears and focuses the admin box. The base call still runs, so normal key
    ''' handling is kept.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Control Or Keys.Shift Or Keys.F9
                tbAdmin.Clear()
                tbAdmin.Focus()
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Rejected input clears the whole box instead of only removing the offending character.
    ''' </summary>
    Private Sub tbName_TextChanged(sender As Object, e As EventArgs) Handles tbName.TextChanged
        If IsAllowed(tbName.Text) = False Then
            MessageBox.Show("Sonderzeichen und Umlaute sind in diesem Textfeld nicht erlaubt. Bitte nur Buchstaben und Zahlen verwenden.", "Fehler")
            System.Windows.Forms.SendKeys.Send("{RIGHT}")
            tbName.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Accepts only spaces, digits and ASCII letters; an empty string passes. For example, "Ab 12"
    ''' passes, while a name with "ü" or "-" fails.
    ''' </summary>
    Public Function IsAllowed(Text As String) As Boolean

        For Each c As Char In Text
            Select Case Asc(c)
                Case 32       ' " "
                Case 48 To 57 ' "0" bis "9"
                Case 65 To 90 ' "A" bis "Z"
                Case 97 To 122 ' "a" bis "z"
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Collapsing the SQL panel to 1×1 as well as hiding it shows the FTP view; the test buttons
    ''' follow the view.
    ''' </summary>
    Private Sub btnFTP_Click(sender As Object, e As EventArgs) Handles btnFTP.Click
        Panel_SQLOptionen.Size = New Size(1, 1)
        Panel_SQLOptionen.Visible = False
        btnFTP.BackColor = colorBlue
        btnFTP.ForeColor = colorWhite
        btnSQL.BackColor = colorWhite
        btnSQL.ForeColor = colorBlack

        bt_checkSQL.Visible = False
        bt_CheckPath.Visible = False
        btnTest.Visible = True
    End Sub

    Private Sub btnSQL_Click(sender As Object, e As EventArgs) Handles btnSQL.Click

        ' The SQL check buttons are moved onto the positions of the backup and upload buttons,
        ' which the options view hides.
        Panel_SQLOptionen.Size = New Size(330, 401)
        Panel_SQLOptionen.Visible = True

        btnSQL.BackColor = colorBlue
        btnSQL.ForeColor = colorWhite
        btnFTP.BackColor = colorWhite
        btnFTP.ForeColor = colorBlack

        bt_CheckPath.Location = BT_makeBackup.Location
        bt_checkSQL.Location = btnDateienUebertragen.Location
        bt_checkSQL.Visible = True
        bt_CheckPath.Visible = True
        btnTest.Visible = False
    End Sub

    Private Sub TB_SQL_TextChanged(sender As Object, e As EventArgs) Handles TB_SQL.TextChanged
        UpdateSettings()
    End Sub

    Private Sub TB_DB_TextChanged(sender As Object, e As EventArgs) Handles TB_DB.TextChanged
        UpdateSettings()
    End Sub

    Private Sub TB_Path_TextChanged(sender As Object, e As EventArgs) Handles TB_Path.TextChanged
        UpdateSettings()
    End Sub

    Private Sub btInstuctions_Click(sender As Object, e As EventArgs) Handles btInstuctions.Click
        Try
            Process.Start("https://wiki.example/support/safeupload")
        Catch ex As Exception
            MsgBox("Anleitung konnte nicht geöffnet werden")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the largest unit whose threshold is reached and shows 2 decimals in the current
    ''' culture. For example, 1536 bytes is 1.5 KB and shows as "1.50 KB". Any exception gives "".
    ''' </summary>
    Public Function FormatBytes(ByVal BytesCaller As ULong) As String

        Dim dblBytes As Double
        Dim strReturn As String

        Try

            Select Case BytesCaller
                Case Is >= 1099511627776
                    dblBytes = CDbl(BytesCaller / 1099511627776) 'TB
                    strReturn = FormatNumber(dblBytes, 2) & " TB"
                Case 1073741824 To 1099511627775
                    dblBytes = CDbl(BytesCaller / 1073741824) 'GB
                    strReturn = FormatNumber(dblBytes, 2) & " GB"
                Case 1048576 To 1073741823
                    dblBytes = CDbl(BytesCaller / 1048576) 'MB
                    strReturn = FormatNumber(dblBytes, 2) & " MB"
                Case 1024 To 1048575
                    dblBytes = CDbl(BytesCaller / 1024) 'KB
                    strReturn = FormatNumber(dblBytes, 2) & " KB"
                Case 0 To 1023
                    dblBytes = BytesCaller  'bytes
                    strReturn = FormatNumber(dblBytes, 2) & " bytes"
                Case Else
                    strReturn = ""
            End Select

        Catch
            strReturn = ""
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Resets the shared error flag, encrypts each listed file in place through Datacrypt, and
    ''' clears the list whether or not it succeeded.
    ''' </summary>
    Private Sub Encrypt()
        Try
            Datacrypt.boolError = False
            For Each item As ListViewItem In lvwDateien.Items
                Datacrypt.AES_Encrypt(item.Text)
            Next
            If Datacrypt.boolError Then Throw New Exception("Nicht alle Dateien konnten verschlüsselt werden.")
            MsgBox("Alle Dateien erfolgreich verschlüsselt.")
        Catch ex As Exception
            MsgBox("Fehler beim Verschlüsseln. " & ex.Message)
        End Try
        lvwDateien.Clear()
    End Sub


    Private Sub BT_makeBackup_Click(sender As Object, e As EventArgs) Handles BT_makeBackup.Click
        Try
            lblMsg.Text = "Backup wird erstellt..."
            lblMsg.BackColor = colorOrange
            lblMsg.ForeColor = colorWhite
            Application.DoEvents()
            ' Makes sure the path ends in a backslash before it is passed to the server.
            dictSettings("BackupPath") = AddBackslash(dictSettings("BackupPath"))



            Using ConnSQL As New SqlConnection("Data Source= " & dictSettings("SQLServer") & ";Database=" & dictSettings("SQLDB") & ";User ID=" & strActSQLUser & ";Password= " & strActSQLPassword & ";Connect Timeout=10")
                ConnSQL.Open()

                ' Single quotes are doubled so the values stay inside the N'…' literals. The
                ' procedure is expected to return the backup file path in the first column of the
                ' first row.
                Dim strFilePath As String = GetSingleStringFromSQL("EXECUTE dbo.CreateSafeBackup @DBName = N'" & Replace(dictSettings("SQLDB"), "'", "''") & "', @BackupPath = N'" & Replace(dictSettings("BackupPath"), "'", "''") & "' ", ConnSQL)

                ' An empty result also covers SQL errors, because GetSingleStringFromSQL logs
                ' errors and returns "". The options toggle and the SQL tab are then opened to
                ' show the settings.
                If strFilePath = "" Then
                    showMessage(6)
                    MsgBox("Backup konnte nicht erstellt werden. Prüfen Sie die SQL Optionen.")
                    btnOptions.PerformClick()
                    btnSQL.PerformClick()
                    Exit Sub
                Else
                    ' The returned server-side path is added as an ordinary upload entry, so
                    ' prepareUpload archives it like any other file.
                    lvwDateien.Items.Add(strFilePath)
                End If
            End Using
            showMessage(5)
        Catch ex As Exception
            showMessage(6)
            MsgBox("Backup konnte nicht erstellt werden. Prüfen Sie die SQL Optionen.")
            btnOptions.PerformClick()
            btnSQL.PerformClick()
        End Try


    End Sub


    ''' <summary>
    ''' Tests the backup path twice: first that this machine can write to it, then that SQL Server
    ''' can read a file from it. The second test runs only when the first one passes.
    ''' </summary>
    Private Sub bt_CheckPath_Click(sender As Object, e As EventArgs) Handles bt_CheckPath.Click
        If CheckSQLFields() = False Then Exit Sub

        dictSettings("BackupPath") = AddBackslash(dictSettings("BackupPath"))
        ChangeVisible(False)
        If checkFolder(dictSettings("BackupPath")) Then
            lbl_MSG2.Text = "Pfad lokal erreichbar"
            lbl_MSG2.BackColor = colorGreen
            lbl_MSG2.ForeColor = colorWhite
            lbl_MSG2.Visible = True

            If CheckSQLFolder(dictSettings("BackupPath")) Then
                lbl_MSG3.Text = "Pfad für SQL erreichbar"
                lbl_MSG3.BackColor = colorGreen
                lbl_MSG3.ForeColor = colorWhite
                lbl_MSG3.Visible = True
            Else
                lbl_MSG3.Text = "Pfad für SQL nicht erreichbar"
                lbl_MSG3.BackColor = colorRed
                lbl_MSG3.ForeColor = colorWhite
                lbl_MSG3.Visible = True
            End If

        Else
            lbl_MSG2.Text = "Pfad lokal nicht erreichbar"
            lbl_MSG2.BackColor = colorRed
            lbl_MSG2.ForeColor = colorWhite
            lbl_MSG2.Visible = True
        End If
        Timer_ResetMessages.Start()

    End Sub

    ''' <summary>
    ''' Writes a marker file and asks SQL Server to read it back through OPENROWSET BULK. Only when
    ''' the returned text contains the marker is the path counted as reachable from the server. The
    ''' marker is removed on both the success and the error path.
    ''' </summary>
    Private Function CheckSQLFolder(ByVal strPath As String) As Boolean
        Try


            Dim sw As StreamWriter = IO.File.CreateText(strPath & "CheckFolder")
            sw.WriteLine("CynerenTest")
            sw.Close()

            Using ConnSQL As New SqlConnection("Data Source= " & dictSettings("SQLServer") & ";Database=" & dictSettings("SQLDB") & ";User ID=" & strActSQLUser & ";Password= " & strActSQLPassword & ";Connect Timeout=10")
                ConnSQL.Open()

                Dim strResult As String = GetSingleStringFromSQL("SELECT * FROM OPENROWSET(BULK N'" & Replace(strPath, "'", "''") & "CheckFolder', SINGLE_CLOB) AS Contents", ConnSQL)

                ' This sentinel comes from GetSingleStringFromSQL when the error mentions BULK
                ' LOAD; it is cleared so the check reports failure after the message box.
                If strResult = "Kein Bulkadmin" Then
                    MsgBox("Dem SQL Nutzer Cyneren fehlt die bulkadmin Berechtigung" & Chr(13) & Chr(10) & "SQL Zugriff auf den Pfad kann nicht geprüft werden")
                    strResult = ""
                End If

                If strResult.Contains("CynerenTest") Then
                    CheckSQLFolder = True
                Else
                    CheckSQLFolder = False
                End If
            End Using

            If IO.File.Exists(strPath & "CheckFolder") Then IO.File.Delete(strPath & "CheckFolder")
        Catch ex As Exception
            If IO.File.Exists(strPath & "CheckFolder") Then IO.File.Delete(strPath & "CheckFolder")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' First checks the login without a database. Only if that works does it check the configured
    ''' database and a second fixed database, each shown on its own label.
    ''' </summary>
    Private Sub bt_checkSQL_Click(sender As Object, e As EventArgs) Handles bt_checkSQL.Click
        If CheckSQLFields() = False Then Exit Sub

        ChangeVisible(False)
        lbl_PW.Visible = False
        TB_SQLPW.Visible = False

        If CheckSQLServer() Then
            lbl_MSG1.Text = "SQL Server erreichbar"
            lbl_MSG1.BackColor = colorGreen
            lbl_MSG1.ForeColor = colorWhite
            lbl_MSG1.Visible = True

            If CheckSQLConnection(dictSettings("SQLDB")) Then
                lbl_MSG2.Text = "Datenbank (" & dictSettings("SQLDB") & ") erreichbar"
                lbl_MSG2.BackColor = colorGreen
                lbl_MSG2.ForeColor = colorWhite
                lbl_MSG2.Visible = True
            Else
                lbl_MSG2.Text = "Datenbank (" & dictSettings("SQLDB") & ") nicht erreichbar"
                lbl_MSG2.BackColor = colorRed
                lbl_MSG2.ForeColor = colorWhite
                lbl_MSG2.Visible = True
            End If

            If CheckSQLConnection("CynerenBackup") Then
                lbl_MSG3.Text = "Datenbank (CynerenBackup) erreichbar"
                lbl_MSG3.BackColor = colorGreen
                lbl_MSG3.ForeColor = colorWhite
                lbl_MSG3.Visible = True
            Else
                lbl_MSG3.Text = "Datenbank (CynerenBackup) nicht erreichbar"
                lbl_MSG3.BackColor = colorRed
                lbl_MSG3.ForeColor = colorWhite
                lbl_MSG3.Visible = True
            End If
        Else
            lbl_MSG1.Text = "SQL Server nicht erreichbar"
            lbl_MSG1.BackColor = colorRed
            lbl_MSG1.ForeColor = colorWhite
            lbl_MSG1.Visible = True
            ' Offers the password field only for a login failure, not when the server itself
            ' cannot be reached.
            If boolWrongSQLPW Then
                MsgBox("Das Passwort des SQL Nutzers 'Cyneren' weicht vom Standard ab." & Chr(13) & Chr(10) & "Bitte tragen Sie ihr Passwort ein. Das Passwort wird nicht gespeichert.")
                lbl_PW.Visible = True
                TB_SQLPW.Visible = True
            End If

        End If

        Timer_ResetMessages.Start()
    End Sub


    ''' <summary>
    ''' All three SQL fields must be filled in; the hint on lbl_MSG3 is hidden again by
    ''' Timer_ResetPathTest.
    ''' </summary>
    Private Function CheckSQLFields() As Boolean
        If String.IsNullOrEmpty(TB_SQL.Text) Or String.IsNullOrEmpty(TB_Path.Text) Or String.IsNullOrEmpty(TB_DB.Text) Then
            lbl_MSG3.BackColor = colorRed
            lbl_MSG3.ForeColor = colorWhite
            lbl_MSG3.Text = "Alle 3 Optionen müssen gefüllt sein."
            lbl_MSG3.Visible = True
            Timer_ResetPathTest.Start()
            Return False
        Else
            Return True

        End If
    End Function

    Private Sub ChangeVisible(boolValue As Boolean)

    End Sub

    ''' <summary>
    ''' Returns True only if a file can be created and deleted in the folder; any error counts as
    ''' unreachable.
    ''' </summary>
    Private Function checkFolder(ByVal strPath As String) As Boolean
        Try
            Dim strFileName As String = strPath & "\Test.txt"
            Dim fst As IO.FileStream = File.Create(strFileName)
            fst.Close()
            IO.File.Delete(strFileName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Sub BT_Back_Click(sender As Object, e As EventArgs)
        Panel_Options.Visible = False
        SaveSettings()

        btnDateienUebertragen.Enabled = True
        lblMsg.Visible = True
        btnDateienUebertragen.Visible = True
        grpLog.Visible = True
    End Sub

    ''' <summary>
    ''' Hides all three result labels shown by the SQL and path checks.
    ''' </summary>
    Private Sub Timer_ResetMessages_Tick(sender As Object, e As EventArgs) Handles Timer_ResetMessages.Tick
        ChangeVisible(True)
        lbl_MSG1.Visible = False
        lbl_MSG2.Visible = False
        lbl_MSG3.Visible = False
        Timer_ResetMessages.Stop()

    End Sub

    Private Sub Timer_ResetPathTest_Tick(sender As Object, e As EventArgs) Handles Timer_ResetPathTest.Tick
        lbl_MSG3.Visible = False
        Timer_ResetPathTest.Stop()
    End Sub

    ''' <summary>
    ''' Saves the settings on a normal close; errors are swallowed so the form still closes.
    ''' </summary>
    Private Sub SafeUpload_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            SaveSettings()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Encrypt, but calling AES_Decrypt; Datacrypt.boolError must be reset first
    ''' because it is shared and sticky across calls.
    ''' </summary>
    Private Sub Decrypt()
        Try
            Datacrypt.boolError = False
            For Each item As ListViewItem In lvwDateien.Items
                Datacrypt.AES_Decrypt(item.Text)
            Next
            If Datacrypt.boolError Then Throw New Exception("Nicht alle Dateien konnten entschlüsselt werden.")
            MsgBox("Alle Dateien erfolgreich entschlüsselt.")
        Catch ex As Exception
            MsgBox("Fehler beim Entschlüsseln. " & ex.Message)
        End Try
        lvwDateien.Clear()
    End Sub

    ''' <summary>
    ''' The typed password is used only for the current run; it is not placed in dictSettings, so
    ''' SaveSettings does not write it.
    ''' </summary>
    Private Sub TB_SQLPW_TextChanged(sender As Object, e As EventArgs) Handles TB_SQLPW.TextChanged
        strActSQLPassword = TB_SQLPW.Text
    End Sub

    Public Function ZipAFile(strFile As String) As String
        Try
            Dim strfileName = strFile.ToString.Substring(strFile.ToString.LastIndexOfAny("\/".ToCharArray) + 1, strFile.ToString.Length - 1 - strFile.ToString.LastIndexOfAny("\/".ToCharArray))
            ' Eine ZIP-Datei erstellen
            Using zip As New ZipFile()
                zip.UseZip64WhenSaving = Zip64Option.AsNecessary
                zip.AddFile(strFile, "")

                zip.Save(strUploadDirectory & strfileName & ".zip")
            End Using
            Return strUploadDirectory & strfileName & ".zip"
        Catch ex As Exception
            MsgBox("Fehler beim zippen der Datei." & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Names containing ".zip" anywhere are extracted with DotNetZip into the containing folder.
    ''' Other names go through 7za "e", which extracts without folder paths into the same folder,
    ''' and a non-zero exit code counts as an error. The archive is deleted after successful
    ''' extraction.
    ''' </summary>
    Public Sub UnzipAFile(strFile As String)
        Try
            Dim strfileName = strFile.ToString.Substring(strFile.ToString.LastIndexOf("\") + 1, strFile.ToString.Length - 1 - strFile.ToString.LastIndexOf("\"))
            Dim strPath As String = strFile.ToString.Substring(0, strFile.ToString.LastIndexOf("\") + 1)

            If strfileName.Contains(".zip") Then
                Using zip As ZipFile = ZipFile.Read(strFile)

                    zip.ExtractAll(strFile.Replace("\" & strfileName, ""))
                End Using
            Else


                Dim procUnzip As New Process
                Dim startInfo As New ProcessStartInfo
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                startInfo.FileName = "cmd.exe"
                startInfo.WorkingDirectory = Application.StartupPath
                startInfo.Arguments = "/C 7za.exe e """ & strFile & """ -o""" & strPath & """"
                procUnzip.StartInfo = startInfo
                procUnzip.Start()
                Do Until procUnzip.HasExited
                Loop
                If procUnzip.ExitCode <> 0 Then Throw New Exception(" 7-Zip meldet Fehler " & procUnzip.ExitCode & ".")
            End If
            IO.File.Delete(strFile)

        Catch ex As Exception
            MsgBox("Fehler beim entpacken der Datei." & ex.Message)
        End Try
    End Sub

    Public Function zipMyFile(boolMode As Boolean, strFile As String) As String
        If boolMode = True Then
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Opens a connection without a database to test the server and the login. Credential failures
    ''' are recognised by the German server message text, so a server that reports errors in another
    ''' language leaves boolWrongSQLPW False.
    ''' </summary>
    Public Function CheckSQLServer() As Boolean
        boolWrongSQLPW = False
        Dim boolReturn As Boolean = False
        Dim boolReturnSQLServer As Boolean = False

        Dim conn As SqlConnection = New SqlConnection("Data Source= " & dictSettings("SQLServer") & ";User ID=" & strActSQLUser & ";Password= " & strActSQLPassword & ";Connection Timeout=10;MultipleActiveResultSets=True")
        Try
            conn.Open()
            boolReturnSQLServer = True
            conn.Close()

        Catch ex As Exception
            If ex.Message.Contains("Fehler bei der Anmeldung") Then
                boolWrongSQLPW = True
            End If
            boolReturnSQLServer = False
        End Try

        If boolReturnSQLServer = False Then

            boolReturn = False

        Else


            boolReturn = True

        End If

        Return boolReturn

    End Function

    ''' <summary>
    ''' Returns whether a connection to strDB opens within 10 seconds; the Using block closes it
    ''' again on return.
    ''' </summary>
    Public Function CheckSQLConnection(strDB As String) As Boolean
        Try
            Using ConnSQL As New SqlConnection("Data Source= " & dictSettings("SQLServer") & ";Database=" & strDB & ";User ID=" & strActSQLUser & ";Password= " & strActSQLPassword & ";Connect Timeout=10")
                ConnSQL.Open()
                Return ConnSQL.State = ConnectionState.Open
            End Using
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Appends a backslash unless one is already there. For example, "D:\Bak" becomes "D:\Bak\".
    ''' Nothing or "" is returned unchanged.
    ''' </summary>
    Public Function AddBackslash(strpath As String) As String

        If Len(strpath & "") > 0 Then

            If strpath.Substring(strpath.Length - 1, 1) = "\" Then
                Return strpath
            Else
                Return strpath & "\"
            End If

        Else
            Return strpath
        End If

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a string, or "" when there are no rows. The
    ''' 600-second timeout leaves room for long backups. A connection that arrives closed is opened
    ''' here and disposed afterwards; an open one is left open for the caller.
    ''' </summary>
    Public Function GetSingleStringFromSQL(strSQL As String, ConnSQL As SqlConnection) As String
        Dim strReturnstring As String = ""
        Dim blOverrideConnection As Boolean = True

        Dim cmd As New SqlCommand(strSQL, ConnSQL)
        cmd.CommandTimeout = 600

        Try
            If ConnSQL.State.ToString = "Closed" Then
                ConnSQL.Open()
                blOverrideConnection = False
            End If

            Dim objReader As SqlDataReader
            objReader = cmd.ExecuteReader()
            If objReader.HasRows = 0 Then
                strReturnstring = ""
            Else
                objReader.Read()
                ' A DBNull value cannot be assigned to the string and throws, so it ends up as ""
                ' through the Catch.
                strReturnstring = objReader.Item(0)

            End If

        Catch ex As Exception
            WriteToLog("--------------------")
            WriteToLog("Fehler beim SafeBackup: " & Now.ToShortDateString & " " & Now.ToShortTimeString)
            WriteToLog("Fehler beim SafeBackup: " & ex.Message)
            WriteToLog("--------------------")
            ' Maps missing bulk-load rights to a fixed sentinel that CheckSQLFolder looks for;
            ' every other error becomes "".
            If ex.Message.Contains("BULK LOAD") Then
                strReturnstring = "Kein Bulkadmin"
            Else
                strReturnstring = ""
            End If

        Finally
            GetSingleStringFromSQL = strReturnstring
            If Not blOverrideConnection Then
                ConnSQL.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses a 1-second connect timeout so the form is not held up at startup or when the options
    ''' close while the server is unreachable. Non-alphanumeric characters are stripped so the value
    ''' passes the tbName check; on any failure the name box is left as it was.
    ''' </summary>
    Private Sub TryFillNamefromSQL()
        Try
            Using ConnSQL As New SqlConnection("Data Source= " & dictSettings("SQLServer") & ";Database=" & dictSettings("SQLDB") & ";User ID=" & strActSQLUser & ";Password= " & strActSQLPassword & ";Connect Timeout=1")
                ConnSQL.Open()
                strName = GetSingleStringFromSQL("SELECT [CynerenKunde] FROM [dbo].[tblCynerenClientActual]", ConnSQL)
                strName = Regex.Replace(strName, "[^0-9a-zA-Z]+", "")
                tbName.Text = strName
            End Using
        Catch ex As Exception

        End Try

    End Sub
End Class
