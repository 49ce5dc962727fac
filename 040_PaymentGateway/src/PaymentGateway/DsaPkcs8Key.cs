/*
 * Reads a DER-encoded DSA private key in one of two layouts. The wrapped layout has a version, an
 * algorithm identifier carrying P, Q and G, and an OCTET STRING holding the private integer. The
 * flat layout is a sequence of version, P, Q, G, Y and X.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaPkcs8Key : DsaKeyBase {
    internal DsaPkcs8Key(byte[] data, string provider)   {
      Asn1Reader reader;
      Asn1Reader parameters;
      string message;
      int version;
      try {
        reader = new Asn1Reader(data);
        parameters = reader;
        try {
          reader.TrimToElement();
          version = reader.ReadInteger();
        }
        catch (Exception) {
          message = "Error decoding key: password was incorrect.";
          throw new CodedException(280, message);
        }
        byte[] value = reader.ReadValueBytes();
        // A SEQUENCE tag means P, Q and G sit in the algorithm identifier's parameters. Otherwise
        // value is already P, and the rest follow in the outer reader.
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
        // An OCTET STRING is opened and its first element is read; in the wrapped layout that
        // element is the private integer.
        if ((reader.GetTagByte() & 4) == 4) {
          reader = new Asn1Reader(value);
          value = reader.ReadValueBytes();
        }
        if ((reader.GetTagByte() & 2) != 2) {
          message = "Unknown ASN.1 format for DSA key.";
          throw new CodedException(280, message);
        }
        // If another element follows, the current integer is Y and the next one is X, as in the
        // flat layout. If none follows, the current integer is X and ImportKey derives Y.
        if (reader.HasNextElement()) {
          PublicValue = new Asn1Integer(1, value);
          value = reader.ReadValueBytes();
          if ((reader.GetTagByte() & 2) != 2) {
            message = "Unknown ASN.1 format for DSA key.";
            throw new CodedException(280, message);
          }
        }
        PrivateValue = new Asn1Integer(1, value);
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
