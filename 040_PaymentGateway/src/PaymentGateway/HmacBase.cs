/*
 * Computes an HMAC by buffering every input byte in memory and doing all the hashing at
 * finalization: the key is copied at construction, the hash comes from the overridable factory,
 * and HashFinal builds the padded inner and outer keys and hashes twice.
 */
using System.IO;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// HMAC (RFC 2104) over a hash algorithm chosen by name; subclasses may supply the algorithm
  /// themselves (CreateHashAlgorithm).
  /// </summary>
  internal class HmacBase : KeyedHashAlgorithm {
    private readonly HashAlgorithm hash;
    private MemoryStream data = new MemoryStream();

    public HmacBase(string hashName, byte[] key) {
      hash = CreateHashAlgorithm(hashName);
      HashSizeValue = hash.HashSize;
      KeyValue = (byte[])key.Clone();
    }

    protected virtual HashAlgorithm CreateHashAlgorithm(string name) {
      return HashAlgorithm.Create(name);
    }

    public override void Initialize() {
      // Replacing the buffer makes the next message start empty.
      data = new MemoryStream();
    }

    protected override void HashCore(byte[] array, int offset, int count) {
      data.Write(array, offset, count);
    }

    protected override byte[] HashFinal() {
      // Hashes over 256 bits (SHA-384, SHA-512) use 128-byte blocks; SHA-1 (160 bits) and SHA-256
      // use 64.
      int blockSize = hash.HashSize > 256 ? 128 : 64;
      // A key longer than the block is hashed first; a shorter one is zero-padded by the loop
      // below.
      byte[] key = KeyValue.Length > blockSize ? hash.ComputeHash(KeyValue) : KeyValue;
      byte[] inner = new byte[blockSize];
      byte[] outer = new byte[blockSize];
      for (int k = 0; k < blockSize; k++) {
        byte b = k < key.Length ? key[k] : (byte)0;
        inner[k] = (byte)(b ^ 0x36);
        outer[k] = (byte)(b ^ 0x5C);
      }
      byte[] message = data.ToArray();
      byte[] innerInput = new byte[blockSize + message.Length];
      inner.CopyTo(innerInput, 0);
      message.CopyTo(innerInput, blockSize);
      // Inner hash covers ipad-key followed by the message; the outer hash covers opad-key
      // followed by this result.
      byte[] innerHash = hash.ComputeHash(innerInput);
      byte[] outerInput = new byte[blockSize + innerHash.Length];
      outer.CopyTo(outerInput, 0);
      innerHash.CopyTo(outerInput, blockSize);
      return hash.ComputeHash(outerInput);
    }
  }
}
