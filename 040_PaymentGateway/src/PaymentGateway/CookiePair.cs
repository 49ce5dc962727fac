using System;

namespace PaymentGateway {
  /// <summary>
  /// One "name=value" parameter of a header value such as a Set-Cookie line or a MIME
  /// Content-Type / Content-Disposition ("text/plain; charset=utf-8"). Quoted values are
  /// unquoted; a parameter without '=' has an empty value.
  /// </summary>
  internal sealed class CookiePair {
    private readonly string name;
    private readonly string value;
    private readonly bool quoted;

    public CookiePair(string name, string value, bool quoted) {
      this.name = name;
      this.value = value;
      this.quoted = quoted;
    }

    /// <summary>Splits text at the ';' characters outside double quotes.</summary>
    public static ObjectList ParseList(string text) {
      ObjectList list = new ObjectList();
      if (text == null) return list;
      int start = 0;
      bool inQuotes = false;
      for (int k = 0; k <= text.Length; k++) {
        if (k < text.Length && text[k] == '"') inQuotes = !inQuotes;
        if (k == text.Length || (text[k] == ';' && !inQuotes)) {
          string item = text.Substring(start, k - start).Trim();
          if (item.Length > 0) list.AddItem(Parse(item));
          start = k + 1;
        }
      }
      return list;
    }

    private static CookiePair Parse(string item) {
      int eq = item.IndexOf('=');
      if (eq < 0) return new CookiePair(item, "", false);
      string value = item.Substring(eq + 1).Trim();
      bool quoted = value.Length >= 2 && value[0] == '"' && value[value.Length - 1] == '"';
      if (quoted) value = value.Substring(1, value.Length - 2);
      return new CookiePair(item.Substring(0, eq).Trim(), value, quoted);
    }

    /// <summary>The value of the first parameter named key, "" if there is none.</summary>
    public static string FindValue(ObjectList list, string key) {
      for (int k = 0; k < list.Size(); k++) {
        CookiePair pair = (CookiePair)list.ItemAt(k);
        if (pair.IsNamed(key)) return pair.value;
      }
      return "";
    }

    /// <summary>Whether a parameter named key is present.</summary>
    public static bool HasKey(ObjectList list, string key) {
      for (int k = 0; k < list.Size(); k++) {
        if (((CookiePair)list.ItemAt(k)).IsNamed(key)) return true;
      }
      return false;
    }

    /// <summary>The parameter name.</summary>
    public string GetName() {
      return name;
    }

    /// <summary>The parameter value.</summary>
    public string GetValue() {
      return value;
    }

    /// <summary>Whether the parameter has this name (ignoring case).</summary>
    public bool IsNamed(string other) {
      return string.Equals(name, other, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>The parameter as written back into a header ("name=value").</summary>
    public override string ToString() {
      if (value.Length == 0 && !quoted) return name;
      return name + "=" + (quoted ? "\"" + value + "\"" : value);
    }
  }
}
