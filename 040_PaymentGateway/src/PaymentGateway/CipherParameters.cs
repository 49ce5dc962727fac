using System;
using System.Security.Cryptography;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Password-based key derivation of OpenSSL's EVP_BytesToKey (PEM "DEK-Info" keys): each block
  /// is the digest (MD5 unless named) of the previous block, the password and the salt, digested
  /// again for each further iteration; the blocks fill the key and then the IV.
  /// </summary>
  internal sealed class CipherParameters {
    private string digestName = "MD5";
    private byte[] password = new byte[0];
    private byte[] salt = new byte[0];

    public void SetDigestName(string name) {
      digestName = name;
    }

    public void SetPassword(string value) {
      password = Encoding.UTF8.GetBytes(value ?? "");
    }

    public void SetSalt(byte[] value) {
      salt = value ?? new byte[0];
    }

    /// <summary>Fills key, and iv too when deriveIv is set (iv may be null otherwise).</summary>
    public void DeriveKey(int iterations, byte[] key, byte[] iv, bool deriveIv) {
      int needed = key.Length + (deriveIv && iv != null ? iv.Length : 0);
      byte[] material = new byte[0], block = new byte[0];
      using (HashAlgorithm hash = HashAlgorithm.Create(digestName)) {
        while (material.Length < needed) {
          byte[] input = new byte[block.Length + password.Length + salt.Length];
          Array.Copy(block, input, block.Length);
          Array.Copy(password, 0, input, block.Length, password.Length);
          Array.Copy(salt, 0, input, block.Length + password.Length, salt.Length);
          block = hash.ComputeHash(input);
          for (int round = 1; round < iterations; round++) block = hash.ComputeHash(block);
          byte[] grown = new byte[material.Length + block.Length];
          Array.Copy(material, grown, material.Length);
          Array.Copy(block, 0, grown, material.Length, block.Length);
          material = grown;
        }
      }
      Array.Copy(material, key, key.Length);
      if (deriveIv && iv != null) Array.Copy(material, key.Length, iv, 0, iv.Length);
    }
  }
}
