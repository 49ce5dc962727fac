/*
 * Reads a DER-encoded RSA private key, either from a wrapper (version, algorithm identifier, OCTET
 * STRING holding the RSA key) or from a bare RSA private key sequence. It loads all eight RSA
 * integers before calling ImportKey.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class PasswordProtectedRsaKey : RsaKeyBase {
    
    
    
    public PasswordProtectedRsaKey(byte[] data, string provider)   {
      Asn1Reader reader = new Asn1Reader(data);
      string message;
      int version;
      try {
        reader.TrimToElement();
        version = reader.ReadInteger();
      }
      catch (Exception) {
        message = "Error decoding key: password was incorrect.";
        throw new CodedException(280, message);
      }
      byte[] value = reader.ReadValueBytes();
      // A SEQUENCE after the version is the algorithm identifier, read as an object id followed by
      // NULL. The next element is the OCTET STRING, whose contents repeat the version-then-modulus
      // shape of the bare form.
      if ((reader.GetTagByte() & 16) == 16) {
        Asn1Reader algorithm = new Asn1Reader(value);
        string algorithmId = algorithm.ReadObjectIdText();
        algorithm.ReadNull();
        value = reader.ReadValueBytes();
        if ((reader.GetTagByte() & 4) == 4) {
          reader = new Asn1Reader(value);
          reader.TrimToElement();
          version = reader.ReadInteger();
          value = reader.ReadValueBytes();
        }
      }
      if ((reader.GetTagByte() & 2) != 2) {
        message = "Unknown ASN.1 format for RSA key.";
        throw new CodedException(280, message);
      }
      try {
        // The integers are read in the fixed order n, e, d, p, q, dp, dq, qinv, and any read
        // failure here becomes CodedException 280.
        Modulus = new Asn1Integer(1, value);
        PublicExponent = new Asn1Integer(1, reader.ReadValueBytes());
        PrivateExponent = new Asn1Integer(1, reader.ReadValueBytes());
        Prime1 = new Asn1Integer(1, reader.ReadValueBytes());
        Prime2 = new Asn1Integer(1, reader.ReadValueBytes());
        Exponent1 = new Asn1Integer(1, reader.ReadValueBytes());
        Exponent2 = new Asn1Integer(1, reader.ReadValueBytes());
        Coefficient = new Asn1Integer(1, reader.ReadValueBytes());
      }
      catch (Exception) {
        message = "Error decoding key: password was incorrect.";
        throw new CodedException(280, message);
      }
      ImportKey(provider);
    }
  }
  #pragma warning restore 1591
}
