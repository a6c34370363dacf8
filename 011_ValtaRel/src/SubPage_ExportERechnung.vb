' Exports the invoice rows selected in a grid as XML e-invoice files into a folder the user picks.
' Page_Initialized sets up the page, wires the grid's selection event and builds grid 43, and
' selecting rows enables the export button and shows the selection count. btnExport_Click runs a
' stored procedure per selected row over one SQL Server connection and shows its message rows,
' rewriting "is missing." messages through a SQLite lookup in GetRealText. It then writes the
' returned XML to a file with a name not yet in use and marks the billing row through
' SetAbrechnFarbe. Afterwards grid 43 is refreshed and the number of written files is reported.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Net.Mail
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports ClosedXML.Excel
Imports cyneren.base
Imports DotSpatial.Projections

Public Class SubPage_ExportERechnung

    ''' <summary>
    ''' Object ID handed to the shared page-setup routine when the page initializes.
    ''' </summary>
    Private lngDBObjectID As Long = 167
    Private lstErrorInvoices As New List(Of String)


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Call Mod_PageSettings.SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "E-Rechnung (Export)", True)


        If Mod_Funktionen.boolSingleMode = True Then
            GrHeader.Visibility = Visibility.Collapsed
        End If


        Call SetHandler()


        ' Flexigrid über Vorlage erstellen
        Call FlexiMini.BuildGrid_Mini(43, Nothing, False)
    End Sub


    Private Sub SetHandler()
        ' Every selection change in the grid lands in DGrid_Flexi_SelectionChanged.
        AddHandler FlexiMini.GetDGMain().SelectionChanged, AddressOf DGrid_Flexi_SelectionChanged
    End Sub


    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Call Mod_LockScreen.SwitchLockScreen(Mod_Funktionen.strActModul, NavigationService.Source.ToString(), False)
    End Sub


    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Call Mod_Funktionen.SetMTCForecolor(sender, e)

    End Sub


    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' The button is enabled on any selection change, including one that leaves nothing
        ' selected, so btnExport_Click checks for an empty selection itself.
        btnExport.IsEnabled = True
        ' Only counts above one get the plural text; zero and one both use the singular, e.g. "0
        ' Datensatz selektiert".
        If FlexiMini.GetDGMain().SelectedItems.Count > 1 Then
            UC_SelectedInfo.UC_Title = FlexiMini.GetDGMain().SelectedItems.Count & " Datensätze selektiert"
        Else
            UC_SelectedInfo.UC_Title = FlexiMini.GetDGMain().SelectedItems.Count & " Datensatz selektiert"
        End If
        UC_SelectedInfo.UC_ImageSource = "/ValtaRel;component/Medien/Icons/info_24px.png"

    End Sub


    ''' <summary>
    ''' Pumps the Windows Forms message queue four times with 10 ms pauses, about 40 ms in total, so
    ''' pending UI updates can be drawn.
    ''' </summary>
    Private Sub RefreshMask()
        For intI As Integer = 0 To 3
            Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub


    ''' <summary>
    ''' Sets ExImport to 1000 on the tblAbrechnDaten row with the given AbrechnID, over its own
    ''' short connection separate from the one the export loop holds open.
    ''' </summary>
    Private Sub SetAbrechnFarbe(ByVal AbrechnID As Long)

        Using SQLCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            Dim ColumnList As New Dictionary(Of String, String)
            ' The integer is converted to the string "1000" on Add because the dictionary holds
            ' strings.
            ColumnList.Add("ExImport", 1000)

            SQL.UpdateTable("tblAbrechnDaten", "AbrechnID", AbrechnID, "", ColumnList, SQLCon)

        End Using

    End Sub

    ''' <summary>
    ''' Starts from the fallback text "Businessterm X fehlt". If tblDBBusinessTerms in the local
    ''' SQLite database has a row for X, only the first row's Ausgabe is appended in parentheses,
    ''' giving "Businessterm X fehlt (Ausgabe)".
    ''' </summary>
    Private Function GetRealText(ByVal BT As String) As String

        Dim strOut As String = "Businessterm " & BT & " fehlt"

        Const cstrSQL As String = "SELECT * FROM tblDBBusinessTerms WHERE BusinessTerm=@BT"

        Using SQLiteCon As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            Using cmd As New SQLiteCommand(cstrSQL, SQLiteCon)

                cmd.Parameters.AddWithValue("@BT", BT)

                Using dr = cmd.ExecuteReader
                    If dr.Read Then
                        Dim strAusgabe As String = dr("Ausgabe")

                        strOut = "Businessterm " & BT & " fehlt (" & strAusgabe & ")"
                    End If
                End Using
            End Using
        End Using

        Return strOut

    End Function


    Private Sub btnOpenMandantenInfos_Click(sender As Object, e As RoutedEventArgs)

        ' Infoseite Abrechnung > 166
        Mod_Funktionen.MakeFunction(166, "")
    End Sub


    Private Sub btnOpenKunden_Click(sender As Object, e As RoutedEventArgs)
        Dim psi As New System.Diagnostics.ProcessStartInfo()

        psi.FileName = System.Reflection.Assembly.GetEntryAssembly().Location
        ' Pipe-separated start arguments with empty slots kept: with client C, user U and year Y
        ' the string is "4||C|U||70|Y|0".
        psi.Arguments = "4||" & Mod_Funktionen.lngActClientID & "|" & Mod_Funktionen.lngActUserID & "||" & 70 & "|" & Mod_Funktionen.lngActYear & "|0"

        ' Without the shell, FileName is started directly as an executable, so a second instance
        ' of this same program is launched.
        psi.UseShellExecute = False
        System.Diagnostics.Process.Start(psi)
    End Sub


    Private Async Sub MI_Open_Click(sender As Object, e As RoutedEventArgs)
        ' The menu item's Tag must hold an ImportDetails. The path is wrapped in quotes so that
        ' spaces in it survive as a single explorer argument.
        Dim importPath As String = CType(sender.tag, ImportDetails).Path
        System.Diagnostics.Process.Start("explorer.exe", """" & importPath & """")
    End Sub


    Private Async Sub btnExport_Click(sender As Object, e As RoutedEventArgs)
        Dim DG As DataGrid = FlexiMini.GetDGMain

        ' Guard needed because the export button stays enabled after the selection is cleared.
        If DG.SelectedItems.Count = 0 Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Kein Datensatz selektiert", "Es wurde noch kein Datensatz selektiert.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' ---------------------------------------------------------------------
        ' Ausgewähltes Verzeichnis zum Export
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog()
        ' Cancelling the folder dialog ends the handler with no export, no grid refresh and no
        ' status message.
        If (fbd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' Der Benutzer hat auf die Schaltfläche "Ordner auswählen" geklickt.
            Dim SelectedDirectory As String = fbd.SelectedPath
            ' Counts only invoices whose XML file was actually written.
            Dim intExportCount As Integer = 0

            ' Datenverbindung öffnen
            Using MyConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)

                ' All selected rows share the one open connection, and each row gets its own
                ' command.
                For introw = 0 To DG.SelectedItems.Count - 1

                    ' XML-Datei Daten in Variable einlesen
                    Using SQLCmd As New SqlCommand("dbo.Invoice_getInvoiceForExport", MyConnection)

                        SQLCmd.CommandType = CommandType.StoredProcedure
                        SQLCmd.Parameters.AddWithValue("@abrechnID", DG.SelectedItems(introw)("AbrechnID"))
                        SQLCmd.Parameters.AddWithValue("@isAdministrationCustomer", False)
                        ' The invoice XML comes back only through this output parameter, while the
                        ' result set carries message rows.
                        Dim parOutput As New SqlParameter("@invoiceOut", SqlDbType.Xml)
                        parOutput.Direction = ParameterDirection.Output
                        SQLCmd.Parameters.Add(parOutput)

                        Try
                            Using MyreaderMsg As SqlDataReader = SQLCmd.ExecuteReader

                                Dim strText As String = ""

                                While MyreaderMsg.Read()
                                    Try
                                        Dim strMeldungsTyp As String = MyreaderMsg("msgType").ToString
                                        Dim strMeldung As String = MyreaderMsg("msgText").ToString
                                        Dim strBusinessTerm As String = MyreaderMsg("businessTerm").ToString

                                        Dim strAusgabe As String = strMeldung
                                        ' Right takes the last 11 characters, exactly the length
                                        ' of "is missing.", and such messages are replaced by the
                                        ' business-term text from GetRealText.
                                        If Right(strMeldung, 11) = "is missing." Then
                                            strAusgabe = GetRealText(strBusinessTerm)
                                        End If

                                        strText = strText & strAusgabe & vbNewLine
                                    Catch ex As Exception
                                        ' Fehlerbehandlung innerhalb der Schleife
                                        ' Lesen der verfügbaren Daten und Anzeigen
                                        Dim strFelder As String = ""
                                        ' If reading the expected columns failed, every column
                                        ' name and value of the current row is dumped instead. If
                                        ' that dump fails too, the first exception's message is
                                        ' used.
                                        Try
                                            For i As Integer = 0 To MyreaderMsg.FieldCount - 1
                                                strFelder &= MyreaderMsg.GetName(i) & ": " & MyreaderMsg.Item(i).ToString() & vbCrLf
                                            Next
                                        Catch ex2 As Exception
                                            ' Fehler beim Lesen der restlichen Daten
                                            strFelder = ex.Message
                                        End Try

                                        ' An empty dump, for example a row with no columns, falls
                                        ' back to reporting the exception message.
                                        If strFelder <> "" Then
                                            strText &= "SQL-Meldung:" & vbCrLf & strFelder & vbCrLf
                                        Else
                                            strText &= "Fehler beim Lesen der SQL-Meldung: " & ex.Message & vbCrLf
                                        End If
                                    End Try
                                End While

                                ' Falls Fehler vorhanden angezeigen
                                If Len(strText) > 0 Then
                                    ' Messages are only shown and do not stop the export. A file
                                    ' is still written below whenever the procedure returned XML.
                                    Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Export-Fehler bei Rechnung " & DG.SelectedItems(introw)("RechnNr"), strText, "Ok", "", "", "", 0)
                                End If

                            End Using

                            ' The output parameter is read after the reader's Using block ends,
                            ' because SQL Server fills output parameters only once the result set
                            ' is closed.
                            Dim strXmlData As String = ""
                            ' Without XML, whether Nothing or DBNull, the row gets no file, is not
                            ' marked and is not counted.
                            If Not parOutput.Value Is Nothing AndAlso Not IsDBNull(parOutput.Value) Then
                                strXmlData = parOutput.Value.ToString()

                                ' XML-Datei in Ziel-Order schreiben.
                                Dim strKunde As String = DG.SelectedItems(introw)("Kunde").ToString()
                                ' Line breaks are removed, then each character invalid in file
                                ' names becomes "_", so "A/B GmbH" yields "A_B GmbH".
                                strKunde = strKunde.Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
                                For Each chrInvalid As Char In System.IO.Path.GetInvalidFileNameChars()
                                    strKunde = strKunde.Replace(chrInvalid, "_"c)
                                Next
                                ' Only ":", "." and "/" in the current date and time are replaced. A
                                ' text like "DD.MM.YYYY hh:mm:ss" becomes "DD_MM_YYYY hh_mm_ss",
                                ' and the space stays.
                                Dim strFile As String = SelectedDirectory & "\ERechnung_" & strKunde & "_" & Replace(Replace(Replace(Now(), ":", "_"), ".", "_"), "/", "_")
                                Dim strFileOut As String = strFile & ".xml"
                                Dim intI As Integer = 1
                                ' If the name is taken, for example by a second export in the same
                                ' second, "_1", "_2" and so on are tried until a free name is
                                ' found.
                                While File.Exists(strFileOut)
                                    strFileOut = strFile & "_" & intI & ".xml"
                                    intI = intI + 1
                                End While

                                ' Encoding.UTF8 writes a byte-order mark at the start of the file.
                                ' The billing row is marked only after this write succeeds, so a
                                ' failed write leaves it unmarked.
                                System.IO.File.WriteAllText(strFileOut, strXmlData, System.Text.Encoding.UTF8)

                                ' Abrechnung markieren
                                SetAbrechnFarbe(DG.SelectedItems(introw)("AbrechnID"))

                                intExportCount += 1
                            End If
                        Catch ex As Exception
                            ' Any exception for one row is shown in a message box, and the loop
                            ' goes on with the next row without counting this one.
                            MsgBox("Fehler: " & ex.Message)
                        End Try
                    End Using
                Next
            End Using

            ' Grid refresh
            FlexiMini.Refresh(43)


            ' The grid above is refreshed even when nothing was exported, and zero exports produce
            ' no status message.
            If intExportCount = 1 Then
                Mod_Funktionen.ShowStatusInfo("Es wurde 1 Rechnung exportiert", "Green", 1, False)
            ElseIf intExportCount > 1 Then
                Mod_Funktionen.ShowStatusInfo("Es wurden " & intExportCount & " Rechnungen exportiert", "Green", 1, False)
            End If
        End If

    End Sub

End Class
