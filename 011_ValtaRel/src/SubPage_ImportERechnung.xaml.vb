' Lets the user queue electronic invoices, either PDFs with embedded XML or plain XML files, from
' a file dialog, drag and drop or the clipboard. Each file is checked with EInvoiceValidator and
' staged in the database through Invoice_readXml, and only then does a row with supplier
' information appear in SP_Elements. Each row's Tag holds an ImportDetails object: its
' InvoiceXmlID links the row to the staged data, and its LieferantID gives the supplier state
' (positive for a known supplier, 0 for an unknown seller that will be created, -1 when no seller
' name was read). btnImport_Click walks the rows in panel order, creates missing suppliers through
' SQL_SaveOrUpdate, runs Invoice_processInvoice and marks each attempted row as imported. Removing
' rows, aborting or opening the page calls Invoice_cleanup for the staged ids, and the file
' failures of a batch are collected in lstErrorInvoices and reported once by CheckErrors.
Imports Microsoft.SqlServer
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Syncfusion.XlsIO.Implementation
Imports cyneren.base
Imports System.Windows.Controls
Imports Syncfusion.Windows.Shared
Imports EInvoiceValidator_4_8
Imports System.Xml
Imports System.Text
Imports System.Text.RegularExpressions
Public Class SubPage_ImportERechnung

    ''' <summary>
    ''' Object id of this page, passed to SubPageLoadStartParameter when the page initializes.
    ''' </summary>
    Private lngDBObjectID As Long = 155
    ''' <summary>
    ''' Full paths of files that failed extraction, validation or reading in the current batch. Each
    ''' entry point clears it before adding files, AddToPanel adds paths without duplicates, and
    ''' CheckErrors reports them.
    ''' </summary>
    Private lstErrorInvoices As New List(Of String)

    ''' <summary>
    ''' Folder with the validation files handed to EInvoiceValidator for every file.
    ''' Page_Initialized stops before CleanUp when this folder is missing.
    ''' </summary>
    Private ValiPath As String = strActApplicationPath & "EInvoiceValidator\"

    ''' <summary>
    ''' Error text of the row currently being imported. SQL_SaveOrUpdate writes it, and
    ''' btnImport_Click resets it for each row and shows it when the row fails.
    ''' </summary>
    Private strErrtext As String = ""

    ''' <summary>
    ''' Discards the staged invoices of every listed row, and only then releases the lock screen for
    ''' this module and page.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        CleanUp()

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Runs Invoice_cleanup for one staged invoice or, with the default 0, for every row in
    ''' SP_Elements, using one command per row over a shared connection. An empty panel returns at
    ''' once, even when an id is given. A failing call is swallowed, so one bad id does not stop
    ''' cleanup of the remaining rows.
    ''' </summary>
    Private Sub CleanUp(Optional ByVal InvoiceXmlID As Long = 0)

        If SP_Elements.Children.Count = 0 Then
            Exit Sub
        End If

        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            If InvoiceXmlID = 0 Then
                For Each el In SP_Elements.Children
                    ' Each row's Tag is the ImportDetails object set in AddToPanel.
                    Dim cls As ImportDetails = el.tag
                    strSQL = "EXEC dbo.Invoice_cleanup
		                @invoiceXmlId = @invoiceXmlId"
                    Using cmd As New SqlCommand(strSQL, con)
                        Try
                            cmd.Parameters.AddWithValue("@invoiceXmlId", cls.InvoiceXmlID)
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                        End Try
                    End Using
                Next
            Else
                strSQL = "EXEC dbo.Invoice_cleanup
		            @invoiceXmlId = @invoiceXmlId"
                Using cmd As New SqlCommand(strSQL, con)
                    Try
                        cmd.Parameters.AddWithValue("@invoiceXmlId", InvoiceXmlID)
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try
                End Using
            End If
        End Using
    End Sub

    Public Function GetSP_Elements() As StackPanel
        Return SP_Elements
    End Function

    ''' <summary>
    ''' Builds the display text for a known supplier from tblLieferanten, limited to the current
    ''' client. The lines are name, street and "PLZ Ort". The street line is added only when it is
    ''' non-empty, and the town line only when both post code and town are non-empty. When no row or
    ''' no name is found the result is an empty string, because Len of an unset string is 0 in VB.
    ''' </summary>
    Private Function GetLieferantAdress(ByVal LieferantID As Long) As String
        Dim Firmenname As String
        Dim Address As String
        Dim PLZ As String
        Dim Ort As String


        Dim strAdress As String = ""
        Dim strSQL = "SELECT NameVorname, Straße, PLZ, Ort FROM tblLieferanten WHERE LieferantJD=@ID AND ClientID=@ClientID"

        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlCommand(strSQL, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@ID", LieferantID)
                Using r = cmd.ExecuteReader
                    If r.Read Then
                        Firmenname = Nz(r("NameVorname"), "")
                        Address = Nz(r("Straße"), "")
                        PLZ = Nz(r("PLZ"), "")
                        Ort = Nz(r("Ort"), "")
                    End If
                End Using
            End Using
        End Using

        If Len(Firmenname) > 0 Then
            strAdress = Firmenname
            If Len(Address) > 0 Then
                strAdress = strAdress & vbNewLine & Address
            End If
            If Len(PLZ) > 0 And Len(Ort) > 0 Then
                strAdress = strAdress & vbNewLine & PLZ & " " & Ort
            End If
        End If

        Return strAdress

    End Function

    ''' <summary>
    ''' Shows the no-data placeholder (Visibility 0 = Visible) and disables import unless at least
    ''' one row is not imported yet. In that case the placeholder is collapsed (2) and import is
    ''' enabled. A panel that holds only imported rows therefore shows the placeholder again.
    ''' </summary>
    Private Sub SetUCNoData()
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = 0
            btnImport.IsEnabled = False
        Else
            UC_NoData.Visibility = 0
            btnImport.IsEnabled = False

            For Each el In SP_Elements.Children
                If CType(el.Tag, ImportDetails).IsImported = False Then
                    UC_NoData.Visibility = 2
                    btnImport.IsEnabled = True
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the validated XML, sends it to the database for staging and fills cls with the staged
    ''' id, the supplier id and a display message. Database failures are reported through cls.Err
    ''' and cls.Message instead of being thrown.
    ''' </summary>
    Private Sub GetXMLInformations(ByVal strPath As String, ByVal cls As ImportDetails)

        Dim xel As New System.Xml.XmlDocument

        ' With no resolver set, external references in the document are not fetched, although DTDs
        ' are still parsed.
        Dim settings As New XmlReaderSettings() With {
            .XmlResolver = Nothing,
            .DtdProcessing = DtdProcessing.Parse
        }

        Using xtr As XmlReader = XmlReader.Create(strPath, settings)
            xel.Load(xtr)
        End Using

        ' Serializes the document again into a string. Because the writer targets a StringBuilder,
        ' the declaration reads encoding="utf-16".
        Dim sb As New System.Text.StringBuilder()

        With sb
            Using xw As Xml.XmlWriter = xml.XmlWriter.Create(sb, New XmlWriterSettings With {
                            .OmitXmlDeclaration = False,
                            .Encoding = Encoding.Unicode,
                            .Indent = False
                        })
                xel.WriteTo(xw)
            End Using
        End With

        ' Removes the encoding attribute from the declaration, so that <?xml version="1.0"
        ' encoding="utf-16"?> becomes <?xml version="1.0"?>. The text passed as an Xml parameter
        ' then states no encoding that could disagree with how the string is sent.
        Dim InvoiceXml As String = Text.RegularExpressions.Regex.Replace(
            sb.ToString(),
            " encoding=""UTF-(8|16)""",   ' erwischt UTF-8 und UTF-16
            "",
            RegexOptions.IgnoreCase
        )

        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Try
                ' The batch creates #Invoice_readXmlResults empty, with the columns of
                ' tblt_Invoice_readXmlResult, runs Invoice_readXml, and then takes the first
                ' invoiceXmlId from that temp table. It selects that id as the result set the
                ' reader below reads first. Only when the id is positive does it run
                ' Invoice_getSellerDetails as a second result set.
                Dim strCmd As String =
                 "DECLARE @readXmlTblt tblt_Invoice_readXmlResult;

                DROP TABLE IF EXISTS #Invoice_readXmlResults;

                SELECT *
                INTO #Invoice_readXmlResults
                FROM @readXmlTblt;

                EXECUTE [dbo].[Invoice_readXml] @invoice;

                DECLARE @invoiceXmlId INT =
                (
                    SELECT TOP 1 invoiceXmlId
                    FROM #Invoice_readXmlResults
                );

                SELECT @invoiceXmlId AS invoiceXmlId;

                IF ISNULL(@invoiceXmlId, 0) > 0
                BEGIN
                    EXECUTE [dbo].[Invoice_getSellerDetails]
                        @invoiceXmlId,
                        @clientId;
                END;"

                Using cmd As New SqlClient.SqlCommand(strCmd, con)
                    ' The XML goes in as SqlDbType.Xml, and @clientId limits the seller lookup to
                    ' the current client.
                    cmd.Parameters.Add("@invoice", SqlDbType.Xml).Value = InvoiceXml
                    cmd.Parameters.Add("@clientId", SqlDbType.Int).Value = lngActClientID

                    Using r = cmd.ExecuteReader
                        ' --- 1. Ergebnisset: InvoiceXmlId ---
                        If r.Read Then
                            If Not IsDBNull(r("invoiceXmlId")) Then
                                cls.InvoiceXmlID = CInt(r("invoiceXmlId"))
                            End If
                        End If

                        ' --- 2. Ergebnisset: SellerDetails (falls InvoiceXmlId > 0) ---
                        If cls.InvoiceXmlID > 0 Then
                            ' Seller details are read only when a staged id came back, matching
                            ' the IF in the batch. A NULL LieferantJD means the seller is not in
                            ' the supplier master data, and it becomes 0.
                            If r.NextResult() Then
                                If r.Read Then
                                    cls.LieferantID = If(IsDBNull(r("LieferantJD")), 0, CInt(r("LieferantJD")))
                                End If
                            End If
                        End If
                    End Using
                End Using

                ' --- Weitere Pfade ---

                ' Falls InvoiceXmlId nicht ermittelt werden konnte -> Fehler
                If cls.InvoiceXmlID <= 0 Then
                    cls.Err = True
                    cls.Message = "Rechnung konnte nicht gelesen werden"
                    Exit Sub
                End If

                ' Falls Lieferant unbekannt -> Lieferantendaten aus der Rechnung ermitteln
                If cls.LieferantID = 0 Then
                    Dim strLieferant As String = GetSellerDetails(cls)

                    ' LieferantID 0 marks a seller with a readable name, which btnImport_Click
                    ' will create as a supplier. -1 marks a seller without a name; it is not
                    ' created automatically and is passed unchanged to Invoice_processInvoice.
                    If Len(strLieferant) > 0 Then
                        cls.Err = False
                        cls.Message = strLieferant
                        cls.LieferantID = 0
                    Else
                        cls.Err = False
                        cls.Message = "Lieferant nicht erkannt"
                        cls.LieferantID = -1
                    End If
                Else
                    cls.Err = False
                    ' For a known supplier the message shows the master-data address, not the
                    ' seller data from the invoice, and the Lieferant detail fields of cls are not
                    ' filled here.
                    cls.Message = GetLieferantAdress(cls.LieferantID)
                End If

            Catch ex As Exception
                cls.Err = True
                cls.Message = ex.Message
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns the stored value of business term BT-2 (the invoice issue date in EN 16931) for the
    ''' staged invoice, or Nothing when no row exists. AddToPanel reads its first four characters as
    ''' the year. A query error is shown in a message box and also gives Nothing.
    ''' </summary>
    Private Function GetRechnungsdatum(ByVal InvoiceXmlID As Long) As String
        Dim strLieferant As String
        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            strSQL = "SELECT businessTermValue
            FROM dbo.tbl_Invoice_invoiceBusinessTerms
            WHERE invoiceXmlId = @invoiceXmlId AND businessTerm = 'BT-2';"
            Using cmd = New SqlClient.SqlCommand(strSQL, con)
                Try
                    cmd.Parameters.AddWithValue("@invoiceXmlId", InvoiceXmlID)
                    Using r = cmd.ExecuteReader
                        If r.Read Then
                            strLieferant = Convert.ToString(r("businessTermValue"))
                        End If
                    End Using
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using

        End Using

        Return strLieferant
    End Function

    ''' <summary>
    ''' Reads the seller as written on the staged invoice through Invoice_getSellerDetails and
    ''' copies name, address, contact and bank fields into cls for a later supplier creation. It
    ''' returns the same three-line layout as GetLieferantAdress. An empty seller name gives an
    ''' empty string, which GetXMLInformations turns into LieferantID -1.
    ''' </summary>
    Private Function GetSellerDetails(ByVal cls As ImportDetails) As String
        Dim strAdress As String
        Dim strLieferant As String = ""
        Dim strPLZ As String = ""
        Dim strCity As String = ""
        Dim strAdr As String = ""
        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            strSQL = "EXECUTE [dbo].[Invoice_getSellerDetails] @invoiceXmlId, @clientId"
            Using cmd = New SqlClient.SqlCommand(strSQL, con)
                Try
                    cmd.Parameters.AddWithValue("@invoiceXmlId", cls.InvoiceXmlID)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    Using r = cmd.ExecuteReader
                        If r.Read Then
                            strLieferant = If(IsDBNull(r("sellerName")), Nothing, r("sellerName").ToString())
                            If Not String.IsNullOrEmpty(strLieferant) Then
                                ' Nur den ersten Buchstaben groß schreiben, Rest so lassen
                                strLieferant = Char.ToUpper(strLieferant(0)) & strLieferant.Substring(1)

                                ' Optional: typische Rechtsformen in die richtige Schreibweise bringen
                                strLieferant = Replace(strLieferant, "gmbh", "GmbH")
                                ' Replace is case-sensitive here, so only all-lowercase forms
                                ' change: "muster gmbh & co. kg" becomes "Muster GmbH & Co. KG". "
                                ' ag " needs a space on both sides, so a name that ends in "ag" is
                                ' left as it is.
                                strLieferant = Replace(strLieferant, "co. kg", "Co. KG")
                                strLieferant = Replace(strLieferant, " ag ", " AG ")
                            End If

                            strCity = If(IsDBNull(r("sellerCity")), Nothing, r("sellerCity").ToString())

                            ' ersten Buchstaben groß, Rest so lassen
                            If Not String.IsNullOrEmpty(strCity) Then
                                strCity = Char.ToUpper(strCity(0)) & strCity.Substring(1)
                            End If

                            strPLZ = If(IsDBNull(r("SellerZipCode")), Nothing, r("SellerZipCode"))

                            strAdr = If(IsDBNull(r("sellerStreet1")), Nothing, r("sellerStreet1").ToString())

                            ' ersten Buchstaben groß, Rest so lassen
                            If Not String.IsNullOrEmpty(strAdr) Then
                                strAdr = Char.ToUpper(strAdr(0)) & strAdr.Substring(1)
                            End If
                            Dim LieferantJDMappingUncertain As Long = r("LieferantJDMappingUncertain")
                            Dim strMail As String = If(IsDBNull(r("sellerContactEmailAdress")), Nothing, r("sellerContactEmailAdress").ToString())
                            ' Bank and phone fall back to empty strings, while e-mail, city,
                            ' street and name may stay Nothing. SQL_SaveOrUpdate maps Nothing to
                            ' an empty string when it builds its parameters.
                            Dim strIBAN As String = If(IsDBNull(r("sellerPaymentAccountIdentifier")), "", r("sellerPaymentAccountIdentifier").ToString())
                            Dim strBIC As String = If(IsDBNull(r("sellerPaymentServiceProviderIdentifier")), "", r("sellerPaymentServiceProviderIdentifier").ToString())
                            Dim strKontoinhaber As String = If(IsDBNull(r("sellerPaymentAccountName")), "", r("sellerPaymentAccountName").ToString())
                            Dim strPhone As String = If(IsDBNull(r("sellerContactPhoneNumber")), "", r("sellerContactPhoneNumber").ToString())

                            cls.LieferantEmail = strMail
                            cls.LieferantName = strLieferant
                            cls.LieferantCity = strCity
                            cls.LieferantZipCode = strPLZ
                            cls.LieferantStreet = strAdr
                            cls.LieferantPhone = strPhone
                            cls.LieferantKontoinhaber = strKontoinhaber
                            cls.LieferantIBAN = strIBAN
                            cls.LieferantBIC = strBIC
                        End If
                    End Using
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using

        End Using

        strAdress = strLieferant

        ' Same layout rule as GetLieferantAdress: the town line needs both post code and city, and
        ' an empty name returns an empty string without address lines.
        If Len(strLieferant) > 0 Then
            If Len(strAdr) > 0 Then
                strAdress = strAdress & vbNewLine & strAdr
            End If
            If Len(strPLZ) > 0 And Len(strCity) > 0 Then
                strAdress = strAdress & vbNewLine & strPLZ & " " & strCity
            End If
        End If

        Return strAdress
    End Function

    ''' <summary>
    ''' Creates a supplier from the seller data in cls through Lieferanten_INSERT inside a
    ''' transaction and returns the new id. On a warning, an error or an exception it returns 0 and
    ''' leaves the reason in strErrtext. The procedure answers with rows of msgNumber, msgType and
    ''' msgText, and an "ok" row carries the new id in msgText.
    ''' </summary>
    Private Function SQL_SaveOrUpdate(ByVal cls As ImportDetails) As Long
        Dim lngLieferID As Long
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim strCmd As String = ""
        Dim strVal As String = ""
        ' One VALUES row per supplier column, as name/value pairs. Only the last entry lacks a
        ' trailing comma, so joining all ten entries gives a valid list. LieferantUnterscheidID is
        ' the literal '1', and every other value is a parameter.
        Dim liste As New List(Of String) From {
            "('NameVorname',@NameVorname),",
            "('Straße',@Strasse),",
            "('PLZ',@PLZ),",
            "('Ort',@Ort),",
            "('ClientID',@ClientID),",
            "('User',@User),",
            "('Timestamp',@Timestamp),",
            "('Tel',@Tel),",
            "('LieferantUnterscheidID','1'),",
            "('Mail',@Mail)"
            }

        For i As Integer = 0 To liste.Count - 1
            strVal += liste(i)
        Next

        ' The table-valued variable carries the column/value pairs into Lieferanten_INSERT, and
        ' @userID is passed separately.
        strCmd = "DECLARE @valToInsert dbo.tblt_Lieferanten_ValuesToInsert
            INSERT INTO  @valToInsert(lieferColumnName, lieferValue)
            VALUES " & strVal & "
	        EXEC dbo.Lieferanten_INSERT 
		    @lieferValuesToInsert  = @valToInsert, @userID  = @userID"

        Using con As Data.SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Dim sqltrx As Data.SqlClient.SqlTransaction = con.BeginTransaction(Data.IsolationLevel.ReadCommitted)
            Using cmd As SqlClient.SqlCommand = New SqlCommand(strCmd, con, sqltrx)
                cmd.Parameters.AddWithValue("@NameVorname", If(cls.LieferantName, ""))
                cmd.Parameters.AddWithValue("@Strasse", If(cls.LieferantStreet, ""))
                cmd.Parameters.AddWithValue("@PLZ", If(cls.LieferantZipCode, ""))
                cmd.Parameters.AddWithValue("@Ort", If(cls.LieferantCity, ""))
                ' Client id and timestamp are converted to strings here. CStr(Now) formats the
                ' timestamp with the current culture.
                cmd.Parameters.AddWithValue("@ClientID", CStr(lngActClientID))
                cmd.Parameters.AddWithValue("@User", If(strActUsername, ""))
                cmd.Parameters.AddWithValue("@Timestamp", CStr(Now()))
                cmd.Parameters.AddWithValue("@Tel", If(cls.LieferantPhone, ""))
                cmd.Parameters.AddWithValue("@Mail", If(cls.LieferantEmail, ""))
                cmd.Parameters.AddWithValue("@userID", lngActUserID)
                Try
                    Using objReader As Data.SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While objReader.Read()
                            Dim msgNumber As String = objReader("msgNumber")
                            strMsgType = objReader("msgType")
                            ' The type of the last row read decides the outcome below. Several
                            ' "error" rows are joined line by line, a non-numeric "ok" text leaves
                            ' the id at 0, and a "warning" ends the method at once.
                            Select Case strMsgType.ToLower()
                                Case "ok"
                                    If IsNumeric(objReader("msgText")) Then
                                        lngLieferID = objReader("msgText")
                                    End If
                                Case "warning"
                                    strMsgText = objReader("msgText")
                                    strErrtext = strMsgText
                                    ' A warning rolls back and returns immediately, so no supplier
                                    ' is created and the warning text becomes the row's error
                                    ' message.
                                    sqltrx.Rollback()
                                    Return 0
                                Case "error"
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = objReader("msgText")
                                    Else
                                        strMsgText = strMsgText & vbNewLine & objReader("msgText")
                                    End If

                            End Select
                        End While
                    End Using
                    ' Commit runs whenever no warning occurred, including after "error" rows. Any
                    ' exception while reading or committing rolls back and is turned into an
                    ' "Error" outcome with the exception message.
                    sqltrx.Commit()
                Catch commitException As Exception
                    strMsgType = "Error"
                    strMsgText = commitException.Message
                    sqltrx.Rollback()
                End Try
            End Using

        End Using

        Select Case strMsgType.ToLower()
            Case "ok"
                Return lngLieferID
            Case "error"
                strErrtext = strMsgText
                Return 0
            Case Else
                Return 0
        End Select


    End Function

    ''' <summary>
    ''' Pumps pending window messages four times with 10 ms pauses, about 40 ms in total. Status
    ''' changes made during the synchronous import loop are then painted before the next database
    ''' call blocks the UI thread.
    ''' </summary>
    Private Sub RefreshMask()
        For i As Integer = 0 To 3
            System.Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Chooses the success text from the Art of the created tblRechnungen row. "gutschrift" gives
    ''' the credit-note text, while "auszahlung" and an empty or missing value give the invoice
    ''' text. Any other non-empty Art is shown as it is, and any exception falls back to the invoice
    ''' text.
    ''' </summary>
    Private Function getEinleseText(ByVal RechnID As Long) As String
        Dim strText As String = "Rechnung erfolgreich eingelesen"

        Dim str As String

        Try
            Dim strSQL As String = "SELECT Art FROM tblRechnungen WHERE RechnID=@RechnID"
            Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                Using cmd As New SqlClient.SqlCommand(strSQL, con)
                    cmd.Parameters.AddWithValue("@RechnID", RechnID)
                    Using r = cmd.ExecuteReader
                        If r.Read Then
                            str = Nz(r("Art"), Nothing)
                            If Len(str) > 0 Then
                                strText = str
                                If strText.ToLower = "gutschrift" Then
                                    strText = "Gutschrift erfolgreich eingelesen"
                                ElseIf strText.ToLower = "auszahlung" Then
                                    strText = "Rechnung erfolgreich eingelesen"
                                End If
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception

        End Try

        Return strText
    End Function

    ''' <summary>
    ''' Lets the user pick several files and adds each through AddToPanel. It starts a fresh error
    ''' list for the batch and reports it afterwards.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs)
        Dim MM As New Microsoft.Win32.OpenFileDialog With {
            .Multiselect = True
            }

        Dim resultMedia As Nullable(Of Boolean) = MM.ShowDialog()

        ' ShowDialog returns a nullable Boolean, and only True (OK) continues.
        If resultMedia = True Then
            SetLoadingMainWindowMini(True, "Daten werden geladen...")

            lstErrorInvoices.Clear()

            ' AddToPanel is an Async Sub and is not awaited. Each call runs synchronously up to
            ' its first Await, and anything after that Await, such as adding the row after the
            ' year notice, happens only once the message box is closed, possibly after CheckErrors
            ' has already run.
            For Each Media As String In MM.FileNames
                AddToPanel(Media)
            Next

            SetLoadingMainWindowMini(False, "Daten werden geladen...")

            CheckErrors()
        End If
    End Sub

    ''' <summary>
    ''' Handles files dropped onto the list the same way as btnAdd_Click, and fades the drop overlay
    ''' out both before and after loading.
    ''' </summary>
    Private Sub ScrollViewer_Drop(sender As Object, e As DragEventArgs)
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            brdDragDrop.BeginAnimation(UIElement.OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
            SetLoadingMainWindowMini(True, "Daten werden geladen...")

            lstErrorInvoices.Clear()

            ' GetData(FileDrop) yields the full paths of the dropped files.
            For Each Datei In e.Data.GetData(DataFormats.FileDrop)
                AddToPanel(Datei)
            Next

            SetLoadingMainWindowMini(False, "Daten werden geladen...")
            brdDragDrop.BeginAnimation(UIElement.OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
            CheckErrors()
        End If
    End Sub

    ''' <summary>
    ''' Fades the drop overlay in to 80% opacity while files are dragged over the list.
    ''' </summary>
    Private Sub ScrollViewer_DragEnter(sender As Object, e As DragEventArgs)
        Dim da As New DoubleAnimation(0.8, TimeSpan.FromSeconds(0.03))
        brdDragDrop.BeginAnimation(UIElement.OpacityProperty, da)
    End Sub

    ''' <summary>
    ''' Fades the overlay out again when the drag leaves the list without a drop.
    ''' </summary>
    Private Sub ScrollViewer_DragLeave(sender As Object, e As DragEventArgs)
        Dim da As New DoubleAnimation(0, TimeSpan.FromSeconds(0.05))
        brdDragDrop.BeginAnimation(UIElement.OpacityProperty, da)
    End Sub

    ''' <summary>
    ''' Builds a context menu for the list, scaled to the current zoom factor. "Hinzufügen" is
    ''' always offered. "Einfügen" appears whenever the clipboard holds data in any format, although
    ''' ClipPaste only adds file lists.
    ''' </summary>
    Private Sub SV_Media_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        Dim menu As New ContextMenu With {
            .Template = Application.Current.TryFindResource("Template_ContextMenu")
            }

        Dim mi As MenuItem

        ' A freshly created menu carries no ScaleTransform, so one with dblActZoomValue in both
        ' directions is attached.
        Dim scale = TryCast(menu.LayoutTransform, ScaleTransform)
        If scale Is Nothing Then
            scale = New ScaleTransform(dblActZoomValue, dblActZoomValue)
            menu.LayoutTransform = scale
        End If

        mi = New MenuItem With {.Tag = e.OriginalSource.tag, .Header = "Hinzufügen", .Template = Application.Current.TryFindResource("Template_DDBMenuItem"),
                .Icon = "Medien\ContextMenu\hinzufügen.png"}
        AddHandler mi.Click, AddressOf MediaContextClick
        menu.Items.Add(mi)

        Dim lngCount As Long = System.Windows.Clipboard.GetDataObject.GetFormats.Length
        If lngCount >= 1 Then
            mi = New MenuItem With {.Tag = e.OriginalSource.tag, .Header = "Einfügen", .Template = Application.Current.TryFindResource("Template_DDBMenuItem"),
                .Icon = "Medien\ContextMenu\einfügen.png"}
            AddHandler mi.Click, AddressOf MediaContextClick
            menu.Items.Add(mi)
        End If

        menu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Dispatches on the header text in lower case. "einfügen" pastes from the clipboard, and every
    ''' other item opens the file dialog.
    ''' </summary>
    Private Sub MediaContextClick(sender As Object, e As RoutedEventArgs)
        Select Case e.OriginalSource.header.ToString.ToLower
            Case "einfügen"
                ClipPaste(sender, e)
            Case Else
                btnAdd_Click(Nothing, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Double-clicking the list opens the file dialog as well.
    ''' </summary>
    Private Sub SV_Media_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        btnAdd_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Lets the user choose an existing supplier for one row. The first returned value becomes its
    ''' LieferantID, and the row's label and address text switch to the known-supplier look. Nothing
    ''' changes when the dialog returns Nothing or an empty result.
    ''' </summary>
    Private Async Sub MI_ChangeLieferant_Click(sender As Object, e As RoutedEventArgs)
        Dim result = LoadInputWindow(New SubPage_ImportERechnung_ChooseLieferant, False)
        MakeFunction(155, "")
        Threading.Thread.Sleep(100)
        If Not IsNothing(result) Then
            If result.Count > 0 Then
                ' The menu item's Tag is the same ImportDetails object as the row's Tag, so
                ' assigning LieferantID here also changes what btnImport_Click sends.
                Dim Impde As ImportDetails = sender.tag
                For Each element As Object In SP_Elements.Children
                    If CType(element.tag, ImportDetails).InvoiceXmlID = Impde.InvoiceXmlID Then
                        Impde.LieferantID = result(0)

                        Dim Message = GetLieferantAdress(Impde.LieferantID)
                        Impde.Message = Message

                        ' Relies on the layout built in AddToPanel: the first child of GrObjects
                        ' is a StackPanel that holds the UC_InfoLabel at index 0 and the message
                        ' TextBlock at index 1.
                        Dim SP As StackPanel = CType(element, UC_ElementAssigned).GrObjects.Children(0)
                        Dim UCInfoLabel As UC_InfoLabel = SP.Children(0)
                        Dim Te_Message As TextBlock = SP.Children(1)

                        UCInfoLabel.UC_Title = "Lieferant in Stammdaten erkannt"
                        UCInfoLabel.UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png"
                        UCInfoLabel.UC_TitleForeground = clsThememanager.Default_Green

                        Te_Message.Text = Message

                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hands the original file path, quoted because of spaces, to Explorer, which opens the file
    ''' with its associated program. The same handler is bound to a left click on the row, whose Tag
    ''' is the same ImportDetails.
    ''' </summary>
    Private Async Sub MI_Open_Click(sender As Object, e As RoutedEventArgs)
        Dim s As String = CType(sender.tag, ImportDetails).Path
        System.Diagnostics.Process.Start("explorer.exe", """" & s & """")
    End Sub

    ''' <summary>
    ''' Finds the row by its staged invoice id, drops its staged data and removes the row. Leaving
    ''' the loop right after Remove stops the enumeration from continuing over the changed
    ''' collection.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim Impde As ImportDetails = sender.tag

        For Each element As Object In SP_Elements.Children
            If CType(element.tag, ImportDetails).InvoiceXmlID = Impde.InvoiceXmlID Then
                CleanUp(Impde.InvoiceXmlID)
                SP_Elements.Children.Remove(element)
                Exit For
            End If
        Next

        SetUCNoData()
    End Sub
    ''' <summary>
    ''' CleanUp must run before Clear, because it reads the ids from the rows and returns at once on
    ''' an empty panel.
    ''' </summary>
    Private Async Sub MI_DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        CleanUp()
        SP_Elements.Children.Clear()

        SetUCNoData()
    End Sub
    ''' <summary>
    ''' Imports every listed row that is neither tagged "Err" nor already imported. It uses one
    ''' connection, works in panel order and updates each row's badge and message as it goes.
    ''' </summary>
    Private Async Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
        For Each el In SP_Elements.Children
            Dim uc As UC_ElementAssigned = el
            Dim Impde As ImportDetails = el.tag

            ' One confirmation covers all rows with LieferantID 0, which will be created as new
            ' suppliers. Rows with -1 do not trigger it.
            If Impde.LieferantID = 0 Then
                Dim result As Boolean = Await ShowMessageBox(CurrentWindow, "Unbekannte Lieferanten erkannt", "Einige Lieferanten sind noch nicht im System vorhanden und werden beim Import automatisch hinzugefügt.
Möchten Sie den Vorgang fortsetzen?",
                                                 "Ja", "Nein", "", "", MsgBoxStyle.OkOnly)

                If result = False Then Exit Sub

                Exit For
            End If
        Next

        Dim result2 As Boolean = Await ShowMessageBox(CurrentWindow, "Dateien importieren", "Möchten Sie die Dateien nun importieren?",
                                               "Ja", "Nein", "", "", MsgBoxStyle.OkOnly)

        If result2 = True Then

            ' Processes pending window messages so the closed dialog is repainted before the long
            ' loop starts.
            RefreshMask()

            ' Marks every pending row as waiting: dimmed, disabled and with a grey "Nicht
            ' eingelesen" badge. Each row is brightened again when the loop below reaches it.
            For Each el As UC_ElementAssigned In SP_Elements.Children
                If Not el.GrObjects.Tag = "Err" Then
                    If CType(el.Tag, ImportDetails).IsImported = False Then
                        el.UC_SubBorderRightText = "Nicht eingelesen"
                        el.UC_SubBorderRightBackcolor = clsThememanager.Default_SlateGray_Light
                        el.UC_SubBorderRightForeground = clsThememanager.Default_SlateGray
                        el.Opacity = 0.5
                        el.IsEnabled = False
                    End If
                End If
            Next

            btnImport.IsEnabled = False

            ' Import wird gestartet
            Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                For Each el In SP_Elements.Children
                    ' Cleared for each row, so an error from the previous invoice is not shown on
                    ' this one.
                    strErrtext = ""
                    Dim Impde As ImportDetails = el.tag
                    Dim UCImpde As UC_ElementAssigned = el

                    If Not UCImpde.GrObjects.Tag = "Err" Then
                        If Impde.IsImported = True Then
                            UCImpde.Opacity = 1
                        Else
                            UCImpde.UC_SubBorderRightBackcolor = clsThememanager.Default_Black
                            UCImpde.UC_SubBorderRightForeground = FindResource("Default_Black_Light")
                            UCImpde.UC_SubBorderRightText = "wird verarbeitet..."
                            ' Paints "wird verarbeitet..." before the blocking calls for this row.
                            RefreshMask()
                            Dim RechnID As Long = 0
                            Try
                                ' Compares the seller against the client's own seller name
                                ' (BT-27), post code (BT-38) and city (BT-37). A match turns this
                                ' row into a failure before a supplier is made or
                                ' Invoice_processInvoice runs. The names are lowercased before
                                ' comparing; post code and city are compared exactly.
                                If Impde.LieferantName.ToLower = CStr(clsEinvoice.GetCynerenKundeBusinessTermValue("BT-27", lngActClientID, Now, con)).ToLower _
                                    AndAlso Impde.LieferantZipCode = clsEinvoice.GetCynerenKundeBusinessTermValue("BT-38", lngActClientID, Now, con) _
                                    AndAlso Impde.LieferantCity = clsEinvoice.GetCynerenKundeBusinessTermValue("BT-37", lngActClientID, Now, con) Then
                                    strErrtext = "Der Lieferant der Rechnung entspricht den eigenen Mandanteninfos!"
                                    RechnID = 0
                                End If
                            Catch ex As Exception

                            End Try
                            ' Any exception in the comparison above, for instance from an unset
                            ' LieferantName, is swallowed and the row carries on. A non-empty
                            ' strErrtext skips supplier creation and processing and leaves RechnID
                            ' at 0, which sends the row into the failure branch.
                            If Len(strErrtext) = 0 Then
                                If Impde.LieferantID = 0 Then
                                    ' SQL_SaveOrUpdate returns 0 on failure and leaves its reason
                                    ' in strErrtext. Invoice_processInvoice still runs, with
                                    ' LieferantID 0.
                                    Dim lng = SQL_SaveOrUpdate(Impde)
                                    Impde.LieferantID = lng
                                End If
                                Using cmd As New Data.SqlClient.SqlCommand("[dbo].[Invoice_processInvoice]", con)
                                    cmd.CommandType = CommandType.StoredProcedure
                                    cmd.Parameters.AddWithValue("@invoiceXmlId", Impde.InvoiceXmlID)
                                    cmd.Parameters.AddWithValue("@lieferantJD", Impde.LieferantID)
                                    cmd.Parameters.AddWithValue("@userId", lngActUserID)
                                    Try
                                        Using r = cmd.ExecuteReader
                                            If r.Read Then
                                                RechnID = Convert.ToInt32(r("rechnId"))
                                            End If
                                        End Using
                                    Catch exIpoInvoice As Exception
                                        ' A supplier-creation message already in strErrtext takes
                                        ' precedence over the processing exception.
                                        If Len(strErrtext) = 0 Then strErrtext = exIpoInvoice.Message
                                    End Try
                                End Using
                            End If

                            ' A positive rechnId from Invoice_processInvoice is the only sign of
                            ' success.
                            If RechnID > 0 Then
                                UCImpde.ToolTip = "RechnID: " & RechnID
                                UCImpde.UC_SubBorderRightText = "Eingelesen"
                                UCImpde.UC_SubBorderRightBackcolor = FindResource("Default_Green_Light1")
                                UCImpde.UC_SubBorderRightForeground = clsThememanager.Default_Green

                                UCImpde.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
                                UCImpde.UC_LeftHinweisBorderBackground = clsThememanager.Default_Green

                                ' Rows whose supplier was created just now get the same green
                                ' label as rows that were known from the start.
                                If Impde.LieferantID > 0 Then
                                    Dim Msg As UC_InfoLabel = CType(UCImpde.GrObjects.Children(0), StackPanel).Children(0)
                                    Msg.UC_Title = "Lieferant in Stammdaten erkannt"
                                    Msg.UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png"
                                    Msg.UC_TitleForeground = clsThememanager.Default_Green
                                End If

                                Dim te As New TextBlock With {.FontSize = 11, .Foreground = clsThememanager.Default_Green, .FontWeight = FontWeights.SemiBold,
                                        .Margin = New Thickness(5, 5, 0, 0),
                                        .Text = getEinleseText(RechnID)}

                                ' Adds the text below the existing label and message in the row's
                                ' first StackPanel.
                                CType(UCImpde.GrObjects.Children(0), StackPanel).Children.Add(te)

                                ' Attaches the original file the user chose, not the temporary
                                ' extract, to the created record.
                                DragAndDrop.SaveMedia(5, RechnID, Nothing, Impde.Path, strActBackendPath, lngActClientID, lngActUserID, strActUsername, con)
                            Else
                                UCImpde.ToolTip = strErrtext
                                UCImpde.UC_SubBorderRightText = "Nicht eingelesen"

                                ' "Invoice with same " is exactly 18 characters long, so this
                                ' matches any server message that starts with it and replaces it
                                ' with the duplicate-document text.
                                If Left(strErrtext, 18) = "Invoice with same " Then
                                    strErrtext = "Dokument konnte nicht verarbeitet werden, weil dieses bereits eingelesen wurde"
                                End If

                                ' Only this exact server text is translated, and other messages
                                ' are shown unchanged.
                                If strErrtext = "'@lieferantJd' contains an unknown liefrantJD" Then
                                    strErrtext = "Lieferant konnte nicht ermittelt werden"
                                End If

                                ' Set again so the tooltip shows the translated text.
                                UCImpde.ToolTip = strErrtext

                                UCImpde.UC_SubBorderRightBackcolor = clsThememanager.Default_Red_Light1
                                UCImpde.UC_SubBorderRightForeground = clsThememanager.Default_Red
                                UCImpde.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
                                UCImpde.UC_LeftHinweisBorderBackground = clsThememanager.Default_Red

                                Dim te As New TextBlock With {.FontSize = 11, .Foreground = clsThememanager.Default_Red, .FontWeight = FontWeights.SemiBold,
                                        .Margin = New Thickness(5, 5, 0, 0),
                                        .Text = strErrtext}

                                CType(UCImpde.GrObjects.Children(0), StackPanel).Children.Add(te)
                            End If

                            ' Set for failed rows too, so later import runs skip this row.
                            Impde.IsImported = True
                            UCImpde.Opacity = 1
                        End If
                    End If
                Next

            End Using

            ShowStatusInfo("Einlesevorgang beendet")

        End If
    End Sub

    ''' <summary>
    ''' Adds files copied to the clipboard, at most 20 at a time, and then clears the clipboard
    ''' whatever it held. With more than 20 files it stops before adding or clearing anything.
    ''' </summary>
    Private Async Sub ClipPaste(sender As Object, e As RoutedEventArgs)
        If System.Windows.Clipboard.ContainsFileDropList Then
            Dim allFiles As System.Collections.Specialized.StringCollection = System.Windows.Clipboard.GetFileDropList()

            If allFiles.Count > 20 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es können maximal 20 Medien auf einmal hinzugefügt werden!",
                                     "Ok", "", "", "", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            lstErrorInvoices.Clear()

            For Each Datei In allFiles
                AddToPanel(Datei)
            Next

            CheckErrors()

        End If

        System.Windows.Clipboard.Clear()
    End Sub

    ''' <summary>
    ''' Lists every collected file path, one per line, in a single message box. Nothing is shown
    ''' when the batch had no failures.
    ''' </summary>
    Private Async Sub CheckErrors()
        ' Abschließend prüfen, ob es Ausfälle gab
        If lstErrorInvoices.Count > 0 Then
            Dim Text As String = "Nachfolgende Rechnungen konnten aufgrund Formatfehler nicht verarbeitet werden:" & vbNewLine & vbNewLine
            For i As Integer = 0 To lstErrorInvoices.Count - 1
                Text &= lstErrorInvoices(i) & vbNewLine
            Next

            Await ShowMessageBox(CurrentWindow, "Import-Fehler", Text,
                                 "Ok", "", "", "", MsgBoxStyle.OkOnly)
        End If
    End Sub

    ''' <summary>
    ''' Registers the page, hides the header in single mode (2 = Collapsed) and checks that the
    ''' validator folder exists. Without that folder the method returns before CleanUp.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As System.EventArgs)
        'Für Verknüpfung freigeben
        SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "E-Rechnung (Import)", True)

        If boolSingleMode = True Then
            GrHeader.Visibility = 2
        End If

        If IO.Directory.Exists(ValiPath) = False Then
            Await ShowMessageBox(CurrentWindow, "Validierungsdateien nicht gefunden", "Die Validierungsdateien wurden nicht gefunden." & vbNewLine & "Prüfen Sie, ob es in Ihrem Programmverzeichnis den Ordner 'EInvoiceValidator' gibt und versuchen es dann erneut.",
                                "Ok", "", "", "", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        CleanUp()

    End Sub


    ''' <summary>
    ''' Checks, extracts, validates and stages one file, then adds a row for it to SP_Elements. A
    ''' wrong extension or a path already in the list gets a message box. Extraction, validation and
    ''' reading failures go to lstErrorInvoices and add no row.
    ''' </summary>
    Private Async Sub AddToPanel(File As String)
        Dim fi As New FileInfo(File)

        Dim img As New Image
        Dim allowedExtensions = {".pdf", ".xml"}

        ' The extension check ignores case, so ".PDF" passes as ".pdf".
        If Not allowedExtensions.Contains(fi.Extension.ToLower) Then
            Await ShowMessageBox(CurrentWindow, "Falsches Dateiformat", "Die Datei, die Sie einfügen möchten, ist nicht zugelassen.",
                            "Ok", "", "", "", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        ' Duplicates are detected by full path only, so the same file under another path is not
        ' caught here.
        For Each element As UC_ElementAssigned In SP_Elements.Children
            If CType(element.Tag, ImportDetails).Path = fi.FullName Then
                Await ShowMessageBox(CurrentWindow, "Datei existiert bereits", "Die Datei, die Sie einfügen möchten, existiert bereits.",
                        "Ok", "", "", "", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
        Next

        Dim strXmlPath As String = fi.FullName
        Dim tempXmlPath As String = Nothing

        Dim Xml As UC_ElementAssigned = Nothing

        Dim Impde As New ImportDetails
        Try
            If fi.Extension.Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then
                Try
                    ' 1) XML aus PDF extrahieren
                    Dim XMLE As New clsXMLExtractor
                    Dim xmlContent = XMLE.ExtractXmlFromPdf(fi.FullName)

                    ' A PDF without embedded XML counts as a format error. The Finally below still
                    ' runs on this Exit Sub.
                    If String.IsNullOrWhiteSpace(xmlContent) Then
                        If lstErrorInvoices.Contains(fi.FullName) = False Then
                            lstErrorInvoices.Add(fi.FullName)
                        End If
                        Exit Sub
                    End If

                    ' 2) In temporäre XML speichern
                    tempXmlPath = Path.Combine(strActApplicationTempPath, $"ERechnung_{Guid.NewGuid():N}.xml")
                    ' The temporary copy gets a GUID name so repeated extractions do not collide.
                    ' strXmlPath now points to it for validation and reading, while Impde.Path
                    ' keeps the PDF path.
                    strXmlPath = tempXmlPath
                    System.IO.File.WriteAllText(strXmlPath, xmlContent, System.Text.Encoding.UTF8)
                Catch ex2 As Exception
                    If lstErrorInvoices.Contains(fi.FullName) = False Then
                        lstErrorInvoices.Add(fi.FullName)
                    End If
                    MsgBox("Fehler beim Extrahieren der XML:" & vbNewLine & ex2.Message)
                    Exit Sub

                End Try
            End If

            Dim win As DragAndDropImageWithPath = DragAndDropImageWithPath.GetWinIconWithPath(fi.FullName, strActApplicationTempPath)
            Dim brd As New UC_ElementAssigned With {
                .UC_Title = fi.Name,
                .HorizontalAlignment = HorizontalAlignment.Stretch,
                .UC_ImageSource = win.Path,
                .UC_IsImageVisibility = Visibility.Visible,
                .UC_ShowMouseOverEffect = True,
                .UC_IsBorderVisibility = Visibility.Collapsed,
                .UC_IsEditDDBVisibility = Visibility.Visible,
                .Margin = New Thickness(0, 2.5, 0, 2.5),
                .UC_ImageHeight = 24,
                .UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
                }

            Xml = brd

            Xml.UC_SubBorderRightWidth = 115
            Xml.UC_SubBorderRightText = "Nicht eingelesen"
            Xml.UC_SubBorderRightBackcolor = clsThememanager.Default_SlateGray_Light
            Xml.UC_SubBorderRightForeground = clsThememanager.Default_SlateGray

            Xml.UC_SubBorderRightVisible = Visibility.Collapsed

            ' Validation uses the rules in ValiPath on the extracted or original XML. Only an
            ' exception from Validate is treated as a failure here, and it adds no row.
            Dim EInv As New EInvoiceValidator(ValiPath)

            Try
                EInv.Validate(strXmlPath)
            Catch ex3 As Exception
                If lstErrorInvoices.Contains(fi.FullName) = False Then
                    lstErrorInvoices.Add(fi.FullName)
                End If
                Exit Sub
            End Try

            ' The original path is stored and later used for the duplicate check, for opening the
            ' file and for attaching it.
            Impde.Path = fi.FullName
            GetXMLInformations(strXmlPath, Impde)
        Finally
            ' Runs on every exit from the Try, including the Exit Sub statements above, so the
            ' temporary extract is deleted even when validation or reading fails. Errors while
            ' deleting are ignored.
            If Not String.IsNullOrWhiteSpace(tempXmlPath) Then
                Try
                    If System.IO.File.Exists(tempXmlPath) Then
                        System.IO.File.Delete(tempXmlPath)
                    End If
                Catch
                    ' kein MsgBox nötig – stiller Nebenläufer
                End Try
            End If
        End Try

        ' A file that GetXMLInformations could not read goes into the batch summary and gets no
        ' row.
        If Impde.Err = True Then
            If lstErrorInvoices.Contains(fi.FullName) = False Then
                lstErrorInvoices.Add(fi.FullName)
            End If
        Else
            Dim strRechnungsdatum As String = GetRechnungsdatum(Impde.InvoiceXmlID)

            ' Only the first four characters are read as the year, and a shorter or missing BT-2
            ' value skips the check. The notice appears once for each file whose year differs from
            ' the current one, and the rest of this method waits until it is closed.
            If Len(strRechnungsdatum) >= 4 Then
                Dim Year = CInt(strRechnungsdatum.Substring(0, 4))
                If Year <> Now.Year Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", "Nicht alle Rechnungen stammen aus dem aktuellen Rechnungsjahr.",
                          "Ok", "", "", "", MsgBoxStyle.OkOnly)
                End If
            End If

            ' A positive LieferantID gets the green known-supplier label, while 0 and -1 get the
            ' yellow warning. In both cases the StackPanel added here is the one later read as
            ' GrObjects.Children(0), with the label at index 0 and the message at index 1.
            If Impde.LieferantID > 0 Then
                Dim SP As New StackPanel
                Dim TB_Message As New TextBlock With {.Text = Impde.Message, .FontSize = 11, .FontWeight = FontWeights.SemiBold,
                    .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 0)}

                Dim UC As New UC_InfoLabel With {.UC_Title = "Lieferant in Stammdaten erkannt",
                    .Margin = New Thickness(0, 5, 0, 10),
                    .UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png",
                    .UC_TitleForeground = clsThememanager.Default_Green}

                SP.Children.Add(UC)
                SP.Children.Add(TB_Message)
                Xml.GrObjects.Children.Add(SP)
            Else
                Dim SP As New StackPanel
                Dim TB_Message As New TextBlock With {.Text = Impde.Message, .FontSize = 11, .FontWeight = FontWeights.SemiBold,
                    .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 0)}

                Dim UC As New UC_InfoLabel With {.UC_Title = "Unbekannter Lieferant!
Wählen Sie einen Lieferanten über das Menü aus oder er wird beim Einlesen als neuer Lieferant angelegt.",
                    .UC_ImageSource = "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png",
                    .Margin = New Thickness(0, 5, 0, 10),
                    .UC_TitleForeground = clsThememanager.Default_Yellow_Dark2}

                SP.Children.Add(UC)
                SP.Children.Add(TB_Message)
                Xml.GrObjects.Children.Add(SP)
            End If

            Dim ddb = Xml.DDB

            ' The row's drop-down gets four actions. Three carry this ImportDetails in their Tag,
            ' while "Alle Rechnungen entfernen" needs none.
            Dim MIChangeLieferant As New MenuItem With {.Header = "Lieferant ändern", .Template = FindResource("Template_DDBMenuItem")}
            ddb.Items.Add(MIChangeLieferant)

            Dim MIOpen As New MenuItem With {.Header = "Rechnung öffnen", .Template = FindResource("Template_DDBMenuItem")}
            ddb.Items.Add(MIOpen)
            Dim MIDelete As New MenuItem With {.Header = "Rechnung entfernen", .Template = FindResource("Template_DDBMenuItem")}
            ddb.Items.Add(MIDelete)
            Dim MIDeleteAll As New MenuItem With {.Header = "Alle Rechnungen entfernen", .Template = FindResource("Template_DDBMenuItem")}
            ddb.Items.Add(MIDeleteAll)

            MIOpen.Tag = Impde
            MIChangeLieferant.Tag = Impde
            MIDelete.Tag = Impde
            ' The row and its menu items share one ImportDetails instance, which every handler
            ' reaches through Tag.
            Xml.Tag = Impde

            AddHandler MIOpen.Click, AddressOf MI_Open_Click
            AddHandler MIChangeLieferant.Click, AddressOf MI_ChangeLieferant_Click
            AddHandler MIDelete.Click, AddressOf MI_Delete_Click
            AddHandler MIDeleteAll.Click, AddressOf MI_DeleteAll_Click

            ' A left click on the row opens the original file, like "Rechnung öffnen".
            AddHandler Xml.MouseLeftButtonUp, AddressOf MI_Open_Click

            SP_Elements.Children.Add(Xml)
        End If

        ' Reached only when the method runs to its end. The early Exit Sub paths leave the
        ' placeholder and the import button as they were.
        SetUCNoData()
    End Sub
End Class
