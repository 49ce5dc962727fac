using System;
using System.Numerics;
using System.Security.Cryptography;

namespace PaymentGateway {
  internal static partial class AlgorithmHelper {
    /// <summary>A hash algorithm by name; "MD5SHA1" is MD5 and SHA-1 side by side (36 bytes,
    /// the TLS 1.0/1.1 handshake hash).</summary>
    public static HashAlgorithm CreateHash(string name) {
      if (name == "MD5SHA1") return new Md5Sha1();
      HashAlgorithm hash = HashAlgorithm.Create(name);
      if (hash == null) throw new CryptographicException("Hash algorithm \"" + name + "\" is not supported.");
      return hash;
    }

    /// <summary>Sets the key size of an asymmetric algorithm (bits).</summary>
    public static void SetAsymmetricKeySize(AsymmetricAlgorithm algorithm, int bits) {
      algorithm.KeySize = bits;
    }

    /// <summary>An asymmetric algorithm by name ("RSA", "DSA").</summary>
    public static AsymmetricAlgorithm CreateAsymmetric(string name) {
      AsymmetricAlgorithm algorithm = AsymmetricAlgorithm.Create(name);
      if (algorithm == null) throw new CryptographicException("Algorithm \"" + name + "\" is not supported.");
      return algorithm;
    }

    /// <summary>RSA-decrypts data with a private key (PKCS#1 v1.5, or OAEP).</summary>
    public static byte[] RsaDecrypt(RSAParameters key, byte[] data, bool oaep) {
      using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider()) {
        rsa.ImportParameters(key);
        return rsa.Decrypt(data, oaep);
      }
    }

    /// <summary>RSA-encrypts data with a public key (PKCS#1 v1.5, or OAEP).</summary>
    public static byte[] RsaEncrypt(RSAParameters key, byte[] data, bool oaep) {
      using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider()) {
        rsa.ImportParameters(key);
        return rsa.Encrypt(data, oaep);
      }
    }

    /// <summary>Signs the hash of data (PKCS#1 v1.5; for "MD5SHA1" the 36-byte hash goes in
    /// without a DigestInfo, as TLS 1.0/1.1 do).</summary>
    public static byte[] RsaSign(RSAParameters key, byte[] data, string hashName) {
      byte[] hash = CreateHash(hashName).ComputeHash(data);
      if (hashName != "MD5SHA1") {
        using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider()) {
          rsa.ImportParameters(key);
          return rsa.SignHash(hash, CryptoConfig.MapNameToOID(hashName));
        }
      }
      int length = key.Modulus.Length;
      byte[] block = new byte[length];
      block[1] = 1;
      for (int i = 2; i < length - hash.Length - 1; i++) block[i] = 0xFF;
      Array.Copy(hash, 0, block, length - hash.Length, hash.Length);
      return ToBytes(BigInteger.ModPow(ToInteger(block), ToInteger(key.D), ToInteger(key.Modulus)), length);
    }

    /// <summary>Checks an RSA signature over the hash of data (see RsaSign).</summary>
    public static bool RsaVerify(RSAParameters key, byte[] signature, byte[] data, string hashName) {
      byte[] hash = CreateHash(hashName).ComputeHash(data);
      if (hashName != "MD5SHA1") {
        using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider()) {
          rsa.ImportParameters(key);
          return rsa.VerifyHash(hash, CryptoConfig.MapNameToOID(hashName), signature);
        }
      }
      int length = key.Modulus.Length;
      byte[] block = ToBytes(BigInteger.ModPow(ToInteger(signature), ToInteger(key.Exponent), ToInteger(key.Modulus)), length);
      if (block[0] != 0 || block[1] != 1 || block[length - hash.Length - 1] != 0) return false;
      for (int i = 2; i < length - hash.Length - 1; i++) {
        if (block[i] != 0xFF) return false;
      }
      for (int i = 0; i < hash.Length; i++) {
        if (block[length - hash.Length + i] != hash[i]) return false;
      }
      return true;
    }

    /// <summary>DSA-signs the hash of data (r and s side by side).</summary>
    public static byte[] DsaSign(DSAParameters key, byte[] data, string hashName) {
      using (DSACryptoServiceProvider dsa = new DSACryptoServiceProvider()) {
        dsa.ImportParameters(key);
        return dsa.CreateSignature(CreateHash(hashName).ComputeHash(data));
      }
    }

    /// <summary>Checks a DSA signature (r and s side by side) over the hash of data.</summary>
    public static bool DsaVerify(DSAParameters key, byte[] signature, byte[] data, string hashName) {
      using (DSACryptoServiceProvider dsa = new DSACryptoServiceProvider()) {
        dsa.ImportParameters(key);
        return dsa.VerifySignature(CreateHash(hashName).ComputeHash(data), signature);
      }
    }

    private static BigInteger ToInteger(byte[] bigEndian) {
      byte[] little = new byte[bigEndian.Length + 1];
      for (int i = 0; i < bigEndian.Length; i++) little[i] = bigEndian[bigEndian.Length - 1 - i];
      return new BigInteger(little);
    }

    private static byte[] ToBytes(BigInteger value, int length) {
      byte[] little = value.ToByteArray();
      byte[] result = new byte[length];
      for (int i = 0; i < length && i < little.Length; i++) result[length - 1 - i] = little[i];
      return result;
    }

    // MD5 and SHA-1 of the same data, concatenated.
    private sealed class Md5Sha1 : HashAlgorithm {
      private readonly HashAlgorithm md5 = MD5.Create();
      private readonly HashAlgorithm sha1 = SHA1.Create();

      public Md5Sha1() {
        HashSizeValue = 288;
      }

      public override void Initialize() {
        md5.Initialize();
        sha1.Initialize();
      }

      protected override void HashCore(byte[] array, int offset, int count) {
        md5.TransformBlock(array, offset, count, null, 0);
        sha1.TransformBlock(array, offset, count, null, 0);
      }

      protected override byte[] HashFinal() {
        md5.TransformFinalBlock(ChannelState.EmptyBytes, 0, 0);
        sha1.TransformFinalBlock(ChannelState.EmptyBytes, 0, 0);
        byte[] result = new byte[36];
        Array.Copy(md5.Hash, 0, result, 0, 16);
        Array.Copy(sha1.Hash, 0, result, 16, 20);
        md5.Initialize();
        sha1.Initialize();
        return result;
      }
    }
  }
}
