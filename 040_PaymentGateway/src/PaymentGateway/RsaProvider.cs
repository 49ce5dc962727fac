using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// RSA key pair for creating and checking certificate signatures: a key of KeySize bits is
  /// generated on first use unless one is imported; Sign/Verify take the data and the digest.
  /// </summary>
  internal sealed class RsaProvider : RSA {
    private RSACryptoServiceProvider key;

    public RsaProvider() {
      LegalKeySizesValue = new KeySizes[] { new KeySizes(384, 16384, 8) };
      KeySizeValue = 1024;
    }

    private RSACryptoServiceProvider Key {
      get { return key ?? (key = new RSACryptoServiceProvider(KeySizeValue)); }
    }

    public override RSAParameters ExportParameters(bool includePrivateParameters) {
      return Key.ExportParameters(includePrivateParameters);
    }

    public override void ImportParameters(RSAParameters parameters) {
      key = new RSACryptoServiceProvider();
      key.ImportParameters(parameters);
      KeySizeValue = key.KeySize;
    }

    public byte[] Sign(byte[] data, HashAlgorithm digest) {
      return Key.SignHash(digest.ComputeHash(data), CryptoConfig.MapNameToOID(((HashDigest)digest).HashName));
    }

    public bool Verify(byte[] data, HashAlgorithm digest, byte[] signature) {
      return Key.VerifyHash(digest.ComputeHash(data), CryptoConfig.MapNameToOID(((HashDigest)digest).HashName), signature);
    }
  }
}
