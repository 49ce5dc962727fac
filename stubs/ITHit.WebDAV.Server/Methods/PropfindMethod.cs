// Stands in for ITHit's PROPFIND handler (WebDAV server engine): live and stored properties of an item and, at Depth 1 or infinity, of its children.
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class PropfindMethod : MethodBase
    {
        private static readonly string[] Live = { "creationdate", "getlastmodified", "displayname", "resourcetype", "getcontentlength", "getcontenttype", "supportedlock", "lockdiscovery" };

        internal PropfindMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            if (item == null) { HttpResponse.StatusCode = 404; return; }

            // null asks for every property (allprop or an empty body).
            List<Property> wanted = null;
            bool namesOnly = false;
            string body = new StreamReader(request.InputStream).ReadToEnd();
            if (body.Trim().Length > 0)
            {
                var doc = new XmlDocument();
                try { doc.LoadXml(body); } catch (XmlException) { HttpResponse.StatusCode = 400; return; }
                var ns = new XmlNamespaceManager(doc.NameTable);
                ns.AddNamespace("d", DavXml.Dav);
                namesOnly = doc.SelectSingleNode("/d:propfind/d:propname", ns) != null;
                XmlNode prop = doc.SelectSingleNode("/d:propfind/d:prop", ns);
                if (prop != null)
                {
                    wanted = new List<Property>();
                    foreach (XmlNode n in prop.ChildNodes)
                        if (n.NodeType == XmlNodeType.Element) wanted.Add(new Property(n.LocalName, n.NamespaceURI, null));
                }
            }

            var items = new List<IHierarchyItem> { item };
            var folder = item as IFolder;
            if (folder != null && request.Depth != "0") items.AddRange(folder.Children);

            using (var xml = new DavXml(HttpResponse, 207))
            {
                xml.Writer.WriteStartElement("multistatus", DavXml.Dav);
                foreach (IHierarchyItem i in items) WriteItem(xml, i, wanted, namesOnly);
                xml.Writer.WriteEndElement();
            }
        }

        private void WriteItem(DavXml xml, IHierarchyItem item, List<Property> wanted, bool namesOnly)
        {
            var found = new List<Property>();
            var missing = new List<Property>();
            foreach (string name in Live)
            {
                if (wanted != null && !wanted.Exists(p => p.Name == name && p.Namespace == DavXml.Dav)) continue;
                string value;
                if (LiveValue(item, name, out value)) found.Add(new Property(name, DavXml.Dav, namesOnly ? null : value));
            }

            Property[] stored = null;
            if (wanted != null)
            {
                var asked = wanted.FindAll(p => !(p.Namespace == DavXml.Dav && System.Array.IndexOf(Live, p.Name) >= 0));
                stored = asked.ConvertAll(p => new Property(p.Name, p.Namespace, null)).ToArray();
                item.GetProperties(ref stored);
                foreach (Property p in stored ?? new Property[0])
                    if (p == null) continue;
                    else if (p.Value == null) missing.Add(p);
                    else found.Add(p);
                foreach (Property p in wanted)
                    if (p.Namespace == DavXml.Dav && System.Array.IndexOf(Live, p.Name) >= 0 && !found.Exists(f => f.Name == p.Name && f.Namespace == p.Namespace)) missing.Add(p);
            }
            else
            {
                if (namesOnly) item.GetPropertyNames(ref stored); else item.GetProperties(ref stored);
                foreach (Property p in stored ?? new Property[0])
                    if (p != null) found.Add(namesOnly ? new Property(p.Name, p.Namespace, null) : p);
            }

            xml.Writer.WriteStartElement("response", DavXml.Dav);
            xml.Writer.WriteElementString("href", DavXml.Dav, Engine.Href(item));
            PropStat(xml, item, found, new OkResponse(), namesOnly);
            if (missing.Count > 0) PropStat(xml, item, missing, new NotFound(), true);
            xml.Writer.WriteEndElement();
        }

        private void PropStat(DavXml xml, IHierarchyItem item, List<Property> props, WebDAVResponse status, bool empty)
        {
            xml.Writer.WriteStartElement("propstat", DavXml.Dav);
            xml.Writer.WriteStartElement("prop", DavXml.Dav);
            foreach (Property p in props)
            {
                if (!empty && p.Namespace == DavXml.Dav && p.Name == "resourcetype" && item is IFolder)
                {
                    xml.Writer.WriteStartElement("resourcetype", DavXml.Dav); xml.Writer.WriteElementString("collection", DavXml.Dav, ""); xml.Writer.WriteEndElement();
                }
                else if (!empty && p.Namespace == DavXml.Dav && p.Name == "lockdiscovery")
                {
                    xml.Writer.WriteStartElement("lockdiscovery", DavXml.Dav);
                    foreach (LockInfo l in ((ILock)item).ActiveLocks) xml.ActiveLock(l, Engine.Href(item));
                    xml.Writer.WriteEndElement();
                }
                else if (!empty && p.Namespace == DavXml.Dav && p.Name == "supportedlock")
                {
                    xml.Writer.WriteStartElement("supportedlock", DavXml.Dav);
                    foreach (string scope in new[] { "exclusive", "shared" })
                    {
                        xml.Writer.WriteStartElement("lockentry", DavXml.Dav);
                        xml.Writer.WriteStartElement("lockscope", DavXml.Dav); xml.Writer.WriteElementString(scope, DavXml.Dav, ""); xml.Writer.WriteEndElement();
                        xml.Writer.WriteStartElement("locktype", DavXml.Dav); xml.Writer.WriteElementString("write", DavXml.Dav, ""); xml.Writer.WriteEndElement();
                        xml.Writer.WriteEndElement();
                    }
                    xml.Writer.WriteEndElement();
                }
                else xml.Prop(p.Name, p.Namespace, empty ? null : p.Value);
            }
            xml.Writer.WriteEndElement();
            xml.Status(status);
            xml.Writer.WriteEndElement();
        }

        private static bool LiveValue(IHierarchyItem item, string name, out string value)
        {
            var resource = item as IResource;
            value = "";
            switch (name)
            {
                case "creationdate": value = item.Created.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture); return true;
                case "getlastmodified": value = item.Modified.ToUniversalTime().ToString("R", CultureInfo.InvariantCulture); return true;
                case "displayname": value = item.Name; return true;
                case "resourcetype": return true;
                case "getcontentlength": if (resource == null) return false; value = resource.ContentLength.ToString(CultureInfo.InvariantCulture); return true;
                case "getcontenttype": if (resource == null) return false; value = resource.ContentType; return true;
                default: return item is ILock;
            }
        }

        private sealed class NotFound : WebDAVResponse
        {
            internal NotFound() : base(404, "Not Found") { }
        }
    }
}
