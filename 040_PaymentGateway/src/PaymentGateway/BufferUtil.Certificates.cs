using System;
using System.Text;

namespace PaymentGateway {
  /// <summary>Byte and text helpers the certificate and key code calls.</summary>
  internal static partial class BufferUtil {
    /// <summary>A copy of data; null gives an empty array.</summary>
    public static byte[] Copy(byte[] data) {
      return data == null ? new byte[0] : (byte[])data.Clone();
    }

    /// <summary>A copy of length bytes of data from offset.</summary>
    public static byte[] CopyRange(byte[] data, int offset, int length) {
      byte[] result = new byte[length];
      Array.Copy(data, offset, result, 0, length);
      return result;
    }

    /// <summary>The first count bytes of data (all of it when shorter).</summary>
    public static byte[] Take(int count, byte[] data) {
      return CopyRange(data, 0, Math.Min(count, data.Length));
    }

    /// <summary>Text to bytes in the default encoding.</summary>
    public static byte[] ToBytes(string text) {
      return DefaultEncoding.GetBytes(text ?? "");
    }

    public static byte[] ToUtf8Bytes(string text) {
      return Encoding.UTF8.GetBytes(text ?? "");
    }

    /// <summary>Text to bytes in the named encoding.</summary>
    public static byte[] GetEncodedBytes(string text, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetBytes(text ?? "");
    }

    /// <summary>Password bytes for key derivation: the text in the default encoding.</summary>
    public static byte[] ToPasswordBytes(string text) {
      return ToBytes(text);
    }

    /// <summary>Bytes to text in the default encoding.</summary>
    public static string GetString(byte[] data) {
      return data == null ? "" : DefaultEncoding.GetString(data);
    }

    /// <summary>Bytes to text in the named encoding.</summary>
    public static string Decode(byte[] data, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetString(data);
    }

    public static string ToAsciiString(byte[] data) {
      return data == null ? "" : Encoding.ASCII.GetString(data);
    }

    /// <summary>Whether the text is null or empty.</summary>
    public static bool IsEmpty(string text) {
      return string.IsNullOrEmpty(text);
    }

    /// <summary>Whether the two strings are equal, ignoring case.</summary>
    public static bool EqualsIgnoreCase(string first, string second) {
      return string.Equals(first, second, StringComparison.OrdinalIgnoreCase);
    }

    public static int ParseInt(string text) {
      return int.Parse(text.Trim(), System.Globalization.CultureInfo.InvariantCulture);
    }

    /// <summary>The text from start up to (not including) end.</summary>
    public static string Substring(string text, int start, int end) {
      return text.Substring(start, end - start);
    }

    /// <summary>The text from start to its end.</summary>
    public static string SubstringFrom(string text, int start) {
      return text.Substring(start);
    }

    /// <summary>The text cut at each separator; with trim, each part loses surrounding spaces.</summary>
    public static string[] Split(string text, string separator, bool trim = false) {
      string[] parts = (text ?? "").Split(new string[] { separator }, StringSplitOptions.None);
      if (trim) {
        for (int index = 0; index < parts.Length; index++) parts[index] = parts[index].Trim();
      }
      return parts;
    }

    /// <summary>The parts joined with the separator between them.</summary>
    public static string Join(string[] parts, string separator) {
      return string.Join(separator, parts);
    }

    /// <summary>The four bytes of value, most significant first.</summary>
    public static byte[] IntToBytes(int value) {
      return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
    }

    /// <summary>The low length bytes of value, most significant first.</summary>
    public static byte[] FromInt32(int value, int length) {
      byte[] result = new byte[length];
      for (int index = length - 1; index >= 0; index--) {
        result[index] = (byte)value;
        value >>= 8;
      }
      return result;
    }

    /// <summary>length bytes from offset read as a big-endian number.</summary>
    public static int ToInt32(byte[] data, int offset, int length) {
      int result = 0;
      for (int index = 0; index < length; index++) result = result << 8 | data[offset + index];
      return result;
    }

    /// <summary>value in hexadecimal, upper case, padded with zeros to digits.</summary>
    public static string ToHex(long value, int digits) {
      return value.ToString("X" + digits, System.Globalization.CultureInfo.InvariantCulture);
    }

    public static bool ArrayEquals(byte[] first, byte[] second) {
      if (first == null || second == null) return first == second;
      if (first.Length != second.Length) return false;
      for (int index = 0; index < first.Length; index++) {
        if (first[index] != second[index]) return false;
      }
      return true;
    }

    /// <summary>
    /// Whether data is already binary (not text in Base64): key and certificate data may come as
    /// DER or as its Base64 text, and only the text form is decoded (AddSignPrefix).
    /// </summary>
    public static bool HasSignPrefix(byte[] data) {
      if (data.Length == 0) return true;
      foreach (byte b in data) {
        bool text = (b >= 'A' && b <= 'Z') || (b >= 'a' && b <= 'z') || (b >= '0' && b <= '9') || b == '+' || b == '/' || b == '=' || b == '\r' || b == '\n' || b == ' ' || b == '\t';
        if (!text) return true;
      }
      return false;
    }

    /// <summary>data decoded from the given scheme: 1 is Base64 (as EncodeText encodes it).</summary>
    public static byte[] AddSignPrefix(int scheme, byte[] data) {
      if (scheme == 1) return System.Convert.FromBase64String(Encoding.ASCII.GetString(data));
      throw new CodedException(101, "Unsupported encoding: " + scheme);
    }

    public static byte[] FromBase64(string text) {
      return System.Convert.FromBase64String((text ?? "").Trim());
    }

    /// <summary>Bytes written as hexadecimal text (two digits each).</summary>
    public static byte[] FromHex(string text) {
      text = (text ?? "").Trim();
      byte[] result = new byte[text.Length / 2];
      for (int index = 0; index < result.Length; index++) result[index] = System.Convert.ToByte(text.Substring(index * 2, 2), 16);
      return result;
    }

    /// <summary>Text of bytes (the form GetPfxData hands out) back to the bytes.</summary>
    public static byte[] ParseBytes(string text) {
      return ToBytes(text);
    }

    public static byte[] Base64Encode(byte[] data, bool wrap) {
      return Base64Encode(data, 0, data.Length, wrap, 64);
    }

    /// <summary>Base64 of length bytes from offset; with wrap, lines of lineLength characters.</summary>
    public static byte[] Base64Encode(byte[] data, int offset, int length, bool wrap, int lineLength) {
      string text = System.Convert.ToBase64String(data, offset, length);
      if (wrap && lineLength > 0) {
        StringBuilder lines = new StringBuilder();
        for (int index = 0; index < text.Length; index += lineLength) {
          if (index > 0) lines.Append("\r\n");
          lines.Append(text, index, Math.Min(lineLength, text.Length - index));
        }
        text = lines.ToString();
      }
      return Encoding.ASCII.GetBytes(text);
    }

    /// <summary>DER bytes as a PEM block with the given label.</summary>
    public static byte[] ToPem(byte[] der, string label) {
      return ToBytes("-----BEGIN " + label + "-----\r\n" + GetString(Base64Encode(der, 0, der.Length, true, 64)) + "\r\n-----END " + label + "-----\r\n");
    }

    /// <summary>Transform 6 is the MD5 digest, 7 the SHA-1 digest, 8 lower-case hex text.</summary>
    public static byte[] Transform(int kind, byte[] data) {
      return Encode(kind, data, 0, data.Length);
    }

    public static byte[] Encode(int kind, byte[] data, int offset, int length) {
      switch (kind) {
        case 6:
          using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create()) return md5.ComputeHash(data, offset, length);
        case 7:
          using (System.Security.Cryptography.SHA1 sha1 = System.Security.Cryptography.SHA1.Create()) return sha1.ComputeHash(data, offset, length);
        case 8:
          return Encoding.ASCII.GetBytes(BitConverter.ToString(data, offset, length).Replace("-", "").ToLowerInvariant());
        default:
          throw new CodedException(101, "Unsupported encoding: " + kind);
      }
    }

    /// <summary>Hexadecimal text bytes (as Encode 8 gives them) as a string.</summary>
    public static string ToHexText(byte[] data) {
      return ToAsciiString(data);
    }

    private static int lastId = Environment.TickCount;

    /// <summary>A new number for generated names and serial numbers.</summary>
    public static int NewId() {
      return System.Threading.Interlocked.Increment(ref lastId) & int.MaxValue;
    }
  }
}
