/*
 * Validates an e-invoice XML document in two passes and throws one exception carrying the
 * collected error messages when any are found. The root element, or the guideline ID inside the
 * document, picks both a set of XSD schemas and a Schematron XSLT stylesheet. Saxon runs the
 * stylesheet on a reparsed copy of the document and writes the SVRL report to a temporary file,
 * and XmlValidationErrorBuilder collects the report's failed asserts. The same builder then serves
 * as the handler for XSD validation, so schema errors follow Schematron errors in the message.
 * Every resource path is the constructor's base path with a fixed relative path appended, so the
 * base path needs a trailing separator.
 */
using net.sf.saxon.s9api;
using System;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using System.Xml.XPath;
using javax.xml.transform.stream;
using javax.xml.transform.sax;
using org.xml.sax;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;

namespace EInvoiceValidator_4_8
{
    public class EInvoiceValidator
    {
        /// <summary>
        /// One Saxon processor serves the document builder, the XSLT compiler and the serializer,
        /// since Saxon expects a node and the stylesheet applied to it to come from the same
        /// processor configuration.
        /// </summary>
        private Processor Processor;

        /// <summary>
        /// Prefixed verbatim to every relative resource path, for example "../../src/" +
        /// "eInvoice/ubl/maindoc/UBL-Invoice-2.1.xsd".
        /// </summary>
        private string SrcBasePath;

        public EInvoiceValidator(string srcBasePath)
        {
            // false asks Saxon for the unlicensed feature set, so no licence file is needed.
            Processor = new Processor(false);
            SrcBasePath = srcBasePath;
        }

        /// <summary>
        /// Rebuilds the document as a Saxon tree by serializing it to a string and parsing it again
        /// with a namespace-aware SAX parser that has external general entities, external parameter
        /// entities and external DTD loading switched off; the string round trip is how the .NET
        /// document reaches the Java-side parser.
        /// </summary>
        private XdmNode XmlDocToXdmNode(XmlDocument xml)
        {
            string xmlString = xml.OuterXml;
            using (java.io.StringReader stringReader = new java.io.StringReader(xmlString))
            {
                InputSource source = new InputSource(stringReader);
                var factory = javax.xml.parsers.SAXParserFactory.newInstance();
                factory.setNamespaceAware(true);
                factory.setFeature("http://xml.org/sax/features/external-general-entities", false);
                factory.setFeature("http://xml.org/sax/features/external-parameter-entities", false);
                factory.setFeature("http://apache.org/xml/features/nonvalidating/load-external-dtd", false);
                var saxSrc = new SAXSource(factory.newSAXParser().getXMLReader(), source);
                return Processor.newDocumentBuilder().build(saxSrc);
            }
        }

        /// <summary>
        /// Loads the file and hands it to the XmlDocument overload; with no resolver nothing
        /// external is fetched, while DtdProcessing.Parse still accepts an internal DTD instead of
        /// rejecting the file.
        /// </summary>
        public void Validate(string xmlPath)
        {
            var xrs = new XmlReaderSettings();
            xrs.XmlResolver = null;
            xrs.DtdProcessing = DtdProcessing.Parse;
            var xml = new XmlDocument();

            using (var xr = XmlReader.Create(xmlPath, xrs))
            {
                xml.Load(xr);
            }

            Validate(xml);
        }

        /// <summary>
        /// A root with local name Invoice is UBL and is always treated as XRechnung; any other root
        /// is read as CII, and its guideline ID decides between XRechnung and a Factur-X profile.
        /// Throws if the guideline ID is missing, if a schema or stylesheet cannot be loaded, or if
        /// either pass reports an error; otherwise it returns normally.
        /// </summary>
        public void Validate(XmlDocument xmlToValidate)
        {
            bool isXrechnung = false;
            bool isUbl = false;
            // GetTempFileName creates an empty file on disk. It is deleted once the transformation
            // output has been read back.
            string tempPath = Path.GetTempFileName();

            // Convert XmlDocument to XdmNode
            var doc = XmlDocToXdmNode(xmlToValidate);

            // Create a Serializer to write the output to a file
            Serializer serializer = Processor.newSerializer();
            // The serializer becomes the XSLT destination, and closing it later flushes the SVRL
            // report into this file.
            serializer.setOutputFile(new java.io.File(tempPath));

            XmlNode node = null;
            string stylePath;
            // Only the local name is compared, so an Invoice root in any namespace takes the UBL
            // branch; a document with no root element throws a NullReferenceException here.
            if (xmlToValidate.DocumentElement.LocalName.Equals("Invoice"))
            {
                isXrechnung = true;
                isUbl = true;

                // read out the schemas
                try
                {
                    // Same reader settings as for the input file: a schema file may carry an
                    // inline DTD, but no external resource is resolved.
                    var xrs = new XmlReaderSettings();
                    xrs.XmlResolver = null;
                    xrs.DtdProcessing = DtdProcessing.Parse;

                    using (XmlReader xr = XmlReader.Create(SrcBasePath + "eInvoice/ubl/xmldsig-core-schema.xsd", xrs))
                    {
                        XmlSchema schema = XmlSchema.Read(xr, null);
                        xmlToValidate.Schemas.Add(schema);
                    }

                    using (XmlReader reader = XmlReader.Create(SrcBasePath + "eInvoice/ubl/maindoc/UBL-Invoice-2.1.xsd", xrs))
                    {
                        XmlSchema schema = XmlSchema.Read(reader, null);
                        xmlToValidate.Schemas.Add(schema);
                    }
                }
                catch (Exception ex)
                {
                    // Records the exception in the Visual Basic runtime's error state, then
                    // rethrows it unchanged.
                    ProjectData.SetProjectError(ex);
                    throw;
                }
            }
            else
            {
                isUbl = false;

                // Create a namespace manager for the XML document
                var namespaceManager = new XmlNamespaceManager(xmlToValidate.NameTable);
                namespaceManager.AddNamespace("ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100");

                // Get the Profile of the Factur-X Document and add its Schema to the validation process
                node = xmlToValidate.SelectSingleNode("//ram:GuidelineSpecifiedDocumentContextParameter/ram:ID", namespaceManager);
                if (node == null)
                {
                    throw new Exception("GuidelineSpecifiedDocumentContextParameter node missing in xml");
                }

                // Case-sensitive substring test:
                // urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0 contains
                // xrechnung, while none of the five Factur-X profile IDs in FacturxProfiles does.
                isXrechnung = node.InnerText.Contains("xrechnung");

                // read out schemas and add
                if (!isXrechnung)
                {
                    // Get the Profile of the Document and add its Schema to the validation process
                    foreach (string schemaPath in (List<string>)FacturxProfiles.GetSchemaCollectionFielPath(node.InnerText, SrcBasePath))
                    {
                        // A null target namespace makes the schema set take the namespace from the
                        // file's own targetNamespace; an unrecognized profile returns an empty
                        // list, so no XSD is added.
                        xmlToValidate.Schemas.Add(null, schemaPath);
                    }
                }
                else
                {
                    // XRechnung checks against whole cii eInvoice schema
                    xmlToValidate.Schemas.Add(null, SrcBasePath + "eInvoice/cii/16b/xsd/CrossIndustryInvoice_100pD16B.xsd");
                }
            }

            // Get the XSLT File and final target to use for checking
            if (isXrechnung)
            {
                // XRechnung (UBL or CII)
                if (isUbl)
                {
                    stylePath = SrcBasePath + "eInvoice/ubl/schematron/XRechnung-UBL-validation.xsl";
                }
                else
                {
                    stylePath = SrcBasePath + "eInvoice/cii/schematron/XRechnung-CII-validation.xsl";
                }
            }
            else
            {
                // Factur-X
                stylePath = FacturxProfiles.GetValidationStlySheetPath(node.InnerText, SrcBasePath);
            }

            // Load and compile the Schema
            java.io.File schemaFile = new java.io.File(stylePath);
            StreamSource source = new StreamSource(schemaFile);
            // The stylesheet is compiled anew on every call and a fresh transformer is loaded from
            // it.
            XsltTransformer transform = Processor.newXsltCompiler().compile(source).load();

            // Specify the input and output files
            transform.setSource(doc.getUnderlyingNode());
            transform.setDestination(serializer);

            // Perform the transformation
            transform.transform();

            // Must run before the report is loaded, otherwise the file may still be empty or
            // incomplete.
            serializer.close();

            // Validate the Transformed document
            XmlDocument svrlReport = new XmlDocument();
            try
            {
                svrlReport.Load(tempPath);
            }
            finally
            {
                // Runs even when loading the report fails, so the temporary file is removed in
                // both cases.
                File.Delete(tempPath);
            }
            
            var errorBuilder = new XmlValidationErrorBuilder();
            // Schematron failures go into the builder first, and the XSD pass below appends to the
            // same error list.
            errorBuilder.ParseValidationTransformation(svrlReport, isXrechnung);

            // check the Schema
            xmlToValidate.Validate(errorBuilder.ValidationEventHandler);

            // null means neither pass reported an error; otherwise the whole formatted list
            // becomes the exception message. Warnings collected by the handler are not included.
            string errors = errorBuilder.GetErrors();
            if (errors != null)
            {
                throw new Exception(errors);
            }
        }

        /// <summary>
        /// Maps a guideline ID to files under eInvoice/cii/schematron/facturX/ in the base path;
        /// only the five Factur-X profile IDs are matched, by exact string comparison.
        /// </summary>
        private class FacturxProfiles
        {
            public const string Minimum = "urn:factur-x.eu:1p0:minimum";

            public const string BasicWl = "urn:factur-x.eu:1p0:basicwl";

            public const string Basic = "urn:cen.eu:en16931:2017#compliant#urn:factur-x.eu:1p0:basic";

            public const string En16931 = "urn:cen.eu:en16931:2017";

            public const string Extended = "urn:cen.eu:en16931:2017#conformant#urn:factur-x.eu:1p0:extended";

            public const string Xrechnung = "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0";

            private const string CiiPath = "eInvoice/cii/schematron/facturX/";

            /// <summary>
            /// Example: Basic with base ../../src/ gives
            /// ../../src/eInvoice/cii/schematron/facturX/2.
            /// Factur-X_1.0.07_BASIC/_XSLT_BASIC/FACTUR-X_1.0.07_BASIC.xslt.
            /// </summary>
            public static string GetValidationStlySheetPath(string facturxProfile, string srcBasePath)
            {
                var stylesheetPath = string.Empty;

                switch (facturxProfile)
                {
                    case Minimum:
                        stylesheetPath = "0. Factur-X_1.0.07_MINIMUM/_XSLT_MINIMUM/FACTUR-X_1.0.07_MINIMUM.xslt";
                        break;

                    case BasicWl:
                        stylesheetPath = "1. Factur-X_1.0.07_BASICWL/_XSLT_BASICWL/FACTUR-X_1.0.07_BASIC-WL.xslt";
                        break;

                    case Basic:
                        stylesheetPath = "2. Factur-X_1.0.07_BASIC/_XSLT_BASIC/FACTUR-X_1.0.07_BASIC.xslt";
                        break;

                    case En16931:
                        stylesheetPath = "3. Factur-X_1.0.07_EN16931/_XSLT_EN16931/FACTUR-X_1.0.07_EN16931.xslt";
                        break;

                    case Extended:
                        stylesheetPath = "4. Factur-X_1.0.07_EXTENDED/_XSLT_EXTENDED/FACTUR-X_1.0.07_EXTENDED.xslt";
                        break;

                    default:
                        stylesheetPath = null;
                        break;
                }

               stylesheetPath = srcBasePath + CiiPath + stylesheetPath;

                return stylesheetPath;
            }

            /// <summary>
            /// Returns the same path without a base prefix, so it is resolved against the current
            /// directory.
            /// </summary>
            public static string GetValidationStlySheetPath(string facturxProfile)
            {
                return GetValidationStlySheetPath(facturxProfile, "");
            }

            /// <summary>
            /// Returns a List&lt;string&gt; typed as object, so callers must cast it. Example:
            /// En16931 with base ../../src/ gives the single entry
            /// ../../src/eInvoice/cii/schematron/facturX/3.
            /// Factur-X_1.0.07_EN16931/Factur-X_1.0.07_EN16931.xsd; any other ID leaves the list
            /// empty.
            /// </summary>
            public static object GetSchemaCollectionFielPath(string facturxProfile, string srcBasePath)
            {
                var schemaCollection = new List<string>();

                var xsdFilePrefix = "Factur-X_1.0.07";
                string path = null;
                string xsdFileSuffix = null;
                switch (facturxProfile)
                {
                    case Minimum:
                        path = "0. Factur-X_1.0.07_MINIMUM/";
                        xsdFileSuffix = "_MINIMUM";
                        break;

                    case BasicWl:
                        path = "1. Factur-X_1.0.07_BASICWL/";
                        xsdFileSuffix = "_BASICWL";
                        break;

                    case Basic:
                        path = "2. Factur-X_1.0.07_BASIC/";
                        xsdFileSuffix = "_BASIC";
                        break;

                    case En16931:
                        path = "3. Factur-X_1.0.07_EN16931/";
                        xsdFileSuffix = "_EN16931";
                        break;

                    case Extended:
                        path = "4. Factur-X_1.0.07_EXTENDED/";
                        xsdFileSuffix = "_EXTENDED";
                        break;

                    default:
                        break;
                }

                // xsdFileSuffix is set only by a matched case, so it also serves as the flag that
                // a profile was recognized.
                if (xsdFileSuffix != null)
                {
                    schemaCollection.Add(srcBasePath + CiiPath + path + xsdFilePrefix + xsdFileSuffix + ".xsd");
                }

                return schemaCollection;
            }
        }
    }
}
