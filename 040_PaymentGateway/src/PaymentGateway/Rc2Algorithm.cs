/*
 * Each transform comes from a fresh provider that takes this object's mode and padding; generated
 * keys and IVs are random bytes sized from the current key and block sizes.
 */
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>The RC2 block cipher; the transforms come from the platform's implementation.</summary>
  internal sealed class Rc2Algorithm : RC2 {
    private ICryptoTransform Create(byte[] key, byte[] iv, bool encrypt) {
      using (RC2CryptoServiceProvider rc2 = new RC2CryptoServiceProvider()) {
        rc2.Mode = ModeValue;
        rc2.Padding = PaddingValue;
        // Both sizes follow the key passed in, not KeySizeValue: a 16-byte key gives 128 bits for
        // each.
        rc2.KeySize = key.Length * 8;
        rc2.EffectiveKeySize = key.Length * 8;
        return encrypt ? rc2.CreateEncryptor(key, iv) : rc2.CreateDecryptor(key, iv);
      }
    }

    public override ICryptoTransform CreateEncryptor(byte[] rgbKey, byte[] rgbIV) {
      return Create(rgbKey, rgbIV, true);
    }

    public override ICryptoTransform CreateDecryptor(byte[] rgbKey, byte[] rgbIV) {
      return Create(rgbKey, rgbIV, false);
    }

    public override void GenerateKey() {
      KeyValue = AlgorithmHelper.CreateRandomBytes(KeySizeValue / 8);
    }

    public override void GenerateIV() {
      // RC2's 64-bit block gives an 8-byte IV.
      IVValue = AlgorithmHelper.CreateRandomBytes(BlockSizeValue / 8);
    }
  }
}
