using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// DSA key pair for creating and checking certificate signatures (SHA-1 over the data): a key
  /// of KeySize bits is generated on first use unless one is imported.
  /// </summary>
  internal sealed class DsaProvider : DSA {
    private DSACryptoServiceProvider key;

    public DsaProvider() {
      LegalKeySizesValue = new KeySizes[] { new KeySizes(512, 1024, 64) };
      KeySizeValue = 1024;
    }

    private DSACryptoServiceProvider Key {
      get { return key ?? (key = new DSACryptoServiceProvider(KeySizeValue)); }
    }

    public DSAParameters ExportKey(bool includePrivateParameters) {
      return ExportParameters(includePrivateParameters);
    }

    public void ImportKey(DSAParameters parameters) {
      ImportParameters(parameters);
    }

    public override DSAParameters ExportParameters(bool includePrivateParameters) {
      return Key.ExportParameters(includePrivateParameters);
    }

    public override void ImportParameters(DSAParameters parameters) {
      key = new DSACryptoServiceProvider();
      key.ImportParameters(parameters);
      KeySizeValue = key.KeySize;
    }

    /// <summary>The 40-byte signature (r then s) of the data's SHA-1 digest.</summary>
    public override byte[] CreateSignature(byte[] data) {
      return Key.SignData(data);
    }

    public override bool VerifySignature(byte[] data, byte[] signature) {
      return Key.VerifyData(data, signature);
    }
  }
}
