using System;

namespace PaymentGateway {
  /// <summary>
  /// An element or attribute name as MarkupParser resolved it: prefix (adz), local name (S),
  /// namespace URI (R) and the raw name. XPathNode matches XPath steps against it with i().
  /// </summary>
  internal sealed class NameFilter {
    internal string adz = "";
    internal string S = "";
    internal string R = "";
    private string raw = "";

    public NameFilter() {
    }

    /// <summary>A name read without namespace processing: the raw name is the local name.</summary>
    public NameFilter(string rawName) {
      raw = rawName ?? "";
      S = raw;
    }

    public NameFilter(string prefix, string localName, string uri, string rawName) {
      adz = prefix ?? "";
      S = localName ?? "";
      R = uri ?? "";
      raw = rawName ?? "";
    }

    /// <summary>
    /// The name as written, prefix included (node names and paths; Level3 reads its "_1:Color"
    /// field tags back through it).
    /// </summary>
    internal string U {
      get { return raw; }
    }

    /// <summary>
    /// Whether an XPath step names this node: the raw name, the local name, or the namespace URI
    /// (ending in "/") followed by the local name, the form XPathNode.SelectNode gives prefixed steps.
    /// </summary>
    public bool i(string name) {
      if (name.Equals(raw) || name.Equals(S)) {
        return true;
      }
      if (R.Length == 0) {
        return false;
      }
      return name.Equals((R.EndsWith("/") ? R : R + "/") + S);
    }
  }
}
