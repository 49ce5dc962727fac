/*
 * Encrypts a whole buffer in one call with RC2 at the given key size and PKCS7 padding. It refuses
 * outright when the FIPS compliance flag is on.
 */
namespace PaymentGateway {
#pragma warning disable 1591

  internal sealed class Rc2Encryptor {
    public static byte[] EncryptRc2(byte[] data, byte[] key, byte[] iv, int keySize)   {
      if (ChannelState.useFipsCompliantApi) {
        throw new System.Security.Cryptography.CryptographicException("Symmetric algorithm \"" + "RC2" + "\" is not supported in FIPS compliance mode.");
      }
      System.Security.Cryptography.ICryptoTransform encryptor = null;
      System.Security.Cryptography.SymmetricAlgorithm algorithm = new Rc2Algorithm();
      ((Rc2Algorithm)algorithm).KeySize = keySize;
      algorithm.Padding = System.Security.Cryptography.PaddingMode.PKCS7;
      encryptor = algorithm.CreateEncryptor(key, iv);
      // With RC2's 8-byte block, a 10-byte input returns 16 bytes, and a 16-byte input gains a
      // full padding block and returns 24.
      return encryptor.TransformFinalBlock(data, 0, data.Length);
    }
  }
  #pragma warning restore 1591
}
