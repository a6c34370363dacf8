Imports System.IO
Imports System.Net.Mail
Imports System.Text
''' <summary>
''' Sends mail over SMTP and queues unsent mail as text files under MailArchive\&lt;client ID&gt;
''' for later resending. It also stores sender credentials, opens Outlook drafts and logs sent mail
''' to tblMailHistorie.
''' </summary>
Public Class clsMail
    ''' <summary>
    ''' Used as a direct prefix to "MailArchive\", so it must end with a path separator.
    ''' </summary>
    Private strActApplicationPath As String
    ''' <summary>
    ''' Names the per-client archive subfolder and is passed when storing credentials.
    ''' </summary>
    Private lngActClientID As Long
    ''' <summary>
    ''' Written into each history row by WriteHistory.
    ''' </summary>
    Private strActUsername As String

    Public Sub New(strActApplicationPath As String, lngActClientID As Integer, strActUsername As String)
        Me.strActApplicationPath = strActApplicationPath
        Me.lngActClientID = lngActClientID
        Me.strActUsername = strActUsername
    End Sub

    ''' <summary>
    ''' Never throws; it returns a status string instead. It returns "" when offline and local
    ''' saving is off. SendEmailLocally compares the exact success text, so changing that text stops
    ''' queued files from being deleted. ConnSQL is used only when boolWriteHistory is True.
    ''' </summary>
    Public Function SendEmail(AbsenderMail As String, EmpfängerMail As String, subject As String, message As String, attachments As List(Of String), MailServer As String, Username As String, Passwort As String, Optional boolSaveLocallyWhenNoConnection As Boolean = False, Optional ErrorFile As String = "", Optional Port As Integer = 587, Optional boolWriteHistory As Boolean = False, Optional ConnSQL As SqlClient.SqlConnection = Nothing) As String
        SendEmail = ""

        Try
            ' CheckInternetConnection prüft, ob eine Verbindung zu google.com besteht.
            ' Ist keine Verbindung möglich, wird der Absturz verhindert, denn eine Fehlermeldung
            ' erhält man immer beim Versenden einer Email ohne Internetverbindung.
            If CheckInternetConnection() Then
                ' Mailserver
                Using smtp As New SmtpClient(MailServer)
                Dim networkCredential As New System.Net.NetworkCredential(Username, Passwort)
                smtp.Credentials = networkCredential

                smtp.Port = Port

                ' SSL is always on, whatever the port.
                smtp.EnableSsl = True


                ' E-Mail-Nachricht erstellen
                Using mail As New MailMessage()
                mail.From = New MailAddress(AbsenderMail)
                mail.To.Add(EmpfängerMail)
                mail.Subject = subject
                mail.Body = message

                ' Anhänge hinzufügen
                If Not IsNothing(attachments) Then
                    For i As Integer = 0 To attachments.Count - 1
                        ' Attachment paths whose files do not exist are skipped silently.
                        If File.Exists(attachments(i)) Then
                            Dim attachment As New Attachment(attachments(i))
                            mail.Attachments.Add(attachment)
                        End If
                    Next
                End If

                ' E-Mail senden
                smtp.Send(mail)

                ' History is written only after Send returned. WriteHistory swallows its own
                ' errors, so logging cannot turn a sent mail into a failure result.
                If boolWriteHistory Then
                    WriteHistory(mail, ConnSQL)
                End If

                SendEmail = "E-Mail erfolgreich gesendet!"
                End Using
                End Using
            Else
                ' On a resend from SendEmailLocally, ErrorFile is the queued file itself, and
                ' SaveEmailLocally then declines to queue the mail a second time.
                If boolSaveLocallyWhenNoConnection Then
                    SendEmail = SaveEmailLocally(AbsenderMail, EmpfängerMail, subject, message, attachments, ErrorFile)
                End If
            End If
        Catch ex As Exception
            SendEmail = "Fehler beim Senden der E-Mail: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Treats any exception from an HTTP request to google.com as offline. This includes a timeout
    ''' after 5 seconds and a failed response.
    ''' </summary>
    Private Function CheckInternetConnection() As Boolean
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://www.google.com")
            request.Timeout = 5000 ' 5 Sekunden Timeout
            Using response As System.Net.WebResponse = request.GetResponse()
                Return True ' Verbindung erfolgreich
            End Using
        Catch ex As Exception
            Return False ' Keine Verbindung
        End Try
    End Function

    ''' <summary>
    ''' Queues one mail as a UTF-8 text file of "key:::value" lines in the fixed order sender,
    ''' empfänger, betreff, nachricht, attachments. SendEmailLocally's parser depends on that order.
    ''' Only attachment paths are stored, not file contents. On failure it returns the exception
    ''' message.
    ''' </summary>
    Private Function SaveEmailLocally(senderEmail As String, receiverEmail As String, subject As String, message As String, attachments As List(Of String), ErrorFile As String) As String
        SaveEmailLocally = "E-Mail wurde konnte nicht versendet, wurde aber lokal gespeichert."

        Try
            If Not Directory.Exists(strActApplicationPath & "MailArchive\" & lngActClientID) Then
                Directory.CreateDirectory(strActApplicationPath & "MailArchive\" & lngActClientID)
            End If

            ' An existing ErrorFile means the mail is already queued, so nothing is written and a
            ' shorter message is returned.
            If Len(ErrorFile) > 0 Then
                If File.Exists(ErrorFile) Then
                    SaveEmailLocally = "E-Mail wurde konnte nicht versendet"
                    Exit Try
                End If
            End If

            Dim content As String
            content = ""

            'Name File
            Dim strNow As String
            ' Builds the file name from the current time with ':', '.' and spaces replaced, plus a
            ' GUID, so two mails saved in the same second still get distinct files.
            strNow = Replace(Replace(Replace(Now, ":", "_"), ".", "_"), " ", "-") & "_" & Guid.NewGuid().ToString("N") & ".txt"
            Dim objEfile As FileStream = Nothing
            objEfile = File.Create(strActApplicationPath & "MailArchive\" & lngActClientID & "\" & strNow)

            'Add Header
            content = "sender:::" & senderEmail & vbCrLf
            content = content & "empfänger:::" & receiverEmail & vbCrLf
            content = content & "betreff:::" & subject & vbCrLf
            ' A multi-line body keeps its line breaks here; the reader appends the following lines
            ' back to the message until an attachment line appears.
            content = content & "nachricht:::" & message & vbCrLf

            'Add Attachments
            If Not IsNothing(attachments) Then
                For i As Integer = 0 To attachments.Count - 1
                    If File.Exists(attachments(i)) Then
                        content = content & "attachment:::" & attachments(i) & vbCrLf
                    End If
                Next
            End If

            'Write File
            Dim encodedText = New UTF8Encoding(True).GetBytes(content)
            objEfile.Write(encodedText, 0, encodedText.Length)

            'Close File
            objEfile.Close()
        Catch ex As Exception
            SaveEmailLocally = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reads each queued file of this client and resends it with saving enabled and the file as
    ''' ErrorFile. A file is deleted only on exact success. It returns the status of the last file
    ''' tried, or "" if the folder is missing or empty.
    ''' </summary>
    Public Function SendEmailLocally(MailServer As String, Username As String, Passwort As String)
        SendEmailLocally = ""

        Dim Sender As String
        Dim Empfänger As String
        Dim Betreff As String
        Dim Nachricht As String
        Dim Attachments As New List(Of String)

        Sender = ""
        Empfänger = ""
        Betreff = ""
        Nachricht = ""

        Try
            Dim files As String() = Directory.GetFiles(strActApplicationPath & "MailArchive\" & lngActClientID)

            For Each file As String In files
                ' Only the attachment list is reset per file; sender, recipient, subject and body
                ' keep the previous file's values if a file lacks those lines.
                Attachments = New List(Of String)

                Try
                    Dim lines As String() = System.IO.File.ReadAllLines(file)
                    Dim boolNachricht As Boolean = False

                    For Each line As String In lines
                        ' Prefixes are compared on the lowercased line, and the value is taken
                        ' after the fixed prefix length: 9, 12, 10, 12 or 13 characters.
                        If (Left(line.ToString.ToLower, 9) = "sender:::") Then
                            Sender = line.ToString.Substring(9)
                        End If

                        If (Left(line.ToString.ToLower, 12) = "empfänger:::") Then
                            Empfänger = line.ToString.Substring(12)
                        End If

                        If (Left(line.ToString.ToLower, 10) = "betreff:::") Then
                            Betreff = line.ToString.Substring(10)
                        End If

                        If (Left(line.ToString.ToLower, 12) = "nachricht:::") Then
                            Nachricht = line.ToString.Substring(12)
                            boolNachricht = True
                        ElseIf boolNachricht AndAlso Left(line.ToString.ToLower, 13) <> "attachment:::" Then
                            Nachricht = Nachricht & vbCrLf & line
                        End If

                        If (Left(line.ToString.ToLower, 13) = "attachment:::") Then
                            boolNachricht = False
                            Attachments.Add(line.ToString.Substring(13))
                        End If
                    Next
                Catch ex As Exception
                    ' A file that cannot be read is left in place and skipped.
                    Continue For
                End Try

                SendEmailLocally = SendEmail(Sender, Empfänger, Betreff, Nachricht, Attachments, MailServer, Username, Passwort, True, file)

                If SendEmailLocally = "E-Mail erfolgreich gesendet!" Then
                    System.IO.File.Delete(file)
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Stores the sender account for this client with the password encrypted by clsCrypt. It opens
    ''' ConnSQL only if closed and closes it only in that case. It returns the exception message on
    ''' failure and the success text otherwise.
    ''' </summary>
    Public Function SaveMailCredentials(AbsenderMail As String, MailServer As String, Username As String, Passwort As String, ConnSQL As SqlClient.SqlConnection, Optional Port As Integer = 587) As String
        SaveMailCredentials = "Absender erfolgreich eingetragen!"
        Dim blnCloseConn As Boolean = False

        Try
            If ConnSQL.State = ConnectionState.Closed Then
                ConnSQL.Open()
                blnCloseConn = True
            End If

                Dim EVID As List(Of String)
                EVID = Functions.GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_MailAbsender", "", "", ConnSQL)
                ' With no existing "ValtaRel_MailAbsender" entry a new one is set. Otherwise the
                ' entry given by element 1 of the returned list is deleted before setting the new
                ' one.
                If EVID.Count = 0 Then
                    Dim clsCrypt As New clsCrypt
                    Passwort = clsCrypt.EncryptData(Passwort)
                    Functions.SetFieldValue(MailServer, AbsenderMail, lngActClientID, Port, "", "ValtaRel_MailAbsender", Username, Passwort, ConnSQL)
                Else
                    Dim clsCrypt As New clsCrypt
                    Passwort = clsCrypt.EncryptData(Passwort)
                    Functions.DeleteFieldValue(EVID(1), "", "", "", "", "", "", "", "", ConnSQL)
                    Functions.SetFieldValue(MailServer, AbsenderMail, lngActClientID, Port, "", "ValtaRel_MailAbsender", Username, Passwort, ConnSQL)
                End If

        Catch ex As Exception
            SaveMailCredentials = ex.Message
        Finally
            If blnCloseConn Then ConnSQL.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds a draft through late-bound Outlook COM and shows it for the user to send; nothing is
    ''' sent here. Errors appear in a message box.
    ''' </summary>
    Public Sub SendMailWithOutlook(subject As String, message As String, attachments As List(Of String), Optional receiverEmail As String = "", Optional CCreceiverEmail As String = "")
        Dim oApp As Object
        Dim oMsg As Object

        Try
            Dim outlookType = Type.GetTypeFromProgID("Outlook.Application")
            ' Only a hint is shown; execution continues, and a missing Outlook then fails in
            ' CreateObject and reaches the Catch.
            If outlookType Is Nothing Then MsgBox("Outlook scheint nicht installiert zu sein", , "Hinweis")
            ' Prüfen ob Outlook.exe als Prozess aktiv ist. Wenn nicht, starten und 2,5 sec abwarten
            If Process.GetProcessesByName("outlook").Count = 0 Then
                System.Diagnostics.Process.Start("outlook")
                Threading.Thread.Sleep(2500)
            End If

            oApp = CreateObject("Outlook.Application")
            ' Item type 0 is Outlook's mail item, and recipient type 1 below marks a To recipient.
            oMsg = oApp.CreateItem(0)
            Dim oRecip As Object
            If Len(receiverEmail) > 0 Then
                oRecip = oMsg.Recipients.Add(receiverEmail)
                oRecip.type = 1
            End If

            With oMsg
                .Subject = subject
                .Body = message
                If Len(CCreceiverEmail) > 0 Then .CC = CCreceiverEmail

                If Not IsNothing(attachments) Then
                    For i As Integer = 0 To attachments.Count - 1
                        .Attachments.add(attachments(i))
                    Next
                End If

                .Display
            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            oMsg = Nothing
            oApp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Logs a sent mail to tblMailHistorie. Recipients and attachments are joined with ";" and the
    ''' trailing separator removed. Text values are passed as ready SQL literals, quoted with single
    ''' quotes doubled. All errors are swallowed, so a Nothing connection simply writes no row.
    ''' </summary>
    Private Sub WriteHistory(ByVal MM As MailMessage, ByVal ConnSQL As SqlClient.SqlConnection)
        Dim blnCloseConn As Boolean = False
        Try
            Dim strText, strSubject, strMailsender, strRecipient, strAttachments As String
            Dim dc As Dictionary(Of String, String)

            strText = MM.Body
            strSubject = MM.Subject
            strMailsender = MM.From.Address

            strRecipient = ""
            For i As Integer = 0 To MM.To.Count - 1
                strRecipient = strRecipient & MM.To(i).ToString & ";"
            Next
            If Len(strRecipient) > 0 Then strRecipient = Left(strRecipient, Len(strRecipient) - 1)

            strAttachments = ""
            For i As Integer = 0 To MM.Attachments.Count - 1
                strAttachments = strAttachments & MM.Attachments(i).ToString & ";"
            Next
            If Len(strAttachments) > 0 Then strAttachments = Left(strAttachments, Len(strAttachments) - 1)


            dc = New Dictionary(Of String, String) From {
                {"MailAnhänge", "'" & Replace(strAttachments, "'", "''") & "'"},
                {"MailText", "'" & Replace(strText, "'", "''") & "'"},
                {"MailBetreff", "'" & Replace(strSubject, "'", "''") & "'"},
                {"MailEmpfänger", "'" & Replace(strRecipient, "'", "''") & "'"},
                {"MailzuordnungID", CStr(0)},
                {"Timestamp", "'" & Now & "'"},
                {"Username", "'" & Replace(strActUsername, "'", "''") & "'"}
                }

            If ConnSQL.State = ConnectionState.Closed Then
                ConnSQL.Open()
                blnCloseConn = True
            End If
            Base.SQL.InsertInto("tblMailHistorie", dc, ConnSQL)

        Catch ex As Exception
        Finally
            ' Closes only a connection this method opened, leaving a caller's open connection as
            ' it was.
            If blnCloseConn Then ConnSQL.Close()
        End Try
    End Sub

End Class
