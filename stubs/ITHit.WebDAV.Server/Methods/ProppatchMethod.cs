// Stands in for ITHit's PROPPATCH handler (WebDAV server engine): sets and removes stored properties and reports each one.
using System.Collections.Generic;
using System.IO;
using System.Xml;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class ProppatchMethod : MethodBase
    {
        internal ProppatchMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            if (item == null) { HttpResponse.StatusCode = 404; return; }
            var doc = new XmlDocument();
            try { doc.LoadXml(new StreamReader(request.InputStream).ReadToEnd()); }
            catch (XmlException) { HttpResponse.StatusCode = 400; return; }
            var ns = new XmlNamespaceManager(doc.NameTable);
            ns.AddNamespace("d", DavXml.Dav);
            var set = new List<Property>();
            var remove = new List<Property>();
            foreach (XmlNode n in doc.SelectNodes("/d:propertyupdate/d:set/d:prop/*", ns)) set.Add(new Property(n.LocalName, n.NamespaceURI, n.InnerXml));
            foreach (XmlNode n in doc.SelectNodes("/d:propertyupdate/d:remove/d:prop/*", ns)) remove.Add(new Property(n.LocalName, n.NamespaceURI, null));

            WebDAVResponse result = item.UpdateProperties(set.ToArray(), remove.ToArray());
            var multi = result as MultipropResponse;
            if (multi == null) { Answer(result); return; }
            using (var xml = new DavXml(HttpResponse, 207))
            {
                xml.Writer.WriteStartElement("multistatus", DavXml.Dav);
                xml.Writer.WriteStartElement("response", DavXml.Dav);
                xml.Writer.WriteElementString("href", DavXml.Dav, Engine.Href(item));
                foreach (PropResponse p in multi.Responses)
                {
                    xml.Writer.WriteStartElement("propstat", DavXml.Dav);
                    xml.Writer.WriteStartElement("prop", DavXml.Dav);
                    xml.Prop(p.Property.Name, p.Property.Namespace, null);
                    xml.Writer.WriteEndElement();
                    xml.Status(p.Response);
                    xml.Writer.WriteEndElement();
                }
                xml.Writer.WriteEndElement();
                xml.Writer.WriteEndElement();
            }
        }
    }
}
