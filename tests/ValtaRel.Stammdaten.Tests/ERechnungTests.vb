' E-Rechnung importieren (501) and exportieren (502) with the statements the subpages send. Import: a supplier's
' invoice that 010's validator accepts is staged (Invoice_readXml, the XML handed over as SubPage_ImportERechnung
' prepares it), its unknown seller becomes a supplier (Lieferanten_INSERT) and Invoice_processInvoice books it into
' tblRechnungen; the same invoice again is refused. Export: Invoice_getInvoiceForExport writes one of the client's
' invoices as XRechnung, which the validator accepts; a missing business term comes back as a message instead.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports EInvoiceValidator_4_8

Public Class ERechnungTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture
    Private Shared ReadOnly Ordner As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Pruefer As New EInvoiceValidator(Path.Combine(Ordner, "EInvoiceValidator") & "/")

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The invoice as GetXMLInformations hands it to SQL Server: written to a string, its encoding dropped.</summary>
    Private Shared Function RechnungAlsText(Datei As String) As String
        Dim xel As New XmlDocument
        Using xtr As XmlReader = XmlReader.Create(Datei, New XmlReaderSettings With {.XmlResolver = Nothing, .DtdProcessing = DtdProcessing.Parse})
            xel.Load(xtr)
        End Using
        Dim sb As New StringBuilder()
        Using xw As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = False, .Encoding = Encoding.Unicode, .Indent = False})
            xel.WriteTo(xw)
        End Using
        Return Regex.Replace(sb.ToString(), " encoding=""UTF-(8|16)""", "", RegexOptions.IgnoreCase)
    End Function

    <Fact>
    Public Sub Import_legt_Lieferant_und_Rechnung_an()
        Dim Datei As String = Path.Combine(Ordner, "ERechnung-Lieferant.xml")
        Pruefer.Validate(Datei)
        Using conn = Verbinden(Db)
            ' GetXMLInformations
            Dim InvoiceXmlID As Long, LieferantID As Long
            Using cmd As New SqlCommand("DECLARE @readXmlTblt tblt_Invoice_readXmlResult;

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
                END;", conn)
                cmd.Parameters.Add("@invoice", SqlDbType.Xml).Value = RechnungAlsText(Datei)
                cmd.Parameters.Add("@clientId", SqlDbType.Int).Value = lngActClientID
                Dim Saetze = Ergebnisse(cmd)
                InvoiceXmlID = CLng(Saetze(0).Rows(0)("invoiceXmlId"))
                LieferantID = CLng(Saetze(1).Rows(0)("LieferantJD"))
            End Using
            Assert.True(InvoiceXmlID > 0)
            Assert.Equal(0, LieferantID)
            Assert.Equal("2026-02-16", Wert("SELECT businessTermValue FROM dbo.tbl_Invoice_invoiceBusinessTerms WHERE invoiceXmlId = @invoiceXmlId AND businessTerm = 'BT-2';",
                                             conn, "@invoiceXmlId", InvoiceXmlID))

            ' GetSellerDetails, then SQL_SaveOrUpdate makes the unknown seller a supplier
            Dim Verkaeufer = Ergebnisse("EXECUTE [dbo].[Invoice_getSellerDetails] @invoiceXmlId, @clientId", conn, "@invoiceXmlId", InvoiceXmlID, "@ClientID", CInt(lngActClientID))(0).Rows(0)
            Assert.Equal({"Grünpflege Schmidt GmbH", "Gartenweg 7", "98765", "Blumenau", "DE75512108001245126199"},
                         {CStr(Verkaeufer("sellerName")), CStr(Verkaeufer("sellerStreet1")), CStr(Verkaeufer("SellerZipCode")), CStr(Verkaeufer("sellerCity")), CStr(Verkaeufer("sellerPaymentAccountIdentifier"))})
            Using cmd As New SqlCommand("DECLARE @valToInsert dbo.tblt_Lieferanten_ValuesToInsert
                INSERT INTO  @valToInsert(lieferColumnName, lieferValue)
                VALUES ('NameVorname',@NameVorname),('Straße',@Strasse),('PLZ',@PLZ),('Ort',@Ort),('ClientID',@ClientID),('User',@User),('Timestamp',@Timestamp),('Tel',@Tel),('LieferantUnterscheidID','1'),('Mail',@Mail)
                EXEC dbo.Lieferanten_INSERT 
                @lieferValuesToInsert  = @valToInsert, @userID  = @userID", conn)
                For Each p In {"@NameVorname|sellerName", "@Strasse|sellerStreet1", "@PLZ|SellerZipCode", "@Ort|sellerCity", "@Tel|sellerContactPhoneNumber", "@Mail|sellerContactEmailAdress"}
                    cmd.Parameters.AddWithValue(Split(p, "|")(0), CStr(Verkaeufer(Split(p, "|")(1))))
                Next
                cmd.Parameters.AddWithValue("@ClientID", CStr(lngActClientID))
                cmd.Parameters.AddWithValue("@User", strActUsername)
                cmd.Parameters.AddWithValue("@Timestamp", CStr(Now()))
                cmd.Parameters.AddWithValue("@userID", lngActUserID)
                LieferantID = NeueID(Ergebnisse(cmd)(0))
            End Using
            Assert.True(LieferantID > 0)
            ' the supplier list of "Lieferant ändern" (SubPage_ImportERechnung_ChooseLieferant, Flexi source 44)
            Assert.Equal("Grünpflege Schmidt GmbH", Zeile(Tabelle(44, "ID", conn), "ID", LieferantID)("NameVorname"))

            ' btnImport_Click
            Dim Buchen = Function() As DataTable
                             Using cmd As New SqlCommand("[dbo].[Invoice_processInvoice]", conn) With {.CommandType = CommandType.StoredProcedure}
                                 cmd.Parameters.AddWithValue("@invoiceXmlId", InvoiceXmlID)
                                 cmd.Parameters.AddWithValue("@lieferantJD", LieferantID)
                                 cmd.Parameters.AddWithValue("@userId", lngActUserID)
                                 Return Ergebnisse(cmd)(0)
                             End Using
                         End Function
            Dim RechnID As Long = CLng(Buchen().Rows(0)("rechnId"))
            Dim Rechnung = Ergebnisse("SELECT Art, ClientID, [Year], LieferantJD, FremdID, Preis, MWST, Artikel FROM tblRechnungen WHERE RechnID=" & RechnID, conn)(0).Rows(0)
            Assert.Equal({"Auszahlung", CStr(Mandant), "2026", CStr(LieferantID), "GS-2026-0042", "250", "19", "Heckenschnitt"},
                         Rechnung.ItemArray.Select(Function(x) CStr(x)).ToArray())
            Assert.NotNull(Zeile(Tabelle(34, "RechnID", conn), "RechnID", RechnID))
            ' the same invoice again (staged anew): "Invoice with same ..."
            Dim ex = Assert.Throws(Of SqlException)(Sub() Buchen())
            Assert.StartsWith("Invoice with same ", ex.Message)
            ' the supplier is known now (Invoice_getSellerDetails by its IBAN once it has one)
            Wert("UPDATE tblLieferanten SET IBAN = N'DE75 5121 0800 1245 1261 99' WHERE LieferantJD = @L", conn, "@L", LieferantID)
            Assert.Equal(LieferantID, CLng(Ergebnisse("EXECUTE [dbo].[Invoice_getSellerDetails] @invoiceXmlId, @clientId", conn, "@invoiceXmlId", InvoiceXmlID, "@ClientID", CInt(Mandant))(0).Rows(0)("LieferantJD")))
        End Using
    End Sub

    <Fact>
    Public Sub Export_schreibt_gueltige_XRechnung()
        Using conn = Verbinden(Db)
            For Each bt In {"BT-27|Bauhof Musterstadt", "BT-35|Werkstraße 2", "BT-37|Musterstadt", "BT-38|54321", "BT-84|DE02120300000000202051", "BT-43|bauhof@example.org"}
                Wert("INSERT INTO tbl_CynerenKunde_businessTerms (ClientID, businessTerm, businessTermValue, validFrom, validTo) VALUES (@C, @B, @V, '19000101', '99991231')",
                     conn, "@C", Mandant, "@B", Split(bt, "|")(0), "@V", Split(bt, "|")(1))
            Next
            Dim Kunde As Long = Wert("INSERT INTO tblKunden (ClientID, Name, Straße, [PLZ und Ort], LeitwegID) VALUES (@C, N'Stadt Beispiel & Co', N'Rathausplatz 1', N'12345 Beispielstadt', N'04011000-12345-03'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim AbrechnID As Long = Wert("INSERT INTO tblAbrechnDaten (ClientID, [Year], RechnNr, Datum, Kundennummer, Leistung, Netto, MWSTSatz) VALUES (@C, @J, N'RE-2026-7', '20260301', @K, N'Winterdienst', 100, 19); SELECT SCOPE_IDENTITY()",
                                         conn, "@C", Mandant, "@J", Jahr, "@K", Kunde)
            Assert.Equal("Stadt Beispiel & Co", Zeile(Tabelle(43, "AbrechnID", conn), "AbrechnID", AbrechnID)("Kunde"))
            ' the customer's Leitweg-ID kept as its business term (MainPage_Kunden InsertKundenBusinessTermValue) is the buyer reference
            Using cmd As New SqlCommand("
            DECLARE @btId HIERARCHYID;
            DECLARE @KundenBusinessTermsToInsert [dbo].[tblt_Kunden_businessTerm_Values];

            EXEC [dbo].Kunden_businessTerm_getNextBtId 
            @Kundennummer = @Kundennummer,
            @businessTerm = @businessTerm,
            @nextBtId = @btId OUTPUT;

            INSERT INTO @KundenBusinessTermsToInsert (
                Kundennummer, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @Kundennummer, @btId, @businessTerm, @businessTermValue, @ValidFrom, @ValidTo
            );

            EXEC [dbo].Kunden_insert_businessTerms 
            @KundenBusinessTermsToInsert = @KundenBusinessTermsToInsert;
            ", conn)
                cmd.Parameters.AddWithValue("@Kundennummer", Kunde)
                cmd.Parameters.AddWithValue("@businessTerm", "BT-10")
                cmd.Parameters.AddWithValue("@businessTermValue", "991-12345-67")
                cmd.Parameters.AddWithValue("@ValidFrom", FormatDateToSQLDate(CDate("01.01.1900")))
                cmd.Parameters.AddWithValue("@ValidTo", FormatDateToSQLDate(CDate("31.12.9999")))
                cmd.ExecuteNonQuery()
            End Using

            ' btnExport_Click
            Dim Exportieren = Function(ID As Long) As Tuple(Of DataTable, Object)
                                  Using cmd As New SqlCommand("dbo.Invoice_getInvoiceForExport", conn) With {.CommandType = CommandType.StoredProcedure}
                                      cmd.Parameters.AddWithValue("@abrechnID", ID)
                                      cmd.Parameters.AddWithValue("@isAdministrationCustomer", False)
                                      Dim parOutput As New SqlParameter("@invoiceOut", SqlDbType.Xml) With {.Direction = ParameterDirection.Output}
                                      cmd.Parameters.Add(parOutput)
                                      Dim Meldungen = Ergebnisse(cmd)(0)
                                      Return Tuple.Create(Meldungen, parOutput.Value)
                                  End Using
                              End Function
            Dim Ergebnis = Exportieren(AbrechnID)
            Assert.Equal(0, Ergebnis.Item1.Rows.Count)
            Dim Datei As String = Path.Combine(Path.GetTempPath(), "ERechnung_" & Guid.NewGuid.ToString("N") & ".xml")
            File.WriteAllText(Datei, Ergebnis.Item2.ToString(), Encoding.UTF8)
            Try
                Pruefer.Validate(Datei)
                Dim xml As New XmlDocument
                xml.Load(Datei)
                Dim ns As New XmlNamespaceManager(xml.NameTable)
                ns.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                Assert.Equal({"RE-2026-7", "2026-03-01", "991-12345-67", "119.00"},
                             {"/*/cbc:ID", "/*/cbc:IssueDate", "/*/cbc:BuyerReference", "//cbc:PayableAmount"}.Select(Function(x) xml.SelectSingleNode(x, ns).InnerText).ToArray())
            Finally
                File.Delete(Datei)
            End Try
            ' SetAbrechnFarbe marks it exported
            UpdateTable("tblAbrechnDaten", "AbrechnID", AbrechnID, "", New Dictionary(Of String, String) From {{"ExImport", 1000}}, conn)
            Assert.Equal(1000, CInt(Wert("SELECT ExImport FROM tblAbrechnDaten WHERE AbrechnID = @A", conn, "@A", AbrechnID)))

            ' without the customer's address: no XML, the missing business terms named (GetRealText: Base.db tblDBBusinessTerms)
            Wert("UPDATE tblKunden SET [PLZ und Ort] = NULL", conn)
            Ergebnis = Exportieren(AbrechnID)
            Assert.True(IsDBNull(Ergebnis.Item2) OrElse Ergebnis.Item2 Is Nothing)
            Assert.Equal({"BT-52 is missing.|BT-52", "BT-53 is missing.|BT-53"},
                         Ergebnis.Item1.Rows.Cast(Of DataRow).Select(Function(r) r("msgText") & "|" & r("businessTerm")).ToArray())
            Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase), cmd As New SQLiteCommand("SELECT * FROM tblDBBusinessTerms WHERE BusinessTerm=@BT", lite)
                lite.Open()
                cmd.Parameters.AddWithValue("@BT", "BT-53")
                Using dr = cmd.ExecuteReader
                    Assert.True(dr.Read)
                    Assert.Equal("PLZ des Kunden", dr("Ausgabe"))
                End Using
            End Using
        End Using
    End Sub
End Class
