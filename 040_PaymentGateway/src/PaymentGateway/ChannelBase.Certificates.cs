/*
 * Keeps the client certificate, a certificate to accept despite a platform rejection, and the last
 * server certificate seen, and feeds them into the TLS handshake through two partial-method hooks.
 */
using System;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

namespace PaymentGateway {
  /// <summary>The certificates of a TLS connection: the client certificate offered (SSLCert),
  /// a server certificate accepted even when the platform rejects it (SSLAcceptServerCert) and
  /// the server certificate of the last connection (SSLServerCert).</summary>
  internal partial class ChannelBase {
    private Certificate2 sslCert = null;
    private Certificate2 sslAcceptServerCert = null;
    private Certificate2 sslServerCert = null;

    public Certificate2 GetSslCertificate() {
      return sslCert;
    }

    public void SetSslCertificate(Certificate2 value) {
      sslCert = value;
    }

    public Certificate2 GetSslAcceptServerCertificate() {
      return sslAcceptServerCert;
    }

    public void SetSslAcceptServerCertificate(Certificate2 value) {
      sslAcceptServerCert = value;
    }

    public Certificate2 GetSslServerCertificate() {
      return sslServerCert;
    }

    partial void CheckServerCertificate(X509Certificate certificate, SslPolicyErrors errors, ref bool accepted) {
      if (certificate == null) return;
      // The raw DER bytes both record the server certificate and serve for the exact comparison
      // below.
      byte[] der = certificate.GetRawCertData();
      sslServerCert = new Certificate2(der);
      // Only a platform rejection is reconsidered. It is overturned only when the set
      // certificate's bytes equal the server's DER bytes in length and content.
      if (!accepted && sslAcceptServerCert != null) {
        byte[] expected = sslAcceptServerCert.GetNativeBytes();
        accepted = expected != null && expected.Length == der.Length && BufferUtil.ArrayEquals(expected, der);
      }
    }

    partial void CollectClientCertificates(X509CertificateCollection certificates) {
      if (sslCert == null) return;
      try {
        // A certificate with a private key and PFX data is loaded from the parsed PFX with an
        // empty password. Otherwise only its native bytes are offered.
        if (sslCert.HasPrivateKey() && sslCert.GetPfxData().Length > 0) {
          certificates.Add(new X509Certificate2(BufferUtil.ParseBytes(sslCert.GetPfxData()), "", X509KeyStorageFlags.Exportable));
        } else {
          certificates.Add(new X509Certificate2(sslCert.GetNativeBytes()));
        }
      } catch (System.Security.Cryptography.CryptographicException ex) {
        throw new CodedException(ex, 280, "Cannot use the SSL certificate: " + ex.Message);
      }
    }
  }
}
