// Stands in for ITHit's XML writer (WebDAV server engine): multistatus, property and lock bodies in the DAV: namespace.
using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class DavXml : IDisposable
    {
        internal const string Dav = "DAV:";
        private readonly HttpResponse _http;
        private readonly MemoryStream _buffer = new MemoryStream();

        internal DavXml(HttpResponse http, int status)
        {
            _http = http;
            http.StatusCode = status;
            http.ContentType = "text/xml";
            http.Charset = "utf-8";
            Writer = XmlWriter.Create(_buffer, new XmlWriterSettings { Encoding = new UTF8Encoding(false) });
            Writer.WriteStartDocument();
        }

        internal XmlWriter Writer { get; }

        internal void Status(WebDAVResponse response) { Writer.WriteElementString("status", Dav, response.StatusLine); }

        /// <summary>Writes a property; a value that is well-formed XML goes in as markup, anything else as text.</summary>
        internal void Prop(string name, string ns, string value)
        {
            Writer.WriteStartElement(name, string.IsNullOrEmpty(ns) ? Dav : ns);
            if (!string.IsNullOrEmpty(value))
            {
                if (value.TrimStart().StartsWith("<")) { try { var d = new XmlDocument(); d.LoadXml("<x>" + value + "</x>"); Writer.WriteRaw(value); } catch (XmlException) { Writer.WriteString(value); } }
                else Writer.WriteString(value);
            }
            Writer.WriteEndElement();
        }

        internal void ActiveLock(LockInfo info, string href)
        {
            Writer.WriteStartElement("activelock", Dav);
            Writer.WriteStartElement("locktype", Dav); Writer.WriteElementString("write", Dav, ""); Writer.WriteEndElement();
            Writer.WriteStartElement("lockscope", Dav); Writer.WriteElementString(info.Shared ? "shared" : "exclusive", Dav, ""); Writer.WriteEndElement();
            Writer.WriteElementString("depth", Dav, info.Deep ? "infinity" : "0");
            if (!string.IsNullOrEmpty(info.Owner)) Prop("owner", Dav, info.Owner);
            Writer.WriteElementString("timeout", Dav, info.Timeout < 0 ? "Infinite" : "Second-" + info.Timeout.ToString(CultureInfo.InvariantCulture));
            Writer.WriteStartElement("locktoken", Dav); Writer.WriteElementString("href", Dav, "opaquelocktoken:" + info.Token); Writer.WriteEndElement();
            Writer.WriteStartElement("lockroot", Dav); Writer.WriteElementString("href", Dav, href); Writer.WriteEndElement();
            Writer.WriteEndElement();
        }

        public void Dispose()
        {
            Writer.WriteEndDocument();
            Writer.Flush();
            _http.OutputStream.Write(_buffer.GetBuffer(), 0, (int)_buffer.Length);
        }
    }
}
