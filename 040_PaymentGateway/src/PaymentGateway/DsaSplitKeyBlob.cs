/*
 * Builds a DSA key pair from two readers: P, Q, G and Y come from the public part and X alone from
 * the private part, so ImportKey encodes both keys.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaSplitKeyBlob : DsaKeyBase {
    
    public DsaSplitKeyBlob(TlsReader publicPart, TlsReader privatePart, string provider)   {
      try {
        PrimeP = new Asn1Integer(1, publicPart.ReadBytes());
        PrimeQ = new Asn1Integer(1, publicPart.ReadBytes());
        Generator = new Asn1Integer(1, publicPart.ReadBytes());
        PublicValue = new Asn1Integer(1, publicPart.ReadBytes());
        // A read failure in either part becomes CodedException 280 before ImportKey runs.
        PrivateValue = new Asn1Integer(1, privatePart.ReadBytes());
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
