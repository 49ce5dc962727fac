using System;
using System.Security.Cryptography;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Builds the hashes and signatures gateways ask for: text is collected (w sets, E appends),
  /// digested (A MD5, b SHA-1) and encoded (T upper-case hex, d Base64; Y/Q change case).
  /// </summary>
  internal class HashBuilder {
    private byte[] data = new byte[0];

    public void w(string text) {
      data = Encoding.UTF8.GetBytes(text ?? "");
    }

    public void E(string text) {
      byte[] more = Encoding.UTF8.GetBytes(text ?? "");
      byte[] joined = new byte[data.Length + more.Length];
      Buffer.BlockCopy(data, 0, joined, 0, data.Length);
      Buffer.BlockCopy(more, 0, joined, data.Length, more.Length);
      data = joined;
    }

    public void s() {
      data = new byte[0];
    }

    /// <summary>Takes raw bytes (a MAC computed elsewhere).</summary>
    public void H(byte[] bytes) {
      data = bytes ?? new byte[0];
    }

    public string N() {
      return Encoding.UTF8.GetString(data);
    }

    /// <summary>MD5 of the collected bytes.</summary>
    public void A() {
      using (MD5 md5 = MD5.Create()) data = md5.ComputeHash(data);
    }

    /// <summary>SHA-1 of the collected bytes.</summary>
    public void b() {
      using (SHA1 sha1 = SHA1.Create()) data = sha1.ComputeHash(data);
    }

    /// <summary>Upper-case hex of the bytes.</summary>
    public void T() {
      StringBuilder hex = new StringBuilder(data.Length * 2);
      foreach (byte value in data) hex.Append(value.ToString("X2"));
      w(hex.ToString());
    }

    /// <summary>Base64 of the bytes.</summary>
    public void d() {
      w(Convert.ToBase64String(data));
    }

    public void Y() {
      w(N().ToUpperInvariant());
    }

    public void Q() {
      w(N().ToLowerInvariant());
    }
  }
}
