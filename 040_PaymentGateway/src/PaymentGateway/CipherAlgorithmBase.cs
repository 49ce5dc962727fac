using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Base of the engine's own symmetric ciphers: keys are checked against the legal sizes when
  /// set (SetKey), and j sets the IV.
  /// </summary>
  internal abstract class CipherAlgorithmBase : SymmetricAlgorithm {
    public virtual void SetKey(byte[] key) {
      if (!ValidKeySize(key.Length * 8)) throw new CryptographicException("Specified key is not a valid size for this algorithm.");
      KeyValue = (byte[])key.Clone();
      KeySizeValue = key.Length * 8;
    }

    public override byte[] Key {
      get {
        if (KeyValue == null) GenerateKey();
        return (byte[])KeyValue.Clone();
      }
      set {
        SetKey(value);
      }
    }

    /// <summary>Sets the IV.</summary>
    public void SetIV(byte[] iv) {
      IVValue = (byte[])iv.Clone();
    }
  }
}
