' Pulls an embedded XML document, such as a CrossIndustryInvoice or UBL invoice, out of a PDF's
' file attachments using PdfSharp. ExtractXmlFromPdf walks the catalog's /Names, then
' /EmbeddedFiles, then a flat /Names array of name and file-spec pairs. It dereferences indirect
' objects through ResolveReference, reads each attachment's stream bytes, decodes them in
' DecodeXmlBytes, and returns the first text that LooksLikeXml accepts. Any missing level yields
' an empty string, while exceptions are logged to the console and rethrown. ExtractXmlFromPdf_OLD
' follows the same path but inflates zlib data itself and accepts only text beginning with
' "<?xml".
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Text
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Advanced
Imports PdfSharp.Pdf.IO

Public Class clsXMLExtractor
    ' Die Klasse.NET Clean Code. KEine Endlosschleifen, keine vererbung. 
    Public Function ExtractXmlFromPdf(pdfPath As String) As String
        ' The Try only logs and rethrows, so an unreadable or encrypted file reaches the caller as
        ' the original exception, not as an empty result.
        Try
            ' Import mode opens the file for reading objects, and the Using closes the document on
            ' every early Return inside the block.
            Using doc As PdfDocument = PdfReader.Open(pdfPath, PdfDocumentOpenMode.Import)
                ' Try to get EmbeddedFiles through the catalog
                Dim catalog As PdfCatalog = doc.Internals.Catalog

                ' Each absent dictionary level returns "", so a PDF without attachments gives ""
                ' rather than an error.
                If Not catalog.Elements.ContainsKey("/Names") Then
                    Return ""
                End If

                ' /Names may be stored as an indirect reference; without resolving it first, the
                ' TryCast to PdfDictionary would yield Nothing and the method would return "".
                Dim namesDict As PdfDictionary = TryCast(ResolveReference(catalog.Elements.GetObject("/Names")), PdfDictionary)
                If namesDict Is Nothing Then
                    Return ""
                End If

                If Not namesDict.Elements.ContainsKey("/EmbeddedFiles") Then
                    Return ""
                End If

                Dim embeddedFiles As PdfDictionary = TryCast(ResolveReference(namesDict.Elements.GetObject("/EmbeddedFiles")), PdfDictionary)
                If embeddedFiles Is Nothing Then
                    Return ""
                End If

                ' Handle EmbeddedFiles without Kids (direct names)
                If Not embeddedFiles.Elements.ContainsKey("/Names") Then
                    ' Only a flat /Names array is read; an /EmbeddedFiles tree split into /Kids
                    ' nodes has no /Names key here and ends with "".
                    Return ""
                End If

                Dim namesArray As PdfArray = TryCast(embeddedFiles.Elements.GetObject("/Names"), PdfArray)
                If namesArray Is Nothing Then
                    Return ""
                End If

                ' The array alternates key and value, so index i holds the file name and i + 1 its
                ' file specification; for example, indices 0 and 1 form the first pair and 2 and 3
                ' the second.
                For i As Integer = 0 To namesArray.Elements.Count - 1 Step 2
                    Dim nameStr As String = namesArray.Elements.Item(i).ToString()

                    ' Verifiziere das es eine XML-Datei ist
                    If Not nameStr.ToLowerInvariant().Contains(".xml") Then
                        ' The match is a case-insensitive substring test, so "factur-x.XML" passes
                        ' and so does "data.xml.txt"; names without ".xml" are never opened.
                        Continue For
                    End If

                    Dim fileSpec As PdfDictionary = TryCast(ResolveReference(namesArray.Elements.Item(i + 1)), PdfDictionary)

                    If fileSpec IsNot Nothing AndAlso fileSpec.Elements.ContainsKey("/EF") Then
                        Dim efDict As PdfDictionary = TryCast(ResolveReference(fileSpec.Elements.GetObject("/EF")), PdfDictionary)

                        If efDict IsNot Nothing Then
                            ' Try both /F and /UF. because in German Pdf Files they use /F and thats different from everything else i saw so far 
                            Dim stream As PdfDictionary = Nothing

                            ' /F is tried first; /UF is consulted only when /F is absent or does
                            ' not resolve to a dictionary with a stream.
                            If efDict.Elements.ContainsKey("/F") Then
                                stream = TryCast(ResolveReference(efDict.Elements.GetObject("/F")), PdfDictionary)
                            End If

                            If stream Is Nothing AndAlso efDict.Elements.ContainsKey("/UF") Then
                                stream = TryCast(ResolveReference(efDict.Elements.GetObject("/UF")), PdfDictionary)
                            End If

                            If stream IsNot Nothing AndAlso stream.Stream IsNot Nothing Then
                                ' Use raw if filtering fails. Because some PDF files don't have the XML filtered 
                                Dim xmlBytes As Byte() = Nothing

                                ' UnfilteredValue applies the stream's filters, such as
                                ' FlateDecode; if that throws or gives no bytes, the raw stored
                                ' Value is used instead.
                                Try
                                    xmlBytes = stream.Stream.UnfilteredValue
                                Catch
                                    xmlBytes = Nothing
                                End Try

                                If xmlBytes Is Nothing OrElse xmlBytes.Length = 0 Then
                                    xmlBytes = stream.Stream.Value
                                End If

                                If xmlBytes IsNot Nothing AndAlso xmlBytes.Length > 0 Then
                                    Dim xmlContent As String = DecodeXmlBytes(xmlBytes)

                                    ' A decoded attachment that fails the prefix check does not
                                    ' stop the loop; the next pair is tried, and the first match
                                    ' wins.
                                    If LooksLikeXml(xmlContent) Then
                                        Return xmlContent
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End Using

            ' Reached when the loop ends without a match, including when no attachment name
            ' contains ".xml".
            Return ""
        Catch ex As Exception
            Console.WriteLine("Error processing PDF: " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only a PdfReference is followed, one level deep; any other item, including Nothing, is
    ''' returned unchanged for the caller's TryCast to judge.
    ''' </summary>
    Private Function ResolveReference(obj As PdfItem) As PdfItem
        Dim reference As PdfReference = TryCast(obj, PdfReference)
        If reference IsNot Nothing Then
            Return reference.Value
        End If
        Return obj
    End Function

    ' Checks for different XML variants 
    Private Function LooksLikeXml(text As String) As Boolean
        ' Empty or whitespace-only text counts as not XML, so an attachment that decodes to blanks
        ' is skipped.
        If String.IsNullOrWhiteSpace(text) Then
            Return False
        End If

        ' Leading whitespace is ignored, so "  <Invoice xmlns=..." passes, while "<root>" fails;
        ' the StartsWith tests also accept longer tags such as "<InvoiceList".
        Dim t As String = text.TrimStart()
        Return t.StartsWith("<?xml", StringComparison.OrdinalIgnoreCase) OrElse
           t.StartsWith("<rsm:CrossIndustryInvoice", StringComparison.OrdinalIgnoreCase) OrElse
           t.StartsWith("<CrossIndustryInvoice", StringComparison.OrdinalIgnoreCase) OrElse
           t.StartsWith("<ubl:Invoice", StringComparison.OrdinalIgnoreCase) OrElse
           t.StartsWith("<Invoice", StringComparison.OrdinalIgnoreCase)


    End Function

    ''' <summary>
    ''' Chooses the encoding from a byte-order mark and drops the mark from the result. EF BB BF
    ''' selects UTF-8, FF FE selects UTF-16 little-endian and FE FF selects UTF-16 big-endian; with
    ''' no mark the bytes are read as UTF-8.
    ''' </summary>
    Private Function DecodeXmlBytes(bytes As Byte()) As String
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return ""

        ' For example, the bytes EF BB BF 3C 3F decode from offset 3 with length 2, giving "<?"
        ' without the BOM character.
        If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then
            Return Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
        End If

        If bytes.Length >= 2 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HFE Then
            Return Encoding.Unicode.GetString(bytes, 2, bytes.Length - 2)
        End If

        If bytes.Length >= 2 AndAlso bytes(0) = &HFE AndAlso bytes(1) = &HFF Then
            Return Encoding.BigEndianUnicode.GetString(bytes, 2, bytes.Length - 2)
        End If

        Return Encoding.UTF8.GetString(bytes)
    End Function


    ' 2018 alte Implementierung 
    Public Function ExtractXmlFromPdf_OLD(pdfPath As String) As String

        ' Unlike the current method, this path has no ".xml" name filter, reads only /F, and
        ' returns only text whose trimmed start is "<?xml".
        Try
            Using doc As PdfDocument = PdfReader.Open(pdfPath, PdfDocumentOpenMode.Import)


                ' Debug: Prüfe den Catalog
                Dim catalog As PdfCatalog = doc.Pages(0).Owner.Internals.Catalog

                ' The catalog is reached through the owner of the first page, so the document must
                ' have at least one page.
                If Not catalog.Elements.ContainsKey("/Names") Then
                    Return ""
                End If


                Dim namesDict As PdfDictionary = TryCast(ResolveReference(catalog.Elements.GetObject("/Names")), PdfDictionary)
                If namesDict Is Nothing Then
                    Return ""
                End If

                If Not namesDict.Elements.ContainsKey("/EmbeddedFiles") Then
                    Return ""
                End If

                Dim embeddedFiles As PdfDictionary = TryCast(ResolveReference(namesDict.Elements.GetObject("/EmbeddedFiles")), PdfDictionary)
                If embeddedFiles Is Nothing Then
                    Return ""
                End If

                ' Für EmbeddedFiles ohne Kids (direkte Names)
                If Not embeddedFiles.Elements.ContainsKey("/Names") Then

                    Return ""
                End If

                Dim namesArray As PdfArray = TryCast(embeddedFiles.Elements.GetObject("/Names"), PdfArray)
                If namesArray Is Nothing Then

                    Return ""

                End If

                For i As Integer = 0 To namesArray.Elements.Count - 1 Step 2
                    Dim nameStr As String = namesArray.Elements.Item(i).ToString()
                    nameStr = nameStr.ToLower()


                    Dim fileSpec As PdfDictionary = TryCast(ResolveReference(namesArray.Elements.Item(i + 1)), PdfDictionary)

                    If fileSpec IsNot Nothing Then


                        If fileSpec.Elements.ContainsKey("/EF") Then


                            Dim efDict As PdfDictionary = TryCast(ResolveReference(fileSpec.Elements.GetObject("/EF")), PdfDictionary)
                            If efDict IsNot Nothing AndAlso efDict.Elements.ContainsKey("/F") Then

                                Dim stream As PdfDictionary = TryCast(ResolveReference(efDict.Elements.GetObject("/F")), PdfDictionary)

                                If stream IsNot Nothing AndAlso stream.Stream IsNot Nothing Then

                                    ' Value is the stream as stored, so any compression is still
                                    ' in place and is handled below.
                                    Dim bytes As Byte() = stream.Stream.Value


                                    ' deflate with zlib handling
                                    If bytes.Length >= 2 AndAlso bytes(0) = &H78 Then

                                        ' A first byte of 0x78 is taken as a zlib header; the two
                                        ' header bytes are skipped because DeflateStream reads raw
                                        ' deflate data, not the zlib wrapper.
                                        Try
                                            Using ms As New MemoryStream(bytes)
                                                ms.Position = 2 ' Skip zlib header

                                                Using ds As New DeflateStream(ms, CompressionMode.Decompress)
                                                    Using result As New MemoryStream()
                                                        ds.CopyTo(result)

                                                        ' The inflated bytes are read as UTF-8 with no BOM
                                                        ' handling, so a UTF-8 BOM before "<?xml" makes the
                                                        ' check below fail.
                                                        Dim xmlContent As String = Encoding.UTF8.GetString(result.ToArray())

                                                        If xmlContent.Trim().StartsWith("<?xml") Then
                                                            Return xmlContent

                                                        End If
                                                    End Using
                                                End Using
                                            End Using

                                            ' When inflation succeeds but the text is not XML, the
                                            ' raw bytes are not tried; the loop goes on to the
                                            ' next pair.
                                            Continue For ' Nächste Datei versuchen
                                        Catch ex As Exception

                                            ' Fallback
                                            Dim xmlContent As String = Encoding.UTF8.GetString(bytes)
                                            ' Reached only when inflation throws; the stored bytes
                                            ' are then read as plain UTF-8.
                                            If xmlContent.Trim().StartsWith("<?xml") Then
                                                Return xmlContent
                                            End If
                                        End Try
                                    Else


                                        ' Kein Zlib-Header, versuche direkte Konvertierung
                                        Dim xmlContent As String = Encoding.UTF8.GetString(bytes)
                                        ' Data without a zlib header is assumed to be uncompressed
                                        ' and is decoded directly.
                                        If xmlContent.Trim().StartsWith("<?xml") Then

                                            Return xmlContent
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End Using

            Return ""

        Catch ex As Exception

            Console.WriteLine($"Error processing PDF: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Dictionaries are returned as they are; for any other item, a public "Value" property is read
    ''' through reflection and cast to PdfObject. An item without that property, or any failure
    ''' during the read or cast, gives Nothing after a console message.
    ''' </summary>
    Private Function ResolveReference_OLD(obj As PdfItem) As PdfObject
        Try
            If obj Is Nothing Then
                Return Nothing
            End If


            If TypeOf obj Is PdfDictionary Then

                Return DirectCast(obj, PdfDictionary)
            End If


            Dim valueProperty As PropertyInfo = obj.GetType().GetProperty("Value")
            If valueProperty IsNot Nothing Then

                Return DirectCast(valueProperty.GetValue(obj), PdfObject)
            End If

            Return Nothing

        Catch ex As Exception

            Console.WriteLine($"Error resolving reference: {ex.Message}")
            Return Nothing
        End Try
    End Function

End Class
