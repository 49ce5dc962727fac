/*
 * Builds a full DSA key pair from a byte blob by skipping two leading fields, reading P, G, Q, Y
 * and X in that order, and calling ImportKey.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaPrivateKeyBlob : DsaKeyBase {
    
    public DsaPrivateKeyBlob(byte[] data, string provider)   {
      TlsReader reader = new TlsReader(data);
      try {
        reader.SkipBytes();
        reader.SkipBytes();
        PrimeP = new Asn1Integer(1, reader.ReadBytes());
        // In this layout Generator comes before PrimeQ, unlike in the public and split blob
        // readers.
        Generator = new Asn1Integer(1, reader.ReadBytes());
        PrimeQ = new Asn1Integer(1, reader.ReadBytes());
        PublicValue = new Asn1Integer(1, reader.ReadBytes());
        PrivateValue = new Asn1Integer(1, reader.ReadBytes());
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
