/*
 * Builds an RSA key pair from two readers: the public part supplies e and n, and the private part
 * supplies d, p, q and the coefficient. ImportKey then computes dp and dq.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class RsaSplitKeyBlob : RsaKeyBase {
    
    public RsaSplitKeyBlob(TlsReader publicPart, TlsReader privatePart, string provider)   {
      try {
        PublicExponent = new Asn1Integer(1, publicPart.ReadBytes());
        Modulus = new Asn1Integer(1, publicPart.ReadBytes());
        // A read failure in either part becomes CodedException 280 before ImportKey runs.
        PrivateExponent = new Asn1Integer(1, privatePart.ReadBytes());
        Prime1 = new Asn1Integer(1, privatePart.ReadBytes());
        Prime2 = new Asn1Integer(1, privatePart.ReadBytes());
        Coefficient = new Asn1Integer(1, privatePart.ReadBytes());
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
