/*
 * Reads a DER-encoded DSA public key in one of two layouts. The wrapped layout has an algorithm
 * identifier whose parameters carry P, Q and G; the flat layout is a plain sequence of P, Q, G and
 * Y. Only PublicValue is set, so ImportKey produces a public key alone.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaPkcs1Key : DsaKeyBase {
    internal DsaPkcs1Key(byte[] data, string provider)   {
      Asn1Reader reader;
      Asn1Reader parameters;
      string message;
      byte[] value;
      try {
        reader = new Asn1Reader(data);
        parameters = reader;
        value = null;
        try {
          reader.TrimToElement();
          value = reader.ReadValueBytes();
        }
        catch (Exception) {
          message = "Error decoding key: password was incorrect.";
          throw new CodedException(280, message);
        }
        // A SEQUENCE tag here marks the algorithm identifier: its object id is read, and P, Q and
        // G come from its parameter sequence. Otherwise value already holds P, and Q and G follow
        // in the same reader.
        if ((reader.GetTagByte() & 16) == 16) {
          Asn1Reader algorithm = new Asn1Reader(value);
          string algorithmId = algorithm.ReadObjectIdText();
          parameters = new Asn1Reader(algorithm.ReadValueBytes());
          value = parameters.ReadValueBytes();
        }
        if ((parameters.GetTagByte() & 2) != 2) {
          message = "Unknown ASN.1 format for DSA key.";
          throw new CodedException(280, message);
        }
        PrimeP = new Asn1Integer(1, value);
        PrimeQ = new Asn1Integer(1, parameters.ReadValueBytes());
        Generator = new Asn1Integer(1, parameters.ReadValueBytes());
        value = reader.ReadValueBytes();
        if ((reader.GetTagByte() & 3) == 3) {
          // The first byte of a BIT STRING is the unused-bit count, so Y's encoding starts at the
          // second byte.
          int unusedBits = value[0];
          reader = new Asn1Reader(BufferUtil.CopyRange(value, 1, value.Length - 1));
          value = reader.ReadValueBytes();
        }
        if ((reader.GetTagByte() & 2) != 2) {
          message = "Unknown ASN.1 format for DSA key.";
          throw new CodedException(280, message);
        }
        PublicValue = new Asn1Integer(1, value);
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
