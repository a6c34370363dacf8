/*
 * Runs EInvoiceValidator end to end. Each test builds a fresh validator over the rule folder
 * beside the test binaries and feeds it either a sample invoice file or an XmlDocument loaded and
 * edited in memory. It then asserts on the thrown exception's message, or on there being no
 * exception. The sample files are read from the test output directory.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using EInvoiceValidator_4_8;
using Xunit;

public class EInvoiceValidatorTests
{
    // As 011 does it: the folder "EInvoiceValidator" beside the program, with a trailing separator.
    private static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
    private static EInvoiceValidator NewValidator() => new EInvoiceValidator(Path.Combine(Dir, "EInvoiceValidator") + "/");

    private static XmlDocument Load(string file)
    {
        var xml = new XmlDocument();
        xml.Load(Path.Combine(Dir, file));
        return xml;
    }

    /// <summary>
    /// XPath over an XmlDocument matches namespaced elements only through registered prefixes, so
    /// the queries below rely on these three; they need not match the prefixes the sample files
    /// use.
    /// </summary>
    private static XmlNamespaceManager Ns(XmlDocument xml)
    {
        var ns = new XmlNamespaceManager(xml.NameTable);
        ns.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2");
        ns.AddNamespace("rsm", "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100");
        ns.AddNamespace("ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100");
        return ns;
    }

    [Theory]
    [InlineData("ubl-xrechnung.xml")]
    [InlineData("cii-en16931.xml")]
    public void ValidInvoicePasses(string file)
    {
        // The snapshot is taken before validating, so report files left by other runs are not
        // blamed on this one.
        var before = SvrlTempFiles();
        NewValidator().Validate(Path.Combine(Dir, file));

        // The Schematron report goes to a temp file, which is gone once it is read back
        // (another test run's report lives only for that moment).
        Thread.Sleep(500);
        Assert.Empty(SvrlTempFiles().Except(before));
    }

    /// <summary>
    /// Lists temp files named tmp*.tmp whose text holds "schematron-output"; a file locked or
    /// removed between listing and reading raises an IOException and is skipped.
    /// </summary>
    private static string[] SvrlTempFiles() => Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")
        .Where(f => { try { return File.ReadAllText(f).Contains("schematron-output"); } catch (IOException) { return false; } })
        .ToArray();

    [Fact]
    public void InvoiceWithoutNumberIsRefused()
    {
        var xml = Load("ubl-xrechnung.xml");
        var id = xml.SelectSingleNode("/*/cbc:ID", Ns(xml));
        id.ParentNode.RemoveChild(id);

        var ex = Assert.Throws<Exception>(() => NewValidator().Validate(xml));
        // Removing the number must yield exactly two errors, and BR-02 must be one of them,
        // matched by its full line.
        Assert.StartsWith("The following 2 error(s) were found while validating the XML document:", ex.Message);
        Assert.Contains("* [BR-02]-An Invoice shall have an Invoice number (BT-1).", ex.Message);
    }

    [Fact]
    public void NonInvoiceIsRefused()
    {
        var xml = new XmlDocument();
        xml.LoadXml("<Bestellung><Nummer>1</Nummer></Bestellung>");

        var ex = Assert.Throws<Exception>(() => NewValidator().Validate(xml));
        Assert.Equal("GuidelineSpecifiedDocumentContextParameter node missing in xml", ex.Message);
    }

    // The guideline ID picks the rules: Factur-X MINIMUM has no lines, EN16931 needs them,
    // XRechnung also needs the buyer reference, and an unknown profile has no stylesheet.
    [Theory]
    [InlineData("urn:factur-x.eu:1p0:minimum", null)]
    [InlineData("urn:cen.eu:en16931:2017", "[BR-16]")]
    [InlineData("urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", "[BR-DE-15]")]
    [InlineData("urn:factur-x.eu:1p0:unknown", "facturX/")]
    public void GuidelineIdChoosesProfile(string guideline, string expectedError)
    {
        var xml = Load("cii-en16931.xml");
        var ns = Ns(xml);
        xml.SelectSingleNode("//ram:GuidelineSpecifiedDocumentContextParameter/ram:ID", ns).InnerText = guideline;
        // SelectSingleNode returns the first match, so only the first line item is removed.
        var line = xml.SelectSingleNode("//ram:IncludedSupplyChainTradeLineItem", ns);
        line.ParentNode.RemoveChild(line);

        // Record.Exception returns null when Validate does not throw; for the rows that expect an
        // error, IsAssignableFrom fails on null before the message is checked.
        var ex = Record.Exception(() => NewValidator().Validate(xml));
        if (expectedError == null)
            Assert.Null(ex);
        else
            Assert.Contains(expectedError, Assert.IsAssignableFrom<Exception>(ex).Message);
    }
}
