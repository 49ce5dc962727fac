using System;
using System.Security.Cryptography;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Builds the hashes and signatures gateways ask for: text is collected (SetText sets,
  /// AppendText appends), digested (ComputeMd5, ComputeSha1) and encoded (EncodeHex upper-case hex,
  /// EncodeBase64; MakeUpper/MakeLower change case).
  /// </summary>
  internal class HashBuilder {
    private byte[] data = new byte[0];

    public void SetText(string text) {
      data = Encoding.UTF8.GetBytes(text ?? "");
    }

    public void AppendText(string text) {
      byte[] more = Encoding.UTF8.GetBytes(text ?? "");
      byte[] joined = new byte[data.Length + more.Length];
      Buffer.BlockCopy(data, 0, joined, 0, data.Length);
      Buffer.BlockCopy(more, 0, joined, data.Length, more.Length);
      data = joined;
    }

    public void Clear() {
      data = new byte[0];
    }

    /// <summary>Takes raw bytes (a MAC computed elsewhere).</summary>
    public void SetBytes(byte[] bytes) {
      data = bytes ?? new byte[0];
    }

    public string GetText() {
      return Encoding.UTF8.GetString(data);
    }

    /// <summary>MD5 of the collected bytes.</summary>
    public void ComputeMd5() {
      using (MD5 md5 = MD5.Create()) data = md5.ComputeHash(data);
    }

    /// <summary>SHA-1 of the collected bytes.</summary>
    public void ComputeSha1() {
      using (SHA1 sha1 = SHA1.Create()) data = sha1.ComputeHash(data);
    }

    /// <summary>Upper-case hex of the bytes.</summary>
    public void EncodeHex() {
      StringBuilder hex = new StringBuilder(data.Length * 2);
      foreach (byte value in data) hex.Append(value.ToString("X2"));
      SetText(hex.ToString());
    }

    /// <summary>Base64 of the bytes.</summary>
    public void EncodeBase64() {
      SetText(Convert.ToBase64String(data));
    }

    public void MakeUpper() {
      SetText(GetText().ToUpperInvariant());
    }

    public void MakeLower() {
      SetText(GetText().ToLowerInvariant());
    }
  }
}
