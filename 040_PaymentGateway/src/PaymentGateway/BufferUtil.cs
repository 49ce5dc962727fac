using System;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Byte, string and encoding helpers shared by the engine. Text is turned into bytes and back
  /// with the engine's default encoding (E(), UTF-8) unless an encoding name is given.
  /// </summary>
  internal static partial class BufferUtil {
    private static readonly Encoding DefaultEncoding = new UTF8Encoding(false);

    /// <summary>The engine's default text encoding.</summary>
    public static Encoding E() {
      return DefaultEncoding;
    }

    /// <summary>A copy of count bytes of data from offset.</summary>
    public static byte[] E(byte[] data, int offset, int count) {
      byte[] result = new byte[count];
      Array.Copy(data, offset, result, 0, count);
      return result;
    }

    /// <summary>A copy of data (null stays null).</summary>
    public static byte[] Q(byte[] data) {
      return data == null ? null : (byte[])data.Clone();
    }

    /// <summary>The text from start up to (not including) end.</summary>
    public static string V(string text, int start, int end) {
      return text.Substring(start, end - start);
    }

    /// <summary>The text from start to its end.</summary>
    public static string d(string text, int start) {
      return text.Substring(start);
    }

    /// <summary>Whether the two strings are equal, ignoring case.</summary>
    public static bool h(string first, string second) {
      return string.Equals(first, second, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>The value, or "" for null.</summary>
    public static string T(string value) {
      return value ?? "";
    }

    /// <summary>Text to bytes in the default encoding.</summary>
    public static byte[] nw(string text) {
      return DefaultEncoding.GetBytes(text ?? "");
    }

    /// <summary>Bytes to text in the default encoding.</summary>
    public static string nn(byte[] data) {
      return data == null ? "" : DefaultEncoding.GetString(data);
    }

    /// <summary>Bytes to text in the default encoding (as nn).</summary>
    public static string nU(byte[] data) {
      return nn(data);
    }

    /// <summary>length bytes from offset to text in the default encoding.</summary>
    public static string Y(byte[] data, int offset, int length) {
      return DefaultEncoding.GetString(data, offset, length);
    }

    /// <summary>Text to bytes in the named encoding.</summary>
    public static byte[] nE(string text, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetBytes(text ?? "");
    }

    /// <summary>Bytes to text in the named encoding.</summary>
    public static string z(byte[] data, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetString(data);
    }

    /// <summary>length bytes from offset to text in the named encoding.</summary>
    public static string F(byte[] data, int offset, int length, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetString(data, offset, length);
    }

    /// <summary>The four bytes of value, most significant first.</summary>
    public static byte[] G(int value) {
      return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
    }

    /// <summary>Encodes text in the given scheme: 1 is Base64 of its default-encoded bytes.</summary>
    public static string w(int scheme, string text) {
      if (scheme == 1) return System.Convert.ToBase64String(nw(text));
      throw new CodedException(101, "Unsupported encoding: " + scheme);
    }
  }
}
