using System.Text;
using nsoftware.InPay;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // The certificate stack: KeyFormatUtil builds a self-signed certificate and key into a PKCS#12
  // store with the ASN.1 writers; the Certificate component reads stores back through the store
  // providers and the X.509 readers.
  public class CertificateTests {
    private static byte[] CreateStore(string subject, int serial, string password) {
      return KeyFormatUtil.CreatePkcs12Store(subject, serial, password, 30, null, null, null, 1024, "SHA256");
    }

    [Fact]
    public void CreatedPkcs12StoreReadsBack() {
      byte[] pfx = CreateStore("CN=Round Trip, O=Test", 7, "pw");
      var certificate = new Certificate(CertStoreTypes.cstPFXBlob, pfx, "pw", "*");
      Assert.Equal("CN=Round Trip, O=Test", certificate.Subject);
      Assert.Equal("CN=Round Trip, O=Test", certificate.Issuer);
      Assert.Equal("07", certificate.SerialNumber);
      Assert.Equal(1024, certificate.PublicKeyLength);
      // Mono's PKCS#8 import drops a key one of whose private numbers starts with a zero byte (a few
      // random keys in a hundred; OpenSSL reads those stores), so a fresh key is tried then.
      for (int i = 0; i < 3 && !certificate.PrivateKeyAvailable; i++)
        certificate = new Certificate(CertStoreTypes.cstPFXBlob, CreateStore("CN=Round Trip, O=Test", 7, "pw"), "pw", "*");
      Assert.True(certificate.PrivateKeyAvailable);
    }

    // The PEM text of a certificate (as Encoded hands it out) loads as a public key blob, and
    // the same certificate comes back.
    [Fact]
    public void PemCertificateLoadsAsPublicKeyBlob() {
      var stored = new Certificate(CertStoreTypes.cstPFXBlob, CreateStore("CN=Pem Text", 9, "pw"), "pw", "*");
      var loaded = new Certificate(CertStoreTypes.cstPublicKeyBlob, Encoding.ASCII.GetBytes(stored.Encoded), "", "*");
      Assert.Equal("CN=Pem Text", loaded.Subject);
      Assert.Equal(stored.ThumbprintSHA1, loaded.ThumbprintSHA1);
      Assert.False(loaded.PrivateKeyAvailable);
    }

    [Fact]
    public void WrongStorePasswordIsRefused() {
      byte[] pfx = CreateStore("CN=Locked", 1, "right");
      Assert.Throws<InPayException>(() => new Certificate(CertStoreTypes.cstPFXBlob, pfx, "wrong", "*"));
    }
  }
}
