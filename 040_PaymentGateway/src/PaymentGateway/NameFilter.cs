using System;

namespace PaymentGateway {
  /// <summary>
  /// An element or attribute name as MarkupParser resolved it: prefix (prefix), local name (localName),
  /// namespace URI (namespaceUri) and the raw name. XPathNode matches XPath steps against it with Matches().
  /// </summary>
  internal sealed class NameFilter {
    internal string prefix = "";
    internal string localName = "";
    internal string namespaceUri = "";
    private string raw = "";

    public NameFilter() {
    }

    /// <summary>A name read without namespace processing: the raw name is the local name.</summary>
    public NameFilter(string rawName) {
      raw = rawName ?? "";
      localName = raw;
    }

    public NameFilter(string prefix, string localName, string uri, string rawName) {
      this.prefix = prefix ?? "";
      this.localName = localName ?? "";
      namespaceUri = uri ?? "";
      raw = rawName ?? "";
    }

    /// <summary>
    /// The name as written, prefix included (node names and paths; Level3 reads its "_1:Color"
    /// field tags back through it).
    /// </summary>
    internal string RawName {
      get { return raw; }
    }

    /// <summary>
    /// Whether an XPath step names this node: the raw name, the local name, or the namespace URI
    /// (ending in "/") followed by the local name, the form XPathNode.SelectNode gives prefixed steps.
    /// </summary>
    public bool Matches(string name) {
      if (name.Equals(raw) || name.Equals(localName)) {
        return true;
      }
      if (namespaceUri.Length == 0) {
        return false;
      }
      return name.Equals((namespaceUri.EndsWith("/") ? namespaceUri : namespaceUri + "/") + localName);
    }
  }
}
