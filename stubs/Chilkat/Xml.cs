// Stands in for Chilkat's Xml: one element of an XML document, read and built through System.Xml.
using System.Xml;

namespace Chilkat
{
    public class Xml
    {
        private XmlElement _element;

        public Xml() { LoadXml("<root/>"); }

        private Xml(XmlElement element) { _element = element; }

        public string Tag { get { return _element.Name; } }
        public string Content { get { return _element.InnerText; } set { _element.InnerText = value ?? ""; } }
        public int NumChildren { get { return _element.SelectNodes("*").Count; } }
        public string LastErrorText { get; private set; } = "";

        public bool LoadXml(string xml)
        {
            var doc = new XmlDocument();
            try { doc.LoadXml(xml ?? ""); }
            catch (XmlException ex) { LastErrorText = ex.Message; return false; }
            _element = doc.DocumentElement;
            return true;
        }

        public bool AddAttribute(string name, string value)
        {
            _element.SetAttribute(name, value ?? "");
            return true;
        }

        public string GetAttrValue(string name) { return _element.HasAttribute(name) ? _element.GetAttribute(name) : null; }

        /// <summary>Appends a child element with the text content and returns nothing, as NewChild2 does.</summary>
        public void NewChild2(string tag, string content) { NewChild(tag, content); }

        public Xml NewChild(string tag, string content)
        {
            var child = _element.OwnerDocument.CreateElement(tag);
            child.InnerText = content ?? "";
            _element.AppendChild(child);
            return new Xml(child);
        }

        public Xml GetChild(int index)
        {
            var nodes = _element.SelectNodes("*");
            return index >= 0 && index < nodes.Count ? new Xml((XmlElement)nodes[index]) : null;
        }

        public Xml FindChild(string tag)
        {
            var node = _element.SelectSingleNode(tag) as XmlElement;
            return node == null ? null : new Xml(node);
        }

        public string GetXml() { return _element.OuterXml; }
    }
}
