/*
 * Converts the whole input stream between raw bytes and a MIME transfer encoding. Each codec
 * method drains input through ReadAll, transforms the bytes in memory and writes the result to
 * output in one WriteBytes call. Decoding errors raise CodedException 282. The constructor ignores
 * its arguments and leaves input and output null, so both must be set before a codec method runs.
 */
using System;
using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// The stream side of the codec: input is read and output written, decoding (DecodeQuotedPrintable,
  /// DecodeBase64) or encoding (EncodeQuotedPrintable, EncodeBase64) on the way.
  /// </summary>
  internal partial class LockedState {
    internal StreamBuffer input;
    internal StreamBuffer output;

    public LockedState(object eventSink, object owner) {
    }

    /// <summary>
    /// Reads input in 20000-byte chunks until ReadInto returns zero or less, so the whole body is
    /// held in memory.
    /// </summary>
    private byte[] ReadAll() {
      MemoryStream all = new MemoryStream();
      byte[] chunk = new byte[20000];
      int count;
      while ((count = input.ReadInto(chunk)) > 0) all.Write(chunk, 0, count);
      return all.ToArray();
    }

    /// <summary>Decodes quoted-printable; with ignoreInvalid a bad "=XX" is copied as it is,
    /// otherwise it fails.</summary>
    public void DecodeQuotedPrintable(bool ignoreInvalid) {
      byte[] data = ReadAll();
      MemoryStream output = new MemoryStream();
      for (int k = 0; k < data.Length; k++) {
        if (data[k] != '=') { output.WriteByte(data[k]); continue; }
        // An '=' before LF or CRLF is a soft line break, and both the '=' and the break are
        // dropped.
        if (k + 1 < data.Length && data[k + 1] == '\n') { k += 1; continue; }
        if (k + 2 < data.Length && data[k + 1] == '\r' && data[k + 2] == '\n') { k += 2; continue; }
        // Fewer than two bytes after '=', as in a trailing "=A", counts as invalid.
        int high = k + 2 < data.Length ? HexValue(data[k + 1]) : -1;
        int low = k + 2 < data.Length ? HexValue(data[k + 2]) : -1;
        if (high < 0 || low < 0) {
          if (!ignoreInvalid) throw new CodedException(282, "Invalid quoted-printable encoding.");
          // Only the '=' is copied; the two bytes after it are then handled as ordinary bytes.
          output.WriteByte(data[k]);
          continue;
        }
        // "=3D" gives 3*16+13 = 61, which is '='.
        output.WriteByte((byte)(high * 16 + low));
        k += 2;
      }
      this.output.WriteBytes(output.ToArray());
    }

    private static int HexValue(byte b) {
      if (b >= '0' && b <= '9') return b - '0';
      if (b >= 'A' && b <= 'F') return b - 'A' + 10;
      if (b >= 'a' && b <= 'f') return b - 'a' + 10;
      return -1;
    }

    /// <summary>Decodes Base64 (line breaks and other non-alphabet bytes are skipped).</summary>
    public void DecodeBase64() {
      byte[] data = ReadAll();
      System.Text.StringBuilder text = new System.Text.StringBuilder(data.Length);
      foreach (byte b in data) {
        char c = (char)b;
        // '=' is kept for padding.
        if ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') || c == '+' || c == '/' || c == '=') text.Append(c);
      }
      try {
        output.WriteBytes(Convert.FromBase64String(text.ToString()));
      } catch (FormatException) {
        throw new CodedException(282, "Invalid base64 encoding.");
      }
    }

    /// <summary>Encodes quoted-printable, lines at most 76 characters (soft breaks "=").</summary>
    public void EncodeQuotedPrintable() {
      byte[] data = ReadAll();
      System.Text.StringBuilder text = new System.Text.StringBuilder();
      int lineLength = 0;
      for (int k = 0; k < data.Length; k++) {
        byte b = data[k];
        if (b == '\r' && k + 1 < data.Length && data[k + 1] == '\n') {
          text.Append("\r\n");
          lineLength = 0;
          k++;
          continue;
        }
        // Printable ASCII other than '=' stays literal, and so do space and tab unless they come
        // last or before CR. Everything else, a lone CR or LF included, becomes "=XX".
        string piece = (b >= 33 && b <= 126 && b != '=') || ((b == ' ' || b == '\t') && k + 1 < data.Length && data[k + 1] != '\r')
          ? ((char)b).ToString() : "=" + b.ToString("X2");
        // The limit of 75 leaves room for the soft-break '=', and an "=XX" triplet is never split.
        if (lineLength + piece.Length > 75) {
          text.Append("=\r\n");
          lineLength = 0;
        }
        text.Append(piece);
        lineLength += piece.Length;
      }
      output.WriteBytes(System.Text.Encoding.ASCII.GetBytes(text.ToString()));
    }

    /// <summary>Encodes Base64 with MIME line breaks.</summary>
    public void EncodeBase64() {
      output.WriteBytes(ToBase64Bytes(ReadAll(), false));
    }
  }
}
