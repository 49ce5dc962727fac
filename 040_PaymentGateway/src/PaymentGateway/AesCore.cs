/*
 * Encrypts single 16-byte AES blocks. ExpandKey must run first: it turns the key into a word
 * schedule and returns the round count, and EncryptBlock needs both. The S-box is computed once
 * from field inverses, and the key expansion and every encryption round share it.
 */
using System;

namespace PaymentGateway {
  /// <summary>
  /// The AES block cipher (FIPS 197), encryption direction: ExpandKey expands a 16, 24 or 32 byte key
  /// into the round-key words and gives the number of rounds; EncryptBlock encrypts one 16-byte block in
  /// place with them.
  /// </summary>
  internal static class AesCore {
    /// <summary>
    /// Filled once when the class is first used; SubWord and EncryptBlock index it by byte value.
    /// </summary>
    private static readonly byte[] sbox = BuildSbox();

    /// <summary>
    /// Multiplies in GF(2^8) by shift-and-add: each set bit of b adds the current a, then a is
    /// doubled, reduced by 0x1B when its top bit shifts out. Example: a=0x80, b=2 makes a=0x1B
    /// after the first step, so the result is 0x1B.
    /// </summary>
    private static byte Multiply(byte a, byte b) {
      byte result = 0;
      while (b != 0) {
        if ((b & 1) != 0) result ^= a;
        a = (byte)((a << 1) ^ ((a & 0x80) != 0 ? 0x1B : 0));
        b >>= 1;
      }
      return result;
    }

    private static byte[] BuildSbox() {
      byte[] box = new byte[256];
      for (int n = 0; n < 256; n++) {
        byte inverse = 0;
        if (n != 0) {
          // Finds the inverse by trying every k; n=0 keeps inverse 0, so box[0] is 0x63 after the
          // affine step.
          for (int k = 1; k < 256; k++) {
            if (Multiply((byte)n, (byte)k) == 1) { inverse = (byte)k; break; }
          }
        }
        int x = inverse;
        int y = x ^ Rotate(x, 1) ^ Rotate(x, 2) ^ Rotate(x, 3) ^ Rotate(x, 4) ^ 0x63;
        box[n] = (byte)y;
      }
      return box;
    }

    /// <summary>
    /// An 8-bit left rotation; callers here pass shifts of 1 to 4.
    /// </summary>
    private static int Rotate(int x, int shift) {
      return ((x << shift) | (x >> (8 - shift))) & 0xFF;
    }

    private static uint SubWord(uint w) {
      return (uint)(sbox[w >> 24] << 24 | sbox[(w >> 16) & 0xFF] << 16 | sbox[(w >> 8) & 0xFF] << 8 | sbox[w & 0xFF]);
    }

    /// <summary>Expands key into schedule (4 * (rounds + 1) words); returns the rounds.</summary>
    public static int ExpandKey(byte[] key, UInt32[] schedule, UInt32[] work) {
      int nk = key.Length / 4;
      if (key.Length != 16 && key.Length != 24 && key.Length != 32) {
        throw new System.Security.Cryptography.CryptographicException("Invalid key size.");
      }
      // A 16, 24 or 32 byte key gives nk 4, 6 or 8, rounds 10, 12 or 14, and 44, 52 or 60 schedule
      // words, so schedule must be at least that long.
      int rounds = nk + 6;
      int total = 4 * (rounds + 1);
      for (int k = 0; k < nk; k++) {
        schedule[k] = (uint)(key[4 * k] << 24 | key[4 * k + 1] << 16 | key[4 * k + 2] << 8 | key[4 * k + 3]);
      }
      uint rcon = 1;
      for (int k = nk; k < total; k++) {
        uint temp = schedule[k - 1];
        if (k % nk == 0) {
          // At every nk-th word the previous word is rotated, substituted and XORed with rcon,
          // which runs 1, 2, 4, up to 0x80, then 0x1B.
          temp = SubWord((temp << 8) | (temp >> 24)) ^ (rcon << 24);
          rcon = Multiply((byte)rcon, 2);
        } else if (nk > 6 && k % nk == 4) {
          temp = SubWord(temp);
        }
        schedule[k] = schedule[k - nk] ^ temp;
      }
      return rounds;
    }

    /// <summary>Encrypts the 16-byte block in place.</summary>
    public static void EncryptBlock(byte[] block, UInt32[] schedule, int rounds) {
      byte[] state = new byte[16];
      for (int c = 0; c < 4; c++) {
        uint w = schedule[c];
        for (int r = 0; r < 4; r++) state[4 * c + r] = (byte)(block[4 * c + r] ^ (w >> (24 - 8 * r)));
      }
      byte[] t = new byte[16];
      for (int round = 1; round <= rounds; round++) {
        for (int k = 0; k < 16; k++) state[k] = sbox[state[k]];
        for (int c = 0; c < 4; c++) {
          // ShiftRows moves row r left by r places; for r=1 and c=3, the byte is read from column
          // 0.
          for (int r = 0; r < 4; r++) t[4 * c + r] = state[4 * ((c + r) % 4) + r];
        }
        // MixColumns is left out of the final round, so that round only substitutes, shifts and
        // adds the round key.
        if (round < rounds) {
          for (int c = 0; c < 4; c++) {
            byte a0 = t[4 * c], a1 = t[4 * c + 1], a2 = t[4 * c + 2], a3 = t[4 * c + 3];
            state[4 * c] = (byte)(Multiply(a0, 2) ^ Multiply(a1, 3) ^ a2 ^ a3);
            state[4 * c + 1] = (byte)(a0 ^ Multiply(a1, 2) ^ Multiply(a2, 3) ^ a3);
            state[4 * c + 2] = (byte)(a0 ^ a1 ^ Multiply(a2, 2) ^ Multiply(a3, 3));
            state[4 * c + 3] = (byte)(Multiply(a0, 3) ^ a1 ^ a2 ^ Multiply(a3, 2));
          }
        } else {
          Array.Copy(t, state, 16);
        }
        for (int c = 0; c < 4; c++) {
          uint w = schedule[4 * round + c];
          for (int r = 0; r < 4; r++) state[4 * c + r] ^= (byte)(w >> (24 - 8 * r));
        }
      }
      Array.Copy(state, block, 16);
    }
  }
}
