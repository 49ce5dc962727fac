/*
 * Builds a full RSA key pair from a byte blob: one leading field is skipped, then e, d, n, the
 * coefficient, q and p are read in that order.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class RsaPrivateKeyBlob : RsaKeyBase {
    
    public RsaPrivateKeyBlob(byte[] data, string provider)   {
      try {
        TlsReader reader = new TlsReader(data);
        reader.SkipBytes();
        PublicExponent = new Asn1Integer(1, reader.ReadBytes());
        PrivateExponent = new Asn1Integer(1, reader.ReadBytes());
        Modulus = new Asn1Integer(1, reader.ReadBytes());
        Coefficient = new Asn1Integer(1, reader.ReadBytes());
        // Prime2 is read before Prime1 here. dp and dq are absent from the blob, so ImportKey
        // computes them.
        Prime2 = new Asn1Integer(1, reader.ReadBytes());
        Prime1 = new Asn1Integer(1, reader.ReadBytes());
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
