// Part of the ITHit WebDAV client stand-in: sends WebDAV requests with HttpWebRequest and reads PROPFIND multistatus replies.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;

namespace ITHit.WebDAV.Client
{
    internal class DavRequest
    {
        private const string Dav = "DAV:";
        private readonly WebDavSession _session;

        internal DavRequest(WebDavSession session) { _session = session; }

        private HttpWebRequest Create(string method, Uri uri, Dictionary<string, string> headers)
        {
            var req = (HttpWebRequest)WebRequest.Create(uri);
            req.Method = method;
            req.Credentials = _session.Credentials;
            req.PreAuthenticate = _session.Credentials != null;
            req.Timeout = _session.Timeout;
            if (headers != null)
                foreach (var h in headers) req.Headers[h.Key] = h.Value;
            return req;
        }

        /// <summary>Sends the request and returns the reply body; 404 throws NotFoundException, other failures WebDavHttpException.</summary>
        internal string Send(string method, Uri uri, byte[] body, Dictionary<string, string> headers, string contentType = null)
        {
            var req = Create(method, uri, headers);
            if (body != null)
            {
                req.ContentType = contentType ?? "application/octet-stream";
                req.ContentLength = body.Length;
                using (var s = req.GetRequestStream()) s.Write(body, 0, body.Length);
            }
            try
            {
                using (var resp = (HttpWebResponse)req.GetResponse())
                using (var r = new StreamReader(resp.GetResponseStream())) return r.ReadToEnd();
            }
            catch (WebException ex) { throw Fail(ex, uri); }
        }

        internal Stream Get(Uri uri)
        {
            try
            {
                var resp = Create("GET", uri, null).GetResponse();
                var copy = new MemoryStream();
                using (resp) resp.GetResponseStream().CopyTo(copy);
                copy.Position = 0;
                return copy;
            }
            catch (WebException ex) { throw Fail(ex, uri); }
        }

        private static Exception Fail(WebException ex, Uri uri)
        {
            var resp = ex.Response as HttpWebResponse;
            string body = "";
            if (resp != null)
                using (var r = new StreamReader(resp.GetResponseStream())) body = r.ReadToEnd();
            if (resp != null && resp.StatusCode == HttpStatusCode.NotFound) return new Exceptions.NotFoundException("Not found: " + uri);
            return new Exceptions.WebDavHttpException(ex.Message + (body.Length > 0 ? " " + body : ""), resp == null ? 0 : (int)resp.StatusCode);
        }

        internal void PropPatch(Uri uri, Property[] set, PropertyName[] remove)
        {
            var x = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?><D:propertyupdate xmlns:D=\"DAV:\">");
            if (set != null && set.Any(p => p != null))
            {
                x.Append("<D:set><D:prop>");
                foreach (var p in set.Where(p => p != null))
                    x.Append("<").Append(p.Name.Name).Append(" xmlns=\"").Append(SecurityElementEscape(p.Name.NamespaceUri)).Append("\">").Append(SecurityElementEscape(p.StringValue)).Append("</").Append(p.Name.Name).Append(">");
                x.Append("</D:prop></D:set>");
            }
            if (remove != null && remove.Any(p => p != null))
            {
                x.Append("<D:remove><D:prop>");
                foreach (var p in remove.Where(p => p != null)) x.Append("<").Append(p.Name).Append(" xmlns=\"").Append(SecurityElementEscape(p.NamespaceUri)).Append("\"/>");
                x.Append("</D:prop></D:remove>");
            }
            x.Append("</D:propertyupdate>");
            Send("PROPPATCH", uri, Encoding.UTF8.GetBytes(x.ToString()), null, "text/xml; charset=utf-8");
        }

        private static string SecurityElementEscape(string s) { return System.Security.SecurityElement.Escape(s ?? ""); }

        /// <summary>PROPFIND allprop at the depth given; each response becomes a Folder or Resource.</summary>
        internal List<IHierarchyItem> PropFind(Uri uri, int depth)
        {
            string body = "<?xml version=\"1.0\" encoding=\"utf-8\"?><D:propfind xmlns:D=\"DAV:\"><D:allprop/></D:propfind>";
            string reply = Send("PROPFIND", uri, Encoding.UTF8.GetBytes(body), new Dictionary<string, string> { { "Depth", depth.ToString(CultureInfo.InvariantCulture) } }, "text/xml; charset=utf-8");
            var doc = new XmlDocument();
            doc.LoadXml(reply);
            var ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("D", Dav);
            var items = new List<IHierarchyItem>();
            foreach (XmlElement r in doc.SelectNodes("//D:response", ns))
            {
                var href = new Uri(uri, r.SelectSingleNode("D:href", ns)?.InnerText ?? "");
                var props = new List<Property>();
                foreach (XmlElement p in r.SelectNodes("D:propstat[contains(D:status,' 200')]/D:prop/*", ns))
                    props.Add(new Property(new PropertyName(p.LocalName, p.NamespaceURI), p.InnerText));
                string Prop(string name) { return props.FirstOrDefault(p => p.Name.NamespaceUri == Dav && p.Name.Name == name)?.StringValue ?? ""; }
                bool folder = r.SelectSingleNode("D:propstat/D:prop/D:resourcetype/D:collection", ns) != null;
                string name = Prop("displayname");
                if (name.Length == 0) name = Uri.UnescapeDataString(href.AbsolutePath.TrimEnd('/').Split('/').Last());
                DateTime.TryParse(Prop("creationdate"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out DateTime created);
                DateTime.TryParse(Prop("getlastmodified"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out DateTime modified);
                if (folder) items.Add(new Folder(_session, href, name, created, modified, props));
                else
                {
                    long.TryParse(Prop("getcontentlength"), out long length);
                    items.Add(new Resource(_session, href, name, created, modified, props, length, Prop("getcontenttype")));
                }
            }
            return items;
        }
    }
}
