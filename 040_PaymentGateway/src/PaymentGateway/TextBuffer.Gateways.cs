using System.Text;

namespace PaymentGateway {
  internal sealed partial class TextBuffer {
    /// <summary>Sets the text from bytes (UTF-8, as GetBytes writes them).</summary>
    public void H(byte[] data) {
      w(data == null ? "" : Encoding.UTF8.GetString(data));
    }

    /// <summary>The text from start to the end.</summary>
    public string Substring(int start) {
      return tX(start);
    }

    /// <summary>The index of value at or after start, or -1.</summary>
    public int E(string value, int start) {
      return IndexOf(value, start);
    }

    /// <summary>Trims white space from both ends.</summary>
    public void G() {
      J();
    }

    // The readable names GatewayClient uses. Text/GetContent and SubstringFrom/Middle are one thing
    // each under the two names first-commit callers use (GatewayClient.SoapCalls Text, GetContent, Middle;
    // GatewayClient.Transactions SubstringFrom).
    public string Text() { return N(); }
    public string GetContent() { return N(); }
    public char CharAt(int index) { return ti(index); }
    public int IndexOf(char value) { return tE(value); }
    public int IndexOf(char value, int start) { return R(value, start); }
    public bool EqualsText(string value) { return d(value); }
    public void MakeUpper() { Y(); }
    public TextBuffer AppendNumber(int value) { return p(value); }
    public void RemoveChar(char value) { tp(value); }
    public void RemoveFirst(int count) { s(count); }
    public void SubstringFrom(int start) { s(start); }
    public void Middle(int start) { s(start); }
    public void Mid(int start, int end) { a(start, end); }
  }
}
