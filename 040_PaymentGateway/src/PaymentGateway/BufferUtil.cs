using System;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Byte, string and encoding helpers shared by the engine. Text is turned into bytes and back
  /// with the engine's default encoding (GetDefaultEncoding(), UTF-8) unless an encoding name is given.
  /// </summary>
  internal static partial class BufferUtil {
    private static readonly Encoding DefaultEncoding = new UTF8Encoding(false);

    /// <summary>The engine's default text encoding.</summary>
    public static Encoding GetDefaultEncoding() {
      return DefaultEncoding;
    }

    /// <summary>A copy of data (null stays null).</summary>
    public static byte[] CloneOrNull(byte[] data) {
      return data == null ? null : (byte[])data.Clone();
    }

    /// <summary>The value, or "" for null.</summary>
    public static string NullToEmpty(string value) {
      return value ?? "";
    }

    /// <summary>length bytes from offset to text in the default encoding.</summary>
    public static string GetStringRange(byte[] data, int offset, int length) {
      return DefaultEncoding.GetString(data, offset, length);
    }

    /// <summary>length bytes from offset to text in the named encoding.</summary>
    public static string DecodeRange(byte[] data, int offset, int length, string encodingName) {
      return Encoding.GetEncoding(encodingName).GetString(data, offset, length);
    }

    /// <summary>Encodes text in the given scheme: 1 is Base64 of its default-encoded bytes.</summary>
    public static string EncodeText(int scheme, string text) {
      if (scheme == 1) return System.Convert.ToBase64String(ToBytes(text));
      throw new CodedException(101, "Unsupported encoding: " + scheme);
    }
  }
}
