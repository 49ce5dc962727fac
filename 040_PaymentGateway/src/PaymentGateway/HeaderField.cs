using System;

namespace PaymentGateway {
  /// <summary>One header line (name and value) of an HTTP or MIME header block.</summary>
  internal sealed class HeaderField {
    private string name;
    private string value;

    public HeaderField(string name, string value) {
      this.name = name ?? "";
      this.value = value ?? "";
    }

    /// <summary>The header name.</summary>
    public string GetName() {
      return name;
    }

    /// <summary>The header value.</summary>
    public string GetValue() {
      return value;
    }

    public void SetValue(string newValue) {
      value = newValue ?? "";
    }

    /// <summary>Adds a folded continuation line to the value.</summary>
    public void AppendValue(string more) {
      value = value.Length == 0 ? more : value + " " + more;
    }

    /// <summary>Whether the header has this name (header names ignore case).</summary>
    public bool IsNamed(string other) {
      return string.Equals(name, other, StringComparison.OrdinalIgnoreCase);
    }
  }
}
