using System;
using System.Globalization;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The engine's mutable string holder (a StringBuilder with the engine's call names). Indexes
  /// are zero-based; searches return -1 when nothing is found.
  /// </summary>
  internal sealed partial class TextBuffer {
    private readonly StringBuilder builder = new StringBuilder();

    public TextBuffer() {
    }

    public TextBuffer(string text) {
      builder.Append(text);
    }

    public override string ToString() {
      return builder.ToString();
    }

    // --- reading ---

    /// <summary>The whole text.</summary>
    public string GetText() {
      return builder.ToString();
    }

    public byte[] GetBytes() {
      return Encoding.UTF8.GetBytes(builder.ToString());
    }

    public int GetLength() {
      return builder.Length;
    }

    public string Substring(int start, int length) {
      return builder.ToString(start, length);
    }

    /// <summary>The text as an integer; 0 when it is not a number.</summary>
    public int ToInt() {
      int value;
      return int.TryParse(builder.ToString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : 0;
    }

    // --- comparing and searching ---

    public bool StartsWith(string prefix) {
      return builder.ToString().StartsWith(prefix, StringComparison.Ordinal);
    }

    public bool EndsWith(string suffix) {
      return builder.ToString().EndsWith(suffix, StringComparison.Ordinal);
    }

    public bool Contains(string value) {
      return builder.ToString().IndexOf(value, StringComparison.Ordinal) >= 0;
    }

    public int IndexOf(string value) {
      return builder.ToString().IndexOf(value, StringComparison.Ordinal);
    }

    /// <summary>The index of value at or after start, or -1.</summary>
    public int IndexOf(string value, int start) {
      return builder.ToString().IndexOf(value, start, StringComparison.Ordinal);
    }

    public int LastIndexOf(string value) {
      return builder.ToString().LastIndexOf(value, StringComparison.Ordinal);
    }

    // --- setting ---

    /// <summary>Replaces the text; returns 0.</summary>
    public int Set(string text) {
      builder.Length = 0;
      builder.Append(text);
      return 0;
    }

    /// <summary>Replaces the text with a number.</summary>
    public void SetNumber(long value) {
      Set(value.ToString(CultureInfo.InvariantCulture));
    }

    public void Clear() {
      builder.Length = 0;
    }

    // --- appending ---

    public TextBuffer Append(string text) {
      builder.Append(text);
      return this;
    }

    public TextBuffer Append(char value) {
      builder.Append(value);
      return this;
    }

    public TextBuffer Append(int value) {
      builder.Append(value.ToString(CultureInfo.InvariantCulture));
      return this;
    }

    public TextBuffer Append(long value) {
      builder.Append(value.ToString(CultureInfo.InvariantCulture));
      return this;
    }

    /// <summary>Appends the first count characters of text.</summary>
    public TextBuffer AppendFirst(string text, int count) {
      builder.Append(text, 0, count);
      return this;
    }

    /// <summary>Appends text escaped for XML content.</summary>
    public TextBuffer AppendXmlEscaped(string text) {
      if (text == null) return this;
      foreach (char c in text) {
        switch (c) {
          case '<': builder.Append("&lt;"); break;
          case '>': builder.Append("&gt;"); break;
          case '&': builder.Append("&amp;"); break;
          case '"': builder.Append("&quot;"); break;
          case '\'': builder.Append("&apos;"); break;
          default: builder.Append(c); break;
        }
      }
      return this;
    }

    /// <summary>Appends text URL-encoded for a form body (UTF-8, space as +).</summary>
    public TextBuffer AppendUrlEncoded(string text) {
      if (text != null) builder.Append(System.Web.HttpUtility.UrlEncode(text, Encoding.UTF8));
      return this;
    }

    // --- cutting and changing ---

    /// <summary>Keeps the characters from start up to (not including) end.</summary>
    public void Slice(int start, int end) {
      string text = builder.ToString(start, end - start);
      Set(text);
    }

    /// <summary>Drops the first count characters.</summary>
    public void RemoveStart(int count) {
      builder.Remove(0, Math.Min(count, builder.Length));
    }

    /// <summary>Keeps the first length characters.</summary>
    public void Truncate(int length) {
      if (length < builder.Length) builder.Length = Math.Max(length, 0);
    }

    /// <summary>Replaces every occurrence of oldValue with newValue.</summary>
    public void Replace(string oldValue, string newValue) {
      builder.Replace(oldValue, newValue);
    }

    /// <summary>Trims white space from both ends.</summary>
    public void Trim() {
      Set(builder.ToString().Trim());
    }

    public void ToLowerCase() {
      Set(builder.ToString().ToLowerInvariant());
    }
  }
}
