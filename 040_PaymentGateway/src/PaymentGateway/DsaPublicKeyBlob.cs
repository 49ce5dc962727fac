/*
 * Builds a public-only DSA key from a reader the caller has already positioned. It consumes P, Q,
 * G and Y in that order and leaves the caller's reader past those fields.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaPublicKeyBlob : DsaKeyBase {
    
    public DsaPublicKeyBlob(TlsReader reader, string provider)   {
      try {
        PrimeP = new Asn1Integer(1, reader.ReadBytes());
        PrimeQ = new Asn1Integer(1, reader.ReadBytes());
        Generator = new Asn1Integer(1, reader.ReadBytes());
        PublicValue = new Asn1Integer(1, reader.ReadBytes());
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
