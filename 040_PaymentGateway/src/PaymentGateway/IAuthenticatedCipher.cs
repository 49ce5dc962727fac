using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// An AES cipher that also authenticates (AEAD, GCM in GcmCipher): SetAssociatedData sets the additional
  /// authenticated data, SetExpectedTag the tag expected when decrypting, SetTagSize the tag size (legal sizes in legalTagSizes).
  /// Seen as an IAuthenticatedCipher, CreateEncryptor/CreateDecryptor give the authenticated
  /// transforms; seen as a SymmetricAlgorithm, the key and IV give plain AES in Mode/Padding.
  /// </summary>
  internal abstract class IAuthenticatedCipher : CipherAlgorithmBase {
    /// <summary>The default authenticated cipher (AES-GCM).</summary>
    public static IAuthenticatedCipher CreateDefault() {
      return new GcmCipher();
    }

    /// <summary>The legal tag sizes in bits.</summary>
    protected KeySizes[] legalTagSizes;
    private int tagSizeBits = 128;
    private byte[] associatedData = new byte[0];
    private byte[] tag = new byte[0];

    /// <summary>Sets the tag size in bits.</summary>
    public void SetTagSize(int bits) {
      bool legal = false;
      foreach (KeySizes sizes in legalTagSizes) {
        if (bits >= sizes.MinSize && bits <= sizes.MaxSize && (sizes.SkipSize == 0 ? bits == sizes.MinSize : (bits - sizes.MinSize) % sizes.SkipSize == 0)) legal = true;
      }
      if (!legal) throw new CryptographicException("Specified tag size is not valid for this algorithm.");
      tagSizeBits = bits;
    }

    /// <summary>The tag size in bits.</summary>
    public int GetTagSize() {
      return tagSizeBits;
    }

    /// <summary>The additional authenticated data.</summary>
    public void SetAssociatedData(byte[] data) {
      associatedData = data ?? new byte[0];
    }

    /// <summary>The tag a decryption must match.</summary>
    public void SetExpectedTag(byte[] expectedTag) {
      tag = expectedTag ?? new byte[0];
    }

    public abstract ISecureTransform CreateEncryptor(byte[] key, byte[] iv, byte[] associatedData);

    public abstract ISecureTransform CreateDecryptor(byte[] key, byte[] iv, byte[] associatedData, byte[] tag);

    public new ISecureTransform CreateEncryptor() {
      return CreateEncryptor(Key, IV, associatedData);
    }

    public new ISecureTransform CreateDecryptor() {
      return CreateDecryptor(Key, IV, associatedData, tag);
    }

    /// <summary>Plain AES (the platform's) in the chosen mode and padding.</summary>
    public override ICryptoTransform CreateEncryptor(byte[] rgbKey, byte[] rgbIV) {
      return Platform(true, rgbKey, rgbIV);
    }

    public override ICryptoTransform CreateDecryptor(byte[] rgbKey, byte[] rgbIV) {
      return Platform(false, rgbKey, rgbIV);
    }

    private ICryptoTransform Platform(bool encrypt, byte[] key, byte[] iv) {
      using (Aes aes = Aes.Create()) {
        aes.Mode = ModeValue;
        aes.Padding = PaddingValue;
        aes.FeedbackSize = FeedbackSizeValue;
        return encrypt ? aes.CreateEncryptor(key, iv) : aes.CreateDecryptor(key, iv);
      }
    }
  }
}
