using System.Text;

namespace PaymentGateway {
  internal sealed partial class TextBuffer {
    /// <summary>Sets the text from bytes (UTF-8, as GetBytes writes them).</summary>
    public void SetUtf8Bytes(byte[] data) {
      Set(data == null ? "" : Encoding.UTF8.GetString(data));
    }

    /// <summary>The text from start to the end.</summary>
    public string Substring(int start) {
      return builder.ToString(start, builder.Length - start);
    }

    /// <summary>The character at index.</summary>
    public char CharAt(int index) { return builder[index]; }
    public int IndexOf(char value) { return builder.ToString().IndexOf(value); }
    public int IndexOf(char value, int start) { return builder.ToString().IndexOf(value, start); }
    /// <summary>Whether the text equals value (ordinal).</summary>
    public bool EqualsText(string value) { return string.CompareOrdinal(builder.ToString(), value) == 0; }
    public void MakeUpper() { Set(builder.ToString().ToUpperInvariant()); }
    /// <summary>Removes every occurrence of value.</summary>
    public void RemoveChar(char value) { builder.Replace(value.ToString(), ""); }
  }
}
