using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// PKCS#7 certificate bundle store (P7B file, type 11, or blob, type 12): the bundle's
  /// certificates are read with .NET and held as PEM certificates of the base store.
  /// </summary>
  internal sealed class PkcsStoreProvider : SshCertificateStore {
    public override void Write(int storeType, byte[] data, string password) {
      if (storeType == 11) data = KeyFormatUtil.ReadAllBytes(BufferUtil.GetString(data));
      X509Certificate2Collection certificates = new X509Certificate2Collection();
      if (data.Length > 0) certificates.Import(data);
      base.Write(12, ToPem(certificates, password), password);
    }

    internal static byte[] ToPem(X509Certificate2Collection certificates, string password) {
      StringBuilder text = new StringBuilder();
      foreach (X509Certificate2 certificate in certificates) {
        text.Append(BufferUtil.GetString(BufferUtil.ToPem(certificate.RawData, "CERTIFICATE")));
      }
      return BufferUtil.ToBytes(text.ToString());
    }
  }
}
