using System;
using System.Text;
using System.Text.RegularExpressions;

namespace PaymentGateway {
  /// <summary>
  /// The header codec of an engine object (ChannelState.headerCodec): turns header bytes into text in the
  /// header charset, decodes RFC 2047 encoded words and folds long header lines.
  /// </summary>
  internal sealed class IDecoder {
    private string charset = "";

    /// <summary>The charset header text is written in; "" means the engine default.</summary>
    public string GetCharset() {
      return charset;
    }

    public void SetCharset(string value) {
      charset = value ?? "";
    }

    private Encoding HeaderEncoding() {
      return charset.Length > 0 ? Encoding.GetEncoding(charset) : BufferUtil.GetDefaultEncoding();
    }

    /// <summary>Decodes header bytes into text.</summary>
    public string DecodeBytes(byte[] data) {
      return HeaderEncoding().GetString(data);
    }

    /// <summary>Replaces each RFC 2047 encoded word (=?charset?B|Q?text?=) with its text.</summary>
    public string DecodeWords(string value) {
      if (value == null || value.IndexOf("=?", StringComparison.Ordinal) < 0) return value;
      // White space between two adjacent encoded words is not part of the text.
      value = Regex.Replace(value, @"(=\?[^?]+\?[BbQq]\?[^?]*\?=)\s+(?==\?[^?]+\?[BbQq]\?[^?]*\?=)", "$1");
      string decoded = Regex.Replace(value, @"=\?([^?]+)\?([BbQq])\?([^?]*)\?=", delegate (Match m) {
        try {
          Encoding encoding = Encoding.GetEncoding(m.Groups[1].Value);
          string text = m.Groups[3].Value;
          if (m.Groups[2].Value.ToUpperInvariant() == "B") return encoding.GetString(Convert.FromBase64String(text));
          byte[] bytes = new byte[text.Length];
          int n = 0;
          for (int k = 0; k < text.Length; k++) {
            if (text[k] == '_') bytes[n++] = 32;
            else if (text[k] == '=' && k + 2 < text.Length) { bytes[n++] = Convert.ToByte(text.Substring(k + 1, 2), 16); k += 2; }
            else bytes[n++] = (byte)text[k];
          }
          return encoding.GetString(bytes, 0, n);
        } catch (Exception) {
          return m.Value;
        }
      });
      return decoded;
    }

    /// <summary>
    /// The header "name" + value, folded at spaces so no line is longer than width where the
    /// text allows it; continuation lines start with a space.
    /// </summary>
    public string FoldHeader(string name, string value, int width) {
      StringBuilder result = new StringBuilder(name);
      int lineLength = name.Length;
      string[] words = (value ?? "").Split(' ');
      for (int k = 0; k < words.Length; k++) {
        string word = words[k];
        if (k > 0) {
          if (lineLength + 1 + word.Length > width && lineLength > 0) {
            result.Append("\r\n ");
            lineLength = 1;
          } else {
            result.Append(' ');
            lineLength++;
          }
        }
        result.Append(word);
        lineLength += word.Length;
      }
      return result.ToString();
    }
  }
}
