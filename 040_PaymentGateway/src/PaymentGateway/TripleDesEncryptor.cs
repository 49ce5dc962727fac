/*
 * Encrypts one buffer in a single call with Triple DES in CBC mode and PKCS#7 padding.
 */
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>Triple DES in CBC mode with PKCS#7 padding.</summary>
  internal static class TripleDesEncryptor {
    public static byte[] Encrypt(byte[] data, byte[] key, byte[] iv) {
      using (TripleDES des = TripleDES.Create()) {
        des.Mode = CipherMode.CBC;
        des.Padding = PaddingMode.PKCS7;
        // Padding always adds 1 to 8 bytes, so 16 bytes in give 24 out.
        using (ICryptoTransform transform = des.CreateEncryptor(key, iv)) return transform.TransformFinalBlock(data, 0, data.Length);
      }
    }
  }
}
