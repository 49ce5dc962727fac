// Stands in for the maker's release web service (WebRelease.asmx): answers the SOAP calls of PAAdmin.WebRelease from a folder, over HttpListener.
using System;
using System.Data;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;

namespace ReleaseService
{
    /// <summary>
    /// Folder layout: &lt;root&gt;/&lt;SiteName&gt;/releases.xml is a DataSet (with or without its schema) of the tables
    /// tRelease, tReleaseDetail and tReleaseFiles; &lt;root&gt;/&lt;SiteName&gt;/&lt;ReleaseKey&gt;/&lt;FileName&gt; are the release
    /// files. A site without a folder is unknown (no release data). Downloads and installs are appended to
    /// &lt;root&gt;/&lt;SiteName&gt;/log.txt.
    /// </summary>
    public class ReleaseServer : IDisposable
    {
        private const string Ns = "http://tempuri.org/ElriNo.Management/WebRelease";
        private const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";
        private readonly string _root;
        private readonly HttpListener _listener = new HttpListener();
        private Thread _thread;

        public ReleaseServer(string root, string prefix)
        {
            _root = root;
            Prefix = prefix.EndsWith("/") ? prefix : prefix + "/";
            _listener.Prefixes.Add(Prefix);
        }

        public string Prefix { get; private set; }

        public void Start()
        {
            _listener.Start();
            _thread = new Thread(Serve) { IsBackground = true };
            _thread.Start();
        }

        public void Dispose()
        {
            if (_listener.IsListening) _listener.Stop();
            _listener.Close();
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = _listener.GetContext(); }
                catch (Exception ex) when (ex is HttpListenerException || ex is ObjectDisposedException || ex is InvalidOperationException) { return; }
                try { Answer(ctx); }
                catch (Exception ex) { Fault(ctx, ex.Message); }
            }
        }

        private void Answer(HttpListenerContext ctx)
        {
            var request = new XmlDocument();
            request.Load(ctx.Request.InputStream);
            var ns = new XmlNamespaceManager(request.NameTable);
            ns.AddNamespace("soap", SoapNs);
            var call = (XmlElement)request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns);
            Func<string, string> arg = name =>
            {
                foreach (XmlNode n in call.ChildNodes) if (n.LocalName == name) return n.InnerText;
                return "";
            };
            string site = arg("SiteName");
            string result;
            switch (call.LocalName)
            {
                case "GetReleaseInfoX64":
                    result = ReleaseInfo(site);
                    break;
                case "GetReleaseFileX64":
                    string file = ReleaseFile(site, arg("ReleaseKey"), arg("FileName"));
                    result = File.Exists(file) ? Convert.ToBase64String(File.ReadAllBytes(file)) : null;
                    break;
                case "GetEncryptedSize":
                    // This call carries no site: the release key and file name are looked up under every site.
                    long size = 0;
                    if (Directory.Exists(_root))
                        foreach (string dir in Directory.GetDirectories(_root))
                        {
                            string f = ReleaseFile(Path.GetFileName(dir), arg("ReleaseKey"), arg("FileName"));
                            if (File.Exists(f)) { size = new FileInfo(f).Length; break; }
                        }
                    result = size.ToString();
                    break;
                case "UpdateDownloaded":
                    Log(site, "Downloaded release " + arg("ReleaseKey"));
                    result = "";
                    break;
                case "UpdateInstaled":
                    Log(site, "Installed release " + arg("ReleaseKey") + Environment.NewLine + arg("LogText"));
                    result = "";
                    break;
                default:
                    Fault(ctx, "Unknown operation " + call.LocalName);
                    return;
            }
            var body = new StringBuilder("<" + call.LocalName + "Response xmlns=\"" + Ns + "\">");
            if (result == null || (result.Length == 0 && call.LocalName.StartsWith("Update"))) { }
            else body.Append("<" + call.LocalName + "Result>" + result + "</" + call.LocalName + "Result>");
            body.Append("</" + call.LocalName + "Response>");
            Send(ctx, 200, body.ToString());
        }

        /// <summary>The site's release DataSet as the wrapped result of a DataSet method: its schema, then a diffgram.</summary>
        private string ReleaseInfo(string site)
        {
            string path = Path.Combine(SiteFolder(site), "releases.xml");
            if (!File.Exists(path)) return null;
            var ds = new DataSet();
            ds.ReadXml(path);
            var schema = new StringWriter();
            ds.WriteXmlSchema(schema);
            var diffgram = new StringWriter();
            ds.WriteXml(diffgram, XmlWriteMode.DiffGram);
            return Element(schema.ToString()) + Element(diffgram.ToString());
        }

        private static string Element(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            // Data in no namespace says so (xmlns=""), or it would fall into the response element's default namespace.
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
                if (n is XmlElement && n.NamespaceURI.Length == 0) ((XmlElement)n).SetAttribute("xmlns", "");
            return doc.DocumentElement.OuterXml;
        }

        private string SiteFolder(string site)
        {
            if (string.IsNullOrEmpty(site) || site.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || site.StartsWith(".")) return Path.Combine(_root, "?");
            return Path.Combine(_root, site);
        }

        private string ReleaseFile(string site, string releaseKey, string fileName)
        {
            long key;
            if (!long.TryParse(releaseKey, out key) || Path.GetFileName(fileName) != fileName || fileName.Length == 0) return "";
            return Path.Combine(Path.Combine(SiteFolder(site), key.ToString()), fileName);
        }

        private void Log(string site, string text)
        {
            string dir = SiteFolder(site);
            if (Directory.Exists(dir)) File.AppendAllText(Path.Combine(dir, "log.txt"), DateTime.Now.ToString("s") + " " + text + Environment.NewLine);
        }

        private static void Fault(HttpListenerContext ctx, string message)
        {
            try { Send(ctx, 500, "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" + System.Security.SecurityElement.Escape(message) + "</faultstring></soap:Fault>"); }
            catch (Exception) { }
        }

        private static void Send(HttpListenerContext ctx, int status, string body)
        {
            byte[] b = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"" + SoapNs + "\"><soap:Body>" + body + "</soap:Body></soap:Envelope>");
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = b.Length;
            ctx.Response.OutputStream.Write(b, 0, b.Length);
            ctx.Response.Close();
        }
    }
}
