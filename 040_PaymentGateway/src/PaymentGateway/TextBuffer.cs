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
    public string N() {
      return builder.ToString();
    }

    public string M() {
      return builder.ToString();
    }

    public string GetText() {
      return builder.ToString();
    }

    public byte[] GetBytes() {
      return Encoding.UTF8.GetBytes(builder.ToString());
    }

    public int F() {
      return builder.Length;
    }

    public int GetLength() {
      return builder.Length;
    }

    /// <summary>The character at index.</summary>
    public char ti(int index) {
      return builder[index];
    }

    /// <summary>The text from index to the end.</summary>
    public string tX(int index) {
      return builder.ToString(index, builder.Length - index);
    }

    public string Substring(int start, int length) {
      return builder.ToString(start, length);
    }

    /// <summary>The text as an integer; 0 when it is not a number.</summary>
    public int W() {
      int value;
      return int.TryParse(builder.ToString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : 0;
    }

    // --- comparing and searching ---

    /// <summary>Whether the text equals value (ordinal).</summary>
    public bool K(string value) {
      return string.CompareOrdinal(builder.ToString(), value) == 0;
    }

    public bool d(string value) {
      return string.CompareOrdinal(builder.ToString(), value) == 0;
    }

    public bool G(string prefix) {
      return builder.ToString().StartsWith(prefix, StringComparison.Ordinal);
    }

    public bool N(string suffix) {
      return builder.ToString().EndsWith(suffix, StringComparison.Ordinal);
    }

    public bool EndsWith(string suffix) {
      return N(suffix);
    }

    public bool tv(string value) {
      return builder.ToString().IndexOf(value, StringComparison.Ordinal) >= 0;
    }

    public int z(string value) {
      return builder.ToString().IndexOf(value, StringComparison.Ordinal);
    }

    public int IndexOf(string value) {
      return z(value);
    }

    public int IndexOf(string value, int start) {
      return builder.ToString().IndexOf(value, start, StringComparison.Ordinal);
    }

    public int tt(string value) {
      return builder.ToString().LastIndexOf(value, StringComparison.Ordinal);
    }

    public int tE(char value) {
      return builder.ToString().IndexOf(value);
    }

    public int R(char value, int start) {
      return builder.ToString().IndexOf(value, start);
    }

    // --- setting ---

    /// <summary>Replaces the text; returns 0.</summary>
    public int w(string text) {
      builder.Length = 0;
      builder.Append(text);
      return 0;
    }

    public void Set(string text) {
      w(text);
    }

    public void SetText(string text) {
      w(text);
    }

    /// <summary>Replaces the text with a number.</summary>
    public void u(long value) {
      w(value.ToString(CultureInfo.InvariantCulture));
    }

    public void s() {
      builder.Length = 0;
    }

    public void Clear() {
      builder.Length = 0;
    }

    // --- appending ---

    public TextBuffer E(string text) {
      builder.Append(text);
      return this;
    }

    public TextBuffer E(char value) {
      builder.Append(value);
      return this;
    }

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

    public TextBuffer r(char value) {
      builder.Append(value);
      return this;
    }

    public TextBuffer AppendChar(char value) {
      builder.Append(value);
      return this;
    }

    public TextBuffer p(int value) {
      builder.Append(value.ToString(CultureInfo.InvariantCulture));
      return this;
    }

    public TextBuffer p(string text) {
      builder.Append(text);
      return this;
    }

    public TextBuffer AppendInt(int value) {
      return p(value);
    }

    /// <summary>Appends the first count characters of text.</summary>
    public TextBuffer L(string text, int count) {
      builder.Append(text, 0, count);
      return this;
    }

    /// <summary>Appends text escaped for XML content.</summary>
    public TextBuffer tw(string text) {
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
    public TextBuffer tH(string text) {
      if (text != null) builder.Append(System.Web.HttpUtility.UrlEncode(text, Encoding.UTF8));
      return this;
    }

    public TextBuffer tH(int value) {
      return p(value);
    }

    public TextBuffer AppendUrlEncoded(string text) {
      return tH(text);
    }

    public TextBuffer AppendEncoded(string text) {
      return tH(text);
    }

    // --- cutting and changing ---

    /// <summary>Keeps the characters from start up to (not including) end.</summary>
    public void a(int start, int end) {
      string text = builder.ToString(start, end - start);
      w(text);
    }

    public void Slice(int start, int end) {
      a(start, end);
    }

    /// <summary>Drops the first count characters.</summary>
    public void s(int count) {
      builder.Remove(0, Math.Min(count, builder.Length));
    }

    public void tY(int count) {
      s(count);
    }

    public void RemoveStart(int count) {
      s(count);
    }

    /// <summary>Keeps the first length characters.</summary>
    public void tu(int length) {
      if (length < builder.Length) builder.Length = Math.Max(length, 0);
    }

    public void Truncate(int length) {
      tu(length);
    }

    /// <summary>Removes every occurrence of value.</summary>
    public void tp(char value) {
      builder.Replace(value.ToString(), "");
    }

    /// <summary>Replaces every occurrence of oldValue with newValue.</summary>
    public void f(string oldValue, string newValue) {
      builder.Replace(oldValue, newValue);
    }

    public void J() {
      w(builder.ToString().Trim());
    }

    public void K() {
      J();
    }

    public void Trim() {
      J();
    }

    public void Q() {
      w(builder.ToString().ToLowerInvariant());
    }

    public void ToLowerCase() {
      Q();
    }

    public void Y() {
      w(builder.ToString().ToUpperInvariant());
    }
  }
}
