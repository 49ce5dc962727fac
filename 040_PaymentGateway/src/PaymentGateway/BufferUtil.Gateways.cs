using System;

namespace PaymentGateway {
  internal static partial class BufferUtil {
    /// <summary>The data Base64-encoded, as ASCII bytes.</summary>
    public static byte[] ToBase64Bytes(byte[] data) {
      return System.Text.Encoding.ASCII.GetBytes(System.Convert.ToBase64String(data ?? new byte[0]));
    }
  }
}
