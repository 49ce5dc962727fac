/*
 * Builds a public-only RSA key from a reader the caller has positioned. It reads the public
 * exponent before the modulus and leaves the reader past both.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class RsaPublicKeyBlob : RsaKeyBase {
    
    public RsaPublicKeyBlob(TlsReader reader, string provider)   {
      try {
        PublicExponent = new Asn1Integer(1, reader.ReadBytes());
        Modulus = new Asn1Integer(1, reader.ReadBytes());
      }
      catch (Exception) {
        string message = "Error decoding key: password was incorrect.";
        throw new CodedException(280, message);
      }
      ImportKey(provider);
    }
  }
  #pragma warning restore 1591
}
