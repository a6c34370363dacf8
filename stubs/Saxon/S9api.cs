// Stands in for Saxon-HE's s9api (net.sf.saxon.s9api) as IKVM compiles it for .NET, which is not served.
// The XSLT 2.0 work is handed on to Debian's libsaxonhe-java (the same Saxon-HE, as a Java jar): each
// transform() runs "java -cp Saxon-HE.jar net.sf.saxon.Transform" on the source and stylesheet.
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using javax.xml.transform;
using javax.xml.transform.sax;
using javax.xml.transform.stream;

namespace net.sf.saxon.om
{
    /// <summary>A parsed document, held as its XML text and the SAX features it is parsed with.</summary>
    public class NodeInfo : Source
    {
        internal readonly string Xml;
        internal readonly org.xml.sax.XMLReader XMLReader;

        internal NodeInfo(string xml, org.xml.sax.XMLReader reader)
        {
            Xml = xml;
            XMLReader = reader;
        }
    }
}

namespace net.sf.saxon.s9api
{
    using net.sf.saxon.om;

    public class SaxonApiException : Exception
    {
        public SaxonApiException(string message, Exception inner = null) : base(message, inner)
        {
        }
    }

    public interface Destination
    {
    }

    public class Processor
    {
        internal const string SaxonJar = "/usr/share/java/Saxon-HE.jar";

        public Processor(bool licensedEdition)
        {
        }

        public DocumentBuilder newDocumentBuilder()
        {
            return new DocumentBuilder();
        }

        public Serializer newSerializer()
        {
            return new Serializer();
        }

        public XsltCompiler newXsltCompiler()
        {
            return new XsltCompiler();
        }
    }

    public class DocumentBuilder
    {
        internal DocumentBuilder()
        {
        }

        public XdmNode build(Source source)
        {
            string xml;
            org.xml.sax.XMLReader reader = null;
            if (source is SAXSource sax)
            {
                xml = sax.InputSource.Reader.ReadAll();
                reader = sax.XMLReader;
            }
            else if (source is StreamSource stream)
                xml = File.ReadAllText(stream.File.Path);
            else
                throw new SaxonApiException("Unsupported source: " + source);

            // Saxon parses while building; a document that is not well-formed is refused here.
            try
            {
                // Only well-formedness is checked, with XmlDocument and no resolver, so external
                // DTDs and entities are not loaded. The reader's SAX features play no part here
                // and reach Saxon only at transform(), while Saxon's own build parses with them
                // and keeps a tree.
                new XmlDocument { XmlResolver = null }.LoadXml(xml);
            }
            catch (XmlException ex)
            {
                throw new SaxonApiException(ex.Message, ex);
            }
            return new XdmNode(new NodeInfo(xml, reader));
        }
    }

    public class XdmNode
    {
        private readonly NodeInfo node;

        internal XdmNode(NodeInfo node)
        {
            this.node = node;
        }

        public NodeInfo getUnderlyingNode()
        {
            return node;
        }
    }

    public class Serializer : Destination
    {
        internal string OutputPath;

        internal Serializer()
        {
        }

        public void setOutputFile(java.io.File file)
        {
            OutputPath = file.Path;
        }

        // The Java run has written and closed the file by the end of transform().
        public void close()
        {
        }
    }

    public class XsltCompiler
    {
        internal XsltCompiler()
        {
        }

        public XsltExecutable compile(Source source)
        {
            // Only a file stylesheet is taken, and only its existence is checked. Static errors in
            // it surface as a failed Java run in transform(), where Saxon's compile reports them
            // itself.
            var stream = source as StreamSource;
            if (stream == null)
                throw new SaxonApiException("Unsupported stylesheet source: " + source);
            if (!File.Exists(stream.File.Path))
                throw new SaxonApiException("Stylesheet not found: " + stream.File.Path);
            return new XsltExecutable(stream.File.Path);
        }
    }

    public class XsltExecutable
    {
        private readonly string stylesheetPath;

        internal XsltExecutable(string stylesheetPath)
        {
            this.stylesheetPath = stylesheetPath;
        }

        public XsltTransformer load()
        {
            return new XsltTransformer(stylesheetPath);
        }
    }

    public class XsltTransformer
    {
        private readonly string stylesheetPath;
        private Source source;
        private Destination destination;

        internal XsltTransformer(string stylesheetPath)
        {
            this.stylesheetPath = stylesheetPath;
        }

        public void setSource(Source source)
        {
            this.source = source;
        }

        public void setDestination(Destination destination)
        {
            this.destination = destination;
        }

        public void transform()
        {
            // Only a Serializer with an output file can receive the result, where Saxon's
            // transformer also takes other destinations, such as an XdmDestination.
            var serializer = destination as Serializer;
            if (serializer == null || serializer.OutputPath == null)
                throw new SaxonApiException("No output file set for the transformation");

            string inputPath = null;
            try
            {
                if (source is NodeInfo node)
                {
                    inputPath = Path.GetTempFileName();
                    File.WriteAllText(inputPath, node.Xml);
                }
                else if (source is StreamSource stream)
                    inputPath = stream.File.Path;
                else
                    throw new SaxonApiException("Unsupported source: " + source);

                var psi = new ProcessStartInfo("java", Quote("-cp", Processor.SaxonJar) + " net.sf.saxon.Transform "
                    + Quote("-s:" + inputPath) + " " + Quote("-xsl:" + stylesheetPath) + " " + Quote("-o:" + serializer.OutputPath)
                    + ParserFeatures((source as NodeInfo)?.XMLReader))
                {
                    UseShellExecute = false,
                    RedirectStandardError = true,
                    RedirectStandardOutput = true,
                    CreateNoWindow = true
                };
                using (var java = Process.Start(psi))
                {
                    var stdout = java.StandardOutput.ReadToEndAsync();
                    string errors = java.StandardError.ReadToEnd();
                    java.WaitForExit();
                    stdout.Wait();
                    if (java.ExitCode != 0)
                        throw new SaxonApiException("XSLT transformation failed (" + java.ExitCode + "): " + errors.Trim());
                }
            }
            finally
            {
                if (source is NodeInfo && inputPath != null)
                    File.Delete(inputPath);
            }
        }

        // Saxon's command line sets a feature of the source parser as --parserFeature?uri=<escaped name>:<value>.
        private static string ParserFeatures(org.xml.sax.XMLReader reader)
        {
            string args = "";
            if (reader != null)
                foreach (var feature in reader.Features)
                    args += " " + Quote("--parserFeature?uri=" + Uri.EscapeDataString(feature.Key) + ":" + (feature.Value ? "true" : "false"));
            return args;
        }

        private static string Quote(params string[] args)
        {
            return string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\""));
        }
    }
}
