using System;
using System.Collections.Generic;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// TLS cipher suites by their two-byte code (the IANA names, as SecureChannel lists the suites
  /// of a hello), and the bulk cipher of a suite for a session (SessionCipher): Create(code) makes
  /// it, SetKey(key, iv) keys it, SetIV(iv) sets a new IV, Copy() copies it; GetPrfAlgorithm(version) gives the PRF of
  /// the handshake, IsExport() whether it is an export suite (512-bit ephemeral RSA key).
  /// </summary>
  internal sealed class CipherSuiteNames {
    private static readonly Dictionary<int, string> names = new Dictionary<int, string> {
      { 0x0003, "TLS_RSA_EXPORT_WITH_RC4_40_MD5" },
      { 0x0004, "TLS_RSA_WITH_RC4_128_MD5" },
      { 0x0005, "TLS_RSA_WITH_RC4_128_SHA" },
      { 0x0006, "TLS_RSA_EXPORT_WITH_RC2_CBC_40_MD5" },
      { 0x0008, "TLS_RSA_EXPORT_WITH_DES40_CBC_SHA" },
      { 0x0009, "TLS_RSA_WITH_DES_CBC_SHA" },
      { 0x000A, "TLS_RSA_WITH_3DES_EDE_CBC_SHA" },
      { 0x0016, "TLS_DHE_RSA_WITH_3DES_EDE_CBC_SHA" },
      { 0x002F, "TLS_RSA_WITH_AES_128_CBC_SHA" },
      { 0x0033, "TLS_DHE_RSA_WITH_AES_128_CBC_SHA" },
      { 0x0035, "TLS_RSA_WITH_AES_256_CBC_SHA" },
      { 0x0039, "TLS_DHE_RSA_WITH_AES_256_CBC_SHA" },
      { 0x003C, "TLS_RSA_WITH_AES_128_CBC_SHA256" },
      { 0x003D, "TLS_RSA_WITH_AES_256_CBC_SHA256" },
      { 0x0067, "TLS_DHE_RSA_WITH_AES_128_CBC_SHA256" },
      { 0x006B, "TLS_DHE_RSA_WITH_AES_256_CBC_SHA256" },
      { 0x009C, "TLS_RSA_WITH_AES_128_GCM_SHA256" },
      { 0x009D, "TLS_RSA_WITH_AES_256_GCM_SHA384" },
      { 0x009E, "TLS_DHE_RSA_WITH_AES_128_GCM_SHA256" },
      { 0x009F, "TLS_DHE_RSA_WITH_AES_256_GCM_SHA384" },
      { 0x00FF, "TLS_EMPTY_RENEGOTIATION_INFO_SCSV" },
      { 0x1301, "TLS_AES_128_GCM_SHA256" },
      { 0x1302, "TLS_AES_256_GCM_SHA384" },
      { 0x1303, "TLS_CHACHA20_POLY1305_SHA256" },
      { 0x5600, "TLS_FALLBACK_SCSV" },
      { 0xC009, "TLS_ECDHE_ECDSA_WITH_AES_128_CBC_SHA" },
      { 0xC00A, "TLS_ECDHE_ECDSA_WITH_AES_256_CBC_SHA" },
      { 0xC012, "TLS_ECDHE_RSA_WITH_3DES_EDE_CBC_SHA" },
      { 0xC013, "TLS_ECDHE_RSA_WITH_AES_128_CBC_SHA" },
      { 0xC014, "TLS_ECDHE_RSA_WITH_AES_256_CBC_SHA" },
      { 0xC023, "TLS_ECDHE_ECDSA_WITH_AES_128_CBC_SHA256" },
      { 0xC024, "TLS_ECDHE_ECDSA_WITH_AES_256_CBC_SHA384" },
      { 0xC027, "TLS_ECDHE_RSA_WITH_AES_128_CBC_SHA256" },
      { 0xC028, "TLS_ECDHE_RSA_WITH_AES_256_CBC_SHA384" },
      { 0xC02B, "TLS_ECDHE_ECDSA_WITH_AES_128_GCM_SHA256" },
      { 0xC02C, "TLS_ECDHE_ECDSA_WITH_AES_256_GCM_SHA384" },
      { 0xC02F, "TLS_ECDHE_RSA_WITH_AES_128_GCM_SHA256" },
      { 0xC030, "TLS_ECDHE_RSA_WITH_AES_256_GCM_SHA384" },
      { 0xCCA8, "TLS_ECDHE_RSA_WITH_CHACHA20_POLY1305_SHA256" },
      { 0xCCA9, "TLS_ECDHE_ECDSA_WITH_CHACHA20_POLY1305_SHA256" },
    };

    private readonly int code;
    private readonly SymmetricAlgorithm algorithm;

    private CipherSuiteNames(int code, SymmetricAlgorithm algorithm) {
      this.code = code;
      this.algorithm = algorithm;
    }

    /// <summary>The name of a cipher suite; unknown codes as "Unknown (0xNNNN)".</summary>
    public static string GetName(int code) {
      string name;
      return names.TryGetValue(code, out name) ? name : "Unknown (0x" + code.ToString("X4") + ")";
    }

    /// <summary>The bulk cipher of a suite (AES, 3DES or DES in CBC mode; others, GCM among them, are not supported).</summary>
    public static CipherSuiteNames Create(int code) {
      string name = GetName(code);
      SymmetricAlgorithm algorithm;
      if (name.Contains("_AES_128_CBC_") || name.Contains("_AES_256_CBC_")) {
        algorithm = AlgorithmHelper.CreateCipher("aes");
        algorithm.KeySize = name.Contains("_AES_128_") ? 128 : 256;
      } else if (name.Contains("_3DES_EDE_")) {
        algorithm = AlgorithmHelper.CreateCipher("3des");
      } else if (name.Contains("_DES_CBC_")) {
        algorithm = AlgorithmHelper.CreateCipher("des");
      } else {
        throw new CodedException(280, "Cipher suite not supported: " + name + ".");
      }
      algorithm.Mode = CipherMode.CBC;
      algorithm.Padding = PaddingMode.None;
      return new CipherSuiteNames(code, algorithm);
    }

    /// <summary>A copy of this cipher with the same key and IV.</summary>
    public CipherSuiteNames Copy() {
      CipherSuiteNames copy = Create(code);
      copy.algorithm.Key = algorithm.Key;
      copy.algorithm.IV = algorithm.IV;
      return copy;
    }

    /// <summary>Keys the cipher with the start of keyMaterial and sets the IV.</summary>
    public void SetKey(byte[] keyMaterial, byte[] iv) {
      algorithm.Key = BufferUtil.CopyRange(keyMaterial, 0, algorithm.KeySize / 8);
      SetIV(iv);
    }

    /// <summary>Sets the IV (its first block).</summary>
    public void SetIV(byte[] iv) {
      algorithm.IV = BufferUtil.CopyRange(iv, 0, algorithm.BlockSize / 8);
    }


    /// <summary>The PRF for a protocol version: 1 = SHA-256 (TLS 1.2), 0 = MD5/SHA-1.</summary>
    public int GetPrfAlgorithm(short version) {
      return version >= 771 ? 1 : 0;
    }

    /// <summary>Whether this is an export suite.</summary>
    public bool IsExport() {
      return GetName(code).Contains("_EXPORT_");
    }
  }
}
