using System;
using System.ComponentModel;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The licence the providers hand to LicenseManager: the key as null-terminated bytes, or no
  /// bytes when there is no key.
  /// </summary>
  internal sealed class ByteLicense : License {
    private byte[] key;

    public ByteLicense(byte[] key) {
      this.key = key;
    }

    public override string LicenseKey {
      get {
        if (key == null) return null;
        string text = Encoding.Default.GetString(key);
        int end = text.IndexOf('\0');
        return end < 0 ? text : text.Substring(0, end);
      }
    }

    public override void Dispose() {
      key = null;
    }
  }
}
