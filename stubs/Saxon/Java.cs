// Stands in for the Java classes that IKVM gives .NET code (java.io, org.xml.sax, javax.xml.transform)
// as far as the s9api callers of 010_EInvoiceValidator48 use them.
using System;

namespace java.io
{
    public class File
    {
        internal readonly string Path;

        public File(string pathname)
        {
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

        public SAXSource(org.xml.sax.InputSource inputSource)
        {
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
