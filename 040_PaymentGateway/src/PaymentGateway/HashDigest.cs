using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// A message digest by its algorithm name, done by the .NET algorithm of that name; HashName is
  /// the name signatures look the digest's OID up by.
  /// </summary>
  internal class HashDigest : HashAlgorithm {
    private readonly HashAlgorithm inner;
    internal readonly string HashName;

    public HashDigest(string hashName) {
      HashName = hashName;
      inner = HashAlgorithm.Create(hashName);
      if (inner == null) throw new CryptographicException("Unsupported hash.");
      HashSizeValue = inner.HashSize;
    }

    public override void Initialize() {
      inner.Initialize();
    }

    protected override void HashCore(byte[] array, int ibStart, int cbSize) {
      inner.TransformBlock(array, ibStart, cbSize, null, 0);
    }

    protected override byte[] HashFinal() {
      inner.TransformFinalBlock(new byte[0], 0, 0);
      byte[] result = inner.Hash;
      inner.Initialize();
      return result;
    }
  }
}
