' E-Rechnung importieren (501) and exportieren (502). Import, through SubPage_ImportERechnung's own code (compiled here
' with its XAML): a supplier's invoice that 010's validator accepts is staged (Invoice_readXml), its unknown seller
' becomes a supplier (Lieferanten_INSERT) and Invoice_processInvoice books it into tblRechnungen; the same invoice
' again is refused. Export: Invoice_getInvoiceForExport writes one of the client's
' invoices as XRechnung, which the validator accepts; a missing business term comes back as a message instead.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Xml
Imports EInvoiceValidator_4_8

''' <summary>
''' All three facts share one SqlServerFixture through IClassFixture, and each opens its own
''' connection with Verbinden. No fact adds rows to tblRechnungen except the first import, so the
''' count of 1 holds whatever order they run in.
''' </summary>
Public Class ERechnungTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture
    ''' <summary>
    ''' The test invoice XML and the validator's folder are both resolved against the test
    ''' assembly's base directory.
    ''' </summary>
    Private Shared ReadOnly Ordner As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The validator is built once for the class. Its folder path gets a trailing "/", so the
    ''' directory it is handed ends with a separator.
    ''' </summary>
    Private Shared ReadOnly Pruefer As New EInvoiceValidator(Path.Combine(Ordner, "EInvoiceValidator") & "/")

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>SubPage_ImportERechnung as 011 opens it (its XAML), the file chosen in "Hinzufügen", then "Einlesen" answered
    ''' with yes: the page's row of the file.</summary>
    Private Shared Function Importieren(Datei As String, Geprueft As Action(Of ImportDetails)) As UC_ElementAssigned
        ' Constructing the page loads its named controls from SubPage_ImportERechnung.xaml before
        ' any handler is invoked.
        Dim Seite As New SubPage_ImportERechnung
        ' Dateien must be set before btnAdd_Click runs. OpenFileDialog copies it into FileNames
        ' when the dialog object is created, and ShowDialog reports success only when Dateien is
        ' not Nothing.
        Microsoft.Win32.OpenFileDialog.Dateien = {Datei}
        ' This invokes the page's non-public instance handler of that name with Nothing for sender
        ' and event args. A misspelled name makes GetMethod return Nothing, and the Invoke then
        ' throws NullReferenceException.
        Dim Klick = Sub(Name As String) GetType(SubPage_ImportERechnung).GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Seite, {Nothing, Nothing})
        Klick("btnAdd_Click")
        ' Single fails unless adding one file produced exactly one row in SP_Elements.
        Dim Eintrag As UC_ElementAssigned = Seite.SP_Elements.Children.Single()
        ' The row's Tag is the ImportDetails of the staged invoice. The callback checks it between
        ' staging and booking, while LieferantID still shows whether the seller was already known.
        Geprueft(Eintrag.Tag)
        Klick("btnImport_Click")
        Return Eintrag
    End Function

    <Fact>
    Public Sub Import_legt_Lieferant_und_Rechnung_an()
        Dim Datei As String = Path.Combine(Ordner, "ERechnung-Lieferant.xml")
        Dim Adresse As String = "Grünpflege Schmidt GmbH" & vbNewLine & "Gartenweg 7" & vbNewLine & "98765 Blumenau"
        Using conn = Verbinden(Db)
            ' Each run gets a new backend folder named with a GUID and ending in "/", so no folder
            ' from an earlier run is reused.
            strActBackendPath = Path.Combine(Path.GetTempPath(), "Backend_" & Guid.NewGuid.ToString("N")) & "/"
            ' staged (Invoice_readXml), its seller not yet a supplier; booked (Invoice_processInvoice) with the seller made one
            Dim Eintrag = Importieren(Datei, Sub(Impde)
                                               ' A positive InvoiceXmlID means the XML was staged;
                                               ' LieferantID 0 means the seller is not yet a
                                               ' supplier.
                                               Assert.True(Impde.InvoiceXmlID > 0)
                                               Assert.Equal(0, Impde.LieferantID)
                                               Assert.Equal(Adresse, Impde.Message)
                                           End Sub)
            Assert.Equal("Eingelesen", Eintrag.UC_SubBorderRightText)
            ' The tooltip reads "RechnID: " plus the ID. Len of that prefix is 9, so Mid from
            ' position 10 leaves only the number, e.g. "RechnID: 17" gives 17.
            Dim RechnID As Long = CLng(Mid(Eintrag.ToolTip, Len("RechnID: ") + 1))
            ' The same Tag that showed LieferantID 0 before booking now carries the ID of the
            ' supplier created from the seller.
            Dim LieferantID As Long = CType(Eintrag.Tag, ImportDetails).LieferantID
            ' Every column is compared as a string. ClientID must be the current client, and
            ' LieferantJD the supplier created by this import.
            Dim Rechnung = Ergebnisse("SELECT Art, ClientID, [Year], LieferantJD, FremdID, Preis, MWST, Artikel FROM tblRechnungen WHERE RechnID=" & RechnID, conn)(0).Rows(0)
            Assert.Equal({"Auszahlung", CStr(Mandant), "2026", CStr(LieferantID), "GS-2026-0042", "250", "19", "Heckenschnitt"},
                         Rechnung.ItemArray.Select(Function(x) CStr(x)).ToArray())
            ' The booked invoice must also appear in the list Tabelle builds for source 34, keyed
            ' by RechnID.
            Assert.NotNull(Zeile(Tabelle(34, "RechnID", conn), "RechnID", RechnID))
            ' the supplier list of "Lieferant ändern" (SubPage_ImportERechnung_ChooseLieferant, Flexi source 44)
            Assert.Equal("Grünpflege Schmidt GmbH", Zeile(Tabelle(44, "ID", conn), "ID", LieferantID)("NameVorname"))

            ' the same invoice again, its supplier known now by the IBAN: recognised, and refused
            Wert("UPDATE tblLieferanten SET IBAN = N'DE75 5121 0800 1245 1261 99' WHERE LieferantJD = @L", conn, "@L", LieferantID)
            ' After the IBAN update the seller is matched to the existing supplier while staging,
            ' so LieferantID is already set before booking.
            Eintrag = Importieren(Datei, Sub(Impde)
                                           Assert.Equal(LieferantID, Impde.LieferantID)
                                           Assert.Equal(Adresse, Impde.Message)
                                       End Sub)
            ' The duplicate is staged but refused at booking, and its row shows why in the
            ' tooltip.
            Assert.Equal({"Nicht eingelesen", "Dokument konnte nicht verarbeitet werden, weil dieses bereits eingelesen wurde"}, {Eintrag.UC_SubBorderRightText, CStr(Eintrag.ToolTip)})
            ' Still one invoice in the whole table: the refused duplicate booked nothing.
            Assert.Equal(1, CInt(Wert("SELECT COUNT(*) FROM tblRechnungen", conn)))
        End Using
    End Sub

    <Fact>
    Public Sub Import_eigene_Rechnung_wird_nicht_gebucht()
        Using conn = Verbinden(Db)
            ' client 6, whose own master data (Mandanteninfos) is the invoice's seller: refused before anything is booked
            For Each bt In {"BT-27|Grünpflege Schmidt GmbH", "BT-37|Blumenau", "BT-38|98765"}
                ' Client 6's own seller name (BT-27), city (BT-37) and postcode (BT-38) equal the
                ' invoice seller's. The validity range spans every date, so the terms apply
                ' whatever the invoice date.
                Wert("INSERT INTO tbl_CynerenKunde_businessTerms (ClientID, businessTerm, businessTermValue, validFrom, validTo) VALUES (6, @B, @V, '19000101', '99991231')",
                     conn, "@B", Split(bt, "|")(0), "@V", Split(bt, "|")(1))
            Next
            ' The page takes the current client from lngActClientID, so the import below runs as
            ' client 6.
            lngActClientID = 6
            ' Client 6 has no suppliers, so the seller stays unmatched (0).
            Dim Eintrag = Importieren(Path.Combine(Ordner, "ERechnung-Lieferant.xml"), Sub(Impde) Assert.Equal(0, Impde.LieferantID))
            Assert.Equal({"Nicht eingelesen", "Der Lieferant der Rechnung entspricht den eigenen Mandanteninfos!"}, {Eintrag.UC_SubBorderRightText, CStr(Eintrag.ToolTip)})
            ' Neither an invoice nor a supplier was written for client 6.
            Assert.Equal({0, 0}, {CInt(Wert("SELECT COUNT(*) FROM tblRechnungen WHERE ClientID = 6", conn)), CInt(Wert("SELECT COUNT(*) FROM tblLieferanten WHERE ClientID = 6", conn))})
        End Using
    End Sub

    <Fact>
    Public Sub Export_schreibt_gueltige_XRechnung()
        Using conn = Verbinden(Db)
            ' These are the seller's own terms for the export: name, street, city, postcode,
            ' payment account (BT-84) and contact e-mail (BT-43).
            For Each bt In {"BT-27|Bauhof Musterstadt", "BT-35|Werkstraße 2", "BT-37|Musterstadt", "BT-38|54321", "BT-84|DE02120300000000202051", "BT-43|bauhof@example.org"}
                Wert("INSERT INTO tbl_CynerenKunde_businessTerms (ClientID, businessTerm, businessTermValue, validFrom, validTo) VALUES (@C, @B, @V, '19000101', '99991231')",
                     conn, "@C", Mandant, "@B", Split(bt, "|")(0), "@V", Split(bt, "|")(1))
            Next
            ' SCOPE_IDENTITY returns the new customer's key, which Wert's result is converted to
            ' as a Long.
            Dim Kunde As Long = Wert("INSERT INTO tblKunden (ClientID, Name, Straße, [PLZ und Ort], LeitwegID) VALUES (@C, N'Stadt Beispiel & Co', N'Rathausplatz 1', N'12345 Beispielstadt', N'04011000-12345-03'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            ' Net 100 at 19 % VAT gives 100 + 19 = 119, the PayableAmount checked later; Datum
            ' 20260301 becomes IssueDate 2026-03-01.
            Dim AbrechnID As Long = Wert("INSERT INTO tblAbrechnDaten (ClientID, [Year], RechnNr, Datum, Kundennummer, Leistung, Netto, MWSTSatz) VALUES (@C, @J, N'RE-2026-7', '20260301', @K, N'Winterdienst', 100, 19); SELECT SCOPE_IDENTITY()",
                                         conn, "@C", Mandant, "@J", Jahr, "@K", Kunde)
            ' List source 43 shows the customer's name for the invoice, joined through
            ' Kundennummer.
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
                ' The batch first asks for the next hierarchy id for this customer and term, then
                ' inserts the value through the table-type parameter.
                cmd.Parameters.AddWithValue("@Kundennummer", Kunde)
                ' BT-10 is the buyer reference, expected in the exported XML as
                ' cbc:BuyerReference.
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
                                      ' The result set is read before the output parameter.
                                      ' ADO.NET fills output values only once the results have
                                      ' been consumed.
                                      Dim Meldungen = Ergebnisse(cmd)(0)
                                      ' Item1 holds the messages naming missing business terms,
                                      ' and Item2 the XML output.
                                      Return Tuple.Create(Meldungen, parOutput.Value)
                                  End Using
                              End Function
            Dim Ergebnis = Exportieren(AbrechnID)
            ' No messages means every required term was present.
            Assert.Equal(0, Ergebnis.Item1.Rows.Count)
            Dim Datei As String = Path.Combine(Path.GetTempPath(), "ERechnung_" & Guid.NewGuid.ToString("N") & ".xml")
            ' The XML is written to a temporary file because Validate takes a file path.
            File.WriteAllText(Datei, Ergebnis.Item2.ToString(), Encoding.UTF8)
            Try
                Pruefer.Validate(Datei)
                Dim xml As New XmlDocument
                xml.Load(Datei)
                Dim ns As New XmlNamespaceManager(xml.NameTable)
                ' cbc is the UBL basic-components namespace. The paths below assume the export is
                ' UBL-shaped.
                ns.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                Assert.Equal({"RE-2026-7", "2026-03-01", "991-12345-67", "119.00"},
                             {"/*/cbc:ID", "/*/cbc:IssueDate", "/*/cbc:BuyerReference", "//cbc:PayableAmount"}.Select(Function(x) xml.SelectSingleNode(x, ns).InnerText).ToArray())
            Finally
                ' The file is removed even when validation or an assertion fails.
                File.Delete(Datei)
            End Try
            ' SetAbrechnFarbe marks it exported
            UpdateTable("tblAbrechnDaten", "AbrechnID", AbrechnID, "", New Dictionary(Of String, String) From {{"ExImport", 1000}}, conn)
            ' The update must store 1000 in ExImport, the value SetAbrechnFarbe uses as the
            ' exported mark.
            Assert.Equal(1000, CInt(Wert("SELECT ExImport FROM tblAbrechnDaten WHERE AbrechnID = @A", conn, "@A", AbrechnID)))

            ' without the customer's address: no XML, the missing business terms named (GetRealText: Base.db tblDBBusinessTerms)
            Wert("UPDATE tblKunden SET [PLZ und Ort] = NULL", conn)
            ' [PLZ und Ort] holds postcode and town together. Nulling it for every customer leaves
            ' both the city (BT-52) and the postcode (BT-53) missing.
            Ergebnis = Exportieren(AbrechnID)
            ' Either DBNull or Nothing is accepted as "no XML".
            Assert.True(IsDBNull(Ergebnis.Item2) OrElse Ergebnis.Item2 Is Nothing)
            Assert.Equal({"BT-52 is missing.|BT-52", "BT-53 is missing.|BT-53"},
                         Ergebnis.Item1.Rows.Cast(Of DataRow).Select(Function(r) r("msgText") & "|" & r("businessTerm")).ToArray())
            ' The SQLite base database holds the German display text for each term. BT-53 must
            ' exist there with "PLZ des Kunden".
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
