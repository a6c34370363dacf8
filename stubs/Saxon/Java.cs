// Stands in for the Java classes that IKVM gives .NET code (java.io, org.xml.sax, javax.xml.parsers,
// javax.xml.transform) as far as the s9api callers of 010_EInvoiceValidator48 use them.
using System;
using System.Collections.Generic;

namespace java.io
{
    public class File
    {
        internal readonly string Path;

        public File(string pathname)
        {
            // Keeps the path made absolute against the current directory, where java.io.File keeps
            // the pathname exactly as given.
            Path = System.IO.Path.GetFullPath(pathname);
        }
    }

    public abstract class Reader : IDisposable
    {
        internal abstract string ReadAll();

        public virtual void close()
        {
        }

        public void Dispose()
        {
            close();
        }
    }

    public class StringReader : Reader
    {
        private string text;

        public StringReader(string s)
        {
            text = s;
        }

        internal override string ReadAll()
        {
            if (text == null)
                throw new System.IO.IOException("Stream closed");
            return text;
        }

        public override void close()
        {
            text = null;
        }
    }
}

namespace org.xml.sax
{
    public class InputSource
    {
        internal readonly java.io.Reader Reader;

        public InputSource(java.io.Reader characterStream)
        {
            Reader = characterStream;
        }
    }

    /// <summary>The SAX parser's settings; the Saxon stand-in hands its features on to the Java parse.</summary>
    public class XMLReader
    {
        internal readonly Dictionary<string, bool> Features;

        internal XMLReader(Dictionary<string, bool> features)
        {
            Features = new Dictionary<string, bool>(features);
        }
    }
}

namespace javax.xml.parsers
{
    public class SAXParserFactory
    {
        private readonly Dictionary<string, bool> features = new Dictionary<string, bool>();

        public static SAXParserFactory newInstance()
        {
            return new SAXParserFactory();
        }

        public void setNamespaceAware(bool awareness)
        {
            features["http://xml.org/sax/features/namespaces"] = awareness;
        }

        public void setFeature(string name, bool value)
        {
            // Takes any feature name. A real SAXParserFactory throws for a feature its parser does
            // not recognize; here an unknown one only reaches Saxon's command line at transform().
            features[name] = value;
        }

        public SAXParser newSAXParser()
        {
            return new SAXParser(new org.xml.sax.XMLReader(features));
        }
    }

    public class SAXParser
    {
        private readonly org.xml.sax.XMLReader reader;

        internal SAXParser(org.xml.sax.XMLReader reader)
        {
            this.reader = reader;
        }

        public org.xml.sax.XMLReader getXMLReader()
        {
            return reader;
        }
    }
}

namespace javax.xml.transform
{
    /// <summary>An XML source: a file, a character stream or a Saxon tree.</summary>
    public interface Source
    {
    }
}

namespace javax.xml.transform.sax
{
    public class SAXSource : Source
    {
        internal readonly org.xml.sax.InputSource InputSource;
        internal readonly org.xml.sax.XMLReader XMLReader;

        public SAXSource(org.xml.sax.InputSource inputSource)
        {
            InputSource = inputSource;
        }

        public SAXSource(org.xml.sax.XMLReader reader, org.xml.sax.InputSource inputSource)
        {
            XMLReader = reader;
            InputSource = inputSource;
        }
    }
}

namespace javax.xml.transform.stream
{
    public class StreamSource : Source
    {
        internal readonly java.io.File File;

        public StreamSource(java.io.File f)
        {
            File = f;
        }
    }
}
