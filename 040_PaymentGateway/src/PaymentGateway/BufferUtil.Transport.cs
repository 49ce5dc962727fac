using System;

namespace PaymentGateway {
  internal static partial class BufferUtil {
    /// <summary>Whether the text is null or empty.</summary>
    public static bool nJ(string text) {
      return string.IsNullOrEmpty(text);
    }

    /// <summary>Bytes to text in the default encoding.</summary>
    public static string E(byte[] data) {
      return nn(data);
    }

    /// <summary>count bytes from offset to text in the default encoding.</summary>
    public static string J(byte[] data, int offset, int count) {
      return Y(data, offset, count);
    }

    /// <summary>Protocol text to bytes, one byte per character (ISO-8859-1).</summary>
    public static byte[] nF(string text) {
      return System.Text.Encoding.GetEncoding(28591).GetBytes(text ?? "");
    }

    /// <summary>The four bytes of value, most significant first.</summary>
    public static byte[] nV(int value) {
      return G(value);
    }

    /// <summary>Bytes encoded in the given scheme, as text bytes: 1 is Base64.</summary>
    public static byte[] r(int scheme, byte[] data) {
      if (scheme == 1) return System.Text.Encoding.ASCII.GetBytes(System.Convert.ToBase64String(data));
      return Transform(scheme, data);
    }

    /// <summary>Text encoded for a URL or form body in the given scheme: 3 is form encoding
    /// (UTF-8, spaces as '+').</summary>
    public static string F(int scheme, string text) {
      if (scheme == 3) return System.Web.HttpUtility.UrlEncode(text ?? "", E());
      throw new CodedException(101, "Unsupported encoding: " + scheme);
    }

    /// <summary>DER bytes as PEM text bytes with the given label (SecureChannel's server certificate).</summary>
    public static byte[] V(byte[] der, string label) {
      return ToPem(der, label);
    }
  }
}
