/*
 * Blowfish's key schedule and block encryption. PiWords builds the 1042 32-bit words of pi's
 * hexadecimal fraction once, under a lock, and caches them for every later key. ExpandKey fills
 * the caller's arrays in place: a P-array of 18 words and four S-boxes of 256 words each. It
 * copies in the pi words, XORs the key into P, and then overwrites every table with the output of
 * repeated encryptions. EncryptBlock and DecryptBlock then use those tables on one big-endian
 * 8-byte block.
 */
using System;
using System.Numerics;

namespace PaymentGateway {
  /// <summary>
  /// The Blowfish block cipher: ExpandKey runs the key schedule into the P-array and the four S-boxes,
  /// EncryptBlock encrypts and DecryptBlock decrypts one 8-byte block in place. The initial P-array and S-boxes are
  /// the hexadecimal digits of pi's fraction, computed here once (Machin's formula).
  /// </summary>
  internal static class BlowfishCore {
    private static UInt32[] piWords;
    private static readonly object piLock = new object();

    private static UInt32[] PiWords() {
      lock (piLock) {
        if (piWords != null) return piWords;
        // 18 + 1024 = 1042 words, so bits is 33344.
        const int words = 18 + 4 * 256;
        int bits = words * 32;
        // The extra low bits take up the rounding error of the many integer divisions in the
        // series before they are dropped.
        int guard = 64;
        BigInteger one = BigInteger.One << (bits + guard);
        // Machin's formula: pi = 16·arctan(1/5) − 4·arctan(1/239), scaled by 2^(bits+guard).
        BigInteger pi = 16 * ArcTanInverse(5, one) - 4 * ArcTanInverse(239, one);
        // Shifting out the guard bits and masking off the integer part 3 leaves just the
        // fraction's bits.
        BigInteger fraction = (pi >> guard) & ((BigInteger.One << bits) - 1);
        UInt32[] result = new UInt32[words];
        for (int k = 0; k < words; k++) {
          // Word k is taken from the top down, so result[0] holds the first eight hex digits of
          // the fraction.
          result[k] = (UInt32)((fraction >> (bits - 32 * (k + 1))) & uint.MaxValue);
        }
        piWords = result;
        return piWords;
      }
    }

    /// <summary>arctan(1/x), scaled by one.</summary>
    private static BigInteger ArcTanInverse(int x, BigInteger one) {
      BigInteger power = one / x;
      BigInteger sum = power;
      BigInteger xSquared = x * x;
      int n = 1;
      bool subtract = true;
      // Each pass divides by x², so the loop stops once the scaled power truncates to zero.
      while (!power.IsZero) {
        power /= xSquared;
        n += 2;
        BigInteger term = power / n;
        sum = subtract ? sum - term : sum + term;
        subtract = !subtract;
      }
      return sum;
    }

    private static UInt32 Round(UInt32 x, UInt32[] s0, UInt32[] s1, UInt32[] s2, UInt32[] s3) {
      // Blowfish's F function: the bytes from high to low index S0 to S3, and uint addition wraps
      // modulo 2^32.
      return ((s0[x >> 24] + s1[(x >> 16) & 0xFF]) ^ s2[(x >> 8) & 0xFF]) + s3[x & 0xFF];
    }

    private static void Encrypt(ref UInt32 left, ref UInt32 right, UInt32[] p, UInt32[] s0, UInt32[] s1, UInt32[] s2, UInt32[] s3) {
      for (int k = 0; k < 16; k++) {
        left ^= p[k];
        right ^= Round(left, s0, s1, s2, s3);
        UInt32 swap = left; left = right; right = swap;
      }
      // This undoes the swap from the sixteenth round before the last two P words are applied.
      UInt32 last = left; left = right; right = last;
      right ^= p[16];
      left ^= p[17];
    }

    /// <summary>The key schedule.</summary>
    public static void ExpandKey(byte[] key, UInt32[] p, UInt32[] s0, UInt32[] s1, UInt32[] s2, UInt32[] s3) {
      UInt32[] pi = PiWords();
      Array.Copy(pi, 0, p, 0, 18);
      Array.Copy(pi, 18, s0, 0, 256);
      Array.Copy(pi, 18 + 256, s1, 0, 256);
      Array.Copy(pi, 18 + 512, s2, 0, 256);
      Array.Copy(pi, 18 + 768, s3, 0, 256);
      int position = 0;
      for (int k = 0; k < 18; k++) {
        UInt32 word = 0;
        for (int b = 0; b < 4; b++) {
          // The key bytes repeat cyclically; a 3-byte key k0 k1 k2 gives the first word k0 k1 k2
          // k0. An empty key fails at key[0].
          word = (word << 8) | key[position];
          position = (position + 1) % key.Length;
        }
        p[k] ^= word;
      }
      UInt32 left = 0, right = 0;
      UInt32[][] tables = new UInt32[][] { p, s0, s1, s2, s3 };
      // Order matters here: each encryption uses the tables replaced so far. That makes 9 + 4·128
      // = 521 encryptions of a running block that starts at zero.
      foreach (UInt32[] table in tables) {
        for (int k = 0; k < table.Length; k += 2) {
          Encrypt(ref left, ref right, p, s0, s1, s2, s3);
          table[k] = left;
          table[k + 1] = right;
        }
      }
    }

    private static UInt32 Read(byte[] block, int offset) {
      // The first byte is the most significant, matching Write.
      return (UInt32)(block[offset] << 24 | block[offset + 1] << 16 | block[offset + 2] << 8 | block[offset + 3]);
    }

    private static void Write(UInt32 value, byte[] block, int offset) {
      block[offset] = (byte)(value >> 24);
      block[offset + 1] = (byte)(value >> 16);
      block[offset + 2] = (byte)(value >> 8);
      block[offset + 3] = (byte)value;
    }

    /// <summary>Encrypts the 8-byte block in place.</summary>
    public static void EncryptBlock(byte[] block, UInt32[] p, UInt32[] s0, UInt32[] s1, UInt32[] s2, UInt32[] s3) {
      UInt32 left = Read(block, 0), right = Read(block, 4);
      Encrypt(ref left, ref right, p, s0, s1, s2, s3);
      Write(left, block, 0);
      Write(right, block, 4);
    }

    /// <summary>Decrypts the 8-byte block in place.</summary>
    public static void DecryptBlock(byte[] block, UInt32[] p, UInt32[] s0, UInt32[] s1, UInt32[] s2, UInt32[] s3) {
      UInt32 left = Read(block, 0), right = Read(block, 4);
      // Decryption runs the P words in reverse, p[17] down to p[2], and then p[1] and p[0] replace
      // p[16] and p[17].
      for (int k = 17; k > 1; k--) {
        left ^= p[k];
        right ^= Round(left, s0, s1, s2, s3);
        UInt32 swap = left; left = right; right = swap;
      }
      UInt32 last = left; left = right; right = last;
      right ^= p[1];
      left ^= p[0];
      Write(left, block, 0);
      Write(right, block, 4);
    }
  }
}
