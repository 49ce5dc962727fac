/*
 * Derives PKCS#12 key material: the setters store the salt, hash name and password, and DeriveKey,
 * DeriveIv and DeriveMacKey each call Derive with their purpose id. Derive hashes the id block
 * followed by the salt-and-password block. It copies each hash output into the result and adds it
 * back into that block before the next pass. Defaults are an empty salt, an empty password and
 * SHA1.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The PKCS#12 password key derivation (RFC 7292, appendix B): keys (id 1), IVs (id 2) and MAC
  /// keys (id 3) from the password (as a null-ended BMPString), the salt and an iteration count.
  /// </summary>
  internal sealed class PasswordDeriver {
    private byte[] salt = new byte[0];
    private byte[] password = new byte[0];
    private string hashName = "SHA1";

    public void SetSalt(byte[] value) {
      salt = value ?? new byte[0];
    }

    public void SetHashName(string value) {
      hashName = value;
    }

    public void SetPassword(string value) {
      // UTF-16 big-endian with a closing null character, so "ab" gives 00 61 00 62 00 00, while
      // null gives no bytes at all.
      password = value == null ? new byte[0] : Encoding.BigEndianUnicode.GetBytes(value + "\0");
    }

    public byte[] DeriveKey(int iterations, int length) {
      return Derive(1, iterations, length);
    }

    public byte[] DeriveIv(int iterations, int length) {
      return Derive(2, iterations, length);
    }

    public byte[] DeriveMacKey(int iterations, int length) {
      return Derive(3, iterations, length);
    }

    private byte[] Derive(byte id, int iterations, int length) {
      using (HashAlgorithm hash = HashAlgorithm.Create(hashName)) {
        // u is the hash output size in bytes, 20 for SHA1; v is the 64-byte block length.
        int u = hash.HashSize / 8, v = 64;
        byte[] d = new byte[v];
        for (int index = 0; index < v; index++) d[index] = id;
        byte[] i = Concat(Fill(salt, v), Fill(password, v));
        byte[] result = new byte[length];
        // Each pass yields up to u bytes, so a length of 24 with SHA1 copies 20 and then 4 bytes.
        for (int done = 0; done < length; done += u) {
          byte[] a = hash.ComputeHash(Concat(d, i));
          for (int round = 1; round < iterations; round++) a = hash.ComputeHash(a);
          Array.Copy(a, 0, result, done, Math.Min(u, length - done));
          byte[] b = Fill(a, v);
          for (int block = 0; block < i.Length; block += v) {
            int carry = 1;
            for (int index = v - 1; index >= 0; index--) {
              // This adds b plus 1 to each v-byte block of i as big-endian numbers and drops the
              // final carry.
              carry += (i[block + index] & 255) + (b[index] & 255);
              i[block + index] = (byte)carry;
              carry >>= 8;
            }
          }
        }
        return result;
      }
    }

    /// <summary>value repeated to the next multiple of v bytes (empty stays empty).</summary>
    private static byte[] Fill(byte[] value, int v) {
      if (value.Length == 0) return value;
      // This rounds up to whole blocks, so a 10-byte value becomes 64 bytes of repeats.
      byte[] result = new byte[v * ((value.Length + v - 1) / v)];
      for (int index = 0; index < result.Length; index++) result[index] = value[index % value.Length];
      return result;
    }

    private static byte[] Concat(byte[] first, byte[] second) {
      byte[] result = new byte[first.Length + second.Length];
      Array.Copy(first, result, first.Length);
      Array.Copy(second, 0, result, first.Length, second.Length);
      return result;
    }
  }
}
