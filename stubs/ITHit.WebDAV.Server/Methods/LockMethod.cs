// Stands in for ITHit's LOCK handler (WebDAV server engine): new locks (also on unmapped URLs, as lock-null items) and refreshes.
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Xml;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class LockMethod : MethodBase
    {
        internal LockMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            var info = new LockInfo { Timeout = Timeout(request.Headers["Timeout"]), Deep = request.Depth != "0" };
            string body = new StreamReader(request.InputStream).ReadToEnd();
            WebDAVResponse result;
            if (body.Trim().Length == 0)
            {
                // Refresh: the token comes in the If header.
                var target = item as ILock;
                if (target == null || request.ClientLockTokens.Count == 0) { HttpResponse.StatusCode = target == null ? 404 : 400; return; }
                info.Token = request.ClientLockTokens[0];
                result = target.RefreshLock(ref info);
            }
            else
            {
                var doc = new XmlDocument();
                try { doc.LoadXml(body); } catch (XmlException) { HttpResponse.StatusCode = 400; return; }
                var ns = new XmlNamespaceManager(doc.NameTable);
                ns.AddNamespace("d", DavXml.Dav);
                info.Shared = doc.SelectSingleNode("/d:lockinfo/d:lockscope/d:shared", ns) != null;
                XmlNode owner = doc.SelectSingleNode("/d:lockinfo/d:owner", ns);
                info.Owner = owner == null ? null : owner.InnerXml;
                if (item == null)
                {
                    var parent = ParentFolder(ItemPath) as IFolderLock;
                    if (parent == null) { HttpResponse.StatusCode = 409; return; }
                    info.Deep = false;
                    result = parent.CreateLockNull(Engine.LastSegment(ItemPath), ref info);
                    if (result.IsSuccess) item = Engine.GetHierarchyItem(ItemPath);
                }
                else
                {
                    var target = item as ILock;
                    if (target == null) { HttpResponse.StatusCode = 405; return; }
                    result = target.Lock(ref info);
                }
            }
            if (result == null || !result.IsSuccess) { Answer(result); return; }

            if (body.Trim().Length > 0) HttpResponse.AppendHeader("Lock-Token", "<opaquelocktoken:" + info.Token + ">");
            using (var xml = new DavXml(HttpResponse, result.StatusCode == 201 ? 201 : 200))
            {
                xml.Writer.WriteStartElement("prop", DavXml.Dav);
                xml.Writer.WriteStartElement("lockdiscovery", DavXml.Dav);
                xml.ActiveLock(info, item == null ? HttpRequest.Path : Engine.Href(item));
                xml.Writer.WriteEndElement();
                xml.Writer.WriteEndElement();
            }
        }

        // "Second-3600" or "Infinite" (-1); the first value listed counts.
        private static long Timeout(string header)
        {
            Match m = Regex.Match(header ?? "", @"^\s*(Infinite|Second-(\d+))", RegexOptions.IgnoreCase);
            if (!m.Success) return -1;
            return m.Groups[2].Success ? long.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture) : -1;
        }
    }
}
