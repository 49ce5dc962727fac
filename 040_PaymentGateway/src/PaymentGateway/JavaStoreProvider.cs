/*
 * Imports a PFX store, either a file (type 2, whose data holds a path read into bytes) or a blob,
 * with the platform's X509 import under the store password. It then rewrites the store as PEM
 * text: the output of PkcsStoreProvider.ToPem for the certificates, followed by one RSA PRIVATE
 * KEY block for each certificate that carries an RSA private key. That text goes to the base store
 * as type 7 with no password. EncodeRsaKey builds each key block's body from the exported key
 * parts.
 */
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace PaymentGateway {
  /// <summary>
  /// PFX store (file, type 2, or blob, type 3): opened with .NET under the store password; the
  /// certificates and an RSA private key are held as PEM blocks of the base store.
  /// </summary>
  internal sealed class JavaStoreProvider : SshCertificateStore {
    public override void Write(int storeType, byte[] data, string password) {
      if (storeType == 2) data = KeyFormatUtil.ReadAllBytes(BufferUtil.GetString(data));
      X509Certificate2Collection certificates = new X509Certificate2Collection();
      // Empty data skips the import, so only the ToPem output for an empty collection is stored.
      if (data.Length > 0) {
        try {
          // The Exportable flag lets ExportParameters(true) read the private parts below; without
          // it that call fails.
          certificates.Import(data, password, X509KeyStorageFlags.Exportable);
        } catch (CryptographicException ex) {
          throw new CodedException(271, "Cannot open certificate store: " + ex.Message);
        }
      }
      string text = BufferUtil.GetString(PkcsStoreProvider.ToPem(certificates, password));
      foreach (X509Certificate2 certificate in certificates) {
        RSA rsa = certificate.HasPrivateKey ? certificate.PrivateKey as RSA : null;
        if (rsa != null) text += BufferUtil.GetString(BufferUtil.ToPem(EncodeRsaKey(rsa.ExportParameters(true)), "RSA PRIVATE KEY"));
      }
      // The PEM text replaces the PFX data, and the store password is not passed on.
      base.Write(7, BufferUtil.ToBytes(text), "");
    }

    /// <summary>The PKCS#1 RSAPrivateKey encoding of the key parts.</summary>
    private static byte[] EncodeRsaKey(RSAParameters parameters) {
      AuthenticatedSafe key = new AuthenticatedSafe();
      key.Modulus.content = KeyFormatUtil.EnsureSignPrefix(parameters.Modulus);
      key.PublicExponent.content = KeyFormatUtil.EnsureSignPrefix(parameters.Exponent);
      key.PrivateExponent.content = KeyFormatUtil.EnsureSignPrefix(parameters.D);
      key.Prime1.content = KeyFormatUtil.EnsureSignPrefix(parameters.P);
      key.Prime2.content = KeyFormatUtil.EnsureSignPrefix(parameters.Q);
      key.Exponent1.content = KeyFormatUtil.EnsureSignPrefix(parameters.DP);
      key.Exponent2.content = KeyFormatUtil.EnsureSignPrefix(parameters.DQ);
      key.Coefficient.content = KeyFormatUtil.EnsureSignPrefix(parameters.InverseQ);
      key.Items.flagged = false;
      return key.GetBytes();
    }
  }
}
