/*
 * Reads a DER-encoded RSA public key, either wrapped in an algorithm identifier and a BIT STRING
 * or as a bare sequence of modulus and public exponent. It imports the result as a public-only
 * key.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class Pkcs1RsaKey : RsaKeyBase {
    
    
    
    public Pkcs1RsaKey(byte[] data, string provider)   {
      Asn1Reader reader = new Asn1Reader(data);
      string message;
      byte[] value = null;
      try {
        reader.TrimToElement();
        value = reader.ReadValueBytes();
      }
      catch (Exception) {
        message = "Error decoding key: password was incorrect.";
        throw new CodedException(280, message);
      }
      // A SEQUENCE as the first element is the algorithm identifier (object id, then NULL), so the
      // key itself is the element that follows.
      if ((reader.GetTagByte() & 16) == 16) {
        Asn1Reader algorithm = new Asn1Reader(value);
        string algorithmId = algorithm.ReadObjectIdText();
        algorithm.ReadNull();
        value = reader.ReadValueBytes();
      }
      if ((reader.GetTagByte() & 3) == 3) {
        // The BIT STRING's leading unused-bit count byte is dropped before parsing the inner
        // sequence, whose first integer is the modulus.
        int unusedBits = value[0];
        reader = new Asn1Reader(BufferUtil.CopyRange(value, 1, value.Length - 1));
        reader.TrimToElement();
        value = reader.ReadValueBytes();
      }
      if ((reader.GetTagByte() & 2) != 2) {
        message = "Unknown ASN.1 format for RSA key.";
        throw new CodedException(280, message);
      }
      try {
        Modulus = new Asn1Integer(1, value);
        PublicExponent = new Asn1Integer(1, reader.ReadValueBytes());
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
