/*
 * Writes IssuerAndSerialNumber as the issuer name followed by the serial number. Decoding can
 * resume across calls and stops early while either the issuer or the serial is incomplete.
 */
namespace PaymentGateway {
  /// <summary>IssuerAndSerialNumber: SEQUENCE { issuer Name, serialNumber INTEGER }.</summary>
  internal sealed class Asn1IssuerAndSerial : Asn1Object {
    internal Asn1SetOf Issuer = new Asn1SetOf();
    internal Asn1RawInteger SerialNumber = new Asn1RawInteger();

    public Asn1IssuerAndSerial() {
      tag = 48;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      Issuer.WriteContents(encoder);
      SerialNumber.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      // The issuer decodes directly as its distinguished name list, with no extra wrapper around
      // that SEQUENCE.
      offset = Issuer.Decode(data, offset);
      if (!Issuer.complete) return offset;
      offset = SerialNumber.Decode(data, offset);
      if (!SerialNumber.complete) return offset;
      return DecodeEndOfContents(data, offset);
    }
  }
}
