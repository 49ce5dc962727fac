using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Creates and configures the symmetric ciphers the engine uses, and hands out random bytes.
  /// Ciphers the platform does not provide are refused with a CryptographicException.
  /// </summary>
  internal static partial class AlgorithmHelper {
    private static readonly RandomNumberGenerator random = RandomNumberGenerator.Create();

    /// <summary>count cryptographically random bytes.</summary>
    public static byte[] CreateRandomBytes(int count) {
      byte[] data = CreateBuffer(count);
      FillRandom(data);
      return data;
    }

    public static byte[] CreateBuffer(int count) {
      return new byte[count];
    }

    public static void FillRandom(byte[] data) {
      random.GetBytes(data);
    }

    /// <summary>The digest of a finished hash.</summary>
    public static byte[] GetHashValue(HashAlgorithm hash) {
      return hash.Hash;
    }

    /// <summary>The cipher of this name ("aes", "des", "3des", "rc2", "blowfish").</summary>
    public static SymmetricAlgorithm CreateCipher(string name) {
      switch (name) {
        case "aes":
          return Aes.Create();
        case "des":
          NotFips(name);
          return DES.Create();
        case "3des":
          return TripleDES.Create();
        case "rc2":
          NotFips(name);
          return new Rc2Algorithm();
        case "blowfish":
          NotFips(name);
          return new BlowfishAlgorithm();
        default:
          throw new CryptographicException("Symmetric algorithm \"" + name + "\" is not supported.");
      }
    }

    private static void NotFips(string name) {
      if (ChannelState.useFipsCompliantApi) {
        throw new CryptographicException("Symmetric algorithm \"" + name + "\" is not supported in FIPS compliance mode.");
      }
    }

    /// <summary>The block size in bits.</summary>
    public static int GetBlockSize(SymmetricAlgorithm algorithm) {
      return algorithm.BlockSize;
    }

    /// <summary>The key size in bits.</summary>
    public static int GetKeySize(SymmetricAlgorithm algorithm) {
      return algorithm.KeySize;
    }

    public static void SetKeySize(SymmetricAlgorithm algorithm, int size) {
      algorithm.KeySize = size;
    }

    public static void SetMode(SymmetricAlgorithm algorithm, CipherMode mode) {
      algorithm.Mode = mode;
    }

    public static void SetPadding(SymmetricAlgorithm algorithm, PaddingMode padding) {
      algorithm.Padding = padding;
    }

  }
}
