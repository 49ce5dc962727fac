using System;
using System.Globalization;

namespace PaymentGateway {
  internal static partial class BufferUtil {
    /// <summary>The buffer's text from start up to (not including) end.</summary>
    public static string BufferSubstring(TextBuffer2 buffer, int start, int end) {
      return buffer.Substring(start, end - start);
    }

    /// <summary>The buffer's text from start to its end.</summary>
    public static string BufferSubstringFrom(TextBuffer2 buffer, int start) {
      return buffer.Substring(start, buffer.GetLength() - start);
    }

    /// <summary>The character at index.</summary>
    public static char BufferCharAt(TextBuffer2 buffer, int index) {
      return buffer.CharAt(index);
    }

    /// <summary>Parses hexadecimal digits (a numeric character reference such as &amp;#x41;).</summary>
    public static int ParseHexInt(string hex) {
      return int.Parse(hex.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
    }

    /// <summary>
    /// Decodes the character references of markup text (&amp;lt; &amp;gt; &amp;amp; &amp;quot;
    /// &amp;#NN;): gateway replies wrap escaped XML in a string element, and element text is
    /// read back through it.
    /// </summary>
    public static string Convert(int mode, string text) {
      return System.Net.WebUtility.HtmlDecode(text);
    }
  }
}
