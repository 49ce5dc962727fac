// Stands in for Chilkat's Xml: one element of an XML document, read and built through System.Xml.
using System.Xml;

namespace Chilkat
{
    public class Xml
    {
        private XmlElement _element;

        public Xml() { LoadXml("<root/>"); }

        private Xml(XmlElement element) { _element = element; }

        public string Tag
        {
            get { return _element.Name; }
            set
            {
                // A renamed element is a new element with the same attributes and children.
                var renamed = _element.OwnerDocument.CreateElement(value);
                foreach (XmlAttribute a in _element.Attributes) renamed.SetAttribute(a.Name, a.Value);
                while (_element.HasChildNodes) renamed.AppendChild(_element.FirstChild);
                if (_element.ParentNode != null) _element.ParentNode.ReplaceChild(renamed, _element);
                _element = renamed;
            }
        }
        public string Content
        {
            get { return _element.InnerText; }
            set
            {
                _element.InnerText = "";
                if (_cdata) _element.AppendChild(_element.OwnerDocument.CreateCDataSection(value ?? ""));
                else _element.InnerText = value ?? "";
            }
        }

        private bool _cdata;
        /// <summary>When set, the element's text is written as a CDATA section.</summary>
        public bool Cdata
        {
            get { return _cdata; }
            set { var text = _element.InnerText; _cdata = value; Content = text; }
        }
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

        public bool LoadXmlFile(string path)
        {
            try { return LoadXml(System.IO.File.ReadAllText(path)); }
            catch (System.IO.IOException ex) { LastErrorText = ex.Message; return false; }
        }

        /// <summary>Writes the whole document this element belongs to.</summary>
        public bool SaveXml(string path)
        {
            try { System.IO.File.WriteAllText(path, _element.OwnerDocument.DocumentElement.OuterXml); return true; }
            catch (System.IO.IOException ex) { LastErrorText = ex.Message; return false; }
        }

        public Xml GetChildWithTag(string tag) { return FindChild(tag); }

        /// <summary>Appends a copy of tree (and its children) as the last child.</summary>
        public bool AddChildTree(Xml tree)
        {
            _element.AppendChild(_element.OwnerDocument.ImportNode(tree._element, true));
            return true;
        }

        /// <summary>Reorders the children with the tag by the attribute's text (ordinal), others stay in front.</summary>
        public void SortRecordsByAttribute(string tag, string attrName, bool ascending)
        {
            var records = new System.Collections.Generic.List<XmlElement>();
            foreach (XmlNode n in _element.SelectNodes(tag)) records.Add((XmlElement)n);
            records.Sort((a, b) => (ascending ? 1 : -1) * string.CompareOrdinal(a.GetAttribute(attrName), b.GetAttribute(attrName)));
            foreach (var r in records) _element.AppendChild(r);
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

        /// <summary>The text of the first child with the tag, or null when there is none.</summary>
        public string GetChildContent(string tag)
        {
            var child = FindChild(tag);
            return child == null ? null : child.Content;
        }

        public string GetXml() { return _element.OuterXml; }
    }
}
