using System;

namespace PaymentGateway {
  internal static partial class BufferUtil {
    /// <summary>Protocol text to bytes, one byte per character (ISO-8859-1).</summary>
    public static byte[] ToLatin1Bytes(string text) {
      return System.Text.Encoding.GetEncoding(28591).GetBytes(text ?? "");
    }

    /// <summary>Bytes encoded in the given scheme, as text bytes: 1 is Base64.</summary>
    public static byte[] EncodeBytes(int scheme, byte[] data) {
      if (scheme == 1) return System.Text.Encoding.ASCII.GetBytes(System.Convert.ToBase64String(data));
      return Transform(scheme, data);
    }

    /// <summary>Text encoded for a URL or form body in the given scheme: 3 is form encoding
    /// (UTF-8, spaces as '+').</summary>
    public static string EncodeForUrl(int scheme, string text) {
      if (scheme == 3) return System.Web.HttpUtility.UrlEncode(text ?? "", GetDefaultEncoding());
      throw new CodedException(101, "Unsupported encoding: " + scheme);
    }
  }
}
